Imports System.Runtime.ExceptionServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports System.Windows.Xps
Imports System.Printing
Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

End Class
