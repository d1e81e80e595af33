Imports _Apunte

Public Class WFEntradaIntra
    Inherits System.Web.UI.Page
    Public ConexionString As String = ""
    Public IdContrato As String = ""
    Dim Com As cComunArea

    ''' <summary>
    ''' The Try holds only a comment, so nothing runs yet. Any exception would go to MensajeRedirect
    ''' with an "Excepcion:" prefix.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Acceso desde intranet
        Catch ex As Exception
            MensajeRedirect(New Exception("Excepcion:" & ex.Message), Response, Session)
        End Try
    End Sub
End Class
