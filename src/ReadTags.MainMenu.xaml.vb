Imports System.IO.Ports  ' to access the serial ports
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Threading
Imports System.Windows.Controls

Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region " MAIN MENU "

#End Region ' MAIN MENU

End Class
