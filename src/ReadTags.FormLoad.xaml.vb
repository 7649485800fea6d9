' Prepares the tag-reading window when it is loaded and each time it is activated.
' Form_LoadHandler records the window's size ratios, creates the timers, runs Form_Load and then
' calls Form_Activate directly. Form_Activate does nothing unless FormJustLoaded is set, and it
' returns early after a message box, a print or a display call. Otherwise it reloads punch
' corrections and the tag file into memory and rebuilds the tag, team and chained-course lookup
' arrays from COURSELINES, TAGRAMFILE and COMBOLINKS. Only the first full pass per window loads
' reader settings and runs the error check and network validation; ReturnFromValidate then
' displays and shows whichever network messages were set.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Printing

Partial Public Class ReadTags
    Inherits Window

    Public Sub Form_Activate()
        ' Static in an instance method, so it is kept per window; it becomes True only once the
        ' settings and error-check block finishes without throwing, and an exception there leaves
        ' it False so the block runs again on the next activation.
        Static ml As Boolean
        If FormJustLoaded Then
            If MessageinFormLoad Then
                ShowFormLoadMessage()
            End If
            ' Every MsgBox in this class sets MESSAGEACTIVE first, so the activation that follows
            ' closing the box is swallowed here instead of reloading everything.
            If MESSAGEACTIVE Then
                MESSAGEACTIVE = False
                Exit Sub
            End If
            Dim WasScrollActive As Boolean
            Try
                For Each win As Window In Application.Current.Windows
                    If win.Name = "WPFDiscrepancy" Then
                        win.Close()
                    End If
                    If win.Name = "WPFDaylight" Then
                        win.Close()
                    End If
                    ' A Results window is hidden rather than closed when a scroll window exists,
                    ' so the flag must be gathered over all windows before the second loop acts on
                    ' it.
                    If win.Name = "WPFScrollWindow" Then WasScrollActive = True
                Next win
            Catch ex As Exception
            End Try
            Try
                For Each win As Window In Application.Current.Windows
                    If win.Name = "WPFResults" Then
                        If Not WasScrollActive Then
                            win.Close()
                            Exit For
                        Else
                            win.Hide()
                            Exit For
                        End If
                    End If
                Next win
            Catch ex As Exception
            End Try

            WasScrollActive = False
            If Printing.PrinterCalled Then
                Printing.PrinterCalled = False
                Exit Sub
            End If
            ' StartingForm clears DisplayCalled so that the first activation always runs the full
            ' reload even if a display call was flagged earlier.
            If StartingForm Then
                StartingForm = False
                DisplayCalled = False
            End If
            If DisplayCalled Then
                DisplayCalled = False
                Exit Sub
            End If
            LoadPunchCorrections()
            ReDim DEBUGPRINTLINES(0)
            If Not EXPANDED Then
                FindFileChanges()
            End If

            TAGTIMER = 0
            DEBUGCOUNT = 0
            ' KILLNOFILEMESSAGE is held True only for the duration of ReadTagFile2RAM and reset
            ' straight after.
            KILLNOFILEMESSAGE = True
            ReadTagFile2RAM()
            KILLNOFILEMESSAGE = False
            If ReadTagsDebug Then
                MESSAGEACTIVE = True
                MsgBox(" STEP 5 ")   'debug message
            End If
            If Not NEWFILE Then
                RenameRawTagFiles()
                LoadList1()
            Else
                If ReadTagsDebug Then
                    MESSAGEACTIVE = True
                    MsgBox(" STEP 6 ")  'debug message
                End If
            End If

            ReDim Tagid_Names(0)
            ReDim TagTeamPairs(0)
            ReDim TAGCOURSEPAIRS(0)

            ReDim TeamHandiPairs(0)
            Dim previousteam$ = ""
            Dim previousteamreg As String = ""

            Try   'make sure lines
                ' Rows 0 to 3 and the final row of COURSELINES are skipped; with five rows or
                ' fewer, nothing is parsed and COURSELINES is reset to a single empty slot.
                If UBound(COURSELINES) > 4 Then
                    For I = 4 To UBound(COURSELINES) - 1
                        CURRENT_LINE = COURSELINES(I)

                        Dim line As String = CURRENT_LINE

                        ' Each Strip1Tab call leaves the next tab-separated field of CURRENT_LINE
                        ' in BYTE0. The fields read are tag id, team, one skipped field, points
                        ' (BYTE3, "0" when blank), BYTE4, handicap, and a prefix that is joined to
                        ' BYTE4 as "prefix: BYTE4".
                        Strip1Tab()
                        Dim lline = BYTE0 & vbTab

                        Dim TAGID = BYTE0
                        Strip1Tab()
                        Dim TEAM$ = BYTE0
                        Strip1Tab()
                        Strip1Tab()
                        BYTE3 = BYTE0
                        If BYTE3 = "" Then BYTE3 = "0"
                        Strip1Tab()
                        BYTE4 = BYTE0
                        Strip1Tab()   'handi
                        If BYTE0 <> "" Then
                            ' A team/handicap pair is appended for every row whose handicap field
                            ' is non-blank, so a team spread over several rows can appear more
                            ' than once.
                            ReDim Preserve TeamHandiPairs(UBound(TeamHandiPairs) + 1)
                            TeamHandiPairs(UBound(TeamHandiPairs)) = TEAM & "," & BYTE0
                        End If
                        Strip1Tab()
                        If BYTE0 <> "" Then BYTE4 = BYTE0 & ": " & BYTE4
                        COURSELINES(I) = line
                        lline = lline & BYTE3
                        ' previousteamreg is taken from the first row of each run of equal team
                        ' values, so following rows with the same team reuse that row's BYTE4 text
                        ' in Tagid_Names.
                        If TEAM <> previousteam Then
                            previousteam = TEAM
                            previousteamreg = BYTE4
                        End If
                        ReDim Preserve Tagid_Names(UBound(Tagid_Names) + 1)
                        Tagid_Names(UBound(Tagid_Names)) = TAGID & vbTab & previousteamreg
                        If TEAM <> "" Then
                            ReDim Preserve TagTeamPairs(UBound(TagTeamPairs) + 1)
                            TagTeamPairs(UBound(TagTeamPairs)) = lline & vbTab & TEAM
                            CURRENT_LINE = TagTeamPairs(UBound(TagTeamPairs))
                            ' The test is a case-insensitive search for CHAIN anywhere in "tag,
                            ' tab, points, tab, team", not only in one field.
                            If InStr(1, CURRENT_LINE, "CHAIN", vbTextCompare) Then
                                Strip1Tab()
                                LOCALTAG = BYTE0
                                Strip1Tab()
                                Dim localpoints$ = BYTE0
                                BYTE3 = ""
                                'search for chained tags
                                Dim replystring$
                                ' COMBOLINKS is searched from index 1 for the row whose first
                                ' field equals this tag's points; its remaining fields are
                                ' collected into BYTE3 as "a,b,c," and stored in TAGCOURSEPAIRS
                                ' with the trailing comma.
                                For J = 1 To UBound(COMBOLINKS)
                                    CURRENT_LINE = COMBOLINKS(J)
                                    Strip1Tab()
                                    If BYTE0 = localpoints Then
                                        'chained tag string
                                        Do
                                            Strip1Tab()
                                            If BYTE0 = "" Then Exit Do
                                            BYTE3 = BYTE3 & BYTE0 & ","
                                        Loop
                                        ReDim Preserve TAGCOURSEPAIRS(UBound(TAGCOURSEPAIRS) + 1)
                                        TAGCOURSEPAIRS(UBound(TAGCOURSEPAIRS)) = LOCALTAG & vbTab & BYTE3
                                        ' The trailing comma is removed only from BYTE3, after
                                        ' TAGCOURSEPAIRS has already been written.
                                        If Microsoft.VisualBasic.Right(BYTE3, 1) <> "," Then Exit For
                                        'truncate last ","
                                        BYTE3 = Microsoft.VisualBasic.Left(BYTE3, Len(BYTE3) - 1)
                                        Exit For
                                    End If
                                Next J
                                replystring$ = TagTeamPairs(UBound(TagTeamPairs))
                                Dim comacount As Integer
                                ' For each comma-separated value in BYTE3, the last TagTeamPairs
                                ' slot is overwritten with a line built from the chained tag, that
                                ' value and the rest of the original entry, and the array then
                                ' grows by one. For example, "12,15" gives one entry for 12 and
                                ' one for 15.
                                Do Until BYTE3 = ""
                                    comacount = InStr(1, BYTE3, ",", vbTextCompare)
                                    If comacount Then
                                        localpoints = Microsoft.VisualBasic.Left(BYTE3, comacount - 1)
                                        BYTE3 = Microsoft.VisualBasic.Right(BYTE3, Len(BYTE3) - comacount)

                                    Else
                                        localpoints = BYTE3
                                        BYTE3 = ""
                                    End If
                                    CURRENT_LINE = replystring$
                                    Strip1Tab()
                                    LOCALTAG = BYTE0
                                    Strip1Tab()
                                    NEWLINE = LOCALTAG & vbTab & localpoints & CURRENT_LINE
                                    TagTeamPairs(UBound(TagTeamPairs)) = NEWLINE

                                    ReDim Preserve TagTeamPairs(UBound(TagTeamPairs) + 1)
                                Loop

                                ' Removes the empty slot left by the last pass of the loop. If no
                                ' COMBOLINKS row matched, BYTE3 is empty, the loop does not run,
                                ' and this trim removes the chained entry itself.
                                ReDim Preserve TagTeamPairs(UBound(TagTeamPairs) - 1)
                            End If
                        End If
                    Next I

                Else
                    ReDim COURSELINES(0)
                End If
            Catch ex As Exception
            End Try

            Try
                ReDim TeamTagString(0)

                ' Groups tags under a key of team name plus points in brackets. For example, "101
                ' tab 20 tab RED" and "102 tab 20 tab RED" produce the single entry "RED(20) tab
                ' 101,102".
                For I = 1 To UBound(TagTeamPairs)
                    CURRENT_LINE = TagTeamPairs(I)
                    Strip1Tab()
                    LOCALTAG = BYTE0
                    Strip1Tab()
                    Dim POINTS = BYTE0
                    If POINTS = "" Then POINTS = "0"
                    Strip1Tab()
                    LocalTeam = BYTE0 & "(" & POINTS & ")"
                    Dim FOUND As Boolean = False
                    If UBound(TeamTagString) = 0 Then
                        ReDim Preserve TeamTagString(1)
                        TeamTagString(1) = LocalTeam & vbTab & LOCALTAG
                        FOUND = True
                    Else
                        For J = 1 To UBound(TeamTagString)
                            ' The key is compared with its tab appended and must sit at position
                            ' 1, so "RED(10)" does not match "RED(100)"; the comparison ignores
                            ' case.
                            If InStr(1, TeamTagString(J), LocalTeam & vbTab, vbTextCompare) = 1 Then
                                TeamTagString(J) = TeamTagString(J) & "," & LOCALTAG
                                FOUND = True
                                Exit For
                            End If
                        Next J
                    End If
                    If Not FOUND Then
                        ReDim Preserve TeamTagString(UBound(TeamTagString) + 1)
                        TeamTagString(UBound(TeamTagString)) = LocalTeam & vbTab & LOCALTAG
                    End If
                Next I
            Catch ex As Exception
            End Try
            Try
                ReDim TAGLISTLINES(1)
                ReDim TAGTEAMLIST(1)
                ' TAGRAMFILE rows 4 to UBound-2 are copied, with leading spaces stripped, to index
                ' 1 upward. Each pass grows both arrays by one, so they always end with one empty
                ' slot.
                For I = 4 To UBound(TAGRAMFILE) - 2
                    TAGTEAMLIST(I - 3) = StripLeadingSpaces(TAGRAMFILE(I))
                    ReDim Preserve TAGTEAMLIST(UBound(TAGTEAMLIST) + 1)
                    TAGLISTLINES(I - 3) = TAGTEAMLIST(I - 3)
                    ReDim Preserve TAGLISTLINES(UBound(TAGLISTLINES) + 1)
                Next I
            Catch ex As Exception
            End Try

            Try
                If COMCONNECTED Then
                    ' The 200 ms delay comes before "*T" is sent, and the send happens only when a
                    ' COM connection is flagged.
                    Delay(200)
                    OUTPUT_LINE = "*T"
                    SendLine()
                End If
            Catch ex As Exception

            End Try

            Try
                If Not ml Then
                    LoadReaderSettings()
                    ' The wait cursor is set and DoEvents is called so the cursor is drawn before
                    ' the error check and validation run.
                    Me.Cursor = Cursors.Wait
                    RogaineID.DoEvents()
                    Errors.ErrorCallingForm = Me
                    ' When BASICFORM is set, LookForErrors is skipped, and ERRORSFOUND keeps
                    ' whatever value it already holds.
                    If Not BASICFORM Then
                        Errors.LookForErrors()
                    End If
                    ' If errors were found with no earlier message, a warning is shown and network
                    ' validation follows. If errors were found and LastMessage is set, the two are
                    ' shown together and validation is not run. If no errors were found,
                    ' LastMessage is shown if set, and validation runs only when LastMessage is
                    ' empty.
                    If Errors.ERRORSFOUND Then
                        If LastMessage = "" Then
                            MESSAGEACTIVE = True
                            Reply = MsgBox("There are some inconsistencies in your event." & vbCrLf &
           "You should print the SCORE...  Window from its FILE... PRINT Menu," & vbCrLf & "and fix the errors. You can also continue if you think it is OK", MsgBoxStyle.Information, "ERRORS IN YOUR EVENT")
                            If NetworkEnabled Then
                                LinkToValidate()
                                Me.Cursor = Cursors.Arrow
                            End If
                        Else
                            MESSAGEACTIVE = True
                            Dim MSSG$ = LastMessage & vbCrLf & vbCrLf & "Also," & " there are some inconsistencies In your Event." & vbCrLf &
                     "You should print the SCORE...  Window from its FILE... PRINT Menu," & vbCrLf & "And fix the errors. You can also Continue If you think it Is OK"
                            Reply = MsgBox(MSSG$, MsgBoxStyle.Information, "ERRORS IN YOUR EVENT")
                            Me.Cursor = Cursors.Arrow
                        End If

                    Else
                        If Not LastMessage = "" Then
                            MESSAGEACTIVE = True
                            Reply = MsgBox(LastMessage, MsgBoxStyle.Information, LastMessageTitle)
                        Else
                            If NetworkEnabled Then
                                LinkToValidate()
                            End If
                        End If
                    End If
                    ml = True
                End If
            Catch ex As Exception

            End Try
            Me.Cursor = Cursors.Arrow
            ' Timer8 is enabled only when Simulate_Allowed.txt exists in PARENTPATH.
            Dim bm As Boolean = My.Computer.FileSystem.FileExists(PARENTPATH & "\Simulate_Allowed.txt")
            If bm Then Timer8.IsEnabled = True
            Me.Focus()
            SUBMESSAGE = "ReadTags.Form_Activate"
            ' The Err object is also set by exceptions caught in the Try blocks above, so any of
            ' them gets logged under this SUBMESSAGE.
            If Err.Number Then ADDtoLOG()
        End If
    End Sub

    Private Sub ReturnFromPrinters()

    End Sub

    ''' <summary>
    ''' Only starts validation; the wait cursor set here is restored to the arrow by
    ''' ReturnFromValidate.
    ''' </summary>
    Private Sub LinkToValidate()
        Me.Cursor = Cursors.Wait
        RogaineID.DoEvents()
        ValidateNet()
    End Sub

    ''' <summary>
    ''' Each of MESSAGE1, MESSAGE2 and MESSAGE3 that is non-empty is written line by line to the
    ''' display and then shown in a box. LastMessage ends up holding the last non-empty one, which
    ''' Form_Activate later shows or combines with the error warning.
    ''' </summary>
    Public Sub ReturnFromValidate()
        If ERRORTRAP Then On Error Resume Next
        Me.Cursor = Cursors.Arrow

        Dim NarrowLine$
        If Not MESSAGE1 = "" Then


            CURRENT_LINE = ""
            ADD_DISPLAYLINES()
            CURRENT_LINE = MESSAGE1
            ' GetLine leaves the next line in BYTE0 and the rest in CURRENT_LINE. The rest is
            ' saved in NarrowLine because ADD_DISPLAYLINES works on CURRENT_LINE, and it is
            ' restored after each line is added.
            Do Until CURRENT_LINE = ""
                GetLine()


                NarrowLine = CURRENT_LINE
                CURRENT_LINE = BYTE0


                ADD_DISPLAYLINES()
                CURRENT_LINE = NarrowLine
            Loop

            SHOWDISPLAY()

            LastMessage = MESSAGE1
            MESSAGEACTIVE = True
            Reply = MsgBox(MESSAGE1, MsgBoxStyle.Exclamation, "COMPUTER NOT ON NET")
        End If
        If Not MESSAGE2 = "" Then


            CURRENT_LINE = ""
            ADD_DISPLAYLINES()
            CURRENT_LINE = MESSAGE2
            Do Until CURRENT_LINE = ""
                GetLine()
                NarrowLine = CURRENT_LINE
                CURRENT_LINE = BYTE0
                ADD_DISPLAYLINES()
                CURRENT_LINE = NarrowLine
            Loop

            SHOWDISPLAY()

            LastMessage = MESSAGE2
            MESSAGEACTIVE = True
            Reply = MsgBox(MESSAGE2, MsgBoxStyle.Exclamation, "FOLDER WRITE-PROTECTED")
        End If
        If Not MESSAGE3 = "" Then
            LastMessage = MESSAGE3


            CURRENT_LINE = ""
            ADD_DISPLAYLINES()
            CURRENT_LINE = MESSAGE3
            Do Until CURRENT_LINE = ""
                GetLine()
                NarrowLine = CURRENT_LINE
                CURRENT_LINE = BYTE0
                ADD_DISPLAYLINES()
                CURRENT_LINE = NarrowLine
            Loop

            SHOWDISPLAY()

            MESSAGEACTIVE = True
            Reply = MsgBox(MESSAGE3, MsgBoxStyle.Exclamation, "NETWOK ACCESS ERROR.")
        End If
        SUBMESSAGE = "ReadTags.ReturnFromValidate"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Builds PUNCHCORRECTIONS as "tag tab correction" entries from index 1, keeping slot 0 empty.
    ''' If CHANGEDATE is not a date or Punch_log.txt is missing, only slot 0 remains.
    ''' </summary>
    Private Sub LoadPunchCorrections()
        If ERRORTRAP Then On Error Resume Next
        ReDim PUNCHCORRECTIONS(0)

        If IsDate(CHANGEDATE) Then
            Dim REFERENCEDATETIME As DateTime = CDate(CHANGEDATE)
            Dim CHANGEFILE, J As Integer
            Dim TAGDATETIME As DateTime
            CHANGEFILE = FreeFile()
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\Punch_log.txt") Then
                FileOpen(CHANGEFILE, PARENTPATH & "\Punch_log.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
                Do Until EOF(CHANGEFILE)
                    Dim EXISTS As Boolean = False
                    Dim CHECKTAG$, CORRECTIONTIME$
                    Dim ISTIME As Boolean = False
                    CURRENT_LINE = LineInput(CHANGEFILE)
                    ' The fields used are 1 (the tag, kept in BYTE1), 3 (the kind, where only NEW
                    ' or TIME in any case counts) and 6 (the time, with any "Now=" text removed).
                    StripToTab()
                    BYTE1 = BYTE0
                    StripToTab()
                    StripToTab()
                    If UCase(BYTE0) = "NEW" Or UCase(BYTE0) = "TIME" Then ISTIME = True
                    StripToTab()
                    StripToTab()
                    StripToTab()
                    BYTE0 = Replace(BYTE0, "Now=", "", 1, -1, vbTextCompare)
                    If IsDate(BYTE0) And ISTIME Then
                        TAGDATETIME = CDate(BYTE0)
                        CORRECTIONTIME = "0"


                        ' DateDiff counts minute boundaries from the log time to CHANGEDATE. For
                        ' example, a log time of 10:00 with a change at 10:30 gives 30 and the
                        ' correction TIMESHIFT, while 10:45 gives -15 and "0"; the same minute
                        ' gives 0 and also takes TIMESHIFT.
                        Dim tdiff As Long = DateAndTime.DateDiff(DateInterval.Minute, TAGDATETIME, REFERENCEDATETIME)
                        If tdiff >= 0 Then CORRECTIONTIME = TIMESHIFT.ToString
                        EXISTS = False
                        For J = 1 To UBound(PUNCHCORRECTIONS)
                            CHECKTAG = PUNCHCORRECTIONS(J)

                            ' A later log line for the same tag overwrites the earlier one. The
                            ' stored entry's text up to and including its tab is compared with
                            ' the whole tag followed by a tab.
                            If Microsoft.VisualBasic.Left(CHECKTAG, Len(BYTE1) + 1) = BYTE1 & vbTab Then
                                PUNCHCORRECTIONS(J) = BYTE1 & vbTab & CORRECTIONTIME
                                EXISTS = True
                                Exit For
                            End If
                        Next J
                        If Not EXISTS Then
                            ReDim Preserve PUNCHCORRECTIONS(UBound(PUNCHCORRECTIONS) + 1)
                            PUNCHCORRECTIONS(UBound(PUNCHCORRECTIONS)) = BYTE1 & vbTab & CORRECTIONTIME
                        End If
                    End If
                Loop
                FileClose(CHANGEFILE)
            End If
            SUBMESSAGE = "ReadTags.LoadPunchCorrections"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub
    Private Sub Form_LoadHandler() Handles Me.Loaded  'THIS IS A PROCEDURE featuring the loaded event instead ofthe initialize event
        ' Heights exclude a 26-unit title bar. For a 400 by 600 window, Height becomes 402 and
        ' MyRatio is 376/600. The expanded ratios use the width plus 166 or 335, for example
        ' 376/766 and 376/935.
        TitleHeight = 26
        Dim ExtraSpacing As Double = 2
        FirstHeight = Me.Height + ExtraSpacing
        NormalWidth = Me.Width
        Me.Height = Me.Height + ExtraSpacing
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0
        ReScoreWidth = 166
        RawTagsWidth = 335
        ExtraWidth = ReScoreWidth
        ExpandedRatio = (Me.Height - TitleHeight) / (Me.Width + ReScoreWidth)
        ExpandedRatio2 = (Me.Height - TitleHeight) / (Me.Width + RawTagsWidth)
        WINDOWMESSAGE = "READTAGS"
        EXPANDED = False
        ' The timers are created before Form_Load so they already exist if it or Form_Activate
        ' enables any of them.
        AddHandlersInFormLoad()
        Form_Load()
        ALLOWDISPLAYEDIT = True
        If Not ERRORTRAP Then MnuRedateRawTags.Visibility = Visibility.Visible
        ' The width is scaled by SCREENMAG only after every ratio is computed, so the ratios use
        ' the unscaled width.
        Me.Width = Me.Width * SCREENMAG
        ' Form_Activate is called directly here, so the full reload runs at load without waiting
        ' for an activation event.
        Form_Activate()
    End Sub
    ''' <summary>
    ''' Creates eight DispatcherTimers and attaches their Tick handlers. A new DispatcherTimer is
    ''' not running, so each one ticks only once it is enabled elsewhere, for example Timer8 in
    ''' Form_Activate.
    ''' </summary>
    Private Sub AddHandlersInFormLoad()

        Timer1 = New DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, New EventHandler(AddressOf Timer1_Timer)

        Timer2 = New DispatcherTimer
        Timer2.Interval = TimeSpan.FromMilliseconds(400)
        AddHandler Timer2.Tick, New EventHandler(AddressOf Timer2_Tick)

        Timer3 = New DispatcherTimer
        Timer3.Interval = TimeSpan.FromMilliseconds(200)
        AddHandler Timer3.Tick, New EventHandler(AddressOf Timer3_Tick)

        Timer4 = New DispatcherTimer
        Timer4.Interval = TimeSpan.FromMilliseconds(30000)
        AddHandler Timer4.Tick, New EventHandler(AddressOf Timer4_Tick)


        Timer5 = New DispatcherTimer
        Timer5.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer5.Tick, New EventHandler(AddressOf Timer5_Tick)

        Timer6 = New DispatcherTimer
        Timer6.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer6.Tick, New EventHandler(AddressOf DelayPrint)


        Timer7 = New DispatcherTimer
        Timer7.Interval = TimeSpan.FromMilliseconds(1000)
        AddHandler Timer7.Tick, New EventHandler(AddressOf Timer7_Tick)

        Timer8 = New DispatcherTimer
        Timer8.Interval = TimeSpan.FromMilliseconds(1000)
        AddHandler Timer8.Tick, New EventHandler(AddressOf Timer8_Tick)


    End Sub

End Class
