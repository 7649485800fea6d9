' Handles part of the event setup window: loading it, leaving course setup, saving punch options,
' colouring the duration frame, and the press-and-hold buttons that step a time up or down. On
' load the window builds the two DispatcherTimers, fills the Text8 array, loads options and the
' event reference time, and sets default course start and finish times. Each hold button's
' mouse-down stores a direction in TimeScroll, calls TimeClick once and starts Timer5 after an 800
' ms delay. Timer5_Tick then repeats TimeClick until any mouse-up calls MouseIsUp. Timer1 drives
' the flashing status message in Label3. The methods share module-level globals rather than
' parameters.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class EventSetup
    Inherits System.Windows.Window

    ''' <summary>
    ''' QuitButton is set True at the start and put back to False only on Cancel, so the window
    ''' keeps its quit state unless the user cancels the prompt.
    ''' </summary>
    Private Sub ExitCOURSEsetup()
        If ERRORTRAP Then On Error Resume Next
        RogaineID.QuitButton = True
        HasCourseChanged()
        Dim oldcurrentcourse As String
        Dim oldselectedcourse As String
        ' Takes the stored line and list name of the last selected course. When CourseIndex is
        ' past the array or nothing is selected, it compares against an empty line and takes the
        ' name from Text4.
        If CourseIndex <= UBound(CourseInfo) And LastListIndex <> -1 Then
            oldcurrentcourse = CourseInfo(CourseIndex)
            oldselectedcourse = List3.Items(LastListIndex).ToString()
        Else
            oldcurrentcourse = ""
            oldselectedcourse = Text4.Text
        End If
        ' If the reference label is blank, it is restored from SavedText1 and HoldLine becomes the
        ' current line, so the comparison below sees no change and no prompt appears.
        If RefTimeLabel.Content = "" Then
            RefTimeLabel.Content = SavedText1 : oldcurrentcourse = HoldLine
        End If
        ' Without a saved reference time there is nothing to compare, so the method leaves before
        ' CheckForStoreChanges and logging.
        If SavedText1 = "" Then
            Exit Sub
        End If
        ' Prompts only when HoldLine differs from the stored course line, the course is not "New",
        ' and the reference label parses as a date.
        If HoldLine <> oldcurrentcourse And oldselectedcourse <> "New" And IsDate(RefTimeLabel.Content) Then
            MESSAGEACTIVE = True
            Reply = MsgBox(oldselectedcourse & " has been changed. Do you want to keep the changes?", vbYesNoCancel, "COURSE CHANGED")
            ' Yes stores the displayed values and hides Command6. No only hides Command6. Cancel
            ' reselects the previous list entry with List3Flag cleared, clears QuitButton and
            ' exits, so the window stays open.
            Select Case Reply
                Case vbYes
                    ReadDisplay2Store()
                    Command6.Visibility = Windows.Visibility.Hidden
                Case vbNo
                    Command6.Visibility = Windows.Visibility.Hidden
                Case Else
                    List3Flag = False
                    List3.SelectedIndex = LastListIndex
                    RogaineID.QuitButton = False
                    Exit Sub
            End Select
        End If
        CheckForStoreChanges()
        ClickCOURSEHot = False
        SUBMESSAGE = "EventSetup.ExitCOURSEsetup"
        ' Errors are caught here only when ERRORTRAP enabled On Error Resume Next. SUBMESSAGE is
        ' set first so ADDtoLOG can record which routine failed.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes Punch_Options.txt in PARENTPATH, overwriting it, and copies lines one to twenty into
    ''' PUNCHORIGINAL(1..20). The final Timeshift line is written to the file but is not copied into
    ''' the array.
    ''' </summary>
    Private Sub SavePunchOptions()
        If ERRORTRAP Then On Error Resume Next
        ReDim PUNCHORIGINAL(21)
        WRITEFILENUMBER = FreeFile()
        ' The first line is WINDOWPICKER formatted by NZtoAussie. Form_Load later shows
        ' PUNCHORIGINAL(1) as the reference time.
        WRITE_LINE = NZtoAussie(WINDOWPICKER)
        PUNCHORIGINAL(1) = WRITE_LINE
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\Punch_Options.txt", OpenMode.Output)
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        ' CLOCKMARGIN is held in sixteenths of a second, so a value of 32 is written as "2 =
        ' Acceptable Clock tolerance in Seconds."
        WRITE_LINE = CStr(CLOCKMARGIN / 16) & " = Acceptable Clock tolerance in Seconds."
        PUNCHORIGINAL(2) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        WRITE_LINE = BATTERYMARGIN & "   Volts  Lowest Battery Limit."
        PUNCHORIGINAL(3) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        ' Builds three flag digits in the order Check2, Check13, Check4. For example, checked,
        ' unchecked, checked gives "101", followed by a tab and the label.
        If Check2.IsChecked Then
            WRITE_LINE = "1"
        Else
            WRITE_LINE = "0"
        End If
        If Check13.IsChecked Then
            WRITE_LINE = WRITE_LINE & "1"
        Else
            WRITE_LINE = WRITE_LINE & "0"
        End If
        If Check4.IsChecked Then
            WRITE_LINE = WRITE_LINE & "1"
        Else
            WRITE_LINE = WRITE_LINE & "0"
        End If
        WRITE_LINE = WRITE_LINE & vbTab & "FLASH options"
        PUNCHORIGINAL(4) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        ' Writes sixteen course lines keyed by the last hex digit of the index. For example, i =
        ' 10 gives "Course A =" plus the text of Text8(10). These land in PUNCHORIGINAL(5) to
        ' (20). Text8 is filled in Form_Load, so this must run after loading.
        For i As Integer = 0 To 15
            WRITE_LINE = "Course " & Right(Dec2Hex(CStr(i)), 1) & " =" & Text8(i).Text
            PUNCHORIGINAL(i + 5) = WRITE_LINE
            Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        Next i
        WRITE_LINE = "Timeshift=" & CStr(TIMESHIFT)
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "EventSetup.SavePunchOptions."
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub StartReader()
    End Sub

    Private Sub Frame2Color()
        If ERRORTRAP Then On Error Resume Next

        Dim R, G, B, i, H, L, S, X, Y, Z, DurationHours, DurationMinutes, DurationSeconds As Long
        Dim ColorCode As Integer
        Dim starttime, endtime As Date
        Dim ba, bb, bg, br As Byte
        Dim Hoo As Brush
        Dim newcolor As System.Drawing.Color

        starttime = Label16.Content
        endtime = Label17.Content
        DurationMins = DateDiff(DateInterval.Minute, starttime, endtime)
        ' Ticks are 100 ns units, so dividing by 10,000,000 gives seconds. Minutes and hours are
        ' then truncated with Int. DurationMins is set separately from DateDiff.
        DurationSeconds = CType((endtime.Ticks - starttime.Ticks) / 10000000, Int64)
        DurationMinutes = Int(DurationSeconds / 60)
        DurationHours = Int(DurationMinutes / 60)

        ba = 255
        br = 0
        bg = 0
        bb = 0

        ' The colour ramps with duration. Zero or less is pure red. Up to an hour, red falls from
        ' 255 (4.25 × 60 = 255) while green rises to 128; for example, 30 min gives red 127 and
        ' green 64. Green climbs to 191 at 6 h and to 255 at 12 h. Red then returns to reach
        ' yellow at 24 h. Over the next hour green fades and blue rises, and beyond 25 h the
        ' colour is magenta.
        If DurationMinutes <= 0 Then
            br = 255
        ElseIf DurationMinutes <= 60 Then
            br = Fix(255 - DurationMinutes * 4.25)
            bg = Fix(128 * DurationMinutes / 60)
        ElseIf DurationMinutes <= 360 Then
            bg = 128 + Fix(63 * (DurationMinutes - 60) / 300)
        ElseIf DurationMinutes <= 720 Then
            bg = 192 + Fix(63 * (DurationMinutes - 360) / 360)
        ElseIf DurationMinutes <= 24 * 60 Then
            bg = 255
            br = Fix(255 * (DurationMinutes - 720) / (720))
        ElseIf DurationMinutes <= 25 * 60 Then
            br = 255
            bg = Fix(255 * (25 * 60 - DurationMinutes) / (60))
            bb = Fix(255 * (DurationMinutes - (24 * 60)) / (60))
        Else
            br = 255
            bb = 255
        End If
        ' Packs alpha, red, green and blue as hex pairs into one ARGB value. Alpha 255 pushes it
        ' above 2^31 − 1, so 2^32 is subtracted to fit a signed Integer.
        X = CLng("&H" & Right("00" & Hex(ba), 2) & Right("00" & Hex(br), 2) & Right("00" & Hex(bg), 2) & Right("00" & Hex(bb), 2))
        If X > 2 ^ 31 - 1 Then X = X - 2 ^ 32
        ColorCode = CInt(X)
        Hoo = New SolidColorBrush(Color.FromRgb(br, bg, bb))
        Frame2.Background = Hoo
        TextHours.Text = DurationHours.ToString
        ' Hours show the full total, while minutes are reduced mod 60 and zero-padded. For
        ' example, 125 minutes shows hours 2 and minutes "05".
        DurationMinutes = DurationMinutes Mod 60
        TextMinutes.Text = DurationMinutes.ToString
        TextMinutes.Text = Right("00" & TextMinutes.Text, 2)

        SUBMESSAGE = "EventSetup.Frame2Color"
        If Err.Number <> 0 Then Call ADDtoLOG()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Press-and-hold starts here: one immediate step through TimeClick, then Timer5 fires after
    ''' 800 ms and Timer5_Tick keeps stepping. This group uses the "Negg/Poss" spellings of
    ''' TimeScroll, while Command2–5 and Button1–4 use "Neg/Pos".
    ''' </summary>
    Private Sub Command9_ClickHandler() Handles Command9.PreviewMouseLeftButtonDown
        TimeScroll = "NeggMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    ''' <summary>
    ''' This mouse-up handles any button's release, unlike Command2–5, which react only to the left
    ''' button's release.
    ''' </summary>
    Private Sub Command9_MouseUp() Handles Command9.PreviewMouseUp
        MouseIsUp()
    End Sub
    ''' <summary>
    ''' Reads Label6 into DURATIONSECONDS through the shared TIMEINTEXT and converts back after the
    ''' change. The value never drops below zero: at 45 seconds the method exits without changing
    ''' anything.
    ''' </summary>
    Private Sub Command9_Click()
        ' Decrement minutes
        If ERRORTRAP Then On Error Resume Next
        TIMEINTEXT = Trim(Label6.Text)
        DurationText2Seconds()
        If DURATIONSECONDS < 60 Then Exit Sub
        DURATIONSECONDS = DURATIONSECONDS - 60
        Seconds2DuratonText()
        Label6.Text = Trim(TIMEINTEXT)
        TextHours.Text = D_Hours
        TextMinutes.Text = D_Minutes
        HasCourseChanged()
        SUBMESSAGE = "EventSetup.Command9_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Command10_ClickHandler() Handles Command10.PreviewMouseLeftButtonDown
        TimeScroll = "NeggHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command10_MouseUp() Handles Command10.PreviewMouseUp
        MouseIsUp()
    End Sub
    ''' <summary>
    ''' Durations under one hour are left unchanged rather than being clamped to zero.
    ''' </summary>
    Private Sub Command10_Click()
        ' Decrement hours
        If ERRORTRAP Then On Error Resume Next
        TIMEINTEXT = Trim(Label6.Text)
        DurationText2Seconds()
        If DURATIONSECONDS < 3600 Then Exit Sub
        DURATIONSECONDS = DURATIONSECONDS - 3600
        Seconds2DuratonText()
        Label6.Text = Trim(TIMEINTEXT)
        TextHours.Text = D_Hours
        TextMinutes.Text = D_Minutes
        HasCourseChanged()
        SUBMESSAGE = "EventSetup.Command10_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Command11_ClickHandler() Handles Command11.PreviewMouseLeftButtonDown
        TimeScroll = "PossHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command11_MouseUp() Handles Command11.PreviewMouseUp
        MouseIsUp()
    End Sub
    Private Sub Command11_Click()
        ' Increment hours
        If ERRORTRAP Then On Error Resume Next
        TIMEINTEXT = Trim(Label6.Text)
        DurationText2Seconds()
        ' The upper limit is the event length in seconds from Label16 to Label17. For a 24 h event
        ' (86,400 s), a duration of 84,600 s plus 3,600 would exceed the limit, so nothing
        ' changes.
        Dim TotalEventDuration As Long = DateDiff(DateInterval.Second, CDate(Label16.Content), CDate(Label17.Content))
        If DURATIONSECONDS + 3600 > TotalEventDuration Then Exit Sub
        DURATIONSECONDS = DURATIONSECONDS + 3600
        Seconds2DuratonText()
        Label6.Text = Trim(TIMEINTEXT)
        TextHours.Text = D_Hours
        TextMinutes.Text = D_Minutes
        HasCourseChanged()
        SUBMESSAGE = "EventSetup.Command11_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Command12_ClickHandler() Handles Command12.PreviewMouseLeftButtonDown
        TimeScroll = "PossMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command12_MouseUp() Handles Command12.PreviewMouseUp
        MouseIsUp()
    End Sub



    Private Sub Command12_Click()
        ' Increment minutes
        If ERRORTRAP Then On Error Resume Next
        TIMEINTEXT = Trim(Label6.Text)
        DurationText2Seconds()
        Dim TotalEventDuration As Long = DateDiff(DateInterval.Second, CDate(Label16.Content), CDate(Label17.Content))
        ' Same cap as the hour step. For a 24 h event, 86,350 s cannot step up, but 86,340 s can
        ' reach exactly 86,400.
        If DURATIONSECONDS + 60 > TotalEventDuration Then Exit Sub
        DURATIONSECONDS = DURATIONSECONDS + 60
        Seconds2DuratonText()
        TextHours.Text = D_Hours
        TextMinutes.Text = D_Minutes
        Label6.Text = Trim(TIMEINTEXT)
        HasCourseChanged()
        SUBMESSAGE = "EventSetup.Command12_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub


    Private Sub Command2_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Command2.PreviewMouseLeftButtonDown
        TimeScroll = "NegMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command2_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Command2.PreviewMouseLeftButtonUp
        MouseIsUp()
    End Sub
    Private Sub Command3_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Command3.PreviewMouseLeftButtonDown
        TimeScroll = "NegHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Command3.PreviewMouseLeftButtonUp
        MouseIsUp()
    End Sub
    Private Sub Command4_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Command4.PreviewMouseLeftButtonDown
        TimeScroll = "PosHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command4_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Command4.PreviewMouseLeftButtonUp
        MouseIsUp()
    End Sub
    Private Sub Command5_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Command5.PreviewMouseLeftButtonDown
        TimeScroll = "PosMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Command5_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Command5.PreviewMouseLeftButtonUp
        MouseIsUp()
    End Sub
    ''' <summary>
    ''' A window-level mouse-up also stops the repeat, so releasing the mouse off the button still
    ''' ends scrolling.
    ''' </summary>
    Private Sub StopTimer() Handles Me.PreviewMouseUp
        MouseIsUp()
    End Sub
    Private Sub Button1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Button1.PreviewMouseLeftButtonDown
        TimeScroll = "NegMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Button1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Button1.PreviewMouseUp
        MouseIsUp()
    End Sub

    Private Sub Button2_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Button2.PreviewMouseLeftButtonDown
        TimeScroll = "NegHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Button2_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Button2.PreviewMouseUp
        MouseIsUp()
    End Sub

    Private Sub Button3_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Button3.PreviewMouseLeftButtonDown
        TimeScroll = "PosHours"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Button3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Button3.PreviewMouseUp
        MouseIsUp()
    End Sub

    Private Sub Button4_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Button4.PreviewMouseLeftButtonDown
        TimeScroll = "PosMins"
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True
    End Sub
    Private Sub Button4_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Button4.PreviewMouseUp
        MouseIsUp()
    End Sub

    ''' <summary>
    ''' Stops Timer5 and clears TimeScroll. If the date window is shown, it then pushes DTPicker2 to
    ''' it and calls RemoteDateChanged, so the date window is updated once on release rather than on
    ''' every step.
    ''' </summary>
    Private Sub MouseIsUp()
        Timer5.IsEnabled = False
        TimeScroll = ""
        If DateShown Then
            DATEWINDOW.RemoteDate = DTPicker2
            DATEWINDOW.RemoteDateChanged()
        End If
    End Sub
    ''' <summary>
    ''' The window height adds the 32-unit title bar to 490. MyRatio keeps the 490/690 proportion,
    ''' and the width is scaled by SCREENMAG at the end of loading.
    ''' </summary>
    Private Sub Form_Load() Handles Me.Loaded
        TitleHeight = 32
        Dim formwidth As Double = 690
        Dim formheight As Double = 490
        Me.Height = formheight + TitleHeight
        Me.Width = formwidth
        MyRatio = formheight / formwidth
        RogaineID.OpenForm = Me.Name
        CALLINGFORM = Me
        StartHeight = formheight
        ClickSPREADSHEET.ToolTip = "Allows you to choose columns in your spreadsheet for team information." & vbCrLf &
            "The preferred method is to use a macro-enabled spreadsheet DataEntries.xls"
        Label5.ToolTip = "Enables the results from two Or more courses to be tallied together if the competitor's names are an EXACT match." & vbCrLf &
           "It Is unlikely that you would want to choose this option; a CHAIN course would be better if the team Is using the same Tags." & vbCrLf &
           "It Is more likely that a team competes In two events And wants To record only their best score. In this Case, do Not check this box."
        ' Timer1 and Timer5 are created here, before Timer1 is enabled further down and before any
        ' hold button can start Timer5.
        Call AddHandlersInFormLoad()
        Text1.ToolTip = "Penalty for exceeding Course Duration time. Points per minute." & vbCrLf &
        "(Can be different from the LATE penalty.)"
        WINDOWMESSAGE = "EventSetup"
        MAINMESSAGE = "EventSetup"
        ' Error trapping starts only at this point, so the statements above it run without it.
        If ERRORTRAP Then On Error Resume Next
        CALLINGWINDOW = Me
        CALLINGFORM = Me
        WINDOWPICKER = #1/1/1999 7:47:00 PM#
        ' Maps the sixteen course text boxes into Text8 so SavePunchOptions can loop over them by
        ' index.
        Text8(0) = Text_0
        Text8(1) = Text_1
        Text8(2) = Text_2
        Text8(3) = Text_3
        Text8(4) = Text_4
        Text8(5) = Text_5
        Text8(6) = Text_6
        Text8(7) = Text_7
        Text8(8) = Text_8
        Text8(9) = Text_9
        Text8(10) = Text_10
        Text8(11) = Text_11
        Text8(12) = Text_12
        Text8(13) = Text_13
        Text8(14) = Text_14
        Text8(15) = Text_15
        DTpickerCourse = False : DTpickerRefTime = True
        ComboCourseGap = 0
        ReDim CourseInfo(0)
        ReDim CourseInfoOld(0)
        DeletingCourse = False
        CourseStartTime = Nothing
        CourseFinishTime = Nothing
        Call LoadOptions4Punch()
        Call LoadTagReaderOptions()
        ' A non-empty first punch-option line becomes the reference label and SavedText1 only when
        ' TagReader_Options_Exists is False. ExitCOURSEsetup relies on SavedText1.
        If PUNCHORIGINAL(1) <> "" And TagReader_Options_Exists = False Then
            RefTimeLabel.Content = PUNCHORIGINAL(1)
            SavedText1 = RefTimeLabel.Content.ToString
        End If
        DTPicker2 = WINDOWPICKER
        ' A Date set to Nothing converts to OADate 0, so unset start and finish times default to
        ' WINDOWPICKER and one day after it.
        If CourseStartTime.ToOADate = 0 Then
            CourseStartTime = WINDOWPICKER
        End If

        If CourseFinishTime.ToOADate = 0 Then
            CourseFinishTime = DateAdd(DateInterval.Day, 1, WINDOWPICKER)
        End If
        CourseIndex = 1
        ShowCourseInfo()
        MessageFast = False
        MessageFlashOn = False
        OldMessageBack = Label3.Background
        OldMessageFore = Label3.Foreground
        STARTTIMEKNOWN = False
        PUNCHREFERENCETIME = WINDOWPICKER
        Call ReadEventReference()
        DISPLAYTIME = ""
        ' When an event reference file was opened, "a.m."/"p.m." suffixes are rewritten as AM/PM
        ' so CDate can parse them. For example, "7:47:00 p.m." becomes "7:47:00 PM". The course
        ' window then becomes the reference time plus one day, replacing the earlier defaults.
        If FILEOPENED = True Then
            STARTTIMEKNOWN = True
            If Right(CURRENT_LINE, 4) = "a.m." Then CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "AM"
            If Right(CURRENT_LINE, 4) = "p.m." Then CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "PM"
            If CURRENT_LINE <> "" Then PUNCHREFERENCETIME = CDate(CURRENT_LINE)
            EVENTSTARTTIME = PUNCHREFERENCETIME
            DISPLAYTIME = PUNCHREFERENCETIME
            DISPLAYTIME = NZtoAussie(DISPLAYTIME)
            RefTimeLabel.Content = " " & DISPLAYTIME
            CourseStartTime = PUNCHREFERENCETIME
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CourseStartTime)
        Else
            ' Sets MessageFast and enables Timer1, so the next tick shows this text in Label3 with
            ' a green background and white text.
            Message = "NO REFERENCE TIME"
            MessageFast = True
            Timer1.IsEnabled = True
            MessageBack = New SolidColorBrush(Color.FromRgb(0, 255, 0))
            MessageFore = New SolidColorBrush(System.Windows.Media.Colors.White)
        End If
        Frame3Oldcolor = Frame3.Background
        Frame6.Visibility = Windows.Visibility.Hidden
        Frame7.Visibility = Windows.Visibility.Hidden
        Frame8.Visibility = Windows.Visibility.Hidden
        ' Frame3 is shown, then hidden; its top-left screen point is read into PickerLeft and
        ' PickerTop.
        Frame3.Visibility = Windows.Visibility.Visible
        Frame13.Visibility = Windows.Visibility.Hidden
        Frame14.Visibility = Windows.Visibility.Hidden
        Frame3.Visibility = Windows.Visibility.Hidden
        Dim ThisPoint As Point = Frame3.PointToScreen(New Point(0, 0))
        PickerLeft = CInt(ThisPoint.X)
        PickerTop = CInt(ThisPoint.Y)
        Command1.Visibility = Windows.Visibility.Hidden
        ClickCOURSEHot = False
        List3Flag = False
        IgnoreHasCourseChanged = False
        Check3Called = False
        LineMaxLength = 0
        LastListIndex = 0
        TotalPath = ""
        RogaineID.QuitButton = True
        ReDim List2Shadow(0)
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
        SUBMESSAGE = "EventSetup.Form_load"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    Private Sub AddHandlersInFormLoad()
        Timer1 = New DispatcherTimer
        Timer1.Interval = System.TimeSpan.FromMilliseconds(400)
        AddHandler Timer1.Tick, AddressOf Timer1_Timer
        Timer5 = New DispatcherTimer
        Timer5.Interval = System.TimeSpan.FromMilliseconds(100)
        AddHandler Timer5.Tick, AddressOf Timer5_Tick
    End Sub
    Private Sub Timer1_Timer()
        ' This routine is called every 400 ms
        If ERRORTRAP Then On Error Resume Next
        ' Both counters advance once per tick. TAGTIMER measures how long the flash message has
        ' been shown and sets the Text6 blink phase.
        EIGHTHSOFSECONDS = EIGHTHSOFSECONDS + 1
        TAGTIMER = TAGTIMER + 1
        ' Expiry is checked before a new message starts, so a newly shown message always lasts
        ' four ticks (about 1.6 s). After that, Label3 gets its saved text and colours back and is
        ' hidden, and Timer1 stops.
        If MessageFlashOn = True Then
            If TAGTIMER >= (MessageStartTime + 4) Then
                Label3.Content = OldMessage
                Label3.Background = OldMessageBack
                Label3.Foreground = OldMessageFore
                MessageFlashOn = False
                Label3.Visibility = Windows.Visibility.Hidden
                Timer1.IsEnabled = False
            End If
        End If

        ' Saves Label3's current text and colours so the expiry branch can restore them, then
        ' shows Message and records the starting tick.
        If MessageFast Then
            OldMessage = Label3.Content.ToString
            OldMessageBack = Label3.Background
            OldMessageFore = Label3.Foreground
            Label3.Content = Message
            Label3.Background = MessageBack
            Label3.Foreground = MessageFore
            MessageFlashOn = True
            MessageFast = False
            Label3.Visibility = Windows.Visibility.Visible
            MessageStartTime = TAGTIMER
        End If


        ' While Text6 is visible, its background alternates pale green on even ticks and white on
        ' odd ticks. This happens only while Timer1 is running.
        If Text6.IsVisible = True Then
            If TAGTIMER Mod 2 = 0 Then
                Text6.Background = New SolidColorBrush(Color.FromRgb(192, 255, 192))
            Else
                Text6.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
            End If
        End If
        SUBMESSAGE = "EventSetup.Timer1_Timer"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Timer5_Tick()
        ' After the 800 ms first delay, hour steps repeat every 400 ms. All four minute spellings
        ' repeat every 100 ms.
        TimeClick()
        Timer5.Interval = System.TimeSpan.FromMilliseconds(400)
        If TimeScroll = "NegMins" Or TimeScroll = "PosMins" Or TimeScroll = "NeggMins" Or TimeScroll = "PossMins" Then
            Timer5.Interval = System.TimeSpan.FromMilliseconds(100)
        End If
    End Sub

    Public Sub NamesReturn()
    End Sub

    Private Sub DTPicker2Text_Key(sender As Object, e As Input.KeyEventArgs) Handles DTPicker2text.PreviewKeyDown
        ' Enter commits the typed text to DTPicker2 only when it parses as a date; otherwise the
        ' key is ignored here.
        If e.Key = Key.Enter AndAlso IsDate(DTPicker2text.Text) Then
            DTPicker2 = CDate(DTPicker2text.Text)
            DTPicker2_Change()
        End If
    End Sub
    Private Sub DTPicker2_ChangeHandler() Handles DTPicker2text.TextChanged
        ' Every text edit calls DTPicker2_Change without first assigning DTPicker2.
        DTPicker2_Change()
    End Sub

End Class
