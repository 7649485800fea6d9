Option Strict Off
Option Explicit On

Imports System.Windows

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    Private Sub Form_Unload()
        ' This line is sent on every unload, whether or not Exit was used.
        OUTPUT_LINE = "T100"
        SendLineLF()
        ' Closing without Exit still runs the Exit handler, and the flag is then cleared so the
        ' next opening starts from False.
        If ExitUsed = False Then
            Command1_Click()
        End If
        ExitUsed = False
        RogaineID.OpenForm = "WPFRogaineID"
        TagFileNotFound = False
        ' The helper windows are found by Name and closed along with this form.
        For Each w As Window In Application.Current.Windows
            If w.Name = "WPFPrinterChoices" Or w.Name = "WPFHelpDialog" Or w.Name = "WPFDisplay" Or w.Name = "WPFAutoTagNums" Then
                w.Close()
            End If
        Next
        RogaineID.TeamTagNumbersLoaded = False 'Notify other forms and code whether open or not.
    End Sub

    Private Sub KillPrint_ClickHandler() Handles KillPrint.MouseUp
        KillPrint_Click()
    End Sub

    Private Sub KillPrint_Click()
        If KillPrint.Visibility = Visibility.Visible Then
            MnuDummyPrint_Click()
        End If
    End Sub

    Private Sub Label2_MouseDownHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Label2.MouseDown
        Dim p As Point = e.GetPosition(Label2)
        X = p.X
        Y = p.Y
        Label2_MouseDown(Button, Shift, X, Y)
    End Sub
    Private Sub Label2_MouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)
        If ERRORTRAP Then On Error Resume Next
        If Val(Text1.Text) <> Val(Text1HotNumber) Then 'Otheriwse you are selecting a row from the list and constantly rewriting same line in array.
            ' The stored line at OrigIndex is read back so that its field can be compared with
            ' Text1. The focus hop that writes the change happens only when they differ.
            CURRENT_LINE = TAGGFILE(OrigIndex)
            StripToTab()
            StripToTab()
            If Val(Text1.Text) <> Val(BYTE0) Then 'Otherwise you are selecting a row from the list and constantly rewriting same line in array.
                Text5.Focus() 'Focus was being lost and rewriting TAGGFILE of teamtagnumbers.frm was causing untold GPF errors.
                Text1.Focus() 'Causes an immediate UPDATE of the changes to text1 to Tag File....only applicable where
                '                              Select function invoked so that the user Doesn't tap enter on keyboard.
            End If
        End If

        ' This moves back one entry and never goes below the scroll bar minimum.
        If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value -= 1
        Text5.Focus() 'Focus was being lost and rewriting TAGGFILE of teamtagnumbers.frm was causing untold GPF errors.
        Text1.Focus() 'Causes an immediate UPDATE of the changes to text1 to Tag File
        SUBMESSAGE = "TeamTagNumbers.Label2_MouseDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label4_MouseDownHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Label4.MouseDown
        Dim p As Point = e.GetPosition(Label4)
        X = p.X
        Y = p.Y
        Label4_MouseDown(Button, Shift, X, Y)
    End Sub
    Private Sub Label4_MouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)
        If ERRORTRAP Then On Error Resume Next

        If Val(Text1.Text) <> Val(Text1HotNumber) Then 'Otheriwse you are selecting a row from the list and constantly rewriting same line in array.
            ' The same compare-then-write step as in Label2_MouseDown, so an unchanged value is
            ' not written again.
            CURRENT_LINE = TAGGFILE(OrigIndex)
            StripToTab()
            StripToTab()
            If Val(Text1.Text) <> Val(BYTE0) Then 'Otherwise you are selecting a row from the list and constantly rewriting same line in array.
                Text5.Focus() 'Focus was being lost and rewriting TAGGFILE of teamtagnumbers.frm was causing untold GPF errors.
                Text1.Focus() 'Causes an immediate UPDATE of the changes to text1 to Tag File....only applicable where
                '                              Select function invoked so that the user Doesn't tap enter on keyboard.
            End If
        End If

        ' This moves forward one entry and stops at Maximum - 1, so with Maximum set to TagEndLine
        ' - 1 on load the last reachable value is TagEndLine - 2.
        If VScroll1.Value < VScroll1.Maximum - 1 Then VScroll1.Value += 1
        Text5.Focus() 'Focus was being lost and rewriting TAGGFILE of teamtagnumbers.frm was causing untold GPF errors.
        Text1.Focus() 'Causes an immediate UPDATE of the changes to text1 to Tag File
        SUBMESSAGE = "TeamTagNumbers.Label4_MouseDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List1_ClickHandler() Handles List1.PreviewMouseUp
        List1_Click()
    End Sub

    Private Sub List1_Click()
        If ERRORTRAP Then On Error Resume Next
        If List1.SelectedItem Is Nothing Then Exit Sub
        ' The text before the first comma becomes the entry, so "A, extra" gives "A". A row
        ' without a comma is used whole, and "(none)" clears the field.
        Dim EndPosition As Integer = InStr(1, List1.SelectedItem.ToString, ",", CompareMethod.Text)
        If EndPosition = 0 Then
            Text2.Text = List1.SelectedItem.ToString
        Else
            Text2.Text = Strings.Left(List1.SelectedItem.ToString, EndPosition - 1)
        End If
        If Text2.Text = "(none)" Then Text2.Text = ""
        Text3.Focus()
        UpdateLine() 'Updates current Line in TAGGFILE = writes VERS to SessionResultsList.
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
        SUBMESSAGE = "TeamTagNumbers.List1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub List1_LostFocusHandler() Handles List1.LostFocus
        List1_LostFocus()
    End Sub

    Private Sub List1_LostFocus()
        'This sub is called if user clicks on List2 BUT it appears BEFORE List2_Click event
        'so that you need to edit the entries in Text2 in the List2 click event.
        List1.Visibility = Visibility.Hidden 'Don't BOTHER TO CHECK IS VISIBLE BEFORE HIDDING- JUST DO IT.
        Text3.Focus() 'Auto loads List 2 UNLESS Text3 attempts to move to next control. WORKS!!
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
    End Sub
    Private Sub List2_ClickHandler() Handles List2.PreviewMouseUp
        List2_Click()
    End Sub

    Private Sub List2_Click()
        If ERRORTRAP Then On Error Resume Next
        Text3.Text = List2.SelectedItem.ToString
        If Text3.Text = "(none)" Then Text3.Text = "" 'For non existence entries
        Text3.Focus()
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
        SUBMESSAGE = "TeamTagNumbers.List2_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List2_LostFocusHandler() Handles List2.LostFocus
        List2_LostFocus()
    End Sub

    Private Sub List2_LostFocus()
        List2.Visibility = Visibility.Hidden
        UpdateLine() 'Is running EVERY TIME THIS WINDOW COMES FORWARRD as the List2 is visible then...?
        If Text1.IsEnabled Then Text1.Focus() ' Needed to get out of List box ....does x2 times theoretically
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
    End Sub
    Private Sub MnuAutoAssign_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        NUMSinTxt = False
        CATSinTxt = False
        CRSsinTxt = False 'Boolean flags to then indicate status of these fields.
        NamesOptionsIgnored = False 'This flag determines if columns are chosen for reading teamdata.
        ' NEWNUMS is reset to a single empty slot here, so an upper bound still at 0 in the later
        ' check means no team numbers were read from a file.
        ReDim NEWNUMS(0)
        NUMBERtext = "No text file containing team numbers has been loaded. Team numbers will be assigned sequentially starting from 1."
        NAMEStext = "No file containing competitor names has been loaded."
        CATStext = "No file linking categories to teams has been loaded. All teams will have no category."
        COURSEtext = "No file containing Course information for teams has been loaded. All teams will default to Course 0. (None) "
        DIRNAME = "TeamData"

        DoesDirectoryExist() 'Called from Code.bas
        If DIREXISTS = False Then
            NamesOptionsIgnored = True
            MESSAGEACTIVE = True
            Reply = MsgBox("" & DIRNAME & " Subdirectory not found." & Chr(13) & Chr(10) _
                      & "Without a Tab-delimited .txt file in " & DIRNAME & " you cannot " & Chr(13) & Chr(10) _
                      & " assign Categories or Courses automatically." & Chr(13) & Chr(10) _
                      & "You can still generate sequential Team numbers against Tag ID codes" & Chr(13) & Chr(10) _
                      & "but there will be no link to names or classes. Continue anyway?", vbYesNo, "FILE NOT FOUND")
            If Reply = vbNo Then
                AutoAssignUsed = False
                Exit Sub
            End If
            NUMBERtext = "No text file containing team numbers has been loaded. Team numbers will be assigned sequentially starting from 1."
            NAMEStext = "No file containing competitor names has been loaded."
            CATStext = "No file linking categories to teams has been loaded."
            COURSEtext = "No file containing Course information for teams has been loaded."
        Else
            LoadNamesOptions() ' which calls LoadNamesData which calls StandardiseNamesData which calls GetNameInfo.
            If NamesOptionsIgnored Then
                NUMBERtext = "No text file containing team numbers has been loaded. Team numbers will be assigned sequentially starting from 1."
                NAMEStext = "No file containing competitor names has been loaded."
                CATStext = "No file linking categories to teams has been loaded."
                COURSEtext = "No file containing Course information for teams has been loaded."
            Else
                If CatColumn <> "" Then CATStext = "Categories derived from column " & CatColumn & " from file " & Line5
                If CourseColumn <> "" Then COURSEtext = "Courses derived from column " & CourseColumn & " from file " & Line5
                'But if the names are switched OFF then need to pick up on this.......
                If NameColumn <> 0 Then
                    ' When LastColumnActive is set, the names span NameColumn to LastColumn.
                    ' Otherwise only NameColumn is named.
                    If LastColumnActive Then NAMEStext = "Names are taken from Columns " & NameColumn & " to " & LastColumn & vbCrLf & "From file " & Line5 _
                    Else NAMEStext = "Names are taken from Column " & NameColumn & " from file " & Line5
                    ' This overrides both wordings above when names are switched off.
                    If NamesIncluded = False Then NAMEStext = "Names taken from Column " & NameColumn & " have been switched off."
                End If
                If NumberColumn <> 0 Then NUMBERtext = "Team numbers are derived from column " & NumberColumn & " from file " & Line5 & vbCrLf
            End If
        End If

        ' When names options were taken up but no data was loaded, this exits before TAGGFILE is
        ' touched or sorted.
        If NamesOptionsIgnored = False And DataLoaded = False Then
            Exit Sub
        End If

        ' This prompt is shown only when the TeamData folder exists and options were not ignored,
        ' yet no team numbers were read.
        If UBound(NEWNUMS) = 0 And DIREXISTS = True And NamesOptionsIgnored = False Then
            MESSAGEACTIVE = True
            Reply = MsgBox("When the 'Auto' window opens, click 'LINK to spreadsheet...' to load your data from the " & DIRNAME & " sub-folder." & Chr(13) & Chr(10) _
           & "You can continue to generate sequential Team numbers against Tag ID codes but there will be no link to names or classes. Continue anyway?", vbYesNo, "FILE NOT LOADED YET.")
            If Reply = vbNo Then Exit Sub
            NUMBERtext = "No text file containing team numbers has been loaded. Team numbers will be assigned sequentially starting from 1."
            NAMEStext = "No file containing competitor names has been loaded."
            CATStext = "No file linking categories to teams has been loaded."
            COURSEtext = "No file containing Course information for teams has been loaded."
        End If
        UpdateLine() 'Updates whatever entry is showing in the on screen text boxes to current line of TAGGFILE which will be permanently saved
        'into SessionResultsList listbox as user moves to next entry.
        noTeams = True 'This flag to be over-turned next.
        Dim SORTNEEDED As Boolean = False
        ' Entry lines start at index 4, the same index IndexInFile is set to on load, and the last
        ' element is never scanned. The second tab field of the first line that has one decides
        ' whether any team numbers exist.
        For I = 4 To UBound(TAGGFILE) - 1
            CURRENT_LINE = TAGGFILE(I)
            GetTabDelimitedText() 'TagID
            GetTabDelimitedText() 'TeamNo most likely
            If BYTE0 <> "" Then
                SORTNEEDED = True
                noTeams = False
                Exit For
            End If
        Next
        TAGSORTOPTION = 2 'Sorts by Number. (Allows retention of correct ID assignment)
        ' Text6 is blanked only for the length of the sort and then restored, because its lost
        ' focus handling does not run after this point.
        Dim CachedName2 As String = Text6.Text 'as lost focus events not raised after this
        Text6.Text = "" 'Removed warning message which appears if sort happens when team name is not being entered....
        If SORTNEEDED Then SORT() 'If no entries do not call sort which rewrites TAGGFILE..crashing the form.
        Text6.Text = CachedName2 'as lost focus events not raised after this
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
        SUBMESSAGE = "TeamTagNumbers.MnuAutoAssign_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List3_DblClickHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles List3.PreviewMouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            List3_DblClick()
        End If
    End Sub

    Private Sub List3_DblClick()
        If ERRORTRAP Then On Error Resume Next
        Dim MAXNUM As Integer
        MAXNUM = UBound(SplitList)
        Dim Foundfirsttime As Integer
        Foundfirsttime = SplitIndex
        ' Only the text before the first comma of the chosen row is used as the replacement.
        If List3.SelectedIndex < 0 Then Exit Sub
        CatReplacement = List3.Items.Item(List3.SelectedIndex).ToString
        Dim EndPosition2 = InStr(CatReplacement, ",", CompareMethod.Binary)
        If EndPosition2 <> 0 Then CatReplacement = Strings.Left(CatReplacement, EndPosition2 - 1)
        Frame3.Visibility = Visibility.Hidden
        Dim CRS As String
        Dim X As Integer
        ' CatCourseChoice decides which list is changed. A value other than "COURSE" or "CAT"
        ' changes neither, but the team is still refitted below.
        CRS = Trim(Label5.Content.ToString)
        If CatCourseChoice = "COURSE" Then 'In which case User is modifying the COURSE send Found item to COURSE array.
            ' The pair is stored as "old,new", for example "Mixed,MX", and every team entry from
            ' index 1 that holds the old text is replaced. Index 0 is never changed.
            ReDim Preserve CourseMatches(UBound(CourseMatches) + 1)
            CourseMatches(UBound(CourseMatches)) = CRS & "," & CatReplacement
            'This allows the List3 double click event to define  the CatReplacement from List 3 box...Otherwise
            'CatChange is lost before it is ever want to be used. This solution is available ONLY because there is only ONE option to overwrite!!
            For X = 1 To UBound(NEWCOURSES)
                If NEWCOURSES(X) = CRS Then NEWCOURSES(X) = CatReplacement
            Next
        End If
        If CatCourseChoice = "CAT" Then
            ReDim Preserve CatMatches(UBound(CatMatches) + 1)
            CatMatches(UBound(CatMatches)) = CRS & "," & CatReplacement
            For X = 1 To UBound(NEWCATS)
                If NEWCATS(X) = CRS Then NEWCATS(X) = CatReplacement
            Next
        End If
        CatReplacement = "" 'Clear flag variable if fuzzy quits...
        FitNamesToTeam() 'After inspecting CatCourseChoice SO AS TO WRITE EITHER CRS or CATEGORY for the current team SessionResultsList
        'sequence. OVERWRITES LINE CONTENT.
        ShowSave() 'refreshes display of current entry with padding to allow one to truly overwrite all previous entries.
        'Needed to complete entering the newTeam if regn is taking place realtime...
        NewTeamForLiveRegistration() 'Check for update of team categories etc. Called from Code.bas
        SUBMESSAGE = "TeamTagNumbers.List3_DblClick"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub LoadHelpWindow()
        ' The help window is reused while it is open and rebuilt only if it was never made or has
        ' been closed.
        If Not (HelpWindow Is Nothing) Then
            If HelpWindow.IsClosed Then HelpWindow = Nothing
        End If
        If HelpWindow Is Nothing Then
            Dim ANewPage = New HelpDialog
            ANewPage.MyCancelButton.Content = "CLOSE"
            ANewPage.BackButton.Visibility = Visibility.Hidden
            ANewPage.NextButton.Visibility = Visibility.Hidden
            ANewPage.CallingForm = Me 'This allows HelpDialog to send a close command to this form in its Form_Unload event.
            ' BYTE8 must hold the wanted title before this is called.
            ANewPage.Title = BYTE8
            ANewPage.Show()
            HelpWindow = ANewPage
        End If
        ' CURRENT_LINE is overwritten with HelpMessage here, so any line being parsed through it
        ' is lost.
        CURRENT_LINE = HelpMessage
        HelpWindow.LoadLinesDirect()

    End Sub

    Private Sub MnuAllowEdit_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        Dim FileName As String
        If AllowEdit = False Then
            AllowEdit = True
            Text4.IsEnabled = True 'In case user has turned off the whole facility.
            Text4.IsHitTestVisible = True
            ShowTagFile()
            ShowSave()
            FindNumbersPerTeam() 'gets BYTE5 value for List 4
            ShortName = BYTE5
            If BYTE5 = "" Then Exit Sub
            ' Everything up to the last backslash is removed, so "dir\Teams.txt" leaves
            ' "Teams.txt".
            Do
                I = InStr(1, ShortName, "\", CompareMethod.Binary)
                If I = 0 Then Exit Do
                ShortName = Right(ShortName, Len(ShortName) - I)
            Loop
            Dim [BYTE] As String
            Dim ITEM As String
            FileName = ShortName 'Just a cached version in case of quick exit with invalid file.
            ' At least four characters are needed before the four character extension is cut off
            ' below.
            If Len(ShortName) < 4 Then
                MESSAGEACTIVE = True
                MsgBox("File " & BYTE5 & " is not a valid text file.")
                Exit Sub
            End If
            'File name has already had BYTE added to it and is displayed in MnuUpdateTeamData.Header.ToString()
            ShortName = Strings.Left(ShortName, Len(ShortName) - 4) 'just knock off the .TXT bit ....leave any numeric annotation 1::9 intact.
            ' A trailing bracket number is read and increased by one. For example "Teams(2).txt"
            ' becomes "Teams(2)", then "Teams(3)". A name without brackets gets "(1)", so
            ' "Teams.txt" becomes "Teams(1)".
            If Right(ShortName, 1) = ")" And InStr(1, ShortName, "(", CompareMethod.Binary) > 0 Then 'Allows autosave to display correct bracketed number...
                [BYTE] = ""
                ShortName = Strings.Left(ShortName, Len(ShortName) - 1) 'Strip off right parenthesis
                Do
                    ' Digits are collected right to left and prepended, so a two digit number such
                    ' as "(12)" keeps its order and Val gives 12.
                    ITEM = Right(ShortName, 1) 'Because at times the number in parenth has 2 digits
                    ShortName = Strings.Left(ShortName, Len(ShortName) - 1)
                    If ITEM = "(" Then Exit Do 'Run until left paren is stripped off
                    [BYTE] = ITEM & [BYTE] 'Accumulate characters in reverse order so the number within parenth has actual value
                Loop
                ShortName = ShortName & "(" & Val([BYTE]) + 1 & ")" 'Add the new parenth number to thename
            Else
                If ShortName <> "" Then ShortName = ShortName & "(1)"
            End If
            TextSaveName = ShortName
            [BYTE] = MnuUpdateTeamData.Header.ToString
            ' The header is kept up to and including " in ", and the new save name replaces the
            ' rest.
            I = InStr(1, [BYTE], " in ", CompareMethod.Text)
            If ShortName <> "" Then
                MnuUpdateTeamData.IsEnabled = True
                MnuUpdateTeamData.Header = Strings.Left([BYTE], I + 3) & ShortName & " file."
            End If
            ShortName = FileName 'Revert filename to access file normally.  (Retained full appearing filename for line above)
        Else
            AllowEdit = False
            Text4.IsHitTestVisible = False 'And temporarily disable the on screen editing.
            ShowTagFile()
            ShowSave()
        End If
        SUBMESSAGE = "TeamTagNumbers.MnuAllowEdit_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuFirst100_ClickHandler() Handles MnuFirst100.Click
        MnuFirst100_Click()
    End Sub

    Private Sub MnuFirst100_Click()
        ' Portrait is assumed unless the printer settings were changed. LoadNamesFillerLine reads
        ' FormOrientation, so it must run after this.
        If PrinterSettingsChanged = False Then FormOrientation = "Portrait" 'Today we will assume this applies for 4 person teams.
        LoadNamesFillerLine() 'This is called AFTER the user has potentially changed the Portrait/Landscape setting via the
        'printer Dialog
        LongList = True
        UnusedList = True
        ' The only difference from AllUnused is this limit, which is False there.
        LimitTo100 = True
        PrintList()
    End Sub

    Private Sub AllUnused() Handles MnuAllUnusedTags.Click
        If PrinterSettingsChanged = False Then FormOrientation = "Portrait"
        LoadNamesFillerLine()
        LongList = True
        UnusedList = True
        LimitTo100 = False
        PrintList()
    End Sub
    Private Sub LoadNamesFillerLine()
        ' Landscape gets the longer underline because the page is wider. Any other value,
        ' including an empty one, gets the portrait length.
        If FormOrientation = "Landscape" Then
            NamesFillerLine = "___________________________________________________________________________________________________"
        Else 'Both portrait or weird...
            NamesFillerLine = "___________________________________________________________"
        End If
    End Sub

    Private Sub MnuDummyPrint_ClickHandler() Handles MnuDummyPrint.Click
        MnuDummyPrint_Click()
    End Sub

    Private Sub MnuDummyPrint_Click()
        ' KillPrint is visible only while dummy printing is on, so clicking it always turns dummy
        ' printing off.
        If MnuDummyPrint.IsChecked = False Then
            MnuDummyPrint.IsChecked = True
            KillPrint.Visibility = Visibility.Visible
            PRINTDEBUG = True
        Else
            MnuDummyPrint.IsChecked = False
            KillPrint.Visibility = Visibility.Hidden
            PRINTDEBUG = False
        End If
    End Sub
    Private Sub MnuLoadPermanent_ClickHandler() Handles MnuLoadPermanent.Click
        MnuLoadPermanent_Click()
    End Sub

    Private Sub MnuLoadPermanent_Click()
        If ERRORTRAP Then On Error Resume Next
        ' Live registration is dealt with first whenever it is active, before the permanent tag
        ' file is loaded over TAGGFILE.
        If LiveRegistration = True Then MnuTagsDirect_Click()
        FileSource = "TagTeams.txt"
        LoadTagFile()
        ' The scroll range and the starting index have to be set from the newly loaded TAGGFILE
        ' before ShowTagFile displays it.
        TagEndLine = UBound(TAGGFILE)
        VScroll1.Maximum = TagEndLine - 1
        IndexInFile = 4
        ShowTagFile()
        PermFile = True 'THis notes the fact that permanent tagfile has been created in myDocuments/Rogaine/Generaldata
        'In case need to retrieve it.
        NamesCreated = False
        SUBMESSAGE = "TeamTagNumbers.MnuLoadPermanent_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub MnuOpenNames_ClickHandler() Handles MnuOpenNames.Click
        MnuOpenNames_Click()
    End Sub

    Public Sub MnuOpenNames_Click()
        If ERRORTRAP Then On Error Resume Next
        ' Output mode replaces any earlier options file. Print adds no line end itself, so each
        ' line carries its own CR LF.
        If PermFile Then 'In this instance we want to ensure that CUMULTAGFILE is not loaded ever at the same time as a permfile.
            Dim FILNUM2 As Integer
            FILNUM2 = FreeFile()
            FileOpen(FILNUM2, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)
            Print(FILNUM2, "Keep Existing = TRUE" & Chr(13) & Chr(10))
            Print(FILNUM2, "TWO optionbutton" & Chr(13) & Chr(10))
            FileClose(FILNUM2)
        End If
        If LiveRegistration = True Then MnuTagsDirect_Click()
        If EditNames Then MnuShowNames_Click()

        AutoTagsUsed = True 'prevents the normal constraint imposed on the number of Tag codes registered.
        ' This is cleared so the Auto options can be offered again on this call.
        NamesOptionsCalled = False 'We only want to use the auto tag form ONCE per calling of the form.
        AutoAssignUsed = True
        MnuAutoAssign_Click()
        ' AutoAssignUsed is set True before the call, and MnuAutoAssign_Click sets it False only
        ' when the user declines the missing TeamData prompt. Every other early exit there,
        ' including declining the "FILE NOT LOADED YET" prompt, still leaves it True, so the Auto
        ' window opens.
        If AutoAssignUsed = True Then
            ' Any open WPFAutoTagNums window is closed first, so only one Auto window exists at a
            ' time.
            For Each w As Window In Application.Current.Windows
                If w.Name = "WPFAutoTagNums" Then
                    w.Close()
                End If
            Next
            Dim MrAuto As AutoTagNums = New AutoTagNums
            ' Both globals are set before Show, so the new window can find this form and itself
            ' from the moment it opens.
            TEAM_TAG_NUMBERS = Me
            AUTO_TAG_NUMS = MrAuto
            MrAuto.Show()
        End If
        ShowSave()
        SUBMESSAGE = "TeamTagNumbers.MnuOpenNames_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
