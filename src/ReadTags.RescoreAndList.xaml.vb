' Handles the tag list window's rescoring, save-and-print, lost-punch and list-selection actions.
' Command7_Click walks the selected list entries and, through ReScoreTag, New_Tag_Scoring,
' SaveScoredTag and ComboDoSummaryFiles, rescores either the first selection or every selected
' entry when Check2 is ticked. Much state is shared through class-level fields: the loop counter N
' picks the entry ReScoreTag reads, CONDENSED and SHORTCONDENSED carry the current tag, and
' ComboON, ComboCount and OtherTagsInThisTeam decide how many extra scoring passes follow.
' Command8_Click switches between a save step and a print step by its own caption, and List1_Click
' rebuilds the selection from the click index recorded on mouse-up.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.Windows.Input
Imports System.Windows.Media
Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region "Declarations"
#End Region

#Region "Command7_Click - ReScoreAll button"
    ''' <summary>
    ''' Runs under On Error Resume Next when ERRORTRAP is set, so a failing step does not stop the
    ''' loop, and any error still recorded at Exit_Sub is logged. A ticked Check2 chooses the
    ''' whole-selection run; otherwise only one entry is rescored.
    ''' </summary>
    Public Sub Command7_Click()
        'Re-scores all tags in this File.
        'Could be large number so certain errors are deferred to future re-scoring.
        Dim Preview_Check5 As Boolean
        Dim Rescore_Started As Boolean
        If ERRORTRAP Then On Error Resume Next
        InsertedLine = ","
        ManualBriefWarning = False
        Me.Cursor = Cursors.Wait
        ' The wait cursor is shown and DoEvents lets the window repaint before the long run
        ' starts.
        Call RogaineID.DoEvents()
        HideSaveButton()
        Command10.Visibility = Windows.Visibility.Hidden
        ComboON = False
        COMBORESULTS = False
        LinesEdited = False
        NetworkMessageGiven = False
        ManualScoreWarning = False
        Label8.Visibility = Windows.Visibility.Hidden
        ProgressBar1.Visibility = Windows.Visibility.Hidden
        Lost_Tag.Visibility = Windows.Visibility.Hidden
        If BASICFORM Then BASIC_READER.Progressbar1.Visibility = Windows.Visibility.Hidden
        If BASICFORM Then BASIC_READER.Label11.Visibility = Windows.Visibility.Hidden
        Text4.Text = ""
        If Command18.Visibility = Windows.Visibility.Visible Then Command18.Visibility = Windows.Visibility.Hidden
        ' The punch file is loaded into memory before any scoring call in the loop.
        ReadPunchFile2RAM()
        If Check2.IsChecked = True Then
            Command8.Visibility = Windows.Visibility.Hidden
            RESCOREALL = True
            UnusualPunches = ","
            MnuDeleteSummaries_Click()
            Label3.Content = " Re-Scoring - -"
            Label3.Visibility = Windows.Visibility.Visible
            Label10.Visibility = Windows.Visibility.Hidden
            Label11.Visibility = Windows.Visibility.Hidden
            Label12.Visibility = Windows.Visibility.Hidden
            ' Check5 is cleared for the whole run and restored after the loop. That restore is
            ' reached whenever this branch was taken at the start of the run.
            Preview_Check5 = Check5
            Rescore_Started = True
            Check5 = False
            Label1.Background = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            Label1.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
            Label1.Text = "WAIT - - -"
            ' The scored directory file name list is reset to a single slot for the new run.
            ReDim SCOREDDIRECTORYFILENAMES(0)

        Else
            RESCOREALL = False

        End If
        Dim PreviousFile As String = ""
        Dim Prevdash2 As String = ","
        Dim NewFile As String = "", Y As String = ""
        Dim X As String
        Dim LastLine As Boolean = False
        Dim icount As Integer
        Dim N2 As Integer

        Label13.Visibility = Windows.Visibility.Hidden
        Vscroll1.Visibility = Windows.Visibility.Hidden
        ' N2 is the highest valid index into List1.Items.
        N2 = List1.Items.Count - 1

        ' N is the class-level counter, not a local; ReScoreTag reads it to choose which selected
        ' entry to score, so its value during each pass matters.
        For N = 0 To List1.SelectedItems.Count - 1
            ComboON = False
            COMBORESULTS = False
            If List1.SelectedItems.Count < N Then
                GoTo Exit_Sub
            End If
            If N > N2 Then ' no more
                If Check2.IsChecked = True Then ' so do all
                    LastLine = True
                Else
                    Exit For
                End If

            Else
                If Check2.IsChecked = True Then ' do all
                    'check that not TeamNumber
                    Y = List1.SelectedItems.Item(N).ToString ' punch number
                    ' The text before the first underscore groups entries; consecutive entries
                    ' sharing it are collected in Prevdash2, and the group is processed again once
                    ' a different prefix appears.
                    icount = InStr(1, Y, "_")
                    NewFile = Strings.Left(Y, icount - 1)  'extract the Punch Number not the team number.
                    ' The first entry, with PreviousFile still empty, and every entry with the
                    ' same prefix as the last one go to 1111 to be appended; only a change of
                    ' prefix runs the group loop below.
                    If NewFile <> PreviousFile And PreviousFile <> "" Then
                    Else
                        GoTo 1111
                    End If

                Else
                    GoTo 1112
                End If

            End If

            ' Example: after A_1 and A_2, Prevdash2 is ",A_1,A_2,". When B_1 arrives the leading
            ' comma is stripped, A_1 is taken with "A_2," left over and scored again, then A_2 is
            ' taken with nothing left and the loop exits. So every member of a group but the last
            ' is rescored, and the group restarts as "B_1,".
            If Strings.Left(Prevdash2, 1) = "," Then Prevdash2 = Right(Prevdash2, Len(Prevdash2) - 1)
            Do
                icount = InStr(1, Prevdash2, ",")
                X = Strings.Left(Prevdash2, icount - 1)
                Prevdash2 = Right(Prevdash2, Len(Prevdash2) - icount)
                If Prevdash2 <> "" Then
                    CONDENSED = X
                    ' The last four characters are dropped before scoring, the same trim
                    ' ReScoreTag applies.
                    SHORTCONDENSED = Strings.Left(CONDENSED, Len(CONDENSED) - 4)
                    CONDENSED = SHORTCONDENSED
                    Label3.Content = CONDENSED
                    Me.MnuInsertBrief.IsEnabled = True
                    Me.MnuInsertBrief.IsChecked = False
                    New_Tag_Scoring()
                    SaveScoredTag()
                    ComboDoSummaryFiles()

                    ' Team-mate tags come from a comma-separated list; an entry with no trailing
                    ' comma is not scored, because the loop stops when no comma is found. These
                    ' names are used as given, without the four-character trim.
                    If OtherTagsInThisTeam <> "" And EXPANDED = True Then
                        X = OtherTagsInThisTeam
                        Do While X <> ""
                            icount = InStr(1, X, ",")
                            If icount = 0 Then Exit Do
                            SHORTCONDENSED = Strings.Left(X, icount - 1)
                            CONDENSED = SHORTCONDENSED
                            X = Right(X, Len(X) - icount)
                            New_Tag_Scoring()
                            SaveScoredTag()
                            ComboDoSummaryFiles()
                        Loop
                    End If
                    If ComboON = True Then

                        If N > N2 Then Exit For

                        ' Extra combo passes: ComboCount is decremented before each one, and the
                        ' loop stops once it drops below 1, resetting it to 1. With ComboCount = 3
                        ' there are passes at 2 and 1, and it ends at 1.
                        Do
                            ComboCount = ComboCount - 1
                            If ComboCount < 1 Then
                                ComboCount = 1
                                Exit Do
                            End If
                            ReScoreTag()
                            SaveScoredTag()
                            ComboDoSummaryFiles()
                        Loop
                    End If

                    ' ComboON is cleared after each tag's passes so the next tag does not inherit
                    ' them.
                    ComboON = False
                Else
                    Exit Do

                End If
            Loop
            If LastLine = True Then
                Exit For
            End If
            ' After a group has been processed, the current entry starts the new group.
            PreviousFile = NewFile
            Prevdash2 = Y & ","
            GoTo 1115
1111:
            ' Appends the current entry to the group; it then falls through to 1115 and is scored
            ' now as well.
            Prevdash2 = Prevdash2 & Y & ","
1115:
            PreviousFile = NewFile


            ' Every entry reaching here is scored once by ReScoreTag using the current N, then
            ' saved and summarised, followed by the same combo repeat as above.
            ReScoreTag()
            SaveScoredTag()
            ComboDoSummaryFiles()
            If ComboON = True Then

                Do
                    ComboCount = ComboCount - 1
                    If ComboCount < 1 Then
                        ComboCount = 1
                        Exit Do
                    End If
                    ReScoreTag()
                    SaveScoredTag()
                    ComboDoSummaryFiles()
                Loop
            End If
            ComboON = False
            GoTo 1119
1112:
            ' Without Check2 only one pass is made: ReScoreTag scores the selected entry at index
            ' 0 and the loop ends, with no save or summary call here.
            Label13.Visibility = Windows.Visibility.Hidden
            Vscroll1.Visibility = Windows.Visibility.Hidden
            ReScoreTag()
            Exit For
1119:

            ' A False ProgressBarOK stops the run; below it is reported as corrupted scored files
            ' and set back to True.
            If ProgressBarOK = False Then Exit For
        Next

        ' Only a run that began with Check2 ticked clears the list selection, restores Check5 and
        ' shows the finished state.
        If Rescore_Started = True Then
            List1.SelectedItems.Clear()
            Command7.Content = "Rescore selected Tag -"
            Call Delay(500)
            Label3.Content = "Scoring Finished "
            Label10.Visibility = Windows.Visibility.Hidden
            Label11.Visibility = Windows.Visibility.Hidden
            Label12.Visibility = Windows.Visibility.Hidden
            If ProgressBarOK = True Then
                SPLASH(2000, "Defsound", "Re-Scoring finished.")
            Else
                SPLASH(3000, "Ringin", " Corrupted scored files. " & vbNewLine & "Re-Scoring halted.")
                ProgressBarOK = True
            End If
            Check5 = Preview_Check5
            Label1.Text = "Re-scoring finished."
            Label1.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
            Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        End If

' Paths leaving the loop, including the early GoTo, end here. The run flag is reset, and Check2 is
' unticked so the next click rescores a single entry. SUBMESSAGE is set to this routine's name
' before ADDtoLOG is called for any error left by Resume Next.
Exit_Sub:
        RESCOREALL = False
        Check2.IsChecked = False
        Me.Cursor = Cursors.Arrow
        SUBMESSAGE = "ReadTags.Command7_Click"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
        Exit Sub
    End Sub
#End Region
    ''' <summary>
    ''' Sets CONDENSED to the tag to score and calls New_Tag_Scoring; it does not save, so callers
    ''' follow it with SaveScoredTag and ComboDoSummaryFiles. When ScrollRescoring is set the tag
    ''' comes from RollTag, otherwise from the selected entry at index N.
    ''' </summary>
    Private Sub ReScoreTag() 'used only with Re-Score
        If ERRORTRAP Then On Error Resume Next
        If ScrollRescoring Then
            CONDENSED = RollTag
        Else
            Dim icount As Integer = N 'Required when not scrollscanning
            ' With nothing selected, List1SingleName is added to the selection so that index 0
            ' exists.
            If List1.SelectedItems.Count = 0 Then
                List1.SelectedItems.Add(List1SingleName)
                icount = 0 ' a single tag exists.
            Else
                ' An N beyond the selection count falls back to the last selected entry.
                If N > List1.SelectedItems.Count Then icount = List1.SelectedItems.Count - 1
            End If
            CONDENSED = List1.SelectedItems.Item(icount).ToString
        End If
        ' Drops the last four characters; a 10-character entry leaves 6.
        SHORTCONDENSED = Strings.Left(CONDENSED, Len(CONDENSED) - 4)
        CONDENSED = SHORTCONDENSED
        ' The label update and DoEvents repaint are skipped in scroll mode.
        If ScrollRescoring = False Then
            Label3.Content = CONDENSED
            Call RogaineID.DoEvents()
        End If
        Me.MnuInsertBrief.IsEnabled = True
        Me.MnuInsertBrief.IsChecked = False
        New_Tag_Scoring()
        SUBMESSAGE = "ReadTags.ReScoreTag"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub
#Region "BUTTON COMMAND8 - 'Print / Save'"
    Private Sub Command8_ClickHandler() Handles Command8.Click
        Call Command8_Click()
    End Sub
    'Do Print and Save according to criteria.
    'Printing only occurs if Check1 True.
    Private Sub Command8_Click()
        If ERRORTRAP Then On Error Resume Next
        EarlyComboActive = False
        Dim EditedTag As Boolean, icount As Integer
        Dim FirstLineNumber As Integer = 0, ComboCount1 As Integer
        ' The caption acts as the button's state: after a save it becomes PRINT, so the next click
        ' only prints and jumps to Err100.
        If Command8.Content = "PRINT" Then
            ' ManualPrint is raised only for the duration of this print call.
            ManualPrint = True
            PrintTagTeamResult()
            ManualPrint = False
            HideSaveButton()
            Command8.Background = New SolidColorBrush(Colors.Green)
            GoTo Err100
        End If
        'Do a save and print of edited and/or Combo affected tags
        EditedTag = LinesEdited
        LinesEdited = False
        SaveEditedTag()

        ' Keeps the current tag with its first space removed, so it can be restored after
        ' team-mate tags overwrite CONDENSED below.
        Dim ADummySource As String = Replace(CONDENSED, " ", "", 1, 1, vbTextCompare) ' if combo this tags may change.
        NetworkMessageGiven = False
        ' In combo mode ComboCount and EditedLineCount are recorded around a save, rescore and
        ' second save, so they can be put back before the final rescore.
        If ComboON = True Then
            ComboCount1 = ComboCount
            SaveScoredTag()
            New_Tag_Scoring()
            SaveScoredTag()
            ComboDoSummaryFiles()
            FirstLineNumber = EditedLineCount
            LinesEdited = False
        Else
            SaveScoredTag()
            ComboDoSummaryFiles()
        End If

        LinesEdited = False
        ' Team-mate tags are rescored here only outside a full rescore, since Command7_Click
        ' handles them itself in that case.
        If OtherTagsInThisTeam <> "" And EXPANDED = True And RESCOREALL = False Then
            Dim X As String = OtherTagsInThisTeam
            Do While X <> ""
                icount = InStr(1, X, ",")
                If icount = 0 Then Exit Do
                SHORTCONDENSED = Strings.Left(X, icount - 1)
                CONDENSED = SHORTCONDENSED
                X = Right(X, Len(X) - icount)
                Label3.Content = CONDENSED
                Call RogaineID.DoEvents()
                Me.MnuInsertBrief.IsEnabled = True
                Me.MnuInsertBrief.IsChecked = False
                New_Tag_Scoring()
                SaveScoredTag()
                ComboDoSummaryFiles()
            Loop
            ' Restores the original tag, and in combo mode its line count and combo count, then
            ' scores it again so the window ends on the tag that was saved.
            CONDENSED = ADummySource
            SHORTCONDENSED = ADummySource 'for Combos ONLY
            Label3.Content = CONDENSED
            Call RogaineID.DoEvents()
            Me.MnuInsertBrief.IsEnabled = True
            Me.MnuInsertBrief.IsChecked = False
            If ComboON = True Then
                EditedLineCount = FirstLineNumber
                ComboCount = ComboCount1
            End If

            New_Tag_Scoring()
        End If
        If Check1.IsChecked = True Then PrintTagTeamResult()
        EditedTag = False
        ' In combo mode EditedTag becomes True when the scroll position differs from
        ' LastTagStartLine, which is then updated, or when it is not just past LastTagEndLine.
        If ComboON = True And Label13.Visibility = Windows.Visibility.Visible Then
            If LastTagStartLine <> CInt(Vscroll1.Value) Then 'if clicked at least once more then clicking DOES register as a second start
                EditedTag = True
                LastTagStartLine = CInt(Vscroll1.Value)
            End If
        End If
        If ComboON = True And CInt(Vscroll1.Value) <> LastTagEndLine + 1 Then EditedTag = True
        HideSaveButton()
        Label8.Visibility = Windows.Visibility.Visible
        ' On the basic form Label8 stays hidden when Option2 is unticked while Frame1 is shown.
        If BASICFORM Then If BASIC_READER.Option2.IsChecked = False And BASIC_READER.Frame1.Visibility = Windows.Visibility.Visible Then Label8.Visibility = Windows.Visibility.Hidden
        Frame3.Visibility = Windows.Visibility.Hidden
        HideDatePick()
        ChangingTime = False
        ' The button switches to the yellow PRINT state for the next click.
        Command8.Content = "PRINT"
        Command8.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))

        If Check1.IsChecked = False Then Command8.Visibility = Windows.Visibility.Visible

        ' EarlyComboActive is set only when combo mode, a visible Command10, an edit and a scroll
        ' value beyond LastTagEndLine + 1 all hold.
        If ComboON = True Then 'To show if Early Combo interception possible
            If Command10.Visibility = Windows.Visibility.Visible And EditedTag = True Then
                If CInt(Vscroll1.Value) > LastTagEndLine + 1 Then EarlyComboActive = True ' May need adjustment if Save via Ctrl+S
            End If
        End If

        If BASICFORM Then BASIC_READER.Label13.Visibility = Windows.Visibility.Hidden

Err100:
        ' Reached by both the print and save paths; a pending ManualBriefWarning is shown once and
        ' cleared.
        If ManualBriefWarning = True Then
            ManualBriefWarning = False
            SPLASH(1000, "Defsound", "Re-Scoring other Tags in this team.")
        End If
        SUBMESSAGE = "ReadTags.Command8_Click"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub
#End Region
    Private Sub Command9_ClickHandler() Handles Command9.Click
        Call Command9_Click()
    End Sub
    ''' <summary>
    ''' Collects the team numbers of the selected entries into FirstTeamNum and opens a fresh
    ''' LostPunch window for them.
    ''' </summary>
    Private Sub Command9_Click()
        'SL Timing Correction Button
        If ERRORTRAP Then On Error Resume Next
        Call ReadPunchFile2RAM()
        FirstTeamNum = ""
        Dim PreviousTeam As String = ""
        Dim N As Integer
        ' N is local here, so the class-level counter used by ReScoreTag is untouched. Only
        ' adjacent duplicate teams are merged: teams 12, 12, 15, 12 give "12,15,12".
        For N = 0 To List1.SelectedItems.Count - 1
            TEAMANDTAG = List1.SelectedItems.Item(N).ToString
            ' SplitTeam is called with TEAMANDTAG set, and TEAMONLY is read after it.
            SplitTeam()
            If FirstTeamNum = "" Then
                FirstTeamNum = TEAMONLY
            Else
                If PreviousTeam <> TEAMONLY Then FirstTeamNum = FirstTeamNum & "," & TEAMONLY
            End If
            PreviousTeam = TEAMONLY
        Next

        Dim wpfWindow As Windows.Window


        ' Any window already open under that name is closed before a new one is created.
        For Each wpfWindow In System.Windows.Application.Current.Windows
            If wpfWindow.Name = "WPFLostPunch" Then
                wpfWindow.Close()
            End If
        Next
        Dim Lost_Punch = New LostPunch
        ' The new window is stored in the Lost_Punch field; the local of the same name shadows it
        ' inside this method.
        Me.Lost_Punch = Lost_Punch
        Lost_Punch.Show()
        Lost_Punch.Label1.Content = " Add this PUNCH -"
        Lost_Punch.Label2.Width = 177
        Lost_Punch.Label2.Content = " - to these TEAMS...."
        Lost_Punch.Text1.ToolTip = "Enter the Number of the lost Punch or Punches. Separate with a comma."
        Lost_Punch.Command1.ToolTip = "Proceeds to credit the teams with the Punches listed."
        Lost_Punch.Text2.Visibility = Windows.Visibility.Visible
        Lost_Punch.Frame1.Visibility = Windows.Visibility.Visible
        ' Outside expanded mode the current tag's team number is filled in.
        If EXPANDED = False Then Me.Lost_Punch.Text2.Text = TAGTEAMNUMBER
Err100:
        SUBMESSAGE = "ReadTags.Command9_Click"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub
    ''' <summary>
    ''' Mouse-up on the time text starts a time change unless the date picker is already shown.
    ''' </summary>
    Private Sub DTPicker2_ChangeHandler() Handles DTPicker2text.PreviewMouseUp
        If DateShown = True Then Exit Sub
        ChangingTime = True
        Call FinishTimeChange()
        Call ShowDatePick()
    End Sub
    Private Sub DTPicker2_KeyUp(sender As Object, e As KeyEventArgs) Handles DTPicker2text.PreviewKeyUp
        If e.Key = Key.Enter Then
            ' An entry that does not parse as a date is reverted to the stored value instead of
            ' being applied.
            If IsDate(DTPicker2text.Text) Then
                DTPicker2 = CDate(DTPicker2text.Text)
                Call FinishTimeChange()
            Else
                DTPicker2text.Text = DTPicker2.ToString
            End If
            MouseIsUp()
        End If
        Return
    End Sub
    Private Sub List1_KeysDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles List1.PreviewKeyDown
        ' Only the left Shift and Ctrl keys are tracked; releasing any key clears both flags.
        If e.Key = Key.LeftShift Then ShiftKey = True
        If e.Key = Key.LeftCtrl Then ControlKey = True
    End Sub
    Private Sub List1_KeysUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles List1.PreviewKeyUp
        ShiftKey = False
        ControlKey = False
    End Sub
    Private Sub List1_DblClickHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.PreviewMouseDoubleClick
        Call List1SingleClick()
    End Sub
    Private Sub List1_CLickDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles List1.PreviewMouseDown
        ' Any mouse press on the list unticks Check2, so Command7_Click then rescores a single
        ' entry.
        Check2.IsChecked = False
    End Sub
    Private Sub List1_ClickHandler() Handles List1.PreviewMouseUp
        If List1.SelectedItems.Count > 0 Then
            Dim N As Integer
            ' The last selected entry is taken as the clicked one; its position in Items is found
            ' by text match, so the first item with equal text wins.
            Dim AccessNumber As String = List1.SelectedItems.Item(List1.SelectedItems.Count - 1).ToString 'most recently clicked
            For N = 0 To List1.Items.Count - 1
                If List1.Items(N).ToString = AccessNumber Then
                    ClickedIndex = N
                    Exit For
                End If
            Next
        End If

        Call List1_Click()

    End Sub
    Private Sub List1_Click()
        'there are two selection types - Shift Click selection does not interfere with Click and Hold selections.
        ' Also a shift Click above a Click and Hold inverts the selection perforce.

        ' Click and Hold.  This click is in the block of items (below the click) DESELECT REST OF THE BLOCK.
        'If the clicked item is selected (previous item in the block then Deselect during next click AND rest of the block, either side
        '   but don't remember and act on next CLICK AND HOLD for an UN-SELECTED click.

        ' Shift Click.   This selects or de-selects - The first Shift click does this the rest up or down to the shift-clicked item

        'Code to run a block Below a click and hold selection
        Static ClickedItem As String = ""
        ' Static locals keep the last clicked text and the Shift anchor index between calls.
        Static ClickIndex As Integer = 0
        Dim N As Integer, N3 As Integer, N4 As Integer
        Dim AccessNumber, ClickedAccessNo As String

        If List1.SelectedIndex = -1 Then List1.SelectedIndex = ClickedIndex
        If List1.SelectedItems.Count > 0 Then
            ClickedAccessNo = List1.Items(ClickedIndex).ToString
            For N = 0 To List1.SelectedItems.Count - 1
                AccessNumber = List1.SelectedItems.Item(N).ToString
                ' Clicking the same entry twice in a row deselects it and forgets it, so a third
                ' click selects it again.
                If AccessNumber = ClickedAccessNo And ClickedItem = ClickedAccessNo Then
                    List1.SelectedItems.RemoveAt(N)
                    ClickedItem = ""
                    ClickIndex = ClickedIndex
                    Return
                End If
            Next
            ClickedItem = ClickedAccessNo
            If ShiftKey = False And ControlKey = False Then
                ' The search starts at 1, so an entry at index 0 is never selected through this
                ' path.
                For N = 1 To List1.Items.Count - 1
                    If List1.Items.Item(N).ToString = ClickedAccessNo Then
                        List1.SelectedIndex = N 'to prod the List1 selecting action
                        Exit For
                    End If
                Next
            Else
                If ShiftKey = True Then
                    ' Shift replaces the selection with the inclusive range between the anchor and
                    ' the clicked index; anchor 7 and click 3 select items 3 to 7.
                    List1.SelectedItems.Clear()
                    N3 = ClickIndex
                    N4 = ClickedIndex
                    If N3 > N4 Then
                        N3 = ClickedIndex
                        N4 = ClickIndex
                    End If
                    For N = N3 To N4
                        AccessNumber = List1.Items(N).ToString
                        List1.SelectedItems.Add(AccessNumber)
                    Next
                End If
            End If
            ' The clicked index becomes the new anchor.
            ClickIndex = ClickedIndex
        Else
            List1.SelectedIndex = -1
        End If
        'Protect from Rare vb Bug, 
        If List1.SelectedItem IsNot Nothing Then
            ' An entry with empty text is not left selected.
            If List1.SelectedItem.ToString = "" Then List1.SelectedIndex = -1
        End If
    End Sub
    ''' <summary>
    ''' Shows the stored load-time message with its title, clears MessageinFormLoad and keeps the
    ''' answer in Reply.
    ''' </summary>
    Private Sub ShowFormLoadMessage()
        MESSAGEACTIVE = True
        MessageinFormLoad = False
        Reply = MsgBox(LastMessage, , LastMessageTitle)
    End Sub
    Private Sub Form_ActivateHandler() Handles MyBase.Activated
        Call Form_Activate()
    End Sub
End Class
