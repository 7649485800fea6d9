Option Explicit On
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Windows.Xps.Packaging
Imports System.Math
Imports System.Windows.Forms
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents.FixedPage
Imports System.Windows.Xps
Imports System.Windows.Markup
Imports System.Windows.Annotations
Imports System.Windows.Ink

Partial Public Class TeamTagNumbers
   Inherits System.Windows.Window

End Class
