Imports System
Imports System.IO
Imports System.Threading.Thread
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits System.Windows.Window

    '
    'these are for FILE Control to move stuff to another computer
    '

    Private Sub SaveScoredTag()
        If ERRORTRAP Then On Error Resume Next

        ' The header copy below reads TAGLINES(1) to TAGLINES(3), so shorter arrays are skipped.
        If UBound(TAGLINES) < 3 Then Exit Sub
        '
        ReDim PrintTagLines(3)
        For I = 1 To 3
            PrintTagLines(I) = TAGLINES(I)
        Next I
        Dim Start As Integer = 4
        If KillBeforeBrief Or ComboON Then Start = FirstTagPrintLine
        If ComboON = True And ComboCount > 1 Then
            Start = FirstTagPrintLine - 2
        End If
        '

        For I = Start To UBound(TAGLINES)
            ReDim Preserve PrintTagLines(0 To UBound(PrintTagLines) + 1)
            PrintTagLines(UBound(PrintTagLines)) = TAGLINES(I)
        Next I

        'OK ready to save
        '---save the original tag file---
        DIRNAME = "Course " & CURRENTCOURSE
        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 15 ")
        End If
        DoesDirectoryExist()  'this tests to see if current course directory is present.
        'If found returns with DIREXISTS True. If not, returns with False
        If DIREXISTS = False Then
            'then the Course folder needs to be made
            DUMMYLINE = PARENTPATH & "\" & DIRNAME
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If
        'time to write the file. But we are defining the newfilename according to CONDENSED
        Dim NewName As String
        NewName = PARENTPATH & "\" & DIRNAME & "\" & CONDENSED & ".txt"
        Dim filestat As Boolean
        filestat = My.Computer.FileSystem.FileExists(NewName)
        ' Any existing file is deleted first, so each rescoring replaces the earlier result
        ' instead of adding to it.
        If filestat Then My.Computer.FileSystem.DeleteFile(NewName)

        'this is for transfering files via network. This first file is NOT actually transfered.
        NewName = PARENTPATH & "\ScoredTags\" & CONDENSED & ".txt"
        filestat = My.Computer.FileSystem.FileExists(NewName)
        If filestat Then My.Computer.FileSystem.DeleteFile(NewName)
        'THIS IS THE FILE THAT IS ACTUALLY WRITTEN -- BUT WITH A DIFFERENT NAME
        Dim FNQ As String 'filename we are about to construct
        FNQ = CONDENSED
        Dim X As Integer
        ' Only the first space is removed, so "Red Team A" becomes "RedTeam A". This name is used
        ' for every copy written below.
        X = InStr(1, FNQ, " ", vbTextCompare)
        If X <> 0 Then
            FNQ = Microsoft.VisualBasic.Left(FNQ, X - 1) & Right(FNQ, Len(FNQ) - X)
        End If
        FNQprintfile = FNQ
        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 16 ")
        End If
        THISFILENAME = DIRNAME & "\" & FNQ & ".txt"
        WriteRamAndFile()
        BYTE0 = FNQ  ' this is used for the reprint option
        BYTE1 = CONDENSED

        'If we are scrolling through an older set then a "real" result is NOT saved
        If Printing.ScrollRescoring = False Then NetworkCourseScoredWrite() '6/2/16
        '---now should we write another file and if so, in what format?---
        If ComboON = True And UCase(ThisCourse) <> "SETTER" Then
            DIRNAME = "Course " & COMBOCOURSENAME ' I think this is the Combo course name NOT just the team's current course
            DoesDirectoryExist()  'this tests to see if current course directory is present.
            'If found returns with DIREXISTS True. If not, returns with False
            If DIREXISTS = False Then
                'then the Course folder needs to be made
                DUMMYLINE = PARENTPATH & "\" & DIRNAME
                My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
            End If
            'Try this with a combo file name part, but only for the lines, 
            THISFILENAME = DIRNAME & "\" & FNQ & "(" & CURRENTCOURSE & ").txt" '20/9/2018
            WriteRamAndFile()
            BYTE0 = FNQ  ' this is used for the reprint option
            '6/2/2016 Note THATH the network file ONLY needs the condensed team name. The other info is there but UNUSED!!
            If Printing.ScrollRescoring = False Then NetworkComboScoredWrite() '6/2/16
        End If

        'PUT THE FilenameSTRING ON THE TOP OF THE FILE AND RAMFILE
        '----Do all new format files
        If ComboON = True Then
            ' Combo files carry the course in brackets, so the same team's tags on different
            ' courses get different names in ScoredTags.
            THISFILENAME = "ScoredTags\" & FNQ & "(" & CURRENTCOURSE & ").txt"
        Else
            THISFILENAME = "ScoredTags\" & FNQ & ".txt" '20/9/2018  ".txt"
        End If

        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 17 ")
        End If
        ' Element 0 holds the path and elements 1 to n-1 the print lines, so the last
        ' PrintTagLines entry is not stored. For example, PrintTagLines(0 To 10) gives
        ' ScoreForStorage(0 To 9).
        ReDim ScoreForStorage(UBound(PrintTagLines) - 1)
        ScoreForStorage(0) = THISFILENAME

        For I = 1 To UBound(PrintTagLines) - 1
            ScoreForStorage(I) = PrintTagLines(I)
        Next
        WriteRamAndFile()
        'write the one file that is designed to store all scored tags for printing later
        'CURRENTCOURSE should have its correct value.
        If Printing.ScrollRescoring = False And UCase(ThisCourse) <> "SETTER" Then NetworkScoredWrite() '6/2/16

        If UCase(ThisCourse) <> "SETTER" Then StoreThisScore()

        'if we are rescoring the whole event then make sure that BOTH courses are actually printed
        '24/9/2018 - This has been a problem for a long time. BUT Only for this team alone. SO if rescore all is on make sure this file is in
        If RESCOREALL = True Then
            'test to see if this name is alsready in the names
            If UBound(SCOREDDIRECTORYFILENAMES) > 0 Then
                filestat = False
                For I = 1 To UBound(SCOREDDIRECTORYFILENAMES)
                    If SCOREDDIRECTORYFILENAMES(I) = "\" & FNQ & ".txt" Then
                        filestat = True
                        Exit For
                    End If
                Next I
                If filestat = False Then 'this file has not already been written, so add it to the end of stack
                    ReDim Preserve SCOREDDIRECTORYFILENAMES(0 To UBound(SCOREDDIRECTORYFILENAMES) + 1)
                    SCOREDDIRECTORYFILENAMES(UBound(SCOREDDIRECTORYFILENAMES)) = "\" & FNQ & ".txt"
                End If
            End If
        End If

        SUBMESSAGE = "ReadTags.SaveScoredTag"
        ' On Error Resume Next keeps going after failures, so only the last error is logged here,
        ' under this routine's name.
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub PrintTagTeamResult()
        If ERRORTRAP Then On Error Resume Next

        '=================================================================
        'ALL THIS IS for the purpose of checking to see if there are any different scores on found tags
        '=================================================================
        ReDim DEBUGPRINTLINES(0)

        Dim WANTSCORE As Integer, LowScore As Integer, HighScore As Integer, J As Integer, BYTE9 As Integer
        Dim CUT1 As Integer, GOTDIFF As Boolean, ALLOK As Boolean, DumBoolean4 As Boolean
        Dim DUMMY12 As String = ""
        Dim BYTE2 As String, BYTE3 As String, BYTE4 As String, DUMMY11 As String, DUMMY13 As String
        Dim DateDifference As Long
        'Collect up all the scored tags and place in long line
        '--Look for matches to the current tag to see if they are same teams earlier.
        CURRENT_LINE = TAGLINES(1)
        GetTabDelimitedText()  'this gets the teamname
        LocalTeam = ""
        ' The team name follows the first 9 characters of BYTE0. The length test avoids a negative
        ' length for Right, and a 9-character BYTE0 gives an empty name.
        If Len(BYTE0) > 8 Then LocalTeam = Right(BYTE0, (Len(BYTE0) - 9))
        'now get the new tag number
        LOCALTAG = ""
        CURRENT_LINE = TAGLINES(1)
        GetTabDelimitedText() 'this gets the Tag
        ' The tag is characters 11 to 14 of the line, so at least 14 characters are needed.
        If Len(CURRENT_LINE) > 13 Then LOCALTAG = Right(Microsoft.VisualBasic.Left(CURRENT_LINE, 14), 4)
        If LOCALTAG <> "" And LocalTeam <> "" Then
            'the current course of compare is the SAME AS THE CURRENT COURSE of THIS TEAM!!!
            'so we must get the original saved course for this team alone!
            ChainCourse = ""
            ' Dropping CUT1 + 6 characters removes everything up to "Course" and the one character
            ' after it.
            CUT1 = InStr(CURRENT_LINE, "Course", vbTextCompare)
            If CUT1 <> 0 Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - CUT1 - 6)
                CUT1 = InStr(CURRENT_LINE, "chain", vbTextCompare)
                If CUT1 <> 0 Then
                    GetDelimitedText()
                    ChainCourse = "(" & Trim(CURRENT_LINE) & ")"
                End If
            End If
            ProgressBarOK = True
            WhoScoredInTeam()     'this routine returns with an ARRAY in TagsScoredINTEAM()
            ' WhoScoredInTeam can clear ProgressBarOK. ChainCourse is reset on this exit as well
            ' as at the end.
            If ProgressBarOK = False Then
                ChainCourse = ""
                Exit Sub
            End If
        End If
        '---Try this
        'the Print check box has been changed so that only ONE check box works, but depending on whether combo or single 
        If (Check1.IsChecked = True Or PrintChecked = True) And Check2.IsChecked = False Then
            '---End try
            TeamNameString = ""
            CURRENT_LINE = TAGLINES(1)
            GetTabDelimitedText()  'this gets the teamname
            LocalTeam = ""
            If Len(BYTE0) > 8 Then LocalTeam = Right(BYTE0, (Len(BYTE0) - 9))
            If LocalTeam <> "" Then TeamNamesFromTagFile()


            ' And binds tighter than Or, so this reads as (team printout unchecked And unscored
            ' list not empty) Or no team name. An empty team name always takes the single-file
            ' branch.
            If MnuTeamPrintout.IsChecked = False And UnScoredTagList <> "" Or LocalTeam = "" Then
                'unscoredtaglist is the list of tags NOT YET SCORED in this team's course
                BasisLine = ""
                ' The team name is padded with underscores or cut to exactly 7 characters. For
                ' example, team "Emu" with tag "0042" gives "Emu____0042.txt".
                FileLine = Microsoft.VisualBasic.Left(LocalTeam & "_______", 7) & LOCALTAG & ".txt"
                If ComboON = True Then FileLine = Microsoft.VisualBasic.Left(LocalTeam & "_______", 7) & LOCALTAG & "(" & CURRENTCOURSE & ").txt"
                PrintScoredFile()
            Else
                'NOW in this version we have ALREADY scored a tag for this team.
                'if there are any then print them out ONE time only.
                'If the scored tag has options then we need to make sure the CORRECT score is printed
                'so stop here and look at the list before proceeding ---
                LOCALTAG = ""
                If Len(CURRENT_LINE) > 13 Then LOCALTAG = Right(Microsoft.VisualBasic.Left(CURRENT_LINE, 14), 4)

                If LOCALTAG <> "" And LocalTeam <> "" Then
                    'the current course of compare is the SAME AS THE CURRENT COURSE of THIS TEAM!!!
                    'so we must get the original saved course for this team alone!
                    FindScoredTeams()
                    ' this gets an array in TeamTagString for the CURRENT TEAM AND TAG ONLY
                    'IT WILL BE of the form "L & H   38b  5   9:52am,12"
                    '8/12/2012 There could also be an ARRAY if a team tag has been scored more than once

                    For I = 1 To UBound(TeamTagString)
                        BYTE8 = TeamTagString(I) ' this will contain something like "All Wombats    22   5   17:33:20,13"
                        ' Only lines that start with the team name and current course in brackets
                        ' match, compared without case.
                        If (InStr(1, TeamTagString(I), LocalTeam & "(" & CURRENTCOURSE & ")", vbTextCompare)) = 1 Then

                            CURRENT_LINE = TeamTagString(I)
                            StripToTab()
                            'Then WANT to strip off the tag number
                            WANTSCORE = 1
                            Do
                                If Microsoft.VisualBasic.Left(CURRENT_LINE, 1) = "," Then WANTSCORE += 1 'this has both number & tab
                                CURRENT_LINE = Right(CURRENT_LINE, (Len(CURRENT_LINE) - 1))
                            Loop Until Len(CURRENT_LINE) < 4
                            Exit For
                        End If
                    Next I
                End If
                '-----the same line may also be present many times
                If UBound(TagsScored) = WANTSCORE Or ManualPrint = True Then  'it is possible that ALL tags scored WAS the same.
                    'So we want to print the highest & lowest time scored and print
                    DUMMY11 = ""
                    LowestLine = TagsScored(1)
                    HighestLine = LowestLine
                    LowScore = 2000000
                    HighScore = -2000000
                    GOTDIFF = False
                    DUMMY12 = ""
                    BYTE4 = ""
                    'first 12 hours is also cause for concern
                    LowestTime = "1/01/2500 11:00:00 AM"
                    HighestTime = "1/01/1900 11:00:00 AM"
                    DumBoolean4 = False
                    For J = 1 To UBound(TagsScored)
                        ALLOK = False
                        CURRENT_LINE = TagsScored(J)
                        StripToTab() 'this gets rid of the teamname
                        StripToTab() 'and tagnumber
                        ' Lines marked IGNORE are left out of the high, low and time comparisons.
                        ' They are still added to the DUMMY11 list of tags.
                        If InStr(UCase(BYTE0), "IGNORE", CompareMethod.Text) <> 0 Then ALLOK = True
                        '31/12/2018 also high and low should ignore a withdrawal
                        If Right(BYTE0, 10) = "Withdrawn." Then GOTDIFF = True
                        ' Val reads only the leading number, so a field with no number scores 0.
                        BYTE9 = CInt(Val(BYTE0))
                        StripToTab()
                        BYTE3 = BYTE0
                        StripToTab()
                        BYTE2 = BYTE0
                        If InStr(CURRENT_LINE, "different", CompareMethod.Text) <> 0 Then DumBoolean4 = True
                        If BYTE9 < LowScore And ALLOK = False Then 'must ignore Omits
                            LowScore = BYTE9
                            LowestLine = BYTE3
                        End If
                        If BYTE9 > HighScore And ALLOK = False Then 'must ignore Omits
                            HighScore = BYTE9
                            HighestLine = BYTE3
                        End If
                        DUMMY11 &= BYTE3 & ","
                        'there is some important dating and time stuff to be added here.
                        If ALLOK = False Then
                            If IsDate(HighestTime) And IsDate(BYTE2) Then
                                ' A difference of zero or more seconds also counts, so on equal
                                ' finish times the later entry in TagsScored decides BYTE4.
                                DateDifference = DateDiff("s", CDate(HighestTime), CDate(BYTE2))
                                If DateDifference >= 0 Then
                                    HighestTime = BYTE2
                                    BYTE4 = BYTE3 'this needs to be the right one in multiple.
                                End If
                            End If
                            If IsDate(BYTE2) And IsDate(LowestTime) Then
                                'test for lowest time tag if all omits and equals to be printed
                                DateDifference = DateDiff("s", CDate(LowestTime), CDate(BYTE2))
                                If DateDifference <= 0 Then LowestTime = BYTE2
                            End If
                        End If
                        If GOTDIFF = True Then DUMMY12 = LowestLine
                        If DUMMY12 <> "" Then
                            LowScore = 0
                            HighScore = 0
                        End If
                    Next J
                    'they must be written in several lines.
                    'ALSO, if all scores are equal then it has to decide on WHICH tag to print
                    'if there are differences then the highest score is the one that is WRONG!
                    Dim USEDLOT As Boolean
                    USEDLOT = False
                    ' USEDLOT saves the caller's USEMAXSCORE so that ALLOWMAXSCORE forces maximum
                    ' scoring only for this call. The saved value is restored after printing.
                    If USEMAXSCORE = True Then USEDLOT = True 'test if we need to fix this
                    If ALLOWMAXSCORE = True Then USEMAXSCORE = True
                    ' With USEMAXSCORE the highest tag is printed first as the valid one.
                    ' Otherwise the lowest tag is printed first.
                    If HighScore > LowScore And USEMAXSCORE = True Then
                        BasisLine = "TEAM " & LocalTeam & " scores are NOT equal. HIGHEST Tag is valid and printed here. Lowest Tag follows."
                        FileLine = HighestLine
                        PrintScoredFile()
                        BasisLine = "TEAM " & LocalTeam & " scores are NOT equal. This is LOWEST Tag scored. Highest score is recognised."
                        FileLine = LowestLine
                        PrintScoredFile()
                    ElseIf HighScore > LowScore And USEMAXSCORE = False Then
                        BasisLine = "TEAM " & LocalTeam & " scores are NOT equal. LOWEST Tag is valid and printed here. Highest Tag follows."
                        FileLine = LowestLine
                        PrintScoredFile()
                        BasisLine = "TEAM " & LocalTeam & " scores are NOT equal. This is HIGHEST Tag scored. Lowest score is recognised."
                        FileLine = HighestLine
                        PrintScoredFile()
                    ElseIf UBound(TagsScored) > 1 Then
                        If DumBoolean4 = True Then
                            BasisLine = "TEAM " & LocalTeam & " has equal scores given, but there are differences. Scoring tag printed, followed by others."
                            FileLine = BYTE4
                            If DUMMY12 <> "" Then FileLine = DUMMY12
                            PrintScoredFile()
                            'ALSO this need a series of lines with all the others printed
                            DUMMY13 = Replace(DUMMY11, FileLine & ",", "")

                            Do
                                CUT1 = InStr(DUMMY13, ",")
                                ' An entry must have at least one character before its comma. The
                                ' loop stops at the first empty entry or when no comma is left.
                                If CUT1 >= 2 Then
                                    FileLine = Microsoft.VisualBasic.Left(DUMMY13, CUT1 - 1)
                                    DUMMY13 = Right(DUMMY13, Len(DUMMY13) - CUT1)
                                    BasisLine = "Tag" & FileLine & " "
                                    PrintScoredFile()
                                End If
                            Loop Until CUT1 < 2

                        Else
                            BasisLine = "TEAM " & LocalTeam & " scores are all equal. Printing Tag with latest Finish time."
                            FileLine = BYTE4 'which is the Tag with latest finish time.
                            If DUMMY12 <> "" Then FileLine = DUMMY12
                            PrintScoredFile()
                        End If
                    Else
                        BasisLine = "TEAM " & LocalTeam
                        FileLine = HighestLine
                        PrintScoredFile()
                    End If
                    USEMAXSCORE = False
                    If USEDLOT = True Then USEMAXSCORE = True

                End If

            End If
        End If
        ChainCourse = ""
        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 17 ")
        End If
        SUBMESSAGE = "ReadTags.PrintTagTeamResult"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub DoSummaryFiles()
        'This is doing another task namely writing the present tag score to the course summary table
        'It makes use of the data stores in TAGLINES along with FILENAMESTRING ACCUMULATED
        'FROM TOP OF THE TAG FILE          '
        'Below is original idea from XQ score. RQ score is similar but with
        '3 letters for course name at start of each line
        'The FILENAME is formed from FILENAMESTRING (team names + "-" + course name) NOT condensed as not known at this change time
        'NOW FILENAMESTRING is  the COMBO filename or the Team name for a normal score
        '.    EventName
        '.  Course   1   South Coast    First tag 72g at 10:01am
        '24 teams scored, and 0 still missing (take from FNQ score  (NOTE  94 maps = 94 compasses)
        '{Take best time of SCOREDTAG,DATE(BYTE1),TIME (byte2) Then later compare all these to get winner)
        'start insert for whole software
        'RQscore does it this way (No masses printed here)
        '.   South Coast Early rogaine
        '.
        '.    Score Values (calculate automatically)
        '.Team Name        Total Tags Done    Total time taken   MISSING tags
        '.world champions       3                21:26:12           25b 63c  49d
        '.
        '.    Designed around a 24-hour format with time of day of final control being taken
        '      Final tag scored at  24:00:00
        'Dark Angels                      2    06:55:22     Final Time 14:01:34
        '
        'Team        Tasks done    Team tag time    Tag(s) unscored      Points value

        If ERRORTRAP Then On Error Resume Next


        If CURRENTCOURSE = "Setter" Then Exit Sub

        DIRNAME = "Course " & CURRENTCOURSE
        ' The two spaces after "Course" are part of the summary file name, and the same name must
        ' be used wherever this file is read.
        THISFILENAME = DIRNAME & "\Course  " & CURRENTCOURSE & " ScoreSummary.txt"
        ' The arrays restart at index 1, so a course with no summary file begins with an empty
        ' table.
        ReDim SCOREFILE(1), SCORERAMFILE(1)
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        If ReadTagsDebug Then
            MESSAGEACTIVE = True
            MsgBox(" STEP 20 ")
        End If
        ' At this point FILEOPENED only records that the summary file exists.
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) = True Then FILEOPENED = True 'AT THIS POINT Opened signifies that it is there,
        KILLNOFILEMESSAGE = False
        Dim [ALIAS] As String 'THE FIRST PART OF FILENAME STRIPPED TO TAB
        If FILEOPENED = True Then
            'loads the un-sorted file into SCORERAMFILE
            LoadCourseTag2Ram()
            'NOW here we do loading up ram file, from it's different place, so must copy the whole file
            ReDim SCOREFILE(UBound(ScoredRamLines) + 1)
            ReDim SCORERAMFILE(UBound(ScoredRamLines) + 1)
            For J As Integer = 1 To UBound(ScoredRamLines)
                SCOREFILE(J) = ScoredRamLines(J)
                SCORERAMFILE(J) = ScoredRamLines(J)
            Next J
            '==========
        End If

        WRITE_LINE = SummaryLine
        AddScore2File() 'this first moves the scorefile to scoreramfile then adds at SCORERAMFILE(UBound..) + 1
        [ALIAS] = SCORERAMFILE(UBound(SCORERAMFILE) - 1)
        'OK, size of ramfile is now (UBound()+1)
        'We need to insert a line as the second line up from last. The last line is an EXTRA carriage return
        'I think SCORERAMFILE and SCOREFILE are the same here.
        If InStr(1, [ALIAS], "NUMBER") <> 0 And [ALIAS] <> "" Then
            'Last line contains the number of lines and the extra carriage return

            WRITE_LINE = " NUMBER OF LINES IS " & UBound(SCORERAMFILE) - 2 & vbCrLf
            SCORERAMFILE(UBound(SCORERAMFILE) - 1) = WRITE_LINE

        ElseIf [ALIAS] <> "" Then
            'the file is presumably the aggregate file then. It is in SCORERAMFILE(UBound()) and
            'add line and extra carriage return
            WRITE_LINE = " NUMBER OF LINES IS " & UBound(SCORERAMFILE) - 1 & vbCrLf
            ' With no count line yet, the count goes in the last slot and the array grows by one
            ' for the trailing blank line. An empty ALIAS writes no count.
            SCORERAMFILE(UBound(SCORERAMFILE) - 0) = WRITE_LINE
            'if this is not the first line, and the aggregate file HAS been written then ALIAS = ""
            ReDim Preserve SCORERAMFILE(UBound(SCORERAMFILE) + 1)
        End If

        WriteScoreFile()
        ' The flag is cleared once Label4 has been shown, so the warning appears once per unequal
        ' result.
        If TEAMSCORESUNEQUAL = True Then
            TEAMSCORESUNEQUAL = False
            Label4.Visibility = Windows.Visibility.Visible
        End If
        SUBMESSAGE = "ReadTags.DoSummaryFiles"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub ShowSaveButton()

        Command8.Visibility = Windows.Visibility.Visible
        Command8.Content = "SAVE"
        Command8.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Command18.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub HideSaveButton()
        If ERRORTRAP Then On Error Resume Next


        Command8.Content = "PRINT"
        Command8.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0)) 'this is yellow
        Command8.Background = New SolidColorBrush(Colors.Green)
        Command8.Visibility = Windows.Visibility.Visible
        Command18.Visibility = Windows.Visibility.Hidden
        Frame3.Visibility = Windows.Visibility.Hidden
        If DateShown Then HideDatePick()
        ChangingTime = False
        Label13.Visibility = Windows.Visibility.Hidden '31/10/16
        Vscroll1.Visibility = Windows.Visibility.Hidden
        If BASICFORM = True Then BASIC_READER.LowLightCourse()
        SUBMESSAGE = "ReadTags.HideSaveButton"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub FindBonusFiles()
        'this proc looks for any text files in the ParentFolder which begin with the name Bonus, and adds them to the list
        If ERRORTRAP Then On Error Resume Next

        ReDim BonusFiles(0)
        Dim F1 As String, FX As String, FY As String, J As Integer, CUT0 As Integer
        ' Only files directly in PARENTPATH are searched, in the order GetFiles returns them, and
        ' bonus files are applied in that order.
        For Each found As String In IO.Directory.GetFiles(PARENTPATH)
            'first make sure the full path name is removed
            F1 = found
            CUT0 = InStrRev(found, "\")
            FX = Right(found, Len(found) - CUT0)
            If InStr(1, FX, "bonus", vbTextCompare) <> 0 Then
                F1 = ""
                FY = ""
                Do Until Len(FX) = 0
                    FY = Right(FX, 1)
                    If FY <> "\" Then
                        F1 = FY & F1
                        FX = Microsoft.VisualBasic.Left(FX, Len(FX) - 1)
                    Else
                        Exit Do
                    End If
                Loop
                'F1 should now have the straight filename in it
                If Len(F1) > 9 Then
                    If UCase(Microsoft.VisualBasic.Left(F1, 5)) = "BONUS" And UCase(Right(F1, 3)) = "TXT" Then
                        ReDim Preserve BonusFiles(UBound(BonusFiles) + 1)
                        BonusFiles(UBound(BonusFiles)) = F1
                    End If
                End If
            End If
        Next
        '====================================

        If UBound(BonusFiles) = 0 Then Exit Sub
        '
        For J = 1 To UBound(BonusFiles)
            ' AddBonus takes its file from BonusFileName, so the field must be set before each
            ' call.
            BonusFileName = BonusFiles(J)
            AddBonus()
        Next J

        SUBMESSAGE = "ReadTags.FindBonusFiles"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
