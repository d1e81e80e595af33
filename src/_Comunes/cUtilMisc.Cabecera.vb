Imports System.Drawing
Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>Ejecuta el script cuando la página termina de cargar.</summary>
        Public Sub AniadirScriptEnOnload(ByVal Pagina As Page, ByVal Script As String)
            Pagina.ClientScript.RegisterStartupScript(GetType(cUtilMisc), "onload" & Script.GetHashCode, "window.addEventListener('load', function () { " & Script & "; });", True)
        End Sub

        Public Function ColorACss(ByVal Color As Color) As String
            Return String.Format("#{0:X2}{1:X2}{2:X2}", Color.R, Color.G, Color.B)
        End Function

        Public Sub LogError(ByVal Com As cComunArea, ByVal Mensaje As String)
            Com.Log(Mensaje, "ERROR")
        End Sub

        ''' <summary>Las herramientas de diseño necesitan el modelo de datos responsive: True si aún no lo es.</summary>
        Public Function ModeloDeDatosActualizado_ParaDiseno(ByVal Com As cComunArea) As Boolean
            Return Not cEsquemaXMLGenerador.ComprobarSiElModeloDeDatosEsResponsive(Com)
        End Function

    End Module

End Namespace
