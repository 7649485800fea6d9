' Runs the tag-reading window. Form_Load resets a large set of shared globals, then builds status
' and group punch lists from the punch file, reads the permit, root, network and raw-tag date
' option files, and sets the punch reference time that seeds the course finish time. Helpers such
' as StripToTab, RootFind and ReadEventReference exchange data through shared globals
' (CURRENT_LINE, BYTE0 to BYTE4, BYTE1 as input), so each must be set or read in the order shown.
' The finish time is edited through a DatePick window, which reports back through
' ReturnWithNewDate, and SizeChanged holds the window's height in a fixed ratio to its width.
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Drawing.Printing

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Dim Button As Integer = 0
    Dim Shift As Integer = 0

        Public Shared LineMaxLength As Integer = 0

        Dim MaxNumTags As Integer = 3000

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Closes every open window named WPFDatePick and clears DateShown. The loop variable is
    ''' untyped, so ControlledCLose and Close are resolved at run time. ControlledCLose is set
    ''' before Close on each such window.
    ''' </summary>
    Private Sub HideDatePick()
        Dim X
        For Each X In System.Windows.Application.Current.Windows
            If X.name.ToString = "WPFDatePick" Then
                X.ControlledCLose = True
                X.Close()
            End If
        Next
        DateShown = False
    End Sub


    ''' <summary>
    ''' Any error past the On Error line does not stop the method; execution carries on, and the
    ''' error is logged at the end through Err.Number and SUBMESSAGE.
    ''' </summary>
    Private Sub ShowDatePick()
        Dim Yscale As Double = Me.Height / FirstHeight
        On Error Resume Next
        Yscale = WINDOWHEIGHT / 522
        ' Closing any existing picker first keeps at most one DatePick window open.
        HideDatePick()

        ' The picker's range is 30 years either side of the current time.
        Dim MinDisplayDate As DateTime = DateAdd(DateInterval.Year, -30, Now)
        Dim MaxDisplayDate As DateTime = DateAdd(DateInterval.Year, 30, Now)
        Dim MyDisplayDate As Long = (MinDisplayDate.Ticks + MaxDisplayDate.Ticks) / 2

        Dim BACKUPDATE As Date
        BACKUPDATE = Now
        Dim LOCALDATE As Date
        LOCALDATE = Now
        ' When the text box holds a valid date, both the local and backup dates start from it;
        ' otherwise both start at Now.
        If IsDate(DTPicker2text.Text) Then
            DTPicker2 = DTPicker2text.Text
            BACKUPDATE = DTPicker2
            LOCALDATE = DTPicker2
        End If

        Dim WIDTH As Double = DateWidth
        Dim HEIGHT As Double = DateHeight
        Dim LEFT As Integer = DatePoint.X
        Dim TOP As Integer = DatePoint.Y

        Dim X As Double = System.Windows.Forms.Control.MousePosition.X
        Dim Y As Double = System.Windows.Forms.Control.MousePosition.Y
        DATEPICKWIDTH = 300 * Yscale
        DATEWINDOW = New DatePick
        DATEWINDOW.MinDate = MinDisplayDate
        DATEWINDOW.MaxDate = MaxDisplayDate
        DATEWINDOW.LocalDate = LOCALDATE
        DATEWINDOW.BackupDate = BACKUPDATE
        DATEWINDOW.CallingForm = Me
        DATEWINDOW.InstantReturn = True
        DATEWINDOW.Show()
        Date_Pick = DATEWINDOW
        ' The picker sits above this window, overlapping it by 20*Yscale+50 pixels, and is pulled
        ' down to 10 when that goes off the top. With Me.Top 300, picker height 400 and Yscale 1,
        ' Top comes to 300-400+70 = -30, which is then clamped to 10.
        DATEWINDOW.Top = Me.Top - DATEWINDOW.Height + 20 * Yscale + 50
        If DATEWINDOW.Top < 10 Then DATEWINDOW.Top = 10
        ' Centres the picker horizontally over this window.
        DATEWINDOW.Left = Me.Left + Me.Width / 2 - DATEWINDOW.Width / 2
        DateShown = True

        SUBMESSAGE = "ShowDatePick"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Public entry that takes the chosen date from the shared RETURNDATE. It copies that date into
    ''' DTPicker2 and its text box before FinishTimeChange runs, so FinishTimeChange sees the new
    ''' value.
    ''' </summary>
    Public Sub ReturnWithNewDate()
        Dim LOCALDATE = RETURNDATE
        DTPicker2 = RETURNDATE
        DTPicker2text.Text = DTPicker2.ToString


        FinishTimeChange()

    End Sub

    ''' <summary>
    ''' Public handler that only clears DateShown, so the next ShowDatePick makes a new picker.
    ''' </summary>
    Public Sub DateWindowKilled()
        DateShown = False
    End Sub

    ''' <summary>
    ''' Resets the display to a single blank line before showing it. The titles and CallingForm are
    ''' set only after SHOWDISPLAY, because DISPLAYOBJECT is used only once that call has run.
    ''' </summary>
    Public Sub OpenDisplay()
        ReDim DISPLAYLINES(0)
        CURRENT_LINE = "            " & vbCrLf
        ADD_DISPLAYLINES()
        SHOWDISPLAY()
        DISPLAYOBJECT.NewTitle = "SCORE"
        DISPLAYOBJECT.Title = "SCORE"
        DISPLAYOBJECT.CallingForm = Me
    End Sub
    ''' <summary>
    ''' FormJustLoaded is set only at the end of Form_Load, so resizes before then are ignored.
    ''' Height is derived from Width by one of three ratios: expanded, expanded with DebugRawStart,
    ''' or normal. ExtraHeight is scaled by how far Width has moved from NormalWidth. With MyRatio
    ''' 0.5, Width 800, TitleHeight 30, ExtraHeight 40 and NormalWidth 800, the height is 400+30+40
    ''' = 470.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            Dim SETHEIGHT As Double
            If Not EXPANDED Then
                SETHEIGHT = MyRatio * Me.Width + TitleHeight
            Else
                If DebugRawStart Then
                    SETHEIGHT = ExpandedRatio2 * Me.Width + TitleHeight
                Else
                    SETHEIGHT = ExpandedRatio * Me.Width + TitleHeight
                End If
            End If
            Me.Height = SETHEIGHT + ExtraHeight * (Me.Width / NormalWidth)
        End If
    End Sub
    Private Sub Form_Load()
        Command8.ToolTip = "Your changes will be saved when you click here." & vbCrLf & _
                "This also exposes the PRINT button to priht the new file."
        MnuBackground.ToolTip = "When NETWORK is enabled, this computer will re-score tags" & vbCrLf & _
        "scored on other computers as they are sent to you." & vbCrLf & _
        "They are checked every 20 seconds." & vbCrLf & _
        "You do not have to 'RE_SCORE ALL' before printing RESULTS."
        MnuPrintSpeed.ToolTip = "If enabled, a file called 'PrintSpeed.txt' is written in your event folder." & vbCrLf & _
        "It shows the elapsed time taken to print the last file printed." & vbCrLf & _
        "It over-writes earlier files so only the last one printed is shown."
        Text6.ToolTip = "Click this box to see the SAVE And PRINT buttons." & vbCrLf & _
        "Type ignore to exclude this Tag from its team." & vbCrLf & _
        "Type WithDrawn to withdraw the entire team." & vbCrLf & _
        " " & vbCrLf & _
        "Enter a manual score addition here as a last resort."
        Label7.ToolTip = "Opens the RESULTS printing window." & vbCrLf & _
        "Use this after all TAGS have been scored."
        MESSAGEACTIVE = False
        RogaineID.OpenForm = Me.Name
        CALLINGFORM = Me
        CALLINGWINDOW = Me
        READ_TAGS = Me
        SkipSecurity = False
        FormName = "ReadTags"
        PrinterCalled = False

        MinutesToOnCourse = 30
        PRINTDEBUG = False
        ' Print debugging is switched on only when the KillPrint control is visible and BASICFORM
        ' is false.
        If KillPrint.Visibility = Visibility.Visible And Not BASICFORM Then PRINTDEBUG = True
        FormDefaultFont = "Lucida Console" 'Used to restore print characteristics after printing other stuff.
        FormFontSize = "8"
        FormPaperSize = "A4"
        FormOrientation = "Portrait"
        FormLinesPerPage = "74"
        ReDim PRINTERLIST(0)
        PRINTERINDEX = 0
        Frame5.Visibility = Windows.Visibility.Hidden

        STATECOUNTER = 0
        TAGINSERTED = False
        CURRENTCOURSE = ""

        DelayedRead = False

        Me.MessageFlash = False
        MessageFlashOn = False
        OldMessageBack = Label3.Background
        OldMessageFore = Label3.Foreground

        DoingManual = False
        TagDumpOn = False
        WithDrawn = False

        ReDim TAGLINES(1)

        ReDim PUNCHLINES(0)
        ReadPunchFile2RAM()
        ReDim StatusPunches(0)
        ReDim GroupPunches(0)
        ' Indices below 4 are never read. After each StripToTab the next field is taken from
        ' BYTE0, giving field one in BYTE2, field two in BYTE1 and field four in BYTE0; field
        ' three is skipped.
        For I = 4 To UBound(PUNCHLINES) - 2  'UBound gives last data record in file, -2 due to last two records starting with line feed
            CURRENT_LINE = PUNCHLINES(I)
            StripToTab()
            BYTE2 = BYTE0
            StripToTab()
            BYTE1 = BYTE0
            StripToTab()
            StripToTab()
            If BYTE0 <> "" Then
                ReDim Preserve StatusPunches(UBound(StatusPunches) + 1)
                StatusPunches(UBound(StatusPunches)) = BYTE2 & vbTab & BYTE0
                ' A fourth field starting "G-" also yields a group entry. For fields A, 7, x and
                ' G-31, StatusPunches gets "A<tab>G-31" and GroupPunches gets ":A;7,31".
                If Microsoft.VisualBasic.Left(BYTE0, 2) = "G-" Then
                    ReDim Preserve GroupPunches(UBound(GroupPunches) + 1)
                    GroupPunches(UBound(GroupPunches)) = ":" & BYTE2 & ";" & BYTE1 & "," & Right(BYTE0, Len(BYTE0) - 2)
                End If
            End If
        Next I
        ' BYTE4 is the text after the first comma of each group entry ("31" in the example above).
        ' The first punch row whose second field equals it has its third field appended after a
        ' tab, and only that first match is used.
        For J = 1 To UBound(GroupPunches)
            Dim IMARKER As Integer = InStr(1, GroupPunches(J), ",")
            BYTE4 = Right(GroupPunches(J), Len(GroupPunches(J)) - IMARKER)
            For I = 4 To UBound(PUNCHLINES) - 2    'UBound gives last data record in file, -2 due to last two records starting with line feed
                CURRENT_LINE = PUNCHLINES(I)
                StripToTab()
                BYTE1 = BYTE0
                StripToTab()
                BYTE2 = BYTE0
                StripToTab()
                BYTE3 = BYTE0
                StripToTab()
                If BYTE2 = BYTE4 Then
                    GroupPunches(J) = GroupPunches(J) & vbTab & BYTE3
                    Exit For
                End If
            Next I
        Next J

        CourseStartTime = Now
        Dim TIMENOW As Date = Now
        StartTimeOfDirname = TIMENOW.ToString


        ReDim SCORECOLOURS(0)
        ReDim DISPLAYLINES(0)
        CURRENT_LINE = "            "
        ADD_DISPLAYLINES()
        SHOWDISPLAY()
        DISPLAYOBJECT.NewTitle = "SCORE"
        DISPLAYOBJECT.Title = "SCORE"
        DISPLAYOBJECT.CallingForm = Me

        Check5 = True
        CloseDisplay()
        MnuRestoreDefaults_Click()

        LoadTagReaderOptions()
        If KillEraseMenu Then MnuErase.Visibility = Windows.Visibility.Collapsed
        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 4 ")

        End If

        ReDim TEAMDISCREPANCIES(0)
        CancelManual = False
        ManualTimeDone = False
        ReadTagsChanged = False
        DisplayCalled = False
        ModsFound = False
        UseRawFile = False
        USEMAXSCORE = False
        RemoveManual = False

        ScannerFound = False
        FIELDOPEN = False
        IgnoredQueryPunch = "" 'Prevents a message asking if an IGNORE punch should be added to existing teams if there are existing TEAM files.

        ' The second assignment overrides the first, so ExtraLicense is True from here on.
        ExtraLicense = False
        ExtraLicense = True  'Turn off code for a hired sub.
        ' The five reader codes stay "00" unless Permit.txt exists. When it does, its lines are
        ' joined with no separator into PermitText before GetReaderCodes runs.
        ReDim ReaderCodes(4)
        ReaderCodes(0) = "00"
        ReaderCodes(1) = "00"
        ReaderCodes(2) = "00"
        ReaderCodes(3) = "00"
        ReaderCodes(4) = "00"
        LicenseExpired = False
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Permit.txt") Then
            Dim PERMITLINE As Integer = FreeFile()
            FileOpen(PERMITLINE, PARENTPATH & "\Permit.txt", OpenMode.Input)
            PermitText = ""
            Do While Not EOF(PERMITLINE)
                CURRENT_LINE = LineInput(PERMITLINE)
                PermitText = PermitText & CURRENT_LINE
            Loop
            FileClose(PERMITLINE)
            GetReaderCodes()
        End If

        If MnuSuppress.IsChecked Then KillBeforeBrief = True Else KillBeforeBrief = False
        ReDim TagsScored(0)
        ProgressBarOK = True

        ReDim SCOREDDIRECTORYFILENAMES(0)    'Cannot use two ReDim statements in one line of code.  This is for counting scored files. 
        ReDim TAGFILE(1)
        TAGFILE(1) = ""
        ComboON = False
        COMBORESULTS = False
        ' SCOREDDIRECTORYFILENAMES and TAGFILE must be reset before ListScoredDirectory fills
        ' them.
        ListScoredDirectory()

        ReDim TeamCompoundLines(0)
        TeamCompoundLines(0) = ""
        mnuExcludeUsed = False
        ManualBriefWarning = False
        ReDim TagsWithScores(0)
        Text6.Text = ""

        If AUTOERASE Then
            MnuErase.IsChecked = True
        End If
        NormalWidth = Me.Width
        If Not My.Computer.FileSystem.FileExists(PARENTPATH & "\RawTagsPath.txt") Then
            MnuDEBUGrawstart.Visibility = Windows.Visibility.Collapsed
            MnuDEBUGrawstop.Visibility = Windows.Visibility.Collapsed
        End If
        'The RootFind SCHEME looks in the parent folder and finds each eventname file, options file, permit.txt.
        RootFilesOnNetwork = ","    'Build a list of favourites paths for quick reference
        ReDim LocalRootFiles(100, 0)
        ' RootFind takes its starting folder from BYTE1.
        BYTE1 = PARENTPATH
        RootFind()
        ' Copies only rows 0 and 1 of each column from 1 upward, so column 0 of LoadedRootFiles
        ' stays empty.
        ReDim LoadedRootFiles(100, UBound(LocalRootFiles, 2))
        For I = 1 To UBound(LocalRootFiles, 2)
            LoadedRootFiles(0, I) = LocalRootFiles(0, I)
            LoadedRootFiles(1, I) = LocalRootFiles(1, I)
        Next I
        KillDTPicker = False
        ChangingTime = False

        ' KILLNOFILEMESSAGE is raised only around ReadTagFile2RAM and cleared straight after it.
        KILLNOFILEMESSAGE = True
        ReadTagFile2RAM()
        KILLNOFILEMESSAGE = False
        UpdateME = True
        StartingForm = True

        AddedTagsOpen = False
        ReDim SavedRaw(0)
        ReDim SavedScored(0)
        ReDim SavedCourse(0)
        SUBSTITUTELISTPOINTER = 0
        CancelPunchSearch = False
        RESCOREALL = False

        Me.Show()
        LastMessage = ""
        LastMessageTitle = ""
        PUNCHREFERENCETIME = Now
        ReadEventReference()
        ' When FILEOPENED, ReadEventReference leaves the stored time in CURRENT_LINE. A trailing
        ' "a.m." or "p.m." is rewritten as "AM" or "PM" before IsDate, so "8:00:00 a.m." becomes
        ' "8:00:00 AM".
        If FILEOPENED Then
            If Right(CURRENT_LINE, 4) = "a.m." Then CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "AM"
            If Right(CURRENT_LINE, 4) = "p.m." Then CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "PM"
            If CURRENT_LINE <> "" And IsDate(CURRENT_LINE) Then
                PUNCHREFERENCETIME = CDate(CURRENT_LINE)
            Else
                LastMessage = "Punch Start Time fault. Expect Scoring errors."
                LastMessageTitle = "  RUN INITIALISE PUNCHES WINDOW and INITIALISE A PUNCH."

            End If
            EVENTSTARTTIME = PUNCHREFERENCETIME
            DISPLAYTIME = PUNCHREFERENCETIME
            ' A converted date shorter than 11 characters has no time part, so a midnight time is
            ' appended for display.
            If Len(DISPLAYTIME) < 11 Then DISPLAYTIME = DISPLAYTIME & "  0:00:00 AM"
            DISPLAYTIME = NZtoAussie(DISPLAYTIME)
            Label1.Text = "  Punch Reference time" & vbCrLf & " " & DISPLAYTIME
            CourseStartTime = PUNCHREFERENCETIME
            ' The course finish time defaults to exactly one day after the reference time in both
            ' branches, and it seeds DTPicker2 below.
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CourseStartTime)
        Else
            LastMessage = "Punch Start Time not set. Expect Scoring errors."
            Label1.Text = LastMessage
            LastMessageTitle += "  RUN INITIALISE PUNCHES WINDOW."
            EVENTSTARTTIME = PUNCHREFERENCETIME
            DISPLAYTIME = PUNCHREFERENCETIME
            DISPLAYTIME = NZtoAussie(DISPLAYTIME)
            CourseStartTime = PUNCHREFERENCETIME
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CourseStartTime)
        End If
        DTPicker2 = CourseFinishTime
        DTPicker2text.Text = DTPicker2.ToString

        NetworkEnabled = False
        ' The network check covers four cases. A network list with the menu unchecked, or the menu
        ' checked with no list, queues a message and sets MessageinFormLoad. A list with the menu
        ' checked enables networking and the background menu. No list with the menu unchecked does
        ' nothing.
        ReDim NETWORKPATHS(0)  'Needed here early, or saving the the Network options file throws an error.
        LoadNetworkpaths()
        If UBound(NETWORKPATHS) > 0 Then
            If Not MnuNetworkEnable.IsChecked Then
                LastMessage = LastMessage + vbCrLf
                LastMessage = LastMessage + "A network list exists but is disabled. " & vbCrLf & _
                    "If you want networking enabled," & vbCrLf & _
                    " Use the NETWORK Menu to ENABLE NETWORK FOLDERS"
                LastMessageTitle += " NETWORKING OFF"
                MessageinFormLoad = True

            Else
                NetworkEnabled = True
                MnuBackground.IsEnabled = True
            End If
        Else
            If MnuNetworkEnable.IsChecked Then
                LastMessage = LastMessage + vbCrLf
                LastMessage = LastMessage + "Network_Options file is empty. " & vbCrLf & _
                    " Use the NETWORK Menu to select paths," & vbCrLf & _
                    " or to un-check ENABLE NETWORK FOLDERS."
                LastMessageTitle += " QUERY NETWORKING STATUS"
                MessageinFormLoad = True
            End If
        End If
        STORERESULTS = True ' set True so RESULTS scored can be added to
        ReDim ScoredFileDate(0)
        CourseCounter = 0
        ReDim CoursesToSearch(0)
        ReDim Tagid_Names(0)
        ReDim CategoryFile(0)
        PermanentManualCancel = False
        ThreadWarningKilled = False
        ShowPrintSpeed = False
        FailedPunchList()

        ReDim RawTagDates(0)
        ' Each option line is matched by its first four characters against BYTE0. BYTE0 is read by
        ' GetNextAlphanumeric from the file name after its first underscore. The rest of the line,
        ' from character six on, is read as a date.
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\RawTagDate_Options.txt") Then
            Dim FILENUM As Integer = FreeFile()
            FileOpen(FILENUM, PARENTPATH & "\RawTagDate_Options.txt", OpenMode.Input)
            Do While Not EOF(FILENUM)
                CURRENT_LINE = LineInput(FILENUM)
                ReDim Preserve RawTagDates(UBound(RawTagDates) + 1)
                RawTagDates(UBound(RawTagDates)) = CURRENT_LINE
            Loop
            FileClose(FILENUM)
            Dim COUNTER As Integer
            Dim RECORD As String
            Dim frq As String()
            frq = IO.Directory.GetFiles(PARENTPATH & "\RawTags")
            For Each Row As String In frq
                COUNTER = InStrRev(Row, "\")
                CURRENT_LINE = Right(Row, Len(Row) - COUNTER)
                COUNTER = InStr(CURRENT_LINE, "_")
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - COUNTER)
                GetNextAlphanumeric()
                Dim DATELEV As Date
                Dim DATEFILE As Date
                Dim FILEINFO As System.IO.FileInfo
                For J = 0 To UBound(RawTagDates)
                    RECORD = RawTagDates(J)
                    If Microsoft.VisualBasic.Left(RECORD, 4) = BYTE0 Then
                        DATELEV = Right(RECORD, Len(RECORD) - 5)
                        FILEINFO = New System.IO.FileInfo(Row)
                        DATEFILE = FILEINFO.CreationTime
                        ' A creation time later than the option date by at least a minute is moved
                        ' back to that date. Earlier or equal times are left as they are.
                        If DateDiff(DateInterval.Minute, DATELEV, DATEFILE) > 0 Then System.IO.File.SetCreationTime(Row, DATELEV)
                    End If
                Next J
            Next Row
        End If

        ' The display closed earlier is reopened only when CheckFiveValue is "1".
        If CheckFiveValue = "1" Then
            Check5 = True
            OpenDisplay()
            DISPLAYOBJECT.CallingForm = Me
            FULLLABEL = ""
            Label3.Focus()
        End If

        SUBMESSAGE = "ReadTags.Form_Load"
        If Err.Number Then ADDtoLOG()
        FormJustLoaded = True
    End Sub
    ''' <summary>
    ''' Sets CHOOSESOURCE(1) to PunchNums.txt for the LinePick window. Any open window named
    ''' WPFDiscrepancy is closed before the new LinePick is shown.
    ''' </summary>
    Public Sub InsertPunchStart()
        ReDim CHOOSESOURCE(1)
        CHOOSESOURCE(1) = PARENTPATH & "\PunchNums.txt"

        For Each WINDOW As Windows.Window In Application.Current.Windows
            If WINDOW.Name = "WPFDiscrepancy" Then
                WINDOW.Close()
            End If
        Next
        Dim Discrepancy As New LinePick()
        Discrepancy.CallingForm = Me
        Discrepancy.Label1.Content = "Choose a PUNCH to insert"
        Discrepancy.Show()
    End Sub
End Class
