' Shows the lines held in LABELLINES as a scrolling block of large monospaced text under two
' header lines and a rule. Label_Resize picks a font size from the label width and works out how
' many lines fit. LoadDisplay rebuilds the label from LineStartIndex onward and moves the start
' forward. Timer2 keeps calling LoadDisplay until the end is passed, then tells READ_TAGS to stop
' rolling. Timer1 delays Label_Resize after a window size change, and ADDLINES builds padded lines
' from Code.CURRENT_LINE.
Imports System.Windows
Imports System.Windows.Media

Public Class ScrollWindow

#Region " WPF/Windows Form Designer generated code "

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region
    ''' <summary>
    ''' Element 0 is never shown, because display starts at index 1, so the real lines run from 1 to
    ''' UBound.
    ''' </summary>
    Public LABELLINES() As String
    Dim LocalFont As Integer ' font to be used in this screen
    Dim Xleft As Long
    Dim Ytop As Long
    Dim Xwidth As Long
    Dim Yheight As Long
    Dim LinesVisible As Integer
    Dim LineStartIndex As Integer
    Dim LinesMax As Integer
    Dim FirstLoad As Boolean
    Dim WriteHeight As Single
    Dim ShowLines() As String     ' used for actual display
    Dim Timer1 As System.Windows.Threading.DispatcherTimer      ' scaling setup
    Dim Timer2 As System.Windows.Threading.DispatcherTimer     ' control scroll

    ' ------------------------------------------------------------------------
    Private Sub Form_Load() Handles Me.Loaded
        ' Resetting to one element empties both arrays, so UBound is 0 until ADDLINES adds lines.
        ReDim LABELLINES(0)
        ReDim ShowLines(0)
        LineStartIndex = 1
        Printing.ScrollOpen = True
        Label_Resize()

        LineStartIndex = 1
        LoadDisplay()

        AddHandlersInFormLoad()

        'SET RESULT_S for calls to SHOW_TEAM and SHOW_COMPETITOR TO POP UP RESULTS

        Dim DI As Boolean = False

        ' Reuses an open window named "WPFResults" as RESULT_S, and makes a new Results only when
        ' none is found.
        For Each Window As Window In Application.Current.Windows
            If Window.Name = "WPFResults" Then
                RESULT_S = Window
                DI = True
            End If
        Next

        If Not DI Then
            Dim A As New Results
            RESULT_S = New Results
        End If

        ' Label_Resizer does nothing until this flag is set, so size changes during loading don't
        ' start Timer1.
        FirstLoad = True
        Label_Resizer()

    End Sub
    ' ------------------------------------------------------------------------
    Private Sub AddHandlersInFormLoad()
        Timer1 = New Windows.Threading.DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick

        Timer2 = New Windows.Threading.DispatcherTimer
        Timer2.Interval = TimeSpan.FromMilliseconds(500)
        AddHandler Timer2.Tick, AddressOf Timer2_Tick
    End Sub
    ' ------------------------------------------------------------------------
    Public Sub ResumeScroll()
        ' Starts the scroll again from the first real line and works out the font and line counts
        ' again, which also turns Timer2 back on.
        LineStartIndex = 1
        Label_Resize()
    End Sub
    ' --------------------------------
    Private Sub Timer2_Tick()
        ' ----- increment scroll
        Timer2.Interval = TimeSpan.FromMilliseconds(ScrollPause)
        LoadDisplay()
    End Sub
    ' --------------------------------
    Private Sub Label_Resizer() Handles Me.SizeChanged
        If FirstLoad Then
            ' Leaves a margin around the label, and the height is kept at zero or more for very
            ' small windows.
            Label1.Width = Me.Width - 28
            Label1.Height = Math.Max(0, Me.Height - 50)
            ' Timer1 runs Label_Resize once, 100 ms later, and then turns itself off, so the slow
            ' font search runs on the tick and not inside the size event.
            Timer1.IsEnabled = True
        End If
    End Sub
    ' --------------------------------
    Private Sub Label_Resize()

        Dim calcLength As Double

        ' ------------------------------ find optimum font choice
        On Error Resume Next

        ' choose a high font here, then decrease the font size successively until the text fits within the available width

        Dim ci = Globalization.CultureInfo.CurrentCulture
        Dim BaseLine As Double
        Dim TEXTWIDTH As Double
        Dim LocalFontFamily As String
        Dim Yscale As Double

        LocalFontFamily = "Lucida Console"

        TEXTWIDTH = Me.Label1.Width
        Dim TEXTHEIGHT As Double = Me.Label1.Height

        ' Starts at 36 and lowers the size by one until LOCALFONTHEIGHT times LineLength fits the
        ' label width, stopping at 2. For example, with LineLength 40 and width 1000, 36 gives
        ' 1440, which is too wide, and 25 gives 1000, which fits.
        Dim LOCALFONTHEIGHT As Integer = 36
        LocalFont = 36
        Dim LocalBrush As Media.Brush = Brushes.Black
        Dim FTEXT As Media.FormattedText
        Dim TEXTINCH As Double

        Do
            Dim TESTMESSAGE As String = "A B C D E 1234567890"
            FTEXT = New Media.FormattedText(TESTMESSAGE, ci, FlowDirection.LeftToRight, New Media.Typeface(LocalFontFamily), LOCALFONTHEIGHT * 96 / 72, LocalBrush)
            FTEXT.SetFontWeight(FontWeights.Normal, 0, Len(TESTMESSAGE))
            BaseLine = FTEXT.Height                            ' height
            calcLength = FTEXT.Width                           ' calculated length
            TEXTINCH = CInt(Math.Ceiling(calcLength / 20))

            If (LOCALFONTHEIGHT * LineLength) > TEXTWIDTH Then
                ' font too wide
            Else
                ' font OK
                Exit Do
            End If

            LOCALFONTHEIGHT = LOCALFONTHEIGHT - 1

        Loop Until LOCALFONTHEIGHT <= 2

        ' Scales the size that fits by 1.7. For example, 25 gives 42.5, which the Integer keeps as
        ' 42. BaseLine, measured at the last size tried, gets the same scaling.
        LOCALFONTHEIGHT = 1.7 * LOCALFONTHEIGHT    ' set text height

        BaseLine = CInt(1.7 * BaseLine)

        LocalFont = LOCALFONTHEIGHT

        ' ----------------------------------------- ON EXIT CALCULATE LINES on screen
        Yscale = 1
        ' For example, with a height of 600 and a BaseLine of 40, LinesVisible is 15 - 3 = 12 and
        ' LinesMax is 15 - 1 = 14.
        LinesVisible = CInt(Math.Floor(TEXTHEIGHT / Math.Ceiling(BaseLine) * Yscale)) - 3
        LinesMax = CInt(Math.Ceiling(TEXTHEIGHT / Math.Floor(BaseLine) * Yscale)) - 1

        LoadDisplay()   ' LOAD ARRAY OF DISPLAYS
        Timer2.IsEnabled = True

    End Sub
    ' --------------------------------
    Private Sub LoadDisplay()
        Dim I As Integer
        Dim BYTE0 As String
        Dim SAVE_MESSAGE As String
        Dim LOCALMESSAGE As String = " LoadDisplay. "

        ' Adds this routine's tag to SUBMESSAGE while it runs. The old text is put back only if no
        ' error was recorded, so ADDtoLOG sees the tag.
        SAVE_MESSAGE = SUBMESSAGE
        If InStr(SUBMESSAGE, LOCALMESSAGE) = 0 Then
            SUBMESSAGE = SUBMESSAGE & LOCALMESSAGE
        End If
        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' Keeps its value between calls and counts the extra ticks before the scroll ends.
        Static Counter As Integer = 0

        Me.Label1.Inlines.Clear()
        Me.Label1.Inlines.Add(New Windows.Documents.Run(SCROLLHEADER & vbCrLf))
        Me.Label1.Inlines.Add(New Windows.Documents.Run(SCROLLHEADER1 & vbCrLf))
        Ytop += CLng(WriteHeight)

        ' Repeats one character 4 × 4 × 4 = 64 times to make the rule under the headers.
        BYTE0 = Chr(175)
        BYTE0 = BYTE0 & BYTE0 & BYTE0 & BYTE0
        BYTE0 = BYTE0 & BYTE0 & BYTE0 & BYTE0
        BYTE0 = BYTE0 & BYTE0 & BYTE0 & BYTE0
        Dim EP1 As String = BYTE0

        Me.Label1.Inlines.Add(New Windows.Documents.Run(EP1 & vbCrLf))

        For I = LineStartIndex To UBound(LABELLINES)
            Me.Label1.Inlines.Add(New Windows.Documents.Run(LABELLINES(I) & vbCrLf))
        Next I
        ' Every inline, headers included, gets the font size from Label_Resize.
        For I = 0 To Me.Label1.Inlines.Count - 1
            Me.Label1.Inlines.ElementAtOrDefault(I).FontSize = LocalFont
        Next
        ' When there are more lines than fit, the start moves ahead by ScrollLines each tick.
        ' After it passes the last line, the second such tick stops Timer2 and signals READ_TAGS.
        If LinesMax < UBound(LABELLINES) Then
            LineStartIndex += ScrollLines
            If LineStartIndex > UBound(LABELLINES) Then
                Counter = Counter + 1
                If Counter > 1 Then   '  number of extra calls if pause set
                    Counter = 0
                    Timer2.IsEnabled = False
                    READ_TAGS.ReturnFromRolling()   ' SEND SIGNAL TO MAIN MENU FORM TO STOP ROLLING
                End If
            End If

        Else
            ' When all lines fit, nothing moves, and the third tick ends the display.
            Counter = Counter + 1
            If Counter >= 3 Then   '  number of extra calls if pause set
                Counter = 0
                Timer2.IsEnabled = False
                READ_TAGS.ReturnFromRolling()   ' SEND SIGNAL TO MAIN MENU FORM TO STOP ROLLING

            End If

        End If

        If Err.Number <> 0 Then
            Call ADDtoLOG()
        Else
            SUBMESSAGE = SAVE_MESSAGE
        End If

    End Sub
    ' --------------------------------
    Private Sub Timer1_Tick()
        Label_Resize()
        Timer1.IsEnabled = False
    End Sub
    ' --------------------------------
    Public Sub ADDLINES()
        Dim LOCChar As String
        Try
            ' UBound fails on an array that was never sized, and the Catch then gives it one
            ' element.
            If UBound(LABELLINES) = 0 Then
                ReDim LABELLINES(0)
            End If
        Catch ex As Exception
            ReDim LABELLINES(0)
        End Try

        LOCChar = ""
        ' Each pass takes one field through Strip1Tab and pads whatever BYTE0 then holds into
        ' fixed columns. The loop ends when CURRENT_LINE is empty.
        Do While Len(Code.CURRENT_LINE) > 0
            Strip1Tab()
            If Len(Code.CURRENT_LINE) = 0 Then
                LOCChar = LOCChar & BYTE0
                Exit Do
            End If
            ' Fields shorter than 8 are padded to 8, or to 16 if they start with "TEAM". Fields of
            ' 8 to 15 are padded to 16, and longer fields stay as they are. For example, "Team A"
            ' becomes "Team A" followed by 10 spaces.
            If Len(BYTE0) < 8 Then  ' USE BYTE0 HERE  NOT CHAR
                BYTE0 = Strings.Left(BYTE0 & "        ", 8)
                If Strings.Left(UCase(BYTE0), 4) = "TEAM" Then
                    BYTE0 = Strings.Left(BYTE0 & "                ", 16)
                End If
            ElseIf Len(BYTE0) < 16 Then  ' USE BYTE0 HERE  NOT CHAR
                BYTE0 = Strings.Left(BYTE0 & "                ", 16)
            End If


            LOCChar = LOCChar & BYTE0
        Loop

        ' Adds the built text as a new last element, so lines are shown in the order they were
        ' added.
        ReDim Preserve LABELLINES(UBound(LABELLINES) + 1)
        LABELLINES(UBound(LABELLINES)) = LOCChar

    End Sub

    Private Sub ScrollWindow_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        ' Clears the open flag and stops both timers, so no further tick calls LoadDisplay after
        ' the window closes.
        Printing.ScrollOpen = False
        Me.Timer1.Stop()
        Me.Timer1.IsEnabled = False
        Me.Timer2.Stop()
        Me.Timer2.IsEnabled = False
        READ_TAGS.CLoseRolling()

    End Sub
End Class
