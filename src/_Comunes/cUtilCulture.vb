Imports System.Globalization

Namespace _Comunes

    ''' <summary>Nombres de las culturas e idiomas por su código.</summary>
    Public Class cUtilCulture
        ''' <summary>
        ''' The name is given in the culture's own language.
        ''' </summary>
        Public Shared Function GetCultureNameXCode(ByVal Code As String) As String
            Try
                Return CultureInfo.GetCultureInfo(Code).NativeName
            Catch ex As CultureNotFoundException
                ' Only an unknown code is caught; in that case the code itself is returned as its
                ' name.
                Return Code
            End Try
        End Function

        Public Shared Function GetLanguajeNameXCode(ByVal Code As String) As String
            ' Languages are resolved exactly like cultures.
            Return GetCultureNameXCode(Code)
        End Function
    End Class

End Namespace
