' A WPF dialog that lets the user pick one entry from List1 and passes the choice back through
' shared Code fields. Loading sets Code.SUBSTITUTION to "None" and the pointer to 0. OK stores the
' 1-based index and item text, then calls Code.READ_TAGS.ReturnFromSubstitute before closing;
' Cancel stores "None" and 0.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Input

Public Class Substitute

#Region " Windows Code"


    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single

    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim ExtraHeight As Double
    Dim FirstHeight As Double
    Dim FirstWidth As Double
    Dim FormJustLoaded As Boolean

    Private Sub Me_Sizechanged() Handles Me.SizeChanged

        ' Keep Height in proportion to width
        If FormJustLoaded = True Then
            Dim MyTemp = MyRatio * Me.Width + TitleHeight
            ' Example: width 400 and loaded height 302 give MyRatio (302-30)/400 = 0.68; widening
            ' to 800 gives 0.68*800+30 = 574, since ExtraHeight is 0.
            Me.Height = MyTemp + (ExtraHeight * (Me.Width / FirstWidth))
        End If

    End Sub
    Private Sub Form_Load() Handles Me.Loaded
        TitleHeight = 30
        Dim DecorationHeight As Double = 2
        FirstHeight = 340 + DecorationHeight
        FirstWidth = Me.Width
        Me.Height += DecorationHeight
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0
        ' Set last, so the height change above is not reshaped, while the width scaling below is.
        FormJustLoaded = True

        ' If any forms have moved off may need to setup new coordinates
        Me.Width *= Code.SCREENMAG

        ' Initialise the Substitute code
        Code.SUBSTITUTION = "None"
        Code.SUBSTITUTELISTPOINTER = 0

    End Sub
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    Private Sub Command1_Click()
        ' OK - get result and close the form

        If Code.ERRORTRAP = True Then On Error Resume Next

        ' The pointer is 1-based; no selection (-1) gives 0 and takes the "None" branch.
        Code.SUBSTITUTELISTPOINTER = List1.SelectedIndex + 1
        If Code.SUBSTITUTELISTPOINTER > List1.Items.Count Or List1.SelectedIndex < 0 Then
            Code.SUBSTITUTION = "None"
            Code.SUBSTITUTELISTPOINTER = 0
        Else
            Code.SUBSTITUTION = List1.Items.Item(List1.SelectedIndex).ToString
        End If
        Code.READ_TAGS.ReturnFromSubstitute()
        Me.Close()

        Code.SUBMESSAGE = "Substitute.Command1_Click"
        ' With ERRORTRAP on, errors are skipped and then logged here.
        If Err.Number <> 0 Then Code.ADDtoLOG()

    End Sub
    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Private Sub Command2_Click()
        ' Cancel - none selected
        Code.SUBSTITUTELISTPOINTER = 0
        Code.SUBSTITUTION = "None"
        Me.Close()
    End Sub
    Private Sub List1_DblClickHandler(sender As Object, e As MouseButtonEventArgs) Handles List1.PreviewMouseDown
        ' A left double-click acts as OK.
        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then Command1_Click()
    End Sub

#End Region

#Region " USER DEFINED FUNCTIONS"

    Sub StartReader()

    End Sub

#End Region

End Class
