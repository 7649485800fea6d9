Imports System.Threading
Imports System.IO.Ports
Imports System.Windows.Input
Partial Public Class ReadTags : Inherits System.Windows.Window

    Private Sub MakeScoredTagLine()
        If ERRORTRAP Then On Error Resume Next
        '**Makes a Tag compound line for the current Rawtag that has been scored
        '** previously, so that is can be checked for common team punches during the current competition.
        '*************************************************************************************************
        Dim PRESENTNAME, COMPOUNDLNE, COMPOUNDTITLE, GROUPCODE As String
        Dim UPLIMIT As Integer
        Dim I, J As Integer
        I = InStrRev(ScoreForStorage(0), "\")
        If I <> 0 Then : COMPOUNDTITLE = Right(ScoreForStorage(0), Len(ScoreForStorage(0)) - I) & (",") :
        Else : COMPOUNDTITLE = "No Scored File," '*on fail
        End If
        ' Cleared before the Tag Ignored check, so the caller receives an empty line, not the
        ' previous tag's, when this tag is ignored.
        ReturnedCompoundLine = ""
        For UPLIMIT = 4 To UBound(ScoreForStorage)
            CURRENT_LINE = ScoreForStorage(UPLIMIT)
            '*should not make sure because checked in CheckResultsForToday.
            If InStr(1, CURRENT_LINE, "Tag Ignored.") Then Exit Sub
        Next UPLIMIT
        For UPLIMIT = 4 To UBound(ScoreForStorage)
            CURRENT_LINE = ScoreForStorage(UPLIMIT)
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "END" Then Exit For
            '**Add to compound line.
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 1) = " " Then
                StripToTab()
                StripToTab()
                BYTE1 = (Replace(BYTE0, " ", ""))
                StripToTab()
                '**Check common punches and add a suffix equal to the GroupText number
                '**so that different groups of common punches are not treated as one
                '**large one when this EventResult is read.
                If BYTE0 <> "" Then
                    If UBound(GroupPunches) > 0 Then
                        For J = 1 To UBound(GroupPunches)
                            If InStr(1, GroupPunches(J), ";" & BYTE1 & ",") Then
                                GROUPCODE = Microsoft.VisualBasic.Left(GroupPunches(J), 4)
                                GROUPCODE = Replace(GROUPCODE, ":", " ")
                                ' Index UPLIMIT - 3 relies on ScoreForStorage lines from 4 onward
                                ' lining up with Tagfile from 1.
                                If InStr(1, Tagfile(UPLIMIT - 3), GROUPCODE, vbTextCompare) Then
                                    PRESENTNAME = GroupPunches(J)
                                    I = InStr(1, PRESENTNAME, ",")
                                    PRESENTNAME = Right(PRESENTNAME, Len(PRESENTNAME) - I)
                                    I = InStr(1, PRESENTNAME, Chr(9))
                                    ' The group entry must have a tab after its first comma. The
                                    ' code before the tab and the value after it replace this
                                    ' punch's own.
                                    BYTE1 = Microsoft.VisualBasic.Left(PRESENTNAME, I - 1)
                                    BYTE0 = Right(PRESENTNAME, Len(PRESENTNAME) - I)
                                    Exit For
                                End If
                            End If
                        Next J
                    End If
                    BYTE0 = Replace(BYTE0, " ", "")
                    COMPOUNDTITLE = COMPOUNDTITLE & BYTE1 & Chr(9) & BYTE0 & ","
                End If
            End If
        Next UPLIMIT
        '**UPLIMIT is still at the line where the scored punches ended.
        For UPLIMIT = UPLIMIT To UBound(ScoreForStorage)
            CURRENT_LINE = ScoreForStorage(UPLIMIT)
            ' PRESENTNAME keeps the whole line, and the whole line is what gets appended.
            PRESENTNAME = CURRENT_LINE
            StripToTab()
            StripToTab()
            If Microsoft.VisualBasic.Left(BYTE0, 10) = "AddedPunch" Then : COMPOUNDTITLE = COMPOUNDTITLE & PRESENTNAME & ","
            End If
        Next UPLIMIT
        ReturnedCompoundLine = COMPOUNDTITLE
        SUBMESSAGE = "ReadTags.MakeScoredTagLine"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub AddThisTeamCommonPunches()
        If ERRORTRAP Then On Error Resume Next
        '**This adds both the common punches from previous result, and adds the ones
        '**from the current tag.
        '**It replaces the tag groups with the commong results line, and makes a full
        '**tags-scored line for such punches.
        '**************************************************************************
        Dim COMMONLINE, PRESENTNAME, GROUPCODE, SUBSTRING, DATALINE, PUNCHCODE As String
        Dim PROCESSEDPUNCHES, TOTALDEDUCTION As String
        Dim DEDUCTION, KillThisLine, UPLIMIT, MULTIPLE, I As Integer
        '************************************
        If ALLOWMAXSCORE Then Exit Sub
        If MnuExclude.IsChecked = False Then Exit Sub
        '***********************************
        ReDim ScoreForStorage(3)
        For Code.I = 1 To 3
            If Code.I > UBound(TAGLINES) Then Exit For
            ScoreForStorage(Code.I) = TAGLINES(Code.I)
        Next
        '*Add Tag contents to Team Compound line:
        '************************************************************************************
        '*Form the next chunk of code to add to reverse-find TAGLINES values
        '**while scoring ends at a definite line location.
        If KillBeforeBrief Or ComboON Then UPLIMIT = FirstTagPrintLine Else UPLIMIT = FirstTagScoreLine
        If ComboON And ComboCount > 1 Then UPLIMIT = UPLIMIT - 2
        ' Stops one short of UBound because the last TAGLINES slot is always the empty one waiting
        ' to be written, as the ReDim Preserve after each write below keeps it.
        For Code.I = UPLIMIT To UBound(TAGLINES) - 1
            ReDim Preserve ScoreForStorage(UBound(ScoreForStorage) + 1)
            ScoreForStorage(UBound(ScoreForStorage)) = TAGLINES(Code.I)
        Next
        '*make Rawtagline compound line for just scored tag.
        MakeScoredTagLine()

        ' Index 0 of TeamCompoundLines is unused. The last entry is always the tag just scored.
        ReDim Preserve TeamCompoundLines(UBound(TeamCompoundLines) + 1)
        TeamCompoundLines(UBound(TeamCompoundLines)) = ReturnedCompoundLine
        '** BYTE1 is line being tested.
        BYTE1 = ReturnedCompoundLine
        '*Check common team actions still valid.
        '***********************************************************************************************
        '*A TEAM COMMON PUNCHES +++++ results compound line always exists, even if it has no data.
        If UBound(TeamAddedPunches) > 0 Then
            I = InStr(1, TeamCompoundLines(UBound(TeamCompoundLines)), "AddedPunch", 1)
            If I = 0 Then I = Len(TeamCompoundLines(UBound(TeamCompoundLines))) Else I = I - 2 '** Straight after previous punches in line
            For UPLIMIT = 1 To UBound(TeamAddedPunches)
                BYTE0 = TeamAddedPunches(UPLIMIT)
                '** Does Team line contain each Teamaddedpunch.?
                If InStr(1, BYTE1, BYTE0, 1) = 0 Then BYTE1 = Microsoft.VisualBasic.Left(BYTE1, I - 1) & BYTE0 : I = Len(BYTE1)
                '** Make sure scores reset to zero for both existing and new teammember punches.
                If UBound(TeamCompoundLines) > 1 Then
                    For MULTIPLE = 1 To UBound(TeamCompoundLines) - 1
                        ' Puts the added punch in place of the first comma, just after the file
                        ' title, in every earlier member's line.
                        TeamCompoundLines(MULTIPLE) = Replace(TeamCompoundLines(MULTIPLE), ",", BYTE0, 1, 1)
                    Next
                End If
            Next
        End If
        I = InStr(1, BYTE1, ",")
        BYTE1 = Right(BYTE1, Len(BYTE1) - I)
        I = InStr(1, BYTE1, "AddedPunch")
        If I Then BYTE1 = Microsoft.VisualBasic.Left(BYTE1, I - 1) '* Remove "AddedPunch," from end of CURRENT_LINE.
        '** BYTE1 contains full list of team members common punches so far.
        '*For all UnCommonPunches, remove from BYTE1.
        '********************************************************************
        '*Get only punches that were not in common.
        If UBound(TeamCompoundLines) < 2 Then Exit Sub
        COMMONLINE = ","
        CURRENT_LINE = BYTE1
        ReDim UnCommonPunches(UBound(TeamCompoundLines) - 1)
        ' Despite its name, COMMONLINE collects each punch of this tag that some earlier team
        ' member lacks. A punch the member does have is struck once from that member's line
        ' instead, so duplicates pair off. Comparisons include the value after the tab, so both
        ' code and value must match.
        Do
            StripToComma()
            If BYTE0 = "" Then Exit Do
            '** Look for common punch available this competition.
            For UPLIMIT = 1 To UBound(TeamCompoundLines) - 1
                SUBSTRING = ""
                DATALINE = TeamCompoundLines(UPLIMIT)
                If InStr(1, DATALINE, "," & BYTE0 & ",", 1) = 0 Then
                    If InStr(1, COMMONLINE, "," & BYTE0 & ",") = 0 And BYTE0 <> "" Then COMMONLINE = COMMONLINE & BYTE0 & ","
                Else
                    '*Remove this punch from this team member's common punch results line.
                    DATALINE = (Replace(DATALINE, "," & BYTE0 & ",", ",", 1, 1))
                    TeamCompoundLines(UPLIMIT) = DATALINE
                    SUBSTRING = DATALINE
                End If
                If SUBSTRING <> "" Then UnCommonPunches(UPLIMIT) = SUBSTRING
            Next
        Loop
        '*Remove all previously uncommon punches from COMMONLINE.
        CURRENT_LINE = AfterFinishPunches
        Do
            StripToComma()
            If BYTE0 = "" Then Exit Do
            COMMONLINE = (Replace(COMMONLINE, "," & BYTE0, "", 1, -1, 1))
        Loop
        If COMMONLINE = "," Then Exit Sub '** Nothing to see here. Move along.
        '**Common punches are:
        CURRENT_LINE = (Right(COMMONLINE, Len(COMMONLINE) - 1))
        '****************************************************************
        '*Handle and format punches to be removed from team score available.
        DEDUCTION = 0
        SUBSTRING = ""
        Do
            StripToComma()
            If BYTE0 = "" Then Exit Do
            '** Get each punch separately.
            I = InStr(1, BYTE0, Chr(9))
            ' A token with no tab ends the loop, so any punches after it are neither listed nor
            ' deducted.
            If I = 0 Then Exit Do
            BYTE1 = Microsoft.VisualBasic.Left(BYTE0, I - 1)
            BYTE2 = Right(BYTE0, Len(BYTE0) - I)
            ' Example: COMMONLINE ",31<tab>30,45<tab>40," gives DEDUCTION 70 and SUBSTRING
            ' ",31,45". Val reads only the leading number, so a non-numeric value adds 0.
            DEDUCTION = DEDUCTION + CInt(Val(BYTE2))
            SUBSTRING = SUBSTRING & "," & BYTE1
        Loop
        If SUBSTRING <> "" Then
            DATALINE = ""
            ' Fills the empty trailing slot with a blank line, then grows the array. Every later
            ' write follows the same fill-then-grow order.
            TAGLINES(UBound(TAGLINES)) = DATALINE
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            DATALINE = ("Some of your team have missed these Punches.")
            TAGLINES(UBound(TAGLINES)) = DATALINE
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            '***************************************************************
            '  SUBSTRING = punches that team has missed getting to this time.
            '***************************************************************
            '*TAGLINES(UBOUND(TAGLINES))= DELINQUENT PUNCHES LINES
            SUBSTRING = Right(SUBSTRING, Len(SUBSTRING) - 1)
            ' Wraps the missed-punch list. While it is 50 or more characters long, each printed
            ' line runs to the first comma at or after character 48 and keeps that comma. If no
            ' comma follows, the rest prints as one long line.
            Do
                UPLIMIT = Len(SUBSTRING)
                I = Fix(UPLIMIT / 50)
                If I = 0 Then Exit Do
                I = InStr(48, SUBSTRING, ",")
                If I = 0 Then Exit Do
                DATALINE = Microsoft.VisualBasic.Left(SUBSTRING, I)
                SUBSTRING = Right(SUBSTRING, Len(SUBSTRING) - I)
                TAGLINES(UBound(TAGLINES)) = "  " & DATALINE
                ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            Loop
            TAGLINES(UBound(TAGLINES)) = "  " & SUBSTRING
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            DATALINE = ("Your score has been reduced by " & CStr(DEDUCTION) & " points.")
            TAGLINES(UBound(TAGLINES)) = DATALINE
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)             '** Extra line for neatness.
            ' FinishScore drops only when at least one missed punch was listed.
            FinishScore = FinishScore - DEDUCTION
        End If

        SUBMESSAGE = "ReadTags.AddThisTeamCommonPunches"
        If Err.Number Then ADDtoLOG()
    End Sub
    Sub StartReader()
        ' Does nothing when no port is connected. The delay comes before the start line is sent.
        If COMCONNECTED Then
            Delay(200)
            OUTPUT_LINE = "*T"
            SendLine()
        End If
    End Sub
    Private Sub Remove_Tag_Manual_Scoring()
        If ERRORTRAP Then On Error Resume Next
        '** WE DONT CHECK FOR TIMEINAREA OR DOUBLE PUNCH TIME TO PREVENT ERRONEOUS MULTIPLE TAG READINGS.
        '***********************************************************************************************
        Dim I As Integer
        CourseFromTagID()
        If CheckSumError Then Exit Sub
        '*****************************
        KillDTPicker = True
        SetCourse2Record()
        ReadScoredHistory()
        ScoreRawTagFile()
        '** Handles common team actions.
        '******************************************************
        '** Corrects score and shows punches common to team.
        GetTeamCommonPunches()
        '** We now have common punches and team punches added.
        '******************************************************
        AddThisTeamCommonPunches()

        AddHandicap()

        FindBonusFiles()
        FindFinalScore()
        '***********************************************************************
        IncludeAndShowManualScore()
        ProcessQueryPunch()
        ManualButtonControl()
        KillDTPicker = False '** To allow genuine re-reading of card.
        If OverlapActive Then
            '** Bonus tag overlapped competitor tag. (Zero for Not Frozen).
            '*******************************************************************************
            MESSAGEACTIVE = True
            Reply = MsgBox(TagOverlapMessage, vbExclamation, "BOUNDARY BETWEEN COURSES HAS MOVED")
            '** TAGREADINGACTIVE remains TRUE while these buttons are "enabled".
            ShowSaveButton()
        End If

        SUBMESSAGE = "ReadTags.Remove_Tag_Manual_Scoring"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub RecordCount2BUFFERline()
        If ERRORTRAP Then On Error Resume Next
        ' Update RECORDCOUNT in BUFFER.
        '**************************************************
        Dim I As Integer
        Dim BeginHex, MULTIPLE As String
        Dim HIGHCOUNT, LOWCOUNT, NOCH, Ho, lo As Integer
        I = (RECORDLENGTH + 1)
        ' With N = RECORDLENGTH + 1, this builds 16 entries: the first N Mod 16 hold Ho and the
        ' rest hold HIGHCOUNT, each as the last two characters of Dec2Hex. Example: N = 37 gives
        ' HIGHCOUNT 1, NOCH 5 and Ho 2, so five copies of 2 then eleven of 1.
        HIGHCOUNT = Fix(I / 16) - 1

        lo = ((RECORDLENGTH + 1) Mod 16)
        NOCH = lo
        ' When N is a multiple of 16, all 16 entries get the same value, N/16 - 1.
        If NOCH = 0 Then : NOCH = 16 : Ho = HIGHCOUNT : Else : Ho = HIGHCOUNT + 1
        End If
        ' Both assignments depend on the If. For N under 16, the first N entries become 0 and the
        ' rest 255.
        If HIGHCOUNT = -1 Then HIGHCOUNT = 255 : Ho = 0
        TagRecordCountLine = ""
        BeginHex = Right(Dec2Hex(Ho.ToString), 2)
        For I = 1 To NOCH
            TagRecordCountLine = TagRecordCountLine & BeginHex
        Next
        BeginHex = Right(Dec2Hex(HIGHCOUNT.ToString), 2)
        For I = 1 To 16 - NOCH
            TagRecordCountLine = TagRecordCountLine & BeginHex
        Next
        SUBMESSAGE = "ReadTags.RecordCount2BUFFERline"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub OpenFieldReader()
        Label11.Content = "Searchlist - "
        MnuFindTeams_Click()
        For Each W As System.Windows.Window In System.Windows.Application.Current.Windows
            ' Closes any open field window first, so only one exists at a time.
            If W.Name = "WPFField" Then W.Close()
        Next
        Dim NewField As New Field
        Field_Window = NewField
        Field_Window.Show()
    End Sub
    Public Sub ReturnFromField()
        If ERRORTRAP Then On Error Resume Next
        If TAGINSERTED Then
            TagConnected()
            ' Keeps calling TagConnected while DONEXTINLOOP stays set. It must be cleared for this
            ' to return.
            Do While DONEXTINLOOP
                TagConnected()
            Loop
        Else
            If STATECOUNTER = 24 Then
                Label1.Text = " Re-insert SCANNER."
                Label10.Visibility = System.Windows.Visibility.Hidden
                If Label11.Content = "Close FieldScanner" Then Label11.Content = "Ready to program -"
            Else
                STATECOUNTER = 180
                TagConnected()
                Do While DONEXTINLOOP
                    TagConnected()
                Loop
            End If
        End If
        SUBMESSAGE = "ReadTags.ReturnFromField"
        If Err.Number Then ADDtoLOG()
    End Sub
    Public Sub LoadNetworkpaths()
        If ERRORTRAP Then On Error Resume Next
        NetSourcePath = ""
        '**Entries do not have to be in a network - just different computer.
        '*******************************************************************
        Dim READFILENUMBER As Integer
        Dim PRESENTNAME As String
        Dim Position As Integer
        Dim SINGLEDIGIT As String
        Dim FILECONTENTS As String
        Dim DirectoryExists As Boolean
        ' This tests for the options file, not a folder. When the file is missing, NETWORKPATHS is
        ' left as it was and networking is switched off in the menu.
        DirectoryExists = My.Computer.FileSystem.FileExists((PARENTPATH & "\" & "Network_Options.txt"))
        If DirectoryExists = True Then
            READFILENUMBER = FreeFile()
            ReDim NETWORKPATHS(0)
            FileOpen(READFILENUMBER, PARENTPATH & "\" & "Network_Options.txt", OpenMode.Input)
            Do Until EOF(READFILENUMBER)
                PRESENTNAME = LineInput(READFILENUMBER)
                PRESENTNAME = Trim(PRESENTNAME)
                '******************************************************************
                Position = InStr(PRESENTNAME, "=")
                If Position <> 0 Then
                    ' Drops the "=" and exactly one more character, so "key= path" yields "path".
                    ' With no space after "=", the first character of the path is lost.
                    PRESENTNAME = Right(PRESENTNAME, Len(PRESENTNAME) - Position - 1)
                    SINGLEDIGIT = Microsoft.VisualBasic.Left(PRESENTNAME, 3)
                    SINGLEDIGIT = Right(SINGLEDIGIT, 2)
                    ' Only a UNC path or a drive path such as X:\ is kept. A later valid line
                    ' overwrites an earlier one.
                    If Microsoft.VisualBasic.Left(PRESENTNAME, 2) = "\\" Then NetSourcePath = PRESENTNAME Else If SINGLEDIGIT = ":\" Then NetSourcePath = PRESENTNAME
                Else
                    '*Any extra paths to write file to.
                    If Len(PRESENTNAME) > 1 Then ReDim Preserve NETWORKPATHS(UBound(NETWORKPATHS) + 1) : NETWORKPATHS(UBound(NETWORKPATHS)) = PRESENTNAME
                End If
            Loop
            FileClose(READFILENUMBER)
        Else
            MnuNetworkEnable.IsChecked = False
            Exit Sub
        End If
        SUBMESSAGE = "ReadTags.LoadNetworkpaths"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub NetworkRawtags()
        If ERRORTRAP Then On Error Resume Next
        If UBound(NETWORKPATHS) < 1 Then Exit Sub '** No Network specified in Network_Options.txt

        If NetworkEnabled = False Then SPLASH(1000, "Defsound", "NETWORK DISABLED.") : Exit Sub
        '**********************************************************
        NetworkMessageGiven = False
        ' Errors are suppressed here whatever ERRORTRAP holds.
        On Error Resume Next
        Me.Cursor = Cursors.Wait
        Label3.Content = "Network..."
        RogaineID.DoEvents()
        HoldPath = PARENTPATH
        ReDim NetWorkHold(UBound(NETWORKPATHS))
        Dim K As Integer
        For K = 1 To UBound(NETWORKPATHS)
            NetWorkHold(K) = NETWORKPATHS(K)
        Next
        Dim THISPATH As String
        DIRNAME = "RawTags"
        For K = 1 To UBound(NetWorkHold)
            ' PARENTPATH is swapped to each target because CheckPathOnNet and DoesDirectoryExist
            ' are given no path. It is restored after the loop.
            PARENTPATH = NetWorkHold(K)
            CheckPathOnNet()
            If PathIsOffLine Then Continue For Else Me.Cursor = Cursors.Arrow : RogaineID.DoEvents()
            THISPATH = PARENTPATH
            ' A target that is online but missing is skipped, and the loop goes on to the next target.
            If Not My.Computer.FileSystem.DirectoryExists(THISPATH) Then RemoveNetsOnLine() : Continue For
            DoesDirectoryExist()
            If DIREXISTS = False Then
                DUMMYLINE = PARENTPATH & "\" & "RawTags"
                My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
                If Err.Number Then : RemoveNetsOnLine() : Err.Clear() : Exit For
                End If
            End If
            THISFILENAME = PARENTPATH & "\" & "RawTags" & "\" & CONDENSED & ".raw"
            WRITEFILENUMBER = FreeFile()
            ' OpenMode.Output replaces any existing file of the same name.
            FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)
            For J = 1 To UBound(TAGFILE)
                LINECONTENTS = TAGFILE(J)
                Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
            Next
            FileClose(WRITEFILENUMBER)
            ' The error is cleared after the message, so the loop goes on to the next target and
            ' the error is not logged.
            If Err.Number Then : MESSAGEACTIVE = True : Reply = MsgBox("Could not write " & CONDENSED & ".raw to " & PARENTPATH & "\" & "RawTags" & "\" & vbCrLf & "Make sure that network computers have write access to this Folder," & vbCrLf & "and then re-read this Tag.", vbCritical, "NETWORK FILE CREATION ERROR") : Err.Clear()
            End If
            Me.Cursor = Cursors.Wait
            RogaineID.DoEvents()
        Next
        PARENTPATH = HoldPath
        Me.Cursor = Cursors.Arrow
        RogaineID.DoEvents()
        Label3.Content = ""

        SUBMESSAGE = "ReadTags.NetworkRawtags"
        If Err.Number Then ADDtoLOG()
    End Sub
End Class
