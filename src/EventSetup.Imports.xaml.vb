Imports System.Printing
Imports System.Windows.Xps
Imports System.Data.OleDb
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class EventSetup
    Inherits System.Windows.Window

End Class
