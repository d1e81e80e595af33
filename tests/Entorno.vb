Imports System.Collections.Specialized
Imports _Apunte

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The application's common area built in-process, as Inicializar_ComunAreaYBD_ builds it, on the
''' database of the program started by the README (APUNTE_CONEXION overrides the connection).
''' </summary>
Public Module Entorno
    Public ReadOnly Conexion As String = If(Environment.GetEnvironmentVariable("APUNTE_CONEXION"),
        "Data Source=127.0.0.1,1433;Initial Catalog=apunte;User ID=apunte;Password=apunte;Pooling=true;")

    Public Function NuevoComunArea(Optional ByVal Idioma As String = Nothing) As cComunArea
        Dim Ajustes As New NameValueCollection From {{"AppPorDefecto", "apunte"}, {"Conexion_apunte", Conexion}}
        Dim Mensaje As String = ""
        Dim Com = _Comunes.cUtilMisc.Inicializar_ComunAreaYBD_(AppDomain.CurrentDomain.BaseDirectory, Ajustes, Mensaje, Nothing)
        Assert.True(Com IsNot Nothing, Mensaje)
        If Idioma IsNot Nothing Then Com = New cComunArea("apunte", Com.BaseDatos, Idioma)
        Return Com
    End Function
End Module
