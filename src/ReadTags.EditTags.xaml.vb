' Lets the user edit a tag's punch lines: insert a new timed punch, mark or unmark a punch as
' deleted, rebuild and rescore the result, and save it. LineChosen finds the clicked line in
' EDITTAGLINES and opens a date picker bounded by the neighbouring punch times. DateChosen then
' builds the new punch with MakePunchLine and inserts it. DisplayDelete toggles a punch's state,
' and both edits end in DisplayNewEditTags. All state is shared through globals such as
' EDITTAGLINES, TAGLINES, CLICKLINE, CURRENT_LINE and BYTE0, so LineChosen must run before
' DateChosen because it sets CLICKLINE, ThisReferenceTime and LineTime.
Option Strict Off
Option Explicit On

Imports System.Windows

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Public Sub LineChosen()

        ' With ERRORTRAP set, errors do not stop the method; the Err.Number check at the end logs
        ' them under SUBMESSAGE.
        If ERRORTRAP = True Then On Error Resume Next

        Dim TimeDiff As Long
        Dim TemporaryTime As Date
        Dim BaseTime As Date
        Dim TimeDiffM As Long
        Dim FirstTime As String
        Dim NextLine As String
        Dim Counter As Integer
        Dim SearchLine As String
        Dim TotalAddedLines As Integer
        Dim i As Integer
        Dim Atest As Boolean

        Atest = False
        ' A line-pick window still open would be stale once a line is chosen, so any window named
        ' WPFLinePick is closed.
        For Each wnd As Window In Application.Current.Windows
            If wnd.Name = "WPFLinePick" Then
                wnd.Close()
            End If
        Next wnd
        ' An empty CHOSENLINE means nothing was picked.
        If CHOSENLINE = "" Then
            Exit Sub
        End If

        ' The header line is read field by field into BYTE0. After the third read, everything past
        ' its first 14 characters is parsed as the reference time that punch day offsets count
        ' from.
        CURRENT_LINE = EDITTAGLINES(1)
        GetTabDelimitedText() 'Date
        GetTabDelimitedText() 'Teamnum
        GetTabDelimitedText() 'Coursecode
        'MAKE THIS_REFERENCE_TIME
        FirstTime = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 14)
        ThisReferenceTime = CDate(FirstTime)

        ' Any text from "Inserted" onward is cut so the clicked text can match the plain TAGLINES
        ' entry.
        FirstTime = Trim(Replace(CLICKEDLINE, vbCrLf, ""))
        Counter = InStr(FirstTime, "Inserted")
        If Counter <> 0 Then
            FirstTime = Microsoft.VisualBasic.Left(FirstTime, Counter - 1)
            FirstTime = Trim(FirstTime)
        End If


        CLICKEDLINE = Trim(CLICKEDLINE)
        TotalAddedLines = 0
        ' TAGLINES entry i lines up with EDITTAGLINES(i - 2 + TotalAddedLines). Each "Delete" line
        ' passed adds one to that offset, and tabs become spaces to match the displayed text.
        For i = 4 To UBound(TAGLINES)
            SearchLine = TAGLINES(i)
            SearchLine = Trim(Replace(SearchLine, vbTab, " "))
            If i + TotalAddedLines - 2 >= UBound(EDITTAGLINES) Then
                Exit For
            End If
            NextLine = EDITTAGLINES(i + TotalAddedLines - 2)
            If InStr(NextLine, "Delete") <> 0 Then
                TotalAddedLines = TotalAddedLines + 1
            End If
            If SearchLine = FirstTime Then
                CLICKLINE = i
                Atest = True
                Exit For
            End If
        Next i

        ' If no match is found, CLICKLINE is set one past the end, so the new punch is appended.
        ' If a match is found, the Delete offset is applied.
        If Atest = False Then
            CLICKLINE = UBound(EDITTAGLINES) + 1
        Else
            CLICKLINE = CLICKLINE + TotalAddedLines
        End If

        ' The line at the insertion point sets the upper bound. If it is empty, the line before it
        ' is used instead.
        CURRENT_LINE = EDITTAGLINES(CLICKLINE - 2)

        If CURRENT_LINE = "" Then
            CURRENT_LINE = EDITTAGLINES(CLICKLINE - 3)
        End If

        MakePunchtime2Date()
        BaseTime = LineTime

        ' The line before the insertion point, skipping an "END" line, gives the lower bound. The
        ' first punch has no predecessor, so it gets a lower bound 40 minutes before.
        If CLICKLINE > 4 Then
            CURRENT_LINE = EDITTAGLINES(CLICKLINE - 3)
            If CURRENT_LINE = "END" Then
                CURRENT_LINE = EDITTAGLINES(CLICKLINE - 4)
            End If

            MakePunchtime2Date()
            TemporaryTime = LineTime
        Else
            TemporaryTime = DateAdd(DateInterval.Minute, -40, BaseTime)

        End If

        ' A gap over 240 minutes is narrowed, and a negative gap is forced to 2 minutes. For
        ' example, neighbours at 10:00 and 15:00 give 300, so the lower bound becomes 14:40.
        TimeDiffM = DateDiff(DateInterval.Minute, TemporaryTime, BaseTime)

        If TimeDiffM > 240 Then
            TemporaryTime = DateAdd(DateInterval.Minute, -20, BaseTime)
        ElseIf TimeDiffM < 0 Then
            BaseTime = DateAdd(DateInterval.Minute, 2, TemporaryTime)
        End If

        ' Both picker limits are widened by four days, while the default stays between the
        ' neighbours.
        TemporaryTime = DateAdd(DateInterval.Day, -4, TemporaryTime)
        BaseTime = DateAdd(DateInterval.Day, 4, BaseTime)
        For Each wnd As Window In Application.Current.Windows
            If wnd.Name = "WPFDatePick" Then
                wnd.Close()
            End If
        Next wnd

        Date_Pick = New DatePick

        Date_Pick.MinDate = TemporaryTime
        Date_Pick.MaxDate = BaseTime

        ' The tick average is the midpoint. Date.MinValue has zero ticks, so AddTicks turns it
        ' back into that date: bounds at 14:40 minus 4 days and 15:00 plus 4 days start the picker
        ' at 14:50.
        TimeDiff = ((TemporaryTime.Ticks + BaseTime.Ticks) / 2)

        Date_Pick.LocalDate = Date.MinValue.AddTicks(TimeDiff)
        Date_Pick.BackupDate = Date.MinValue.AddTicks(TimeDiff)
        ' The picker only opens here; DateChosen is the matching step, closing Date_Pick and
        ' reading RETURNDATE.
        Date_Pick.CallingForm = Me
        Date_Pick.InstantReturn = False
        Date_Pick.Show()

        SUBMESSAGE = "ReadTags.LineChosen"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    Public Sub DateChosen()

        If ERRORTRAP = True Then On Error Resume Next

        Date_Pick.Close()

        ' A date of Nothing means the picker returned no date, and the list is left unchanged.
        If RETURNDATE = Nothing Then Exit Sub

        ' The flag is cleared before FinishTimeChange so the next return is treated as an insert.
        If ChangingTime = True Then
            ChangingTime = False
            FinishTimeChange()
            Exit Sub
        End If
        MakePunchLine()
        DTPicker2text.Text = DTPicker2.ToString

        ' The array grows by one and entries shift up, working from the end downward so nothing is
        ' overwritten before it is copied. For example, with UBound 10 and CLICKLINE 6, entries
        ' 10..4 move to 11..5 and slot 4 receives the new line.
        ReDim Preserve EDITTAGLINES(UBound(EDITTAGLINES) + 1)
        Dim XX As Integer
        For XX = UBound(EDITTAGLINES) To CLICKLINE - 1 Step -1
            EDITTAGLINES(XX) = EDITTAGLINES(XX - 1)
        Next XX


        ' InsertedLine keeps each insert as a comma-terminated entry, so DisplayDelete can remove
        ' it with a single Replace.
        InsertedLine = InsertedLine & "Insert" & OnePunchLine & ","

        EDITTAGLINES(CLICKLINE - 2) = "Insert" & OnePunchLine
        DisplayNewEditTags()

        SUBMESSAGE = "ReadTags.DateChosen"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' While the date window is shown, the current DTPicker2 value is pushed to it and it is told
    ''' the value changed.
    ''' </summary>
    Private Sub MouseIsUp()

        If DateShown = True Then
            DATEWINDOW.RemoteDate = DTPicker2
            DATEWINDOW.RemoteDateChanged()
        End If

    End Sub

    Public Sub DisplayDelete()

        If ERRORTRAP = True Then On Error Resume Next

        Dim SearchText As String
        Dim NextText As String
        Dim ColonPos As Integer
        Dim PunchTime As String
        Dim TotalAddedLines As Integer
        Dim CheckTime As String
        Dim Counter As Integer
        Dim DeleteCount As Integer
        Dim NextDeleteLine As String


        ' The punch time is the nine characters ending five past the first colon, trimmed. For
        ' example, a line ending "... 12:34:56" yields "12:34:56".
        ColonPos = InStr(CLICKEDLINE, ":")
        PunchTime = Microsoft.VisualBasic.Left(CLICKEDLINE, ColonPos + 5)
        PunchTime = Trim(Microsoft.VisualBasic.Right(PunchTime, 9))

        CLICKEDLINE = Trim(CLICKEDLINE)

        TotalAddedLines = 0
        ' This uses the same TAGLINES to EDITTAGLINES mapping as LineChosen, and matches on time
        ' because a deleted line's text differs from the displayed one.
        For Counter = 4 To UBound(TAGLINES)
            CheckTime = TAGLINES(Counter)
            ColonPos = InStr(CheckTime, ":")
            CheckTime = Microsoft.VisualBasic.Left(CheckTime, ColonPos + 5)
            CheckTime = Trim(Microsoft.VisualBasic.Right(CheckTime, 9))
            If Counter + TotalAddedLines - 2 >= UBound(EDITTAGLINES) Then
                Exit For
            End If
            DeleteCount = 0
' Delete lines at the mapped position are checked first. One with the clicked time is the target;
' any other moves the offset by one and the check repeats at the next line.
SkipTime:
            If Counter + TotalAddedLines - 2 + DeleteCount > UBound(EDITTAGLINES) Then
                GoTo CompareTime
            End If
            NextDeleteLine = EDITTAGLINES(Counter + TotalAddedLines - 2 + DeleteCount)
            If InStr(NextDeleteLine, "Delete") <> 0 Then
                ColonPos = InStr(NextDeleteLine, ":")
                NextDeleteLine = Microsoft.VisualBasic.Left(NextDeleteLine, ColonPos + 5)
                NextDeleteLine = Trim(Microsoft.VisualBasic.Right(NextDeleteLine, 9))
                If NextDeleteLine = PunchTime Then
                    CLICKLINE = Counter
                    GoTo NoMoreChecks
                End If
                If DeleteCount = 0 Then
                    TotalAddedLines = TotalAddedLines + 1
                Else
                    DeleteCount = DeleteCount + 1
                End If
                GoTo SkipTime
            End If
CompareTime:
            If CheckTime = PunchTime Then
                CLICKLINE = Counter
                Exit For
            End If
        Next Counter

NoMoreChecks:

        CLICKLINE = CLICKLINE + TotalAddedLines

        SearchText = EDITTAGLINES(CLICKLINE - 2)
        ' A click toggles the line: a Delete mark is removed (text from "(" on is dropped), an
        ' inserted line is removed entirely, and any other line gets a Delete mark.
        If Microsoft.VisualBasic.Left(SearchText, 6) = "Delete" Then
            NextText = Microsoft.VisualBasic.Right(SearchText, Len(SearchText) - 6)
            ColonPos = InStr(NextText, "(")
            If ColonPos <> 0 Then NextText = Microsoft.VisualBasic.Left(NextText, ColonPos - 1)
            EDITTAGLINES(CLICKLINE - 2) = NextText
        Else
            If InStr(SearchText, "Insert") <> 0 Then
                ' Entries shift down over the removed slot before the array shrinks by one, and
                ' the insert is also removed from InsertedLine.
                For Counter = CLICKLINE - 2 To UBound(EDITTAGLINES) - 1
                    EDITTAGLINES(Counter) = EDITTAGLINES(Counter + 1)
                Next Counter

                ReDim Preserve EDITTAGLINES(UBound(EDITTAGLINES) - 1)
                InsertedLine = Replace(InsertedLine, SearchText & ",", "")
            Else
                EDITTAGLINES(CLICKLINE - 2) = "Delete" & SearchText
            End If

        End If


        DisplayNewEditTags()

        SUBMESSAGE = "ReadTags.DisplayDelete"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub DisplayNewEditTags()

        Dim SearchLine As String

        If ERRORTRAP = True Then On Error Resume Next

        ' CLICKLINE -10 marks no pending line, and KillDTPicker stays set only during the rebuild.
        LinesEdited = True
        KillDTPicker = True
        CLICKLINE = -10
        ReDim Preserve TAGLINES(4)
        CURRENT_LINE = TAGLINES(4)
        SearchLine = ""
        StripToTab()
        SearchLine = SearchLine & BYTE0 & vbTab
        StripToTab() 'Teamnum
        SearchLine = SearchLine & BYTE0 & vbTab
        StripToTab() 'Coursecode
        SearchLine = SearchLine & vbTab & CURRENT_LINE
        TAGLINES(4) = SearchLine
        ReDim ComboCourses(0)
        ' The tag is rescored from the edited lines through the calls below, which run in this
        ' fixed order on shared state.
        InitialiseEditTagLines()
        EditTag2TAGFILE()
        GetComboData()
        ReadScoredHistory()
        ScoreRawTagFile()
        GetTeamCommonPunches()
        IncludeAddedPunches()
        AddThisTeamCommonPunches()
        AddHandicap()
        FindFinalScore()
        IncludeAndShowManualScore()
        ProcessQueryPunch()
        ManualButtonControl()

        KillDTPicker = False
        CLICKLINE = -10
        Command8.Visibility = System.Windows.Visibility.Hidden
        ' The Save button appears if the edited lines differ from EditLinesRaw in count or in any
        ' line from index 1 up.
        If UBound(EditLinesRaw) <> UBound(EDITTAGLINES) Then
            ShowSaveButton()
            GoTo FinalExit
        End If

        Dim i As Integer
        For i = 1 To UBound(EDITTAGLINES)
            SearchLine = EDITTAGLINES(i)
            If EditLinesRaw(i) <> SearchLine Then
                ShowSaveButton()
            End If
        Next i

FinalExit:
        SUBMESSAGE = "ReadTags.DisplayNewEditTags"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MakePunchtime2Date()

        If ERRORTRAP = True Then On Error Resume Next

        Dim TestPunchTime As String
        Dim PunchTime As String
        Dim Days As String
        Dim OutDate As Date
        Dim NewDay As Date
        Dim Firstchar As String
        Dim NewDays As Integer
        Dim PunchTimeSeconds As Long
        Dim Days2 As Integer

        ' The first field is read into BYTE0. An "Insert" or "Delete" prefix is a separate field
        ' and is skipped.
        GetDelimitedText()
        If BYTE0 = "Insert" Or BYTE0 = "Delete" Then GetDelimitedText()

        TestPunchTime = StripTrailingTabs(CURRENT_LINE)
        ' An END line with nothing after it maps to CourseFinishTime.
        If BYTE0 = "END" And TestPunchTime = "" Then
            LineTime = CourseFinishTime
            Exit Sub
        End If


        OnePunchLine = " " & BYTE0
        GetDelimitedText()
        Days = BYTE0
        GetDelimitedText()
        PunchTime = BYTE0
        Firstchar = UCase(Microsoft.VisualBasic.Left(PunchTime, 1))
        ' A time not starting with a digit is treated as 00:00:00.
        If IsCharNumber(Firstchar) = False Then
            PunchTime = "00:00:00"
        End If
        ' Time of day in seconds, for example 01:02:03 gives 3723.
        InsertTagSeconds = CInt(Microsoft.VisualBasic.Hour(CDate(PunchTime))) * 3600 + CInt(Microsoft.VisualBasic.Minute(CDate(PunchTime))) * 60 + CInt(Microsoft.VisualBasic.Second(CDate(PunchTime)))
        NewDay = DateAdd(DateInterval.Second, InsertTagSeconds, TAGREFERENCETIME)

        NewDay = DateAdd(DateInterval.Day, Days2, NewDay)
        InsertTagSeconds = DateDiff("s", TAGREFERENCETIME, NewDay)
        If Days2 > 1 Then 'Count the last day once only
            InsertTagSeconds = EndThisCourse
        End If
        NewDays = CInt(DateDiff("s", CDate("00:00:00"), CDate(PunchTime)))
        OutDate = DateAdd(DateInterval.Second, NewDays, ThisReferenceTime)

        If Val(Days) <> 0 Then


            ' Days above 387 are stored negative day counts. Since MakePunchLine writes a negative
            ' count n as 777 + n, subtracting 777 recovers it, and a seconds total past midnight
            ' carries into Days2.
            If Val(Days) > 387 Then

                Dim punchTimeMinutes As Long = DateDiff("s", CDate("00:00:00"), CDate(PunchTime))

                Dim refTimeMinutes As Long = DateDiff("s", CDate("00:00:00"), CDate("06:38:56"))

                PunchTimeSeconds = punchTimeMinutes + refTimeMinutes

                ' The sum is split into days and time. For example, 90000 seconds gives Days2 = 1
                ' and 3600 left over, which is 01:00:00; Days 776 with that carry then becomes 0.
                Days2 = CInt(Microsoft.VisualBasic.Fix(PunchTimeSeconds / 86400))      ' full days
                NewDays = PunchTimeSeconds Mod 86400             ' remaining seconds
                Dim hrs As Integer = CInt(Microsoft.VisualBasic.Fix(NewDays / 3600))
                NewDays = NewDays - hrs * 3600
                Dim mins As Integer = CInt(Microsoft.VisualBasic.Fix(NewDays / 60))
                NewDays = NewDays - mins * 60
                PunchTime = Microsoft.VisualBasic.Right("00" & hrs, 2) & ":" & Microsoft.VisualBasic.Right("00" & mins, 2) & ":" & Microsoft.VisualBasic.Right("00" & CStr(NewDays), 2)

                Days = Str(Val(Days) - 777 + Days2)

                NewDays = 60 * 60 * hrs + 60 * mins + NewDays
                OutDate = DateAdd(DateInterval.Second, NewDays, ThisReferenceTime)
                PunchTimeSeconds = DateDiff("s", CourseStartTime, OutDate)

            End If
        End If
        ' LineTime is the reference time plus the day count plus the time of day. For example,
        ' Days "0002" at 01:00:00 gives the reference time plus 2 days and 3600 seconds.
        Days2 = CInt(Val(Days))
        NewDay = DateAdd(DateInterval.Day, Days2, ThisReferenceTime)
        LineTime = DateAdd(DateInterval.Second, NewDays, NewDay)

        SUBMESSAGE = "ReadTags.MakePunchtime2Date"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub MakePunchLine()

        If ERRORTRAP = True Then On Error Resume Next

        Dim ThisLine As String
        Dim PunchTime As String
        Dim BaseTime As Date
        Dim HrsMinsSecs As String
        Dim NewDay As Date
        Dim TimeDiff As Long
        Dim SecsRemaining As Integer
        Dim TotalDays As Integer
        Dim TotalHours As Integer
        Dim TotalMins As Integer
        Dim SearchCount As Integer

        ThisLine = CHOSENLINE

        PunchTime = OnePunchLine

        BaseTime = RETURNDATE


        NewDay = LineTime

        ' The picked date becomes whole days and remaining seconds from ThisReferenceTime. For
        ' example, 90061 seconds gives day 1 with 3661 left, written "0001 01:01:01".
        TimeDiff = DateDiff(DateInterval.Second, ThisReferenceTime, BaseTime)

        SecsRemaining = CInt(TimeDiff Mod 86400)
        TotalDays = Microsoft.VisualBasic.Fix(TimeDiff / 86400)

        SearchCount = 0
        Dim DayBase As Integer = 62404
        ' Before the reference time, the day count starts at -1 and each 86400 added to a negative
        ' remainder lowers it. For example, TimeDiff -1000 gives 61464 seconds and day -1, stored
        ' as 776.
        If TimeDiff < 0 Then
            TotalDays = -1
            SecsRemaining = CInt(TimeDiff + 62464)
            SearchCount = SearchCount + DayBase
            Do While SecsRemaining < 0
                TotalDays = TotalDays - 1
                SecsRemaining = SecsRemaining + 86400
                SearchCount = SearchCount + DayBase
            Loop

        End If
        If TotalDays < 0 Then
            TotalDays = 777 + TotalDays
        End If
        TotalHours = Microsoft.VisualBasic.Fix(SecsRemaining / 3600)
        SecsRemaining = SecsRemaining - TotalHours * 3600
        TotalMins = Microsoft.VisualBasic.Fix(SecsRemaining / 60)
        SecsRemaining = SecsRemaining - TotalMins * 60
        Dim DayString As String = Microsoft.VisualBasic.Right("0000" & Trim(TotalDays.ToString), 4)
        Dim HourString As String = Microsoft.VisualBasic.Right("00" & Trim(TotalHours.ToString), 2)
        Dim MinString As String = Microsoft.VisualBasic.Right("00" & Trim(TotalMins.ToString), 2)
        Dim SecString As String = Microsoft.VisualBasic.Right("00" & Trim(SecsRemaining.ToString), 2)
        HrsMinsSecs = DayString & " " & HourString & ":" & MinString & ":" & SecString

        ' The new line keeps the first three characters of the chosen line, followed by the padded
        ' day and time.
        OnePunchLine = " " & Microsoft.VisualBasic.Left(CHOSENLINE, 3) & " " & HrsMinsSecs

        SUBMESSAGE = "ReadTags.MakePunchLine"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub SaveEditedTag()

        If ERRORTRAP = True Then On Error Resume Next

        Dim i As Integer
        Dim EditLine As String
        Dim Dir As String
        Dim ScoredPos As Integer
        Dim InsertDeleteFound As Boolean

        InsertDeleteFound = False
        ' A file is written if any line is marked Insert or Delete, or if EditFile already exists.
        For i = 1 To UBound(EDITTAGLINES)
            EditLine = EDITTAGLINES(i)
            If InStr(EditLine, "Insert") <> 0 Or InStr(EditLine, "Delete") <> 0 Then
                InsertDeleteFound = True
            End If
        Next i

        If InsertDeleteFound = True Then GoTo PrintOut
        If My.Computer.FileSystem.FileExists(EditFile) = False Then Exit Sub

PrintOut:
        DIRNAME = "ScoredTags"
        DoesDirectoryExist()

        ' The ScoredTags folder under PARENTPATH is created when DoesDirectoryExist reports it
        ' missing.
        Dir = PARENTPATH & "\ScoredTags"
        If DIREXISTS = False Then
            My.Computer.FileSystem.CreateDirectory(Dir)
        End If
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, EditFile, OpenMode.Output)
        ' Entries 1 to UBound are written, each with an explicit CRLF because Print adds no line
        ' break; entry 0 is not written.
        For i = 1 To UBound(EDITTAGLINES)
            EditLine = EDITTAGLINES(i)
            Print(WRITEFILENUMBER, EditLine & vbCrLf)
        Next i

        FileClose(WRITEFILENUMBER)

        EditLine = EditFile
        ScoredPos = InStr(EditLine, "ScoredTags")
        ' For a path inside ScoredTags, THISFILENAME becomes the path from "ScoredTags" on. The
        ' lines are copied for NetworkScoredWrite unless this is scroll rescoring or the course is
        ' SETTER, compared case-insensitively.
        If ScoredPos <> 0 Then


            EditLine = Microsoft.VisualBasic.Right(EditLine, Len(EditLine) - ScoredPos + 1)
            THISFILENAME = EditLine
            If ScrollRescoring = False And UCase(ThisCourse) <> "SETTER" Then
                ReDim PrintTagLines(UBound(EDITTAGLINES))
                For i = 1 To UBound(EDITTAGLINES)
                    PrintTagLines(i) = EDITTAGLINES(i)
                Next i
                NetworkScoredWrite()
            End If
        End If

        SUBMESSAGE = "ReadTags.SaveEditedTag"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub InitialiseEditTagLines()

        If ERRORTRAP = True Then On Error Resume Next

        ' Per-tag scoring values are reset before the rebuild so the previous score does not carry
        ' over, and the manual score text and Text6 both return to "  Nil".
        AfterFinishScore = 0
        FinishScore = 0
        BriefBypass = False
        Brief_OverRide = False
        ManualScoreText = "  Nil"
        MANUALFINISHTIMESTRING = ""
        LastBriefLine = 4
        TIMEONCOURSE = 0
        MANUALFINISHTIME = #1/1/1990#

        Text6.Text = "  Nil"
        NoBrief = True
        ReDim PunchesAdded(0)
        WindowPunchesAdded = False

        SUBMESSAGE = "ReadTags.InitialiseEditTagLines"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub Check1_ClickHandler() Handles Check1.Click
        Check1_Click()
    End Sub

    Private Sub Check1_Click()
        ' A visible Command18 is run through its click first, and printer choices load only when
        ' the box becomes checked.
        If Command18.Visibility = System.Windows.Visibility.Visible Then Call Command18_Click()
        If Check1.IsChecked Then
            LoadPrinterChoices()
        End If
    End Sub

    Private Sub Check2_MouseUpHandler() Handles Check2.Click
        Check2_MouseUp()
    End Sub

    Private Sub Check2_MouseUp()

        If ERRORTRAP = True Then On Error Resume Next

        If Command18.Visibility = System.Windows.Visibility.Visible Then Call Command18_Click()
        ' Checking selects every non-empty list item and relabels Command7 for all tags;
        ' unchecking clears the selection and sets SelectedIndex to -1.
        If Check2.IsChecked Then
            Command7.Content = "Rescore ALL Tags -"
            For N = 0 To List1.Items.Count - 1
                If List1.Items(N).ToString <> "" Then List1.SelectedItems.Add(List1.Items(N))
            Next N
        Else
            Command7.Content = "Rescore selected Tag -"
            List1.SelectedItems.Clear()
            List1.SelectedIndex = -1
        End If

        SUBMESSAGE = "ReadTags.Check2_MouseUp"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Same wrapper pattern as Check1 and Check2: the event handler forwards to Command1_Click.
    ''' </summary>
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub

End Class
