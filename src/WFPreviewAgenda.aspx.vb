Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports _Comunes


Public Class WFPreviewAgenda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Set on each LoadComplete from the "app" query string; it supplies the database used to load
    ''' the link and is stored in the session on the no-token path.
    ''' </summary>
    Private comArea As _Apunte.cComunArea

    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        Try
            '--------------------------------------------------
            Dim msgError As String = String.Empty

            Dim wApp As String = Request.QueryString("app")
            comArea = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings, msgError, wApp, Nothing, False, False)
            ' On failed initialisation, the error text minus any "¬" characters is appended to
            ' MensajeError and nothing else runs.
            If comArea Is Nothing Then MensajeError.InnerText += msgError.Replace("¬", String.Empty) : Exit Sub


            Dim IdEnlace As String = Request.QueryString("IdEnlace")
            Dim Enlace As New _Apunte.cEnlacePlan_URLParams(comArea.BaseDatos)

            ' An unknown IdEnlace ends the request with no message and no redirect.
            If Not Enlace.LoadXId(IdEnlace) Then
                Exit Sub
            End If

            Dim rnd As New Random(System.DateTime.Now.Millisecond)
            ' Next(9999) yields 0 to 9998, sent as RPARAM.
            Dim n As Integer = rnd.Next(9999)
            Dim DireccionRe As String = String.Empty

            Dim IdAgenda, IdContrato As String

            ' With no token, the print URL is built from the link's stored ids; with a token, the
            ' browser goes to deftk.aspx carrying it.
            If cUtilCadena.IsNull(Enlace.Tk) Then
                'Datos para cargar el contrato si no está cargado
                IdContrato = Enlace.Querystring("IdContrato")
                IdAgenda = Enlace.Querystring("IdAgenda")
                If cUtilCadena.IsNull(IdContrato) Or cUtilCadena.IsNull(IdAgenda) Then Exit Sub

                ' A non-numeric IdContrato makes CInt throw, and the outer Catch shows the
                ' message.
                comArea.MiContratoId = CInt(IdContrato)

                'Agregamos datos de Usuario a la sesión
                Session.Add("VariablesGlobales", comArea)

                '########################################################
                'Creamos la cadena para redireccionar sin TK
                DireccionRe = "./WFProcesoPrint.aspx?id=" & IdAgenda & "&print=2&ed=1&RPARAM=" & n.ToString & "&mail=" & Request.QueryString("mail")
                comArea.CrearCredencial(DireccionRe, "")
                '########################################################
            Else
                DireccionRe = "./deftk.aspx?tk=" & Enlace.Tk
            End If

            Try
                ' With endResponse True, Redirect throws ThreadAbortException; swallowing it here
                ' keeps it out of MensajeError.
                Response.Redirect(DireccionRe, True)
            Catch ex As Exception
            End Try

        Catch ex As Exception
            MensajeError.InnerText += ex.Message
        End Try
    End Sub

End Class
