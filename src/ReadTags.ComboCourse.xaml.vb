' Works out which lines of a read tag belong to the current course of a combined multi-course
' event. It then runs the scoring steps for the tag and merges in handicaps and the punches held
' by other scored tags of the same team. ReadComboCourse compares the tag lines with their edited
' copy to set ComboTagEndLine and LastTagEndLine. ChooseComboCourse runs it for the current course
' and, for a later course, also for the previous one to settle the boundary between them.
' ScoredTagsDirList holds the scored-tag IDs, each ending in a comma, with slot 0 unused;
' ListScoredDirectory rebuilds it and StoreThisScore adds to it. The methods pass values through
' shared fields such as CURRENT_LINE and BYTE0, and most log a trapped error under their own name
' at the end.
Imports System.IO
Imports System.Printing
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Windows.Threading
Imports MessageBox = System.Windows.MessageBox
Imports MouseEventArgs = System.Windows.Input.MouseEventArgs


Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private Sub ReadComboCourse()
        If ERRORTRAP Then On Error Resume Next
        'assumes all code has been run, just needs the call to start. In Combo, not started by form just called/core code.
        ComboTagEndLine = UBound(TAGFILE)
        LastTagEndLine = 0
        If ComboCount < 1 Then Exit Sub
        ' The first two comma-separated fields of a ComboCourseTimes entry are this course's start
        ' and end, on the same seconds scale as PTIME below; StripToComma leaves each field in
        ' BYTE0 and the rest in CURRENT_LINE.
        CURRENT_LINE = ComboCourseTimes(ComboCount)
        StripToComma()
        StartThisCourse = CLng(BYTE0)
        StripToComma()
        EndThisCourse = CLng(BYTE0)
        If ComboCount < UBound(ComboCourseTimes) Then
            CURRENT_LINE = ComboCourseTimes(ComboCount + 1)
            StripToComma()
            StartNextCourse = CLng(BYTE0)
        Else
            ' When this is the last course there is no next start, so a large value is used
            ' instead.
            StartNextCourse = 86400000
        End If
        'find anomalous Tags, deleting and changing parts of the Tag untill it scores for at least BACKTRACKTIME(3600).
        Dim FINISHwasFound As Boolean = False
        Dim I, J As Integer
        Dim WORK2, WORK3 As String
        Dim PCODE As String
        Dim PHOUR As String
        Dim PSUBCODE As Integer
        Dim PTIME As Long
        Dim EDITLINE As String
        Dim TAGTEST As String
        Dim FirstEditLine As Integer = UBound(EDITTAGLINES)
        ' The loop stops at the first END found from the top, so the highest-index END in the
        ' edited lines is taken.
        For I = UBound(EDITTAGLINES) To 2 Step -1
            Dim EL As String = EDITTAGLINES(I)
            If EL = "END" Then
                FirstEditLine = I
                Exit For
            End If
        Next
        Dim ENDLINE As Integer = UBound(TAGFILE)
        For I = UBound(TAGFILE) To 2 Step -1
            Dim TL As String = TAGFILE(I)
            If TL = "END" Then ENDLINE = I
        Next
        Dim CompensateBase As Integer = FirstEditLine - ENDLINE
        Dim FirstDataLine As Integer = ENDLINE - 1
        ComboTagEndLine = FirstDataLine
        FINISHwasFound = False
        ComboEditCount = 0
        Dim SourceOffset As Integer = 0 'source has skips for deletes, target has blanks
        For I = FirstDataLine To 2 Step -1
            CURRENT_LINE = TAGFILE(I + SourceOffset)
            EDITLINE = EDITTAGLINES(I + CompensateBase)
            ' When the first fields differ, an edit line containing Insert replaces the tag line
            ' with its own text minus that word. Any other mismatch counts as a deletion: the line
            ' is blanked, the source index shifts by one, and ComboEditCount goes down, which
            ' changes the line numbers recorded below.
            If Not FirstString(EDITLINE) = FirstString(CURRENT_LINE) Then
                If InStr(EDITLINE, "Insert", 0) Then
                    WORK3 = Replace(EDITLINE, "Insert", "", 1, -1, 0)
                    If Not CURRENT_LINE = WORK3 Then CURRENT_LINE = WORK3
                Else
                    If Not CURRENT_LINE = EDITLINE Then
                        SourceOffset += 1
                        ComboEditCount -= 1
                        CURRENT_LINE = ""
                    End If
                End If
            End If
            ' Only lines starting with a space are punches; the next three delimited fields are
            ' the control code, a day count and a time of day.
            If Strings.Left(CURRENT_LINE, 1) = " " Then
                GetDelimitedText()
                PCODE = BYTE0
                GetDelimitedText()
                PSUBCODE = CInt(Val(BYTE0))
                GetDelimitedText()
                PHOUR = BYTE0
                ' PTIME becomes seconds after TAGREFERENCETIME: the time-of-day seconds plus whole
                ' days from PSUBCODE. Example: 10:30:00 with PSUBCODE 1 gives 37800 + 86400 =
                ' 124200.
                PTIME = Hour(CDate(PHOUR)) * 3600 + Minute(CDate(PHOUR)) * 60 + Second(CDate(PHOUR))
                TIMEFROMPUNCH = DateAdd(DateInterval.Second, PTIME, TAGREFERENCETIME)
                TIMEFROMPUNCH = DateAdd(DateInterval.Day, PSUBCODE, TIMEFROMPUNCH)
                PTIME = DateDiff("s", TAGREFERENCETIME, TIMEFROMPUNCH)
                If PSUBCODE > 1 Then 'tag immediately belongs to this or next course.
                    PTIME = EndThisCourse
                End If
                'reduces the tag format to an array that only contains the codeNO and PunchType.
                TAGTEST = ""
                ' The punch type is read from the StatusPunches entry whose first three characters
                ' equal the code, starting at its fifth character. A code with no entry leaves
                ' TAGTEST empty, so it is handled as an ordinary control.
                For J = 1 To UBound(StatusPunches)
                    WORK2 = StatusPunches(J)
                    If Strings.Left(WORK2, 3) = PCODE Then
                        TAGTEST = Right(WORK2, Len(WORK2) - 4)
                        Exit For
                    End If
                Next
                ' A finish inside this course's window, counting up to an hour after its end,
                ' closes the range here. A finish within that hour limit but not after this
                ' course's start means the tag finished an earlier course, so ComboCount drops by
                ' one. A later finish belongs to a following course, so the end is set one line
                ' before it and the scan goes on.
                If UCase(TAGTEST) = "FINISH" Then
                    ComboTagEndLine = I - ComboEditCount
                    FINISHwasFound = True
                    If PTIME < EndThisCourse + 3600 And PTIME > StartThisCourse Then
                        Exit For
                    ElseIf PTIME < EndThisCourse + 3600 Then
                        ComboCount -= 1
                        Exit For
                    Else
                        ComboTagEndLine = I - ComboEditCount - 1
                    End If
                End If
                ' A punch strictly inside the window ends the scan. Once a finish has been seen,
                ' the end moves to this punch only when the finish line is more than two lines
                ' later; otherwise the finish line stays as the end.
                If PTIME < EndThisCourse And PTIME > StartThisCourse Then
                    If FINISHwasFound Then
                        If ComboTagEndLine - I > 2 Then
                            ComboTagEndLine = I - ComboEditCount
                            Exit For
                        Else
                            Exit For 'allows the 'finished but too short to count' situation.
                        End If
                    Else
                        ComboTagEndLine = I - ComboEditCount
                        Exit For
                    End If
                End If
                If PTIME < StartThisCourse And FINISHwasFound Then Exit For 'gone past the start of this course.
            End If
        Next
        ' The forward pass starts with fresh counters. It is skipped when ComboCount is 1 or less,
        ' including after being lowered above, and then LastTagEndLine stays 0.
        FINISHwasFound = False
        SourceOffset = 0
        ComboEditCount = 0
        LastTagEndLine = 0
        If ComboCount <= 1 Then
        Else
            For I = 2 To FirstDataLine
                CURRENT_LINE = TAGFILE(I - SourceOffset)
                EDITLINE = EDITTAGLINES(I)
                If Not FirstString(EDITLINE) = FirstString(CURRENT_LINE) Then
                    If InStr(EDITLINE, "Insert", 0) Then
                        WORK3 = Replace(EDITLINE, "Insert", "", 1, -1, 0)
                        If Not CURRENT_LINE = WORK3 Then
                            CURRENT_LINE = WORK3
                            ComboEditCount += 1
                        End If
                    Else
                        ComboEditCount += 1
                        SourceOffset += 1
                        CURRENT_LINE = ""
                    End If
                End If
                If Strings.Left(CURRENT_LINE, 1) = " " Then
                    GetDelimitedText()
                    PCODE = BYTE0
                    GetDelimitedText()
                    PSUBCODE = CInt(Val(BYTE0))
                    GetDelimitedText()
                    PHOUR = BYTE0
                    PTIME = Hour(CDate(PHOUR)) * 3600 + Minute(CDate(PHOUR)) * 60 + Second(CDate(PHOUR))
                    TIMEFROMPUNCH = DateAdd(DateInterval.Second, PTIME, TAGREFERENCETIME)
                    TIMEFROMPUNCH = DateAdd(DateInterval.Day, PSUBCODE, TIMEFROMPUNCH)
                    PTIME = DateDiff("s", TAGREFERENCETIME, TIMEFROMPUNCH)
                    If PSUBCODE > 1 Then 'tag immediately belongs to this or preceding course.
                        PTIME = EndThisCourse
                    End If
                    'reduces the tag format to an array that only contains the codeNO and PunchType.
                    TAGTEST = ""
                    For J = 1 To UBound(StatusPunches)
                        WORK2 = StatusPunches(J)
                        If Strings.Left(WORK2, 3) = PCODE Then
                            TAGTEST = Right(WORK2, Len(WORK2) - 4)
                            Exit For
                        End If
                    Next
                    ' A test or brief punch sets the previous course's end at its own line. One
                    ' from 30 minutes before this course's start up to its end stops the scan; an
                    ' earlier one is passed over.
                    If UCase(TAGTEST) = "TEST" Or UCase(TAGTEST) = "BRIEF" Then
                        LastTagEndLine = I - ComboEditCount
                        If PTIME > StartThisCourse - 30 * 60 And PTIME < EndThisCourse Then 'tests more than 30 mins earlier don't count. Assumes that a test punch is punched with >2 hour gap in the tag before/after the test.
                            Exit For
                        Else
                            Continue For
                        End If
                    ElseIf UCase(TAGTEST) = "FINISH" Then
                        ' The boundary goes to the line after the finish, and the scan continues
                        ' to the first punch of this course.
                        LastTagEndLine = I - ComboEditCount + 1
                        FINISHwasFound = True
                    Else
                        ' The first punch after this course's start ends the scan; if no finish
                        ' came before it, the boundary is this punch's own line. A punch up to 30
                        ' minutes before the start ends the scan only when it came from an
                        ' inserted edit line.
                        If PTIME > StartThisCourse Then
                            If FINISHwasFound Then
                                Exit For
                            Else
                                LastTagEndLine = I - ComboEditCount
                                Exit For
                            End If
                        ElseIf PTIME > StartThisCourse - 30 * 60 Then
                            If InStr(EDITLINE, "Insert", 0) Then
                                LastTagEndLine = I - ComboEditCount
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Dim EditShift As Integer = 0
        ' For a later course, each Delete edit line between the two boundaries moves this course's
        ' end down by one.
        For J = LastTagEndLine + 1 To ComboTagEndLine 'does nothing if zero inteval.
            EDITLINE = EDITTAGLINES(J)
            If InStr(EDITLINE, "Delete", CompareMethod.Binary) Then EditShift += 1
        Next
        If ComboCount > 1 Then ComboTagEndLine += EditShift
        EditShift = 0
        For J = 1 To LastTagEndLine + ComboEditCount - 1 Step 1
            EDITLINE = EDITTAGLINES(J)
            If InStr(EDITLINE, "Insert", CompareMethod.Binary) Then EditShift += 1
        Next
        LastTagEndLine += EditShift
        ComboTagEndLine += EditShift
        ' SUBMESSAGE names the method for ADDtoLOG, which runs only when an error was trapped.
        SUBMESSAGE = "ReadTags.ReadComboCourse"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub ChooseComboCourse()
        If ERRORTRAP Then On Error Resume Next
        If ComboCount > 1 Then
            ReadComboCourse()
            Dim TAGS As Integer = ComboTagEndLine
            Dim OLD As Integer = LastTagEndLine
            Dim X As Integer = ComboCount
            ComboCount -= 1
            ReadComboCourse()
            ' Example: a start of 30 from the first run and a previous course ending at 25 give a
            ' start of 26.
            If OLD > ComboTagEndLine + 1 Then OLD = ComboTagEndLine + 1
            ComboTagEndLine = TAGS
            LastTagEndLine = OLD
            ComboCount = X
        Else
            ReadComboCourse()
            LastTagEndLine = 0
        End If
        SUBMESSAGE = "ReadTags.ChooseComboCourse"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Scores the tag just read by running the scoring steps in a fixed order, with KillDTPicker
    ''' set while they run. Nothing is scored when the checksum failed or no CONDENSED id was
    ''' produced.
    ''' </summary>
    Private Sub New_Tag_Scoring()
        If ERRORTRAP Then On Error Resume Next
        KillDTPicker = True
        CourseFromTagID()
        If CheckSumError Then Exit Sub
        If CONDENSED Is Nothing Then Exit Sub
        SetCourse2Record()
        ReadScoredHistory() 'makes dir list to test that is score, and loads the most recent if it is read.
        ScoreRawTagFile()
        ' Runs before the added-punch steps, so that PunchesAdded already holds the AddedPunch
        ' entries of team mates' scored tags.
        GetTeamCommonPunches()
        IncludeAddedPunches()
        AddThisTeamCommonPunches()
        ' The handicap is added to FinishScore before FindFinalScore runs.
        AddHandicap()
        FindBonusFiles()
        FindFinalScore()
        IncludeAndShowManualScore()
        ProcessQueryPunch()
        ManualButtonControl()
        KillDTPicker = False
        ' The overlap warning is shown only outside early combo mode, and its text is kept in
        ' LastMessage.
        If OverlapActive And Not EarlyComboActive Then
            MESSAGEACTIVE = True
            LastMessage = TagOverlapMessage
            Reply = MsgBox(TagOverlapMessage, MsgBoxStyle.Exclamation, "BOUNDARY BETWEEN COURSES HAS MOVED")
            ShowSaveButton()
        End If
        ' Answering Yes sets FailedClockWarningIssued, which stops this warning for later tags; No
        ' lets it appear again.
        If FailedClockFlag And Not FailedClockWarningIssued Then
            MESSAGEACTIVE = True
            BYTE8 = "You have a large number of Punches with a Failed Clock." & vbCrLf &
            "You may have set your EVENT REFERENCE TIME to a wrong date or time." & vbCrLf &
            "If so, go back to EVENT SETUP and correct it. This might stop the 'Failed Punch Clock' messages." & vbCrLf &
            "You will need to re-read all the scored Tags." & vbCrLf &
             "(The tags will still score correctly even if you don't change the Ref Time.)" & vbCrLf &
            " " & vbCrLf &
            "Click YES to stop getting this message, or NO to keep getting it. "
            Reply = MsgBox(BYTE8, MsgBoxStyle.YesNo, "POSSIBLE REFERENCE TIME ERROR.")
            If Reply = MsgBoxResult.Yes Then FailedClockWarningIssued = True
        End If
        SUBMESSAGE = "ReadTags.New_Tag_Scoring"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Each TeamHandiPairs entry holds a team number, then a handicap after the first comma, and
    ''' slot 0 is included. Every entry matching TeamNumber adds its value to FinishScore. A nonzero
    ''' value is also written into the last, spare slot of TAGLINES, which is then grown so that a
    ''' spare slot stays at the end.
    ''' </summary>
    Private Sub AddHandicap()
        If ERRORTRAP Then On Error Resume Next
        If TeamHandiPairs Is Nothing Then Exit Sub
        Dim I As Integer
        For I = 0 To UBound(TeamHandiPairs)
            CURRENT_LINE = TeamHandiPairs(I)
            StripToComma()
            If BYTE0 = TeamNumber Then
                Dim HANDISCORE As Long = CInt(Val(CURRENT_LINE))
                FinishScore += HANDISCORE
                If HANDISCORE Then 'pop the value into the displayed lines.
                    LINECONTENTS = vbTab & "Handicap " & vbTab & CURRENT_LINE
                    TAGLINES(UBound(TAGLINES)) = LINECONTENTS
                    ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
                End If
            End If
        Next
        SUBMESSAGE = "ReadTags.AddHandicap"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Finds the other scored tags of the same team, limited to the same course suffix in combo
    ''' mode, and refreshes each one's stored score. Their directory records go into
    ''' TeamCompoundLines and their IDs into OtherTagsInThisTeam. Every AddedPunch token they carry
    ''' is merged into PunchesAdded without duplicates.
    ''' </summary>
    Private Sub GetTeamCommonPunches()
        If ERRORTRAP Then On Error Resume Next
        'the sequence is a bit tricky here
        'find the root string (CONDENSED less last 4 bytes
        'search ScoredTags dirList for this string
        'if found, note ID and string from the array.
        Dim ThisCondensed As String
        Dim CondensedRoot As String
        Dim ComboSufix As String
        ReDim TeamCompoundLines(0)
        TeamCompoundLines(0) = ""
        ReturnedCompoundLine = ""
        OtherTagsInThisTeam = ""
        If ScoredTagsDirList Is Nothing Then Exit Sub
        If UBound(ScoredTagsDirList) < 1 Then Exit Sub
        Dim SearchList As String = ""
        ' Example: CONDENSED "12_AB CD" with ComboON and CURRENTCOURSE "2" becomes "12_ABCD(2)".
        ' TagScoreID is then 3 and the root is "12", so only entries starting with "12_" and
        ' ending in "(2)" match.
        ThisCondensed = Replace(CONDENSED, " ", "", 1, -1, 0)
        If ComboON Then
            ComboSufix = "(" & CURRENTCOURSE & ")"
            ThisCondensed &= "(" & CURRENTCOURSE & ")"
        Else
            ComboSufix = ""
        End If
        CondensedRoot = Strings.Left(ThisCondensed, Len(ThisCondensed) - 4) 'expects the bare team number and 4 bytes of letters. Crashes when owt else. 
        Dim I As Integer
        Dim T As String
        Dim TST As String
        Dim TagScoreID As Integer
        Dim TAGON As Boolean
        ' Team matching uses the text before the first underscore. With no underscore after
        ' position 1, nothing is searched and the outputs reset above stay empty.
        TagScoreID = InStr(1, ThisCondensed, "_", 0)
        If TagScoreID > 1 Then
            CondensedRoot = Strings.Left(ThisCondensed, TagScoreID - 1)
            For I = 1 To UBound(ScoredTagsDirList)
                TAGON = False
                TST = Strings.Left(ScoredTagsDirList(I), TagScoreID)
                If Strings.Left(TST, TagScoreID) = CondensedRoot & "_" Then
                    ' The tag being scored is skipped, because its own entry equals ThisCondensed
                    ' plus the comma.
                    If ScoredTagsDirList(I) = ThisCondensed & "," Then
                        Continue For
                    Else
                        If ComboON Then
                            T = ScoredTagsDirList(I)
                            If Right(T, 1) = "," Then
                                T = Strings.Left(T, Len(T) - 1)
                            End If
                            ' In combo mode, only entries ending in this course's bracketed
                            ' suffix, once the trailing comma is removed, are added; SearchList
                            ' keeps their indices as comma-separated text, taken one at a time at
                            ' GET2NEXT.
                            If Right(T, Len(ComboSufix)) = ComboSufix Then
                                SearchList &= I & ","
                            End If
                        Else
                            SearchList &= I & ","
                        End If
                    End If
                End If
            Next
' Takes the next index off SearchList; an empty field ends the search.
GET2NEXT:
            CURRENT_LINE = SearchList
            StripToComma()
            SearchList = CURRENT_LINE
            If BYTE0 = "" Then
                GoTo GetOutFromHere
            Else
                CURRENT_LINE = ScoredTagsDirList(Val(BYTE0)) 'get next search index
                ReturnedCompoundLine = CURRENT_LINE 'CURRENT_LINE is the complete .txt record for this ScoredTags file.
                StripToComma()
                OtherTagsInThisTeam &= BYTE0 & ","
                If Not BYTE0 = "" Then
                    TST = BYTE0 'add the ScoredTAgID from the search index to the caller's searchlist. 
                    ReDim ScoreForStorage(0)
                    ' StoreThisScore reads the tag ID from the path in ScoreForStorage(0). When
                    ' the file exists, the loaded lines from index 1 on are copied after the path;
                    ' otherwise only the path is passed.
                    ScoreForStorage(0) = PARENTPATH & "\ScoredTags\" & TST & ".txt"
                    Dim TagHasArrived As Boolean = My.Computer.FileSystem.FileExists(ScoreForStorage(0))
                    If TagHasArrived Then
                        BYTE7 = BYTE0
                        LoadScoredTag2RAM()
                        ReDim ScoreForStorage(UBound(ScoredRamLines))
                        ScoreForStorage(0) = PARENTPATH & "\ScoredTags\" & TST & ".txt"
                        For I = 1 To UBound(ScoredRamLines)
                            ScoreForStorage(I) = ScoredRamLines(I)
                        Next
                    End If
                    StoreThisScore()
                End If
                If Not ReturnedCompoundLine = "" Then
                    ReDim Preserve TeamCompoundLines(UBound(TeamCompoundLines) + 1)
                    TeamCompoundLines(UBound(TeamCompoundLines)) = ReturnedCompoundLine 'note - this is at the start of the compound line.
                End If
                CURRENT_LINE = ReturnedCompoundLine
                Dim POINT As Integer, PunchCodeFound As Boolean, K As Integer
                Do
                    ' Each pass finds the next AddedPunch text, ignoring case, and cuts the line
                    ' there. It takes everything up to the following comma as the token and keeps
                    ' the rest for the next pass. The comma search starts at position 10, the
                    ' length of AddedPunch, so the token is that word plus whatever follows it.
                    POINT = InStr(1, CURRENT_LINE, "AddedPunch", CompareMethod.Text)
                    If POINT = 0 Then GoTo GET2NEXT
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - POINT + 1) 'strip out earlier portion
                    POINT = InStr(10, CURRENT_LINE, ",", CompareMethod.Text)
                    BYTE0 = Strings.Left(CURRENT_LINE, POINT - 1)
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - POINT)
                    PunchCodeFound = False
                    ' Tokens already present are skipped, so each appears once in PunchesAdded;
                    ' slot 0 is not compared.
                    If UBound(PunchesAdded) > 0 Then
                        For K = 1 To UBound(PunchesAdded)
                            If PunchesAdded(K) = BYTE0 Then
                                PunchCodeFound = True : Exit For
                            End If
                        Next
                    End If
                    If PunchCodeFound Then Continue Do
                    ReDim Preserve PunchesAdded(UBound(PunchesAdded) + 1)
                    PunchesAdded(UBound(PunchesAdded)) = BYTE0
                Loop
            End If
GetOutFromHere:
            SUBMESSAGE = "ReadTags.GetTeamCommonPunches"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds ScoredTagsDirList from the files in the ScoredTags folder. Slot 0 is left empty,
    ''' and each entry is the file name without its folder or last four characters, followed by a
    ''' comma, the form that StoreThisScore and GetTeamCommonPunches compare against. A missing
    ''' folder leaves only slot 0.
    ''' </summary>
    Private Sub ListScoredDirectory()
        If ERRORTRAP Then On Error Resume Next
        ReDim ScoredTagsDirList(0)
        DIRNAME = "ScoredTags"
        DoesDirectoryExist()
        If Not DIREXISTS Then Exit Sub
        Dim TDIR As String = PARENTPATH & "\ScoredTags"
        Dim WORK2 As String
        Dim I As Integer
        For Each WORK As String In System.IO.Directory.GetFiles(TDIR)
            WORK2 = WORK
            I = InStrRev(WORK, "\")
            WORK2 = Right(WORK, Len(WORK) - I)
            WORK2 = Strings.Left(WORK2, Len(WORK2) - 4)
            ReDim Preserve ScoredTagsDirList(UBound(ScoredTagsDirList) + 1)
            ScoredTagsDirList(UBound(ScoredTagsDirList)) = WORK2 & ","
        Next
        SUBMESSAGE = "ReadTags.ListScoredDirectory"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Takes the tag ID from the path in ScoreForStorage(0), makes sure ScoredTagsDirList holds it,
    ''' and sets ScoredTagsIndex to its position before MakeScoredTagLine runs. Example: a path
    ''' ending in \ScoredTags\12_ABCD.txt gives "12_ABCD,", which is appended if it is not already
    ''' listed.
    ''' </summary>
    Private Sub StoreThisScore()
        '(ScoredTagsDirList,ScoreForStorage())
        'ScoreForStorage(0) must contain the file name
        If ERRORTRAP Then On Error Resume Next
        'caller must provide the scored tag, including ID and score for storage.
        Dim ScoreHolderID As String = ScoreForStorage(0)
        Dim J As Integer
        J = InStrRev(ScoreForStorage(0), "\")
        ScoreHolderID = Right(ScoreHolderID, Len(ScoreHolderID) - J)
        ScoreHolderID = Strings.Left(ScoreHolderID, Len(ScoreHolderID) - 4) & ","
        ' An empty list gets this ID as its only entry, which the search below then finds at 1.
        If UBound(ScoredTagsDirList) = 0 Then ' probably not initiated. 
            ReDim ScoredTagsDirList(1)
            ScoredTagsDirList(1) = ScoreHolderID
        End If
        Dim TAGALREADYSCORED As Integer = 0
        For J = 1 To UBound(ScoredTagsDirList)
            If ScoredTagsDirList(J) = ScoreHolderID Then
                TAGALREADYSCORED = J
                Exit For
            End If
        Next
        If TAGALREADYSCORED = 0 Then 'old data and new competitor
            ReDim Preserve ScoredTagsDirList(UBound(ScoredTagsDirList) + 1)
            ScoredTagsDirList(UBound(ScoredTagsDirList)) = ScoreHolderID
            TAGALREADYSCORED = UBound(ScoredTagsDirList)
        End If
        ScoredTagsIndex = TAGALREADYSCORED
        MakeScoredTagLine()
        SUBMESSAGE = "ReadTags.StoreThisScore"
        If Err.Number Then ADDtoLOG()
    End Sub
End Class
