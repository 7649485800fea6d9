' Builds the tab-separated summary lines for a team's scored tag, and for a combination course
' also merges the team's part-course lines into one combined line before writing summary files.
' BasicOfflineTutor drives the sequence: it selects the matching raw tag file in List1, scores it,
' prints it and then calls ComboDoSummaryFiles, which uses MakeSummaryLine, DoSummaryFiles and
' ComboSummary. These routines pass data through shared fields on Code (CURRENT_LINE, BYTE0,
' CONDENSED, CURRENTCOURSE, MESSAGE4) and on the form (SummaryLine), so call order decides what
' each one reads. LoadList1 and LoadList2 fill the file lists sorted by number and by time, and
' AddTeamTagPairs records one team, total and tag entry per scored file.
Imports System.IO
Imports System.Windows

Partial Public Class ReadTags
    Inherits Window

    '======================================================================================================================
    Private Sub ComboSummary()
        ' When ERRORTRAP is set, failing statements are skipped and the routine runs on; the
        ' Err.Number check at the end then logs under SUBMESSAGE. This pattern repeats in every
        ' routine here.
        If Code.ERRORTRAP Then On Error Resume Next
        ReDim ComboScoredFiles(0)
        Dim I, sep As Integer
        Dim gross, pass1, pen As Long
        Dim temptags As String
        Dim finTime, tempTime As Date
        Dim withdr As Boolean
        ' Keeps only lines starting with the team number followed by "(", the form MakeSummaryLine
        ' gives part-course lines in a combo run. Slot 0 of ComboScoredFiles is left empty.
        For I = 1 To UBound(Code.SCORERAMFILE)
            If Strings.Left(Code.SCORERAMFILE(I), Len(Code.TAGTEAMNUMBER) + 1) =
                    Code.TAGTEAMNUMBER & "(" Then
                ReDim Preserve ComboScoredFiles(UBound(ComboScoredFiles) + 1)
                ComboScoredFiles(UBound(ComboScoredFiles)) = Code.SCORERAMFILE(I)
            End If
        Next I
        gross = 0 : pass1 = 0 : pen = 0
        temptags = ""
        finTime = New Date(1943, 6, 14, 8, 29, 59, 900)
        withdr = False
        For I = 1 To UBound(ComboScoredFiles)
            Code.CURRENT_LINE = ComboScoredFiles(I)
            ' Fields are read in summary-line order: three calls reach the gross column, the next
            ' the penalty column, the next the net "Points." column, then finish and tags.
            Code.Strip1Tab()
            Code.Strip1Tab()
            Code.Strip1Tab()
            gross = gross + CLng(Val(Code.BYTE0))
            ' A withdrawn line holds gross and "Withdrawn" in one field and has no penalty column,
            ' so the penalty read is skipped and the field sequence stays aligned.
            If InStr(2, Code.BYTE0, "With", vbTextCompare) Then
                withdr = True
            Else
                Code.Strip1Tab()
                ' pass1 sums the penalty column, which MakeSummaryLine writes with a leading "-",
                ' so Val gives a negative number; for example "-10" adds -10.
                pass1 = pass1 + CLng(Val(Code.BYTE0))
            End If
            Code.Strip1Tab()
            ' Val reads the leading number of a field like "   45 Points." as 45, so pen
            ' accumulates net points.
            pen = pen + CLng(Val(Code.BYTE0))
            Code.Strip1Tab()
            ' Drops the seven characters of "Finish " so only the time text goes to CDate.
            Code.BYTE0 = Right(Code.BYTE0, Len(Code.BYTE0) - 7)
            tempTime = CDate(Code.BYTE0)
            ' Keeps whichever finish time is later, so the combined line reports the last part
            ' finished.
            If DateDiff("s", finTime, tempTime) > 0 Then
                finTime = tempTime
            End If
            Code.Strip1Tab()
            ' Appends each comma-separated tag with its comma, and the last one with an added
            ' comma, so parts join cleanly; "12,15" then "20" gives "12,15,20," before the
            ' trailing comma is cut below.
            Do While Code.BYTE0 <> ""
                sep = InStr(1, Code.BYTE0, ",", vbBinaryCompare)
                If sep = 0 Then
                    temptags = temptags & Code.BYTE0 & ","
                    Exit Do
                End If
                temptags = temptags & Strings.Left(Code.BYTE0, sep)
                Code.BYTE0 = Right(Code.BYTE0, Len(Code.BYTE0) - sep)
            Loop
        Next I
        If Right(temptags, 1) = "," Then
            temptags = Strings.Left(temptags, Len(temptags) - 1)
        End If
        Code.Twelve2Twentyfour(CStr(finTime))
        ' The combo course name carries ten trailing characters that are removed to get the course
        ' name used for the directory and the line.
        Code.CURRENTCOURSE = Strings.Left(Code.COMBOCOURSENAME,
                Len(Code.COMBOCOURSENAME) - 10)
        Code.DIRNAME = "Course " & Code.CURRENTCOURSE
        ' DoesDirectoryExist reads DIRNAME and sets DIREXISTS; a missing course directory is
        ' created under PARENTPATH before summary files are written.
        Code.DoesDirectoryExist()
        If Not Code.DIREXISTS Then
            Code.DUMMYLINE = Code.PARENTPATH & "\" & Code.DIRNAME
            My.Computer.FileSystem.CreateDirectory(Code.DUMMYLINE)
        End If
        ' pass1 is already negative, so it is written without a sign; net points are right-aligned
        ' to five characters.
        SummaryLine = Code.TAGTEAMNUMBER & vbTab & "CRS " & Code.CURRENTCOURSE & vbTab &
                CStr(gross) & vbTab & CStr(pass1) & vbTab & Right("     " & CStr(pen), 5) &
                " Points." & vbTab & "Finish " & Code.MESSAGE4 & vbTab & temptags
        ' Any withdrawn part makes the whole combined line withdrawn with zero points, though
        ' gross still sums every part.
        If withdr Then
            SummaryLine = Code.TAGTEAMNUMBER & vbTab & "CRS " & Code.CURRENTCOURSE & vbTab &
                CStr(gross) & "  Withdrawn" & vbTab & "    0 Points." & vbTab & "Finish " &
                Code.MESSAGE4 & vbTab & temptags
        End If
        ' COMBORESULTS is raised only around this DoSummaryFiles call, so the part-course writes
        ' elsewhere see it False.
        Code.COMBORESULTS = True
        DoSummaryFiles()
        Code.COMBORESULTS = False
        Code.SUBMESSAGE = "ReadTags.ComboSummary"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
    '======================================================================================================================
    Private Sub ComboDoSummaryFiles()
        If Code.ERRORTRAP Then On Error Resume Next
        Dim tempCourse, tempFin As String
        Dim tempCondensed As String
        'establish summary line for combo course
        tempCondensed = Code.CONDENSED
        tempCourse = Code.CURRENTCOURSE
        tempFin = Code.MESSAGE4
        If Code.ComboON Then
            ' Tagging CONDENSED with "(part course)" makes MakeSummaryLine prefix the team with
            ' that suffix, giving the line form ComboSummary gathers.
            Code.CONDENSED = Code.CONDENSED & "(" & Code.CURRENTCOURSE & ")"
            Code.CURRENTCOURSE = Code.COMBOCOURSENAME
            ' MESSAGE4 is reset to the saved finish before each MakeSummaryLine so both lines
            ' start from the same finish text.
            Code.MESSAGE4 = tempFin
            MakeSummaryLine()
            DoSummaryFiles()
            ' Runs after the combo-course line is written so its part line is available to
            ' ComboSummary among the scored lines.
            ComboSummary()
        End If
        'establish summary line for part course
        Code.CONDENSED = tempCondensed
        Code.CURRENTCOURSE = tempCourse
        Code.MESSAGE4 = tempFin
        MakeSummaryLine()
        DoSummaryFiles()
        Code.SUBMESSAGE = "ReadTags.ComboDoSummaryFiles"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
    '======================================================================================================================
    Private Sub MakeSummaryLine()
        If Code.ERRORTRAP Then On Error Resume Next
        'output to summary file
        Code.TAGNUM = Code.CONDENSED
        Dim tagSplit As Integer
        ' Strips one leading character per pass while any underscore remains, keeping only text
        ' after the last underscore; "12_34(5)" becomes "34(5)".
        Do While True
            tagSplit = InStr(1, Code.TAGNUM, "_", vbBinaryCompare)
            If tagSplit = 0 Then Exit Do
            Code.TAGNUM = Right(Code.TAGNUM, Len(Code.TAGNUM) - 1)
        Loop
        If Strings.Left(Code.TAGNUM, 1) = " " Then Code.TAGNUM = Right(Code.TAGNUM, Len(Code.TAGNUM) - 1)
        Code.Twelve2Twentyfour(Code.LASTFINISH)
        'note we use team number and not team and tag here, team = team_tag
        Dim team As String = Code.TAGTEAMNUMBER
        ' Any "(…)" suffix in TAGNUM is appended to the team number, so "34(5)" turns team "12"
        ' into "12(5)".
        tagSplit = InStr(1, Code.TAGNUM, "(", vbTextCompare)
        If tagSplit <> 0 Then team = team &
                Right(Code.TAGNUM, Len(Code.TAGNUM) - tagSplit + 1)
        Dim sign As String = "-"
        ' The penalty column shows "-" plus the deduction, or a blank sign when there is none;
        ' FinishScore 50 and NETSCORE 40 give "-10".
        If FinishScore - Code.NETSCORE = 0 Then sign = " "
        ' Manual score is added to both gross and net: FinishScore 50, ManualScore 5, NETSCORE 40
        ' give gross 55 and "   45 Points.".
        SummaryLine = team & vbTab & "CRS " & Code.CURRENTCOURSE & vbTab &
            (FinishScore + ManualScore) & vbTab & sign & (FinishScore - Code.NETSCORE) & vbTab &
            Right("     " & CStr(Code.NETSCORE + ManualScore), 5) & " Points." & vbTab &
            "Finish " & Code.MESSAGE4 & vbTab & Code.TAGNUM
        ' A withdrawn line replaces the penalty and points columns with "Withdrawn" and zero
        ' points, and its gross leaves out ManualScore.
        If WithDrawn Then SummaryLine = team & vbTab & "CRS " & Code.CURRENTCOURSE & vbTab &
        CStr(FinishScore) & "  Withdrawn" & vbTab & "    0 Points." & vbTab & "Finish " &
        Code.MESSAGE4 & vbTab & Code.TAGNUM
        'deal with Total Team Scores
        If Code.ComboON Then
            Dim sum As String = Code.TAGTEAMNUMBER & vbTab & "CRS " & Code.CURRENTCOURSE & vbTab &
            CStr(TeamGross) & vbTab & sign & CStr(TeamPenalty) & vbTab & Right("     " & CStr(
            TeamNet), 5) & " Points." & vbTab & "Finish " & Code.MESSAGE4 & vbTab & teamTags
        End If
        Code.SUBMESSAGE = "ReadTags.MakeSummaryLine"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
    Sub BasicOfflineTutor()
        If Code.ERRORTRAP Then On Error Resume Next
        Dim s As String
        LoadList1()
        Dim I, j As Integer
        For I = 0 To List1.Items.Count - 1
            s = List1.Items.Item(I).ToString
            List1.SelectedItems.Remove(List1.Items(I))
            ' An empty CONDENSED is skipped because InStr with an empty search string would match
            ' every item.
            If Code.CONDENSED <> "" Then
                If InStr(1, s, Code.CONDENSED, vbTextCompare) Then
                    j = I
                    List1.SelectedItems.Add(List1.Items(j))
                    ' In easy tutorial mode CONDENSED becomes the matched file name without its
                    ' last four characters, so later steps use the full name.
                    If Code.EASYTUTORIAL Then
                        Code.CONDENSED = Strings.Left(s, Len(s) - 4)
                    End If
                End If
            End If
        Next I

        ' With ComboON off, ComboDoSummaryFiles writes only the part-course line.
        Code.ComboON = False
        Code.COMBORESULTS = False
        ' Scoring, saving, printing and summary writing run in this order, each working on the
        ' state left by the one before.
        New_Tag_Scoring()
        SaveScoredTag()
        NetworkMessageGiven = False
        PrintTagTeamResult()
        ComboDoSummaryFiles()
        Code.SUBMESSAGE = "ReadTags.BasicOfflineTutor"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
    '======================================================================================================================
    Private Sub LoadList1()
        If Code.ERRORTRAP Then On Error Resume Next
        ReDim RawTagsDirList(0)
        Code.DIRNAME = "RawTags"
        Code.DoesDirectoryExist()
        ' If RawTags is missing the routine leaves at once and List1 keeps its previous items.
        If Not Code.DIREXISTS Then Exit Sub
        Dim DIRNAMETEMP As String = Code.PARENTPATH & "\RawTags"
        Dim rfile As String
        For Each foundFile As String In IO.Directory.GetFiles(DIRNAMETEMP)
            rfile = foundFile
            Dim last As Integer = InStrRev(rfile, "\")
            rfile = Right(rfile, Len(rfile) - last)
            ReDim Preserve RawTagsDirList(UBound(RawTagsDirList) + 1)
            RawTagsDirList(UBound(RawTagsDirList)) = rfile
        Next
        List1.Items.Clear()
        Dim Ibis, I, lowerLimit, upperLimit, cntr As Integer
        Dim DUMMYLINE1, intval As Long
        ' Binary insertion sort by each file name's leading number; the first file and names with
        ' no leading number are added at the end.
        For Ibis = 1 To UBound(RawTagsDirList)
            DIRNAMETEMP = RawTagsDirList(Ibis)
            DUMMYLINE1 = CLng(Val(DIRNAMETEMP))
            upperLimit = List1.Items.Count()
            If upperLimit = 0 Or DUMMYLINE1 = 0 Then
                List1.Items.Add(DIRNAMETEMP)
                GoTo 21
            End If
            lowerLimit = 0
            ' Narrows the range until both limits meet; on equal numbers lowerLimit still
            ' advances, so a duplicate goes after existing ones. With items 3 and 7, key 5 ends at
            ' position 1.
            Do While lowerLimit < upperLimit
                cntr = Fix((lowerLimit + upperLimit) / 2)
                intval = CLng(Val(List1.Items.Item(cntr)))
                If intval >= DUMMYLINE1 Then upperLimit = cntr
                If intval <= DUMMYLINE1 Then
                    If lowerLimit = cntr Then
                        lowerLimit = lowerLimit + 1
                    Else
                        lowerLimit = cntr
                    End If
                End If
            Loop
            If lowerLimit >= upperLimit Then
                List1.Items.Insert(lowerLimit, DIRNAMETEMP)
            Else
                List1.Items.Insert(lowerLimit, DIRNAMETEMP)
            End If
21:
        Next Ibis
        ' Pads with blank items until the list holds at least seventeen entries.
        Do While True
            If List1.Items.Count > 16 Then Exit Do
            List1.Items.Add("")
        Loop
        Code.SUBMESSAGE = "ReadTags.LoadList1"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
    '===================================================================================================================
    Private Sub LoadList2()
        If Code.ERRORTRAP Then On Error Resume Next
        ReDim RawTagsDirList2(0)
        Dim I, newfile As Integer
        Dim D, U, V, W, fileTime As Long
        Dim temps, rfile As String
        Dim FILENUM As Integer
        Dim SortedFiles(0) As RawFileIndex
        ReDim RawDebugFiles(0)
        ' Nothing is loaded or logged when the debug raw tags folder does not exist, and
        ' RawDebugFiles stays with only slot 0.
        If My.Computer.FileSystem.DirectoryExists(DebugRawTagsPath) Then
            temps = DebugRawTagsPath
            For Each foundFile As String In IO.Directory.GetFiles(DebugRawTagsPath)
                Dim tempTime As DateTime = FileIO.FileSystem.GetFileInfo(foundFile).LastWriteTime()
                rfile = foundFile
                Dim PARENTPATH1 As Integer = InStrRev(foundFile, "\")
                rfile = Right(foundFile, Len(foundFile) - PARENTPATH1)
                FILENUM = FreeFile()
                FileOpen(FILENUM, foundFile, OpenMode.Input)
                temps = ""
                ' Keeps the last line before "END" (or end of file), which holds the time used to
                ' order the file.
                Do While Not EOF(FILENUM)
                    Code.CURRENT_LINE = LineInput(FILENUM)
                    If Code.CURRENT_LINE = "END" Then Exit Do
                    temps = Code.CURRENT_LINE
                Loop
                FileClose(FILENUM)
                D = 0
                ' Lines shorter than 18 characters get time 0 and so sort first. Otherwise fields
                ' are cut by fixed offsets: after five leading characters, "0001 02:03:04" gives
                ' 86400 + 7200 + 180 + 4 = 93784 seconds.
                If Len(temps) < 18 Then
                    fileTime = 0
                Else
                    temps = Right(temps, Len(temps) - 5)
                    Code.BYTE8 = Strings.Left(temps, 4)
                    D = CLng(Val(Code.BYTE8) * 86400)
                    temps = Right(temps, Len(temps) - 5)
                    Code.BYTE8 = Strings.Left(temps, 2)
                    U = CLng(Val(Code.BYTE8) * 3600)
                    temps = Right(temps, Len(temps) - 3)
                    Code.BYTE8 = (Strings.Left(temps, 2))
                    V = CLng(Val(Code.BYTE8) * 60)
                    temps = Right(temps, Len(temps) - 3)
                    Code.BYTE8 = (temps)
                    W = CLng(Val(Code.BYTE8))
                    fileTime = D + U + V + W
                End If
                ' Slot 0 of SortedFiles is a blank entry with time 0; real entries start at index
                ' 1.
                If UBound(SortedFiles) = 0 Then
                    ReDim Preserve SortedFiles(UBound(SortedFiles) + 1)
                    SortedFiles(UBound(SortedFiles)).RawFileName = rfile
                    SortedFiles(UBound(SortedFiles)).FileTime = fileTime
                Else
                    Dim Found As Boolean = False
                    For I = 0 To UBound(SortedFiles)
                        ' Inserts before the first entry with a strictly later time, shifting the
                        ' rest up one, so equal times keep their read order.
                        If SortedFiles(I).FileTime > fileTime Then
                            ReDim Preserve SortedFiles(UBound(SortedFiles) + 1)
                            For newfile = UBound(SortedFiles) To I + 1 Step -1
                                SortedFiles(newfile) = SortedFiles(newfile - 1)
                            Next newfile
                            SortedFiles(I).RawFileName = rfile
                            SortedFiles(I).FileTime = fileTime
                            Found = True
                            Exit For
                        End If
                    Next I
                    If Not Found Then
                        ReDim Preserve SortedFiles(UBound(SortedFiles) + 1)
                        SortedFiles(UBound(SortedFiles)).RawFileName = rfile
                        SortedFiles(UBound(SortedFiles)).FileTime = fileTime
                    End If
                End If
            Next
            List2.Items.Clear()
            ' RawDebugFiles mirrors SortedFiles index for index, so a List2 position matches
            ' RawDebugFiles at that position plus one.
            ReDim RawDebugFiles(UBound(SortedFiles))
            For I = 1 To UBound(SortedFiles)
                RawDebugFiles(I) = SortedFiles(I)
                List2.Items.Add(SortedFiles(I).RawFileName)
            Next I
            Do While True
                If List2.Items.Count > 16 Then Exit Do
                List2.Items.Add("")
            Loop
            Code.SUBMESSAGE = "ReadTags.LoadList2"
            If Err.Number Then Code.ADDtoLOG()
        End If
    End Sub
    '======================================================================================================================
    Private Sub AddTeamTagPairs()
        If Code.ERRORTRAP Then On Error Resume Next
        Dim FILENUM As Integer = FreeFile()
        Dim totaltime As String = "0"
        Dim preScoreDeduct1 As String
        Dim I, preScoreDeduct As Integer
        preScoreDeduct = 0
        Code.BYTE7 = ThisFile
        ' LoadScoredTag2RAM reads the file named in BYTE7 into ScoredRamLines, which is scanned
        ' here.
        LoadScoredTag2RAM()
        For I = 1 To UBound(ScoredRamLines)
            Code.CURRENT_LINE = ScoredRamLines(I)
            ' A "Your" line carries a deduction found after its first 30 characters; it counts
            ' only if it comes before the FINAL line, since the scan stops there.
            If Strings.Left(Code.CURRENT_LINE, 4) = "Your" Then
                Code.CURRENT_LINE = Right(Code.CURRENT_LINE, Len(Code.CURRENT_LINE) - 30)
                Code.GetDelimitedText()
                preScoreDeduct = CInt(Val(Code.BYTE0))
            End If
            ' The total is the text after 14 characters plus the deduction; if no FINAL line
            ' exists, totaltime stays "0".
            If InStr(1, Code.CURRENT_LINE, "FINAL", vbTextCompare) Then
                totaltime = Right(Code.CURRENT_LINE, Len(Code.CURRENT_LINE) - 14)
                LocalScore = CInt(Val(totaltime)) + preScoreDeduct
                totaltime = CStr(LocalScore)
                totaltime = Trim(totaltime)
                Exit For
            End If

        Next I
        Label3.Content = ThisFile
        Label10.Visibility = Visibility.Hidden
        Label11.Visibility = Visibility.Hidden
        Label12.Visibility = Visibility.Hidden
        RogaineID.DoEvents()
        Code.TEAMANDTAG = Strings.Left(ThisFile, Len(ThisFile) - 4)
        ' Keeps the first seven characters of the team-and-tag name and trims the spaces after
        ' them, so a name whose later part is "  7" rejoins as the seven characters plus "7".
        preScoreDeduct1 = Strings.Left(Code.TEAMANDTAG, 7)
        Dim preTagTeam As String = Right(Code.TEAMANDTAG, Len(Code.TEAMANDTAG) - 7)
        preTagTeam = Trim(preTagTeam)
        Code.TEAMANDTAG = preScoreDeduct1 & preTagTeam
        ' SPLITteam separates TEAMANDTAG into TEAMONLY and TAGONLY for the tab-separated entry
        ' added to TeamTagPairs.
        Code.SPLITteam()
        ReDim Preserve TeamTagPairs(UBound(TeamTagPairs) + 1)
        TeamTagPairs(UBound(TeamTagPairs)) = Code.TEAMONLY & vbTab & totaltime & vbTab & Code.TAGONLY
        Code.SUBMESSAGE = "ReadTags.AddTeamTagPairs"
        If Err.Number Then Code.ADDtoLOG()
    End Sub
End Class
