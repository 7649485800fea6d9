' Turns a read tag's raw score into the final score lines appended to TAGLINES, and sets the
' manual-score controls to match. IncludeAddedPunches adds the points of added punches to
' FinishScore. FindFinalScore reads FinishScore to work out the time penalty and NETSCORE.
' IncludeAndShowManualScore adds the manual entry to NETSCORE. Because each step reads what the
' step before it produced, they must run in that order. Every writer treats the last TAGLINES
' element as an open slot: it fills that slot, then grows the array by one. Each method can run
' under On Error Resume Next and logs any error under its own name.
Imports System.Drawing
Imports System.Printing

Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each added punch is either scored or reported as already scored, then override and bypass
    ''' notes are appended.
    ''' </summary>
    Private Sub IncludeAddedPunches()
        'include the scores for added punches
        If ERRORTRAP Then On Error Resume Next
        'first strip out the punches that have already been scored
        ReDim AlreadyScored(0)
        ReDim TeamAddedPunches(0)
        Dim K As Integer
        ' PunchesAdded is also read from index 1, so a count above 0 means at least one added
        ' punch.
        If UBound(PunchesAdded) > 0 Then
            'find the team start line
            Dim lenmessage As String = ""
            ' The added punches are only scored when written tag lines follow the first print line.
            If FirstTagPrintLine < UBound(TAGLINES) Then
            ' The first printed tag line marks where the search for earlier punches begins.
            lenmessage = TAGLINES(FirstTagPrintLine)
            For K = 1 To UBound(PunchesAdded)
                'find any similar punch earlier in the tag
                Dim found As Boolean = False
                Dim selectedline As Integer
                Dim FoundPunch As String = ""
                LocalScore = 0
                LINECONTENTS = PunchesAdded(K)
                ' The first 10 characters are skipped before the tab is found. For example,
                ' "0123456789A12" + tab + "40" has its tab at position 14, giving punch "A12" and
                ' score 40. With no tab the punch stays empty and the score 0.
                selectedline = InStr(10, LINECONTENTS, vbTab, CompareMethod.Text)
                If selectedline > 0 Then
                    FoundPunch = Strings.Left(LINECONTENTS, selectedline - 1)
                    FoundPunch = Right(FoundPunch, Len(FoundPunch) - 10)
                    FoundPunch = Trim(FoundPunch)
                    LocalScore = Val(Right(LINECONTENTS, Len(LINECONTENTS) - selectedline))
                End If
                If FoundPunch <> "" Then
                    ' Each entry is written as comma, punch, tab, score, comma.
                    ReDim Preserve TeamAddedPunches(UBound(TeamAddedPunches) + 1)
                    TeamAddedPunches(UBound(TeamAddedPunches)) = "," + FoundPunch + vbTab + CStr(LocalScore) + ","
                    Dim PrintScrollStartReached As Boolean = False
                    For I = FirstTagPrintLine To UBound(TAGLINES)
                        CURRENT_LINE = TAGLINES(I)
                        BYTE8 = UCase(CURRENT_LINE)
                        ' lenmessage is the line at FirstTagPrintLine, so scoring starts on the
                        ' first pass unless that line is empty, in which case nothing is ever
                        ' matched.
                        If CURRENT_LINE = lenmessage And lenmessage <> "" Then
                            PrintScrollStartReached = True
                        End If
                        If PrintScrollStartReached Then
                            GetTabDelimitedText()
                            GetTabDelimitedText()
                            BYTE0 = Trim(BYTE0)
                            ' A punch only counts as already scored when the matching line is not
                            ' itself an ADDEDPUNCH line. Without that check, added punches would
                            ' match each other.
                            If BYTE0 = FoundPunch And InStr(BYTE8, "ADDEDPUNCH", vbTextCompare) = 0 Then
                                found = True
                                ' selectedline is reused to hold the reported line number, which
                                ' is the TAGLINES index less 3.
                                selectedline = I - 3
                                Exit For
                            End If
                        End If
                    Next I
                End If
                If found Then
                    CURRENT_LINE = LINECONTENTS
                    TABPOS = 1
                    ' TABCOUNT works on CURRENT_LINE starting at TABPOS, so both are set from the
                    ' added-punch entry first; its BYTE0 starts the message.
                    TABCOUNT()
                    LINECONTENTS = BYTE0 + "  " + "already scored on line " + CStr(selectedline)
                    ' The first tab at or after position 10 becomes a line break, splitting the
                    ' message over two lines.
                    selectedline = InStr(10, LINECONTENTS, vbTab, CompareMethod.Binary)
                    If selectedline > 0 Then
                        LINECONTENTS = Strings.Left(LINECONTENTS, selectedline - 1) + vbCrLf + Right(LINECONTENTS, Len(LINECONTENTS) - selectedline)
                    End If
                    ReDim Preserve AlreadyScored(UBound(AlreadyScored) + 1)
                    AlreadyScored(UBound(AlreadyScored)) = LINECONTENTS
                Else
                    ' Entries with no tab also land here, so they are still appended to the tag
                    ' but add 0 points.
                    FinishScore = FinishScore + LocalScore
                    LINECONTENTS = vbTab + LINECONTENTS
                    ' The last written line and the open slot are kept in BYTE8 and BYTE9 before
                    ' the slot is overwritten.
                    BYTE8 = TAGLINES(UBound(TAGLINES) - 1)
                    BYTE9 = TAGLINES(UBound(TAGLINES))
                    TAGLINES(UBound(TAGLINES)) = LINECONTENTS
                    ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
                End If
            Next K
            End If
        End If
        'now add in the OverRide line if the brief was manually accepted
        If Brief_OverRide Then
            ' The line shown is one less than ManualBriefLine.
            TAGLINES(UBound(TAGLINES)) = vbTab + "Manual BRIEF Accepted on line " + CStr(ManualBriefLine - 1)
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        End If
        'add note if brief was declared OK
        If BriefBypass Then
            TAGLINES(UBound(TAGLINES)) = vbTab + "NoBRIEF Accepted"
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        End If
        'if there were any duplicate punches ADDED show the message
        If UBound(AlreadyScored) > 0 Then
            CURRENT_LINE = ""
            For K = 1 To UBound(AlreadyScored)
                CURRENT_LINE = CURRENT_LINE + AlreadyScored(K) + vbCrLf
            Next K
            If Not ScrollRescoring Then
                ' The list of duplicate added punches is only shown when not rescoring.
                SPLASH(2000, "Defsound", CURRENT_LINE)
            End If
        End If
        SUBMESSAGE = "ReadTags.IncludeAddedPunches"
        ' With errors trapped, execution carries on, and any error left over is logged under this
        ' method's name.
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Works out the finish time, time on course, lateness and over-course penalties, keeps the
    ''' larger one, and appends the summary lines.
    ''' </summary>
    Private Sub FindFinalScore()
        If ERRORTRAP Then On Error Resume Next
        'find time, lateness, and total score
        LINECONTENTS = ""
        ' Two blank lines separate the punch list from the summary.
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        If MANUALFINISHTIMESTRING <> "" Then
            NoFinishPunchFound = False
            LASTFINISH = MANUALFINISHTIMESTRING
            ' A manual finish time adds the seconds from DEPARTTIME to that time onto TIMEONCOURSE
            ' and clears the missing-finish flag.
            TIMEONCOURSE = TIMEONCOURSE + DateDiff("s", DEPARTTIME, CDate(LASTFINISH))
        End If
        ' The finish line uses whatever MESSAGE4 holds after this call.
        Twelve2Twentyfour(LASTFINISH)
        If MANUALFINISHTIMESTRING <> "" Then
            LINECONTENTS = "Manual finish time " + MESSAGE4
        Else
            LINECONTENTS = "Recognised finish time " + MESSAGE4
        End If
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        NETSCORE = FinishScore
        TIMEINTEXT = LASTFINISH
        TextTime2Seconds(TIMEINTEXT)
        FINISHEDSECONDS = SECONDSINDAY
        TIMEINTEXT = CStr(CourseFinishTime)
        TextTime2Seconds(TIMEINTEXT)
        SCHEDULEDSECONDS = SECONDSINDAY
        'find the late penalty
        LateScore1 = 0
        LateScore2 = 0
        ' Both values are seconds in the day, and lateness is capped at 36000 seconds.
        LATENESS = FINISHEDSECONDS - SCHEDULEDSECONDS
        If LATENESS > 36000 Then LATENESS = 36000
        Dim PenaltyMinutes As Long = 0
        Dim OverCoursePenalty As Long = 0
        If LATENESS > 0 Then
            ' -Int(-x) rounds up, so any part minute counts in full. For example, 61 seconds late
            ' gives 1.0167 minutes, which becomes 2 penalty minutes.
            PenaltyMinutes = -Int(-(LATENESS / 60))
            LateScore1 = PenaltyMinutes * Val(NormalPenalty)
            LateMessage1 = Right("     " + Str(-LateScore1), 5) + vbTab + "Late Penalty."
        End If
        'check disqualification
        Disqualified = False
        ' Disqualification deducts the whole FinishScore by setting LateScore1 to it.
        If PenaltyMinutes > Val(DisqualMinutes) Then
            Disqualified = True
            LateMessage1 = Right("     " + Str(-FinishScore), 5) + vbTab + "Late Time Disqualification."
            NETSCORE = 0 : LateScore1 = FinishScore : LateScore2 = 0
        End If
        TIMEINTEXT = DurationMax
        DurationText2Seconds()
        If TIMEONCOURSE > DURATIONSECONDS Then
            OVERCOURSETIME = TIMEONCOURSE - DURATIONSECONDS
            OverCoursePenalty = -Int(-(OVERCOURSETIME / 60))
            ' Minutes are clamped to plus or minus 144000 before being multiplied by the penalty
            ' rate.
            If OverCoursePenalty > 144000 Then OverCoursePenalty = 144000
            If OverCoursePenalty < -144000 Then OverCoursePenalty = -144000
            LateScore2 = OverCoursePenalty * Val(DurationPenalty)
            ' Without ApplyLimit the penalty becomes 0, but the message is still built.
            If ApplyLimit = False Then LateScore2 = 0
            LateMessage2 = Right("     " + Str(-LateScore2), 5) + vbTab + "Over Course Time Penalty."
        End If
        'check for Over Course Disqualification
        If OverCoursePenalty > Val(DisqualMinutes) And ApplyLimit Then
            ' Over-course disqualification needs ApplyLimit. OverCoursePenalty stays 0 when the
            ' team is within the duration.
            Disqualified = True
            LateMessage1 = Right("     " + Str(-FinishScore), 5) + vbTab + "Course Time Disqualification."
            NETSCORE = 0 : LateScore1 = FinishScore : LateScore2 = 0
        End If
        'finally compare the late and overcourse scores and take the larger
        Deduction = 0
        LateMessage = "     " + vbTab + "No Time Penalty."
        ' The larger penalty wins, and a tie goes to lateness. For example, LateScore1 20 and
        ' LateScore2 30 deduct 30 with the over-course message.
        If LateScore1 > 0 Or LateScore2 > 0 Or Disqualified Then
            If LateScore1 >= LateScore2 Then
                LateMessage = LateMessage1
                Deduction = LateScore1
                NETSCORE = FinishScore - Deduction
            Else
                LateMessage = LateMessage2
                Deduction = LateScore2
                NETSCORE = FinishScore - Deduction
            End If
            ' The net score never goes below 0. When it is floored, Deduction is set to all the
            ' points scored.
            If NETSCORE < 0 Then NETSCORE = 0 : Deduction = FinishScore
        End If
        Dim S As String
        Dim M As String
        Dim H As String
        ' Despite the names, SS is seconds, MM total minutes, HH the minutes part and DD the
        ' hours. For example, 3725 seconds gives SS 5, MM 62, HH 2, DD 1, printed as "  1:02:05".
        Dim SS As Integer = CInt(TIMEONCOURSE Mod 60)
        Dim MM As Integer = CInt((TIMEONCOURSE - SS) / 60)
        Dim HH As Integer = MM Mod 60
        Dim DD As Integer = CInt((MM - HH) / 60)
        S = StripLeadingSpaces(Str(SS))
        M = StripLeadingSpaces(Str(HH))
        H = StripLeadingSpaces(Str(DD))
        LINECONTENTS = "Time on course " + Right("   " + H, 3) + ":" + Right("00" + M, 2) + ":" + Right("00" + S, 2)
        If NoFinishPunchFound Then LINECONTENTS = LINECONTENTS + vbTab + "(No FINISH Punch found.)"
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        LINECONTENTS = vbCrLf
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        'print the score
        LINECONTENTS = Right("     " + Str(FinishScore), 5) + vbTab + "Points Scored."
        ' Points punched after the finish time are not in FinishScore; they are only noted here.
        If AfterFinishScore <> 0 Then
            LINECONTENTS = LINECONTENTS + " (Ignores " + CStr(AfterFinishScore) + " points punched after Finish Time.)"
        End If
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        'add the late penalty
        LINECONTENTS = LateMessage
        ' NETSCORE is not printed here; the final total is written by IncludeAndShowManualScore.
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        SUBMESSAGE = "ReadTags.FindFinalScore"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Reads the manual entry box, may warn once about manual scores, then appends the adjustment
    ''' line, a blank line and the final score, and shows the score.
    ''' </summary>
    Private Sub IncludeAndShowManualScore()
        'allowance for manual override
        If ERRORTRAP Then On Error Resume Next
        ' ms keeps its value between calls, so the warning comes once per non-zero entry. It is
        ' reset only when the box reads as zero.
        Static ms As Long
        ManualScoreText = Text6.Text
        Dim FinalScoreText As String
        Dim WrongText As String
        WrongText = ManualScoreText
        ManualScore = Val(Text6.Text)
        ' A zero or non-numeric entry becomes "  Nil" unless it mentions IGNORE.
        If ManualScore = 0 Then ms = ManualScore
        If ManualScore = 0 Then
            If InStr(1, UCase(ManualScoreText), "IGNORE", CompareMethod.Text) = 0 Then ManualScoreText = "  " + "Nil"
        Else
            ' The warning needs a fresh non-zero score, warnings still on, and no permanent
            ' cancel. After it runs, ManualScoreWarning is off.
            If ms = 0 And ManualScoreWarning = True And PermanentManualCancel = False Then
                ms = ManualScore
                'put out a warning
                MnuHelpMaster_Click()
                ManualScoreWarning = False
                MESSAGEACTIVE = True
                ' The button values 2 and 1 add up to 3, the Yes/No/Cancel set that the Yes and
                ' Cancel checks below rely on.
                Reply = MsgBox("You should not use a MANUAL score except as a last resort." + vbCrLf + _
                       "Look for a HELP topic to find how to correct for a failed puncch," + vbCrLf + _
                       "or a missing BRIEF punch, or a finish time change, or a lost tag." + vbCrLf + vbCrLf + _
                       "Click YES to remove this score, NO to continue with a manual score," + vbCrLf + _
                       "or CANCEl to continue and cancel all future warnings." + vbCrLf, _
                       MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical + MsgBoxStyle.OkCancel, "CAUTION....")
                ' Yes clears the box and leaves before any line is appended.
                If Reply = vbYes Then
                    Text6.Text = ""
                    Exit Sub
                ElseIf Reply = vbCancel Then
                    PermanentManualCancel = True
                End If
                ' Only after the warning is the entry replaced by its numeric form. Otherwise the
                ' typed text is kept as entered.
                ManualScoreText = "  " + Str(ManualScore)
            End If
        End If
        LINECONTENTS = ManualScoreText + vbTab + "Manual adjustment."
        ' For example, NETSCORE 120 with a manual entry of -10 gives "FINAL SCORE = 110".
        FinalScoreText = "FINAL SCORE =" + Str(NETSCORE + ManualScore)
        WithDrawn = False
        ' Any "with" in the entry, in any case, withdraws the tag with a final score line of 0.
        If InStr(1, WrongText, "with", CompareMethod.Text) <> 0 Then
            LINECONTENTS = "  Withdrawn." + vbTab + "Manual adjustment."
            FinalScoreText = "FINAL SCORE = 0 Withdrawn."
            WithDrawn = True
        End If
        ' IGNORE is checked last, so it replaces the withdrawn lines, while WithDrawn stays set.
        If InStr(1, UCase(WrongText), "IGNORE", CompareMethod.Text) <> 0 Then
            LINECONTENTS = "  Tag Ignored." + vbTab + "Manual adjustment."
            FinalScoreText = "FINAL SCORE = ignored."
        End If
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        LINECONTENTS = vbCrLf
        'insert a blank line
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        LINECONTENTS = FinalScoreText
        'put in the final score
        TAGLINES(UBound(TAGLINES)) = LINECONTENTS
        ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
        ' The score is not shown when Check2 is ticked or during rescoring.
        If Not Check2.IsChecked And Not ScrollRescoring Then
            ShowScore()
        End If
        SUBMESSAGE = "ReadTags.IncludeAndShowManualScore"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Refills the manual box from ManualScoreText and decides which manual-entry controls, timer
    ''' and banner are shown.
    ''' </summary>
    Private Sub ManualButtonControl()
        If ERRORTRAP Then On Error Resume Next
        ' The box gets the processed text, for example "  Nil" when no score was entered.
        Text6.Text = ManualScoreText
        MESSAGE1 = Label1.Text
        If WindowPunchesAdded Then
            Call ShowSaveButton()
        End If
        ' And binds before Or, so the controls hide when (STATECOUNTER is non-zero and not
        ' EXPANDED) or Check2 is ticked.
        If STATECOUNTER <> 0 And Not EXPANDED Or Check2.IsChecked Then
            Text6.Visibility = System.Windows.Visibility.Hidden
            Command8.Visibility = System.Windows.Visibility.Hidden
            Timer1.IsEnabled = False
            Call HideSaveButton()
            Command8.Visibility = System.Windows.Visibility.Hidden
            Label8.Visibility = System.Windows.Visibility.Hidden
            Text6.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255)) 'white background
        ElseIf ScrollRescoring Then
            Text6.Visibility = System.Windows.Visibility.Hidden
            Command8.Visibility = System.Windows.Visibility.Hidden
            Timer1.IsEnabled = False
            Call HideSaveButton()
            Command8.Visibility = System.Windows.Visibility.Hidden
            Label8.Visibility = System.Windows.Visibility.Hidden
            Text6.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255)) 'white background
        Else
            Text6.Visibility = System.Windows.Visibility.Visible
            Label8.Visibility = System.Windows.Visibility.Visible
            If BASICFORM Then
                If BASIC_READER.Frame1.Visibility = System.Windows.Visibility.Visible Then
                    If Not BASIC_READER.Option4.IsChecked Then
                        Text6.Visibility = System.Windows.Visibility.Hidden
                        Command8.Visibility = System.Windows.Visibility.Hidden
                    End If
                    If Not BASIC_READER.Option2.IsChecked Then
                        Label8.Visibility = System.Windows.Visibility.Hidden
                    End If
                End If
            End If
            ' The timer only runs while no manual score has been entered, that is when the box
            ' holds exactly the "  Nil" text.
            If Text6.Text = "  Nil" Then
                Timer1.IsEnabled = True
            Else
                Timer1.IsEnabled = False
            End If
            If Not ScrollRescoring Then
                ' The banner's previous background is saved in COLOR1 before it turns red.
                COLOR1 = Label1.Background
                Label1.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 0)) 'red background
                Label1.Text = " Manual Adjustment - "
            End If
        End If
        SUBMESSAGE = "ReadTags.ManualButtonControl"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

End Class
