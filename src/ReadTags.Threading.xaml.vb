Imports System.Windows.threading

Partial Public Class ReadTags
    Inherits Global.System.Windows.Window

End Class
