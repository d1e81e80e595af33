Imports System.Web

Namespace _Comunes

    Public Class cServerVariables
        ''' <summary>Las variables de servidor de la petición como texto "clave=valor", una por línea.</summary>
        Public Shared Function ServerVariables2String(ByVal Request As HttpRequest, ByVal IncluirVacias As Boolean) As String
            Dim Sb As New Text.StringBuilder
            For Each K As String In Request.ServerVariables.AllKeys
                Dim V = Request.ServerVariables(K)
                If IncluirVacias OrElse Not cUtilCadena.IsNull(V) Then Sb.Append(K).Append("=").AppendLine(V)
            Next
            Return Sb.ToString
        End Function
    End Class

End Namespace
