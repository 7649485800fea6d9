' Checks failed punches against scored tag files to report teams whose scores may differ because a
' punch was scored on only some of their files, and drives the background and rolling results
' modes. LookForPartScoredPunches builds a TeamsWithDiffs string of "%punch%," markers, each
' followed by the team names found for that punch, and then turns it into display lines.
' Background scoring and rolling results share the BackGroundResults flag: RollingResults sets it
' when it opens the scroll setup and clears it on shutdown. ReturnFromScrollSetup turns background
' scoring off, gets or creates the Results window, and then calls UpdateRollingScores to print the
' current course.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows

Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each failed punch is tested against each team with a discrepancy, and each of that team's
    ''' scored tag files is loaded. The work grows with punches times teams times files, which is
    ''' why the user is asked before a long search.
    ''' </summary>
    Private Sub LookForPartScoredPunches()
        If ERRORTRAP Then On Error Resume Next
        'it appears that punches that have only been scored for one team (so far) can cause discrepancies
        'in other teams. ie PANC has been scored, but not BANC.
        'Search  just the fails for a punch which scores in one team but not the other.
        ShowFailedList = False
        TeamsWithDiffs = ""
        ' FailedPunches is read from index 1 upward, so an upper bound of 0 means there are no
        ' failed punches and the search stops below.
        FailedPunchList()
        Dim x, t, H, durty As Integer

        Dim Add2List, PartialCode, Code8, CurrentFile As String
        Dim TempTeamsWithDiff As String = UnusualPunches
        ' UnusualPunches is kept in a comma-wrapped form, so the leading comma is dropped before
        ' the empty check.
        If Microsoft.VisualBasic.Left(TempTeamsWithDiff, 1) = "," Then TempTeamsWithDiff = Right(TempTeamsWithDiff, Len(TempTeamsWithDiff) - 1)
        If UBound(FailedPunches) = 0 And TempTeamsWithDiff = "" Then Exit Sub

        CURRENT_LINE = TempTeamsWithDiff

        If UBound(FailedPunches) = 0 Then Exit Sub '-----------------------
        ' The list is rebuilt as ",31,45," so that each punch can be matched together with its
        ' surrounding commas.
        UnusualPunches = ","
        For x = 1 To UBound(FailedPunches)
            UnusualPunches &= FailedPunches(x) & ","
        Next
        If EXPANDED = False Then LoadList1()
        ' The directory is listed once, and the same file list is reused for every punch and team.
        Dim SearchDir = Directory.GetFiles(PARENTPATH & "\ScoredTags")

        SearchForDiscrepancies() ' fill up the Pointer array for only the teams with discrepancies.
        Label3.Content = "Error search -"
        Label3.Visibility = Visibility.Visible
        RogaineID.DoEvents()
        ' The time estimate in seconds is failed punches times discrepant teams divided by 4. For
        ' example, 6 punches and 3 teams give 4.5, which becomes 4 in the Integer, so the prompt
        ' appears because 4 is greater than 2.
        durty = UBound(FailedPunches) * UBound(PointerA) / 4
        durty = CInt(durty)
        If durty > 2 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have " & UBound(FailedPunches) & " failed Punches and " & UBound(PointerA) & " teams with score discrepancies." & vbNewLine & "You can automatically search to see if any of the failed " &
"punches have caused  the discrepancies," & vbNewLine & "but it could take at least " & durty &
            " seconds. CLick YES to search or NO to ignore.", vbYesNo + vbInformation + vbDefaultButton2, "PARTIAL PUNCH FAILURE IS POSSIBLE.")
            If Reply = vbNo Then
                TeamsWithDiffs = ""
                CancelPunchSearch = True
                Exit Sub '------------------------------------
            End If
        End If
        Dim q As Integer
        For x = 1 To UBound(FailedPunches)
            MissingPunch = FailedPunches(x)
            ' The marker records which punch the team names that follow belong to. A marker with
            ' no names after it is removed later.
            TeamsWithDiffs &= ("%" & MissingPunch & "%,")

            Dim LastFile = ""
            CurrentFile = ""
            Dim WithdrawnTeam As Boolean = False
            For t = 1 To UBound(PointerA)
                ' LastFile holds the previous PointerA entry, so the withdrawn check below can
                ' tell when the team has changed.
                LastFile = CurrentFile
                CurrentFile = PointerA(t)

                ' DifferentFiles, MissedPunchString and the Found and NotFound lists are reset for
                ' each team, because they describe only that team's files.
                ReDim DifferentFiles(0)
            Dim MissedPunchString As String = ""
            NotFound = "," : Found = ","
                For Each foundFile In SearchDir
                    Add2List = foundFile
                    H = InStrRev(foundFile, "\")
                    Add2List = Microsoft.VisualBasic.Right(foundFile, Len(foundFile) - H)
                    ' BYTE7 is set to the bare filename before LoadScoredTag2RAM, and the
                    ' withdrawn flag comes from any line of that file that contains "Withdrawn.".
                    BYTE7 = Add2List

                    Dim FileWithdrawn As Boolean = False
                    LoadScoredTag2RAM()
                    For q = 1 To UBound(ScoredRamLines)
                        BYTE6 = ScoredRamLines(q) '------------------
                        If InStr(BYTE6, "Withdrawn.", CompareMethod.Text) Then FileWithdrawn = True 'used to isolate Short Course teams.

                    Next 'q

                    H = Len(CurrentFile) + 1
                    ' A file belongs to the team when its name starts with the team name plus "_".
                    ' For example, team "12" matches "12_A.htm" but not "123_A.htm".
                    If Microsoft.VisualBasic.Left(Add2List, H) = CurrentFile & "_" Then
                        ReDim Preserve DifferentFiles(UBound(DifferentFiles) + 1)
                        DifferentFiles(UBound(DifferentFiles)) = Add2List
                        MissedPunchString &= Add2List & Chr(9)
                        If FileWithdrawn Then WithdrawnTeam = True

                    Else
                        ' For bracketed names, the part before the first "_" is joined to the part
                        ' from the last "(" onward, and ".htm" is dropped. For example,
                        ' "12_A(2).htm" becomes "12(2)", which is then compared with the team.
                        If InStr(CurrentFile, "(", CompareMethod.Text) <> 0 And InStr(Add2List, "(", CompareMethod.Text) <> 0 Then
                            H = InStrRev(Add2List, "(", -1, CompareMethod.Text)
                            BYTE6 = (Right(Add2List, Len(Add2List) - H + 1))
                            H = InStr(Add2List, "_", CompareMethod.Text)
                            BYTE5 = Microsoft.VisualBasic.Left((Add2List), H - 1)

                            BYTE7 = BYTE5 & BYTE6
                            BYTE7 = Microsoft.VisualBasic.Left(BYTE7, Len(BYTE7) - 4) ' removes .htm
                            If CurrentFile = BYTE7 Then
                                ReDim Preserve DifferentFiles(UBound(DifferentFiles) + 1)
                                DifferentFiles(UBound(DifferentFiles)) = Add2List
                                MissedPunchString &= Add2List & Chr(9)
                                If FileWithdrawn Then WithdrawnTeam = True
                            End If

                        End If
                    End If
                Next 'foundFile

                If WithdrawnTeam Then
                    ' When a withdrawn file was seen, the team's file list is dropped if this team
                    ' differs from the previous PointerA entry.
                    If LastFile <> CurrentFile Then MissedPunchString = "" 'withdrawn. only report the first.
                    WithdrawnTeam = False
                End If

                'here's the go. It's for every file of a single team.
                If MissedPunchString <> "" Then '-------------
                    ' Each pass takes one filename off the tab-separated list into BYTE0. The loop
                    ' ends when the list is used up, so MissedPunchString is empty after it.
                    Do
                        CURRENT_LINE = MissedPunchString
                        If CURRENT_LINE = "" Then Exit Do
                        StripToTab()
                        MissedPunchString = CURRENT_LINE 'current_line is now striped to one filename. - need to check others in DifferentFiles not in DiscrepancyString
                        BYTE2 = BYTE0
                        H = InStr(BYTE2, "(", CompareMethod.Text)

                        ' A plain filename is checked by FindBadPunch against the other plain
                        ' files and itself, and a bracketed one against the other bracketed files
                        ' and itself. Plain and bracketed files are never paired.
                        If H = 0 Then
                            For H = 1 To UBound(DifferentFiles)
                                BYTE3 = DifferentFiles(H)
                                ' NotFound gathers each of the team's filenames once,
                                ' comma-delimited. The test after the loop compares it with Found.
                                If InStr(NotFound, "," & BYTE3 & ",", CompareMethod.Text) = 0 Then NotFound &= BYTE3 & ","
                                If InStr(BYTE3, "(", CompareMethod.Text) = 0 And BYTE3 <> BYTE2 Then
                                    FindBadPunch()
                                ElseIf BYTE3 = BYTE2 Then
                                    FindBadPunch()

                                End If
                            Next 'h
                        Else
                            For H = 1 To UBound(DifferentFiles)
                                BYTE3 = DifferentFiles(H)
                                If InStr(NotFound, "," & BYTE3 & ",", CompareMethod.Text) = 0 Then NotFound &= BYTE3 & ","
                                If InStr(BYTE3, "(", CompareMethod.Text) <> 0 And BYTE3 <> BYTE2 Then
                                    FindBadPunch()
                                ElseIf BYTE3 = BYTE2 Then
                                    FindBadPunch()

                                End If
                            Next 'h
                        End If

                    Loop

                    ' The team is listed under the current punch marker when Found is no longer
                    ' just "," and still differs from NotFound.
                    If NotFound <> Found And Found <> "," Then 'found a punch which was scored on the first file but not others!
                        If InStr(TeamsWithDiffs, "," & MissedPunchString & ",", CompareMethod.Text) = 0 Then TeamsWithDiffs &= (CurrentFile & ",")
                    End If
                End If
            Next 't

        Next 'x
        ' Only the last punch is checked here; a trailing marker for that punch with no teams
        ' after it is cut off.
        PartialCode = "%" & MissingPunch & "%,"
        H = Len(PartialCode)
        If Microsoft.VisualBasic.Right(TeamsWithDiffs, H) = PartialCode Then
            H = InStr(TeamsWithDiffs, PartialCode, CompareMethod.Text)
            TeamsWithDiffs = Microsoft.VisualBasic.Left(TeamsWithDiffs, H - 1)
        End If

        If TeamsWithDiffs <> "" Then
            Code8 = TeamsWithDiffs
            Dim M As Integer
            ' Markers with no teams are removed one at a time. For example, "%31%,%45%,12," finds
            ' "%,%" at position 4 and keeps only "%45%,12,".
            Do
                H = InStr(Code8, "%,%", CompareMethod.Text)
                If H = 0 Then Exit Do
                M = InStrRev(Code8, "%", H - 1, CompareMethod.Text)
                BYTE0 = Microsoft.VisualBasic.Left(Code8, M - 1)
                BYTE1 = Microsoft.VisualBasic.Right(Code8, Len(Code8) - H - 1)
                Code8 = BYTE0 & BYTE1
            Loop

            TeamsWithDiffs = Code8
            ' Trailing empty markers are also removed. For example, "%45%,12,%50%," becomes
            ' "%45%,12,".
            Do While Microsoft.VisualBasic.Right(Code8, 2) = "%,"
                M = InStrRev(Code8, "%", Len(Code8) - 2, CompareMethod.Text)
                BYTE0 = Microsoft.VisualBasic.Left(Code8, M - 1)
                Code8 = BYTE0
            Loop
            TeamsWithDiffs = Code8
            If TeamsWithDiffs = "" Then Exit Sub '---------------------
            ReDim DISPLAYLINES(0)
            CURRENT_LINE = "Possibly failed punches in these teams." : ADD_DISPLAYLINES()
            CURRENT_LINE = "You may want to check them before printing results." : ADD_DISPLAYLINES()
            CURRENT_LINE = "If so, you could print this screen from the FILE.. menu above." : ADD_DISPLAYLINES()
            CURRENT_LINE = ""

            ADD_DISPLAYLINES() '==========================================

            Code8 = TeamsWithDiffs
            CURRENT_LINE = Code8
            'FILE THROUGH CODE IN CODE8 AND IF ITS NOT SHOWN IN PARTIALCODE SHOW IT AT THE TOP.
            BYTE3 = ","
            ' The team names in TeamsWithDiffs are walked one token at a time. BYTE3 tracks the
            ' teams already shown, and marker tokens containing "%" are skipped.
            Do
                If Len(CURRENT_LINE) < 2 Then Exit Do
                StripToComma()
                BYTE6 = BYTE0
                If BYTE6 <> "," And InStr(BYTE6, "%", CompareMethod.Text) = 0 Then
                    Code8 = TeamsWithDiffs : BYTE4 = ""

                    If InStr(BYTE3, "," & BYTE6 & ",", CompareMethod.Text) = 0 Then 'NEW TEAM - SHOW ONE AT A TIME.

                        ' This loop collects every punch listed for the team. For
                        ' "%31%,12,%45%,12,15," and team 12, it finds ",12," twice, takes the
                        ' nearest "%..%" before each match, and builds "31,45".
                        Do
                            If Microsoft.VisualBasic.Left(Code8, 1) = "," Then Code8 = Right(Code8, Len(Code8) - 1)
                            H = InStr(Code8, "," & BYTE0 & ",")
                            H = InStr("," & Code8, "," & BYTE0 & ",")


                            If H = 0 Then Exit Do
                            BYTE2 = Microsoft.VisualBasic.Left(Code8, H - 1)
                            Code8 = Right(Code8, Len(Code8) - H - Len(BYTE0))
                            H = InStrRev(BYTE2, "%", -1, CompareMethod.Text)
                            BYTE2 = Microsoft.VisualBasic.Left(BYTE2, H - 1)
                            H = InStrRev(BYTE2, "%", -1, CompareMethod.Text)
                            BYTE2 = Microsoft.VisualBasic.Right(BYTE2, Len(BYTE2) - H)
                            BYTE4 &= BYTE2 & ","

                        Loop


                        BYTE3 &= BYTE6 & ","

                        If BYTE4 <> "" Then
                            ' ADD_DISPLAYLINES works through CURRENT_LINE, so the remaining token
                            ' list is saved here and restored after the team's lines are added.
                            BYTE5 = CURRENT_LINE
                            H = InStr(BYTE4, ",")
                            CURRENT_LINE = ("Team " & BYTE6 & " has failed punches -") : ADD_DISPLAYLINES()

                            If Microsoft.VisualBasic.Right(BYTE4, 1) = "," Then BYTE4 = Microsoft.VisualBasic.Left(BYTE4, Len(BYTE4) - 1)

                            CURRENT_LINE = BYTE4
                            ADD_DISPLAYLINES()
                            CURRENT_LINE = ""
                            ADD_DISPLAYLINES()
                            CURRENT_LINE = BYTE5
                        End If
                    End If

                End If
            Loop

            SHOWDISPLAY() '=======================================================

        End If

        SUBMESSAGE = "ReadTags.LookForPartScoredPunches"
        ' Errors are skipped with Resume Next when ERRORTRAP is on, and are logged once here under
        ' this routine's name.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Toggles background scoring. Timer4 is stopped or started with it, and BackGroundResults is
    ''' cleared or set to match.
    ''' </summary>
    Private Sub MnuBackground_Click() Handles MnuBackground.Click 'non-overlapping scoring in background

        If ERRORTRAP Then On Error Resume Next
        If MnuBackground.IsChecked Then
            MnuBackground.IsChecked = False
            Timer4.IsEnabled = False
            BackGroundResults = False
        Else
            ' When rolling results are running, they have already set BackGroundResults True, so
            ' this call takes RollingResults' shutdown branch before background scoring starts.
            If MnuRollingResults.IsChecked = True Then RollingResults()

            MnuBackground.IsChecked = True
            Cursor = System.Windows.Input.Cursors.Wait
            RogaineID.DoEvents()
            LoadAllCourses()
            CourseCounter = 0
            ' BackGroundScoring returns the cursor to the arrow, matching the wait cursor set
            ' above.
            BackGroundScoring()
            BackGroundResults = True
            Timer4.IsEnabled = True
        End If
        SUBMESSAGE = "ReadTags.MnuBackground_Click"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    Private Sub BackGroundScoring()

        UpdateScoredFile()
        ScrollRescoring = False
        ' The first 7 characters of DIRNAME are dropped before it is shown in Text8.
        Text8.Text = Microsoft.VisualBasic.Right(DIRNAME, Len(DIRNAME) - 7)
        Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Index 0 of CoursesToSearch is left empty, so an upper bound below 1 means no course folders
    ''' were found.
    ''' </summary>
    Private Sub LoadAllCourses() 'used in background or Rolling scoring.
        If ERRORTRAP Then On Error Resume Next
        'May want to score only selected courses - at present, just does all. 
        'a list of all the courses with saved files is loaded into the coursestosearch array. [1] is used to get the scores
        CoursesToSearch = New String(0) {}
        ' Dir with the Directory attribute also returns plain files, which is why each entry is
        ' checked again with GetAttr.
        Dim pStr As String = Dir(PARENTPATH & "\", FileAttribute.Directory)   ' Retrieve the first entry.
        Do While pStr <> ""
            If pStr <> "." And pStr <> ".." Then
                ' Use bitwise comparison to make sure pStr is a directory.
                If (GetAttr(PARENTPATH & "\" & pStr) And FileAttribute.Directory) = FileAttribute.Directory Then
                    If InStr(1, pStr, "Course", vbTextCompare) Then
                        ' Folders whose name contains "Course" are kept, unless "SavedFiles"
                        ' appears from the 12th character onward.
                        If InStr(12, pStr, "SavedFiles", vbTextCompare) = 0 Then
                            ReDim Preserve CoursesToSearch(UBound(CoursesToSearch) + 1)
                            CoursesToSearch(UBound(CoursesToSearch)) = pStr
                        End If
                    End If
                End If

            End If
            pStr = Dir() ' Get next entry.
        Loop
        If Err.Number <> 0 Then ADDtoLOG()
        SUBMESSAGE = "ReadTags.LoadAllCourses"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' With the menu unchecked, RollingResults always takes its shutdown branch.
    ''' </summary>
    Public Sub CLoseRolling()
        MnuRollingResults.IsChecked = False
        RollingResults()
    End Sub
    Private Sub MnuRollingResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuRollingResults.Click
        RollingResults()

    End Sub
    ''' <summary>
    ''' Rolling results start only when the menu is checked and background results are off. Any
    ''' other state shuts rolling results down.
    ''' </summary>
    Public Sub RollingResults()
        If ERRORTRAP Then On Error Resume Next
        Dim OpenScroll As Boolean
        If MnuRollingResults.IsChecked = True And BackGroundResults = False Then
            MnuScrollSettings.Visibility = Windows.Visibility.Visible
            ' Setup windows are found by their Name, so a second ScrollSetup is not opened when
            ' one is already showing.
            For Each wd As Window In Application.Current.Windows
                If wd.Name = "WPFScrollSetup" Then OpenScroll = True
            Next

            If OpenScroll = False Then
                Dim subForm As ScrollSetup = New ScrollSetup
                subForm.Show()
            End If
            BackGroundResults = True
        Else
            MnuRollingResults.Header = "Show Rolling Results"
            ' STORERESULTS is set back to True on shutdown. UpdateRollingScores clears it only for
            ' the length of each update.
            STORERESULTS = True
            If ScrollOpen Then 'scrollwindow is open
                For Each wd As Window In Application.Current.Windows
                    If wd.Name = "WPFScrollWindow" Then wd.Close()
                Next
            End If
            For Each wd As Window In Application.Current.Windows
                If wd.Name = "WPFScrollSetup" Then wd.Close()
            Next
            MnuScrollSettings.Visibility = Windows.Visibility.Collapsed
            ROLLINGDISPLAY = False
            BackGroundResults = False
            MnuRollingResults.IsChecked = False
        End If

        SUBMESSAGE = "ReadTags.RollingResults"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    ''' <summary>
    ''' Any open setup window is closed first, so only one setup window exists after this runs.
    ''' </summary>
    Private Sub MnuScrollSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuScrollSettings.Click
        '================================================================================
        'it gets a bit messy here, depending on whether the course/catergory was changed on the screen.
        'code is repeated in ReturnFromScrollSetup


        For Each wd As Window In Application.Current.Windows
            If wd.Name = "WPFScrollSetup" Then wd.Close()
        Next
        Dim subForm As ScrollSetup = New ScrollSetup
        subForm.Show()
        subForm.Button2.Content = "ACCEPT"
    End Sub

    Public Sub ReturnFromScrollSetup()

        If ERRORTRAP Then On Error Resume Next
        ' Background scoring is turned off by calling its click handler, which takes the
        ' unchecking branch.
        If MnuBackground.IsChecked = True Then MnuBackground_Click()
        Dim ScrollWinOpen As Boolean

        For Each wd As Window In Application.Current.Windows
            If wd.Name = "WPFResults" Then
                RESULT_S = wd : ScrollWinOpen = True
            End If
        Next

        ' An existing results window is reused when one is found. Otherwise a new Results instance
        ' is created without being shown, so that PrintThisCourse can be called on it.
        If ScrollWinOpen = False Then Dim subForm As Results = New Results : RESULT_S = subForm
        CourseCounter = 0
        UpdateRollingScores()

        ' The scroll window is created only when ScrollOpen is false, after closing any stray
        ' windows with the same name.
        If ScrollOpen = False Then
            For Each wd As Window In Application.Current.Windows
                If wd.Name = "WPFScrollWindow" Then wd.Close()
            Next
            Scroll_Window = New ScrollWindow
            Scroll_Window.Show()
            RogaineID.DoEvents()
            ScrollWindowShow()
        End If

        SUBMESSAGE = "ReadTags.ReturnFromScrollSetup"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    ''' <summary>
    ''' ReturnFromScrollSetup also calls this method, after it resets CourseCounter.
    ''' </summary>
    Private Sub UpdateRollingScores()
        'just called from timer 4 elapsed.
        'It has a mind of its own though. Once the results have been changed by the adjuster, 
        'it continues with the last display until the screen is changed.
        If ERRORTRAP Then On Error Resume Next
        ROLLINGDISPLAY = True
        ' With no courses loaded, RollingResults is called. While rolling results are active,
        ' BackGroundResults is True, so that call shuts them down.
        If UBound(CoursesToSearch) < 1 Then
            RollingResults() 'rolling results should be turned off.
        Else
            ' STORERESULTS is held False while rescoring and printing, then restored to its
            ' earlier value at the end.
            Dim TempStoreResults = STORERESULTS
            STORERESULTS = False
            UpdateScoredFile()
            CatString = ""

            mnuFinishTime_Checked = True
            mnuGROSS_Checked = True
            mnuNAMES_Checked = True
            mnuHideUnscored_Checked = True
            ' When ScrollChoice is 1, category results are printed; any other value prints all
            ' results.
            If ScrollChoice = 1 Then
                mnuCatResults_Checked = True
                mnuAllResults_Checked = False
                PrintfileName = "CATRESULTS"
            Else
                mnuCatResults_Checked = False
                mnuAllResults_Checked = True
                PrintfileName = "ALL"
            End If

            ' ScrollRescoring is True only while PrintThisCourse runs, so it marks output made for
            ' the scroll display.
            ScrollRescoring = True
            Check4_Checked = False
            RESULT_S.PrintThisCourse(DIRNAME)
            PrinterCalled = False
            ScrollRescoring = False
            SPEAK("ding")
            STORERESULTS = TempStoreResults

            SUBMESSAGE = "ReadTags.UpdateRollingScores"
            ' Errors are logged only for the update branch. The branch with no courses logs
            ' nothing here.
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

End Class
