Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports WpfRogaineSCORE.Code
Partial Public Class TeamTagNumbers
    Inherits Window

    Private Sub MnuUpdateTeamData_ClickHandler() Handles MnuUpdateTeamData.Click
        MnuUpdateTeamData_Click()
    End Sub

    Private Sub MnuUpdateTeamData_Click()

        'this creates a new file in TeamData with same name and path as TagNums.
        'because sorting by reader changes TagNums.txt.. and by reader is much more efficient for an 1000 runner comp.
        If ERRORTRAP Then On Error Resume Next

        Dim TempVar, TempVar2, TempVar3, TempVar4 As String
        Dim FileNum, WIPnumber, PREVIOUSnumber, LineVal As Integer
        Dim SpacePos As Integer

        'if user has increased or eliminated TagNums columns (which can be done in TagReader_Options.txt)
        'the TeamData file will be sorted in the order of the current TagNums column order.
        'use code below to handle this variable order
        Dim NumberCol As Integer = NumberColumn
        Dim NameCol As Integer = NameColumn
        Dim CatCol As Integer = Val(CatColumn)
        Dim CourseCol As Integer = Val(CourseColumn)

        'this is an array with current column order - it is constrained to 4 columns.
        ReDim TempList(4)
        TempList(1) = NumberCol & " Num"
        TempList(2) = NameCol & " Name"
        TempList(3) = CatCol & " Cat"
        TempList(4) = CourseCol & " Course"


        'sort TempList to suit current column order
        For J = 1 To 3
            ' Three passes of swapping neighbours fully order the four entries by their leading
            ' column number. Val reads only the digits before the space.
            For I = 1 To 3
                If Val(TempList(I + 1)) < _
                    Val(TempList(I)) Then
                    TempVar3 = TempList(I + 1)
                    TempList(I + 1) = TempList(I)
                    TempList(I) = TempVar3
                End If
            Next I
        Next J

        TempVar4 = ""
        FileNum = FreeFile()
        ' Output mode replaces any existing file of this name.
        FileOpen(FileNum, (PARENTPATH & "\TeamData\" & TextSaveName & ".txt"), OpenMode.Output)

        ' Entries below index 4 and the last entry are never exported.
        For WIPnumber = 4 To UBound(TAGGFILE) - 1
            TempVar = ""
            PREVIOUSnumber = 0

            'this loads temp varibles in case there are less than four variables used - it preerves column alignment
            CURRENT_LINE = TAGGFILE(WIPnumber)
            ' The field read after the second strip is used as Num, then Cat, Course and Name
            ' follow in that order. This fixed mapping must match the TagNums line layout whatever
            ' the column options say.
            Call StripToTab()
            Call StripToTab()
            BYTE4 = BYTE0
            Call StripToTab()
            BYTE3 = BYTE0
            Call StripToTab()
            BYTE2 = BYTE0
            Call StripToTab()
            BYTE1 = BYTE0


            For I = 1 To 4
                TempVar2 = TempList(I)

                'I could write NumberColumn as Left(TempVar,J-1)
                '  and Namecolumn as Right(TempVar, LEN(TempVar)-J).... but this gives more flexibility
                '  in the future I may change the meaning of the " " character.

                SpacePos = InStr(1, TempVar2, " ", vbTextCompare)
                ' Every TempList entry must keep the "<number> <label>" form. Without a space,
                ' SpacePos is 0 and Left gets a negative length.
                NumberCol = Val(Strings.Left(TempVar2, SpacePos - 1))
                TempVar3 = Right(TempVar2, Len(TempVar2) - SpacePos)

                If TempVar3 = "Num" Then
                    TempVar2 = BYTE4
                ElseIf TempVar3 = "Name" Then
                    TempVar2 = BYTE1
                ElseIf TempVar3 = "Cat" Then
                    TempVar2 = BYTE3
                Else
                    ' Any label other than Num, Name or Cat is treated as Course.
                    TempVar2 = BYTE2
                End If

                'this loop is designed to introduce any blank columns (from the last time, if any) into the line
                LineVal = NumberCol
                ' Turns absolute column numbers into gaps from the previous written column. For
                ' columns 1,2,4,5 the row is Num, tab, Name, tab, tab, Cat, tab, Course: the empty
                ' column 4 keeps its place.
                NumberCol = LineVal - PREVIOUSnumber
                PREVIOUSnumber = LineVal

                'if this variable is first in the column order..
                If NumberCol = 1 And TempVar <> "" Then TempVar = TempVar & vbTab

                'all remaining variables get a tab each..
                If NumberCol > 1 Then
                    For J = 1 To NumberCol
                        TempVar = TempVar & vbTab
                    Next J
                End If

                TempVar = TempVar & TempVar2

            Next I

            ' Only the first line of each run of equal number fields is written, so a team with
            ' several adjacent tag lines gives one row. Lines of a team must sit together for this
            ' to hold.
            If BYTE4 <> TempVar4 Then
                TempVar4 = BYTE4
                ' Print adds no line break of its own, hence vbNewLine.
                Print(FileNum, TempVar & vbNewLine)
            End If
        Next WIPnumber


        FileClose(FileNum)
        SPEAK("ding")
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.MnuUpdateTeamData_Click"
        ' Logs only if an error is still held in Err when the routine ends.
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuPrintFull_ClickHandler() Handles MnuPrintFull.Click
        MnuPrintFull_Click()
    End Sub

    Private Sub MnuPrintFull_Click()
        'this should print a large font spaced list for numbers and call lines

        If PrinterSettingsChanged = False Then
            ' Landscape is forced only when the user has not changed the printer settings.
            FormOrientation = "Landscape"
        End If

        Call LoadNamesFillerLine()

        LongList = True
        UnusedList = False
        LimitTo100 = False     'added version 4.5i
        PrintList()

    End Sub


    Private Sub ShowChanges() Handles MnuReview.Click
        'shows the lines changed in TagNums.txt 
        Dim I As Integer

        ' Live registration is switched off and errors suppressed only for the check, then
        ' restored. An early exit between these lines would leave them changed.
        Dim TempVar = LiveRegistration
        LiveRegistration = False
        SuppressErrors = True
        Call Check4Changes()  'this calls Flag4Error if there are errors.
        SuppressErrors = False
        LiveRegistration = TempVar

        If UBound(Differences) < 1 Then
            ' 1 is Hidden. The Review item disappears when there are no differences.
            MnuReview.Visibility = 1
            Exit Sub
        End If

        DISPLAYLINES = New String(0) {}
        For I = 1 To UBound(Differences)
            CURRENT_LINE = Differences(I)
            ADD_DISPLAYLINES()
        Next I

        Call Check4TeamErrors()  'checks for cats or courses wrong.

        SHOWDISPLAY()

        If Not UBound(DISPLAYLINES) = 0 Then
            ' An existing display window is reused. LineCount is set only when the window is first
            ' created.
            If DISPLAYOBJECT Is Nothing Then
                DISPLAYOBJECT = New Display
                DISPLAYOBJECT.LineCount = UBound(DISPLAYLINES)
                DISPLAYOBJECT.show()
            End If
            DISPLAYOBJECT.Title = "TagNums File changes."
            Call DISPLAYOBJECT.Form_Resizing()
        End If
    End Sub

    Private Sub ShowHelpMaster() Handles MnuHELP.Click
        'this is called by the help buttons on each form and main menu item MnuHelp. 

        Dim JO As Window    'closes window if it already open
        ' Closes any open help window first, so only one is shown at a time.
        For Each JO In Application.Current.Windows
            If JO.Name = "WPFHelpMaster" Then
                JO.Close()
            End If
        Next

        Dim HELPMASTER_OBJECT = New HelpMaster()
        HELPMASTER_OBJECT.HelpCallingName = "TeamTagNumbers"
        HELPMASTER_OBJECT.HelpCallingForm = Me
        HELPMASTER_OBJECT.Show()

    End Sub

    Private Sub Text1_GotFocusHandler() Handles Text1.GotFocus
        Text1_GotFocus()
    End Sub

    Private Sub Text1_GotFocus()

        List1.Visibility = 1
        List2.Visibility = 1

        Text1Hot = True
        Text1HotNumber = Val(Text1.Text)    'see note in Text3a_Dblclick
        ' Clamped before indexing TAGGFILE with the scroll value.
        If CInt(VScroll1.Value) > UBound(TAGGFILE) Then VScroll1.Value = UBound(TAGGFILE)
        OrigIndex = VScroll1.Value
        OrigLine = TAGGFILE(VScroll1.Value)
    End Sub

    Private Sub Text1_Click(sender As Object, e As EventArgs) Handles Text1.PreviewMouseUp
        'Click event is needed to clear the Text box on waiting (besides GotFocus event).
        Text1_GotFocus()
    End Sub

    Private Sub Text1_LostFocusHandler() Handles Text1.LostFocus
        Text1_LostFocus()
    End Sub

    Private Sub Text1_LostFocus()

        Dim TempVar2 As String
        Dim DBChange As Boolean = False

        If ERRORTRAP Then On Error Resume Next

        If UBound(TAGGFILE) < 4 Then Exit Sub

        ' Cleared at once so the update runs only once for each focus.
        If Text1Hot = False Then Exit Sub
        Text1Hot = False

        CURRENT_LINE = TAGGFILE(OrigIndex)
        Call StripToTab() : Call StripToTab()

        ' A change is flagged if the stored field or the value held at focus differs from
        ' LastText1.
        If Not Val(LastText1) = Val(BYTE0) Then DBChange = True
        If Not Text1HotNumber = LastText1 Then DBChange = True

        If DBChange Then
            Call UpdateLine()
            Call ShowTagFile()
            If ManualMode = False Then
                Call TestForNameChange()
                OrigIndex = 0
            End If
        End If

        Call GetTabDelimitedText()
        ' A non-empty field here forces the bulk-replace branch, even when the box is empty.
        If Not BYTE0 = "" And DBChange = False Then DBChange = True

        Text1.Text = UCase(Text1.Text)
        If Text1.Text = "" And DBChange = False Then
            'this bit deals with the case where you are clearing an entry and not replacing it.
            Text2.Text = ""
            Text3.Text = ""
        Else
            SearchText = UCase(Trim(Text1.Text))
            If SearchText = "" Then Exit Sub

            'this bit deals with the case where you want to bulk replace a caller  (Aug 21 add).
            FindThisTeam()  'this finds the lines with Text1.Text on them. ThisTeamline() is an array
            If Not UBound(ThisTeamLine) < 1 Then 'beyond first line of array is just the header line.

                ' Category and course are copied from the first line found for this team.
                CURRENT_LINE = TAGGFILE(ThisTeamLine(1))
                GetDelimitedText()
                Call Strip1Tab() : Call Strip1Tab()
                Text2.Text = BYTE0 'Category
                Call Strip1Tab()
                Text3.Text = BYTE0   'Course

                Call UpdateLine()
                TAGSORTOPTION = 2
                ' The filter is emptied so the sort covers every line, then put back.
                TempVar2 = Text6.Text   'save the contents of the filter box
                Text6.Text = ""
                If MnuTagsDirect.IsChecked Then SORT()
                Text6.Text = TempVar2
            End If
        End If

        SUBMESSAGE = "TeamTagNumbers.Text1_LostFocus"
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub Text2_DblClickHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Text2.PreviewMouseDown
        ' Any mouse press here marks Text1 as pending, so its next lost-focus runs the update.
        Text1Hot = True
        If e.LeftButton = Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            'this toggles the List.
            Call Text2_DblClick()
        End If
    End Sub

    Private Sub Text2_DblClick()
        If List1.Visibility = 0 Then
            List1.Visibility = 1
        Else
            List1.Visibility = 0
        End If
    End Sub

    Private Sub Text2_GotFocusHandler() Handles Text2.GotFocus
        Text2_GotFocus()
    End Sub

    Private Sub Text2_GotFocus()

        If List1.Visibility = 1 Then List1.Visibility = 0

        List2.Visibility = 1
    End Sub

    Private Sub Text2_LostFocusHandler() Handles Text2.LostFocus
        Text2_LostFocus()
    End Sub

    Private Sub Text2_LostFocus()
        'this is called whenever the Category is wrongly entered. I have removed the option
        'of entering a category not listed in the Reader_Options.txt - I think that if you don't 
        'see something listed in the Options file then it should not be allowed. This supports the
        'master list idea.
        'This code is more complex than the course tag code below because the Category section
        'can contain mixed entries (eg PP,BRIANS)

        If ERRORTRAP Then On Error Resume Next
        ' Visibility 0 is Visible, so validation runs only while List1 is hidden or collapsed.
        If List1.Visibility = 0 Then Exit Sub

        Text2.Text = UCase(Text2.Text)

        Dim I, J As Integer
        Dim CATEGORY_FOUND As Boolean

        ' With one item or none the list is not checked, but the line is still updated below.
        If Not List1.Items.Count <= 1 Then
            For I = 0 To List1.Items.Count - 1
                BYTE8 = List1.Items(I).ToString
                ' Text2 was upper-cased, and this comparison is case-sensitive, so list entries
                ' must be upper case to match.
                If BYTE8 = Text2.Text Then
                    CATEGORY_FOUND = True
                    Exit For
                Else
                    ' A mixed entry such as "PP,BRIANS" also accepts the text before its first
                    ' comma, here "PP".
                    J = InStr(BYTE8, ",")
                    If Not J = 0 Then
                        If Strings.Left(BYTE8, J - 1) = Text2.Text Then
                            CATEGORY_FOUND = True
                        End If
                    End If
                End If
            Next I

            If CATEGORY_FOUND = False Then
                Dim TempVar As String = "Category " & Text2.Text & " does not exist in Categories.txt " & vbNewLine &
                    " Click OK to accept it, or CANCEL to revert to original."
                MESSAGEACTIVE = True
                Reply = MsgBox(TempVar, vbOKCancel, "WARNING - Invalid CATEGORY ")
                ' 2 is Cancel. The category is restored from the stored line; OK keeps the typed
                ' value.
                If Reply = 2 Then
                    'need to revert to original number 
                    CURRENT_LINE = TAGGFILE(IndexInFile)
                    Call Strip1Tab() : Call Strip1Tab() : Call Strip1Tab()
                    Text2.Text = BYTE0
                End If
            End If
        End If

        UpdateLine()
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.Text2_LostFocus. "
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub Text3a_click(sender As Object, e As Input.MouseButtonEventArgs) Handles Text3a.PreviewMouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            'this toggles the List.
            Call Text3_DblClick()
        End If
    End Sub

    Private Sub Text3a_GotFocusHandler() Handles Text3a.GotFocus
        Call Text3_GotFocus()
    End Sub


    Private Sub Text3a_LostFocusHandler() Handles Text3a.LostFocus
        Call Text3_LostFocus()
    End Sub


    Private Sub Text3a_Keyup(sender As Object, e As KeyEventArgs) Handles Text3a.KeyUp
        'this captures repeating keys
        Key2Ascii.KeyUpValue = e.Key
        ArrowKey()

        List2.Visibility = 0
    End Sub

    Private Sub Text3_DblClickHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Text3.PreviewMouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            'this toggles the List.
            Call Text3_DblClick()
        End If
    End Sub

    Private Sub Text3_DblClick()
        If List2.Visibility = 0 Then
            List2.Visibility = 1
        Else
            List2.Visibility = 0
        End If
    End Sub

    Private Sub Text3_GotFocusHandler() Handles Text3.GotFocus
        Call Text3_GotFocus()
    End Sub

    Private Sub Text3_GotFocus()
        List1.Visibility = 1
        ' Opening the course list selects the current course. An empty course selects the first
        ' entry, and an unmatched course leaves the selection as it was.
        If Not List2.Visibility = 0 Then
            List2.Visibility = 0
            If Not Text3.Text = "" Then
                'this still works fine as is - there is a bit of overhead but it always displays the correct course name
                'when returning the editbox focus to the course line. Doing a SHIFT+TAB (from teamname lines) or a ARROW DOWN from the line
                'above. And tagging works properly.
                Dim I As Integer
                For I = 0 To List2.Items.Count - 1
                    If List2.Items(I).ToString = Text3.Text Then
                        List2.SelectedIndex = I
                        Exit Sub
                    End If
                Next I
            Else
                List2.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub Text3_LostFocusHandler() Handles Text3.LostFocus
        Text3_LostFocus()
    End Sub

    Private Sub Text3_LostFocus()

        Dim I As Integer
        Dim COURSE_FOUND As Boolean

        If ERRORTRAP Then On Error Resume Next
        If List2.Visibility = 0 Then Exit Sub
        If Not List2.Items.Count <= 1 Then
            For I = 0 To List2.Items.Count - 1
                BYTE8 = List2.Items(I).ToString
                ' Case-insensitive match. The box then takes the list's own spelling.
                If UCase(BYTE8) = UCase(Text3.Text) Then
                    Text3.Text = BYTE8
                    COURSE_FOUND = True

                    Exit For
                End If
            Next I

            If COURSE_FOUND = False Then
                Dim TempVar As String = "Course " & Text3.Text & " does not exist in TagReader_Options.txt " & vbNewLine &
                    " Click OK to accept it, or CANCEL to revert to original."
                MESSAGEACTIVE = True
                Reply = MsgBox(TempVar, vbOKCancel, "WARNING - Invalid CATEGORY ")
                If Reply = 2 Then
                    'need to revert to original number 
                    CURRENT_LINE = TAGGFILE(IndexInFile)
                    Call Strip1Tab() : Call Strip1Tab() : Call Strip1Tab() : Call Strip1Tab()
                    Text3.Text = BYTE0
                End If
            End If
        End If

        UpdateLine()
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.Text3_LostFocus. "
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub Tex4_Keydown() Handles Text4.PreviewKeyDown
        'this captures the editbox content (in case it is deemed to be incorrect) 
        HoldText4 = Text4.Text
    End Sub

    Private Sub Text4_ClickHandler() Handles Text4.KeyUp
        Text4_Click()
    End Sub

    Private Sub Text4_Click()

        'this first bit tests for key presses when editing names without actually clicking on the name line.
        MYBRUSH = New SolidColorBrush(Color.FromRgb(224, 224, 224))
        ' Compares string forms, so this matches only a solid opaque brush of this grey. The grey
        ' marks a line that is not the team's first tag.
        If MYBRUSH.ToString = Text4.Background.ToString Then
            MESSAGEACTIVE = True
            MsgBox("Names should be entered on the first Tag of each team. Go up to add names.")
            ' Restores the text captured on PreviewKeyDown, before this key took effect.
            Text4.Text = HoldText4
            Exit Sub
        End If
    End Sub


    Private Sub Text5_GotFocusHandler() Handles Text5.GotFocus
        Text5_GotFocus()
    End Sub

    Private Sub Text5_GotFocus()
        'this does not cause a visible effect - it just hides the nasty blue highlight
        List1.Visibility = 1 ' 2
        List2.Visibility = 1
    End Sub

    Private Sub Text5_KeyUpHandler(sender As Object, e As Input.KeyEventArgs) Handles Text5.KeyUp
        'ths code lets the key_up event be open to normal windows behaviour for speed
        'but converts the event to keydown for second set of fubctions which seem to behave better
        Shift = 0  'used by numer extension
        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            Shift = 1
        End If

        Key2Ascii.KeyUpValue = e.Key
        Text5_KeyUp(Key2Ascii.KeyUpValue, Shift)
        ShowSave()
    End Sub


    Private Sub Text5_KeyUp(KeyUpValue As Input.Key, Shift As Integer)


        'this detects presses of numbers 3 or more times as tag numbers.
        'it is constrained not to allow presses of less than 3 characters to be searched
        'see tagnums tutorials page.

        'I had to change this to capture KeyUp because KeyDown does not first clear the Text5.text
        'in the reader. If you tap 3,2 then tag 32 arrives and you tag a runner correctly. KeyUp first clears Text5 then loads it up
        'when the second 2 is pressed.
        'ALT+F4 closes the app, so must prevent this when sending the ascii numbers...

        If ERRORTRAP Then On Error Resume Next

        Dim KeyChar, TempValue, OldCode As String
        Dim TagStartLine As Integer


        KeyChar = Key2Ascii.Key2Asc(KeyUpValue, 1)
        If KeyChar = "" Then Exit Sub

        'Some keys will show as "" and not zero. you cannot use  " Val(BYTE0)    '0-9"

        If Frame3.Visibility = 0 Then
            Text5.Text = OldText5
            Exit Sub
        End If

        ' Only A to Z are appended. Any other key restores the previous text unchanged.
        If Asc(KeyChar) < 65 Or Asc(KeyChar) > 90 Then
            'All characters stripped text5 when Backspace or Shift detected. (or ctrl or ALT)
            'Now this sub  forces only A1 codes (if you type 32 it becomes A32 and B32)
            'ie it prevents repeated alpha characters
            Text5.Text = OldText5
        Else
            ' Keeps only the last four letters, for example "ABCD" plus "E" gives "BCDE". Once
            ' four are held, every further letter starts a new lookup.
            Text5.Text = Microsoft.VisualBasic.Right(OldText5 & KeyChar, 4)   'this right code ensures that only 4 chars can be entered (Vers 2.0f)
        End If

        OldText5 = Text5.Text
        Text5.CaretIndex = Len(Text5.Text)

        ' No search is made until four characters are held.
        If Len(Text5.Text) < 4 Then
            Exit Sub
        End If

        CancelSort = False
        TagFromReader = False
        LoadTagLine = True
        FitNamesCaseControl = 0      'this prevents Team name case routine being called twice.

        CURRENT_LINE = TAGGFILE(IndexInFile)
        TempValue = CURRENT_LINE
        Call GetDelimitedText()
        OldCode = Trim(BYTE0)
        TempValue = CURRENT_LINE

        ' Kept because FindAndDisplay moves IndexInFile to the line holding the keyed code.
        TagStartLine = IndexInFile
        FindAndDisplay()    'this sub is needed to search for keyed in codes
        VScroll1.Value = (IndexInFile)

        '< Make sure there are no other lines with this Tag in the rest of the group
        Dim I As Integer
        CURRENT_LINE = TAGGFILE(IndexInFile)

        I = 0
        Do Until CURRENT_LINE = ""
            GetTabDelimitedText()
            If I = 0 Then BYTE2 = BYTE0
            I = I + 1
        Loop '>

        'Catch a situation where an unasigned tag is being shifted to a team
        If I = 1 And TempValue <> "" Then
            'there is more than one line in team - so safe to shift tag.
            Dim Message As String = "You have entered the ID code of an un-assigned Tag." & vbNewLine &
                "Do you want to replace Tag " & OldCode & " with this Tag " & BYTE2 & " for team" & vbNewLine & TempValue & "?" & vbNewLine &
                "Click YES to replace the Tag, or NO to allow you to edit this new line."
            MESSAGEACTIVE = True
            Reply = MsgBox(Message, vbYesNo, "ALLOCATE A DIFFERENT TAG TO THIS TEAM?")
            If Reply = 6 Then
                ' Swap: the team's data moves onto the start line with the new code in front, and
                ' the found line is left holding just the old code.
                TempValue = " " & BYTE2 & TempValue     'putting the original tag on the line
                TAGGFILE(TagStartLine) = TempValue
                TAGGFILE(IndexInFile) = " " & OldCode
                IndexInFile = OrigIndex
                OldText5 = BYTE2
                FindAndDisplay()
            End If
        ElseIf TagFoundInFile = False And MnuMANUAL.IsChecked = True Then
            'add feature to allow user to create a new Tag number in the Tag number file..
            Dim Message As String = "You have entered an ID code which does not exist in Tagnums.txt" & vbNewLine &
                "Do you want to create a new Tag " & OldText5 & "? " & vbNewLine &
                "CAUTION - MAKE SURE THAT THIS TAG PHYSICALLY EXISTS. You are better to place a new Tag in the Reader to create this line." & vbNewLine &
                vbNewLine &
                "Click YES to insert the new Tag, or NO revert to the original Tag."
            MESSAGEACTIVE = True
            Reply = MsgBox(Message, vbYesNo, "CREATE A NEW TAG?")
            If Reply = 6 Then
                'insert a new blank line in the tagfile
                ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1)
                ' Walks downward so no entry is overwritten before it is copied. With UBound 10
                ' and IndexInFile 5, after the ReDim entries 6..10 move to 7..11 and entry 6 takes
                ' the new tag.
                For I = UBound(TAGGFILE) To IndexInFile + 2 Step -1
                    TAGGFILE(I) = TAGGFILE(I - 1)
                Next I
                TAGGFILE(IndexInFile + 1) = " " & OldText5
                'put the new tag number (in oldtext5) on it.
                IndexInFile = IndexInFile + 1
                TagEndLine = TagEndLine + 1
                ' Keeps the scroll range in step with the one-line growth of TAGGFILE.
                VScroll1.Maximum = VScroll1.Maximum + 1
                FindAndDisplay()
            Else
                'just keep OldText5 the same as before
                Call ShowTagFile()
            End If
        Else
            Call ShowTagFile()
        End If


        ' CancelSort was cleared before the lookup, so a True here was set during it. It skips one
        ' sort and is then reset.
        If LiveRegistration = True Then
            If Not CancelSort = True Then
                TAGSORTOPTION = 2
                SORT()
            Else
                CancelSort = False
            End If
        End If

        SUBMESSAGE = "TeamTagNumbers.Text5_KeyUp"
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub


    Private Sub VScroll1_ChangeHandler() Handles VScroll1.ValueChanged
        VScroll1_Change()
    End Sub

    Private Sub VScroll1_Change()

        ' Scroll changes are ignored until FormJustLoaded is True.
        If FormJustLoaded = False Then Exit Sub
        If ERRORTRAP Then On Error Resume Next
        ' The edited line must be saved before IndexInFile moves, or the edit would be written to
        ' the new line.
        UpdateLine()
        ' IndexInFile never reaches UBound, so the last entry is never shown. The export loop
        ' skips the same entry.
        If CInt(VScroll1.Value) < UBound(TAGGFILE) Then
            IndexInFile = VScroll1.Value
        Else
            IndexInFile = UBound(TAGGFILE) - 1
        End If
        ShowTagFile()

        SUBMESSAGE = "TeamTagNumbers.VScroll1_Change"
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub SmartScrollUp() Handles ScrollUp.Click
        If ERRORTRAP Then On Error Resume Next
        Dim DesiredLocation As Integer = Val(TextBox1.Text)

        If Not DesiredLocation = 0 Then
            TextBox1.Text = ""
        Else

            FindScrollData() 'find out what the next blank line or next full line IndexInFile_  are..

            If BlankFlag = True Then
                If NextLoadedLineUp = IndexInFile - 1 Then
                    'prevents infinite loop if up arrow pressed twice in a row
                    IndexInFile = IndexInFile - 1
                    ' After stepping onto the loaded line above, the recursive call searches for
                    ' the next blank line upward from there.
                    SmartScrollUp()
                    Exit Sub
                Else
                    DesiredLocation = NextLoadedLineUp + 1
                End If
            Else
                If NextBlankLineUp = 0 Then
                    DesiredLocation = IndexInFile - CInt(LoadedTagCount / 2)
                    If DesiredLocation < 4 Then DesiredLocation = 4
                Else
                    DesiredLocation = NextBlankLineUp
                End If
            End If
        End If

        Call ShowTagFile()
        VScroll1.Value = DesiredLocation

        SUBMESSAGE = "TeamTagNumbers.SmartScrollUp. "
        If Not Err.Number = 0 Then ADDtoLOG()

    End Sub


    Private Sub SmartScrollDown() Handles ScrollDown.Click
        If ERRORTRAP Then On Error Resume Next
        Dim DesiredLocation As Integer = Val(TextBox1.Text)
        If Not DesiredLocation = 0 Then
            TextBox1.Text = ""
        Else

            FindScrollData() 'find out what the next blank line or next full line IndexInFile_  are..

            If BlankFlag = True Or NextBlankLineDown = 0 Then
                If Not NextLoadedLineDown = 0 Then
                    DesiredLocation = NextLoadedLineDown
                Else
                    ' With no blanks counted, the jump uses the loaded count instead. It stops at
                    ' UBound-1, the last line that can be shown.
                    If EmptyTagCount = 0 Then EmptyTagCount = LoadedTagCount
                    DesiredLocation = IndexInFile + CInt(EmptyTagCount / 2)
                    If DesiredLocation > UBound(TAGGFILE) - 1 Then DesiredLocation = UBound(TAGGFILE) - 1
                End If

            Else
                DesiredLocation = NextBlankLineDown
            End If
        End If

        Call ShowTagFile()
        VScroll1.Value = DesiredLocation

        SUBMESSAGE = "TeamTagNumbers.SmartScrollDown."
        If Not Err.Number = 0 Then ADDtoLOG()
    End Sub

    Private Sub FindScrollData()

        'this is called by the smartscrollbar to give info to up and down scroll routines

        If ERRORTRAP Then On Error Resume Next
        BlankFlag = False

        ' A line counts as blank when its trimmed text is shorter than six characters.
        If Len(Trim(TAGGFILE(IndexInFile))) < 6 Then BlankFlag = True

        Dim I As Integer
        Dim TestLine As String
        LoadedTagCount = 0
        EmptyTagCount = 0
        NextBlankLineUp = 0
        NextBlankLineDown = 0
        NextLoadedLineUp = 0
        NextLoadedLineDown = 0

        ' Scans outward from the current line, so the first hit in each direction is the nearest.
        ' Zero means none found; it cannot clash with a real index because indices start at 4.
        For I = IndexInFile - 1 To 4 Step -1
            If I < 4 Then Exit For
            TestLine = TAGGFILE(I)
            If Len(Trim(TestLine)) < 6 Then
                ' Blank targets are only recorded from a loaded line, and loaded targets only from
                ' a blank line.
                If NextBlankLineUp = 0 And BlankFlag = False Then NextBlankLineUp = I
                EmptyTagCount = EmptyTagCount + 1
            Else
                If NextLoadedLineUp = 0 And BlankFlag = True Then NextLoadedLineUp = I
                LoadedTagCount = LoadedTagCount + 1
            End If
        Next I

        For I = IndexInFile + 1 To UBound(TAGGFILE) - 1
            TestLine = TAGGFILE(I)
            If Len(Trim(TestLine)) < 6 Then
                If NextBlankLineDown = 0 And BlankFlag = False Then NextBlankLineDown = I
                EmptyTagCount = EmptyTagCount + 1
            Else
                If NextLoadedLineDown = 0 And BlankFlag = True Then NextLoadedLineDown = I
                LoadedTagCount = LoadedTagCount + 1
            End If
        Next I
        SUBMESSAGE = "TeamTagNumbers.FindScrollData."
        If Not Err.Number = 0 Then ADDtoLOG()

    End Sub


    'end of file
End Class
