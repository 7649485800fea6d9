' Reads the stored records of a punch unit over the reader connection. It decodes them into tag
' and time lines, saves them under RawPunches, and reports whether the tag typed into Text1 is
' among them. Menus rebuild per-punch summaries from tag data and check which BRIEF punches and
' teams are still unread. Form_Load copies the punch list into PunchIDS, PunchValues and
' PunchStatus and builds BriefList, which the search and brief-check routines read later. Received
' text goes through RXInterrupt and ProcessBuffer into the STATECOUNTER state machine in
' PunchConnected; each state sends a command and the reply moves it on, with DONEXTINLOOP chaining
' states that need no reply. Most routines pass data through shared globals such as CURRENT_LINE,
' BYTE0 and DISPLAYLINES, so these must be set before a call and read right after it.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class ReadPunches

    Public ReadPunchesChanged As Boolean 'This variable is whether form is currently shown.
    ''' <summary>
    ''' Set by CheckValidCode: Numbers when the entered code is two or three digits found among
    ''' PunchValues, Letters when it is three letters found among PunchIDS; both end False on any
    ''' rejection.
    ''' </summary>
    Public Numbers As Boolean
    Public Letters As Boolean
    ''' <summary>
    ''' Set by ShowFoundTag when the tag typed in Text1 appears in the punch; cleared at the start
    ''' of each read in state 10, and chooses the sound played in state 160.
    ''' </summary>
    Public TagFound As Boolean

    Private Reply As Integer
    Private KeyCode As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X, Y As Single

    ''' <summary>
    ''' True from a FOUND line until a LOST line; while it is False, ProcessBuffer ignores ordinary
    ''' reply lines.
    ''' </summary>
    Private StillInPlace As Boolean
    ''' <summary>
    ''' Set in state 86 once a tag word matches Text1's code, so the next time line is passed to
    ''' ShowFoundTag; reset to False at the start of each record read in state 70.
    ''' </summary>
    Private NoteNextTime As Boolean
    ''' <summary>
    ''' True when the record count reads as " 0"; state 70 then builds a header-only PUNCHLINES
    ''' instead of reading memory, and state 100 clears it again.
    ''' </summary>
    Private ZeroLengthPunch As Boolean
    ''' <summary>
    ''' Set in SearchForBrief when every BRIEF punch in BriefList already has a RawPunches file.
    ''' </summary>
    Private ListFull As Boolean

    ''' <summary>
    ''' Count of tag words, meaning words other than the 0000 time markers, in the record just
    ''' decoded; it is shown in Label6.
    ''' </summary>
    Private NumberOfPunches As Integer
    ''' <summary>
    ''' Highest BYTERECORD index unpacked from a block: 13 for the first block of a record and 15
    ''' for each later block.
    ''' </summary>
    Private PunchRecordMax As Integer
    ''' <summary>
    ''' PunchIDS, PunchValues and PunchStatus are parallel arrays filled once in Form_Load from
    ''' index 1 upward; index 0 stays unused.
    ''' </summary>
    Private PunchIDS() As String
    Private PunchValues() As String
    Private PunchStatus() As String
    ''' <summary>
    ''' Comma-terminated "value ID" entries, one for each listed punch whose status is BRIEF; read
    ''' by SearchForBrief and by state 180.
    ''' </summary>
    Private BriefList As String
    ''' <summary>
    ''' All lines beginning with a space from the RawPunches files of read BRIEF punches, joined end
    ''' to end; SearchForBrief consumes it five characters at a time.
    ''' </summary>
    Private BriefedTagList As String
    ''' <summary>
    ''' Reused by SearchForBrief: first to hold the kept TagNums.txt lines, then, for each course,
    ''' the grouped list of teams not briefed.
    ''' </summary>
    Private TeamTagNum() As String
    Private UnreadBrief As String
    ''' <summary>
    ''' LastTime and LastDay hold the parts of the latest time line decoded in state 86; NextDay and
    ''' NextTime receive what ShowFoundTag shows.
    ''' </summary>
    Private LastTime As String
    Private NextTime As String
    Private LastDay As String
    Private NextDay As String
    Private PunchDay As String
    Private localFile As String
    ''' <summary>
    ''' The word or hex time last decoded in state 86; ShowFoundTag converts it into a displayed
    ''' time.
    ''' </summary>
    Private ThisRecord As String
    ''' <summary>
    ''' History lines merged across every punch whose value equals the entered number; sorted by
    ''' SortMyPunchHistory and shown by OnePunchDisplay.
    ''' </summary>
    Private MyPunchHistory() As String
    Private CharCount As Integer     ' column count AddToDisplay starts its next line from

    ''' <summary>
    ''' Timer1 counts TAGTIMER upward while the form is open.
    ''' </summary>
    Private Timer1 As DispatcherTimer
    ''' <summary>
    ''' Timer2 guards the first reply of a read and shows an error if that reply is slow.
    ''' </summary>
    Private Timer2 As DispatcherTimer

    ''' <summary>
    ''' MyRatio is the height-to-width ratio taken at load, with TitleHeight left out;
    ''' Me_Sizechanged uses it to derive the height from the width.
    ''' </summary>
    Private MyRatio As Double
    Private TitleHeight As Double
    Private FirstHeight As Double
    Private FirstWidth As Double
    ''' <summary>
    ''' Stays False until the end of Form_Load, so resizes during loading are not adjusted.
    ''' </summary>
    Private FormJustLoaded As Boolean

    ''' <summary>
    ''' Example: with MyRatio 0.622 and a width of 900, the height becomes 0.622 × 900 + 28 ≈ 587.8.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged

        If FormJustLoaded Then
            Me.Height = MyRatio * Me.Width + TitleHeight 'Keep ratio of width to actual screen height constant.
        End If

    End Sub
    Private Sub Form_Load() Handles Me.Loaded

        Dim Increment As Double

        TitleHeight = 28  'This is the size of the Title bar, outside the actual window

        ' The height is grown by 1.2 before the ratio is taken. That raises SizeChanged, but
        ' FormJustLoaded is still False, so the handler changes nothing. Example: a 400 × 600
        ' window becomes 401.2 high, and MyRatio = (401.2 − 28) / 600 ≈ 0.622.
        Increment = 1.2
        FirstHeight = (Me.Height) + Increment
        FirstWidth = Me.Width
        Me.Height = Me.Height + Increment
        MyRatio = (Me.Height - TitleHeight) / (Me.Width)

        ' Records this window in the shared OpenForm and CALLINGFORM globals; the same two
        ' assignments are made again after the files are loaded.
        ROGAINEIDOBJECT.OpenForm = Me.Name
        CALLINGFORM = Me

        MnuCheckBRIEFPunches.ToolTip = "Checks any already-read BRIEF Punches for un-briefed Tags." & vbCrLf &
            "Will report if some Brief punches have not been read."
        MnuDebugPrint.ToolTip = "If ticked, then clicking PRINT will send the display text" & vbCrLf &
            "to a file DebugPrint.txt instead of the default printer"
        MnuPunch.ToolTip = "Insert a Punch to extract its record." & vbCrLf &
            "A file is saved in a folder 'RawPunches'." & vbCrLf &
            " " & vbCrLf &
            "Most often used to read BRIEF Punches" & vbCrLf &
            "just before the start time, to check that all tags" & vbCrLf &
            "have been BRIEFED. Shows a display of which tags are missing," & vbCrLf &
            "And which BRIEF punches have not yet been read."
        MnuTags.ToolTip = "Searches all Tags which have been read," & vbCrLf &
            "finds the Punches they have logged," & vbCrLf &
            "And creates a summary of each Punch" & vbCrLf &
            "in a folder 'PunchFromTags'."

        ' With ERRORTRAP set, a failing statement is skipped and its error stays in Err, so the
        ' Err.Number check at the end of the routine writes one log entry under SUBMESSAGE. Most
        ' routines here use the same pattern.
        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' DoesDirectoryExist answers through DIREXISTS for the name in DIRNAME; the folder is
        ' created under PARENTPATH when missing, before any punch file is written into it.
        DIRNAME = "RawPunches" 'First check if directories already exist
        DoesDirectoryExist()
        If Not DIREXISTS Then
            DUMMYLINE = PARENTPATH & "\RawPunches"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If

        ' STARTTIMEKNOWN becomes True only when ReadEventReference leaves FILEOPENED set.
        ' CURRENT_LINE then supplies PUNCHREFERENCETIME, the base that ShowFoundTag adds record
        ' seconds to. A nonzero TIMESHIFT is added to it as seconds.
        STARTTIMEKNOWN = False

        ReadEventReference()

        If FILEOPENED Then
            STARTTIMEKNOWN = True
            PUNCHREFERENCETIME = CURRENT_LINE
            If TIMESHIFT Then
                PUNCHREFERENCETIME = DateAdd(DateInterval.Second, TIMESHIFT, PUNCHREFERENCETIME)
            End If
        End If

        KILLNOFILEMESSAGE = True 'avoid annoying false message box
        ReadTagFile2RAM()
        KILLNOFILEMESSAGE = False 'avoid annoying false message box


        Command1.ToolTip = "Returns to the Main Menu."

        ' Reader state starts idle: with STATECOUNTER at 0, ProcessBuffer ignores reply lines
        ' until a FOUND line arrives.
        StillInPlace = False
        STATECOUNTER = 0
        TAGINSERTED = False
        ReadPunchFile2RAM()
        ReDim DISPLAYLINES(0)
        PUNCHNUMSSHOW = True
        CHECK_PUNCHNUMS()
        ReDim DISPLAYLINES(0)

        ROGAINEIDOBJECT.OpenForm = Me.Name
        CALLINGFORM = Me
        VOLTSSTUCK = False
        PRINTDEBUG = False
        Delay(200)
        OUTPUT_LINE = "*B"
        SendLine() 'This should force enable Base printing to reset
        ReDim TeamTagNum(0)
        READ_PUNCHES = Me
        PUNCHCALLINGFORM = "ReadPunches"
        TagDataBase()
        ' PUNCHLINES is re-dimmed and refilled for every punch read (case 70), so the punch list
        ' is copied into PunchIDS, PunchValues and PunchStatus now. Returning here skips the
        ' printing options, Timer1's start and size-ratio setup below; the timers are made first,
        ' as case 10 and Form_Unload use them.
        AddHandlersInFormLoad()
        ' Example: a UBound of 6 gives arrays of size 1 and one entry, taken from PUNCHLINES(4).
        ' The first three lines and the last line are never parsed as punches.
        If UBound(PUNCHLINES) < 6 Then Exit Sub 'no valid Punchnum data
        ReDim PunchIDS(UBound(PUNCHLINES) - 5)
        ReDim PunchValues(UBound(PUNCHLINES) - 5)
        ReDim PunchStatus(UBound(PUNCHLINES) - 5)
        BriefList = ""
        For I = 4 To UBound(PUNCHLINES) - 2
            CURRENT_LINE = PUNCHLINES(I)
            PunchIDS(I - 3) = Strings.Left(CURRENT_LINE, 3)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
            GetTabDelimitedText()
            ' The first field becomes the value and the third becomes the status; the second is
            ' read and dropped. A BRIEF status appends "value ID," to BriefList.
            PunchValues(I - 3) = BYTE0
            Dim tempString As String = BYTE0
            GetTabDelimitedText()
            GetTabDelimitedText()
            PunchStatus(I - 3) = BYTE0
            If BYTE0 = "BRIEF" Then BriefList = BriefList & CStr(tempString) & " " & CStr(PunchIDS(I - 3)) & ","
        Next

        LoadPrintingOptions()

        Timer1.IsEnabled = True

        SUBMESSAGE = "ReadPunches.Form_Load"
        If Err.Number Then AddtoLOG()


        ' FormJustLoaded is set before the width is scaled by SCREENMAG, so that resize runs
        ' through Me_Sizechanged and the height follows the kept ratio.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG

    End Sub
    ''' <summary>
    ''' Both timers tick every 500 ms but start disabled. Timer1 is enabled at the end of Form_Load;
    ''' Timer2 runs only while waiting for the first reply of a read.
    ''' </summary>
    Private Sub AddHandlersInFormLoad()

        Timer1 = New DispatcherTimer()
        Timer1.Interval = TimeSpan.FromMilliseconds(500)
        AddHandler Timer1.Tick, AddressOf Timer1_Timer

        Timer2 = New DispatcherTimer()
        Timer2.Interval = TimeSpan.FromMilliseconds(500)
        AddHandler Timer2.Tick, AddressOf Timer2_Tick

    End Sub
    ''' <summary>
    ''' Adds one to the shared TAGTIMER on each Timer1 tick, about twice a second.
    ''' </summary>
    Private Sub Timer1_Timer()
        TAGTIMER = TAGTIMER + 1
    End Sub
    Private Sub Form_ActivateHandler() Handles MyBase.Activated
        Form_Activate()
    End Sub
    ''' <summary>
    ''' An activation that follows a message box is absorbed once by clearing MESSAGEACTIVE, so it
    ''' does not move focus. Otherwise Text1 gets focus when Command1 and Frame1 are both visible,
    ''' since Visibility 0 is Visible.
    ''' </summary>
    Private Sub Form_Activate()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False
            Exit Sub
        End If

        If Command1.Visibility = 0 And Frame1.Visibility = 0 Then Text1.Focus()

    End Sub
    ''' <summary>
    ''' Sets five print settings to defaults, then overrides each one from the first line of
    ''' TagReader_Options.txt. That line's first five tab fields are paper size, orientation, lines
    ''' per page, font and font size, in that order; an empty field keeps its default. Without the
    ''' file, only the defaults apply.
    ''' </summary>
    Private Sub LoadPrintingOptions()

        MyPaperSize = "A4"
        MyOrientation = "Portrait"
        LinesPerPage = "74"
        MyDefaultFont = "Lucida Console"
        LocalFontSize = "8"

        Dim filenumber As Integer
        filenumber = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagReader_Options.txt") = True Then
            FileOpen(filenumber, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
            CURRENT_LINE = LineInput(filenumber)
            Dim varStore As String = CURRENT_LINE
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then MyPaperSize = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then MyOrientation = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LinesPerPage = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then MyDefaultFont = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LocalFontSize = STRIPPEDSTRING
            FileClose(filenumber)

            ' The five settings are rejoined with tabs and searched for in the line as read. When
            ' they are not found, for example because an empty field was replaced by its default,
            ' a1 is set to 1.
            Dim varStoreSearch As String = MyPaperSize & vbTab & MyOrientation & vbTab & LinesPerPage & vbTab & MyDefaultFont & vbTab & LocalFontSize
            If InStr(varStore, varStoreSearch) = 0 Then 'Options have changed from last run
                a1 = 1
            End If
        End If

    End Sub
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    Private Sub Command1_Click()
        ' Closing raises the Closed event, which runs Form_Unload.
        Me.Close()
    End Sub
    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Private Sub Text2_Keyup(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Text2.KeyUp
        ' Pressing Enter in Text2 runs the same search as the Command2 button.
        If e.Key = System.Windows.Input.Key.Enter Then
            Command2_Click()
        End If
    End Sub
    ''' <summary>
    ''' Runs the search chosen by the menu mode. ALL writes one PunchFromTags file per listed punch.
    ''' A number processes every listed punch with that value and then displays the merged history.
    ''' Three letters write one file named after the code.
    ''' </summary>
    Private Sub Command2_Click()

        Dim localrecord As String
        Dim I As Integer
        Dim J As Integer

        If ERRORTRAP Then
            On Error Resume Next
        End If

        PUNCHTOFIND = UCase(Text2.Text)
        ' ALL mode: each punch gets its own file, named "value ID from Tags.txt", under
        ' PunchFromTags.
        If Me.MnuAllpunch.IsChecked Then
            Label6.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))
            If UBound(PunchIDS) > 0 Then
                ' Command3 is shown as a stop button (Visibility 0 is Visible). Command3_Click
                ' hides it, and after each punch the loop tests for Hidden and leaves at once. The
                ' DoEvents call in SortAndWrite lets that click be handled while the loop runs.
                Command3.Visibility = 0
                For I = 1 To UBound(PunchIDS)
                    localrecord = PunchValues(I)
                    PUNCHTOFIND = PunchIDS(I)
                    NEWRAWFILE = localrecord & " " & PUNCHTOFIND & " from Tags.txt"
                    ' PUNCHHISTORY is emptied before each SearchDataBase call, so each file holds
                    ' only the lines found for the punch in PUNCHTOFIND.
                    ReDim PUNCHHISTORY(0)
                    SearchDataBase()
                    SortAndWrite()
                    If Command3.Visibility = Visibility.Hidden Then
                        Label6.Content = ""
                        Label6.Background = New SolidColorBrush(Color.FromRgb(208, 206, 192))
                        Exit Sub
                    End If
                Next
                ' Reached only when every punch has been processed; the stop button is hidden
                ' again.
                Command3.Visibility = 1
            Else
                ' An upper bound of 0 means Form_Load parsed no punch entries.
                MESSAGEACTIVE = True
                MsgBox("Punchnums.txt not found. Can't proceed.")
                Exit Sub
            End If
            Label6.Content = "FINISHED"
            Label6.Background = New SolidColorBrush(Color.FromRgb(208, 206, 192))
            ROGAINEIDOBJECT.DoEvents()
            SPLASH(2000, "Defsound", "Extracted records created in sub-directory PunchFromTags.")
        Else
            ' Single-punch mode: CheckValidCode sets Numbers or Letters only for a well-formed
            ' code that is present in the punch list.
            CheckValidCode()
            If Not Numbers And Not Letters Then Exit Sub
            If Numbers Then
                If UBound(PunchValues) > 0 Then
                    ReDim MyPunchHistory(0)
                    ' Every entry whose value equals the entered number is processed, so a value
                    ' listed under several IDs gives one file per ID and one merged history.
                    ' PUNCHTOFIND is switched to the ID for the search and set back to the number
                    ' afterwards, so the next comparison still works.
                    For I = 1 To UBound(PunchIDS)
                        If PUNCHTOFIND = PunchValues(I) Then
                            localrecord = PunchValues(I)
                            PUNCHTOFIND = PunchIDS(I)
                            NEWRAWFILE = localrecord & " " & PUNCHTOFIND & " from Tags.txt"
                            ReDim PUNCHHISTORY(0)
                            SearchDataBase()
                            SortAndWrite()
                            ' Entries are copied from index 1 onward and appended to
                            ' MyPunchHistory, whose index 0 stays empty.
                            For J = 1 To UBound(PUNCHHISTORY)
                                ReDim Preserve MyPunchHistory(UBound(MyPunchHistory) + 1)
                                MyPunchHistory(UBound(MyPunchHistory)) = PUNCHHISTORY(J)
                                BYTE0 = PUNCHHISTORY(J)
                            Next
                            SortMyPunchHistory()
                            PUNCHTOFIND = localrecord
                        End If
                    Next
                    ' OnePunchDisplay takes its header from NEWRAWFILE as set by the last match.
                    OnePunchDisplay()
                Else
                    MESSAGEACTIVE = True
                    MsgBox("Punchnums.txt not found. Can't proceed.")
                    Exit Sub
                End If
            Else
                ' A letter code is searched directly, and its file is named after the three
                ' letters.
                NEWRAWFILE = PUNCHTOFIND & " from Tags.txt"
                ReDim PUNCHHISTORY(0)
                SearchDataBase()
                SortAndWrite()
            End If
        End If

        SUBMESSAGE = "ReadPunches.Command2_Click"
        If Err.Number Then AddtoLOG()

    End Sub
    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub
    Private Sub Command3_Click()
        ' Hiding the button (Visibility 1 is Hidden) is the stop signal that the ALL loop in
        ' Command2_Click tests for.
        Command3.Visibility = 1
    End Sub
    Private Sub Form_UnloadHandler(sender As Object, e As System.EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub
    ''' <summary>
    ''' Runs after the window has closed. It stops punch reading on the device if the port is still
    ''' open, unticks Check5, stops Timer1 and closes any open display window.
    ''' </summary>
    Private Sub Form_Unload()
        If ERRORTRAP Then
            On Error Resume Next
        End If

        If ROGAINEIDOBJECT.MyPort.IsOpen Then
            OUTPUT_LINE = "B100"
            SendLineLF() 'Should disable punch reading and return a Buzzer Stop
        End If

        Display.CallingForm = Me
        Me.Check5.IsChecked = False
        Timer1.IsEnabled = False
        Close_Display()
        SUBMESSAGE = "ReadPunches.Form_Unload"
        If Err.Number Then AddtoLOG()

    End Sub
    Private Sub Close_Display()
        ' Windows are matched by the name WPFDisplay, so every open window with that name is
        ' closed.
        For Each MyForm As Window In Application.Current.Windows
            If MyForm.Name = "WPFDisplay" Then
                MyForm.Close()
            End If
        Next
    End Sub
    Private Sub MnuAllpunch_ClickHandler() Handles MnuAllpunch.Click
        MnuAllpunch_Click()
    End Sub
    ''' <summary>
    ''' Switches to ALL mode: the reading panels are hidden (Visibility 1) and Frame2 is shown, with
    ''' Text2 fixed to ALL and disabled so the search covers every punch.
    ''' </summary>
    Private Sub MnuAllpunch_Click()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        STORERESULTS = True
        MnuAllpunch.IsChecked = True
        MnuOnePunch.IsChecked = False
        MnuPunch.IsChecked = False
        Frame1.Visibility = 1
        Frame4Frame.Visibility = 1
        Frame5.Visibility = 1
        Frame6.Visibility = 1

        Label1.Visibility = 1
        Frame2.Visibility = 0
        Text2.Text = "ALL"
        Text2.IsEnabled = False
        SUBMESSAGE = "ReadPunches.mnuAllpunch_Click"
        If Err.Number Then AddtoLOG()

    End Sub
    Private Sub MnuOnePunch_ClickHandler() Handles MnuOnePunch.Click
        MnuOnePunch_Click()
    End Sub
    Private Sub MnuCheckBRIEFPunches_Click(sender As Object, e As System.EventArgs) Handles MnuCheckBRIEFPunches.Click

        BriefPunchCheck()

    End Sub
    Private Sub MnuDebugPrint_Click(sender As Object, e As System.EventArgs) Handles MnuDebugPrint.Click

        If MnuDebugPrint.IsChecked Then PRINTDEBUG = True Else PRINTDEBUG = False

    End Sub
    Private Sub BriefPunchCheck()

        SearchForBrief()

    End Sub
    ''' <summary>
    ''' Uses the same panel switch as ALL mode, but Text2 is cleared, enabled and focused so a punch
    ''' code can be typed.
    ''' </summary>
    Private Sub MnuOnePunch_Click()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        MnuAllpunch.IsChecked = False
        MnuOnePunch.IsChecked = True
        MnuPunch.IsChecked = False
        Frame1.Visibility = 1
        Frame4Frame.Visibility = 1
        Frame5.Visibility = 1
        Frame6.Visibility = 1

        Label1.Visibility = 1
        Frame2.Visibility = 0
        Text2.IsEnabled = True
        Text2.Focus()
        Text2.Text = ""
        SUBMESSAGE = "ReadPunches.mnuOnePunch_Click"
        If Err.Number Then AddtoLOG()

    End Sub
    Private Sub MnuPunch_ClickHandler() Handles MnuPunch.Click
        MnuPunch_Click()
    End Sub
    ''' <summary>
    ''' Shows the reading panels (Visibility 0) and hides the search frame. A result display
    ''' recorded as open by Check5 is closed. State 10 calls this when a punch is inserted while
    ''' another mode is active.
    ''' </summary>
    Private Sub MnuPunch_Click()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        MnuAllpunch.IsChecked = False
        MnuOnePunch.IsChecked = False
        Frame1.Visibility = 0
        Frame4Frame.Visibility = 0
        Frame5.Visibility = 0
        Frame6.Visibility = 0
        Label1.Visibility = 0
        Frame2.Visibility = 1

        If Me.Check5.IsChecked = True Then
            Me.Check5.IsChecked = False
            Me.Check5.IsChecked = False
            Close_Display()
        End If

        Text1.Focus()
        SUBMESSAGE = "ReadPunches.mnuPunch_Click"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Works on the shared BUFFER of received text. Nothing is processed until BUFFER ends in CR
    ''' LF, so a partial line waits for later calls. In both branches, a "^" in the text
    ''' (case-insensitive) changes ROGAINE_ID.Label1's Visibility from 0 to 1.
    ''' </summary>
    Public Sub RXInterrupt()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        If Right(BUFFER, 2) <> vbCrLf Then
            If ROGAINE_ID.Label1.Visibility = 0 Then 'If RFID window available, write to it
                If CLng(InStr(1, BUFFER, "^", 1)) Then ROGAINE_ID.Label1.Visibility = 1 'Force rogaineID visible
            End If

            Exit Sub
        Else
            If ROGAINE_ID.Label1.Visibility = 0 Then 'If RFID window available, write to it
                If CLng(InStr(1, BUFFER, "^", 1)) Then ROGAINE_ID.Label1.Visibility = 1 'Force rogaineID visible
            End If

            ' The complete line is moved to CURRENT_LINE and BUFFER is emptied before
            ' ProcessBuffer runs, so text arriving afterwards starts a new line.
            CURRENT_LINE = BUFFER
            BUFFER = ""
            ProcessBuffer()
        End If

        SUBMESSAGE = "ReadPunches.XInterrupt"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Routes one complete reply line. The case-insensitive tests run in order, so a line
    ''' containing FOUND is never treated as LOST or Connected.
    ''' </summary>
    Private Sub ProcessBuffer()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE)
        If CURRENT_LINE = "" Then Exit Sub

        If CLng(InStr(1, CURRENT_LINE, "FOUND", vbTextCompare)) Then
            StillInPlace = True
            STATECOUNTER = 10
            PunchConnected()
        ElseIf CLng(InStr(1, CURRENT_LINE, "LOST", vbTextCompare)) Then
            StillInPlace = False 'Punch no longer connected
            ' A LOST line while still waiting for the first reply (state 20) sets VOLTSSTUCK, so
            ' the next read skips that step. From 190, the expected removal, the read moves to
            ' state 180; from any other state it ends through state 200. Either handler runs at
            ' once through the PunchConnected call.
            If STATECOUNTER = 20 Then VOLTSSTUCK = True
            If STATECOUNTER <> 190 Then STATECOUNTER = 200 Else STATECOUNTER = 180 'finished reading Punches
            DONEXTINLOOP = False
            PunchConnected() 'Exit to normal wait loop, and will show next Punch inserted.
        ElseIf CLng(InStr(1, CURRENT_LINE, "Connected", vbTextCompare)) Then
            ROGAINE_ID.Label1.Visibility = 1
            If Not INTERFACEFOUND Then SPEAK("Foundinterface")
            INTERFACEFOUND = True
            Delay(20) 'wait for serialports to clear
            DONEXTINLOOP = False
            OUTPUT_LINE = "*B"
            SendLine()
        Else
            'Only send more if all messages from the main cycle are dealt with
            If StillInPlace = False Then Exit Sub
            DONEXTINLOOP = False

            ' State 0 is idle, so replies that arrive after an error or a finished read are
            ' ignored.
            If STATECOUNTER = 0 Then Exit Sub

            PunchConnected()

            While DONEXTINLOOP = True
                PunchConnected()
            End While
        End If

        SUBMESSAGE = "ReadPunches.ProcessBuffer"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Performs one step of the read per call, chosen by STATECOUNTER. Each state sets the next
    ''' state first, sends a command when a reply is needed, and relies on ProcessBuffer to call
    ''' again when that reply arrives. After ReadBaseID, DecodeRecordCountOld and ReadBaseE2ROM, a
    ''' state returns if STATECOUNTER is 200, so the error is shown on the next call.
    ''' </summary>
    Private Sub PunchConnected()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Dim localTagCode As Long
        Dim decimalRecord, recorddays As Long
        Dim recordhours, recordminutes, remainingseconds As Long
        Dim remainingdays As Decimal

        Select Case STATECOUNTER

            Case 10
                'Should now be continually reading Punches
                'Show with ellipse button and label
                STATECOUNTER = 20
                ' A punch inserted while another mode is active switches the window to reading
                ' mode first; then the per-read labels, counters and TagFound are reset.
                If MnuPunch.IsChecked = False Then MnuPunch_Click()
                RESCORE = False 'Ensure pressing "START SCAN" will not rescore if punch change has happened
                Label3.Visibility = 1
                Label5.Visibility = 1
                Label7.Visibility = 1
                Label8.Visibility = 1
                Frame5.Visibility = 0
                Frame6.Visibility = 0
                Label1.Content = "  Reading Punch"
                Label1.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                If BASICFORM Then
                    BASIC_READER.Label21.Content = "  Reading Punch"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                End If
                NumberOfPunches = 0
                Label6.Content = " " & "No Tags found."
                TagFound = False
                ' If the previous read was lost at state 20, the first command is skipped: the
                ' read starts at state 30 with the voltage shown as unavailable.
                If VOLTSSTUCK Then
                    STATECOUNTER = 30
                    Frame4.Content = " " & "Battery Voltage"
                    VOLTSSTUCK = False
                    Label2.Content = "not available"
                    OUTPUT_LINE = "B9"
                    SendLineLF()
                    Exit Sub
                End If
                OUTPUT_LINE = "B4"
                SendLineLF()
                ' Timer2 starts with the first command; if its tick comes before states 20 or 30
                ' stop it, an error is shown.
                Timer2.IsEnabled = True
            Case 20
                STATECOUNTER = 30
                ' DecodeVOLTS leaves its text in VOLTSTEXT. Text ending in % gets the FUEL TANK
                ' caption; anything else is captioned as a voltage.
                DecodeVOLTS()
                Timer2.IsEnabled = False
                Label2.Content = VOLTSTEXT
                If Right(VOLTSTEXT, 1) <> "%" Then
                    Frame4.Content = " Battery Voltage"
                Else
                    Frame4.Content = " FUEL TANK"
                End If
                OUTPUT_LINE = "B9"
                SendLineLF()
            Case 30
                ' STATECOUNTER is set to 50 before ReadBaseID, so a value of 200 afterwards can
                ' only have come from that call.
                STATECOUNTER = 50
                Timer2.IsEnabled = False
                ReadBaseID()
                If STATECOUNTER = 200 Then Exit Sub
                ' The base ID is shown twice: as the decimal value of BASEID and as the last three
                ' characters of BASEIDALPHA.
                Text3.Text = Hex2Dec(BASEID).ToString
                Text4.Text = "  " & Right(BASEIDALPHA, 3)
                If BASICFORM Then BASIC_READER.Label23.Content = "  " & Right(BASEIDALPHA, 3)
                Frame4Frame.Visibility = 0
                Frame5.Visibility = 0
                OUTPUT_LINE = "BF"
                SendLineLF()

            Case 50
                'Read punches as arrived
                DecodeRecordCountOld()
                If STATECOUNTER = 200 Then Exit Sub
                Text5.Text = RECORDTEXT & " of 4062"
                Frame6.Visibility = 0
                ZeroLengthPunch = False
                ' A record count of " 0" marks an empty punch; state 70 then skips reading the
                ' punch memory.
                If RECORDTEXT = " 0" Then ZeroLengthPunch = True
                E2ROMADDRESS = "1FE0"
                OUTPUT_LINE = "BE" & E2ROMADDRESS
                SendLineLF() 'Reads from the last byte of the punch E2ROM BackwardS
                STATECOUNTER = 70
                DONEXTINLOOP = False
            Case 70
                DONEXTINLOOP = False
                STATECOUNTER = 80
                ReadBaseE2ROM()
                If STATECOUNTER = 200 Then Exit Sub
                ' PUNCHLINES is rebuilt for every read. It starts with a "Punch Code" header at
                ' index 1, and index 0 is left empty.
                ReDim PUNCHLINES(1)
                ' For an empty punch, END: follows the header at once and the state jumps to 100
                ' with DONEXTINLOOP set, so the file is written without further replies. Here the
                ' ID is padded on the left with A to three characters.
                If ZeroLengthPunch = True Then 'Set up a dummy 0 line punch
                    ReDim PUNCHLINES(2)
                    PUNCHLINES(1) = "Punch Code " & Right("AAA" & BASEIDALPHA, 3)
                    PUNCHLINES(2) = "END:"
                    STATECOUNTER = 100
                    DONEXTINLOOP = True
                    Exit Sub
                End If
                ' PUNCHRECORDSIZE counts the words still to be read. It is taken from RECORDTEXT
                ' and counted down in state 80, where each word is two BYTERECORD entries joined.
                PUNCHRECORDSIZE = CLng(Val(RECORDTEXT))
                PUNCHLINES(1) = "Punch Code " & Right(BASEIDALPHA, 3)
                PUNCHRECORDLINES = PUNCHRECORDSIZE + 1
                ReDim PUNCHRECORD(0)
                NoteNextTime = False
                PunchRecordMax = 13
                OUTPUT_LINE = "BE00" 'Point to Tag number
                SendLineLF()
            Case 80
                ReadBaseE2ROM() 'Read 32 lines of RAM, starting at address in "addressData()"
                ' DONEXTINLOOP is raised first, so that a 200 or 86 outcome is handled at once by
                ' the loop in ProcessBuffer.
                DONEXTINLOOP = True
                If STATECOUNTER = 200 Then Exit Sub
                I = 0
                Do
                    ReDim Preserve PUNCHRECORD(UBound(PUNCHRECORD) + 1)
                    PUNCHRECORD(UBound(PUNCHRECORD)) = BYTERECORD(PunchRecordMax - I) & _
                            BYTERECORD(PunchRecordMax - I - 1)
                    PUNCHRECORDSIZE = PUNCHRECORDSIZE - 1
                    If PUNCHRECORDSIZE = 0 Then Exit Do
                    I = I + 2
                Loop While I <= PunchRecordMax
                PunchRecordMax = 15
                Label1.Content = " " & "Record " & Str(UBound(PUNCHRECORD))
                If BASICFORM Then BASIC_READER.Label21.Content = " " & "Record " & Str(UBound(PUNCHRECORD))
                If PUNCHRECORDSIZE = 0 Then
                    STATECOUNTER = 86 'Punch completely read - process it
                    Exit Sub
                End If
                ' Words remain: the flag is cleared and BD requests the next block, whose reply
                ' returns to this state.
                STATECOUNTER = 80
                DONEXTINLOOP = False
                OUTPUT_LINE = "BD"
                SendLineLF()
            Case 86
                'process punch just read
                'Save complete read punch in RAM Object PUNCHLINES to be written to file
                'Also collect tag ID's from records
                DONEXTINLOOP = True
                STATECOUNTER = 200
                ' STATECOUNTER is already 200, so a record with no words is reported as an error
                ' on the next loop pass.
                If UBound(PUNCHRECORD) < 1 Then Exit Sub 'insufficient Punch record to display
                J = 1
                WRITE_LINE = ""
                ' Text1's code is left-padded with A to four characters before conversion; for
                ' example, "XY" becomes "AAXY".
                localTagCode = Alpha2Dec(Right("AAAA" & UCase(Text1.Text), 4))
                Do
                    ' A word of 0000 marks a timestamp held in the next two words. Tag words
                    ' gathered so far are flushed as one line first, so each time line follows the
                    ' tags logged before it.
                    If PUNCHRECORD(J) = "0000" Then
                        If WRITE_LINE <> "" Then
                            ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
                            PUNCHLINES(UBound(PUNCHLINES)) = WRITE_LINE
                            WRITE_LINE = ""
                        End If
                        ThisRecord = PUNCHRECORD(J + 1) & PUNCHRECORD(J + 2)
                        J = J + 2
                        ' The hex time is split into days, hours, minutes and seconds. Example:
                        ' 90061 seconds is 1 day, leaving 3661, which is 1 hour, 1 minute and 1
                        ' second, so the line reads "Time 0001 01:01:01".
                        decimalRecord = Hex2Dec(ThisRecord)
                        remainingdays = decimalRecord
                        recorddays = CLng(Fix(remainingdays / (86400))) 'convert to days
                        decimalRecord = decimalRecord - (recorddays * 86400)
                        remainingdays = decimalRecord
                        CURRENT_LINE = "Time " & Right("0000" & recorddays, 4)
                        recordhours = CLng(Fix(remainingdays / (60 * 60))) 'Calc hours
                        decimalRecord = decimalRecord - (recordhours * 60 * 60) 'Calc leftover minutes
                        CURRENT_LINE = CURRENT_LINE & " " & Right("00" & recordhours, 2)
                        recordminutes = CLng(Fix(decimalRecord / 60)) 'Calc minutes
                        remainingseconds = decimalRecord - recordminutes * 60 'Calc leftover seconds
                        CURRENT_LINE = CURRENT_LINE & ":" & Right("00" & recordminutes, 2) & ":" & Right("00" & remainingseconds, 2)
                        ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
                        PUNCHLINES(UBound(PUNCHLINES)) = CURRENT_LINE
                        ' The last 13 characters, "dddd hh:mm:ss", give LastDay from their first
                        ' four characters and LastTime from their last eight.
                        LastTime = Right(CURRENT_LINE, 13)
                        LastDay = Strings.Left(LastTime, 4)
                        LastTime = Right(LastTime, 8)
                        ' Only the first time line after a matching tag is reported: ShowFoundTag
                        ' sets Label5 to Visible, which fails this test afterwards.
                        If NoteNextTime And Label5.Visibility = 1 Then
                            ShowFoundTag()
                        End If 'Report on next line is tag number


                    Else
                        ThisRecord = PUNCHRECORD(J)
                        ' Every other word is a tag code. It is counted and appended in Dec2Alpha
                        ' form with a leading space; SearchForBrief relies on that leading space
                        ' to find tag lines.
                        NumberOfPunches = NumberOfPunches + 1
                        decimalRecord = Hex2Dec(PUNCHRECORD(J))

                        ' A match with Text1's code, tested only when Text1 is not empty, sets
                        ' NoteNextTime and hides the result labels until the next time line fills
                        ' them.
                        If localTagCode = decimalRecord And Text1.Text <> "" Then
                            NoteNextTime = True
                            Label5.Visibility = 1
                            Label7.Visibility = 1
                            Label8.Visibility = 1

                        End If
                        WRITE_LINE = WRITE_LINE & " " & Dec2Alpha(decimalRecord)
                    End If
                    J = J + 1
                Loop While J <= UBound(PUNCHRECORD)
                ' A match that no later time line follows is still reported, using ThisRecord as
                ' last set.
                If NoteNextTime And Label5.Visibility = 1 Then
                    ShowFoundTag()
                End If
                Label6.Content = Right("   " & Str(NumberOfPunches), 3) & " Tags in Punch."
                If WRITE_LINE <> "" Then
                    ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
                    PUNCHLINES(UBound(PUNCHLINES)) = WRITE_LINE
                    WRITE_LINE = ""
                End If
                ' END: closes the list, and state 100 writes it out without waiting for a reply.
                ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
                PUNCHLINES(UBound(PUNCHLINES)) = "END:"
                STATECOUNTER = 100
                DONEXTINLOOP = True
            Case 100
                STATECOUNTER = 160
                DONEXTINLOOP = True
                ' The whole PUNCHLINES list from index 1 is written to RawPunches as "Punch " plus
                ' the A-padded three-character ID. OpenMode.Output replaces any file left by an
                ' earlier read of the same punch. CONDENSED keeps that ID for state 180.
                DIRNAME = "RawPunches"
                DoesDirectoryExist()
                If Not DIREXISTS Then
                    DUMMYLINE = PARENTPATH & "\RawPunches"
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
                End If

                WRITEFILENUMBER = FreeFile()
                CONDENSED = Right("AAA" & BASEIDALPHA, 3)                 'ver 2.00 build 5
                THISFILENAME = PARENTPATH & "\RawPunches\Punch " & CONDENSED & ".txt"
                FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)

                For J = 1 To UBound(PUNCHLINES)
                    LINECONTENTS = PUNCHLINES(J)
                    Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
                Next

                FileClose(WRITEFILENUMBER)
                ZeroLengthPunch = False
            Case 160
                'Punch completely read: NOW REMOVE Punch
                DONEXTINLOOP = False
                STATECOUNTER = 190
                Label1.Content = "Remove Punch"
                Label1.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                If BASICFORM Then
                    BASIC_READER.Label21.Content = "Remove Punch"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                End If
                ' A 50 ms beep sounds on the device, then a chord if the Text1 tag was found or a
                ' ding if not. DONEXTINLOOP is False, so nothing more happens until the LOST line
                ' moves the state from 190 to 180.
                OUTPUT_LINE = "B104" 'Buzzer on
                SendLineLF()
                System.Threading.Thread.Sleep(50)
                OUTPUT_LINE = "B106" 'Buzzer off
                SendLineLF()
                If TagFound Then
                    SPEAK("chord")
                Else
                    SPEAK("ding")
                End If

            Case 180
                'Punch now removed - show insert Punch button again
                Frame1.Visibility = 0
                Command1.Visibility = 0
                Label1.Content = "   Insert Punch"
                Label1.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
                If BASICFORM Then
                    BASIC_READER.Label21.Content = "   Insert Punch"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                End If
                DONEXTINLOOP = False
                STATECOUNTER = 0 'Finished now
                ' If the punch just read is in BriefList (a case-insensitive match on its ID), the
                ' BRIEF check runs again so its display includes the new file.
                If CLng(InStr(1, BriefList, CONDENSED, vbTextCompare)) Then
                    SearchForBrief()
                Else
                    Exit Sub
                End If

            Case 200
                ' Error end of a read: state 0 makes ProcessBuffer ignore replies until the punch
                ' is reinserted and a FOUND line starts over.
                DONEXTINLOOP = False
                STATECOUNTER = 0 'Finished now
                Label1.Content = "Error. Re-insert Punch."
                Label1.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                If BASICFORM Then
                    BASIC_READER.Label21.Content = "Error. Re-insert Punch."
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                End If


        End Select

        SUBMESSAGE = "ReadPunches.PunchConnected"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Hands the open-form markers back to the main window before closing; Form_Unload then runs
    ''' from the Closed event.
    ''' </summary>
    Public Sub CloseForm()
        RogaineID.OpenForm = "WPFRogaineID"
        CALLINGFORM = ROGAINEIDOBJECT
        Me.Close()
    End Sub
    ''' <summary>
    ''' Expands tabs in CURRENT_LINE to 8-column stops and adds the result, with three trailing
    ''' spaces and CR LF, as a new DISPLAYLINES entry; the expanded text is left in CURRENT_LINE.
    ''' Example: "AB", a tab and "C", with CharCount 0, put 8 − 2 = 6 spaces after AB, so C starts
    ''' in column 9.
    ''' </summary>
    Private Sub AddToDisplay()

        Dim localA, localB, localC As String
        Dim columnwidth As Integer
        Dim characterscount As Integer

        If ERRORTRAP Then
            On Error Resume Next
        End If

        localB = "   "
        localC = ""
        columnwidth = 8 'Change if tab is changed
        ' OnePunchDisplay sets CharCount to -1 so a leading space is not counted; it holds for one line.
        characterscount = CharCount
        CharCount = 0
        Do While Len(CURRENT_LINE) > 0
            localA = Strings.Left(CURRENT_LINE, 1)
            If localA = vbTab Then
                ' The count restarts at 0 after a tab because the text now stands on a tab stop.
                localA = Strings.Left("        ", columnwidth - (characterscount Mod columnwidth))
                characterscount = 0
            Else
                characterscount = characterscount + 1
            End If
            localC = localC & localA
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Loop
        CURRENT_LINE = localC
        ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) + 1)
        DISPLAYLINES(UBound(DISPLAYLINES)) = CURRENT_LINE & localB & vbCrLf

        SUBMESSAGE = "ReadPunches.AddToDisplay"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Sorts PUNCHHISTORY by time and, when it has entries, writes them to PunchFromTags under the
    ''' name in NEWRAWFILE, replacing an older file of that name. The folder is created even when
    ''' the history is empty and nothing is written.
    ''' </summary>
    Private Sub SortAndWrite()

        Dim locallist As Integer

        If ERRORTRAP Then
            On Error Resume Next
        End If

        SortPunchHistory()
        DIRNAME = "PunchFromTags" 'First create a directory if neeed
        DoesDirectoryExist()
        If Not DIREXISTS Then
            DUMMYLINE = PARENTPATH & "\PunchFromTags"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If

        If UBound(PUNCHHISTORY) Then 'only continue of record exists
            WRITEFILENUMBER = FreeFile()
            FileOpen(WRITEFILENUMBER, PARENTPATH & "\PunchFromTags\" & NEWRAWFILE, OpenMode.Output)
            locallist = UBound(PUNCHHISTORY)
            For J = 1 To locallist
                WRITE_LINE = PUNCHHISTORY(J)
                WRITE_LINE = Right(WRITE_LINE, Len(WRITE_LINE) - 8) 'removes the date
                Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
            Next
            FileClose(WRITEFILENUMBER)
            ' Removing the last 13 characters of NEWRAWFILE drops "from Tags.txt"; for example,
            ' "12 ABC from Tags.txt" is shown as "12 ABC ".
            Label6.Content = Strings.Left(NEWRAWFILE, Len(NEWRAWFILE) - 13)  'ver 1.93 build 15
            ROGAINEIDOBJECT.DoEvents()
            SPEAK("Start")

        End If

        SUBMESSAGE = "ReadPunches.SortAndWrite"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Bubble sort on the numeric value of each line's first seven characters, ascending, over
    ''' indexes 1 to UBound; it always makes UBound − 1 full passes. The strict &lt; keeps equal
    ''' keys in their original order. Example: keys 30, 10, 20 become 10, 30, 20 and then 10, 20, 30
    ''' within the first pass.
    ''' </summary>
    Private Sub SortPunchHistory()

        Dim swap As String

        If ERRORTRAP Then
            On Error Resume Next
        End If

        If UBound(PUNCHHISTORY) > 1 Then
            Dim lastone As Integer
            lastone = UBound(PUNCHHISTORY) - 1

            'sort history lines into ascending time order
            For I = 1 To lastone
                'work from last linebackward to currentline
                For J = 2 To UBound(PUNCHHISTORY)
                    If Val((Strings.Left(PUNCHHISTORY(J), 7))) < Val((Strings.Left(PUNCHHISTORY(J - 1), 7))) Then
                        swap = PUNCHHISTORY(J - 1)
                        PUNCHHISTORY(J - 1) = PUNCHHISTORY(J)
                        PUNCHHISTORY(J) = swap 'starting from the rear, bubbles each line up the stack
                    End If
                Next
            Next
        End If

        SUBMESSAGE = "ReadPunches.SortPunchHistory"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' The same sort as SortPunchHistory, applied to the merged history built in Command2_Click.
    ''' </summary>
    Private Sub SortMyPunchHistory()

        Dim swap As String

        If ERRORTRAP Then
            On Error Resume Next
        End If

        If UBound(MyPunchHistory) > 1 Then
            Dim lastone As Integer
            lastone = UBound(MyPunchHistory) - 1

            'sort history lines into ascending time order
            For I = 1 To lastone
                'work from last line backward to currentline
                For J = 2 To UBound(MyPunchHistory)
                    If Val((Strings.Left(MyPunchHistory(J), 7))) < Val((Strings.Left(MyPunchHistory(J - 1), 7))) Then
                        swap = MyPunchHistory(J - 1)
                        MyPunchHistory(J - 1) = MyPunchHistory(J)
                        MyPunchHistory(J) = swap 'starting from the rear, bubbles each line up the stack
                    End If
                Next
            Next
        End If

        SUBMESSAGE = "ReadPunches.SortMyPunchHistory"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Builds the single-punch result view: a header from NEWRAWFILE, then one line per
    ''' MyPunchHistory entry with its first eight characters removed and a space in front. It shows
    ''' the view and ticks Check5 to record that a display is open.
    ''' </summary>
    Private Sub OnePunchDisplay()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ReDim DISPLAYLINES(0)
        STORERESULTS = True
        CURRENT_LINE = NEWRAWFILE
        Dim position As Integer
        position = InStr(CURRENT_LINE, " from", CompareMethod.Binary)
        ' The three-character ID and its space before " from" are cut out. Example: "12 ABC from
        ' Tags.txt" has " from" at position 7, giving "12 " followed by "from Tags.txt".
        If position Then CURRENT_LINE = Strings.Left(CURRENT_LINE, position - 4) & Right(CURRENT_LINE, Len(CURRENT_LINE) - position)
        CharCount = 0
        AddToDisplay()

        For I = 1 To UBound(MyPunchHistory)
            CharCount = -1
            CURRENT_LINE = MyPunchHistory(I)
            CURRENT_LINE = " " & Right(CURRENT_LINE, Len(CURRENT_LINE) - 8)
            AddToDisplay()
        Next

        SHOWDISPLAY()
        Me.Check5.IsChecked = True

        SUBMESSAGE = "ReadPunches.OnePunchDisplay"
        If Err.Number Then AddtoLOG()

    End Sub
    Public Sub StatusFromDisplay()

    End Sub
    ''' <summary>
    ''' Classifies PUNCHTOFIND as a number (digits only, two or three long) or a letter code
    ''' (exactly three letters), then looks it up in the punch list. Each rejection shows a message
    ''' with MESSAGEACTIVE set and leaves both flags False; characters that are neither digits nor
    ''' letters are skipped. Example: "AB" fails on length, "1A" on mixing, and "105" passes only if
    ''' a PunchValues entry equals "105".
    ''' </summary>
    Private Sub CheckValidCode()

        Dim localstring As String
        Dim Found As Boolean

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Numbers = False
        Letters = False
        Found = False
        LOCALTAG = PUNCHTOFIND
        If Len(PUNCHTOFIND) < 2 Then
            MESSAGEACTIVE = True
            MsgBox("Enter a valid Punch Code or Number")
            Text2.Focus()
            Exit Sub
        End If
        Do While Len(LOCALTAG)
            localstring = Strings.Left(LOCALTAG, 1)
            LOCALTAG = Right(LOCALTAG, Len(LOCALTAG) - 1)
            If IsCharNumber(localstring) Then
                If Not Letters Then
                    Numbers = True
                Else
                    Letters = False
                    MESSAGEACTIVE = True
                    MsgBox("Punch code must be ID letters or Punch Number")
                    Exit Sub
                End If
            End If

            If IsCharLetter(localstring) Then
                If Not Numbers Then
                    Letters = True
                Else
                    Numbers = False
                    MESSAGEACTIVE = True
                    MsgBox("Punch code must be three ID letters or the Punch Number")
                    Exit Sub
                End If
            End If
        Loop
        If Letters And Len(PUNCHTOFIND) <> 3 Then
            MESSAGEACTIVE = True
            MsgBox("Punch code must be three ID letters or the Punch Number")
            Letters = False
        ElseIf Numbers And (Len(PUNCHTOFIND) < 2 Or Len(PUNCHTOFIND) > 3) Then
            MESSAGEACTIVE = True
            MsgBox("Punch code must be three ID letters or the Punch Number")
            Numbers = False
        Else
            If Letters Then
                For I = 1 To UBound(PunchIDS)
                    If PunchIDS(I) = PUNCHTOFIND Then
                        Found = True
                        Exit For
                    End If
                Next
            Else
                For I = 1 To UBound(PunchValues)
                    If PunchValues(I) = PUNCHTOFIND Then
                        Found = True
                        Exit For
                    End If
                Next
            End If

            If Found = False Then
                Letters = False 'ver 1.93 build 8
                Numbers = False 'ver 1.93 build 8
                MESSAGEACTIVE = True
                MsgBox("Punch " & PUNCHTOFIND & " not in PunchNums.txt")
            End If

            SUBMESSAGE = "ReadPunches.CheckValidCode"
            If Err.Number Then AddtoLOG()

        End If

    End Sub
    ''' <summary>
    ''' Reports which BRIEF punches have no RawPunches file yet. Then, for each course in start-time
    ''' order, it lists which teams in TagNums.txt have no tag in any read BRIEF punch. Output goes
    ''' into DISPLAYLINES and is shown with SHOWDISPLAY, and a blank display is opened first if none
    ''' exists.
    ''' </summary>
    Private Sub SearchForBrief()

        Dim locallineA, locallinenum As String
        Dim target As Integer
        Dim Found As Boolean
        Dim L0, L1, L2 As Integer
        Dim SortBrief(0) As String
        Dim SortBriefTime(0) As Long

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ListFull = False
        BriefedTagList = ""
        UnreadBrief = ""

        If DISPLAYOBJECT Is Nothing Then
            ReDim DISPLAYLINES(0)
            CURRENT_LINE = " "
            ADD_DISPLAYLINES()
            SHOWDISPLAY()

        End If

        'Sort Punch data by Brief start time
        THISFILENAME = PARENTPATH & "\TagReader_Options.txt"
        ' Each "Course #" line gives a course number in its second tab field and a start time in
        ' its third; they are insertion-sorted by ticks into SortBrief and SortBriefTime. Example:
        ' courses starting at 10:00 and then 09:00 end with the 09:00 course at index 1. A course
        ' with an equal time goes after the earlier one.
        Found = My.Computer.FileSystem.FileExists(THISFILENAME)
        If Found Then
            L0 = FreeFile()
            FileOpen(L0, THISFILENAME, OpenMode.Input)
            While Not EOF(L0)
                CURRENT_LINE = LineInput(L0)
                If Strings.Left(CURRENT_LINE, 8) = "Course #" Then
                    StripToTab()
                    StripToTab() 'get course number
                    BYTE2 = BYTE0
                    StripToTab() 'get start time
                    Dim varDateTime As Date = CDate(BYTE0) 'ver 1.82 build 25
                    Dim varDateTimeTicks As Long = varDateTime.Ticks
                    ReDim Preserve SortBrief(UBound(SortBrief) + 1)
                    ReDim Preserve SortBriefTime(UBound(SortBriefTime) + 1)
                    ' When no later start time is found, the new entry fills the slot just added;
                    ' otherwise entries from L1 onward shift up one place to make room.
                    For L1 = 1 To UBound(SortBriefTime)
                        If L1 = UBound(SortBriefTime) Then
                            SortBrief(UBound(SortBrief)) = BYTE2
                            SortBriefTime(UBound(SortBriefTime)) = varDateTimeTicks
                            Exit For
                        End If
                        If varDateTimeTicks < SortBriefTime(L1) Then
                            For L2 = UBound(SortBriefTime) - 1 To L1 Step -1
                                SortBrief(L2 + 1) = SortBrief(L2)
                                SortBriefTime(L2 + 1) = SortBriefTime(L2)
                            Next
                            SortBrief(L1) = BYTE2
                            SortBriefTime(L1) = varDateTimeTicks
                            Exit For

                        End If
                    Next

                End If
            End While
            FileClose(L0)

        End If

        ' Walks BriefList one entry at a time. StripToComma leaves each "value ID" entry in BYTE0,
        ' which is split at its space into the value (BYTE1) and the ID; an empty entry ends the
        ' walk.
        CURRENT_LINE = BriefList
        Do
            StripToComma()
            Dim localhold As String = BYTE0
            'Test for Punches with no brief 
            target = CLng(InStr(BYTE0, " ", CompareMethod.Binary))
            If target Then
                BYTE1 = Strings.Left(BYTE0, target - 1)

                BYTE0 = Right(BYTE0, Len(BYTE0) - target)
            End If

            If BYTE0 = "" Then Exit Do

            localhold = BYTE0
            target = CLng(InStr(BYTE0, " ", CompareMethod.Binary))
            If target Then BYTE0 = Strings.Left(BYTE0, target - 1)

            ' A BRIEF punch counts as read when RawPunches holds its file, as written by state 100
            ' of PunchConnected.
            THISFILENAME = PARENTPATH & "\RawPunches\Punch " & BYTE0 & ".txt"
            Found = My.Computer.FileSystem.FileExists(THISFILENAME)
            If Found = False Then
                UnreadBrief = UnreadBrief & BYTE1 & " " & localhold & ","
            End If

        Loop

        If UnreadBrief = "" Then ListFull = True

        ReDim DISPLAYLINES(0)
        If Not ListFull Then
            CURRENT_LINE = "These BRIEF PUNCHES have Not been read yet."
            AddToDisplay()
            CURRENT_LINE = UnreadBrief
            AddToDisplay()
            CURRENT_LINE = ""
            AddToDisplay()
            If UBound(TeamTagNum) > 1 Then
                CURRENT_LINE = "Teams Not  briefed:"
                AddToDisplay()
            End If

        Else
            CURRENT_LINE = "BRIEF PUNCHES ALL READ."
            AddToDisplay()
        End If

        'Get a list of all tags which have been briefed
        CURRENT_LINE = BriefList
        Do
            StripToComma()
            Dim localhold As String = BYTE0
            target = CLng(InStr(BYTE0, " ", CompareMethod.Binary))
            ' Only the ID is kept here. Lines starting with a space are the tag lines that state
            ' 86 wrote.
            If target Then BYTE0 = Right(BYTE0, Len(BYTE0) - target)
            If BYTE0 = "" Then Exit Do

            THISFILENAME = PARENTPATH & "\RawPunches\Punch " & BYTE0 & ".txt"
            Found = My.Computer.FileSystem.FileExists(THISFILENAME)
            If Found Then
                L0 = FreeFile()
                FileOpen(L0, THISFILENAME, OpenMode.Input)
                While Not EOF(L0)
                    locallineA = LineInput(L0)
                    If Strings.Left(locallineA, 1) = " " Then BriefedTagList = BriefedTagList & locallineA

                End While
                FileClose(L0)
            End If
        Loop

        'Check Team and TagNum files
        'build up arrays of teams and Tags, then construct lists of those not briefed
        ReDim TeamTagNum(0)
        ' LocalArray collects "column 4;column 2,first field of column 5" strings; the part before
        ' ";" is later matched against each course number.
        Dim LocalArray() As String
        ReDim LocalArray(0)

        'check tags in the TagNums.txt file
        THISFILENAME = PARENTPATH & "\TagNums.txt"
        Found = My.Computer.FileSystem.FileExists(THISFILENAME)
        If Found Then
            L0 = FreeFile()
            FileOpen(L0, THISFILENAME, OpenMode.Input)

            While Not EOF(L0)
                CURRENT_LINE = LineInput(L0)
                COLUMN = 3
                GetColumn()
                BYTE2 = BYTE0
                COLUMN = 4
                GetColumn()
                BYTE3 = BYTE0
                COLUMN = 5
                GetColumn()
                BYTE4 = BYTE0
                ' Only lines with something in column 3, 4 or 5 are kept in TeamTagNum.
                If BYTE2 <> "" Or BYTE3 <> "" Or BYTE4 <> "" Then

                    ReDim Preserve TeamTagNum(UBound(TeamTagNum) + 1)
                    TeamTagNum(UBound(TeamTagNum)) = CURRENT_LINE
                    COLUMN = 2

                    GetColumn()
                    BYTE5 = BYTE0 'tag ID

                    locallinenum = Len(BYTE0)
                    If BYTE4 <> "" Then
                        CURRENT_LINE = BYTE4
                        StripToTab()
                        locallineA = BYTE3 & ";" & BYTE5 & "," & BYTE0
                        ReDim Preserve LocalArray(UBound(LocalArray) + 1)
                        LocalArray(UBound(LocalArray)) = locallineA 'This is the array of team numbers by course
                    End If
                End If
            End While
            FileClose(L0)
        End If

        'Now check teams in the Teams.txt file

        locallinenum = ""
        ' Each five-character slice of BriefedTagList that matches the first five characters of a
        ' kept line blanks that line, so only lines with no briefed tag remain.
        If UBound(TeamTagNum) Then

            Do While Len(BriefedTagList) >= 5
                'test if team has already been formed

                BYTE1 = Strings.Left(BriefedTagList, 5)
                BriefedTagList = Right(BriefedTagList, Len(BriefedTagList) - 5)

                For I = 1 To UBound(TeamTagNum)
                    If Strings.Left(TeamTagNum(I), 5) = BYTE1 Then TeamTagNum(I) = ""
                    If I = UBound(TeamTagNum) Then Exit For
                Next
            Loop
            ' A remaining line is reported when its first column is four characters long and its
            ' seventh column, with spaces removed, has no absent, withdrawn, noshow or dns near
            ' its start. The line must also not contain "transferred To"; all these tests ignore
            ' case. Its column 2 value, followed by the first column in brackets, is added to
            ' locallinenum.
            For I = 1 To UBound(TeamTagNum)
                If TeamTagNum(I) <> "" Then
                    CURRENT_LINE = TeamTagNum(I)
                    COLUMN = 1
                    GetColumn()
                    BYTE1 = Trim(BYTE0)
                    If Len(BYTE1) = 4 Then
                        COLUMN = 7
                        GetColumn()
                        Found = True 'Assume a match unless a tag cannot briefed or found
                        BYTE0 = Replace(BYTE0, " ", "")
                        If CLng(InStr(1, Strings.Left(BYTE0, 8), "absent", 1)) Then Found = False
                        If CLng(InStr(1, Strings.Left(BYTE0, 10), "withdrawn", 1)) Then Found = False
                        If CLng(InStr(1, Strings.Left(BYTE0, 8), "noshow", 1)) Then Found = False
                        If CLng(InStr(1, Strings.Left(BYTE0, 5), "dns", 1)) Then Found = False
                        If CLng(InStr(1, CURRENT_LINE, "transferred To", 1)) Then Found = False
                        If Found = True Then ' Show tags not able to be BRIEFed
                            COLUMN = 2
                            GetColumn()
                            If CLng(InStr(1, locallinenum, "," & BYTE0 & ",", 1)) = False Then
                                locallinenum = locallinenum & BYTE0 & "(" & BYTE1 & "),"
                            End If
                            Found = False
                        End If

                    End If
                End If
            Next
        End If

        'OK. Now open display page
        For I = 1 To UBound(SortBrief)
            ' For each course in start-time order, a separator and a heading are added, then the
            ' unbriefed list is matched against that course's LocalArray entries.
            CURRENT_LINE = "________________________________________________________________________________"
            AddToDisplay()
            BYTE5 = SortBrief(I)
            CURRENT_LINE = "Course " & BYTE5
            AddToDisplay()
            CURRENT_LINE = locallinenum 'List of team unable to be briefed
            ReDim TeamTagNum(0)
            Do
                StripToComma()
                If BYTE0 = "" Then Exit Do 'reached the end of this list
                BYTE1 = BYTE0
                ' Each "value(id)" entry is split: BYTE0 gets the value and BYTE1 the bracketed
                ' part, including "(".
                target = CLng(InStr(BYTE0, "(", CompareMethod.Binary))
                If target Then
                    BYTE0 = Strings.Left(BYTE0, target - 1)
                    BYTE1 = Right(BYTE1, Len(BYTE1) - target + 1)
                Else
                    BYTE1 = ""
                End If
                locallineA = Len(BYTE0)
                For J = 1 To UBound(LocalArray)
                    BYTE9 = LocalArray(J)

                    ' An entry for this course has its "course;" prefix removed and is matched on
                    ' the text before its comma. Matches are grouped: if the last group already
                    ' contains this entry, the bracketed id is appended to it; otherwise a new
                    ' group starts.
                    target = CLng(InStr(BYTE9, BYTE5 & ";", CompareMethod.Binary))
                    If target Then
                        target = Len(BYTE5) + 1
                        BYTE9 = Right(BYTE9, Len(BYTE9) - target)
                    End If
                    BYTEA = ""
                    target = CLng(InStr(BYTE9, ",", CompareMethod.Binary))
                    If target Then

                        BYTEA = Strings.Left(BYTE9, target - 1)

                    End If
                    If BYTEA = BYTE0 Then ' team found.
                        BYTE8 = TeamTagNum(UBound(TeamTagNum))
                        If CLng(InStr(BYTE8, BYTE9, CompareMethod.Binary)) Then
                            TeamTagNum(UBound(TeamTagNum)) = TeamTagNum(UBound(TeamTagNum)) & " " & BYTE1
                        Else
                            ReDim Preserve TeamTagNum(UBound(TeamTagNum) + 1)
                            TeamTagNum(UBound(TeamTagNum)) = BYTE9 & " " & BYTE1
                        End If

                    End If
                Next
            Loop

            DISPLAYOBJECT.visibility = Visibility.Visible '   ver 1.82 build 8
            DISPLAYOBJECT.Title = "BRIEF Punch results." '   ver 1.82 build 8

            DISPLAYOBJECT.CallingForm = Me
            If UBound(TeamTagNum) > 0 Then
                CURRENT_LINE = "        Teams not  briefed:"
                AddToDisplay()
            End If
            If UBound(TeamTagNum) > 0 Then

                For J = 1 To UBound(TeamTagNum)
                    CURRENT_LINE = TeamTagNum(J)
                    AddToDisplay()
                Next
            Else
                ' When no teams are listed and the last display line contains "Default Course 0",
                ' the separator and heading just added for it are dropped instead of printing ALL
                ' TEAMS BRIEFED.
                BYTE0 = DISPLAYLINES(UBound(DISPLAYLINES))
                If CLng(InStr(BYTE0, "Default Course 0", vbTextCompare)) Then  '            ver 1.82 build 8
                    ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) - 2)
                Else
                    CURRENT_LINE = "ALL TEAMS BRIEFED."
                    AddToDisplay()
                End If

            End If
        Next I
        SHOWDISPLAY()
        Me.Focus()

        SUBMESSAGE = "ReadPunches.SearchForBrief"
        If Err.Number Then AddtoLOG()

    End Sub
    ''' <summary>
    ''' Turns the time word in ThisRecord into the day and time shown in Label7 and Label8, makes
    ''' the result labels visible and sets TagFound. Values above 134217727 are wrapped by
    ''' subtracting 268435456, so 268435455 becomes −1 and moves the reference time backwards.
    ''' </summary>
    Private Sub ShowFoundTag()

        Dim originRecord As Long
        Dim locallength As Integer

        If ERRORTRAP Then
            On Error Resume Next
        End If

        originRecord = Hex2Dec(ThisRecord)
        'ver 1.92 build 11 START
        If originRecord > 134217727 Then originRecord = originRecord - 268435456
        'ver 1.92 build 11 END
        If CStr(PUNCHREFERENCETIME) <> "" Then ' ver 1.93 build 12
            DISPLAYTIME = (DateAdd(DateInterval.Second, originRecord, PUNCHREFERENCETIME)).ToString
            LastTime = DISPLAYTIME
            locallength = InStr(5, LastTime, " ", vbTextCompare)
            NextDay = Strings.Left(LastTime, locallength - 1)
            NextTime = Right(LastTime, Len(LastTime) - locallength)
        Else
            NextTime = Right(CURRENT_LINE, 13)
            NextDay = Strings.Left(NextTime, 4)
            NextTime = Right(NextTime, 8)
        End If
        ' The labels take LastTime split at its first space found from the fifth character on: the
        ' part before is shown as the day, the rest as the time.
        locallength = InStr(5, LastTime, " ", vbTextCompare)
        NextDay = Strings.Left(LastTime, locallength - 1)
        NextTime = Right(LastTime, Len(LastTime) - locallength)
        Label5.Content = "Punched"
        Label5.Visibility = 0
        Label7.Content = NextDay
        Label7.Visibility = 0
        Label8.Content = NextTime
        Label8.Visibility = 0
        TagFound = True

        SUBMESSAGE = "ReadPunches.ShowFoundTag"
        If Err.Number Then AddtoLOG()

    End Sub
    Public Sub StartReader()

        ' Acts only when COMCONNECTED is set, pausing 200 ms before sending.
        If COMCONNECTED Then
            Delay(200)
            OUTPUT_LINE = "*B"
            SendLine() 'This should force enable Base printing to reset - incase of previous interupt
        End If

    End Sub
    ''' <summary>
    ''' Fires 500 ms after state 10 sends its first command, unless state 20 or 30 has stopped the
    ''' timer first. It shows the error but leaves STATECOUNTER unchanged, so a late reply can still
    ''' continue the read. It disables itself so the message appears once.
    ''' </summary>
    Private Sub Timer2_Tick()

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Label1.Content = "ERROR. Re-insert Punch."
        Label1.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
        Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        Timer2.IsEnabled = False
        If BASICFORM Then
            BASIC_READER.Label21.Content = "ERROR. Re-insert Punch."
            BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        End If

        SUBMESSAGE = "ReadPunches.Timer2_Tick"
        If Err.Number Then AddtoLOG()

    End Sub
    Private Sub MnuHelpMaster_ClickHandler() Handles MnuHelpMaster.Click
        MnuHelpMaster_Click()
    End Sub
    ''' <summary>
    ''' Any open help window is closed first so only one exists; the new one is given this form and
    ''' its name.
    ''' </summary>
    Private Sub MnuHelpMaster_Click()
        For Each MyForm As Window In Application.Current.Windows
            If MyForm.Name = "WPFHelpMaster" Then
                MyForm.Close()
            End If
        Next
        Dim newWindow As HelpMaster = New HelpMaster
        newWindow.HelpCallingName = "ReadPunches"
        newWindow.HelpCallingForm = Me
        newWindow.Show()
    End Sub

End Class
