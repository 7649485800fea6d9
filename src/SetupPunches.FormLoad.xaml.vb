Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Partial Public Class SetupPunches
    Inherits Window

    Private Sub Form_Load()             ' Form_Load
        TitleHeight = 27
        Dim FudgeFactor As Double = 1
        FirstWidth = Me.Width * SCREENMAG
        Dim SetupHeight As Double = 358
        StartHeight = SetupHeight
        Me.Height = Me.Height + FudgeFactor
        ' Both ratios use the unscaled width and the unscaled 234. ExtraWidth must be rescaled
        ' only after ExpandedRatio is set. For example, with SCREENMAG 1.5 it becomes 351.
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraWidth = 234 ' For extra width
        ExpandedRatio = (Me.Height - TitleHeight) / (Me.Width + ExtraWidth)
        ExtraWidth = 234 * SCREENMAG ' For extra width
        MAINMESSAGE = "SetupPunches"
        WINDOWMESSAGE = "SetupPunches "
        ' With ERRORTRAP set, a failing statement is skipped and loading continues. Err is checked
        ' only once, at the end of the routine.
        If ERRORTRAP Then On Error Resume Next
        ADVANCEDLOADED = False
        RogaineID.OpenForm = Me.Name

        Frame11.ToolTip = "Type one course number in each box." & vbCrLf &
            "The numbers are shown above, with the course name."
        Text8_0.ToolTip = "Enter a Course number in here." & vbCrLf &
            "The next course box will show."
        Text8_1.ToolTip = "Enter a Course number in here." & vbCrLf &
            "The next course box will show."
        Text8_2.ToolTip = "Enter a Course number in here." & vbCrLf &
            "The next course box will show."
        Text8_3.ToolTip = "Enter a Course number in here." & vbCrLf &
            "The next course box will show."
        Text8_4.ToolTip = "Enter a Course number in here." & vbCrLf &
            "The next course box will show."
        Check1.ToolTip = "Check to choose which Courses the Punches will work for." & vbCrLf &
            "(Tags must also be programmed for the correct course.)"

        ' Check1_Click reaches all sixteen course boxes through this array, so every slot must be
        ' set before it runs.
        Text8(0) = Text8_0
        Text8(1) = Text8_1
        Text8(2) = Text8_2
        Text8(3) = Text8_3
        Text8(4) = Text8_4
        Text8(5) = Text8_5
        Text8(6) = Text8_6
        Text8(7) = Text8_7
        Text8(8) = Text8_8
        Text8(9) = Text8_9
        Text8(10) = Text8_10
        Text8(11) = Text8_11
        Text8(12) = Text8_12
        Text8(13) = Text8_13
        Text8(14) = Text8_14
        Text8(15) = Text8_15

        ADVANCEDLOADED = False
        PunchFlashAllowed = False
        FLASHWARNING = False

        Command1.ToolTip = "Saves Flash and Warning thresh-hold changes in Punch_Options.txt."
        Command6.ToolTip = "Alter measurement tolerances and set Course restrictions." & vbCrLf &
            "Course restrictions are only visible in New Event mode."

        Option1.ToolTip = "Erases all old events, loads Start Time, and sets Punch Clock."
        Option3.ToolTip = "Reads and displays Punch settings, including Clock accuracy."
        Frame4.ToolTip = "Shows the Punch Batery voltage."
        Label1.ToolTip = "Tells you what to do next."
        Label2.ToolTip = "Shows the Punch Batery voltage."
        Text1.ToolTip = "Computer System Time. Use Control Panel to alter."
        Text2.ToolTip = "Computer System Date. Use Control Panel to alter."
        Text6.ToolTip = "Error in Punch clock before Alarm warnings flash."
        Text17.ToolTip = "Minimum Battery Voltage before Alarm warnings flash."

        Frame11.ToolTip = "To restrict Punch to specific courses, enter a course number here. Blank, or 1 to 254 allowed." & vbCrLf &
            "Each time you enter a number, another box displays so you can enter multiple courses."

        CALLINGFORM = Me    ' So Errormessage can find Calling form
        STATECOUNTER = 0

        HavePunch = False    ' set no Punch available yet

        StartTimer()

        Synchronise()

        TIMESHIFT = 0
        CALLINGWINDOW = Me

        Dim FNum As Integer
        If BASICFORM = True Then
            ' If no WPFBasicReader window is open, BASIC_READER is left as it was.
            For Each cWin In Application.Current.Windows
                If cWin.Name = "WPFBasicReader" Then
                    BASIC_READER = cWin
                    Exit For
                End If
            Next
        End If

        WINDOWPICKER = Now()
        ' FormInitialise compares WINDOWPICKER with this copy. If they are still equal, it shows
        ' the no-reference-time warning instead of calling Label6Display.
        FormloadTime = WINDOWPICKER         ' Set a reference event time
        LoadPunchOptions()                  ' Then try to load stored options
        DTPicker2text.Text = WINDOWPICKER.ToString

        DTPicker2text.Visibility = Visibility.Hidden
        SetUpPunchesChanged = False
        QuitUsed = False

        ' Element 0 of each list stays empty, and lines read from file start at index 1.
        ReDim EngFile(0) ' temp store to display Recent punches
        ReDim PunchLog(0) ' temp store to display Recent punches
        ' load Current_Punches INI file here
        Dim PPath As String = Dir$(PARENTPATH & "\Punch_log.txt", vbDirectory)
        If PPath = "Punch_log.txt" Then
            FNum = FreeFile()
            FileOpen(FNum, PARENTPATH & "\Punch_log.txt", OpenMode.Input)

            Do While Not EOF(FNum) ' Loop until end of Punch_log file

                CURRENT_LINE = LineInput(FNum)
                ReDim Preserve PunchLog(UBound(PunchLog) + 1) ' Get next line in File

                PunchLog(UBound(PunchLog)) = CURRENT_LINE   ' store into garray
            Loop

            FileClose(FNum)
        End If

        ' Get # & names of the courses that were entered in TagReader
        ReDim CourseNames(0)
        PPath = Dir$(PARENTPATH & "\TagReader_Options.txt", vbDirectory)
        If PPath = "TagReader_Options.txt" Then
            FNum = FreeFile()
            FileOpen(FNum, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)

            Do While Not EOF(FNum) ' Loop until end of Tagreader_Options file

                CURRENT_LINE = LineInput(FNum)
                ReDim Preserve CourseNames(UBound(CourseNames) + 1) ' Get next line in File

                CourseNames(UBound(CourseNames)) = CURRENT_LINE   ' store into garray
            Loop

            FileClose(FNum)

            ' Sized to match CourseNames so each short name sits at the index of its course line.
            ReDim ShortCourseNames(UBound(CourseNames))
            LoadShortNames()
        End If

        ReDim PunchGroups(0)    ' Punch ranges list
        ReDim PunchPaths(0)    ' Punch paths list
        PPath = Dir$(PARENTPATH & "\PunchRanges.txt", vbDirectory)

        Dim FirstPunch As String
        Dim LastPunch As String
        Dim Ftemp As String
        Dim Card0, Card1, Card9 As Long
        Dim SlashPos As Integer
        Dim LNum As Integer
        Dim LogData As String = ""

        ' Compared in upper case, so the file is found whatever the case of its name on disk.
        If UCase(PPath) = "PUNCHRANGES.TXT" Then
            FNum = FreeFile()
            FileOpen(FNum, PARENTPATH & "\PunchRanges.txt", OpenMode.Input)

            Do While Not EOF(FNum) ' Loop until end of Event file
                CURRENT_LINE = Trim(LineInput(FNum))
                ' If this is a punch log, record what files are used
                If InStr(1, CURRENT_LINE, ":\") = 0 Then
                    ReDim Preserve PunchPaths(UBound(PunchPaths) + 1) 'Add the line to the path array
                    PunchPaths(UBound(PunchPaths)) = CURRENT_LINE
                    ' Capture low and high punch numbers s  & p
                    LogData = "" ' e.g. AAA\tI,AAA,\t"
                    If Len(CURRENT_LINE) >= 7 Then
                        FirstPunch = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 3))
                        LastPunch = "" ' Find last punch reference
                        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 3)
                        ' Steps past the first three characters to the next letter, which starts
                        ' the last punch code. The loop stops when fewer than three characters
                        ' remain, and then LastPunch stays empty.
                        Do
                            Ftemp = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 1))
                            If Asc(Ftemp) > 64 And Asc(Ftemp) < 91 Then
                                LastPunch = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 3))
                                Exit Do
                            Else
                                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                            End If
                        Loop Until Len(CURRENT_LINE) < 3 'AAA\tI

                        If LastPunch <> "" Then ' add every entry
                            Card0 = Alpha2Dec(FirstPunch)
                            Card9 = Alpha2Dec(LastPunch)
                            ' Swap so the count always runs upward. Without it a reversed range
                            ' would still give one code, because the Do loop runs once before its
                            ' test.
                            If Card9 < Card0 Then
                                Card1 = Card9
                                Card9 = Card0
                                Card0 = Card1
                            End If
                            Card1 = Card0
                            Do
                                Ftemp = Dec2Alpha(Card1)
                                ' Pads on the left with A to three letters, so a one-letter "B"
                                ' becomes "AAB". Range entries carry no log number, so each one is
                                ' "code<tab>,".
                                Ftemp = Right("AAA" & Ftemp, 3)
                                LogData = LogData & Ftemp & vbTab & ","
                                Card1 = Card1 + 1
                            Loop Until Card1 > Card9
                        End If
                        If LogData <> "" Then
                            ReDim Preserve PunchGroups(UBound(PunchGroups) + 1)    'Now we have another group
                            PunchGroups(UBound(PunchGroups)) = LogData      ' Store punch code plus log numbers
                        End If
                    End If

                Else
                    LogData = CURRENT_LINE
                    SlashPos = InStrRev(CURRENT_LINE, "\")
                    If SlashPos <> 0 Then
                        ' Removes the last backslash and the file name, then keeps only the folder
                        ' after the previous backslash. For example, C:\Events\North\log.txt gives
                        ' North.
                        CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, SlashPos - 1) 'Strip trailing backslash
                        SlashPos = InStrRev(CURRENT_LINE, "\")
                        If SlashPos <> 0 Then CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - SlashPos)
                        ReDim Preserve PunchPaths(UBound(PunchPaths) + 1) 'Add the line to the path array
                        PunchPaths(UBound(PunchPaths)) = CURRENT_LINE
                    End If

                    CURRENT_LINE = LogData
                    LogData = "" 'The punch range and logs 12 per line
                    ' Dir$ returns only the file name, or an empty string if the path does not
                    ' exist, so only existing .TXT files are read.
                    Ftemp = Dir$(CURRENT_LINE, vbDirectory)
                    If Len(Ftemp) > 4 Then
                        If UCase(Right(Ftemp, 4)) = ".TXT" Then
                            ' Convert punch file contents to ID's for a TXT file
                            LNum = FreeFile()
                            FileOpen(LNum, CURRENT_LINE, OpenMode.Input)
                            Do While Not EOF(LNum) ' Loop until end of EventID file
                                CURRENT_LINE = Trim(LineInput(LNum)) ' Get next line in File
                                StripToTab() ' Get punch card number
                                ' Only lines whose first field is exactly three characters are
                                ' kept. The second field is stored as the log number, giving
                                ' "code<tab>log,".
                                If Len(BYTE0) = 3 Then ' Got a punch value
                                    BYTE2 = BYTE0
                                    StripToTab()
                                    BYTE3 = BYTE0
                                    ' append in a row column format
                                    Ftemp = BYTE2 & vbTab & BYTE3 & ","
                                    LogData = LogData & Ftemp
                                End If
                            Loop
                            FileClose(LNum)
                            If LogData <> "" Then
                                ReDim Preserve PunchGroups(UBound(PunchGroups) + 1)    'Now we have another group
                                PunchGroups(UBound(PunchGroups)) = LogData      ' Store punch code plus log numbers
                            End If
                        End If
                    End If
                End If
            Loop

            FileClose(FNum)
        End If


        Command1.Visibility = Visibility.Hidden
        ByPassErase = False

        ReDim PUNCHORIGINAL(0)
        SetupPunchesLoaded = True
        MESSAGE1 = "Welcome"
        VOLTSSTUCK = False
        Call Delay(200)

        OUTPUT_LINE = "*B"
        Call SendLine()

        Manufacturer = False
        PunchUnrestricted = True
        Call FormInitialise()
        FormJustLoaded = True

        ' Scaled after FormInitialise. FirstWidth was taken with the same SCREENMAG, so Command6
        ' toggles from a matching width.
        Me.Width = Me.Width * SCREENMAG + 1
        SUBMESSAGE = "Form_Load"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub FormInitialise()
        ' These items need to be set each time the form is brought back into focus
        If ERRORTRAP Then On Error Resume Next
        Me.Cursor = HoldCursor
        Dim ICount As Integer
        Dim KickIn As Boolean = False
        ' PunchData starts with element 1 empty. Each entry goes into the top slot and then a new
        ' empty slot is added, so the top element is always blank and entries run from 1 to UBound
        ' - 1.
        ReDim PunchData(1) ' temp store to write to punch
        CALLINGWINDOW = Me
        ' MESSAGEACTIVE is cleared again by Form_Activate once the window is active after the
        ' message box.
        If Check4.IsChecked And BASICFORM = False Then
            Call Command6_Click()    ' Switch to Advanced mode
            Call Check4.Focus()
            MESSAGEACTIVE = True
            Reply = MsgBox("Immediate Timestamps are enabled." & vbCrLf &
                "Not recommended for Rogaines.", vbOKOnly, "CHECK FLAGS")
        End If
        ' While Command1 is shown there are unsaved changes. Options are not reloaded, so those
        ' edits survive the form regaining focus.
        If Command1.Visibility = Visibility.Visible Then
            Call Command1.Focus() ' Setting have changed so jump to Save settings
        Else
            ' Keeps the previous WINDOWPICKER if the text is not a valid date.
            If IsDate(DTPicker2text.Text) Then
                WINDOWPICKER = CDate(DTPicker2text.Text)
            End If
            LoadPunchOptions() ' Get punch options list
            DTPicker2text.Text = WINDOWPICKER.ToString
            SetUpPunchesChanged = False
            QuitUsed = False
        End If

        READFILEMESSAGE = "Punchnums.txt file not found. Run EVENT SETUP."
        ReadPunchFile2RAM() ' Read in the Punch numbers and locations if any
        'PUNCHRAMFILE loaded
        ' this is a major code to acquire the Punch number ranges for each eventID
        ' I've previously used it for display. 
        For ICount = 1 To UBound(PUNCHRAMFILE)
            'Main loop to read the Event_ID file
            ' We have a file the first time in.
            If InStr(1, PUNCHRAMFILE(ICount), "END:", vbTextCompare) Then KickIn = False
            If KickIn Then
                'Setup delimited text into BYTE 0 to 6, with tab delimiters
                ' PunchNum, eventID:catnum:name:station:startno:course:Raceclass:RaceID
                CURRENT_LINE = PUNCHRAMFILE(ICount) ' This code was used in the web editor.
                ' It will list everything beteen the START: seperator line just fine
                StripToTab()
                BYTE1 = BYTE0 ' The Punchnum
                StripToTab()
                BYTE2 = BYTE0 ' The eventID
                StripToTab()
                BYTE3 = BYTE0 ' CatNum
                StripToTab()
                BYTE4 = BYTE0 ' Name
                ' We only need the punch number and station for PunchSetuo
                PunchData(UBound(PunchData)) = BYTE1 & vbTab & BYTE2 & " " & BYTE4
                ReDim Preserve PunchData(UBound(PunchData) + 1)
            End If
            If InStr(1, PUNCHRAMFILE(ICount), "START:", vbTextCompare) Then KickIn = True
        Next ICount

        ' Don't reset punch file from option settings, they haven't been saved, so may not be
        ' the same as those in the punch file

        TAGTIMER = 0 ' Use for Timer2 to time serial port actions
        If FormloadTime.ToString = WINDOWPICKER.ToString Then ' REFERENCE TIME
            Label6.Content = " NO EVENT REFERENCE TIME. Run" & vbCrLf &
                "  EVENT SETUP.. REFERENCE TIME."
            Label6.Background = New SolidColorBrush(Colors.Cyan)
        Else
            Call Label6Display()
        End If
        SUBMESSAGE = "SetupPunches.FormInitialise"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' The timers are only created and wired here. A DispatcherTimer does not tick until it is
    ''' started.
    ''' </summary>
    Private Sub StartTimer()
        Timer1 = New Windows.Threading.DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, New EventHandler(AddressOf Timer1_Timer)

        Timer2 = New Windows.Threading.DispatcherTimer
        Timer2.Interval = TimeSpan.FromMilliseconds(1000)
        AddHandler Timer2.Tick, New EventHandler(AddressOf Timer2_Tick)

    End Sub
    Private Sub Text7_Clicked(sender As Object, e As Input.MouseButtonEventArgs) Handles Text7.PreviewMouseDown
        If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            Call Text7_DoubleClick() '' Something was selected.

        End If
    End Sub

    Private Sub Text7_DoubleClick()
        ' Something has been selected. Put it in the box
        If ERRORTRAP Then On Error Resume Next
        ' Double-clicks are ignored while PunchUnrestricted is False.
        If Not PunchUnrestricted Then Exit Sub
        Dim ISPosition, ISTextlen, I3 As Integer
        Dim TempText As String
        ISPosition = Text7.SelectionStart
        ' SelectionStart is zero-based and InStr is one-based. A caret at 0 is moved to 1 so InStr
        ' gets a valid start.
        If ISPosition = 0 Then ISPosition = 1
        TempText = Text7.Text
        ' Finds the CR that ends the clicked line and cuts there. Substring then keeps what
        ' follows the last LF. Clicking the middle line of "none\r\n2  (Short)\r\nClose\r\n"
        ' yields "2  (Short)".
        ISTextlen = InStr(ISPosition, TempText, vbCr)
        TempText = Microsoft.VisualBasic.Left(TempText, ISTextlen - 1)
        I3 = InStrRev(TempText, vbLf)
        TempText = TempText.Substring(I3, ISTextlen - I3 - 1)

        CURRENT_LINE = TempText
        GetDelimitedText()
        DoubleClickedCourse = BYTE0
        ' "none" clears the active course box and "Close" hides the list. Any other line is copied
        ' whole into the box.
        If BYTE0 = "none" Then
            Text8(ActiveText8Index).Text = ""
        ElseIf BYTE0 = "Close" Then
            Text7.Visibility = Visibility.Hidden
            Text8(ActiveText8Index).SelectionLength = 0
        Else
            Text8(ActiveText8Index).Text = TempText
        End If
        Text1.Visibility = Visibility.Hidden
        Text8(ActiveText8Index).SelectionLength = 0
        Text8_LostFocus(ActiveText8Index)
        SUBMESSAGE = "SetupPunches.Text7_DoubleClick"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Check1_ClickHandler() Handles Check1.Click
        Call Check1_Click()
    End Sub

    Private Sub Check1_Click()
        If ERRORTRAP Then On Error Resume Next
        If Check1.IsChecked Then
            Frame11.Visibility = Visibility.Visible
            Text8(0).Visibility = Visibility.Visible
            Dim I As Integer
            ' Light up next text8 box if last one has text in it
            For I = 1 To 15
                If Text8(I).Text <> "" Then
                    Text8(I).Visibility = Visibility.Visible
                Else
                    Text8(I).Visibility = Visibility.Hidden
                    If Text8(I - 1).Text <> "" Then
                        Text8(I).Visibility = Visibility.Visible
                    End If
                End If
            Next
            Call HideFlashOptions()

            Text7.Visibility = Visibility.Visible
            Text7.Text = ""
            LoadShortNames()
            ActiveText8Index = 0
        Else
            Frame11.Visibility = Visibility.Hidden
            ShowFlashOptions()
            Text7.Visibility = Visibility.Hidden
        End If
        ' Skipped until Form_Load has set SetupPunchesLoaded.
        If SetupPunchesLoaded Then
            CheckChanges()
        End If
        SUBMESSAGE = "SetupPunches.Check1_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub LoadShortNames()
        If ERRORTRAP Then On Error Resume Next
        Dim IUCourse, ICount As Integer
        Dim TempText As String = "none" & vbCrLf
        IUCourse = UBound(CourseNames)
        ' Starts at 2, so the first line of TagReader_Options.txt is never listed. The array index
        ' is shown as the course number, so the second line of the file appears as "2  (name)".
        For ICount = 2 To IUCourse
            CURRENT_LINE = CourseNames(ICount)
            GetTabDelimitedText()
            ' Drops one leading character before the next field is read. That field becomes the
            ' short name in BYTE0.
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1) ' pick up Long name in Byte0
            GetTabDelimitedText() ' Put short name in byte 0
            TempText = TempText & ICount.ToString & "  (" & BYTE0 & ")" & vbCrLf
            ShortCourseNames(ICount) = ICount.ToString & "  (" & BYTE0 & ")"
        Next
        TempText = TempText & "Close" & vbCrLf
        Text7.Text = TempText
        Text7.IsReadOnly = True
        SUBMESSAGE = "SetupPunches.LoadShortNames"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Check13_ClickHandler() Handles Check13.Click
        Call Check13_Click()
    End Sub

    Private Sub Check13_Click()
        ' Stn 13 changed, flag as needing saving
        If SetupPunchesLoaded Then
            CheckChanges()
        End If
    End Sub

    Private Sub Check2_ClickHandler() Handles Check2.Click
        Call Check2_Click()
    End Sub

    Private Sub Check2_Click()
        If SetupPunchesLoaded Then
            CheckChanges()
        End If
    End Sub

    Private Sub Check4_ClickHandler() Handles Check4.Click
        Call Check4_Click()
    End Sub

    Private Sub Check4_Click()
        ' Flag changes as require saving
        If SetupPunchesLoaded Then
            CheckChanges()
        End If
    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click ' Save Punch options list
        Call Command1_Click()
    End Sub

    Private Sub Command1_Click()
        If ERRORTRAP Then On Error Resume Next
        WINDOWPICKER = CDate(DTPicker2text.Text)
        SavePunchOptions()
        SetUpPunchesChanged = False
        Command1.Visibility = Visibility.Hidden
        SUBMESSAGE = "SetupPunches.Command1_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Command6_ClickHandler() Handles Command6.Click ' Advanced Setup? hyper-setup
        Call Command6_Click()
    End Sub

    Private Sub Command6_Click()
        If ERRORTRAP Then On Error Resume Next
        If ADVANCEDLOADED Then
            ADVANCEDLOADED = False
            INCALIBRATION = False ' of calibration mode
            ' Dividing by the expanded width keeps any user resizing. For example, FirstWidth 500,
            ' ExtraWidth 234 and a width of 734 give 1, so the width returns to 500 and Left moves
            ' 117 right to stay centred.
            Magnification = Me.Width / (FirstWidth + ExtraWidth)
            Me.Width = FirstWidth * Magnification
            Me.Left = CInt(Me.Left + ExtraWidth / 2)
            Command6.Content = "Advanced > > >"
            Command6.ToolTip = "Alter measurement tolerances and set Course restrictions." & vbCrLf &
                "Course restrictions are only visible in New Event mode."
            Frame11.Visibility = Visibility.Hidden
            Check1.IsChecked = False
        Else
            ADVANCEDLOADED = True
            ' For example, a width of 500 with FirstWidth 500 becomes 734, and Left moves 117 left
            ' so the window grows evenly on both sides.
            Magnification = Me.Width / FirstWidth
            Me.Width = (FirstWidth + ExtraWidth) * Magnification
            Me.Left = CInt(Me.Left - ExtraWidth / 2)
            Command6.Content = "< < < Basic"
            Command6.ToolTip = "Return to simple display. Changed settings will be saved. Course settings will not be programmed."
            Frame11.Visibility = Visibility.Hidden
            Text7.Visibility = Visibility.Hidden
            Call ShowFlashOptions()
        End If
        SUBMESSAGE = "SetupPunches.Command6_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Command7_ClickHandler() Handles Command7.Click ' Calibrate button
        Call Command7_Click()
    End Sub

    Private Sub Command7_Click()
        STATECOUNTER = 172 'Calibrate
        AutoTimeSetting = True ' Don't change a card in here
        Call PunchConnected()
    End Sub

    Private Sub Command8_ClickHandler() Handles Command8.Click ' Close the form, end calibration
        Call Command8_Click()
    End Sub

    Private Sub Command8_Click()
        Call EndCalibrate()
    End Sub

    Private Sub Command9_ClickHandler() Handles Command9.Click    ' Quit Punches
        Call Command9_Click()
    End Sub

    Private Sub Command9_Click() ' Form Unload 
        If ERRORTRAP Then On Error Resume Next
        If SetupPunchesLoaded Then CheckChanges()
        If ChangedFile = True Then
            ChangedFile = False

            MESSAGEACTIVE = True
            ' Yes saves, and No closes without saving. Cancel keeps the window open and clears
            ' RogaineID.QuitButton.
            Reply = MsgBox("Punch options changed. SAVE CHANGES ?", vbYesNoCancel, "* EVENT CHANGED ****")
            If Reply = vbYes Then
                ' The displayed date is parsed back so the saved reference time is the one shown.
                WINDOWPICKER = CDate(DTPicker2text.Text)
                SavePunchOptions()
                SetUpPunchesChanged = False
            ElseIf Reply = vbCancel Then
                RogaineID.QuitButton = False
                Exit Sub
            End If
        End If
        QuitUsed = True
        Me.Close()
        SUBMESSAGE = "Command9_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Form_ActivateHandler() Handles Me.Activated
        Call Form_Activate()
    End Sub

    Private Sub Form_Activate()
        ' Dismiss a DUMMY MsgBox
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
        End If
    End Sub
End Class
