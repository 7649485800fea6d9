' A dialog that picks either all pages, stored as 1 to 999, or a custom first and last page for
' the open window named "WPFTeamTagNumbers". On load it reads that window's StartPage and EndPage
' into the two text boxes, and Command1 validates them and writes them back before closing.
' Option1 and Option2 hide or show the range frame, and the key filters keep the boxes to digits.
' The load step also records a height-to-width ratio that the resize handler uses to keep the
' form's proportions.
Imports System.Windows

Public Class PageRange
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    Dim CallingWindow

    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim ExtraHeight As Double
    Dim FirstHeight As Double
    Dim FirstWidth As Double
    Dim FormJustLoaded As Boolean

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        Dim NewHeight As Double

        ' adjust the form height when the width is changed
        If FormJustLoaded = True Then
            ' With MyRatio 0.75 and width 400, this gives 0.75 * 400 + 45 = 345. ExtraHeight is 0,
            ' so the second term adds nothing.
            NewHeight = MyRatio * Me.Width + TitleHeight
            Me.Height = NewHeight + ExtraHeight * (Me.Width / FirstWidth)
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        Dim WindowName
        TitleHeight = 45 ' this is the guessed title bar height at 96 dpi
        Dim BorderHeight As Double = 6
        FirstHeight = 340 + BorderHeight ' this is the form height - manually measured from the upper edge to the bottom of the rectangle
        FirstWidth = Me.Width ' this is the form width
        Me.Height = Me.Height + BorderHeight ' adjust the form by the border height
        ' The ratio is taken after the border is added, so a form of 346 by 400 gives (346 - 45) /
        ' 400 = 0.7525.
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0

        Frame2.Visibility = Visibility.Hidden

        ' find the calling window name
        For Each WindowName In Application.Current.Windows
            If WindowName.Name = "WPFTeamTagNumbers" Then
                CallingWindow = WindowName
                Exit For
            End If
        Next
        Text1.Text = Str(CallingWindow.StartPage)
        Text2.Text = Str(CallingWindow.EndPage)
        ' Str puts a leading space before positive numbers, so " 1" and " 999" mean the full
        ' range. Any other pair selects Option2 and shows the range frame.
        If Text1.Text <> " 1" Or Text2.Text <> " 999" Then
            Option2.IsChecked = True
            Frame2.Visibility = Visibility.Visible
        End If

        ' specify that the form is initially loaded
        FormJustLoaded = True
        Me.Width *= SCREENMAG

    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    Private Sub Command1_Click()
        If ERRORTRAP Then On Error GoTo TrapError
        If Frame2.Visibility = Visibility.Visible Then
            ' error trap the start and end pages are in the range start page <= end page
            If CInt(Val(Text1.Text)) > CInt(Val(Text2.Text)) Then
                Beep()
                MESSAGEACTIVE = True
                MsgBox("You must have the last page greater than or equal to the first page.")
                Exit Sub
            Else
                CallingWindow.StartPage = CInt(Val(Text1.Text))
                CallingWindow.EndPage = CInt(Val(Text2.Text))
            End If
        Else
            ' A hidden frame means all pages, so the typed values are ignored.
            CallingWindow.StartPage = 1
            CallingWindow.EndPage = 999
        End If
        ' The dialog closes only on valid input. A bad range returns early and leaves it open.
        Close()
        Exit Sub
TrapError:
        SUBMESSAGE = "PageRange.Command1_Click"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Option1_ClickHandler() Handles Option1.Click
        Option1_Click()
    End Sub
    Private Sub Option1_Click()
        Frame2.Visibility = Visibility.Hidden
    End Sub

    Private Sub Option2_ClickHandler() Handles Option2.Click
        Option2_Click()
    End Sub
    Private Sub Option2_Click()
        Frame2.Visibility = Visibility.Visible
    End Sub

    Private Sub Text1_KeyPressHandler(sender As Object, e As Input.TextCompositionEventArgs) Handles Text1.PreviewTextInput
        ' Only the first character of the composed text is checked.
        Dim KeyAscii As Integer = AscW(e.Text)
        Text1_KeyPress(KeyAscii)
        e.Handled = (KeyAscii = 0)
    End Sub
    Private Sub Text1_KeyPress(ByRef KeyAscii As Integer)
        If ERRORTRAP Then On Error GoTo TrapError
        ' Code 8 is backspace. Any other non-digit is set to 0, which the handler turns into
        ' e.Handled so the character is dropped.
        If (KeyAscii < Asc("0") Or KeyAscii > Asc("9")) And KeyAscii <> 8 Then
            KeyAscii = 0
            Beep()
        End If
        Exit Sub
TrapError:
        SUBMESSAGE = "PageRange.Text1_KeyPress"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Text2_KeyPressHandler(sender As Object, e As Input.TextCompositionEventArgs) Handles Text2.PreviewTextInput
        Dim KeyAscii As Integer = AscW(e.Text)
        Text2_KeyPress(KeyAscii)
        e.Handled = (KeyAscii = 0)
    End Sub
    Private Sub Text2_KeyPress(ByRef KeyAscii As Integer)
        If ERRORTRAP Then On Error GoTo TrapError
        If (KeyAscii < Asc("0") Or KeyAscii > Asc("9")) And KeyAscii <> 8 Then
            KeyAscii = 0
            Beep()
        End If
        Exit Sub
TrapError:
        SUBMESSAGE = "PageRange.Text2_KeyPress"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub

    Public Sub StartReader()
    End Sub

End Class
