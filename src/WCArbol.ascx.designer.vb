Option Strict On
Option Explicit On


Partial Public Class WCArbol

End Class
