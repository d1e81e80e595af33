''' <summary>Estado de la página de entrada que se guarda en Session("Default_Login").</summary>
<Serializable>
Public Class cDefaultAux_
    Public App As String
    Public Log As _Apunte.cLogin
    Public pb_Com As _Apunte.cComunArea
    Public pToken As _Apunte.cToken
End Class
