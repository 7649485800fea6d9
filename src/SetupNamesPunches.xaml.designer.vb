Imports System.Windows.Controls
Imports System.Windows.Shapes

Partial Public Class SetupPunches
    Inherits System.Windows.Window

    Friend WithEvents Text8_5 As TextBox
    Friend WithEvents Text8_6 As TextBox
    Friend WithEvents Text8_7 As TextBox
    Friend WithEvents Text8_8 As TextBox
    Friend WithEvents Text8_9 As TextBox
    Friend WithEvents Text8_10 As TextBox
    Friend WithEvents Text8_11 As TextBox
    Friend WithEvents Text8_12 As TextBox
    Friend WithEvents Text8_13 As TextBox
    Friend WithEvents Text8_14 As TextBox
    Friend WithEvents Text8_15 As TextBox
    Friend WithEvents FlashOptionsBackground As Rectangle
    Friend WithEvents Check2 As CheckBox
    Friend WithEvents Check13 As CheckBox
    Friend WithEvents Check4 As CheckBox
    Friend WithEvents Frame12 As Frame
    Friend WithEvents Frame12Label As Label
    Friend WithEvents Option5 As RadioButton
    Friend WithEvents Option6 As RadioButton
    Friend WithEvents Label7 As Label
    Friend WithEvents Command8 As Button
    Friend WithEvents Frame9 As Frame
    Friend WithEvents Text6 As TextBox
    Friend WithEvents Frame10 As Frame
    Friend WithEvents Text17 As TextBox
    Friend WithEvents Text7 As TextBox
    Friend WithEvents Check1Background As Rectangle
    Friend WithEvents Check1 As CheckBox
    Friend WithEvents Command6 As Button
    Friend WithEvents Label9 As Label
End Class
