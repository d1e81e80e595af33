' Declares an empty page class in the ASP namespace.
Imports System.Web
Imports _Comunes.cUtilCadena
Imports _Comunes.LibreriaClases
Imports Apunte = _Apunte


Namespace ASP

    Public Class DefaultAux
        Inherits System.Web.UI.Page


    End Class

End Namespace
