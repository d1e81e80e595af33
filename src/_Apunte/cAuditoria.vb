Namespace _Apunte

    ''' <summary>Auditoría de lo que los usuarios hacen en los repositorios (tabla auditoria).</summary>
    Public Class cAuditoria
        Public Enum eAuditoriaAccion
            Acceso
        End Enum

        Public Shared Sub LogAudit_Repositorio_(ByVal Repositorio As cRepositorio, ByVal Accion As eAuditoriaAccion, ByVal InfoEdicion As cRepositorioInfoEdicion)
            Repositorio.MiCom.BaseDatos.Ejecutar("INSERT INTO auditoria (accion, objeto, idobjeto, dni) VALUES (@accion, 'REPOSITORIO', @id, @dni)",
                                                 "@accion", Accion.ToString, "@id", Repositorio.Id, "@dni", Repositorio.MiCom.MiDNI)
        End Sub
    End Class

    ''' <summary>Avisos sin leer que la cabecera consulta.</summary>
    Public Class cAUxAvisos
        ''' <summary>Milisegundos entre consultas (CONFIG_AVISOS_SIN_LEER_SEGUNDOS, 60 por defecto).</summary>
        Public Shared Function TimeMsegAvisos(ByVal Com As cComunArea) As Long
            Dim Segundos = Com.Get_ConfigValue2LongValue("CONFIG_AVISOS_SIN_LEER_SEGUNDOS", 60)
            If Segundos <= 0 Then Segundos = 60
            Return Segundos * 1000
        End Function
    End Class

    ''' <summary>La sesión de la aplicación: sus variables y el área común que guardan.</summary>
    Public Class cAppVSession
        Public Shared Sub LimpiarTodasLasVariablesDeSesion(ByVal Pagina As Page)
            Pagina.Session.Clear()
        End Sub

        ''' <summary>Las variables de sesión que guardan un área común pasan a guardar Com (y VariablesGlobales siempre).</summary>
        Public Shared Sub RefrescarTodosLosCcomEnLasVariablesDeSesion(ByVal Pagina As Page, ByVal Com As cComunArea)
            For Each Clave In Pagina.Session.Keys.Cast(Of String).ToList
                If TypeOf Pagina.Session(Clave) Is cComunArea Then Pagina.Session(Clave) = Com
            Next
            Pagina.Session("VariablesGlobales") = Com
        End Sub
    End Class

    ''' <summary>Nodo de un árbol que se recuerda como miga de pan de la cabecera.</summary>
    <Serializable>
    Public Class cMemoriaNodo
        Public ReadOnly Property Clave As String
        Public ReadOnly Property Texto As String
        Public ReadOnly Property Seleccionable As Boolean

        Public Sub New(ByVal Clave As String, ByVal Texto As String, ByVal Seleccionable As Boolean)
            _Clave = Clave
            _Texto = Texto
            _Seleccionable = Seleccionable
        End Sub
    End Class

End Namespace
