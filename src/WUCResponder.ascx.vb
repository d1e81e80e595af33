Imports _Comunes
Imports _Apunte
Imports System.Web
Imports System.Web.UI

''' <summary>
''' Reply editor for a modal panel. The host sets Pag_ and CCom and the optional delegates before
''' Load. Accept checks the text, trims it to the configured length and stores it in Hidden1tmpval,
''' then closes the modal and either saves or refreshes. Cancel reverts the text and always
''' refreshes.
''' </summary>
Public Class WUCResponder
    Inherits System.Web.UI.UserControl

    Protected WithEvents Cabecera_Titulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImgResponderCancelar As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TextBoxRespuesta As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ButtonResponderAceptar As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ButtonResponderCancelar As Global.System.Web.UI.WebControls.Button
    Protected WithEvents botones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents AspnetTienecosasquedanasco As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the last accepted text. Respuesta reads from here rather than from the textbox, so
    ''' edits that were cancelled are never returned.
    ''' </summary>
    Protected WithEvents Hidden1tmpval As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected pPag As System.Web.UI.Page
    Protected PCom As cComunArea

#Region "VARIABLES"
    ''' <summary>
    ''' Uses the same signature as an ImageButton click handler, so a host can pass its existing
    ''' handlers. The control always invokes them with ImageClickEventArgs(1, 1).
    ''' </summary>
    Delegate Sub DelGuardar(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
    Public Metodo_Guardar As DelGuardar = Nothing
    Public Metodo_ActualizarRespuestas As DelGuardar = Nothing
    ''' <summary>
    ''' When True and Metodo_Guardar is set, Accept saves instead of refreshing, and Cancel clears
    ''' the text instead of restoring it.
    ''' </summary>
    Protected m_GuardarAlAceptar As Boolean = False
#End Region

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Protected Sub ButtonResponderAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonResponderAceptar.Click
        Dim sError As String = String.Empty

        ' If the text contains forbidden characters, an alert is shown and the hidden value and
        ' modal state are left unchanged.
        If Not cUtilMisc.ValidarCaracteresProhibidos(PCom, TextBoxRespuesta.Text, sError) Then
            cUtilMisc.LogErrorYAlert(Me, sError, PCom, "ButtonResponderAceptar_Click", pPag, "Mybody")
        Else
            ' A limit of 0 or less means no limit. With a limit of 500, a 620-character reply
            ' keeps its first 500 characters.
            Dim iTamanioRespuesta As Long = CCom.Get_ConfigValue2LongValue("CONFIG_PROCESO_TAMANIO_RESPUESTA", 0)
            If iTamanioRespuesta > 0 Then
                If TextBoxRespuesta.Text.Length > iTamanioRespuesta Then TextBoxRespuesta.Text = TextBoxRespuesta.Text.Substring(0, iTamanioRespuesta)
            End If

            Hidden1tmpval.Value = TextBoxRespuesta.Text

            ContraerVistaModal()

            ' The save path does not call ActualizarRespuestas, so the host's save delegate must
            ' do any refresh itself.
            If m_GuardarAlAceptar And Metodo_Guardar IsNot Nothing Then
                Metodo_Guardar.Invoke(sender, New ImageClickEventArgs(1, 1))
            Else
                ActualizarRespuestas(sender)
            End If
        End If
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The client script receives this control's ID. If it returns false, the browser does not
        ' post back.
        ButtonResponderAceptar.OnClientClick = "return AuxVolcarTextArea('" + Me.ID + "');"

        ' CCom must be set before Load runs. The same limit is also written as a maxlength
        ' attribute, so the browser enforces the limit the server applies on Accept.
        Dim iTamanioRespuesta As Long = CCom.Get_ConfigValue2LongValue("CONFIG_PROCESO_TAMANIO_RESPUESTA", 0)
        If iTamanioRespuesta > 0 Then
            TextBoxRespuesta.MaxLength = iTamanioRespuesta
            TextBoxRespuesta.Attributes("maxlength") = iTamanioRespuesta
        End If
    End Sub
    ''' <summary>
    ''' The image button cancels the same way as the text button.
    ''' </summary>
    Protected Sub ImgResponderCancelar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImgResponderCancelar.Click
        ButtonResponderCancelar_Click(sender, New System.EventArgs)
    End Sub
    Protected Sub ButtonResponderCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonResponderCancelar.Click

        ' In save mode nothing was kept, so the text is cleared. Otherwise the last accepted text
        ' is put back into the box.
        If m_GuardarAlAceptar And Metodo_Guardar IsNot Nothing Then
            TextBoxRespuesta.Text = ""
        Else
            TextBoxRespuesta.Text = Hidden1tmpval.Value
        End If
        ContraerVistaModal()

        ActualizarRespuestas(sender)
    End Sub
    Protected Sub ActualizarRespuestas(ByVal Sender As Object)
        If Metodo_ActualizarRespuestas IsNot Nothing Then
            Metodo_ActualizarRespuestas.Invoke(Sender, New ImageClickEventArgs(1, 1))
        End If
    End Sub

    Public m_ObjetosOcultosPorCapaOpcaca As New Collection

    ''' <summary>
    ''' The setter writes both fields, so a value set by the host also becomes the value that Cancel
    ''' restores.
    ''' </summary>
    Property Respuesta() As String
        Get
            Return Hidden1tmpval.Value
        End Get
        Set(ByVal Value As String)
            TextBoxRespuesta.Text = Value
            Hidden1tmpval.Value = Value
        End Set
    End Property
    Property GuardarAlAceptar() As Boolean
        Get
            Return m_GuardarAlAceptar
        End Get
        Set(ByVal value As Boolean)
            m_GuardarAlAceptar = value
        End Set
    End Property
    Public Property Pag_() As System.Web.UI.Page
        Get
            Return pPag
        End Get
        Set(ByVal Value As System.Web.UI.Page)
            pPag = Value
        End Set
    End Property
    Public Property CCom() As cComunArea
        Get
            Return PCom
        End Get
        Set(ByVal Value As cComunArea)
            PCom = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden_IndicativoModal holds a serialised stack of parent IDs for open modal panels. This
    ''' parent's ID is pushed only when it is not already on top, so calling this twice does not add
    ''' it twice. When the hidden field is absent, the call does nothing.
    ''' </summary>
    Public Sub ExpandirVistaModal()
        Dim HidModal As System.Web.UI.HtmlControls.HtmlInputHidden = pPag.FindControl("Hidden_IndicativoModal")
        If HidModal Is Nothing Then
            Exit Sub
        End If
        Dim StPila As New cStringStack(HidModal.Value)
        If StPila.Peek.Value <> Me.Parent.ID Then
            StPila.Push(New cStringStackItem(Me.Parent.ID))
            HidModal.Value = StPila.ToString()
        End If
    End Sub
    ''' <summary>
    ''' This parent's ID is popped only when it is on top, so another panel's entry is never
    ''' removed.
    ''' </summary>
    Public Sub ContraerVistaModal()
        Dim HidModal As System.Web.UI.HtmlControls.HtmlInputHidden = pPag.FindControl("Hidden_IndicativoModal")
        If HidModal Is Nothing Then
            Exit Sub
        End If
        Dim StPila As New cStringStack(HidModal.Value)
        If StPila.Peek.Value = Me.Parent.ID Then
            StPila.Pop()
            HidModal.Value = StPila.ToString()
        End If
    End Sub
    Public Property TxtAceptar() As String
        Get
            Return ButtonResponderAceptar.Text
        End Get
        Set(ByVal Value As String)
            ButtonResponderAceptar.Text = Value
        End Set
    End Property
    Public Property TxtCancelar() As String
        Get
            Return ButtonResponderCancelar.Text
        End Get
        Set(ByVal Value As String)
            ButtonResponderCancelar.Text = Value
            ' The image button's tooltip uses the same cancel text.
            ImgResponderCancelar.ToolTip = Value
        End Set
    End Property

    WriteOnly Property IcoCancelar() As String
        Set(ByVal Value As String)
            ImgResponderCancelar.ImageUrl = Value
        End Set
    End Property


    Public Property TxtCabecera() As String
        Get
            Return Cabecera_Titulo.InnerText
        End Get
        Set(ByVal Value As String)
            Cabecera_Titulo.InnerText = Value
        End Set
    End Property

    ''' <summary>
    ''' Both buttons always get the same CSS class.
    ''' </summary>
    WriteOnly Property CssBotones() As String
        Set(ByVal Value As String)
            ButtonResponderCancelar.CssClass = Value
            ButtonResponderAceptar.CssClass = Value
        End Set
    End Property
End Class
