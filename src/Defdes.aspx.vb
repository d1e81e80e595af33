' Holds per-request state for a login page. This includes the shared cDefaultAux_ object, whether
' to show the application list and the login screen, the application key, the token, the
' authenticated developer, and the fixed messages for refusal or success. The page's default value
' for TipoVal is the ASPX_DEFAULT configuration key.
Imports System.Web.UI
Imports _Comunes
Imports _Comunes.cUtilCadena
Imports Apunte = _Apunte

Partial Class Defdes
    Inherits System.Web.UI.Page

    Dim PAux As New cDefaultAux_
    Dim MostrarListaDeAplicaciones As Boolean = True
    Dim RkeyApp As String = String.Empty
    Dim Radiobuttons_BDSeleccion As New Microsoft.VisualBasic.Collection
    Dim TipoVal As String = "ASPX_DEFAULT"
    Dim ServerInfo As String = String.Empty
    Dim MostarPantallaDeLogin As Boolean = True
    Dim StrToken As String = String.Empty
    Dim DesarrolladorAutenticado As String = String.Empty
    ''' <summary>
    ''' Each message starts with ¬, like the texts the other login pages pass to GetWord.
    ''' </summary>
    Const NOACCESOPLAN As String = "¬El usuario no tiene acceso a la aplicación"
    Const NOUSUARIO As String = "¬No se ha podido identificar al usuario entrante"
    Const NOUSERORPASSWORD As String = "¬Indique usuario y contraseña"
    Const LOGINOK As String = "¬Login Ok"
    Const PROHIBIDO As String = "¬El recurso al que intenta acceder no se encuentra o está deshabilitado"
    Const PLANWEB As String = "¬Plan Web"

End Class
