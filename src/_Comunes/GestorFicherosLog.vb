Imports System.IO

Namespace _Comunes

    ''' <summary>Añade al fichero de texto RutaFichero las entradas de un proceso (cabecera con sus parámetros, líneas y errores).</summary>
    Public Class GestorFicherosLog
        ''' <summary>
        ''' Path of the text file that every write appends to; it is set once in the constructor and
        ''' never changed.
        ''' </summary>
        Private pRutaFichero As String

        ''' <summary>
        ''' Nothing is checked or opened here; the first append creates the file if it is missing.
        ''' </summary>
        Public Sub New(ByVal RutaFichero As String)
            pRutaFichero = RutaFichero
        End Sub

        Public Sub EscribeCabecera(ByVal Url As String, ByVal Tabla As String, ByVal ColFichero As String, ByVal ColNombre As String, ByVal NombreFichero As String, ByVal CondCol As String, ByVal CondVal As String)
            ' Writes one line: the timestamp in sortable 24-hour form, then each parameter as
            ' key=value in a fixed order.
            EscribeLinea("[" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "] url=" & Url & " tabla=" & Tabla & " colF=" & ColFichero & " colN=" & ColNombre &
                         " fich=" & NombreFichero & " condCol=" & CondCol & " condVal=" & CondVal)
        End Sub

        Public Sub EscribeLinea(ByVal Linea As String)
            ' Each call opens, appends and closes the file. Every "¬" is removed from the text,
            ' and a line break is added at the end.
            File.AppendAllText(pRutaFichero, Linea.Replace("¬", "") & Environment.NewLine)
        End Sub

        Public Sub EscribeError(ByVal Url As String, ByVal Tabla As String, ByVal ColFichero As String, ByVal ColNombre As String, ByVal NombreFichero As String, ByVal CondCol As String, ByVal CondVal As String,
                                ByVal Mensaje As String, ByVal ex As Exception)
            ' The error is written as two lines: the full header first, then the message followed
            ' by the exception text.
            EscribeCabecera(Url, Tabla, ColFichero, ColNombre, NombreFichero, CondCol, CondVal)
            EscribeLinea(Mensaje & ": " & ex.Message)
        End Sub

    End Class

End Namespace
