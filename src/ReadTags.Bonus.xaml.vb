' Adds bonus points to a scored tag file, lets the user pick a manual BRIEF line with a scrollbar
' and rescore, and loads every course folder's score summary into memory. AddBonus reads the bonus
' file into BonusLines and then calls one of BonusA, BonusB or BonusC, picked by the file-name
' prefix; each of these matches the tag's course against BonusLines and adds to FinishScore. They
' share class-level state: TAGLINES, BonusLines, CURRENT_LINE, BYTE0, LocalScore and FinishScore.
' The code treats BYTE0 after each StripToTab or StripToComma call as the next field. When
' ERRORTRAP is set, errors resume at the next line and are logged at the end with SUBMESSAGE.
Imports System.IO
Imports System.Windows
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Threading

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private Sub AddBonus()
        If ERRORTRAP = True Then On Error Resume Next
        Dim FNAME As String
        Dim BYTE0 As String
        Dim BYTE1 As Integer
        ' Index 0 stays empty, so the first line read lands at index 1; the scorers start at index
        ' 2, which skips that first line.
        ReDim BonusLines(0)
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & BonusFileName) = False Then Exit Sub
        BYTE1 = FreeFile()
        FileOpen(BYTE1, PARENTPATH & "\" & BonusFileName, OpenMode.Input)
        Do While EOF(BYTE1) = False
            BYTE0 = LineInput(BYTE1)
            ReDim Preserve BonusLines(UBound(BonusLines) + 1)
            BonusLines(UBound(BonusLines)) = BYTE0
        Loop
        FileClose(BYTE1)
        ' Needs at least two lines read, so that there is at least one line from index 2 onward.
        If UBound(BonusLines) < 2 Then Exit Sub
        ' The search starts at character 6, past the prefix; for "BonusB_x.txt" the underscore is
        ' at 7, so the first 6 characters give "BONUSB". The match is case-insensitive because of
        ' UCase.
        BYTE1 = InStr(6, BonusFileName, "_", vbBinaryCompare)
        If BYTE1 = 0 Then Exit Sub
        FNAME = UCase(Strings.Left(BonusFileName, BYTE1 - 1))
        If FNAME = "BONUSA" Then
            BonusA()
        ElseIf FNAME = "BONUSB" Then
            BonusB()
        ElseIf FNAME = "BONUSC" Then
            BonusC()
        End If
        SUBMESSAGE = "ReadTags.AddBonus"
        ' Nothing compares as 0 here, so the log entry is written only if some step above raised
        ' an error that was skipped.
        If Err.Number <> Nothing Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Awards a punch's points only if its stop time falls inside a time window. The window is
    ''' given as minutes after CourseStartTime on the bonus line whose course and code match.
    ''' </summary>
    Private Sub BonusA()
        If ERRORTRAP = True Then On Error Resume Next
        LocalScore = 0
        Dim OUTPUT As String = ""
        Dim BONUSCODE As String
        Dim STOPTIME As String
        Dim COURSENAME As String = ""
        Dim TEMP1 As String = ""
        Dim TABPOS As Integer
        Dim TAGLINE As Integer
        Dim BYTE1 As Integer
        Dim BYTE2 As Integer
        Dim BYTE4 As Boolean
        If UBound(TAGLINES) < 5 Then Exit Sub
        CURRENT_LINE = TAGLINES(1)
        TABPOS = InStr(10, CURRENT_LINE, "Course", vbTextCompare)
        If TABPOS = 0 Then Exit Sub
        ' Keeps the text after "Course" and one more character. If "Course" is at position 10 in a
        ' 20-character line, 20-10-6 = 4 characters are kept.
        COURSENAME = Right(CURRENT_LINE, Len(CURRENT_LINE) - TABPOS - 6)
        For TAGLINE = 4 To UBound(TAGLINES)
            CURRENT_LINE = TAGLINES(TAGLINE)
            If Strings.Left(CURRENT_LINE, 3) = "END" Then Exit For
            StripToTab()
            StripToTab()
            ' Val then Trim normalises the code, so "031" and "31" compare equal as "31".
            BONUSCODE = Trim(Val(BYTE0))
            StripToTab()
            BYTE2 = Val(BYTE0)
            StripToTab()
            STOPTIME = BYTE0
            If BYTE2 > 0 Then  'only if this punch med the start time
                BYTE4 = False
                ' Only the first bonus line whose course and code both match is used; every branch
                ' inside the match ends with Exit For.
                For BYTE1 = 2 To UBound(BonusLines)
                    CURRENT_LINE = BonusLines(BYTE1)
                    StripToTab()
                    If BYTE0 = COURSENAME Then
                        StripToTab()
                        TEMP1 = BYTE0
                        StripToTab()
                        If Trim(Val(BYTE0)) = BONUSCODE Then
                            'course and code match so look at start/stop
                            TABPOS = InStr(1, STOPTIME, ":", vbBinaryCompare)
                            TABPOS = InStr(TABPOS + 1, STOPTIME, ":", vbBinaryCompare)
                            If TABPOS = 0 Then Exit For
                            ' Sets the seconds to zero: "10:42:37" has its second colon at 6, so
                            ' it becomes "10:42:" & "00" & "" = "10:42:00". Without a second colon
                            ' the loop exits and the punch is not counted.
                            STOPTIME = Strings.Left(STOPTIME, TABPOS) & "00" & Right(STOPTIME, Len(STOPTIME) - TABPOS - 2)
                            StripToTab()
                            ' Opening field: the punch counts if the stop time is at or after this
                            ' offset. With a start of 09:00, offsets of 30 and 60, and a stop at
                            ' 09:45, it counts; a stop at 10:00 or later does not.
                            Dim TEMP2 As Date = DateAdd(DateInterval.Minute, Val(BYTE0), CourseStartTime)
                            Dim CHKDTE As Long = DateDiff("s", TEMP2, CDate(STOPTIME))
                            If CHKDTE >= 0 Then BYTE4 = True
                            StripToTab()
                            TEMP2 = DateAdd(DateInterval.Minute, Val(BYTE0), CourseStartTime)
                            CHKDTE = DateDiff("s", TEMP2, CDate(STOPTIME))
                            If CHKDTE >= 0 Then BYTE4 = False : Exit For
                            Exit For
                        End If
                    End If
                Next

                'BYTE4 = false if punch is too late to count otherwise
                '            BYTE4 = true whick means it counts for points
                If BYTE4 = True Then
                    LocalScore += CInt(Val(TEMP1))
                    OUTPUT &= BONUSCODE & ","
                End If
            End If
        Next
        If LocalScore > 0 Then
            ' Removes the trailing comma. At least one code was appended whenever LocalScore is
            ' above zero.
            OUTPUT = Strings.Left(OUTPUT, Len(OUTPUT) - 1)
            ' Fills the current last slot and then grows the array, so a new empty last slot is
            ' left for the next result line.
            TAGLINES(UBound(TAGLINES)) = vbTab & "BONUSA Points =" & vbTab & LocalScore & vbTab & "(Valid Punches = " & OUTPUT & ")"
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            FinishScore += LocalScore
        End If
        SUBMESSAGE = "ReadTags.BonusA"
        If Err.Number <> Nothing Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Awards a bonus line's points only if every code in that line's comma list was punched.
    ''' Punches during the course and AddedPunch entries after END both count.
    ''' </summary>
    Private Sub BonusB()
        If ERRORTRAP = True Then On Error Resume Next
        LocalScore = 0
        Dim OUTPUT As String = ""
        Dim BONUSCODE As String
        Dim COURSENAME As String = ""
        Dim TEMP1 As String = ""
        Dim TABPOS As Integer
        Dim BYTE1 As Integer
        Dim BYTE2 As Integer
        If UBound(TAGLINES) < 5 Then Exit Sub
        CURRENT_LINE = TAGLINES(1)
        TABPOS = InStr(10, CURRENT_LINE, "Course", vbTextCompare)
        If TABPOS = 0 Then Exit Sub
        COURSENAME = Right(CURRENT_LINE, Len(CURRENT_LINE) - TABPOS - 6)

        If UBound(TAGLINES) < 5 Then Exit Sub
        ' TABPOS is reused as the loop index. After Exit For it still points at the END line, and
        ' the next loop starts just after it. With no END line it ends past UBound, so the next
        ' loop does nothing.
        For TABPOS = 4 To UBound(TAGLINES)
            CURRENT_LINE = TAGLINES(TABPOS)
            If Strings.Left(CURRENT_LINE, 3) = "END" Then Exit For
            StripToTab()
            StripToTab()
            BONUSCODE = Trim(Val(BYTE0))
            StripToTab()
            BYTE2 = Val(BYTE0)
            If BYTE2 > 0 Then   'If punch was made during the course
                OUTPUT &= BONUSCODE & ","
            End If
        Next
        'Now look for any punches later than the finish time and insert those also
        For TABPOS = TABPOS + 1 To UBound(TAGLINES)
            CURRENT_LINE = TAGLINES(TABPOS)
            StripToTab()
            StripToTab()
            If Strings.Left(BYTE0, 10) = "AddedPunch" Then
                ' Drops the 10-character "AddedPunch" prefix, so only the code that follows is
                ' collected.
                BYTE0 = Right(BYTE0, Len(BYTE0) - 10)
                OUTPUT &= BYTE0 & ","
            End If
        Next

        For BYTE1 = 2 To UBound(BonusLines)
            CURRENT_LINE = BonusLines(BYTE1)
            StripToTab()
            If BYTE0 = COURSENAME Then
                StripToTab()
                ' The points are kept only if no listed code is missing. Each matching course line
                ' can add its own points to FinishScore.
                LocalScore = Val(BYTE0)
                StripToTab()
                TEMP1 = BYTE0
                CURRENT_LINE = BYTE0
                Do
                    StripToComma()
                    If BYTE0 = "" Then Exit Do
                    ' Wrapping both sides in commas matches whole codes only: OUTPUT "31,45,"
                    ' becomes ",31,45,", which contains ",45," but not ",4,".
                    If InStr(1, "," & OUTPUT, "," & BYTE0 & ",", vbTextCompare) = 0 Then
                        LocalScore = 0
                        Exit Do
                    End If
                Loop

                If LocalScore <> 0 Then
                    ' Re-reads the saved list field, because the comma loop has used up
                    ' CURRENT_LINE and BYTE0.
                    CURRENT_LINE = TEMP1
                    StripToTab()
                    TAGLINES(UBound(TAGLINES)) = vbTab & "BONUSB Points =" & vbTab & LocalScore & vbTab & "(Valid Punches = " & BYTE0 & ")"
                    ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
                    FinishScore += LocalScore
                End If
            End If
        Next

        SUBMESSAGE = "ReadTags.BonusB"
        If Err.Number <> Nothing Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Awards a bonus line's points if its single code appears among the collected punches.
    ''' </summary>
    Private Sub BonusC()
        If ERRORTRAP = True Then On Error Resume Next
        LocalScore = 0
        Dim OUTPUT As String = ""
        Dim BONUSCODE As String
        Dim COURSECODE As String = ""
        Dim TABPOS As Integer
        Dim BYTE1 As Integer
        Dim BYTE2 As Integer
        If UBound(TAGLINES) < 5 Then Exit Sub
        CURRENT_LINE = TAGLINES(1)
        TABPOS = InStr(10, CURRENT_LINE, "Course", vbTextCompare)
        If TABPOS = 0 Then Exit Sub
        COURSECODE = Right(CURRENT_LINE, Len(CURRENT_LINE) - TABPOS - 6)

        Dim FIRSTHALFSTART As Integer
        Dim STHALFBRFFLAG As String
        If UBound(TAGLINES) < 5 Then Exit Sub
        For FIRSTHALFSTART = 4 To UBound(TAGLINES)
            CURRENT_LINE = TAGLINES(FIRSTHALFSTART)
            If Strings.Left(CURRENT_LINE, 3) = "END" Then Exit For
            StripToTab()
            StripToTab()
            BONUSCODE = Trim(Val(BYTE0))
            StripToTab()
            BYTE2 = Val(BYTE0)
            ' Punches with a positive third field are always collected. Other punches are checked
            ' against a flag three fields further on.
            If BYTE2 > 0 Then
                OUTPUT &= BONUSCODE & ","
            Else
                StripToTab()
                StripToTab()
                StripToTab()
                STHALFBRFFLAG = Strings.Left(BYTE0, 5)
                ' Only the first five characters are compared. These flagged punches are always
                ' added, even if the same code comes twice in a row.
                If STHALFBRFFLAG = "BRIEF" Or STHALFBRFFLAG = "START" Or STHALFBRFFLAG = "FINIS" Or STHALFBRFFLAG = "DEPAR" Then
                    OUTPUT &= BONUSCODE & ","
                ElseIf Right(OUTPUT, Len(BONUSCODE) + 1) <> BONUSCODE & "," Then
                    OUTPUT &= BONUSCODE & ","
                End If
            End If

        Next
        For BYTE1 = 2 To UBound(BonusLines)
            CURRENT_LINE = BonusLines(BYTE1)
            StripToTab()
            If BYTE0 = COURSECODE Then
                StripToTab()
                LocalScore = Val(BYTE0)
                StripToTab()
                ' The bonus field holds one code, matched with the same comma wrapping as in
                ' BonusB.
                If InStr(1, "," & OUTPUT, "," & BYTE0 & ",", vbTextCompare) = 0 Then LocalScore = 0
                If LocalScore <> 0 Then
                    TAGLINES(UBound(TAGLINES)) = vbTab & "BONUSC Points =" & vbTab & LocalScore & vbTab & "(Valid Punches = " & BYTE0 & ")"
                    ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
                    FinishScore += LocalScore
                End If
            End If
        Next
        SUBMESSAGE = "ReadTags.BonusC"
        If Err.Number <> Nothing Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Reading an index past the end of TAGLINES throws; the empty Catch swallows it.
    ''' TAGLINES(Value + 4) lines up the scroll value with the punch lines that start at index 4.
    ''' </summary>
    Private Sub VScroll1_Scroll() Handles Vscroll1.ValueChanged
        Try
            Dim BYTE0 As Double = Vscroll1.Value
            If TAGLINES(Vscroll1.Value + 4) = "END" Then
                ' When the scroll lands on the END line, the manual line is moved back one and the
                ' label shows the previous line. No rescoring is done in that case.
                ManualBriefLine -= 1
                Label13.Text = " BRIEF from  line " & BYTE0 - 1
            Else
                VScroll1_Change()
            End If
        Catch Ex As Exception
        End Try
    End Sub
    Private Sub VScroll1_Change()
        Label13.Text = " BRIEF from  line " & Vscroll1.Value
        ' Rescores only while the scrollbar is shown.
        If Vscroll1.Visibility = Visibility.Visible Then InsertManualBrief()
    End Sub
    ''' <summary>
    ''' Builds BeenScored from every subfolder of PARENTPATH whose name starts with "Course" and
    ''' does not contain "CHAIN". Each file's lines are placed between Start and Stop marker lines.
    ''' </summary>
    Private Sub ReadSummary2RAM()
        If ERRORTRAP = True Then On Error Resume Next
        ' NEWFILE stays True only if no summary file was read.
        NEWFILE = True
        Dim TEMP = ""
        ReDim BeenScored(0)
        DIREXISTS = False
        Dim FILEFOUND As String = Dir$(PARENTPATH & "\", FileAttribute.Directory)
        Dim TEMP1 As String
        Do Until FILEFOUND = ""
            If FILEFOUND <> "." And FILEFOUND <> ".." Then
                ' The And with the Directory flag passes only folders, since Dir$ with that
                ' attribute also returns files.
                If GetAttr(PARENTPATH & "\" & FILEFOUND) And FileAttribute.Directory Then
                    TEMP1 = Trim(FILEFOUND)
                    If InStr(1, TEMP1, "Course", vbTextCompare) = 1 Then
                        If InStr(1, FILEFOUND, "CHAIN", vbTextCompare) = 0 Then
                            TEMP &= FILEFOUND & ","
                        End If
                    End If
                End If
            End If
            FILEFOUND = Dir$()
        Loop

        Do Until Len(TEMP) = 0
            ' The search starts at 2 because each queued name begins with "Course", so no comma
            ' can be at position 1. An empty queue ends the loop.
            Dim COMMAPOS As Integer = InStr(2, TEMP, ",", vbBinaryCompare)
            If COMMAPOS = 0 Then Exit Do
            FILEFOUND = Strings.Left(TEMP, COMMAPOS - 1)
            TEMP = Right(TEMP, Len(TEMP) - COMMAPOS)
            ' For folder "Course_12" this gives "_12", and the path becomes "Course_12\Course _12
            ' ScoreSummary.txt".
            TEMP1 = Right(FILEFOUND, Len(FILEFOUND) - 6)
            TEMP1 = "Course " & TEMP1
            TEMP1 = FILEFOUND & "\" & TEMP1 & " ScoreSummary.txt"
            FILEOPENED = False
            READFILENUMBER = FreeFile()
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & TEMP1) Then
                FILEOPENED = True
            End If
            If FILEOPENED = True Then FileOpen(READFILENUMBER, PARENTPATH & "\" & TEMP1, OpenMode.Input)
            ' TABCOUNT runs with TABPOS at 6. It is lowered to 5 only for Withdrawn lines and then
            ' restored.
            TABPOS = 6
            If FILEOPENED = True Then
                ReDim Preserve BeenScored(UBound(BeenScored) + 1)
                BeenScored(UBound(BeenScored)) = "<<Start " & FILEFOUND & " >>"
                ' Drops the first 7 characters: "Course_12" gives "(12)", which is appended to
                ' each stored line's first field.
                Dim YEARCOMMENT As String = "(" & Right(FILEFOUND, Len(FILEFOUND) - 7) & ")"

                Do Until EOF(READFILENUMBER) = True
                    CURRENT_LINE = LineInput(READFILENUMBER)
                    Strip1Tab()
                    BYTE3 = BYTE0
                    TABCOUNT()
                    If CURRENT_LINE = "" Then
                        ' The Withdrawn check runs only when TABCOUNT has left CURRENT_LINE empty.
                        ' The line is then rebuilt from BYTE0 with TABPOS at 5.
                        If InStr(1, BYTE0, "Withdrawn", vbTextCompare) Then
                            CURRENT_LINE = BYTE0
                            TABPOS = 5
                            TABCOUNT()
                            TABPOS = 6
                        End If
                    End If
                    ReDim Preserve BeenScored(UBound(BeenScored) + 1)
                    BeenScored(UBound(BeenScored)) = BYTE3 & YEARCOMMENT & vbTab & CURRENT_LINE
                Loop
                FileClose(READFILENUMBER)
                NEWFILE = False
                ReDim Preserve BeenScored(UBound(BeenScored) + 1)
                BeenScored(UBound(BeenScored)) = "<<Stop " & FILEFOUND & " >>"
            End If

        Loop
        SUBMESSAGE = "ReadTags.ReadSummary2RAM"
        If Err.Number <> Nothing Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Rescores the current tag from the manual BRIEF line chosen by the scrollbar, repeating the
    ''' scoring steps in this fixed order. It stops early if CourseFromTagID sets CheckSumError.
    ''' </summary>
    Private Sub InsertManualBrief()
        If ERRORTRAP = True Then On Error Resume Next
        CourseFromTagID()
        If CheckSumError = True Then Exit Sub
        ' KillDTPicker is set True for the length of the rescoring and set back to False
        ' afterwards.
        LastTagStartLine = 1000
        Label13.Visibility = Visibility.Visible
        KillDTPicker = True

        SetCourse2Record()
        Brief_OverRide = True
        ReadScoredHistory()
        ' Set True again after ReadScoredHistory, so it is True for the scoring calls below
        ' whatever that call does.
        Brief_OverRide = True
        ' The manual line is one past the scroll value, and it is also stored as LastBriefLine.
        ManualBriefLine = Vscroll1.Value + 1
        LastBriefLine = ManualBriefLine
        ScoreRawTagFile()
        GetTeamCommonPunches()
        IncludeAddedPunches()
        AddThisTeamCommonPunches()
        AddHandicap()
        FindBonusFiles()
        FindFinalScore()
        IncludeAndShowManualScore()
        ProcessQueryPunch()
        ManualButtonControl()
        KillDTPicker = False
        Label13.Visibility = Visibility.Visible
        Vscroll1.Visibility = Visibility.Visible
        ShowSaveButton()
        SUBMESSAGE = "ReadTags.InsertManualBrief"
        If Err.Number <> Nothing Then ADDtoLOG()


    End Sub
End Class
