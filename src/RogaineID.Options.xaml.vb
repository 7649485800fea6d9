Option Strict Off
Option Explicit On

Partial Public Class RogaineID
    Inherits System.Windows.Window

End Class
