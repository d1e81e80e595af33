Namespace ASP

    ''' <summary>
    ''' Adds nothing to HttpApplication here; it only names the application class.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication

    End Class

End Namespace
