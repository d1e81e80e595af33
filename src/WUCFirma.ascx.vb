' Drives a modal panel that shows a signature iframe and records which modal is open.
' ExpandirVistaModal points the iframe at URLTk and pushes the parent control's ID onto a string
' stack kept in the page's Hidden_IndicativoModal field. ContraerVistaModal blanks the iframe and
' pops that ID. The cancel button collapses the panel and then calls back into the host through
' one of two delegate fields. Pag must be assigned before either method runs, because both search
' m_Pag for the hidden field.
Imports _Comunes

Partial Class WUCFirma
    Inherits System.Web.UI.UserControl
    'Delegados
    Public Delegate Sub DelGuardar(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
    'Eventos
    Public Metodo_Guardar As DelGuardar = Nothing
    ''' <summary>
    ''' Callbacks the host can set; cancel calls Metodo_Guardar when set, and this one only
    ''' otherwise.
    ''' </summary>
    Public Metodo_ActualizarRespuestas As DelGuardar = Nothing

    ''' <summary>
    ''' Page searched for Hidden_IndicativoModal; it stays Nothing until Pag is assigned.
    ''' </summary>
    Protected m_Pag As Page 'Practicamente es un almacén
    Protected pURL As String

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With view state off, the src set while expanding or collapsing is not restored on
        ' postback.
        IframeFirma.EnableViewState = False
    End Sub

    Protected Sub ButtonResponderCancelar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ButtonResponderCancelar.Click
        'Hidden_IndicativoModal
        Me.ContraerVistaModal()
        ' The panel is collapsed before any callback runs, and the host always gets fixed
        ' coordinates (1,1).
        If Metodo_Guardar IsNot Nothing Then
            Call Metodo_Guardar(sender, New System.Web.UI.ImageClickEventArgs(1, 1))
        Else
            Call ActualizarRespuestas(sender)
        End If
    End Sub

    Protected Sub ActualizarRespuestas(ByVal Sender As Object)
        ' Does nothing when no update callback is set.
        If Metodo_ActualizarRespuestas IsNot Nothing Then
            Call Metodo_ActualizarRespuestas(Sender, New System.Web.UI.ImageClickEventArgs(1, 1))
        End If
    End Sub
    ''' <value>Referencia al formulario</value>
    ''' <returns> almacen</returns>
    Public Property Pag() As Page
        Get
            Return m_Pag
        End Get
        Set(ByVal Value As Page)
            m_Pag = Value
        End Set
    End Property

    Public Sub ExpandirVistaModal()
        ' A null URL shows the blank page instead of an empty src.
        If _Comunes.cUtilCadena.IsNull(pURL) Then
            IframeFirma.Attributes("src") = "./HTMLVacia.htm"
        Else
            IframeFirma.Attributes("src") = pURL
        End If

        Dim miHiddenIndicativoModal As HtmlControls.HtmlInputHidden

        miHiddenIndicativoModal = CType(m_Pag.FindControl("Hidden_IndicativoModal"), HtmlControls.HtmlInputHidden)

        If miHiddenIndicativoModal Is Nothing Then Exit Sub
        ' The stack is serialized into the hidden field, so nested modal state survives postbacks.
        Dim mistack As New cStringStack(miHiddenIndicativoModal.Value)
        Dim mistackItem As cStringStackItem
        ' Prevents a duplicate push; if the top of the stack is already this parent's ID, the
        ' field is left as it is.
        If mistack.Peek.Value = Me.Parent.ID Then Exit Sub 'Si ya está dentro, no hace falta nada más

        mistackItem = New cStringStackItem(Me.Parent.ID)
        mistack.Push(mistackItem)

        miHiddenIndicativoModal.Value = mistack.ToString
    End Sub

    Public Sub ContraerVistaModal()
        IframeFirma.Attributes("src") = "./HTMLVacia.htm"

        Dim miHiddenIndicativoModal As HtmlControls.HtmlInputHidden

        miHiddenIndicativoModal = CType(m_Pag.FindControl("Hidden_IndicativoModal"), HtmlControls.HtmlInputHidden)

        If miHiddenIndicativoModal Is Nothing Then Exit Sub
        Dim mistack As New cStringStack(miHiddenIndicativoModal.Value)
        ' Pops only when this parent's ID is on top, so a modal opened above it keeps its entry.
        If mistack.Peek.Value = Me.Parent.ID Then
            mistack.Pop()
            miHiddenIndicativoModal.Value = mistack.ToString
        End If
    End Sub
    Public WriteOnly Property URLImagenCancelar() As String
        Set(ByVal value As String)
            ButtonResponderCancelar.ImageUrl = value
        End Set
    End Property

    Public Property TxtCancelar() As String
        Get
            ' The cancel text is the button's tooltip, kept in its title attribute.
            Return ButtonResponderCancelar.Attributes("title")
        End Get
        Set(ByVal value As String)
            ButtonResponderCancelar.Attributes("title") = value
        End Set
    End Property

    Public Property TxtCabecera() As String
        Get
            Return cabecera.InnerText
        End Get
        Set(ByVal value As String)
            cabecera.InnerText = value
        End Set
    End Property

    Public Property URLTk() As String
        Get
            Return pURL
        End Get
        Set(ByVal value As String)
            ' Only stored here; the iframe loads it on the next ExpandirVistaModal.
            pURL = value
        End Set
    End Property

End Class
