' Provides a search window with three modes, chosen by the Option1–Option3 radio buttons: by name,
' by team number, or by punch number or code. SearchClicked (from the button or the Enter key)
' clears the result arrays and List1, then runs one search routine. That routine fills List1 and,
' in step, the parallel Search* arrays from TAGRAMFILE or PunchNums.txt. List1_Clicked later reads
' those arrays at SelectedIndex + 1, reads files under the ScoredTags and PunchFromTags folders,
' and fills DISPLAYLINES for SHOWDISPLAY. The routines pass input and output through shared
' globals such as CURRENT_LINE and BYTE0, so each parse call must come in the order the code uses.
Imports System.Windows.Markup
Imports System.Windows


Public Class Search
    'REF: Search 08mar2018

    Dim SearchTag() As String
    Dim SearchTeam() As String
    Dim SearchClass() As String
    Dim SearchCourse() As String
    Dim SearchNames() As String
    ''' <summary>
    ''' Holds whole matching lines from PunchNums.txt. FindLostPunch may also append one
    ''' "&lt;PunchNumber&gt; Added Punches" entry here, in step with List1.
    ''' </summary>
    Dim SearchPunches() As String

    ''' <summary>
    ''' Text line listing the selected member's tag and the team-mate tags that List1_Clicked
    ''' collects for the name mode.
    ''' </summary>
    Dim TagsInTeam As String
    ''' <summary>
    ''' Slot 1 is the selected member's tag and later slots are team-mates. FindScoredTags reads
    ''' every slot from 1 up.
    ''' </summary>
    Dim TeamTags() As String
    ''' <summary>
    ''' Reusable buffer of one file's lines. It is reset to a single unused slot before each read,
    ''' so the lines start at index 1.
    ''' </summary>
    Dim ScoredLines() As String

    ''' <summary>
    ''' For name and team searches this holds the matching TAGRAMFILE index. For punch searches it
    ''' holds the line number within PunchNums.txt.
    ''' </summary>
    Dim SearchIndex() As Int32

    ''' <summary>
    ''' Ratio of client height (without the title bar) to width, computed once at load so that later
    ''' resizes keep the same proportions.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double
    ''' <summary>
    ''' Stays False until Form_Load has computed MyRatio, so the resize handler does not apply a
    ''' ratio that is still zero.
    ''' </summary>
    Dim FormJustLoaded As Boolean

    ''' <summary>
    ''' Each entry is a scored file name without its 4-character extension, a tab, and the second
    ''' line of that file.
    ''' </summary>
    Dim LostPunch() As String
    ''' <summary>
    ''' Set for each matched punch in SearchForPunch. FindLostPunch uses it to name both its output
    ''' file and its List1 entry.
    ''' </summary>
    Dim PunchNumber As String

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded = True Then
            ' Height follows width. For example, a width of 650 gives 0.4215 × 650 + 41, about
            ' 315.
            Dim TempNum As Double = (MyRatio * Width) + TitleHeight
            Height = TempNum
        End If
    End Sub
    Private Sub Search_Activated() Handles Me.Activated
        ' MESSAGEACTIVE is set just before a MsgBox is shown, so the reactivation after that box
        ' closes only clears the flag and does not move focus. Any other activation puts the
        ' cursor in Text1.
        If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False
        Else
            Text1.Focus()
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded

        ' Fixed allowance for the title bar. It is excluded from the ratio and added back in the
        ' resize handler.
        TitleHeight = 41
        Dim DeltaHeight As Double = 5
        Height += DeltaHeight
        ' With the XAML size, Height becomes 310 + 5 = 315, so MyRatio = (315 - 41) / 650, about
        ' 0.4215.
        MyRatio = (Height - TitleHeight) / Width

        Option1.ToolTip = "Search for a NAME." & vbNewLine & "The name can be a person or a team name."

        Option2.ToolTip = "Use this to find a team from its team number." & vbNewLine & "This can also be done from the RE-SCORE >> button."

        Option3.ToolTip = "Enter a punch number." & vbNewLine & "Searches records of scored tags to find out" & vbNewLine & "which teams visited this punch."

        Text1.ToolTip = "Type the name or number you are searching for," & vbNewLine & "then click 'SEARCH'. The results will show below."

        Check1.ToolTip = "If checked, the word being searched must start with your search phrase," & vbNewLine &
           "otherwise the match may be in the middle of a word." & vbNewLine & "eg. 'sight' will find 'insight' only if not checked."

        Check2.ToolTip = "If checked, only entire word matches will be found." & vbNewLine & "e.g. 'frame' will not find 'framed'."

        List1.ToolTip = "Shows results which match your search request." & vbNewLine & "Double-click on one to see more details in the DISPLAY window."

        ' Errors are suppressed only when ERRORTRAP is set. They are then reported once at the end
        ' through Err.Number and ADDtoLOG with SUBMESSAGE naming the routine; every routine here
        ' follows this pattern.
        If ERRORTRAP = True Then On Error Resume Next
        Dim ScreenRect = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea

        ' Places the window in the top-right of the primary screen's working area. For example,
        ' with a right edge of 1920, a width of 650 and SCREENMAG 1, Left = 1920 − 650 − 15 = 1255
        ' and Top = working-area top + 15.
        With ScreenRect
            Dim ThisWidth As Double = .Left
            Dim Boxleft As Double = .Right
            Dim ThisHeight As Double = .Bottom
            Dim Boxtop As Double = .Top

            ThisWidth = Width * SCREENMAG
            Left = Boxleft - (ThisWidth) - (15 * SCREENMAG)
            Top = Boxtop + (15 * SCREENMAG)

            ' this corrects an issue in the sizing.
            Width = Width * 0.95
        End With


        SUBMESSAGE = "Search.Search_Load"
        If Err.Number <> 0 Then Call ADDtoLOG()
        ' Set only after MyRatio exists, so the width scaling below is followed by a height kept
        ' in proportion.
        FormJustLoaded = True

        Width *= SCREENMAG

    End Sub
    ''' <summary>
    ''' Builds one summary line per scored file for each tag in TeamTags and appends it to
    ''' DISPLAYLINES. TeamTags must first be filled by List1_Clicked. A single withdrawal notice is
    ''' added at the end if any file read for any tag says "Withdrawn.", because FINDW is never
    ''' reset between files or tags.
    ''' </summary>
    Private Sub FindScoredTags()

        If ERRORTRAP = True Then On Error Resume Next
        Dim CommaPos As Int32
        Dim ThisTag As String

        ' No tag in slot 1 means there is nothing to look up.
        If UBound(TeamTags) < 1 Then Exit Sub

        Dim ThisFileName As String
        Dim ThisString As String
        Dim HHstring, Mstring As String
        ' The folder is listed once and reused for every tag.
        Dim ScoredFiles() = IO.Directory.GetFiles(PARENTPATH & "\ScoredTags")
        Dim FINDW As Boolean = False


        Dim file As String
        Dim I As Int32
        Dim FOUTi As Int32
        Dim ILINES As Int32
        Dim FIN As Int32

        For I = 1 To UBound(TeamTags)
            BYTE6 = TeamTags(I)
            For Each thefile As String In ScoredFiles
                ThisFileName = thefile
                ' InStrRev gives the last backslash, so Right keeps only the bare file name. When
                ' there is no backslash the position is 0 and the whole string is kept.
                CommaPos = InStrRev(thefile, "\")
                ThisFileName = Right(thefile, Len(thefile) - CommaPos)
                BYTE7 = ThisFileName

                ' A file belongs to the tag when its name contains an underscore followed by the
                ' tag, with no further digit straight after it.
                If TagInFileName(BYTE7, BYTE6) Then
                    If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & BYTE7) Then
                        ReDim ScoredLines(0)
                        FOUTi = FreeFile()
                        FileOpen(FOUTi, PARENTPATH & "\ScoredTags\" & BYTE7, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
                        While Not EOF(FOUTi)
                            CURRENT_LINE = LineInput(FOUTi)
                            ReDim Preserve ScoredLines(UBound(ScoredLines) + 1)
                            ScoredLines(UBound(ScoredLines)) = CURRENT_LINE
                        End While
                        FileClose(FOUTi)

                        ' Cleared per file, so a file without a finish or score line shows empty
                        ' fields instead of the previous file's values.
                        HHstring = ""
                        Mstring = ""

                        For ILINES = 1 To UBound(ScoredLines)
                            CURRENT_LINE = ScoredLines(ILINES)
                            ' The finish text is everything after the first 23 characters and the
                            ' score is everything after the first 14. If a marker appears more
                            ' than once, the last matching line wins.
                            If InStr(CURRENT_LINE, "Recognised finish", CompareMethod.Binary) <> 0 Then
                                HHstring = Right(CURRENT_LINE, Len(CURRENT_LINE) - 23)

                            End If
                            If InStr(CURRENT_LINE, "FINAL SCORE", CompareMethod.Binary) <> 0 Then
                                Mstring = Right(CURRENT_LINE, Len(CURRENT_LINE) - 14)

                            End If
                            ' CompareMethod.Text makes this test case-insensitive, unlike the two
                            ' binary tests above.
                            If InStr(CURRENT_LINE, "Withdrawn.", CompareMethod.Text) <> 0 Then
                                FINDW = True
                            End If
                        Next

                        ' For example, tag 1234 with finish text 10:45:00 and score 870 gives
                        ' "1234 Finish 10:45:00, Score = 870".
                        CURRENT_LINE = BYTE6 & " Finish " & HHstring & ", Score = " & Mstring
                        Call ADD_DISPLAYLINES()
                    End If

                End If
            Next
        Next

        ' Appears after all tags, and only once, however many files matched.
        If FINDW = True Then
            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()
            CURRENT_LINE = "Team has been WITHDRAWN. Zero score."
            Call ADD_DISPLAYLINES()
        End If

        SUBMESSAGE = "Search.FindScoredTags"
        If Err.Number <> 0 Then Call ADDtoLOG()


    End Sub

    ''' <summary>
    ''' True when "_" and the tag appear in the file name with no digit straight after them.
    ''' </summary>
    Private Function TagInFileName(FileName As String, Tag As String) As Boolean
        ' InStr is 1-based and returns 0 when the text is absent, which ends the loop at once.
        Dim Pos As Int32 = InStr(FileName, "_" & Tag, CompareMethod.Binary)
        Do While Pos <> 0
            ' After is the 0-based index of the character following the match. In "Team_123.txt"
            ' with tag "12", "_12" is at Pos 5, so After = 7, which holds the digit '3'; the loop
            ' keeps looking and returns False. With tag "123", After = 8 holds '.', so the result
            ' is True.
            Dim After As Int32 = Pos + Len(Tag)
            If After >= Len(FileName) OrElse Not Char.IsDigit(FileName, After) Then Return True
            ' Searching again from Pos + 1 finds a later occurrence whose following character may
            ' not be a digit.
            Pos = InStr(Pos + 1, FileName, "_" & Tag, CompareMethod.Binary)
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Raised on Click rather than on a check change. It prepares the name mode and shows both
    ''' match-style checkboxes, which are used only by SearchForName.
    ''' </summary>
    Private Sub Option1_CheckedChanged(sender As Object, e As EventArgs) Handles Option1.Click
        If ERRORTRAP = True Then On Error Resume Next

        If Option1.IsChecked = True Then
            Label1.Text = "Enter the name of a person, or a team name, and click 'SEARCH'."
            Check1.Visibility = Visibility.Visible
            Check2.Visibility = Visibility.Visible
            List1.Items.Clear()
            Text1.Text = ""
            Text1.Focus()
        End If

        SUBMESSAGE = "Search.Option1_CheckedChanged"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Team mode hides the checkboxes and clears earlier results and input.
    ''' </summary>
    Private Sub Option2_CheckedChanged(sender As Object, e As EventArgs) Handles Option2.Click
        If ERRORTRAP = True Then On Error Resume Next
        If Option2.IsChecked = True Then

            Label1.Text = "Enter a team number, and click 'SEARCH'." & vbNewLine & "(Also try Re-score>>)"
            Check1.Visibility = Visibility.Hidden
            Check2.Visibility = Visibility.Hidden
            List1.Items.Clear()
            Text1.Text = ""
            Text1.Focus()
        End If
        SUBMESSAGE = "Search.Option2_CheckedChanged"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Punch mode sets PUNCHCALLINGFORM to "Search" before calling TagDataBase, then clears the
    ''' list and input.
    ''' </summary>
    Private Sub Option3_CheckedChanged(sender As Object, e As EventArgs) Handles Option3.Click
        If ERRORTRAP = True Then On Error Resume Next

        If Option3.IsChecked = True Then
            Label1.Text = "Enter a punch number or ID code, and click 'SEARCH'." & vbNewLine & "(Extracted from finished Tags.)"
            Check1.Visibility = Visibility.Hidden
            Check2.Visibility = Visibility.Hidden

            PUNCHCALLINGFORM = "Search"

            Call TagDataBase()

            List1.Items.Clear()

            Text1.Text = ""
            Text1.Focus()

        End If
        SUBMESSAGE = "Search.Option3_CheckedChanged"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Call SearchClicked()

    End Sub

    ''' <summary>
    ''' Shared entry for Button1 and the Enter key. Resetting every parallel array to one unused
    ''' slot keeps list index k matched to array slot k + 1.
    ''' </summary>
    Private Sub SearchClicked()
        If ERRORTRAP = True Then On Error Resume Next

        ReDim SearchTag(0)
        ReDim SearchTeam(0)
        ReDim SearchClass(0)
        ReDim SearchCourse(0)
        ReDim SearchNames(0)

        ReDim SearchIndex(0)

        List1.Items.Clear()

        ' Only the checked mode runs. SearchForPunch resets its own arrays, including
        ' SearchPunches, which is not reset here.
        If Option1.IsChecked = True Then
            Call SearchForName()

        ElseIf Option2.IsChecked = True Then
            Call SearchForTeamNum()

        ElseIf Option3.IsChecked = True Then
            Call SearchForPunch()

        End If

        SUBMESSAGE = "Search.SearchClicked"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Scans TAGRAMFILE from index 4 for lines containing the upper-cased search text. Each hit
    ''' adds a List1 row showing the right-aligned team number followed by the names. Check2 then
    ''' requires a whole comma-stripped word equal to the text, and Check1 requires a word that
    ''' starts with it; when both are ticked, both must pass.
    ''' </summary>
    Private Sub SearchForName()
        If ERRORTRAP = True Then On Error Resume Next
        Dim ThisLine As String
        Dim BYTE8 As String
        ' Upper-casing both sides makes every comparison here case-insensitive.
        Dim SEARCHTHIS As String = UCase(Text1.Text)
        Dim AddThis As Boolean

        ' TABPOS is set before the loop because TABCOUNT is called with it on every line.
        TABPOS = 4

        For I As Int32 = 4 To UBound(TAGRAMFILE)
            ' THIS SECTION READS THE RAM FILE, CONTAINING NAMES
            BYTE8 = TAGRAMFILE(I)
            CURRENT_LINE = BYTE8
            Call TABCOUNT()
            ' A cheap substring test on the whole line. For example, "SMI" passes for "SMITH",
            ' then fails Check2 (not a whole word) but passes Check1 (prefix match).
            If InStr(UCase(CURRENT_LINE), SEARCHTHIS, CompareMethod.Text) <> 0 Then
                AddThis = True
                ThisLine = CURRENT_LINE

                ' GetDelimitedText consumes CURRENT_LINE one word at a time into BYTE0. The loop
                ' stops on the first equal word or when the line is used up, and AddThis stays
                ' False if no word matches.
                If Check2.IsChecked = True Then ' Only check whole word
                    AddThis = False
                    Do
                        If CURRENT_LINE = "" Then Exit Do
                        Call GetDelimitedText()
                        BYTE0 = Replace(BYTE0, ",", "", 1, -1, CompareMethod.Binary)
                        BYTE0 = UCase(BYTE0)
                        If SEARCHTHIS = BYTE0 Then AddThis = True

                    Loop Until AddThis = True
                End If

                ' This runs only if the whole-word test passed or was skipped. CURRENT_LINE is
                ' restored from ThisLine because the earlier loop consumed it.
                If Check1.IsChecked = True And AddThis = True Then
                    AddThis = False
                    CURRENT_LINE = ThisLine
                    Do
                        If CURRENT_LINE = "" Then Exit Do
                        Call GetDelimitedText()
                        BYTE0 = Replace(BYTE0, ",", "", 1, -1, CompareMethod.Binary)
                        BYTE0 = UCase(BYTE0)
                        If Len(BYTE0) >= Len(SEARCHTHIS) And Strings.Left(BYTE0, Len(SEARCHTHIS)) = SEARCHTHIS Then AddThis = True

                    Loop Until AddThis = True
                End If

                ' All six arrays grow together here, so their slots stay aligned.
                If AddThis = True Then
                    ReDim Preserve SearchNames(UBound(SearchNames) + 1)
                    SearchNames(UBound(SearchNames)) = ThisLine

                    ' The original tab line is parsed again because the word loops destroyed
                    ' CURRENT_LINE. Its first four tab fields are tag, team, class and course, in
                    ' that order.
                    CURRENT_LINE = BYTE8  ' the original name line with tabs.
                    Call GetTabDelimitedText()
                    ReDim Preserve SearchTag(UBound(SearchTag) + 1)
                    SearchTag(UBound(SearchTag)) = BYTE0

                    Call GetTabDelimitedText()
                    ReDim Preserve SearchTeam(UBound(SearchTeam) + 1)
                    SearchTeam(UBound(SearchTeam)) = BYTE0

                    Call GetTabDelimitedText()
                    ReDim Preserve SearchClass(UBound(SearchClass) + 1)
                    SearchClass(UBound(SearchClass)) = BYTE0

                    Call GetTabDelimitedText()
                    ReDim Preserve SearchCourse(UBound(SearchCourse) + 1)
                    SearchCourse(UBound(SearchCourse)) = BYTE0

                    ReDim Preserve SearchIndex(UBound(SearchIndex) + 1)
                    SearchIndex(UBound(SearchIndex)) = I

                    BYTE8 = SearchTeam(UBound(SearchTeam))
                    ' Pads on the left and keeps 4 characters, so team "7" becomes "   7" and the
                    ' list lines up.
                    BYTE8 = Right("    " & BYTE8, 4)
                    BYTE8 = BYTE8 & " " & SearchNames(UBound(SearchNames))

                    List1.Items.Add(BYTE8)

                End If

            End If
            ' Tests whatever BYTE0 the last parse left, so a line whose parsed field starts with
            ' "END:" stops the scan.
            If Strings.Left(BYTE0, 4) = "END:" Then Exit For
        Next

        SUBMESSAGE = "Search.SearchForName"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub


    ''' <summary>
    ''' Acts on mouse-up in List1, building DISPLAYLINES for the mode currently checked. It relies
    ''' on the parallel arrays from the last search still matching the list.
    ''' </summary>
    Private Sub List1_Clicked() Handles List1.PreviewMouseUp
        ' Deals with the clicking of a line in List1.
        ' It displays the appropriate results in DISPLAY.
        If ERRORTRAP = True Then On Error Resume Next


        Dim I As Int32
        Dim J As Int32

        Dim ThisTag As String
        Dim Oneline As String

        Dim CommaPos As Int32
        Dim FOUTi As Int32
        Dim ThisString As String
        Dim BangString As String
        Dim ThisFileName As String
        Dim BangPos As Int32
        Dim NextFoutName As String

        ' Each branch clears the display and shows it blank first, so stale output goes away even
        ' if nothing is selected.
        If Option1.IsChecked = True Then
            ReDim DISPLAYLINES(0)

            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()
            Call SHOWDISPLAY()

            ' SelectedIndex is −1 when nothing is selected, which gives 0 and exits here.
            I = List1.SelectedIndex + 1
            If I < 1 Then Exit Sub
            CURRENT_LINE = "Team number "
            ThisString = SearchTeam(I)
            ThisString = Right("    " & ThisString, 4)
            CURRENT_LINE &= ThisString & " "
            ThisString = SearchClass(I)
            ThisString = Right("    " & ThisString, 4)
            CURRENT_LINE &= ThisString & " "
            ThisString = SearchCourse(I)
            ' Widths are 4 for team, 4 for class and 8 for course, padded on the left.
            ThisString = Right("        " & ThisString, 8)
            CURRENT_LINE &= ThisString
            Call ADD_DISPLAYLINES()
            CURRENT_LINE = SearchNames(I)
            Call ADD_DISPLAYLINES()

            ' Walks the TAGRAMFILE lines that follow the selected one, adding the first comma
            ' field of each to TeamTags. It stops when TabDelimitedText leaves STRIPPEDSTRING
            ' non-empty or when the line has no second comma field.
            J = SearchIndex(I)
            TABPOS = 4
            TagsInTeam = "Tags in team = " & SearchTag(I) & " "
            ReDim TeamTags(1)
            TeamTags(1) = SearchTag(I)
            Do
                J += 1
                CURRENT_LINE = TAGRAMFILE(J)
                Call TABCOUNT()
                BYTE2 = BYTE0 'BYTE2 is the named name
                Call TabDelimitedText() ' STRIPPEDSTRING is the UC of BYTE2 with no spaces. "" indicates end of list of names

                If STRIPPEDSTRING <> "" Then Exit Do

                CURRENT_LINE = BYTE2
                Call GetDelimitedText() ' BYTE0 = name
                BYTE3 = BYTE0
                Call GetDelimitedText()
                If BYTE0 = "" Then Exit Do

                'BYTE3 is the tag number in team
                TagsInTeam = TagsInTeam & BYTE3 & " "
                ReDim Preserve TeamTags(UBound(TeamTags) + 1)
                TeamTags(UBound(TeamTags)) = BYTE3


            Loop

            CURRENT_LINE = TagsInTeam
            Call ADD_DISPLAYLINES()
            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()
            CURRENT_LINE = "SCORED RESULTS - - -  "
            Call ADD_DISPLAYLINES()

            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()

            ' TeamTags is complete at this point, so the scored summaries for every tag in the
            ' team follow the heading.
            Call FindScoredTags()

            Call SHOWDISPLAY()

        ElseIf Option2.IsChecked = True Then

            ReDim DISPLAYLINES(0)

            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()

            Call SHOWDISPLAY()

            I = List1.SelectedIndex + 1

            If I > 0 Then
                ThisTag = SearchTeam(I)

                Dim ScoredFiles() = IO.Directory.GetFiles(PARENTPATH & "\ScoredTags")

                ' Lists every scored file whose name carries the selected tag (as tested by
                ' TagInFileName), each followed by a rule line.
                BYTE6 = SearchTag(I)

                For Each FOUTNAME As String In ScoredFiles
                    ThisFileName = FOUTNAME
                    CommaPos = InStrRev(FOUTNAME, "\")
                    ThisFileName = Right(FOUTNAME, Len(FOUTNAME) - CommaPos)

                    BYTE7 = ThisFileName

                    If TagInFileName(BYTE7, BYTE6) Then

                        If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & BYTE7) Then
                            ReDim ScoredLines(0)
                            FOUTi = FreeFile()
                            FileOpen(FOUTi, PARENTPATH & "\ScoredTags\" & BYTE7, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
                            While Not EOF(FOUTi)
                                CURRENT_LINE = LineInput(FOUTi)
                                ReDim Preserve ScoredLines(UBound(ScoredLines) + 1)
                                ScoredLines(UBound(ScoredLines)) = CURRENT_LINE
                            End While
                            FileClose(FOUTi)
                        End If
                        For J = 1 To UBound(ScoredLines)
                            CURRENT_LINE = ScoredLines(J)
                            Call ADD_DISPLAYLINES()
                        Next
                        ' Separates the contents of one scored file from the next.
                        CURRENT_LINE = "__________________________________________________________"
                        Call ADD_DISPLAYLINES()
                    End If
                Next

                Call SHOWDISPLAY()
            End If
        Else

            ReDim DISPLAYLINES(0)
            CURRENT_LINE = " "
            Call ADD_DISPLAYLINES()

            Call SHOWDISPLAY()

            Dim ListCount As Int32
            ListCount = List1.Items.Count

            Dim DisplayString As String

            ' In punch mode the list text itself is parsed, not the parallel arrays.
            If List1.SelectedItem Is Nothing Then Exit Sub
            DisplayString = List1.SelectedItem.ToString
            ' "Added Punches" rows are the ones FindLostPunch adds. Their file is named with the
            ' same text plus ".txt", so the row text maps straight to it.
            BangPos = InStr(DisplayString, "Added Punches", CompareMethod.Binary)
            If BangPos <> 0 Then
                NextFoutName = PARENTPATH & "\PunchFromTags\" & DisplayString & ".txt"
                If My.Computer.FileSystem.FileExists(NextFoutName) Then
                    FOUTi = FreeFile()
                    FileOpen(FOUTi, NextFoutName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

                    While Not EOF(FOUTi)
                        CURRENT_LINE = LineInput(FOUTi)
                        Call AddToDisplay()
                    End While
                    FileClose(FOUTi)
                    Call SHOWDISPLAY()
                End If

            Else

                ReDim PUNCHHISTORY(0)
                Dim PUNCHTOREAD As String
                ' The first tab field is the punch number and the second is the code. NEWRAWFILE
                ' is built in the same order SearchForPunch uses, so it names the same output
                ' file.
                CURRENT_LINE = DisplayString
                Call GetTabDelimitedText()
                PUNCHTOREAD = BYTE0
                Call GetTabDelimitedText()
                Dim WHICHTAGFILE As String
                WHICHTAGFILE = BYTE0

                NEWRAWFILE = WHICHTAGFILE & " " & PUNCHTOREAD & " from Tags.txt"
                PUNCHTOFIND = WHICHTAGFILE
                Call SearchDataBase()
                Call SortAndDisplay()
                Call SHOWDISPLAY()
            End If

        End If

        SUBMESSAGE = "Search.List1_Clicked"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Enter runs the same search as the SEARCH button.
    ''' </summary>
    Private Sub Text1_Keyup(sender As Object, e As Input.KeyEventArgs) Handles Text1.KeyUp
        If e.Key = Input.Key.Enter Then
            Call SearchClicked()

        End If
    End Sub

    ''' <summary>
    ''' Lists every TAGRAMFILE row from index 4 whose second tab field equals the typed team number.
    ''' Each row shows team, tag, then class and course when the remaining name text is longer than
    ''' one character, then that name text.
    ''' </summary>
    Private Sub SearchForTeamNum()

        If ERRORTRAP = True Then On Error Resume Next
        Dim I As Int32
        Dim ThisLine As String
        Dim BYTE8 As String
        Dim SEARCHTHIS As String = Text1.Text

        If IsNumeric(SEARCHTHIS) Then
            ' Normalises the number so it matches the unpadded field: "007" becomes "7".
            SEARCHTHIS = Trim(Val(SEARCHTHIS).ToString)
        Else
            ' Set before the box opens so that the reactivation afterwards does not move focus.
            MESSAGEACTIVE = True
            reply = MsgBox("A team number MUST be purely numeric.", vbExclamation, "ERROR in Team Number.")
            Exit Sub
        End If

        ' The first two tab fields are read for every row. The remaining fields are read only on a
        ' match.
        For I = 4 To UBound(TAGRAMFILE)
            BYTE8 = TAGRAMFILE(I)

            CURRENT_LINE = BYTE8
            Call GetTabDelimitedText()
            BYTE2 = BYTE0 ' tag number
            Call GetTabDelimitedText()
            BYTE3 = BYTE0 ' team number

            If SEARCHTHIS = BYTE3 Then

                ThisLine = CURRENT_LINE
                ReDim Preserve SearchTag(UBound(SearchTag) + 1)
                SearchTag(UBound(SearchTag)) = BYTE2
                ReDim Preserve SearchTeam(UBound(SearchTeam) + 1)
                SearchTeam(UBound(SearchTeam)) = BYTE3
                Call GetTabDelimitedText()
                BYTE4 = BYTE0
                ReDim Preserve SearchClass(UBound(SearchClass) + 1)
                SearchClass(UBound(SearchClass)) = BYTE0
                Call GetTabDelimitedText()
                BYTE5 = BYTE0
                ReDim Preserve SearchCourse(UBound(SearchCourse) + 1)
                SearchCourse(UBound(SearchCourse)) = BYTE0
                ' After four fields have been taken, what is left of CURRENT_LINE is stored as the
                ' names.
                ReDim Preserve SearchNames(UBound(SearchNames) + 1)
                SearchNames(UBound(SearchNames)) = CURRENT_LINE
                ReDim Preserve SearchIndex(UBound(SearchIndex) + 1)
                SearchIndex(UBound(SearchIndex)) = I

                BYTE8 = SearchTeam(UBound(SearchTeam))
                BYTE8 = Right("    " & BYTE8, 4)
                BYTE8 = BYTE8 & " " & SearchTag(UBound(SearchTag))
                ' A names remainder of one character or less leaves class and course out of the
                ' list text.
                If Len(SearchNames(UBound(SearchNames))) > 1 Then
                    BYTE8 = BYTE8 & " " & BYTE4
                    BYTE8 = BYTE8 & " " & BYTE5
                End If

                BYTE8 = BYTE8 & " " & SearchNames(UBound(SearchNames))
                List1.Items.Add(BYTE8)


            End If
            ' As in the name search, the scan ends at a row whose last parsed field starts with
            ' "END:".
            If Strings.Left(BYTE0, 4) = "END:" Then Exit For
        Next

        SUBMESSAGE = "Search.SearchForTeamNum"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Matches the search text against PunchNums.txt. For each match it runs SearchDataBase,
    ''' SortAndDisplay, FindLostPunch and SHOWDISPLAY in that order, so the display accumulates one
    ''' block per match. Nothing happens if PunchNums.txt is absent.
    ''' </summary>
    Private Sub SearchForPunch()
        'THIS IS THE SEARCH FOR A PUNCH BY NUMBER OR ID
        If ERRORTRAP = True Then On Error Resume Next

        List1.Items.Clear()

        ReDim SearchTag(0)
        ReDim SearchTeam(0)
        ReDim SearchClass(0)
        ReDim SearchCourse(0)
        ReDim SearchPunches(0)

        ReDim SearchIndex(0)

        Dim ThisLine As String

        Dim ThisPunch As String
        Dim I As Int32

        Dim POSN As Int32
        ' The text is upper-cased but compared with binary InStr, so it matches only upper-case
        ' text in the file.
        Dim SEARCHTHIS As String = UCase(Text1.Text)

        ' FROM THE PUNCH NUMBER DATABASE...

        If My.Computer.FileSystem.FileExists(PARENTPATH & "\PunchNums.txt") Then

            ReDim ScoredLines(0)
            Dim FOUTi As Int32 = FreeFile()

            FileOpen(FOUTi, PARENTPATH & "\PunchNums.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
            While Not EOF(FOUTi)
                CURRENT_LINE = LineInput(FOUTi)
                ReDim Preserve ScoredLines(UBound(ScoredLines) + 1)
                ScoredLines(UBound(ScoredLines)) = CURRENT_LINE

            End While
            FileClose(FOUTi)

            Dim FIN As Int32 = 1

            ' TABCOUNT is called with TABPOS 2 on each line and leaves the first field in BYTE0
            ' for the test below.
            TABPOS = 2
            For FIN = 1 To UBound(ScoredLines)
                CURRENT_LINE = ScoredLines(FIN)
                ThisLine = CURRENT_LINE
                Call TABCOUNT() ' BYTE0 = numeric id, BYTE1 = ALPHAnumeric code

                ' A line matches if its first field contains the text, or if the line contains
                ' "G-" followed by the text. For example, "31" matches a first field of "131" as
                ' well as "31".
                If InStr(BYTE0, SEARCHTHIS, CompareMethod.Binary) <> 0 Or InStr(ThisLine, "G-" & SEARCHTHIS, CompareMethod.Binary) <> 0 Then
                    List1.Items.Add(ThisLine)
                    ReDim Preserve SearchPunches(UBound(SearchPunches) + 1)
                    SearchPunches(UBound(SearchPunches)) = ThisLine
                    ReDim Preserve SearchIndex(UBound(SearchIndex) + 1)
                    SearchIndex(UBound(SearchIndex)) = FIN
                End If

            Next

            ' The display is cleared and shown once, and then each match appends to it.
            ReDim DISPLAYLINES(0)
            DISPLAYOBJECT.Show()

            Dim FOUNDSlash As Int32
            Dim FileSource As String
            Dim ThisFilename As String
            Dim NextFoutName As String

            Dim ThisNumber() As String
            Dim TagToFind As String
            Dim WHICHTAGFILE As String

            Dim SearchPunch As String

            ' VB evaluates the upper bound once, so entries FindLostPunch appends during the loop
            ' are not visited.
            For FIN = 1 To UBound(SearchPunches)
                CURRENT_LINE = SearchPunches(FIN)
                Call GetTabDelimitedText()
                WHICHTAGFILE = BYTE0
                Call GetTabDelimitedText()
                TagToFind = BYTE0
                ' The output name is code, space, number, then " from Tags.txt". List1_Clicked
                ' rebuilds the same name from a list row.
                NEWRAWFILE = TagToFind & " " & WHICHTAGFILE & " from Tags.txt"
                PunchNumber = TagToFind
                PUNCHTOFIND = TagToFind
                ReDim PUNCHHISTORY(0)

                ' SortAndDisplay creates the PunchFromTags folder if needed before FindLostPunch
                ' writes into it, so this order matters.
                Call SearchDataBase() ' will bring up the results from the Search function.
                Call SortAndDisplay() ' will bring up the results from the Search function.
                Call FindLostPunch()
                Call SHOWDISPLAY()

            Next


            SUBMESSAGE = "Search.SearchForPunch"
            If Err.Number <> 0 Then Call ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' Sorts PUNCHHISTORY and writes it to PunchFromTags\NEWRAWFILE after dropping 8 characters
    ''' from each line. It then adds NEWRAWFILE as a heading and the trimmed lines, each indented by
    ''' one space, to DISPLAYLINES.
    ''' </summary>
    Private Sub SortAndDisplay()


        If ERRORTRAP = True Then On Error Resume Next

        Dim HOLDER As String

        ' the code in this box simply sorts PUNCHHISTORY() numerically by first field.
        If UBound(PUNCHHISTORY) > 1 Then

            ' A bubble sort with a fixed n − 1 passes, ascending by the numeric value of the first
            ' 7 characters. For example, "98…" sorts before "105…", unlike in string order.
            For I = 1 To UBound(PUNCHHISTORY) - 1
                For J = 2 To UBound(PUNCHHISTORY)

                    HOLDER = PUNCHHISTORY(J - 1)
                    If Val(Strings.Left(PUNCHHISTORY(J), 7)) < Val(Strings.Left(PUNCHHISTORY(J - 1), 7)) Then
                        HOLDER = PUNCHHISTORY(J - 1)
                        PUNCHHISTORY(J - 1) = PUNCHHISTORY(J)
                        PUNCHHISTORY(J) = HOLDER
                    End If
                Next
            Next
        End If

        ' This section writes the output from PUNCHHISTORY() to a file,
        ' cuts off the first 8 characters, prints each line to the file,

        DIRNAME = "PunchFromTags"
        ' DIRNAME is set before this call, and DIREXISTS is read after it.
        Call DoesDirectoryExist()
        If DIREXISTS = False Then
            DUMMYLINE = PARENTPATH & "\PunchFromTags"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If

        ' A non-zero upper bound counts as True, so the file is written only when there is at
        ' least one entry.
        If UBound(PUNCHHISTORY) Then
            WRITEFILENUMBER = FreeFile()
            FileOpen(WRITEFILENUMBER, PARENTPATH & "\PunchFromTags\" & NEWRAWFILE, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)

            For J = 1 To UBound(PUNCHHISTORY)
                WRITE_LINE = PUNCHHISTORY(J)
                ' The trimmed text is also stored back, so the display below shows the same
                ' shortened lines as the file. The numeric sort key is cut off with it.
                PUNCHHISTORY(J) = Right(WRITE_LINE, Len(WRITE_LINE) - 8)
                Print(WRITEFILENUMBER, PUNCHHISTORY(J) & vbNewLine)
            Next

            FileClose(WRITEFILENUMBER)
            RogaineID.DoEvents()

            SPEAK("Start")


        End If

        'now this adds the collected punch records to DISPLAY.

        CURRENT_LINE = NEWRAWFILE
        ' The heading is added even when PUNCHHISTORY is empty.
        Call AddToDisplay()
        For I = 1 To UBound(PUNCHHISTORY)

            CURRENT_LINE = " " & PUNCHHISTORY(I)
            Call AddToDisplay()


        Next

        SUBMESSAGE = "Search.SortAndDisplay"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Consumes CURRENT_LINE, expands its tabs, then appends the result with three trailing spaces
    ''' and a newline as a new DISPLAYLINES entry.
    ''' </summary>
    Private Sub AddToDisplay()

        '   THIS EXPANDS TABS TO 8-COLUMN TAB STOPS, OTHER CHARACTERS ARE NOT CHANGED.

        If ERRORTRAP = True Then On Error Resume Next
        Dim SPACEINC As String = "   "
        Dim TABWIDTH As Int32 = 8

        Dim HOLDER As String
        Dim NEXTCHAR As String
        Dim CHARPOS As Int32

        CHARPOS = 0

        HOLDER = ""

        ' Characters are taken one at a time from the front until the line is empty.
        While Len(CURRENT_LINE) > 0
            NEXTCHAR = Strings.Left(CURRENT_LINE, 1)
            If NEXTCHAR = vbTab Then
                ' Pads to the next multiple of 8. For "AB<tab>C", CHARPOS is 2 at the tab, so 6
                ' spaces are added; a leading tab gives 8.
                NEXTCHAR = Strings.Left("        ", TABWIDTH - (CHARPOS Mod TABWIDTH))
                ' Reset to 0 because the padding always lands exactly on a tab stop.
                CHARPOS = 0
            Else
                CHARPOS += 1

            End If
            HOLDER = HOLDER & NEXTCHAR
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        End While
        CURRENT_LINE = HOLDER

        ' Grows DISPLAYLINES by one, keeping all earlier entries.
        ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) + 1)

        DISPLAYLINES(UBound(DISPLAYLINES)) = CURRENT_LINE & SPACEINC & vbNewLine

        SUBMESSAGE = "Search.AddToDisplay"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close() ' in effect clicking the red X in the top right corner.
    End Sub
    ''' <summary>
    ''' When this window closes, DISPLAYOBJECT.CallingForm is pointed at any open window named
    ''' "WPFReadTags". If none is open, it is left as it was.
    ''' </summary>
    Private Sub Search_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        For Each theWindow In Application.Current.Windows

            If theWindow.Name = "WPFReadTags" Then
                DISPLAYOBJECT.CallingForm = theWindow
            End If
        Next

    End Sub
    ''' <summary>
    ''' For each SearchPunches entry, takes its second tab field as the punch code. It then scans
    ''' every file in ScoredTags, skipping two header lines, for lines whose first tab field is
    ''' "AddedPunch" followed by that code. The matches are sorted and written to
    ''' PunchFromTags\&lt;PunchNumber&gt; Added Punches.txt, and one list row for them is added.
    ''' </summary>
    Private Sub FindLostPunch()
        'REF: FindLostPunch 06mar2018
        ' Searches the scored tag files for punches that were added under this punch number.

        Dim FilePath As String = PARENTPATH & "\ScoredTags"

        Dim LineTime As String
        Dim HHMMSS As String
        Dim LineField() As String

        Dim ThisFile As String
        Dim FileName As String
        Dim RawLine As String
        Dim PunchString1 As String
        Dim TempString As String
        Dim NumLine As Int32
        Dim CommaPos As Int32
        Dim ScoredFiles() As String

        Dim NumFields As Int32
        Dim ThisRescoreNum As String

        Dim NEXTLINE As String
        Dim TEMPSTRING2 As String
        Dim FIN As Int32
        Dim ExistingPunch As Boolean
        Dim ThisDisplayNum As String


        If My.Computer.FileSystem.DirectoryExists(FilePath) Then
            ' Reset per call, so the results reflect only the current SearchPunches contents.
            ReDim LostPunch(0)

            ' Every entry is scanned again on each call, including entries appended by earlier
            ' calls.
            For FIN = 1 To UBound(SearchPunches)

                CURRENT_LINE = SearchPunches(FIN)
                Call GetTabDelimitedText() ' BYTE0 is the Tag number for this team member.
                Call GetTabDelimitedText() ' BYTE0 is the team number and BYTE1 is the class.

                PunchString1 = BYTE0

                ScoredFiles = IO.Directory.GetFiles(FilePath)

                For Each ThisFile In ScoredFiles
                    FileName = ThisFile
                    CommaPos = InStrRev(ThisFile, "\")
                    ThisFile = Right(ThisFile, Len(ThisFile) - CommaPos)

                    READFILENUMBER = FreeFile()
                    TEMPSTRING2 = ThisFile
                    ' Removes a 4-character extension, so "Team_12.txt" becomes "Team_12".
                    TEMPSTRING2 = Strings.Left(TEMPSTRING2, Len(TEMPSTRING2) - 4)
                    FileOpen(READFILENUMBER, FileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

                    ' Two lines are read unconditionally. The second one is kept as the text
                    ' stored with every match from this file.
                    NEXTLINE = LineInput(READFILENUMBER)
                    NEXTLINE = LineInput(READFILENUMBER)

                    Do Until EOF(READFILENUMBER)

                        CURRENT_LINE = LineInput(READFILENUMBER)
                        Call GetTabDelimitedText()
                        ' Only the first tab field of each remaining line is tested.
                        CommaPos = InStr(BYTE0, "AddedPunch", CompareMethod.Binary)
                        If CommaPos <> 0 Then
                            ' The marker is removed case-insensitively and the rest is trimmed, so
                            ' "AddedPunch 31" becomes "31", which is compared with the code
                            ' exactly.
                            BYTE1 = Replace(BYTE0, "AddedPunch", "", 1, -1, vbTextCompare)
                            BYTE1 = Trim(BYTE1)
                            If BYTE1 = PunchString1 Then
                                ReDim Preserve LostPunch(UBound(LostPunch) + 1)
                                LostPunch(UBound(LostPunch)) = TEMPSTRING2 & vbTab & NEXTLINE
                            End If
                        End If
                    Loop
                    FileClose(READFILENUMBER)
                Next
            
            Next

            ' The list row is added only when at least one match exists.
            If UBound(LostPunch) > 0 Then

                ' This routine runs once per matched punch, so the row is added only if an
                ' identical row is not already in SearchPunches.
                CURRENT_LINE = PunchNumber & " Added Punches"
                Dim testpunch As String
                ExistingPunch = False
                For K As Int32 = 1 To UBound(SearchPunches)
                    testpunch = SearchPunches(K)
                    If testpunch = CURRENT_LINE Then ExistingPunch = True
                Next

                If ExistingPunch = False Then
                    Call AddToDisplay()
                    List1.Items.Add(CURRENT_LINE)
                    ReDim Preserve SearchPunches(UBound(SearchPunches) + 1)
                    SearchPunches(UBound(SearchPunches)) = CURRENT_LINE
                End If

            End If

            ' NOW SORT THE LOST PUNCH LIST
            Dim HOLDER As String
            ' Uses the same fixed-pass bubble sort and 7-character numeric key as SortAndDisplay.
            If UBound(LostPunch) > 1 Then
                For I = 1 To UBound(LostPunch) - 1
                    For J = 2 To UBound(LostPunch)

                        HOLDER = LostPunch(J - 1)
                        If Val(Strings.Left(LostPunch(J), 7)) < Val(Strings.Left(LostPunch(J - 1), 7)) Then
                            HOLDER = LostPunch(J - 1)
                            LostPunch(J - 1) = LostPunch(J)
                            LostPunch(J) = HOLDER
                        End If
                    Next
                Next
            End If


            'THEN WRITE THIS SORTED LIST OF PUNCHES TO A FILE.
            If UBound(LostPunch) > 0 Then

                WRITEFILENUMBER = FreeFile()
                ' OpenMode.Output replaces any earlier file of this name. List1_Clicked reads it
                ' back when the "Added Punches" row is clicked.
                FileOpen(WRITEFILENUMBER, PARENTPATH & "\PunchFromTags\" & PunchNumber & " Added Punches.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)

                For J = 1 To UBound(LostPunch)

                    WRITE_LINE = LostPunch(J)
                    Print(WRITEFILENUMBER, WRITE_LINE & vbNewLine)
                Next

                FileClose(WRITEFILENUMBER)

            End If

        End If

    End Sub

End Class
