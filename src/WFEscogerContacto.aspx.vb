' Code-behind for a page class that declares no members of its own.
Imports System.Web.UI
Imports _Apunte

Public Class WFSelectorContactos
    Inherits System.Web.UI.Page
End Class
