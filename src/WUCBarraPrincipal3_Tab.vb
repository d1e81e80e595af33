''' <summary>Pestaña de la barra principal de la cabecera, con sus pestañas hijas.</summary>
<Serializable>
Public Class WUCBarraPrincipal3_Tab
    ''' <summary>
    ''' Id, Nombre, Onclick and Tooltip are fixed by the constructor; the other properties are set
    ''' afterwards by whoever builds the tab.
    ''' </summary>
    Public ReadOnly Property Id As String
    Public ReadOnly Property Nombre As String
    Public ReadOnly Property Onclick As String
    Public ReadOnly Property Tooltip As String
    Public Property cssClass As String = String.Empty
    Public Property Descripcion As String = String.Empty
    Public Property Imagen As String = String.Empty
    Public Property EsAccion As Boolean
    Public Property EsDesarrollo As Boolean
    Public Property Exposicion As Object
    Public Property OrdenGrupo As Integer
    Public Property Tipo As _Apunte.cRepositorio.eTipo
    ''' <summary>
    ''' Created on the first AddHijo, so a tab without children keeps Nothing here, and
    ''' HijosEnTodosLosGrupos returns Nothing rather than an empty collection.
    ''' </summary>
    Private pHijos As Collection = Nothing

    Public Sub New(ByVal Id As String, ByVal Nombre As String, ByVal Onclick As String, ByVal Tooltip As String)
        _Id = Id
        _Nombre = Nombre
        _Onclick = Onclick
        _Tooltip = Tooltip
    End Sub

    Public Sub AddHijo(ByVal Hijo As WUCBarraPrincipal3_Tab)
        If pHijos Is Nothing Then pHijos = New Collection
        pHijos.Add(Hijo)
    End Sub

    ''' <summary>Las pestañas hijas de todos los grupos (columnas), por su grupo; Nothing sin hijas.</summary>
    Public ReadOnly Property HijosEnTodosLosGrupos As Collection
        Get
            If pHijos Is Nothing Then Return Nothing
            Dim C As New Collection
            ' OrderBy is stable, so children with the same OrdenGrupo keep the order in which they
            ' were added: (2,A), (1,B), (2,C) come out as B, A, C. A new Collection is built on
            ' each read.
            For Each H In pHijos.Cast(Of WUCBarraPrincipal3_Tab).OrderBy(Function(T) T.OrdenGrupo)
                C.Add(H)
            Next
            Return C
        End Get
    End Property
End Class
