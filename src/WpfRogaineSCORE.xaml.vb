Imports System.Windows.Markup
Imports System.IO

' Expression blend has problems with partial classes in a different file!  *********************************************
Partial Public Class RogaineID
    Inherits System.Windows.Window

#Region " Windows Form Designer generated code "

    'Delegate to update screen.
    Private Delegate Sub UpdateUI()

#End Region

#Region " Form1 Controls and Variables"


#End Region

End Class
