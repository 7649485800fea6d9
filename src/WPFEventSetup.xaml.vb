Imports System.Data.OleDb
Imports System.printing.PrintQueue
Imports System.printing.PrintTicket
Imports System.printing
Imports System.Windows.Media.Visual
Imports System.Windows.Markup
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Management
Imports System.Math

Partial Public Class EventSetup
    Inherits System.Windows.Window

End Class
