' Two routines on this window restore a tag's saved manual scoring decisions and score its raw
' punch lines. ReadScoredHistory finds the saved scored file for the current tag in the course
' folder. It first tries the condensed name, then that name with its first space removed. It
' replays recognised and manual finish times, added punches, brief line, manual adjustment and
' withdrawal into shared globals, and shows Command1 whenever such a change is found.
' ScoreRawTagFile copies raw TAGFILE lines into TAGLINES up to an END line, scoring each punch
' line and warning about missing FINISH or BRIEF punches. Both routines share globals such as
' CURRENT_LINE, STRIPPEDSTRING, BYTE0 and Brief_OverRide; once Brief_OverRide is true,
' ScoreRawTagFile leaves the scroll position and the brief warning alone.
Partial Public Class ReadTags
    Inherits System.Windows.Window


    Private Sub ReadScoredHistory()
        '------------------------------------------------------------------------------
        'List contents of SCORED directory for the course
        '------------------------------------------------------------------------------
        If ERRORTRAP Then On Error Resume Next
        ' Resetting TagFileID to one empty slot lets ScoreRawTagFile append punch IDs from index
        ' 1.
        ReDim TagFileID(0)
        Dim p As Integer
        Dim k As Integer
        Dim ManualBriefLineFromSave As Integer = 0
        Command1.Visibility = Windows.Visibility.Hidden
        '-------------------------------------------------------------------------
        '- Create new directory if it does not exist
        '--------------------------------------------------------------------------
        DIRNAME = "ScoredTags"
        ' DoesDirectoryExist is called with DIRNAME set, and its DIREXISTS result decides whether
        ' the folder is created.
        DoesDirectoryExist()
        If Not DIREXISTS Then
            DUMMYLINE = PARENTPATH & "\ScoredTags"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If
        DIRNAME = "Course " & CURRENTCOURSE
        DoesDirectoryExist()
        If Not DIREXISTS Then
            DUMMYLINE = PARENTPATH & "\Course " & CURRENTCOURSE
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
            ' A course folder created just now cannot hold a scored file, so there is nothing to
            ' replay.
            Exit Sub
        End If

        WRITEFILENUMBER = FreeFile()
        THISFILENAME = "Course " & CURRENTCOURSE & "\" & CONDENSED & ".txt"
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        'as variable stripped to for condensed file search beween noon and midnight
        Dim as1, record As String
        Dim DisqualMinutesValue As Double = CDbl(DisqualMinutes)
        ' Default finish is the course finish plus the disqualification minutes, e.g. 12:00 plus
        ' 30 gives 12:30. It is replaced by "0:00:00" once a saved file is found.
        RecognisedFinish = DateAdd(DateInterval.Minute, DisqualMinutesValue, CourseFinishTime)

        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then FILEOPENED = True
        If Not FILEOPENED Then
            ' Fallback name drops only the first space, e.g. "AB 12" is looked up as "AB12".
            p = InStr(1, CONDENSED, " ", CompareMethod.Text)
            If p <> 0 Then
                as1 = Strings.Left(CONDENSED, p - 1) & Right(CONDENSED, Len(CONDENSED) - p)
                THISFILENAME = "Course " & CURRENTCOURSE & "\" & as1 & ".txt"
                FILEOPENED = False
                If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then FILEOPENED = True
            End If
        End If
        KILLNOFILEMESSAGE = False

        If FILEOPENED Then
            ' LoadCourseTag2Ram fills ScoredRamLines; the loop reads it from index 1.
            LoadCourseTag2Ram()
            RecognisedFinish = "0:00:00"
            For ScoredLine As Integer = 1 To UBound(ScoredRamLines)
                CURRENT_LINE = ScoredRamLines(ScoredLine)
                TabDelimitedText()

                If InStr(STRIPPEDSTRING, "Recognised finish") <> 0 Then
                    ' The first 23 characters are dropped, and only text that parses as a date
                    ' replaces RecognisedFinish.
                    record = Right(STRIPPEDSTRING, Len(STRIPPEDSTRING) - 23)
                    If IsDate(record) Then RecognisedFinish = record
                End If
                ' Both this marker and the recognised finish marker write RecognisedFinish, so
                ' whichever appears later in the file wins.
                If Strings.Left(STRIPPEDSTRING, 19) = "Manual finish time " Then
                    Command1.Visibility = Windows.Visibility.Visible
                    Dim MID As String
                    MID = Right(STRIPPEDSTRING, Len(STRIPPEDSTRING) - 19)
                    If IsDate(MID) Then
                        MANUALFINISHTIME = CDate(MID)
                        RecognisedFinish = MANUALFINISHTIME
                        MANUALFINISHTIMESTRING = NZtoAussie(MANUALFINISHTIME)
                    Else
                        MANUALFINISHTIMESTRING = ""
                    End If
                End If
                p = InStr(1, CURRENT_LINE, "AddedPunch", vbTextCompare)
                If p > 0 Then
                    Command1.Visibility = Windows.Visibility.Visible
                    record = CURRENT_LINE
                    If UBound(PunchesAdded) > 0 Then
                        ' Skipping p+9 characters drops the 10-letter marker, so the first tab
                        ' field after it goes to BYTE2. Each stored entry is trimmed the same way
                        ' and compared. A match blanks CURRENT_LINE so the same punch is not
                        ' stored twice. With PunchesAdded still at UBound 0, the line is always
                        ' stored.
                        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - p - 9)
                        GetTabDelimitedText()
                        BYTE2 = BYTE0
                        For k = 1 To UBound(PunchesAdded)
                            CURRENT_LINE = PunchesAdded(k)
                            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 10)
                            GetTabDelimitedText()
                            CURRENT_LINE = record
                            If BYTE0 = BYTE2 Then
                                CURRENT_LINE = ""
                                Exit For
                            End If
                        Next
                    End If

                    If CURRENT_LINE <> "" Then
                        ReDim Preserve PunchesAdded(UBound(PunchesAdded) + 1)
                        PunchesAdded(UBound(PunchesAdded)) = (CURRENT_LINE)
                    End If
                    ' The original line is restored so the BRIEF and adjustment checks below see
                    ' it unchanged.
                    CURRENT_LINE = record
                End If


                If Strings.Left(CURRENT_LINE, 7) = "NoBRIEF" Then
                    Command1.Visibility = Windows.Visibility.Visible
                    BriefBypass = True
                    ManualBriefLine = 1
                    LastBriefLine = ManualBriefLine
                End If

                If Strings.Left(CURRENT_LINE, 12) = "Manual BRIEF" Then
                    p = InStr(1, CURRENT_LINE, "line ", vbTextCompare)
                    If p > 0 Then
                        as1 = Right(CURRENT_LINE, Len(CURRENT_LINE) - p - 4)
                        SavedBriefLine = CInt(Val(as1)) + 1
                        If Not Brief_OverRide Then
                            ManualBriefLine = CInt(Val(as1)) + 1
                            LastBriefLine = ManualBriefLine
                            ManualBriefLineFromSave = ScoredLine
                        End If
                    End If
                    Command1.Visibility = Windows.Visibility.Visible
                End If
                ' STRIPPEDSTRING is kept in as1 before TabDelimitedText runs again. If the new
                ' STRIPPEDSTRING is the adjustment label, the kept text becomes the adjustment
                ' unless it is "  Nil".
                as1 = STRIPPEDSTRING
                TabDelimitedText()
                If STRIPPEDSTRING = "Manual adjustment." Then
                    If as1 <> "  Nil" Then
                        ManualScoreText = as1
                        ' Any adjustment containing IGNORE in any letter case is reduced to
                        ' "Ignored".
                        If InStr(1, UCase(ManualScoreText), "IGNORE", Microsoft.VisualBasic.CompareMethod.Text) <> 0 Then ManualScoreText = "Ignored"
                        Text6.Text = ManualScoreText
                        Command1.Visibility = Windows.Visibility.Visible
                    End If
                End If
                If Right(as1, 10) = "Withdrawn." Then
                    ManualScoreText = "Withdrawn."
                    WithDrawn = True
                    Command1.Visibility = Windows.Visibility.Visible
                End If
            Next


            If Not Brief_OverRide Then
                If ManualBriefLineFromSave > 0 Then
                    If ManualBriefLineFromSave - 6 < ManualBriefLine Then
                        Vscroll1.Value = ManualBriefLine - 1
                    Else
                        Vscroll1.Value = ManualBriefLine - 1
                    End If
                    Brief_OverRide = True
                End If
            End If
        End If

        SUBMESSAGE = "ReadTags.ReadScoredHistory"

        ' On Error Resume Next keeps any error in Err, so it is logged once here.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub ScoreRawTagFile()
        '------------------------------------------------------------------------------
        'Transfer a Tag File to a ram file, examining each one and computing a score.
        '================================================================================
        If ERRORTRAP Then On Error Resume Next
        ' Static keeps the last tag name across calls, so each splash warning plays only once per
        ' tag.
        Static LastTagScoreRead As String = ""
        Dim LAP As Integer
        Dim PA As Integer
        Dim LP As Integer
        Dim STP As String

        ' NEWFILE means the raw file was not found, so there is nothing to score.
        If NEWFILE Then
            MESSAGEACTIVE = True
            MsgBox("Raw Tag File " & CONDENSED & " not found.")
            Exit Sub
        End If
        NoBriefLineFound = False
        BriefNotFound = True
        NoFinishPunchFound = False
        AfterFinishPunches = ""
        ' This tag's lines begin at the current end of TAGLINES. In combo mode they begin four
        ' lines past the previous tag's end.
        FirstTagPrintLine = UBound(TAGLINES)
        FirstTagScoreLine = UBound(TAGLINES)
        If ComboON Then
            FirstTagPrintLine = LastTagEndLine + 4
        End If
        '((((((  Trap for case of only form in a file starting with a punch but blank relative line)))))
        PA = 0
        LAP = UBound(TAGFILE)
        If ComboON Then
            If ComboCount > 1 Then
                LAP = ComboTagEndLine
            Else
                LAP = ComboTagEndLine
                For LP = 2 To LAP
                    If Strings.Left(EDITTAGLINES(LP), 6) = "Insert" Then
                        PA = PA + 1
                    End If
                Next
                If Strings.Left(EDITTAGLINES(LP), 6) = "Insert" Then
                    PA = PA + 1
                End If
                If LinesEdited Then
                    LAP = LAP + PA
                End If
            End If
        Else
            ComboTagEndLine = UBound(TAGFILE)
        End If

        '((((((  Trap for case of only form in a file starting with a punch but blank relative line)))))
        If LAP < 2 Then Exit Sub
        If MnuAllBrief.IsChecked Then
            NoBrief = False
        End If
        PA = 0
        FailedClockCount = 0
        FailedClockFlag = False
        ' Lines starting with a space are punches: each is scored and logged in TagFileID with its
        ' LinePunchID. Every line is copied to TAGLINES, whose last slot is always left empty for
        ' the next line.
        For RawNumber = 2 To LAP

            LINECONTENTS = TAGFILE(RawNumber)
            If Strings.Left(LINECONTENTS, 1) = " " Then
                ScoreRawTagLine()
                ReDim Preserve TagFileID(UBound(TagFileID) + 1)
                TagFileID(UBound(TagFileID)) = LinePunchID & " " & LINECONTENTS
            End If
            TAGLINES(UBound(TAGLINES)) = LINECONTENTS
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            If Strings.Left(LINECONTENTS, 3) = "END" Then Exit For
        Next RawNumber
        ' This guarantees TAGLINES always ends with an END line before its empty slot.
        If Strings.Left(LINECONTENTS, 3) <> "END" Then
            TAGLINES(UBound(TAGLINES)) = "END"
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        End If

        LAP = UBound(TAGFILE) - FirstTagPrintLine - FailedClockCount
        ' A short tag with more than five failed clock readings is flagged as a clock failure.
        If LAP < 3 And FailedClockCount > 5 Then FailedClockFlag = True
        If UCase(ThisCourse) <> "SETTER" Then

            ' Index UBound-1 holds END and UBound the empty slot, so UBound-2 is the last line
            ' before END.
            CURRENT_LINE = TAGLINES(UBound(TAGLINES) - 2)

            If Not Check2.IsChecked And InStr(CURRENT_LINE, "FINISH") = 0 And Not ScrollRescoring Then
                ' Two StripToTab calls leave in BYTE0 the value named as the punch in the warning.
                StripToTab()
                StripToTab()
                STP = "WARNING - - - Tag " & CONDENSED & vbCrLf & "The last punch used is not a FINISH Punch." & vbCrLf & vbCrLf & "Check the status of Punch " & BYTE0 & "." & vbCrLf & vbCrLf
                If CONDENSED <> LastTagScoreRead Then
                    SPLASH(5000, "ringin", STP)
                End If
            End If
            If Not Check2.IsChecked And BriefNotFound And Not ScrollRescoring And Not Brief_OverRide Then
                STP = "BRIEF Punch Not used. To Set a BRIEF line, click the" & vbCrLf & """BRIEF from line"" button And use the arrows, Then SAVE."
                If CONDENSED <> LastTagScoreRead Then
                    SPLASH(1000, "Defsound", STP)
                End If
            End If
        End If

        LastTagScoreRead = CONDENSED

        If Not Brief_OverRide Then
            Vscroll1.Value = FirstTagPrintLine - 3
        End If
        ' The warning is appended to the END line at UBound-1.
        If NoFinishPunchFound Then TAGLINES(UBound(TAGLINES) - 1) = TAGLINES(UBound(TAGLINES) - 1) & vbTab & vbTab & vbTab & vbTab & vbTab & "(WARNING - No FINISH Punch found.)"

        SUBMESSAGE = "ReadTags.ScoreRawTagFile"

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
