' Shows the shared HELPTEXT in a text box, lets the user scale its font, and sends its contents
' line by line to the shared print routines. Loading captures the text box's starting font size,
' and each font menu click rescales it and reloads the text. Mouse moves over the text box or
' Label2 set the shared TEXTHOT flag, while moves over the window or Label1 clear it. Closing
' clears TEXTVISIBLE and TEXTHOT and sets HELPFORMUSED.
Option Compare Binary
Option Explicit On
Option Infer Off

Public Class TextWindow
    Public NewTitle As String
    Public Callingform As Object
    ''' <summary>
    ''' Reapplied by LoadLines each time it runs; each menu click multiplies or divides it by 1.2,
    ''' so 12 becomes 14.4 and then returns to 12.
    ''' </summary>
    Private MyFontSize As Double
    Private Reply As Integer
    Private KeyCode As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X As Single
    Private Y As Single
    Public LastWindow As Object
    Public KeepFocus As Boolean
    ''' <summary>
    ''' True only while Form_Resize sets sizes, so the label mouse-move handlers do nothing during
    ''' that span.
    ''' </summary>
    Private ResizeFlag As Boolean

    Private Sub Form_Deactivate()
        TEXTHOT = False
        ' WPFAutoTagNums windows are closed only when Callingform has this name.
        If Callingform.Name = "WPFAssign Tag numbers" Then
            For Each TagNumsWindow As System.Windows.Window In System.Windows.Application.Current.Windows
                If TagNumsWindow.Name = "WPFAutoTagNums" Then
                    TagNumsWindow.Close()
                End If
            Next
        End If
    End Sub

    Private Sub Form_Actvated() Handles MyBase.Activated
        If NewTitle <> "" Then
            Title = NewTitle
        End If
    End Sub

    Private Sub Form_LoadHandler() Handles MyBase.Loaded
        Form_Load()
    End Sub

    Private Sub Form_Load()
        KeepFocus = False
        ResizeFlag = False
        ' Captured before LoadLines runs, so the first load keeps the font size the text box
        ' already has.
        MyFontSize = Text1.FontSize
        LoadLines()
        If NewTitle <> "" Then
            Title = NewTitle
        End If
    End Sub

    Public Sub LoadLines()
        Text1.Text = ""
        Text1.FontSize = MyFontSize
        Text1.Text = HELPTEXT
    End Sub
    Private Sub BiggerFont() Handles MnuBigFont.Click
        MyFontSize *= 1.2
        LoadLines()
    End Sub
    Private Sub SmallerFolt() Handles MnuSmallFont.Click
        MyFontSize /= 1.2
        LoadLines()
    End Sub

    Private Sub Form_MouseMoveHandler() Handles MyBase.MouseMove
        Form_MouseMove()
    End Sub

    Private Sub Form_MouseMove()
        TEXTHOT = False
    End Sub

    Private Sub TextWindow_Resize(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        Form_Resize()
    End Sub

    Private Sub Form_Resize()
        ResizeFlag = True
        ' Keeps fixed margins of 82 and 130 inside the window, so a width of 500 gives 418;
        ' Math.Max stops the sizes going negative on a very small window.
        Text1.Width = Math.Max(0, Width - 82)
        Text1.Height = Math.Max(0, Height - 130)
        ResizeFlag = False
    End Sub

    Private Sub Form_UnloadHandler(sender As System.Object, e As System.EventArgs) Handles Me.Closing
        Form_Unload()
    End Sub

    Private Sub Form_Unload()
        TEXTVISIBLE = False
        TEXTHOT = False
        HELPFORMUSED = True
    End Sub

    Private Sub Label1_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Label1.MouseMove
        Label1_MouseMove()
    End Sub

    Private Sub Label1_MouseMove()
        On Error Resume Next
        If ResizeFlag = True Then Exit Sub
        ' Focus goes back to LastWindow only if the pointer had been over the text area and
        ' KeepFocus is off; an error here, such as LastWindow being Nothing, is ignored.
        If TEXTHOT And Not KeepFocus Then LastWindow.Focus()
        TEXTHOT = False
    End Sub

    Private Sub Label2_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Label2.MouseMove
        Label2_MouseMove()
    End Sub

    Private Sub Label2_MouseMove()
        If ResizeFlag = True Then Exit Sub
        TEXTHOT = True
    End Sub

    Private Sub Text1_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Text1.MouseMove
        TEXTHOT = True
    End Sub

    Public Sub StartReader()
    End Sub

    Private Sub MnuDebugPrint_Click(sender As System.Object, e As System.EventArgs) Handles MnuDebugPrint.Click
        DebugPrint()
    End Sub

    ''' <summary>
    ''' The debug and printer menu entries differ only in the PRINTDEBUG value set before the shared
    ''' print routine runs.
    ''' </summary>
    Private Sub DebugPrint()
        PRINTDEBUG = True
        PrintTheScreen()
    End Sub

    Private Sub MnuPrint_Click(sender As System.Object, e As System.EventArgs) Handles MnuPrint.Click
        PrinterPrint()
    End Sub

    Private Sub PrinterPrint()
        PRINTDEBUG = False
        PrintTheScreen()
    End Sub

    Private Sub PrintTheScreen()
        If ERRORTRAP Then On Error Resume Next
        ' Emptied before every print, so earlier output is not sent again.
        ReDim DEBUGPRINTLINES(0), PRINTBUFFER(0)
        Dim Ipos As Integer
        Dim X As String
        Dim S As String = Text1.Text
        Dim NewLine As String = Chr(13) & Chr(10)
        ' Sends one line per CR LF, dropping both; empty text sends no lines, but ENDPRINT still runs.
        While S <> ""
            Ipos = InStr(S, NewLine)
            If Ipos = 0 Then
                X = S
                S = ""
            Else
                X = Strings.Left(S, Ipos - 1)
                ' For "ab" & CR LF & "cd", Ipos is 3, X is "ab" and the remainder keeps 6 - 3 - 1
                ' = 2 characters, "cd".
                S = Right(S, Len(S) - Ipos - 1)
            End If
            SENDPRINT(X)
        End While
        ENDPRINT()
        DoDummyPrint()
        SPEAK("ding")
        SUBMESSAGE = "TextWindow.MnuPrint_Click"
        ' Only reached with an error still set when ERRORTRAP allowed execution to carry on, and
        ' SUBMESSAGE names the source for the log.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
