Imports System.IO
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports _Apunte

''' <summary>
''' The page fetches a file from the URL given in the query string and stores its bytes and a name
''' in a database row. Any failure or missing input is written to the log file from RutaLog, and the
''' page never raises an error.
''' </summary>
Public Class SubirFicheroABBDD
    Inherits System.Web.UI.Page

    Dim cCom As cComunArea
    ''' <summary>
    ''' Holds the "app" query value. CargaInicial receives it only when PrepararPagina_ gives back
    ''' no common area.
    ''' </summary>
    Dim RkeyApp As String = ""
    ''' <summary>
    ''' Puntero a preferencias de usuario. Si se ha obviado loguearse, contendrá NULO y se picará al usuario N1 y B1. Util para que, por ejemplo, si un usuario está viendo un registro y va a Azure a verlo también, aparezca su pantalla actual y no la pantalla definida en sus preferencias de usuario <seealso cref="cPreferenciasDeUsuario"></seealso>
    ''' </summary>
    ''' <remarks>Devolverá la configuración de cPreferenciasDeUsuario. No obstante, también se puede utilizar para obtener informacion exclusiva de cComunArea.cApp por ejemlo, dado que PreferenciasDeUsuario.aPREF_APSESSION_DES_CLIENTE está disponible de manera directa</remarks>
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Turns any remaining "%26" into "&" so the fetched URL keeps its own query separators. It
        ' gives Nothing when "url" is absent.
        Dim Url As String = Request.QueryString("url")?.Replace("%26", "&")
        Dim Tablae As String = Request.QueryString("tabla")
        Dim NomCol_Fic As String = Request.QueryString("colF")
        Dim NomCol_Nom As String = Request.QueryString("colN")
        Dim NomFich As String = Request.QueryString("fich")
        Dim NomCondCol As String = Request.QueryString("condCol")
        Dim NomCondVal As String = Request.QueryString("condVal")

        RkeyApp = IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app"))

        ' cCom must be set before the configuration read and the connection string below. It is
        ' either reused and reopened, or built by CargaInicial.
        cCom = PrepararPagina_(Me, PreferenciasDeUsuario)
        If cCom Is Nothing Then
            Me.CargaInicial(RkeyApp)
        Else
            cCom.Reabrir()
        End If

        ' In VB a String compared with Nothing compares as an empty string, so every check rejects
        ' both a missing and an empty value. For example, a missing condVal takes the logging
        ' branch at the end.
        If Url <> Nothing And Tablae <> Nothing And NomCol_Fic <> Nothing And NomCol_Nom <> Nothing And NomFich <> Nothing And NomCondCol <> Nothing And NomCondVal <> Nothing _
            And Url <> "" And Tablae <> "" And NomCol_Fic <> "" And NomCol_Nom <> "" And NomFich <> "" And NomCondCol <> "" And NomCondVal <> "" Then

            Try
                Dim wRequest As WebRequest
                Dim wResponse As WebResponse = Nothing
                Dim sr As Stream = Nothing
                Dim buffd As Byte()
                Dim bytesread As Integer
                Dim Contenido() As Byte
                Dim cnn As SqlConnection
                Dim cmd As SqlCommand
                Dim Limit As Integer
                Dim cEscribe As GestorFicherosLog

                ' Create throws for an unsupported scheme, and the outer Catch logs it.
                wRequest = WebRequest.Create(Url)

                If TypeOf wRequest Is HttpWebRequest Then
                    wResponse = wRequest.GetResponse()
                    If Not wResponse Is Nothing Then
                        sr = wResponse.GetResponseStream

                        ' The configured value is the read chunk size. One is subtracted because
                        ' ReDim takes an upper bound, so "4096" gives Limit 4095 and a 4096-byte
                        ' buffer. A non-numeric value throws into the Catch.
                        Limit = Integer.Parse(cCom.Get_ConfigValue2("CONFIG_SUBIRFICHEROABBDD")) - 1

                        ReDim buffd(Limit)
                        bytesread = sr.Read(buffd, 0, buffd.Length)

                        ' If the first read returns 0, ReDim with -1 leaves Contenido empty.
                        ReDim Contenido(bytesread - 1)
                        Array.Copy(buffd, Contenido, bytesread)

                        ' Each pass grows Contenido by the bytes just read and copies them to its
                        ' end. For example, reads of 4096, then 1000, then 0 give 5096 bytes. The
                        ' final read of 0 adds nothing and ends the loop.
                        Do
                            bytesread = sr.Read(buffd, 0, buffd.Length)
                            ReDim Preserve Contenido(Contenido.Length + bytesread - 1)
                            Array.Copy(buffd, 0, Contenido, Contenido.Length - bytesread, bytesread)

                        Loop While bytesread > 0
                        sr.Close()
                        wResponse.Close()

                        ' An empty download leaves the stored row untouched and is only logged.
                        If Contenido.Length > 0 Then

                            cnn = New SqlConnection(cCom.BaseDatos.ConnectionString)

                            ' Table and column names come from the query string, so they are
                            ' bracket-quoted by CitarIdentificador. The file, the name and the
                            ' condition value go in as parameters.
                            cmd = New SqlCommand("update " & CitarIdentificador(Tablae) & " set " & CitarIdentificador(NomCol_Fic) & "=@fichero, " & CitarIdentificador(NomCol_Nom) & "=@nombre where " & CitarIdentificador(NomCondCol) & "=@condicion", cnn)

                            ' The update can match zero or many rows, and the affected count is
                            ' not checked.
                            cmd.Parameters.Add("@fichero", SqlDbType.Image).Value = Contenido
                            cmd.Parameters.Add("@nombre", SqlDbType.NVarChar).Value = NomFich
                            cmd.Parameters.Add("@condicion", SqlDbType.NVarChar).Value = NomCondVal

                            cnn.Open()
                            ' The connection is closed even when ExecuteNonQuery throws. The
                            ' exception still reaches the outer Catch.
                            Try
                                cmd.ExecuteNonQuery()
                            Finally
                                cnn.Close()
                            End Try
                        Else
                            cEscribe = New GestorFicherosLog(Me.RutaLog)
                            cEscribe.EscribeCabecera(Url, Tablae, NomCol_Fic, NomCol_Nom, NomFich, NomCondCol, NomCondVal)
                            cEscribe.EscribeLinea("¬No se ha obtenido nada de la petición web. El archivo recuperado estaba vacio.")
                        End If
                    Else
                        cEscribe = New GestorFicherosLog(Me.RutaLog)
                        cEscribe.EscribeCabecera(Url, Tablae, NomCol_Fic, NomCol_Nom, NomFich, NomCondCol, NomCondVal)
                        cEscribe.EscribeLinea("¬No se ha obtenido nada de la petición web. El WebResponse esta vacio.")
                    End If
                Else
                    cEscribe = New GestorFicherosLog(Me.RutaLog)
                    cEscribe.EscribeCabecera(Url, Tablae, NomCol_Fic, NomCol_Nom, NomFich, NomCondCol, NomCondVal)
                    cEscribe.EscribeLinea("¬No se ha obtenido nada de la petición web. El WebRequest esta vacio.")
                End If
            Catch ex As Exception
                Dim cEsc As New GestorFicherosLog(Me.RutaLog)
                cEsc.EscribeError(Url, Tablae, NomCol_Fic, NomCol_Nom, NomFich, NomCondCol, NomCondVal, "¬Se ha producido un error al subir el archivo a la BBDD", ex)

            End Try
        Else
            Dim cEscribe As New GestorFicherosLog(Me.RutaLog)
            cEscribe.EscribeCabecera(Url, Tablae, NomCol_Fic, NomCol_Nom, NomFich, NomCondCol, NomCondVal)
            cEscribe.EscribeLinea("¬No se han especificado todos los parametros necesarios, por lo que no se ha importado subido ningún archivo a la BBDD.")
        End If
    End Sub

    ''' <summary>
    ''' Splits on dots, strips outer brackets, doubles any inner "]" and wraps each part in
    ''' brackets. For example, "dbo.Docs" becomes "[dbo].[Docs]". A dot inside a bracketed name is
    ''' split as well.
    ''' </summary>
    Private Function CitarIdentificador(ByVal Nombre As String) As String
        Dim Partes As String() = Nombre.Split("."c)
        For i As Integer = 0 To Partes.Length - 1
            Partes(i) = "[" & Partes(i).Trim("["c, "]"c).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", Partes)
    End Function

    ''' <summary>
    ''' A backslash is added only when the physical path lacks one. For example, "C:\web" gives
    ''' "C:\web\TmpFiles\SubirficheroaBBDD_Log.txt".
    ''' </summary>
    Public Function RutaLog() As String
        RutaLog = Request.PhysicalApplicationPath + IIf(Request.PhysicalApplicationPath.EndsWith("\"), "", "\") + "TmpFiles\SubirficheroaBBDD_Log.txt"
    End Function

    ''' <summary>
    ''' Builds the common area from the physical path and the app settings, using aKey. When that
    ''' fails, the response is ended and Page_Load goes no further.
    ''' </summary>
    Private Sub CargaInicial(Optional aKey As String = Nothing, Optional OmitCryp As Boolean = False)
        Dim Mensaje As String = ""
        cCom = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings, Mensaje, aKey,, OmitCryp)
        If cCom Is Nothing Then
            Response.End()
            Exit Sub
        End If
        cCom.Reabrir()
    End Sub

    ''' <summary>
    ''' cCom and Session are handed to SalirDeLaPagina when the page unloads.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        cUtilMisc.SalirDeLaPagina(cCom, Session)
    End Sub
End Class
