' Scores one raw tag line and rewrites LINECONTENTS as a tab-separated display line. The raw line
' is split into punch ID, day count and clock time, and the ID is looked up in PUNCHRAMFILE to get
' a label, a score and a status. The score then passes through group-punch, reuse, day-rollover,
' correction, BRIEF, START, FINISH, DEPART and course-closure rules. The routine reads and changes
' shared form-level state such as QUERYPUNCH, NoBrief, LastBriefLine, FinishScore,
' AfterFinishScore, DEPARTTIME, LastScoredTime and TAGLINES, so it must be called once per tag
' line, in order, with RawNumber and LINECONTENTS set beforehand. Scores stay provisional, marked
' "na" and summed in AfterFinishScore, until a FINISH punch or the manual finish time banks them
' into FinishScore.
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Forms

Partial Public Class ReadTags
    Inherits Window

    'Read tags file and score teams. Includes functions for writing tag file with team scores appended,
    'extracting all punches records and extracting individual team punches records.

    '#############################################################################
    '###################SCORE TAGS SECTION STARTS HERE ###########################
    '#############################################################################


    Private Sub ScoreRawTagLine()
        'must set LINECONTENTS to data before calling

        If ERRORTRAP Then On Error Resume Next
        'split the raw tag line into line variables
        CURRENT_LINE = LINECONTENTS
        ' GetDelimitedText takes the next field from CURRENT_LINE into BYTE0, so the three calls
        ' below read ID, day count and clock time in that order.
        GetDelimitedText()
        ' The ID is forced to exactly three characters: "7" becomes "AA7" and "1234" becomes
        ' "234", matching the three-character keys of PUNCHRAMFILE, GroupPunches and
        ' PUNCHCORRECTIONS.
        Dim ThisPunchID As String = Right("AAA" + BYTE0, 3)
        LinePunchID = ThisPunchID
        GetDelimitedText()
        ' Despite its name, this field is used as a whole number of days from TAGREFERENCETIME
        ' when the punch time is built below.
        Dim TotalSeconds As String = BYTE0
        GetDelimitedText()
        Dim ScoreClockText As String = BYTE0 'dictionary time
        Dim ScoreClockFirstDigit As String = UCase(Microsoft.VisualBasic.Left(ScoreClockText, 1))
        ' A clock field whose first character is not a digit is replaced by midnight, so the
        ' DateDiff calls below always get a parseable time.
        If Not IsCharNumber(ScoreClockFirstDigit) Then ScoreClockText = "00:00:00" 'if dictionary time from punches is missing, tidy up time value

        'check for a punch record in punch file for this team punch
        'get punch value, course assigned to punch, punch score
        Dim ThePunchScore As String = ""
        ' Empty label or score means "not scorable" for the QUERYPUNCH check below, and the status
        ' stays empty unless the punch record gives one.
        Dim AssignedCourseID As String = ""
        PunchStatus = ""
        Dim ThisReason As String = ""
        Dim PunchDataFound As Boolean = False
        ' Only indices 1 to UBound-1 are searched. Each record is a three-character ID plus one
        ' separator, which is stripped before the tab fields are read.
        For I = 1 To UBound(PUNCHRAMFILE) - 1
            If Microsoft.VisualBasic.Left(PUNCHRAMFILE(I), 3) = ThisPunchID Then 'data for this punch has been found
                PunchDataFound = True
                CURRENT_LINE = PUNCHRAMFILE(I)
                CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
                ' Fields arrive in the order label, score, status. If a field runs out
                ' (STRINGSTRIPPED), the loop exits and the later fields stay empty.
                TabDelimitedText()
                If STRINGSTRIPPED Then Exit For
                ' Label and score are right-justified to five characters, e.g. "12" becomes "
                ' 12", so they line up in the output columns and compare consistently.
                If STRIPPEDSTRING <> "" Then ThePunchScore = Microsoft.VisualBasic.Right("     " + Trim(STRIPPEDSTRING), 5)
                TabDelimitedText()
                If STRINGSTRIPPED Then Exit For
                If STRIPPEDSTRING <> "" Then AssignedCourseID = Microsoft.VisualBasic.Right("     " + Trim(STRIPPEDSTRING), 5)
                TabDelimitedText()
                If STRINGSTRIPPED Then Exit For
                PunchStatus = STRIPPEDSTRING
                Exit For 'exit for loop
            End If
        Next

        ' A punch that is unknown, or lacks a label or score, is queued in QUERYPUNCH for the user
        ' to query, unless its ID is listed in IgnoredQueryPunch.
        If PunchDataFound = False Or AssignedCourseID = "" Or ThePunchScore = "" Then
            'Punches file doesn't have this punch or is set not to score the punch

            Dim LinePositionInQueryPunch As Integer = InStr(1, IgnoredQueryPunch, ThisPunchID + ",")
            If LinePositionInQueryPunch = 0 Then 'if not IGNOREd

                ' An existing entry is cut out from its ID up to and including its ",/"
                ' terminator. For example, removing AA1 from "AA1, 3,/AA2, 5,/" leaves "AA2, 5,/",
                ' so only the latest line for each ID is kept.
                LinePositionInQueryPunch = InStr(1, QUERYPUNCH, ThisPunchID + ",")
                If LinePositionInQueryPunch Then 'if already ?

                    'replace score from QUERYPUNCH string
                    Dim NextOnComma As Integer = InStr(LinePositionInQueryPunch, QUERYPUNCH, ",/")
                    Dim STARTSTRING As String = Microsoft.VisualBasic.Left(QUERYPUNCH, LinePositionInQueryPunch - 1)
                    Dim ENDSTRING As String = Microsoft.VisualBasic.Right(QUERYPUNCH, Len(QUERYPUNCH) - NextOnComma - 1)
                    QUERYPUNCH = STARTSTRING + ENDSTRING

                End If

                'add this punch to query
                QUERYPUNCH = QUERYPUNCH + ThisPunchID + "," + Str(RawNumber - 1)
                If ThePunchScore <> "" Then QUERYPUNCH = QUERYPUNCH + ",L=" + ThePunchScore
                If AssignedCourseID <> "" Then QUERYPUNCH = QUERYPUNCH + ",V=" + AssignedCourseID
                QUERYPUNCH = QUERYPUNCH + ",/" 'end of comment for this punch

            End If
        End If

        'look for a BRIEF punch value
        Dim IsBriefed As Boolean = False
        ' Spaces are removed so the label can be matched inside GroupPunches strings.
        Dim PunchLabel As String = Replace(ThePunchScore, " ", "")

        'check for group punch
        Dim GroupPunchLabel As Boolean = False
        Dim POS1 As Integer
        ' A group entry matches when it starts with ":ID;" and contains ";label,". The text after
        ' its first comma holds a target label, a tab, then the score to give.
        If UBound(GroupPunches) > 0 Then
            For J = 1 To UBound(GroupPunches)
                Dim THESTRING As String = GroupPunches(J)
                POS1 = InStr(1, THESTRING, ";" + PunchLabel + ",")
                If POS1 Then
                    If Microsoft.VisualBasic.Left(THESTRING, 5) = ":" + ThisPunchID + ";" Then
                        POS1 = InStr(2, THESTRING, ",")
                        Dim CHECKPUNCHCOMMA As String = Microsoft.VisualBasic.Right(THESTRING, Len(THESTRING) - POS1)
                        POS1 = InStr(1, CHECKPUNCHCOMMA, vbTab)
                        ' With no tab there is no score to copy, so the punch is scored zero and
                        ' the reason names the missing group punch.
                        If POS1 = 0 Then
                            AssignedCourseID = "0"
                            ThisReason = " Group Punch " + CHECKPUNCHCOMMA + " not found. Cannot score Punch " + PunchLabel + "."
                        Else
                            GroupPunchLabel = True
                            ' The score after the tab is right-justified to five characters. The
                            ' target label then replaces this punch's label, so reuse checks below
                            ' run against the grouped label.
                            AssignedCourseID = " " + Microsoft.VisualBasic.Right(CHECKPUNCHCOMMA, Len(CHECKPUNCHCOMMA) - POS1)
                            AssignedCourseID = Microsoft.VisualBasic.Right("     " + Trim(AssignedCourseID), 5)
                            CHECKPUNCHCOMMA = " " + Microsoft.VisualBasic.Left(CHECKPUNCHCOMMA, POS1 - 1)
                            ThisReason = Trim(CHECKPUNCHCOMMA) + " scored from grouped Punch " + PunchLabel
                        End If
                        ' Clearing the status makes a grouped punch score like an ordinary
                        ' control, even if its own record carried a status.
                        PunchStatus = ""
                        ThePunchScore = CHECKPUNCHCOMMA
                        ThePunchScore = Microsoft.VisualBasic.Right("     " + Trim(CHECKPUNCHCOMMA), 5)
                        Exit For
                    End If
                End If
            Next
        End If


        'setup start line for BRIEF detection
        Dim LastBriefDetectionLine As Integer = LastBriefLine
        ' In exclusive combo mode the reuse search covers the whole tag file, not just the lines
        ' since the last BRIEF.
        If ComboExclusive And ComboON Then LastBriefDetectionLine = 1

        'find last LAP line
        For K = UBound(TAGLINES) To LastBriefDetectionLine Step -1 'find last LAP value
            CURRENT_LINE = TAGLINES(K)
            TabDelimitedText()
            TabDelimitedText()
            TabDelimitedText()
            TabDelimitedText()
            TabDelimitedText()
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 4) = "LAP." Then
                LastBriefDetectionLine = K
                Exit For
            End If
        Next
        If UCase(ThisCourse) = "SETTER" Then LastBriefDetectionLine = 1 'don't allow BRIEF to work in setter tags file

        'search from that line onward for an earlier use of this punch
        For K = LastBriefDetectionLine To UBound(TAGLINES) Step 1
            ' PunchStatus does not change inside this loop, so TEST, FINISH, BRIEF and DEPART
            ' punches skip the reuse check entirely.
            If PunchStatus = "TEST" Or PunchStatus = "FINISH" Or PunchStatus = "BRIEF" Or PunchStatus = "DEPART" Then Exit For
            CURRENT_LINE = TAGLINES(K)
            TabDelimitedText()
            TabDelimitedText()
            If Trim(STRIPPEDSTRING) = Trim(ThePunchScore) Then
                TabDelimitedText() 'get punch start time
                If STRIPPEDSTRING <> "" Then 'if BRIEF punch value is found
                    AssignedCourseID = "" 'clear BRIEF course
                    If InStr(1, ThisReason, "Group", vbTextCompare) Then
                        ' A group reason is kept and extended rather than overwritten, so both
                        ' facts are shown.
                        ThisReason = ThisReason + " Punched on Line" + Str(K - 3)
                        Exit For
                    Else
                        ThisReason = "     Punched on Line" + Str(K - 3)
                        Exit For
                    End If
                Else
                    ' An earlier unscored use still blocks scoring in combo mode when it falls
                    ' before LastBriefLine; otherwise the punch keeps its score.
                    If K < LastBriefLine And ComboON Then
                        AssignedCourseID = ""
                        ThisReason = "     Punched on Line" + Str(K - 3)
                        Exit For
                    End If
                    Exit For
                End If
            End If
        Next

        'adjust for punch clock day rollover and check for punch before course start

        Dim SecondsEarly As Long = 0
        ' Seconds since midnight of the clock text, e.g. "01:02:03" gives 3723. TestTime places
        ' that on TAGREFERENCETIME.
        Dim TodayTotalSeconds As Integer = DateDiff("s", "00:00:00", ScoreClockText)
        Dim TestTime As Date = DateAdd(DateInterval.Second, TodayTotalSeconds, TAGREFERENCETIME)
        If Val(TotalSeconds) Then
            ' Day counts above 387 are shifted: 06:38:56 (23936 s) is added to the clock. Clock
            ' 20:00:00 gives 95936 s, which is one whole day (AddDays=1) plus 9536 s, shown as
            ' 02:38:56.
            If Val(TotalSeconds) > 387 Then
                Dim FirstPart As Long = DateDiff("s", "00:00:00", ScoreClockText)
                Dim SecondPart As Long = DateDiff("s", "00:00:00", "06:38:56")
                Dim TotalTime As Long = FirstPart + SecondPart
                Dim AddDays As Integer = Fix(TotalTime / 86400)
                'place adjusted time into TODAY read time
                'seconds
                TodayTotalSeconds = TotalTime Mod 86400
                Dim Hours As Integer = Fix(TodayTotalSeconds / 3600)
                TodayTotalSeconds = TodayTotalSeconds - Hours * 3600
                Dim Minutes As Integer = Fix(TodayTotalSeconds / 60)
                TodayTotalSeconds = TodayTotalSeconds - Minutes * 60
                'assemble clock time
                ScoreClockText = Microsoft.VisualBasic.Right("00" & Hours, 2) & ":" & Microsoft.VisualBasic.Right("00" & Minutes, 2) & ":" & Microsoft.VisualBasic.Right("00" & TodayTotalSeconds, 2)
                'advance all dates
                TotalSeconds = Str(Val(TotalSeconds) - 777 + AddDays)
                TodayTotalSeconds = 3600 * Hours + 60 * Minutes + TodayTotalSeconds
                'reset late date
                TestTime = DateAdd(DateInterval.Second, TodayTotalSeconds, TAGREFERENCETIME)
                ' A shifted punch before course start gets an "early" reason giving days early to
                ' three decimals, cut to five characters: 43200 s early shows "0.5   Days early.".
                SecondsEarly = DateDiff("s", CourseStartTime, TestTime) 'set delay of this punch
                If SecondsEarly < 0 And ThisReason = "" And Not NoBrief Then ThisReason = Microsoft.VisualBasic.Left(Format((-SecondsEarly) / 86400, "###0.###") + "     ", 5) + " Days early."
            End If
        End If

        'compute real time of punch
        Dim DaysFromReference As Integer
        ' Val truncates into an Integer day count. A zero or unparsed field leaves the punch on
        ' the reference date.
        DaysFromReference = Val(TotalSeconds)

        ' Punch time = TAGREFERENCETIME + days + seconds of day; e.g. 2 days and 3723 s gives
        ' reference +2 days 01:02:03.
        TIMEFROMPUNCH = DateAdd(DateInterval.Day, DaysFromReference, TAGREFERENCETIME)
        TIMEFROMPUNCH = DateAdd(DateInterval.Second, TodayTotalSeconds, TIMEFROMPUNCH)

        'adjust punch time if punch correction editing has been done
        If UBound(PUNCHCORRECTIONS) > 1 Then
            For n = 1 To UBound(PUNCHCORRECTIONS)
                ScoreClockFirstDigit = PUNCHCORRECTIONS(n)
                If Microsoft.VisualBasic.Left(ScoreClockFirstDigit, 3) = ThisPunchID Then
                    ScoreClockFirstDigit = Microsoft.VisualBasic.Right(ScoreClockFirstDigit, Len(ScoreClockFirstDigit) - 4)
                    Dim SecondsToRemove As Integer = Val(ScoreClockFirstDigit)
                    If UCase(PunchStatus) <> "FINISH" Then
                        TIMEFROMPUNCH = DateAdd(DateInterval.Second, SecondsToRemove, TIMEFROMPUNCH)
                    End If
                    Exit For
                End If
            Next
        End If

        ' From here ScoreClockText holds the full date and time of the punch, not just the clock
        ' reading.
        ScoreClockText = TIMEFROMPUNCH

        'check for missing BRIEF punch
        If NoBrief And IsDate(CourseStartTime) Then
            If PunchStatus <> "BRIEF" And Not (Brief_OverRide = True) Then
                If PunchStatus <> "TEST" And PunchStatus <> "START" Then
                    Dim SECONDSONCOURSE As Long
                    SECONDSONCOURSE = DateDiff("s", CourseStartTime, ScoreClockText)
                    If SECONDSONCOURSE >= MinutesToOnCourse * 60 Then
                        NoBrief = False
                    Else
                        If ThisReason = "" Or GroupPunchLabel Then
                            If BriefBypass Then
                                ThisReason = "Allowed without BRIEF Punch."
                            Else
                                ThisReason = "No BRIEF Punch. No score."
                                ' With the expanded view showing, the first missing-BRIEF line of
                                ' a non-repeating tag flags BriefNotFound and offers the
                                ' BRIEF-from-line option; NoBriefLineFound stops it recurring.
                                If Check2.IsChecked = False And EXPANDED Then
                                    Label13.Visibility = Visibility.Visible
                                    Label13.Text = "BRIEF from   line..."
                                    Check5 = True
                                    If NoBriefLineFound = False And RepeatingTag = False Then
                                        BriefNotFound = True
                                        NoBriefLineFound = True
                                    End If
                                End If
                                AssignedCourseID = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A manual BRIEF line applies only to the first leg of a combo course when combo is off,
        ' or to later legs; on combo leg 1 nothing is overridden.
        If ComboON = True And ComboCount = 1 Then
            'don't look for BRIEF on first leg
        Else
            If RemoveManual = True And ManualBriefLine = RawNumber Then Brief_OverRide = True 'adds in line after START
        End If

        '########################################FIRST TAG DONE PROCESSES################################################
        '################################################################################################################

        If Brief_OverRide Then
            ' At the manual BRIEF line, every course accumulator is reset as a real BRIEF would,
            ' discarding score and queries gathered so far.
            If RawNumber = ManualBriefLine Then 'if this is the manual brief line

                ThisReason = "Manual BRIEF accepted here."
                AfterFinishScore = 0
                FinishScore = 0
                NoBrief = False
                OnCourse = True
                ScoreFlag = False
                LastBriefLine = UBound(TAGLINES)
                QUERYPUNCH = ""
                LASTFINISH = DateAdd(DateInterval.Minute, Val(DisqualMinutes) + 1, CourseFinishTime)
                TIMEONCOURSE = 0
                DEPARTTIME = CourseStartTime
                NoFinishPunchFound = True
                LastScoredTime = CourseStartTime
                TimeAfterStart = CourseStartTime

                ' Printing and scoring restart after the current last stored line. Later combo
                ' legs start two lines further on.
                FirstTagPrintLine = UBound(TAGLINES)
                FirstTagScoreLine = UBound(TAGLINES)
                If ComboON = True And ComboCount > 1 Then 'this leg of a COMBO COURSE
                    If KillBeforeBrief Then FirstTagPrintLine = UBound(TAGLINES) + 2
                    FirstTagScoreLine = UBound(TAGLINES) + 2
                End If
                ScoreFlag = True
                FirstTagDone = True

                ' Every stored line from 4 to UBound-1 keeps its text from the first tab onward,
                ' with BYTE0 as left by TABCOUNT put before it. A line with no tab keeps its full
                ' text.
                TABPOS = 2
                For I = 4 To UBound(TAGLINES) - 1
                    CURRENT_LINE = TAGLINES(I)
                    TABCOUNT()
                    POS1 = InStr(1, CURRENT_LINE, vbTab)
                    CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - POS1 + 1)

                    Dim ThisLine As String = BYTE0 + CURRENT_LINE
                    TAGLINES(I) = ThisLine
                Next
            End If
        End If

        '#################################################

        'convert ENGLISH time to Aussie (for the Aust & NZ)
        ScoreClockText = NZtoAussie(ScoreClockText)

        ' Course closure falls DisqualMinutes plus one minute after CourseFinishTime. With finish
        ' 12:00 and 30 minutes, a punch at 12:31:01 gives -1 and is flagged, but keeps its score
        ' here.
        Dim TooLateTime As Date = DateAdd(DateInterval.Minute, Val(DisqualMinutes) + 1, CourseFinishTime)

        'see if punch is after course closure
        Dim MinutesLate As Long = DateDiff("s", TIMEFROMPUNCH, TooLateTime)
        If MinutesLate < 0 Then 'punch is beyond course disqualification
            If ThisReason = "" Then ThisReason = "After course closure."

        End If
        'see if score item can be scored
        ScoreFlag = True

        ' Compute punch score value
        PunchStatus = UCase(PunchStatus)

        '###############################TEST#######################################
        If PunchStatus = "TEST" Then
            AssignedCourseID = ""
            If ThisReason <> "Manual BRIEF accepted here." Then ThisReason = "     Test tag."
            ScoreFlag = False
        End If

        '#################LAP######################################################
        If PunchStatus = "LAP" Then
            If ThisReason <> "Manual BRIEF accepted here." Then ThisReason = "LAP. All punches re-usable."
            ScoreFlag = False
            AssignedCourseID = ""
        End If

        '###################BRIEF#################################################
        If PunchStatus = "BRIEF" Or (ComboON And RawNumber = LastTagEndLine And LinesEdited = False) Then

            IsBriefed = False
            Dim BriefTime As Long = 0
            If IsDate(CourseStartTime) And IsDate(ScoreClockText) Then BriefTime = DateDiff("s", CourseStartTime, ScoreClockText)
            ' A BRIEF three hours or more after course start is treated as accidental once
            ' briefed, and ignored instead of resetting the score.
            If BriefTime >= 10800 And Not NoBrief Then
                AssignedCourseID = ""
                If ThisReason = "" Then ThisReason = "Accidental BRIEF Punch ignored."
            Else
                ' For a combo leg-end line, enough time on course means the BRIEF is assumed; too
                ' little time means no BRIEF and no score.
                If PunchStatus = "" And BriefTime >= MinutesToOnCourse * 60 And ThisReason = "" Then IsBriefed = True
                If PunchStatus = "" And BriefTime < MinutesToOnCourse * 60 And ThisReason = "" Then
                    AssignedCourseID = ""
                    ThisReason = "No BRIEF Punch. No score."
                    NoBrief = True
                End If
                ' A leg-end line that already has a reason changes nothing further.
                If ThisReason <> "" And PunchStatus <> "BRIEF" Then
                    a1 = 1
                Else
                    ' Without a manual override, a BRIEF resets all scores, times and queries.
                    ' LastBriefLine becomes the current end, or the line after the previous leg
                    ' end, which starts the next reuse window.
                    If Brief_OverRide = False Then
                        AfterFinishScore = 0
                        FinishScore = 0
                        If IsBriefed = False Then AssignedCourseID = ""
                        If IsBriefed = False Then ThisReason = "BRIEFING. Score reset."
                        If IsBriefed = True Then ThisReason = "BRIEF assumed. Score reset."
                        BriefNotFound = False
                        NoBrief = False
                        OnCourse = True
                        ScoreFlag = False
                        QUERYPUNCH = ""
                        LastBriefLine = UBound(TAGLINES)
                        If LastTagEndLine > 0 Then
                            LastBriefLine = LastTagEndLine + 1
                        End If

                        LASTFINISH = DateAdd(DateInterval.Minute, Val(DisqualMinutes) + 1, CourseFinishTime)
                        TIMEONCOURSE = 0
                        DEPARTTIME = CourseStartTime
                        NoFinishPunchFound = True
                        LastScoredTime = CourseStartTime
                        TimeAfterStart = CourseStartTime
                        If ComboON = False Then
                            If KillBeforeBrief Then FirstTagPrintLine = UBound(TAGLINES)
                            FirstTagScoreLine = UBound(TAGLINES)
                        End If
                        If LastTagEndLine > 0 Then
                            ' When the previous leg ended before the current print start, printing
                            ' and scoring move back to four lines after that leg end.
                            If LastTagEndLine < FirstTagPrintLine Then
                                FirstTagPrintLine = LastTagEndLine + 4
                                FirstTagScoreLine = LastTagEndLine + 4
                            End If
                        End If
                    Else
                        AssignedCourseID = ""
                        If ThisReason = "" Then ThisReason = "BRIEF Punch ignored."
                    End If
                End If
            End If
        End If
        '##########################################################################

        'check if no BRIEF line is found
        IsBriefed = False
        If UCase(ThisCourse) = "SETTER" Then FirstTagPrintLine = 4
        '\\\\\\\\\\\\\\\START\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\
        If PunchStatus = "START" Then
            ' Once a manual BRIEF applies, later START punches are ignored and the manual line's
            ' START is shown as replaced.
            If Brief_OverRide = True And RawNumber >= ManualBriefLine Then
                AssignedCourseID = ""
                If RawNumber > ManualBriefLine Then
                    ThisReason = "START Punch ignored."
                Else
                    ThisReason = "BRIEF replaces START."
                End If
            Else
                AfterFinishScore = 0
                FinishScore = 0
                AssignedCourseID = ""
                If ThisReason <> "Manual BRIEF accepted here." Then ThisReason = "START TIME. Score reset."
                BriefNotFound = False
                TIMEONCOURSE = 0
                ' Time on course starts from the START punch only if it is not before course
                ' start; an early START keeps the course start as departure.
                Dim SecondsToStart As Long = DateDiff("s", CourseStartTime, TIMEFROMPUNCH)
                If SecondsToStart >= 0 Then
                    DEPARTTIME = TIMEFROMPUNCH
                    LastScoredTime = TIMEFROMPUNCH
                End If

                NoBrief = False

                OnCourse = True
                ScoreFlag = False

            End If
        End If

        '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\
        If PunchStatus = "FINISH" Then

            'check if in a RE-BRIEF situation
            If Brief_OverRide = True And RawNumber = ManualBriefLine Then
                ' A FINISH on the manual BRIEF line itself only reports that the BRIEF replaces
                ' it.
                AssignedCourseID = ""
                If RawNumber > ManualBriefLine Then
                    ThisReason = "FINISH Punch ignored."
                Else
                    ThisReason = "BRIEF replaces FINISH."
                End If
            Else
                AssignedCourseID = ""

                'check if punch time is after the manual finish time
                'if punch finish and before manual, ignore punch and continue with original time
                Dim SecondsDifference As String = DateDiff(DateInterval.Second, MANUALFINISHTIME, TIMEFROMPUNCH)
                ' The DateDiff result is held as text, so a leading "-" means the punch came
                ' before the manual finish time. A FINISH at or after a set manual finish is
                ' ignored.
                If MANUALFINISHTIMESTRING <> "" And Microsoft.VisualBasic.Left(SecondsDifference, 1) <> "-" Then
                    ThisReason = "FINISH TIME IGNORED."
                Else
                    If ThisReason <> "Manual BRIEF accepted here." Then ThisReason = "FINISH TIME."
                    ' Time from departure to this finish is added to TIMEONCOURSE. DEPARTTIME is
                    ' then set to the finish time, which lets a later DEPART recognise a
                    ' post-finish departure.
                    LASTFINISH = ScoreClockText

                    If DEPARTTIME <> "" And TIMEFROMPUNCH <> "" Then TIMEONCOURSE = TIMEONCOURSE + DateDiff("s", DEPARTTIME, TIMEFROMPUNCH)

                    DEPARTTIME = LASTFINISH

                    'if there are accumulated punches after finish...
                    FinishScore = FinishScore + AfterFinishScore

                    ' Pending scores are banked, and one "na"+tab marker per stored line is
                    ' removed so banked lines show as scored. After a manual BRIEF, cleaning
                    ' starts two lines past it.
                    If AfterFinishScore Then
                        'remove 'na' markers from earlier tag lines
                        Dim ThisEndLine As Integer = 4
                        If Brief_OverRide = True Then ThisEndLine = ManualBriefLine + 2
                        For n = ThisEndLine To UBound(TAGLINES) - 1 'last actual tag line
                            Dim ThisString As String = TAGLINES(n)
                            ThisString = Replace(ThisString, "na" + vbTab, vbTab, 1, 1)
                            TAGLINES(n) = ThisString
                        Next
                    End If
                    AfterFinishScore = 0 'reset post-finish in all cases
                    ' With ApplyLimit, a finish ends the time on course.
                    If ApplyLimit = True Then OnCourse = False
                    ScoreFlag = True
                    NoFinishPunchFound = False
                End If
            End If
        End If

        '============================================================
        If PunchStatus = "DEPART" Then
            OnCourse = True
            AssignedCourseID = ""
            If ThisReason <> "Manual BRIEF accepted here." Then ThisReason = "DEPARTURE TIME."
            ' A DEPART right after a FINISH starts a new timed period. With ApplyLimit, any score
            ' gathered since the last finish is also cancelled.
            If DEPARTTIME = LASTFINISH Then
                DEPARTTIME = TIMEFROMPUNCH
            End If
            If ApplyLimit = True Then
                DEPARTTIME = TIMEFROMPUNCH
                If AfterFinishScore Then
                    ThisReason = "DEPARTURE TIME. Intervening score of " & AfterFinishScore & " Cancelled."
                    AfterFinishScore = 0
                End If
            End If


            ScoreFlag = True
        End If
        '===============================================================

        If PunchStatus = "*" Then
            ' Compulsory controls are recorded without adding score.
            AssignedCourseID = ""
            ThisReason = "COMPULSORY"
        End If

        ' Val of a right-justified score such as "   10" adds 10 to the pending total. An empty
        ' score adds 0.
        AfterFinishScore = AfterFinishScore + Val(AssignedCourseID)

        ' The "na" suffix marks the score as provisional. It sits just before the tab that follows
        ' the score column, which is what the "na"+tab replacements strip once the score is
        ' banked.
        If AssignedCourseID <> "" Then AssignedCourseID = AssignedCourseID + "na" 'do later in the last line of stripped tag file

        ' Each punch is logged as label, tab, score and comma; the list is cleared at the end when
        ' nothing is pending.
        AfterFinishPunches = AfterFinishPunches + Replace(ThePunchScore, " ", "") + vbTab + Replace(AssignedCourseID, " ", "") + ","

        'if this punch time is before the MANUAL FINISH TIME, ignore scores
        'but updated information has been extracted above
        Dim TimeDifferenceBeforeFinish As String = DateDiff(DateInterval.Second, MANUALFINISHTIME, TIMEFROMPUNCH)
        ' A punch before the manual finish time banks all pending score at once, unless it is
        ' early and a manual finish time is set. Its own "na" is then dropped because it is
        ' already counted.
        If Microsoft.VisualBasic.Left(TimeDifferenceBeforeFinish, 1) = "-" Then 'this time is before FINISH TIME
            If SecondsEarly >= 0 Or MANUALFINISHTIMESTRING = "" Then
                FinishScore = FinishScore + AfterFinishScore 'add in accumulated punch score
                If AfterFinishScore Then
                    'remove 'na' markers from earlier tag lines
                    For n = 4 To UBound(TAGLINES) - 1 'last actual tag line
                        Dim ThisString As String = TAGLINES(n)
                        ThisString = Replace(ThisString, "na" + vbTab, vbTab, 1, 1)
                        TAGLINES(n) = ThisString
                    Next
                End If
                AfterFinishScore = 0 'reset accumulated score
                If Microsoft.VisualBasic.Right(AssignedCourseID, 2) = "na" Then 'remove 'na' for a FINISH punch before manual finish time
                    AssignedCourseID = Microsoft.VisualBasic.Left(AssignedCourseID, Len(AssignedCourseID) - 2)
                End If
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'CHECK FOR OUT OF ORDER AND nt-tagged PUNCHES*****REQUIRES SETUP
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        DURATIONSECONDS = -1
        ' DURATIONSECONDS stays -1 when either time is not a date, and is then handled like a
        ' negative split.
        Dim DurationFromStart As Long = 0

        If IsDate(LastScoredTime) And IsDate(TIMEFROMPUNCH) Then 'check if durations can be calculated
            DURATIONSECONDS = DateDiff("s", LastScoredTime, TIMEFROMPUNCH)
            'duration between punches in negative
            If IsDate(CourseStartTime) Then DurationFromStart = DateDiff("s", CourseStartTime, TIMEFROMPUNCH)
        End If

        Dim VisibleDurationText As String = "         " 'next line duration text
        ' Only a non-negative split advances LastScoredTime. Scoring lines show the split text
        ' right-justified to nine characters; other lines show blanks.
        If DURATIONSECONDS >= 0 Then 'catch case where the last punch is timed after this punch
            LastScoredTime = TIMEFROMPUNCH
            Seconds2DuratonText()
            If ScoreFlag = True Then VisibleDurationText = Microsoft.VisualBasic.Right("         " + StripLeadingSpaces(TIMEINTEXT), 9)
        Else
            If ScoreFlag = True Then
                ' A negative split before course start is blamed on the punch clock. Outside combo
                ' mode it is counted, and its label is added once to UnusualPunches.
                If DurationFromStart < 0 Then
                    If ThisReason = "" Then
                        ThisReason = "Punch clock failed."
                        If ComboON = False Then FailedClockCount = FailedClockCount + 1
                        BYTE2 = Trim(ThePunchScore)
                        If InStr(UnusualPunches, "," + BYTE2 + ",", CompareMethod.Text) = 0 Then UnusualPunches = UnusualPunches + BYTE2 + ","
                    End If
                Else
                    ' A negative split after course start still moves LastScoredTime, so the next
                    ' split is measured from this punch.
                    LastScoredTime = TIMEFROMPUNCH
                    If ThisReason = "" Then ThisReason = "Split time negative."
                End If
            End If
        End If

        Twelve2Twentyfour(ScoreClockText)

        ThePunchScore = Trim(ThePunchScore)

        'code ThePunchScore to ensure LEFT justification of alpha-numerics
        Dim TempThePunchScore As String = ThePunchScore
        Dim NumericPortion As String = ""
        Dim OtherPortion As String = ""
        Dim ThisCharacter As String = ""

        ' The label is split into digit and non-digit characters so it can be re-justified below.
        Do Until Len(TempThePunchScore) = 0
            ThisCharacter = Microsoft.VisualBasic.Left(TempThePunchScore, 1)
            TempThePunchScore = Microsoft.VisualBasic.Right(TempThePunchScore, Len(TempThePunchScore) - 1)

            If IsCharNumber(ThisCharacter) Then
                NumericPortion = NumericPortion + ThisCharacter
            Else
                OtherPortion = OtherPortion + ThisCharacter
            End If


        Loop


        Dim CheckFirstCharacter As String = Microsoft.VisualBasic.Left(ThePunchScore, 1)

        ' Examples: "31" becomes "  31 ", "1A2" becomes "  12A" (digits first, right-justified to
        ' five) and "A12" becomes " A12 " (letters first, four wide plus a trailing space).
        If OtherPortion = "" Then 'There are no alpha-chars
            ThePunchScore = Microsoft.VisualBasic.Right("    " + ThePunchScore, 4) + " "
        Else
            If IsCharNumber(CheckFirstCharacter) Then 'the first character is a number
                ThePunchScore = " " + ThePunchScore
                ThePunchScore = Microsoft.VisualBasic.Right("     " + NumericPortion + OtherPortion, 5)
            Else
                ThePunchScore = ThePunchScore + " "
                ThePunchScore = Microsoft.VisualBasic.Right("    " + OtherPortion + NumericPortion, 4) + " "
            End If
        End If


        ' Setter lines show line number, ID, label, an empty score column and MESSAGE4, with
        ' provisional markers removed.
        If UCase(ThisCourse) = "SETTER" Then

            AssignedCourseID = Replace(AssignedCourseID, "na", "")

            'new setup but 'na' added AT END OF next LINE rather than after punch value

            LINECONTENTS = " " + Microsoft.VisualBasic.Right("   " + Str(RawNumber - 1), 3) + vbTab + ThisPunchID + vbTab + ThePunchScore + vbTab + vbTab + MESSAGE4

        Else 'if not setter then organiser course punch tag file
            ' An empty label falls back to the punch ID. The line number is RawNumber-1 in three
            ' characters, e.g. RawNumber 8 gives "  7".
            If Trim(ThePunchScore) = "" Then ThePunchScore = ThisPunchID
            LINECONTENTS = " " + Microsoft.VisualBasic.Right("   " + Str(RawNumber - 1), 3) + vbTab + ThePunchScore + vbTab + AssignedCourseID + vbTab + MESSAGE4 + vbTab + VisibleDurationText + vbTab + ThisReason

        End If

        ' The post-finish punch list is kept only while score is pending.
        If AfterFinishScore = 0 Then AfterFinishPunches = ""

        SUBMESSAGE = "ReadTags.ScoreRawTagLine"
        ' Under ERRORTRAP, errors are skipped and any error raised in the routine is logged once
        ' at the end under this routine's name.
        If Err.Number Then ADDtoLOG()
    End Sub

End Class
