' Rescores tags in the background and builds the rolling results display. For background
' rescoring, UpdateScoredFile handles one course per call, cycling through CoursesToSearch.
' ScanThisCourse finds that course's scored files whose name-and-date stamp is not in
' ScoredFileDate. The matching raw tags, and their team mates, are rescored, then
' UpdateScoredFileDates records fresh stamps. ScrollWindowShow turns SCROLLINGprint.txt into
' fixed-width lines for the scroll window, in either category or all-results layout. Helpers pass
' text through shared fields such as CURRENT_LINE, BYTE0, BYTE1 and CatString, consuming them in
' place, so the order of calls matters.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region "DECLARATIONS etc:"
    'Declarations are in PART 9 *************************

#End Region

    ''' <summary>
    ''' Each call takes the course after CourseCounter in CoursesToSearch. Raw tags whose number is
    ''' in RESCORETAGS are rescored, saved and summarised, and so is every tag listed in
    ''' OtherTagsInThisTeam.
    ''' </summary>
    Private Sub UpdateScoredFile()
        'RESCORE all teams in all directory Tags..
        If (ERRORTRAP = True) Then On Error Resume Next
        ScrollRescoring = True
        ' Slot 0 stays empty and names fill from 1. Entry 0 gives a BYTE8 that matches no ",tag,"
        ' token, so it is passed over.
        ReDim RawTagsDirList(0)
        Dim I As Integer
        Dim ShortName As String
        Dim dir As String = PARENTPATH & "\RawTags"
        For Each foundFile As String In System.IO.Directory.GetFiles(dir)
            ShortName = foundFile
            I = InStrRev(foundFile, "\")
            ' Keeps only the text after the last backslash, the bare file name.
            ShortName = Right(foundFile, Len(foundFile) - I)
            ReDim Preserve RawTagsDirList(UBound(RawTagsDirList) + 1)
            RawTagsDirList(UBound(RawTagsDirList)) = ShortName
        Next
        Dim TemporarySTORE As Boolean = STORERESULTS
        ' Results storing is off while rescoring; the saved value is put back at Skip3 on both the
        ' rescoring and the skip path.
        STORERESULTS = False
        CourseCounter = CourseCounter + 1
        ' The counter wraps past the upper bound to 1, so index 0 of CoursesToSearch is never
        ' used. Example: upper bound 3, counter 3 becomes 4, then 1.
        If CourseCounter > UBound(CoursesToSearch) Then CourseCounter = 1
        DIRNAME = CoursesToSearch(CourseCounter)
        PrintCourseTitle = DIRNAME
        ' temp is taken after the course is chosen, so DIRNAME returns to this course at the end
        ' even if rescoring changed it.
        Dim temp As String = DIRNAME 'TRAPPING SPECIAL CASE
        ScanThisCourse()
        ' No new or changed scored files means no rescoring and no stamp update for this course.
        If RESCORETAGS = "" Then GoTo Skip3
        '**********************************************
        ReadPunchFile2RAM()
        RESCOREALL = False
        Dim I0 As Integer
        For I0 = 0 To UBound(RawTagsDirList)
            BYTE8 = RawTagsDirList(I0) '= S31776_0810.txt
            RollTag = BYTE8
            ' Example: "S31776_0810.txt" gives "0810.txt" here and "0810" on the next line, the
            ' four characters before ".txt".
            BYTE8 = Right(BYTE8, 8)
            BYTE8 = Microsoft.VisualBasic.Left(BYTE8, 4) '= 5216 (SCORED TAG no.)
            ' Commas on both sides make this match a whole token in ",0810,5216," and never part
            ' of one.
            If InStr(RESCORETAGS, "," & BYTE8 & ",") = 0 Then GoTo Skip5
            ReScoreTag()
            SaveScoredTag()
            ComboDoSummaryFiles()
            ' ReScoreTag leaves the team's other tags here as comma-terminated entries; each is
            ' scored the same way.
            If OtherTagsInThisTeam = "" Then GoTo Skip5
            Dim LOCALTAGS As String = OtherTagsInThisTeam
            'Loop Create Nametag for each punch card in team:
nextlocaltag:
            If LOCALTAGS = "" Then GoTo Skip5
            I = InStr(1, LOCALTAGS, ",")
            ' Text after the last comma is not scored. Example: "Rogaine_4207,Rogaine_4210," gives
            ' two passes, then an empty list ends the loop.
            If I = 0 Then GoTo Skip5
            SHORTCONDENSED = Microsoft.VisualBasic.Left(LOCALTAGS, I - 1) '"Rogaine_4207"
            CONDENSED = SHORTCONDENSED
            LOCALTAGS = Right(LOCALTAGS, Len(LOCALTAGS) - I)
            New_Tag_Scoring()
            SaveScoredTag()
            ComboDoSummaryFiles()
            GoTo nextlocaltag
Skip5:  Next
        ' Stamps are recorded only after all saves, so files just rewritten by SaveScoredTag carry
        ' their new dates and are not picked up again on the next scan.
        UpdateScoredFileDates()
Skip3:  STORERESULTS = TemporarySTORE
        DIRNAME = temp
        If Err.Number <> 0 Then ADDtoLOG()
        SUBMESSAGE = "ReadTags.UpdateScoredFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub ScanThisCourse()
        'Sets RESCORETAGS (",tag,tag,") to the tags of course DIRNAME whose scored files are new, or changed since UpdateScoredFileDates recorded them.
        If (ERRORTRAP = True) Then On Error Resume Next
        RESCORETAGS = ""
        ' A missing course folder leaves RESCORETAGS empty, so UpdateScoredFile skips that course.
        If Not My.Computer.FileSystem.DirectoryExists(PARENTPATH & "\" & DIRNAME) Then GoTo Skip1
        Dim ShortName As String
        Dim TagNumber As String
        For Each foundFile As String In System.IO.Directory.GetFiles(PARENTPATH & "\" & DIRNAME, "*.txt")
            ShortName = System.IO.Path.GetFileName(foundFile)
            ' ScoreSummary files are skipped here and in UpdateScoredFileDates, so both lists
            ' cover the same files.
            If InStr(ShortName, "ScoreSummary", CompareMethod.Text) <> 0 Then Continue For
            ' Same file with the same date as recorded: already scored.
            If Array.IndexOf(ScoredFileDate, ScoredFileStamp(DIRNAME, foundFile)) > 0 Then Continue For
            ' The tag number is the 4 characters before ".txt", as UpdateScoredFile reads it.
            TagNumber = Strings.Left(Right(ShortName, 8), 4)
            ' The list gains a leading comma with its first tag, giving a form like ",0810,5216,".
            ' Each tag is added once.
            If RESCORETAGS = "" Then RESCORETAGS = ","
            If InStr(RESCORETAGS, "," & TagNumber & ",") = 0 Then RESCORETAGS = RESCORETAGS & TagNumber & ","
        Next
Skip1:  SUBMESSAGE = "ReadTags.ScanThisCourse"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub UpdateScoredFileDates()
        'After background rescoring, records the new dates of the scanned course's scored files, so ScanThisCourse does not rescore them again.
        If (ERRORTRAP = True) Then On Error Resume Next
        ' DIRNAME may have moved on while rescoring; CourseCounter still points at the scanned course.
        Dim CourseDir As String = CoursesToSearch(CourseCounter)
        ' Slot 0 stays empty so ScoredFileDate keeps entries from 1, which the "> 0" test in
        ' ScanThisCourse relies on.
        Dim KeptDates(0) As String
        Dim J As Integer
        For J = 1 To UBound(ScoredFileDate)
            ' Keeps other courses' entries; case is ignored. The trailing backslash means "Course
            ' 3\" does not remove entries for "Course 30\".
            If InStr(ScoredFileDate(J), CourseDir & "\", CompareMethod.Text) <> 1 Then
                ReDim Preserve KeptDates(UBound(KeptDates) + 1)
                KeptDates(UBound(KeptDates)) = ScoredFileDate(J)
            End If
        Next
        ' This course's old entries are dropped before fresh ones are added, so stale dates do not
        ' pile up.
        ScoredFileDate = KeptDates
        For Each foundFile As String In System.IO.Directory.GetFiles(PARENTPATH & "\" & CourseDir, "*.txt")
            If InStr(System.IO.Path.GetFileName(foundFile), "ScoreSummary", CompareMethod.Text) <> 0 Then Continue For
            ReDim Preserve ScoredFileDate(UBound(ScoredFileDate) + 1)
            ScoredFileDate(UBound(ScoredFileDate)) = ScoredFileStamp(CourseDir, foundFile)
        Next
        SUBMESSAGE = "ReadTags.UpdateScoredFileDates"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ' A ScoredFileDate entry: "Course 3\<file name>", a tab, and the file's last write time.
    Private Function ScoredFileStamp(CourseDir As String, FoundFile As String) As String
        ' The write time is part of the stamp, so any rewrite of the file gives a new string that
        ' ScanThisCourse no longer finds.
        Return CourseDir & "\" & System.IO.Path.GetFileName(FoundFile) & vbTab & System.IO.File.GetLastWriteTime(FoundFile).ToString
    End Function

    ''' <summary>
    ''' Fills the scroll window from SCROLLINGprint.txt, then restarts scrolling. Category mode uses
    ''' two source lines per entry. All-results mode collects fields from a numeric line and writes
    ''' them out when a following names line arrives.
    ''' </summary>
    Private Sub ScrollWindowShow()
        If (ERRORTRAP = True) Then On Error Resume Next
        Dim I As Integer
        Dim OVERALLTIME As String
        Dim MINUTES As String
        Dim TimeTaken As String
        Dim SEARCHING As Integer
        Dim LOCALTAG As String
        Dim SCORETEXT As String
        Dim TAGNUM As String
        Dim TagNames As String
        ' The headers are set before the window check, so they change even when no scroll window
        ' is open.
        If mnuCatResults_Checked = True Then
            SCROLLHEADER = "== Place == "
            SCROLLHEADER1 = "Sect  O'ALL Score  Time  Team People"
        ElseIf mnuAllResults_Checked = True Then
            SCROLLHEADER = "ALL RESULTS in score order."
            SCROLLHEADER1 = "O'ALL Score  Placing           Time  Team    People"
        End If
        If Scroll_Window Is Nothing Then Exit Sub
        Scroll_Window.Title = PrintCourseTitle
        ROLLINGDISPLAY = True
        ReDim Scroll_Window.LABELLINES(0)
        ' Without the file, the window gets only one blank line.
        Dim SCROLLFILE As Boolean = FileIO.FileSystem.FileExists(PARENTPATH & "\SCROLLINGprint.txt")
        If SCROLLFILE = True Then
            ReDim SourceLines(0)
            Dim FFF As Integer = FreeFile()
            FileOpen(FFF, PARENTPATH & "\SCROLLINGprint.txt", OpenMode.Input)
            While Not EOF(FFF)
                CURRENT_LINE = LineInput(FFF)
                ' Lines under two characters are dropped; SourceLines(0) stays empty.
                If Len(CURRENT_LINE) < 2 Then Continue While
                ReDim Preserve SourceLines(UBound(SourceLines) + 1)
                SourceLines(UBound(SourceLines)) = CURRENT_LINE
            End While
            FileClose(FFF)
        Else
            CURRENT_LINE = "                                                        "
            Scroll_Window.ADDLINES()
        End If
        Dim MEMBERname As String
        If SCROLLFILE = True And mnuCatResults_Checked = True Then
            I = 2
            Do
                I = I + 1
                If I > UBound(SourceLines) Then Exit Do
                CURRENT_LINE = SourceLines(I)
                Strip1Tab()
                TAGNUM = BYTE0
                ' A first field that is not a number is a heading and is shown as it stands.
                If Val(BYTE0) = 0 Then
                    CURRENT_LINE = TAGNUM
                    Scroll_Window.ADDLINES()
                    Continue Do
                End If
                If BYTE0 = vbTab Then
                    Continue Do
                End If
                ' The time is padded on the right and cut to width 5.
                TimeTaken = Microsoft.VisualBasic.Left(BYTE0 & "     ", 5) 'TIME DETAILS
                Strip1Tab()
                SEARCHING = InStr(BYTE0, " poi")
                If SEARCHING = 0 Then GoTo skip2
                BYTE0 = Microsoft.VisualBasic.Left(BYTE0, SEARCHING - 1)
' Minutes lose any " poi..." tail and are right-aligned in 5 characters.
skip2:          MINUTES = Right("     " & BYTE0, 5)
                Strip1Tab()
                ' Drops the first four characters and right-aligns the rest in 4.
                SCORETEXT = Right(BYTE0, Len(BYTE0) - 4) 'Team no.
                SCORETEXT = Right("     " & SCORETEXT, 4)
                Strip1Tab()
                SEARCHING = InStr(BYTE0, ":")
                BYTE1 = BYTE0  'SECTION HEADING FROM
                ' Keeps up to two characters past the colon. Example: "Team Alpha: Smith" gives
                ' "Team Alpha: S".
                If SEARCHING <> 0 Then BYTE1 = Microsoft.VisualBasic.Left(BYTE0, SEARCHING + 2)
                MEMBERname = BYTE1
                ' Example: "B: 12th (3= overall)" is cut to "B: 12th (3=", then "3=". Without "="
                ' it is "3", padded to "  (3", and ")=" marks the tie.
                SEARCHING = InStr(BYTE0, " ov") 'SCORE DETAILS
                If SEARCHING <> 0 Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, SEARCHING - 1)
                SEARCHING = InStr(BYTE0, "(")
                If SEARCHING <> 0 Then BYTE0 = Right(BYTE0, Len(BYTE0) - SEARCHING)
                BYTE0 = Trim(BYTE0)
                SEARCHING = InStr(BYTE0, "=")
                BYTE0 = Replace(BYTE0, "=", "")
                BYTE0 = Right("    (" & BYTE0, 4)
                If SEARCHING <> 0 Then
                    BYTE0 = BYTE0 & ")="
                Else
                    BYTE0 = BYTE0 & ") "
                End If
                LOCALTAG = BYTE0 'placing insert
                TagNames = ""
                ' The names come from the next source line, after its first two fields.
                I = I + 1
                If I > UBound(SourceLines) Then Exit Do
                CURRENT_LINE = SourceLines(I)
                Strip1Tab()
                Strip1Tab()
                TagNames = BYTE0
                CURRENT_LINE = TimeTaken & " " & LOCALTAG & " " & MINUTES & " " & MEMBERname & SCORETEXT & "  " & TagNames
                Scroll_Window.ADDLINES() 'WRITE THE CURRENT LINE AS 1 BLOCK.
            Loop
        ElseIf SCROLLFILE = True And mnuAllResults_Checked = True Then
            'ORDER IS PLACING ORDER FOR AN ALLRESULTS
            'LIST ALL CATS NEEDED TO SEARCH FOR.
            Dim CATLIST As String = ""
            ' Builds CATLIST as ",A,B,C" from the first comma field of CategoryFile(1) onward,
            ' leaving out "(none)" categories.
            If UBound(CategoryFile) <> 0 Then
                CATLIST = ""
                For I = 1 To UBound(CategoryFile)
                    CURRENT_LINE = CategoryFile(I)
                    StripToComma() 'CAT NAME
                    If InStr(BYTE0, "(none)") <> 0 Then Continue For
                    CATLIST = CATLIST & "," & BYTE0
                Next
            End If
            TagNames = ""
            MEMBERname = ""
            SCORETEXT = ""
            OVERALLTIME = ""
            TimeTaken = ""
            LOCALTAG = ""
            I = 2
            Do
                ' Reset for each line, because GetMatchingCat consumes CatString from its end.
                CatString = CATLIST 'random list of all cat names with ,cat1,cat2,cat3,
                I = I + 1
                If I > UBound(SourceLines) Then Exit Do
                CURRENT_LINE = SourceLines(I)
                Strip1Tab()  'TAG.. scan line for lowest score=
                If CURRENT_LINE = "" Then
                    'nothing after the tag on this line
                ElseIf Val(BYTE0) = 0 Then
                    TagNames = CURRENT_LINE
                Else
                    BYTE0 = Trim(BYTE0)
                    SEARCHING = InStr(BYTE0, "=")
                    BYTE0 = Replace(BYTE0, "=", "") 'BYTE0 = 5370 or 5370=
                    ' The placing is right-aligned in 4, with "=" added back to mark a tie.
                    BYTE0 = Right("    " & BYTE0, 4)
                    If SEARCHING <> 0 Then BYTE0 = BYTE0 & "="
                    LOCALTAG = BYTE0
                    Strip1Tab()            '-score for this tag
                    SCORETEXT = Right("    " & BYTE0, 4)
                    Strip1Tab()            'JUNK = overall 
                    Strip1Tab()            'JUNK = target
                    Strip1Tab()            'JUNK = time
                    TimeTaken = Right("     " & BYTE0, 5)
                    Strip1Tab()            'team name
                    SEARCHING = InStr(BYTE0, ":")
                    BYTE1 = BYTE0  'SECTION HEADING FROM
                    If SEARCHING <> 0 Then BYTE1 = Microsoft.VisualBasic.Left(BYTE0, SEARCHING + 2)
                    OVERALLTIME = BYTE1 'team
                    'CURRENT LINE = Peoples names.
                    Strip1Tab() 'STRIP FROM FIRST PERSON UP TO LAST PERSON
                    ' Walks the remaining fields from last to first. Each is paired with the
                    ' category popped from the end of CatString, so the last field goes with the
                    ' last category in CATLIST.
                    Do Until Len(CURRENT_LINE) = 0
                        STripReverseTab() 'STRIP BACK FROM LAST PERSON TO FIRST PERSON.
                        GetMatchingCat() 'Byte 1 = scanfor each Cat passed in sourceline2, byte0 = returnpersonname, byte0 truncated.
                        ' A field with zero or non-numeric value adds nothing, but its category
                        ' has still been consumed.
                        If Val(BYTE0) = 0 Then Continue Do
                        MEMBERname = MEMBERname & BYTE1 & BYTE0 & ","
                        'MemberName = PLACING & section.
                    Loop
                    ' Drops the trailing comma, then pads or cuts the list to 16 characters.
                    If Len(MEMBERname) > 1 Then MEMBERname = Microsoft.VisualBasic.Left(MEMBERname, Len(MEMBERname) - 1)
                    MEMBERname = Microsoft.VisualBasic.Left(MEMBERname & "                ", 16) 'LISTMEMBERS PLACED.
                End If
                If TagNames <> "" Then
                    CURRENT_LINE = " " & LOCALTAG & " " & TimeTaken & "  " & MEMBERname & " " & OVERALLTIME & " " & SCORETEXT & "  " & TagNames
                    Scroll_Window.ADDLINES()
                    TagNames = ""
                    MEMBERname = ""
                    SCORETEXT = ""
                    OVERALLTIME = ""
                    TimeTaken = ""
                    LOCALTAG = ""
                End If
            Loop
        End If
        ' Scrolling restarts only after every line has been added.
        Scroll_Window.ResumeScroll()
        If (Err.Number <> 0) Then Call ADDtoLOG()
        SUBMESSAGE = "ReadTags.ScrollWindowShow"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' With the rolling display off, any open scroll window is closed. Otherwise scores are
    ''' refreshed and the window is refilled.
    ''' </summary>
    Public Sub ReturnFromRolling()
        If ROLLINGDISPLAY = False Then
            For Each Window As Window In Application.Current.Windows
                If Window.Name = "WPFScrollWindow" Then Window.Close()
            Next
            Return
        End If
        ' Options are loaded only while LinesPerPage is still unset.
        If LinesPerPage Is Nothing Then LoadTagReaderOptions()
        UpdateRollingScores()
        ScrollWindowShow()
    End Sub

    ''' <summary>
    ''' Moves the last tab-separated field of CURRENT_LINE into BYTE0 and drops that tab. Example:
    ''' "a&lt;tab&gt;b&lt;tab&gt;c" gives BYTE0 "c" and leaves "a&lt;tab&gt;b". An empty line gives
    ''' an empty BYTE0.
    ''' </summary>
    Private Sub STripReverseTab()
        If (ERRORTRAP = True) Then On Error Resume Next
        Dim carbyte As String
        BYTE0 = ""
        Do Until Len(CURRENT_LINE) = 0
            carbyte = Right(CURRENT_LINE, 1) 'carbyte = next byte to be analysed.
            CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)  'SHORTEN LIST BY 1 BYTE.
            If carbyte = vbTab Then Exit Do
            BYTE0 = carbyte & BYTE0 'prepend the carbyte to the last of byte 0
        Loop
        SUBMESSAGE = "ReadTags.STripReverseTab"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Pops the last comma-separated name of CatString into BYTE1. Example: ",A,B,C" gives BYTE1
    ''' "C" and leaves ",A,B". With no comma left, BYTE1 is empty and CatString is unchanged.
    ''' </summary>
    Private Sub GetMatchingCat()
        If (ERRORTRAP = True) Then On Error Resume Next
        'BYTE1 is returned, the Category letter for the member passed in BYTE0
        Dim CLINE As Integer
        BYTE1 = ""
        CLINE = InStrRev(CatString, ",") 'CATSTRING = afghan,catA,catB,catC.
        If CLINE = 0 Then GoTo Fail1
        BYTE1 = Right(CatString, Len(CatString) - CLINE) 'BYTE1 = catC
        CatString = Microsoft.VisualBasic.Left(CatString, CLINE - 1) 'CATSTRING = afghan,catA,catB
Fail1:  SUBMESSAGE = "ReadTags.GetMatchingCat"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Only one help window is kept open. Its calling form is the network window when one is open,
    ''' else this window.
    ''' </summary>
    Private Sub MnuSpecificHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSpecificHelp.Click
        Dim newWindow As Object = Nothing
        For Each Window As Window In Application.Current.Windows
            If Window.Name = "WPFHelpMaster" Then Window.Close()
            If Window.Name = "WPFNetwork" Then newWindow = Window
        Next
        Dim win2 As New HelpMaster
        win2.HelpCallingName = "Network"
        win2.HelpCallingForm = Me
        If newWindow IsNot Nothing Then win2.HelpCallingForm = newWindow
        win2.Show()
    End Sub

    Private Sub MnuSEARCH_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSEARCH.Click
        MnuSearching()
    End Sub

    ''' <summary>
    ''' Closes any open search window first, so only one exists.
    ''' </summary>
    Private Sub MnuSearching()
        For Each Window As Window In Application.Current.Windows
            If Window.Name = "WPFSearch" Then Window.Close()
        Next
        Dim win2 As New Search
        win2.Show()
    End Sub

    ''' <summary>
    ''' Adds BYTE3 to Found when its scored tag has a punch line named MissingPunch before the END
    ''' line, or an AddedPunch entry for it after END.
    ''' </summary>
    Private Sub FindBadPunch() 'BYTE3 = tag number byte4 = missingPunchname

        If (ERRORTRAP = True) Then On Error Resume Next
        Dim I As Integer
        Dim OLD_LINENUM As Integer
        Dim LAST_PERIOD As Integer
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & BYTE3) = False Then Exit Sub
        BYTE7 = BYTE3
        LoadScoredTag2RAM()
        ' OLD_LINENUM ends at the END line, or at the last line if there is none. The second loop
        ' starts just after it.
        For I = 1 To UBound(ScoredRamLines)
            OLD_LINENUM = I
            CURRENT_LINE = ScoredRamLines(I)
            If UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 3)) = "END" Then Exit For
            ' Only lines starting with a space are compared.
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 1) = " " Then GoTo LIST_LINE
            GoTo NEXT_I_NUM
LIST_LINE:  GetDelimitedText()  'BYTE0 = punch name.
            GetDelimitedText()
            If Trim(BYTE0) <> MissingPunch Then GoTo NEXT_I_NUM
            ' The ",tag," test only matches if Found begins with a comma. Each tag is added at
            ' most once.
            If InStr(Found, "," & BYTE3 & ",", CompareMethod.Text) = 0 Then Found = Found & BYTE3 & ","
NEXT_I_NUM: Next
        For I = OLD_LINENUM + 1 To UBound(ScoredRamLines)
            BYTE0 = ScoredRamLines(I)
            ' Takes the text after the ten-letter "AddedPunch" up to the next tab. Example:
            ' "AddedPunch31<tab>x" gives "31".
            LAST_PERIOD = InStr(BYTE0, "AddedPunch", CompareMethod.Text)
            If LAST_PERIOD = 0 Then GoTo SKIP2
            BYTE1 = Right(BYTE0, Len(BYTE0) - LAST_PERIOD - 9)
            LAST_PERIOD = InStr(BYTE1, vbTab)
            BYTE1 = Microsoft.VisualBasic.Left(BYTE1, LAST_PERIOD - 1)
            If BYTE1 <> MissingPunch Then GoTo SKIP2
            If InStr(Found, "," & BYTE3 & ",", CompareMethod.Text) = 0 Then Found = Found & BYTE3 & ","
SKIP2:  Next
        SUBMESSAGE = "ReadTags.FindBadPunch"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub MnuPrintSpeed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuPrintSpeed.Click
        'ON / OFF
        If (ERRORTRAP = True) Then On Error Resume Next
        ' The flag simply mirrors the menu's check mark.
        If MnuPrintSpeed.IsChecked = True Then ShowPrintSpeed = True Else ShowPrintSpeed = False
        SUBMESSAGE = "ReadTags.MnuPrintSpeed_Click"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub Label8_ClickHandler() Handles Label8.Click
        Label8_Click()
    End Sub

    Private Sub Timer7_Tick()
        MYBRUSH = New SolidColorBrush(Colors.White)
        ' Brushes are compared by their colour text, not as objects. White turns black and any
        ' other colour turns white, giving a blink when ticked repeatedly.
        If KillPrint.Foreground.ToString = MYBRUSH.ToString Then
            KillPrint.Foreground = New SolidColorBrush(Colors.Black)
        Else
            KillPrint.Foreground = New SolidColorBrush(Colors.White)
        End If
    End Sub

    Private Sub PrintOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintOptions.Click
        For Each Window As Window In Application.Current.Windows
            If Window.Name = "WPFPrinterChoices" Then Window.Close()
        Next
        Dim win2 As New PrinterChoices
        win2.CallingForm = Me
        win2.Show()
    End Sub

#Region "ReScoreCode:"

    Private Sub Label8_Click()
        'NOTE WPF.LABEL HAS NO RIGHTCLICK SO UPCLICK WORKS.
        If (ERRORTRAP = True) Then On Error Resume Next
        ' The flag is set only while ShowSaveButton and FinishTimeChange run, then cleared.
        Label8Clicked = True
        ShowSaveButton()
        Frame3.Visibility = Visibility.Visible
        Label8.Visibility = Visibility.Hidden
        FinishTimeChange()
        Label8Clicked = False
Skip3:  SUBMESSAGE = "ReadTags.Label8_Click"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub Timer4_Tick()
        ' Background scoring runs on a tick only while its menu item is checked.
        If MnuBackground.IsChecked = True Then BackGroundScoring()
    End Sub

    Private Sub List2_DblClickHandler(sender As Object, e As System.EventArgs) Handles List2.PreviewMouseDoubleClick
        List2_DblClick()
    End Sub

    ''' <summary>
    ''' A double-click in List2 acts as Command12.
    ''' </summary>
    Private Sub List2_DblClick()
        Command12_Click()
    End Sub

#End Region

    Private Sub MnuAllBrief_ClickHandler() Handles MnuAllBrief.Click
        MnuAllBrief_Click()
    End Sub

    Private Sub MnuAllBrief_Click() 'whether or not all tags scored have a brief punch for this course.
        'Add a tag to the current course allowing the user to SUPPRESS any BRIEF punch from the tag.
        If MnuAllBrief.IsChecked = False Then
            MnuAllBrief.IsChecked = True
        Else
            MnuAllBrief.IsChecked = False
        End If
    End Sub

    Private Sub MnuBoundaryHelp_ClickHandler() Handles MnuBoundaryHelp.Click
        MnuBoundaryHelp_Click()
    End Sub

    Private Sub MnuBoundaryHelp_Click()
        If (ERRORTRAP = True) Then On Error Resume Next
        ' MESSAGEACTIVE is set before the message box opens, and the button pressed is kept in
        ' Reply.
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "With Multiple courses on one Tag, you can change the boundary between courses" & vbCrLf &
                       "by inserting a Manual Brief line in the later Course." & vbCrLf & vbCrLf &
                       "Re-score the Tag." & vbCrLf &
                       "Use the green Previous Course button to select the later Course," & vbCrLf &
                       "and insert a BRIEF Punch at the first line on that Course. SAVE." & vbCrLf & vbCrLf &
                       "Course Boundaries are decided firstly by saved scores," & vbCrLf &
                       "but if these do not exist then an algorith is used to make a guess." & vbCrLf & vbCrLf &
                       "Once a score has been saved, only manual changes will alter the boundaries." & vbCrLf,
                       MsgBoxStyle.Information, "CHANGING COURSE BOUNDARIES within a Tag.")
        SUBMESSAGE = "ReadTags.MnuBoundaryHelp_Click"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub MnuBriefHelp_ClickHandler() Handles MnuBriefHelp.Click
        MnuBriefHelp_Click()
    End Sub

    Private Sub MnuBriefHelp_Click()
        If (ERRORTRAP = True) Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "If a Tag has missed a BRIEF Punch, insert a Manual Brief at any line you want." & vbCrLf & vbCrLf &
                       "Use the Menu bar BRIEF Punch.. Insert or remove a BRIEF punch." & vbCrLf &
                       "Use the up-down arrows to change." & vbCrLf & vbCrLf &
                       "Don't forget to SAVE." & vbCrLf,
                       MsgBoxStyle.Information, "SCORING LINE START Control.")
        SUBMESSAGE = "ReadTags.MnuBriefHelp_Click"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub MnuTag_ClickHandler() Handles MnuTagsHelp.Click
        MnuTags_Click()
    End Sub

    Private Sub MnuTags_Click()
        If (ERRORTRAP = True) Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "If a tag is lost or damaged, and there are other tags already scored from the SAME TEAM," & vbCrLf &
                       "you can create a record for the missing tag. Just re-score one of the good tags from the team," & vbCrLf &
                       "and a button will appear saying 'Lost TAG'. Click the button to open the Lost Tag window, and click ACCEPT." & vbCrLf & vbCrLf &
                       "If the lost tag is the only tag for that team, then you must open the 'TAGS to TEAMS' window, " & vbCrLf &
                       "create a Rawtag file for that Tag, then return to this window and re-score the Tag with a manual score." & vbCrLf & vbCrLf,
                       MsgBoxStyle.Information, "HANDLING A LOST TAG.")
        'DONT change TEXT This IS USED IN SEARCH CODE.
        SUBMESSAGE = "ReadTags.MnuCaution_Click"
        If (Err.Number <> 0) Then Call ADDtoLOG()
    End Sub

    Private Sub MnuDEBUGhelp_ClickHandler() Handles MnuDEBUGhelp.Click
        MnuDEBUGhelp_Click()
    End Sub
End Class
