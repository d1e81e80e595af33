Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>
        ''' Las conexiones Conexion_App de la configuración agrupadas por servidor (ZZZ: sin servidor):
        ''' servidor -> (App -> "App (base de datos)").
        ''' </summary>
        Public Function ConexionesAgrupadasALaBaseDeDatos() As SortedList
            Dim Servidores As New SortedList
            For Each Clave As String In ConfigurationManager.AppSettings.Keys
                If Not Clave.StartsWith("Conexion_", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim App = Clave.Substring("Conexion_".Length)
                Dim Cadena As New SqlConnectionStringBuilder(ConfigurationManager.AppSettings(Clave))
                Dim Servidor = If(cUtilCadena.IsNull(Cadena.DataSource), "ZZZ", Cadena.DataSource.ToUpper)
                If Not Servidores.ContainsKey(Servidor) Then Servidores.Add(Servidor, New SortedList)
                CType(Servidores(Servidor), SortedList)(App) = App & " (" & Cadena.InitialCatalog & ")"
            Next
            Return Servidores
        End Function

        ''' <summary>Abre Url en una ventana nueva con el nombre y las características dadas.</summary>
        Public Sub AbrirVentanaCapada2_Concredencial(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal Url As String, ByVal NombreVentana As String, ByVal Caracteristicas As String)
            Pagina.Controls.Add(fAux_Script("window.open(" & cUtilCadena.Str2JavascriptParametro(Pagina.ResolveUrl(Url), "'") & "," &
                                            cUtilCadena.Str2JavascriptParametro(NombreVentana, "'") & "," & cUtilCadena.Str2JavascriptParametro(Caracteristicas, "'") & ");"))
        End Sub

        ''' <summary>Con SEGURIDAD_NOIFRAME la página no se deja mostrar dentro de un marco de otra web.</summary>
        Public Sub Comprobar_NOIFRAME(ByVal Com As cComunArea, ByVal Pagina As Page)
            If Com.Habilitado("SEGURIDAD_NOIFRAME") Then Pagina.Response.AppendHeader("X-Frame-Options", "SAMEORIGIN")
        End Sub

        ''' <summary>Añade a la cabecera la etiqueta viewport para dispositivos móviles.</summary>
        Public Sub Habilitar_HTTPHEADERS_ViewPort(ByVal Pagina As Page, ByVal Com As cComunArea)
            If Pagina.Header Is Nothing Then Exit Sub
            Dim M As New HtmlMeta
            M.Name = "viewport"
            M.Content = "width=device-width, initial-scale=1"
            Pagina.Header.Controls.Add(M)
        End Sub

    End Module

End Namespace
