' Startup and shutdown for the main RogaineID window, driven by marker and option files in
' PARENTPATH and by shared fields outside this file. LoadWorkspace sets the title, the debugging
' switches and the session defaults. It then decides from the course times whether today is event
' day, and if so EventDayOption may open the basic reader. Clicking Label1 starts or cancels a
' serial port search, which Timer1 works through using the port names from LoadPortsList. On
' close, the handler sends a final line to the reader, closes the other windows and merges this
' session's ERRLOG entries into a daily error log file.
Imports System.Windows
Imports System.IO.Ports

Partial Public Class RogaineID
    Inherits System.Windows.Window

    Private Sub LoadWorkspace()
        MAINMESSAGE = "LoadWorkspace"
        SUBMESSAGE = ""
        If ERRORTRAP Then On Error Resume Next
        READFILENUMBER = FreeFile()

        FILEOPENED = False

        Dim MYPATH As String 'ThisName.txt is downloaded and used by NWC to change the titlebar  and keep text to EventName
        Dim a As Integer
        Dim MYFILE As String = "ThisName.txt"
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & MYFILE) Then
            FileOpen(READFILENUMBER, PARENTPATH & "\ThisName.txt", OpenMode.Input)
            FILEOPENED = True
        End If
        If FILEOPENED Then
            ' Only the first line of the file is read, and it becomes both EVENTNAME and the
            ' window title; an empty first line is handled like a missing file.
            EVENTNAME = LineInput(READFILENUMBER)
            FileClose(READFILENUMBER)
            If EVENTNAME = "" Then
                MnuSAVE.IsEnabled = False

                Me.Title = "DradeRel System Manager"
            Else
                MYPATH = EVENTNAME
                a = InStr(1, EVENTNAME, "(")
                If a <> 0 Then
                    MYPATH = Strings.Left(MYPATH, a - 1)
                End If
                MnuSAVE.IsEnabled = True

                Me.Title = EVENTNAME
            End If
        Else
            EVENTNAME = ""

            MnuSAVE.IsEnabled = False

            Me.Title = "DradeRel System Manager"
        End If

        ERRORTRAP = True 'assume error trapping
        MYPATH = PARENTPATH & "\ErrorTrapActive.txt"
        MYPATH = Dir(MYPATH)
        ' Dir returns only the file name when the file exists and an empty string otherwise. Here
        ' the match ignores case.
        If UCase(MYPATH) = "ERRORTRAPACTIVE.TXT" Then 'error trapping suppressed and file visible
            ERRORTRAP = False
            'this menu option is for testing only, delete in real job
            MnuDevNotes.Visibility = Windows.Visibility.Visible
        End If

        AUTOERASE = False
        MYPATH = PARENTPATH & "\AutoEraseActive.txt"
        MYPATH = Dir(MYPATH)
        ' Unlike the error-trap check above, this comparison is case-sensitive, so the marker
        ' file's name must match exactly.
        If MYPATH = "AutoEraseActive.txt" Then
            'for debugging only for WPF
            AUTOERASE = True
            MnuAuto.Visibility = Windows.Visibility.Visible
        End If

        If Not ERRORTRAP Then
            Command9.Visibility = Windows.Visibility.Visible
        Else
            Command9.Visibility = Windows.Visibility.Hidden
        End If

        TuTorial = False

        INTERFACEFOUND = False

        GLOBALDEBUG = False

        MYPATH = PARENTPATH & "\InitialFiles\PunchNums.txt"
        MYPATH = Dir(MYPATH)
        ' If this marker file exists, tutorial mode is turned on and Command7 is shown.
        If MYPATH = "PunchNums.txt" Then
            'for debugging
            Command7.Visibility = Windows.Visibility.Visible
            TuTorial = True
        End If
        FORMINUSE = ""

        READERIDENTITY = "56" 'used in serial process
        FindLanguage()

        MAINMESSAGE = "LoadWorkspace"
        MISSINGPUNCHLIST = ""
        MISSINGPUNCHCOUNT = 0
        WINDOWMESSAGE = "RogaineID. "
        MAINMESSAGE = "Form Load."
        SUBMESSAGE = ""

        TIMESHIFT = 0
        BASICFORM = False
        EASYTUTORIAL = False

        TEXTVISIBLE = False
        TEXTHOT = False
        FILEOPENED = False
        ' The event-day check below only runs when both Punch_Options.txt and
        ' TagReader_Options.txt exist; otherwise EventDay keeps whatever value it had before.
        MYFILE = "Punch_Options.txt"
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & MYFILE) Then
            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, PARENTPATH & "\" & MYFILE, OpenMode.Input)
            If Not EOF(READFILENUMBER) Then
                CURRENT_LINE = LineInput(READFILENUMBER)
            End If
            FileClose(READFILENUMBER)
            Dim EVENTDATE As Date, QUERYDAYSPAN As Long, DAYSDIFFERENCE As Long
            ' DateValue drops the time part, so EVENTDATE is today's date at midnight.
            EVENTDATE = DateValue(Now.ToString)
            FILEOPENED = False
            MYFILE = "TagReader_Options.txt"
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & MYFILE) Then
                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, PARENTPATH & "\" & MYFILE, OpenMode.Input)
                FILEOPENED = True

                Dim ISEVENTDAY As Boolean = False

                If FILEOPENED Then
                    ReDim Courses(0)
                    Do While Not EOF(READFILENUMBER)
                        CURRENT_LINE = LineInput(READFILENUMBER)
                        ' Collects every line containing "Course" in any letter case. After each
                        ' match the array grows by one, so the last slot is always empty.
                        If InStr(CURRENT_LINE, "Course", CompareMethod.Text) <> 0 Then
                            Courses(UBound(Courses)) = CURRENT_LINE
                            ReDim Preserve Courses(UBound(Courses) + 1)
                        End If
                    Loop
                    FileClose(READFILENUMBER)


                    'if any course is ACTIVE then check if eventdate is a defined COURSE date
                    'this can be moved to data field1 at runtime where ever it is needed but runs fast enough here any way
                    'doesnt matter if some courses are ACTIVE or not
                    Dim LASTLINE As Integer
                    ' Worked example: with three matching lines, Courses(0) to Courses(2) hold
                    ' them and Courses(3) is empty, so UBound is 3 and LASTLINE is 2. The loop
                    ' checks only indices 1 and 2, skipping the first matching line and the empty
                    ' slot.
                    LASTLINE = UBound(Courses) - 1 'ignore last line as it may be incomplete
                    For i As Integer = 1 To LASTLINE
                        CURRENT_LINE = Courses(i)
                        StripToTab()
                        StripToTab()
                        ' The field in BYTE0 after the second StripToTab call is kept in BYTE2 and
                        ' used as the course name in the error messages. The one after the third
                        ' call is treated as the start time.
                        BYTE2 = BYTE0
                        StripToTab()
                        If Not IsDate(BYTE0) Then
                            MESSAGEACTIVE = True
                            reply = MsgBox("Invalid start time format in Course " & BYTE2 & ". Run EVENT SETUP and correct it.", MsgBoxStyle.Critical, "ERROR IN COURSE TIME SETUP")
                            ' Leaving here skips the EventDay assignment and the error logging at
                            ' the end of the method.
                            Exit Sub
                        End If
                        QUERYDAYSPAN = DateDiff("d", DateValue(BYTE0), EVENTDATE)
                        ' DateValue gives midnight of the start date, so this counts the minutes
                        ' from that midnight to now. The result is negative when now is earlier.
                        DAYSDIFFERENCE = DateDiff("n", DateValue(BYTE0), Now) 'actual difference from now. n = minutes
                        ' Event day is true on the start date itself, or within the 360 minutes
                        ' before its midnight. Example: a course starting tomorrow, checked at
                        ' 20:00 today, gives -240 minutes, which is in range.
                        If QUERYDAYSPAN = 0 Or (DAYSDIFFERENCE <= 0 And DAYSDIFFERENCE > -361) Then
                            ISEVENTDAY = True
                            Exit For
                        End If
                        StripToTab()
                        If Not IsDate(BYTE0) Then
                            MESSAGEACTIVE = True
                            reply = MsgBox("Invalid end time format in Course " & BYTE2 & ". Run EVENT SETUP and correct it.", MsgBoxStyle.Critical, "ERROR IN COURSE TIME SETUP")
                            Exit Sub
                        End If
                        QUERYDAYSPAN = DateDiff("d", DateValue(BYTE0), EVENTDATE)
                        ' The end time counts only if its date is today; it has no evening-before
                        ' window.
                        If QUERYDAYSPAN = 0 Then
                            ISEVENTDAY = True
                            Exit For
                        End If
                    Next

                End If

                EventDay = False
                ' HideBasic is set when the user declines the basic reader, so event day stays off
                ' for the rest of the session. The prompt is also withheld while FirstLoad is set.
                If ISEVENTDAY And Not HideBasic Then
                    EventDay = True
                    If Not FirstLoad Then
                        EventDayOption()
                    End If
                End If

                SUBMESSAGE = "RogaineID.LoadWorkspace"
                ' Only reached when both option files exist, so errors swallowed by On Error
                ' Resume Next elsewhere in this method go unlogged.
                If Err.Number <> 0 Then
                    ADDtoLOG()
                End If
            End If
        End If

    End Sub
    Private Sub LabelEnable()

        ' Reset on every call, so NoEventFolder reflects only the current PARENTPATH. Callers can
        ' test it afterwards to stop a function that needs an event folder.
        NoEventFolder = False
        If PARENTPATH = "C:\ProgramData\DradeRelData" Then
            MESSAGEACTIVE = True
            reply = MsgBox("This function disabled until you create or select an event folder." & vbCrLf & _
            "Use the Folder... Workspace Menu to do this.", vbInformation, "NO EVENT FOLDER.")
            NoEventFolder = True
        End If

    End Sub
    Private Sub EventDayOption()
        Dim FILENUMBER As Integer
        Dim MYPATH As String
        MYPATH = "\KillBasicReader.txt"
        ' Once this file exists, the event-day prompt is never shown again for this folder.
        If My.Computer.FileSystem.FileExists(PARENTPATH & MYPATH) Then
            Exit Sub
        End If
        MESSAGEACTIVE = True
        reply = MsgBox("Today is EVENT day. For scoring, you can use a BASIC screen  " & vbCrLf & _
                                "or you can use the traditional ReadTags window. " & vbCrLf & _
                                " " & vbCrLf & _
                                "Click YES to open the basic reader, or NO for the standard window. " & vbCrLf & _
                                "(If you choose the basic one you can still close it at any time.) " & vbCrLf & _
                                " " & vbCrLf & _
                                "If you click 'No' you will not see this message again. " & vbCrLf & _
                                " " & vbCrLf & _
                                "OPEN BASIC READER?", MsgBoxStyle.YesNo, "**** HOW EXPERIENCED ARE YOU? ****")
        ' 6 and 7 are the MsgBox results for Yes and No.
        If reply = 6 Then  'YES
            OpenBasicWindow()
            MESSAGEACTIVE = True
            BASIC_READER.Focus()
        ElseIf reply = 7 Then  'NO
            ' HideBasic covers the current session. The file written below covers later sessions.
            HideBasic = True
            Try
                FILENUMBER = FreeFile()
                FileOpen(FILENUMBER, PARENTPATH & MYPATH, OpenMode.Output)
                Print(FILENUMBER, "BasicReader will not open on event day if this file exists." & vbCrLf)
                Print(FILENUMBER, "This file is created when you replied 'No' to your first query about opening the BASIC READER Window." & vbCrLf)
                FileClose(FILENUMBER)
            Catch ex As Exception
                ' If the write fails, HideBasic is still set, so only this session is spared the
                ' prompt.
                reply = MsgBox("Could not write file KillBasicReader.txt to path " & PARENTPATH & vbCrLf & _
                               "Check your Permissions. " & vbCrLf & _
                               "Create this file yourself to prevent future warnings. Contents can be anything.", vbOKOnly + vbInformation, "CANNOT WRITE FILE")
            End Try
        End If

    End Sub

    Private Sub Form1_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        MAINMESSAGE = "RogaineID.Form_Unload"
        SUBMESSAGE = ""

        If Not MyPort Is Nothing Then
            If MyPort.IsOpen Then
                ' A port still open on close gets one last command line. Which one is sent depends
                ' on whether a punch-group or tag-group form was open, and OUTPUT_LINE is what
                ' SendLineLF transmits.
                If OpenForm = "WPFSetupPunches" Or OpenForm = "WPFReadPunches" Or OpenForm = "WPFEventSetup" Then
                    OUTPUT_LINE = "B100"
                    SendLineLF()
                End If
                If OpenForm = "WPFInitialiseTags" Or OpenForm = "WPFTeamTagNumbers" Or OpenForm = "WPFReadTags" Then
                    OUTPUT_LINE = "T100"
                    SendLineLF()
                End If
                MyPort.Close()
            End If
        End If

        Dim s As String

        'CLOSE ALL OTHER SUBFORMS and return focus to Form1.
        'Closes all windows except Form1 in all cases, i.e if more than one have been loaded by the MenuChoiceFunction. USED in MODULE - does NO harm. 
        'This runs first ,before the SubForm form_unloads. (End)

        Try
            For Each s1 As Window In System.Windows.Application.Current.Windows
                s = s1.Name
                ' The main window and unnamed windows stay open. Every other window is closed
                ' before the main window finishes closing.
                If s = "WPFRogaineID" Or s = "" Then

                Else
                    s1.Close()
                End If
            Next
        Catch
            ' Any failure while closing windows is ignored so that the port and log handling below
            ' still run.
            a1 = 1
        End Try

        'form is closed after this exit sub is done. any subForms are CLOSED and their Form_Unload then runs (tested ok 20jun2011)

        Dim MSECOND As Integer
        Dim a As Integer
        Dim FILENUMBER As Integer
        Dim LINECOUNT As Integer
        Dim ENTRYCOUNT As Integer
        Dim COMBINED As String
        Dim LOGLINE As String
        Dim FOUNDERROR As Boolean
        ' ERRLOG entries start at index 1, so a bound of 0 means nothing was logged this session
        ' and no file is written.
        If UBound(ERRLOG) <> 0 Then

            'write Errlog(1)and subsequent lines to file for today, but second and subsequent error lines to END of file
            'to prevent huge files being created

            a = DatePart(DateInterval.Day, Now)
            BYTE1 = a.ToString 'used for daystring here and MENUCHOICE. Global area
            MSECOND = Month(Now)
            BYTE2 = MonthName(MSECOND, True) 'three letters
            a = DatePart(DateInterval.Year, Now)
            BYTE3 = a.ToString
            ' The file name is the day number, the culture's three-letter month abbreviation and
            ' the four-digit year, run together, followed by " Error_log.txt". This gives one file
            ' per day.
            BYTE4 = BYTE1 & BYTE2 & BYTE3 & " Error_log.txt"
            ReDim ErrorLogFile(0)
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & BYTE4) Then
                FILENUMBER = FreeFile()
                LINECOUNT = 0
                COMBINED = ""
                FileOpen(FILENUMBER, PARENTPATH & "\" & BYTE4, OpenMode.Input)
                Do Until EOF(FILENUMBER)
                    LOGLINE = LineInput(FILENUMBER)
                    ' Blocks in the existing file are separated by blank lines. Each block's first
                    ' line becomes its own element, and the block's remaining lines are joined
                    ' into one element, followed by a separate line-break element.
                    Select Case Trim(LOGLINE)
                        Case ""
                            If LINECOUNT <> 0 Then
                                LINECOUNT = 0
                                ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                                ErrorLogFile(UBound(ErrorLogFile)) = COMBINED 'load combined errors
                                ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                                ErrorLogFile(UBound(ErrorLogFile)) = vbCrLf
                                COMBINED = ""
                            End If
                        Case Else
                            LINECOUNT = LINECOUNT + 1
                            If LINECOUNT > 1 Then
                                COMBINED = COMBINED & LOGLINE & vbCrLf
                            Else
                                ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                                ErrorLogFile(UBound(ErrorLogFile)) = LOGLINE & vbCrLf
                            End If
                    End Select
                Loop
                FileClose(FILENUMBER)
                ' Keeps the last block when the file does not end with a blank line.
                If COMBINED <> "" Then 'EOF reached before end of file was detected so load it in final combined error
                    ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                    ErrorLogFile(UBound(ErrorLogFile)) = COMBINED 'load combined errors
                End If
            Else
                ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                ' A new file starts with a header line of the folder path and the current time.
                ErrorLogFile(UBound(ErrorLogFile)) = PARENTPATH & " " & Date.Now.ToString & vbCrLf
            End If

            'add in latest error lines
            For i As Integer = 1 To UBound(ERRLOG)
                LOGLINE = ERRLOG(i) & vbCrLf
                FOUNDERROR = False
                ENTRYCOUNT = 0
                For j As Integer = 1 To UBound(ErrorLogFile)
                    BYTE8 = ErrorLogFile(j)
                    If BYTE8 = "" Then
                        ENTRYCOUNT = 0
                    Else
                        ENTRYCOUNT = ENTRYCOUNT + 1
                        ' An error counts as already logged when its text plus one line break
                        ' equals a stored element other than the first one counted in a run.
                        ' Matching entries are not written again.
                        If ENTRYCOUNT > 1 And BYTE8 = LOGLINE Then
                            FOUNDERROR = True
                        End If
                    End If
                Next

                If Not FOUNDERROR Then
                    ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                    ' Each new error gets a path-and-time header, then its text with two line
                    ' breaks, then one more line break. This keeps the blank-line block layout the
                    ' reader above expects.
                    ErrorLogFile(UBound(ErrorLogFile)) = PARENTPATH & " " & Date.Now.ToString & vbCrLf
                    ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                    ErrorLogFile(UBound(ErrorLogFile)) = LOGLINE & vbCrLf
                    ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                    ErrorLogFile(UBound(ErrorLogFile)) = vbCrLf
                End If
            Next

            FILENUMBER = FreeFile()
            ' The whole file is rewritten from the merged array. Each element carries its own line
            ' breaks, so Print adds none.
            FileOpen(FILENUMBER, PARENTPATH & "\" & BYTE4, OpenMode.Output)
            For i As Integer = 1 To UBound(ErrorLogFile)
                LOGLINE = ErrorLogFile(i)
                Print(FILENUMBER, LOGLINE)
            Next
            FileClose(FILENUMBER)
            MESSAGEACTIVE = True
            MsgBox("An error log file " & BYTE4 & " has been created.", MsgBoxStyle.Information, "ERRORS IN CODE EXECUTION.")
        End If
        ' form is closed after this exit sub is done. any subForms are CLOSED and their Form_Unload then runs (tested ok 20jun2011)

        'APP CLOSES HERE
    End Sub
    Sub Label1_Click() Handles Label1.PreviewMouseLeftButtonUp
        If ERRORTRAP Then On Error Resume Next

        ' A second click during a search cancels it. The 50 ms interval lets Timer1 finish quickly
        ' with PortIndex back at 0.
        If Label1.Text = "CANCEL SEARCH" Then
            Label1.Text = "Connect to READER"
            Timer1.Interval = TimeSpan.FromMilliseconds(50) 'so it quickly loops through previous coms 
            PortIndex = 0
            Label6.Content = "AUTO-SEARCH"
            Label6.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If

        ManualComSearch = True
        ' If a port was already open, it is closed and ManualComSearch ends up False. Otherwise
        ' ManualComSearch stays True.
        If MyPort.IsOpen Then
            ManualComSearch = False
            MyPort.Close()
        End If
        Call LoadPortsList()
        PortIndex = 0
        PortSequence = 0
        Label1.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Yellow)
        ' Searching starts at PortIndex 1, and Timer1 ticks every 300 ms while trying ports.
        PortIndex = 1
        Label1.Text = "SEARCHING-"
        Timer1.Interval = TimeSpan.FromMilliseconds(300)
        Timer1.Start()

        TextBox1.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 192))
        'this load when back button is pressed and tried com search again
        If SAVEDPORTNAME <> "" Then
            ' Brings back the previously saved port name when a search is restarted.
            TextBox1.Text = SAVEDPORTNAME
        End If
    End Sub

    ''' <summary>
    ''' The serial ports on this computer, which Timer1_Tick tries in turn from AvailablePorts(0).
    ''' </summary>
    Private Sub LoadPortsList()
        AvailablePorts = SerialPort.GetPortNames()
        ' The count is reset so the next search starts from the beginning of the fresh list.
        AvailablePortCount = 0
    End Sub

    ''' <summary>
    ''' Opens the event-day BASIC reader window, or keeps the one already open. Callers focus
    ''' BASIC_READER next.
    ''' </summary>
    Private Sub OpenBasicWindow()
        For Each W As Window In Application.Current.Windows
            ' Windows are matched by Name, so a second BasicReader is never created while one is
            ' open.
            If W.Name = "WPFBasicReader" Then Exit Sub
        Next
        BASIC_READER = New BasicReader
        BASIC_READER.Show()
    End Sub

    ''' <summary>
    ''' Sets ENGLISH from the Windows region, for the daylight saving rules. Other regions leave it
    ''' unset.
    ''' </summary>
    Private Sub FindLanguage()
        ' The whole culture name must match exactly, so the neutral "en" culture and other English
        ' regions leave ENGLISH unchanged.
        Select Case Globalization.CultureInfo.CurrentCulture.Name
            Case "en-NZ" : ENGLISH = "NZ"
            Case "en-AU" : ENGLISH = "AUS"
            Case "en-US" : ENGLISH = "USA"
            Case "en-CA" : ENGLISH = "Canada"
            Case "en-GB" : ENGLISH = "UK"
        End Select
    End Sub

End Class
