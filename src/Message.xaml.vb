' Keeps the window's shape fixed: the load handler adds 3 to the height and stores the ratio of
' the height below a 34-unit title to the width, and each later resize sets the height from the
' width using that ratio.
Imports System.Windows.Threading

Public Class Message
    Public CallingForm As Object
    Private MyRatio As Double
    Private TitleHeight As Double
    Private FormJustLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_Sizechanged() Handles MyBase.SizeChanged
        If FormJustLoaded Then
            Dim db As Double = (MyRatio * Me.Width) + TitleHeight
            Me.Height = db
        End If
    End Sub

    Private Sub Form_Load() Handles MyBase.Loaded
        TitleHeight = 34
        Dim db As Double = 3
        Me.Height += db 'make form slightly larger to get square icons
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        FormJustLoaded = True
    End Sub
End Class
