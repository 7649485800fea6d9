' Runs the ReadTags window's command buttons: reading and scoring the current tag, switching
' between the normal and wider re-score layouts, nudging the finish time, re-scoring combo course
' tags, batch debug scoring and closing the window. READ and a finish-time change run the same
' scoring chain in a fixed order: ScoreRawTagFile, team common punches, added punches, handicap,
' bonus files, final score, manual score and then ProcessQueryPunch. Shared flags such as
' KillDTPicker, ComboON, ComboCount, EXPANDED, RemovingManual, SearchBoxKilled and HaltDebug pass
' state between these handlers and stop one handler from re-triggering another. When ERRORTRAP is
' set, errors jump to PROC_ERR, where ADDtoLOG records any nonzero Err.Number; in the normal flow
' SUBMESSAGE is set just before that point.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports Microsoft.Win32
Imports System.Windows.Controls.Primitives
Imports WpfRogaineSCORE.Code
Imports System.Windows.Media
Imports System.IO

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Threading

Partial Public Class ReadTags

    Inherits Window

    ''' <summary>
    ''' Scores the current tag from scratch. When a combo course tag carries a manual brief, it can
    ''' instead delete every stored record for that tag and re-score the whole chain.
    ''' </summary>
    Private Sub Command1_Click()   '   READ button

        If ERRORTRAP Then On Error GoTo PROC_ERR
        '
        Dim N As Integer
        Dim I As Integer
        Dim LONGNAME As String
        Dim PARENTNAME As String
        Dim ID As String
        Dim Fullname As String
        '
        ' Keep a copy of the added punches so they can be restored after scoring.
        If PunchesAdded Is Nothing Then ReDim PunchesAdded(0)
        ' The copy is 1-based, with index 0 unused, matching PunchesAdded. It lets the list be
        ' restored just before scoring, whatever the calls in between did to it.
        ReDim AddedPunchHistory(UBound(PunchesAdded))
        If UBound(PunchesAdded) > 0 Then
            For I = 1 To UBound(PunchesAdded)
                AddedPunchHistory(I) = PunchesAdded(I)
            Next
        End If
        '
        ManualBriefWarning = False
        ' A checksum error stops READ before any course or picker state changes.
        CourseFromTagID()
        If CheckSumError Then GoTo PROC_EXIT
        ' KillDTPicker stays True while the course record is set up, so picker changes made here
        ' do not run FinishTimeChange. It is cleared on every way out of the combo branch, and
        ' after a normal score.
        LastTagStartLine = 1000
        KillDTPicker = True
        SetCourse2Record()
        '
        '   Check READ and DELETE alternative operations in combo courses
        '
        If ComboON Then

            RemoveManual = True
            ManualBriefLine = 0
            ' ReadScoredHistory runs with RemoveManual set, and ManualBriefLine is reset to 0
            ' first. A nonzero ManualBriefLine afterwards means a stored record for this tag holds
            ' a manual brief.
            ReadScoredHistory()
            '
            ' User wants to [remove manual] and one or more of the combo
            ' tags has manual file
            '
            If ComboON And ComboCount > 0 And ManualBriefLine > 0 Then

                MESSAGEACTIVE = True
                Reply = MsgBox("To remove a manual BRIEF from a Combo course tag, " &
                               "all stored records for this tag must be deleted and re-scored." & vbCrLf &
                               "Do you want to do this now?", vbYesNo, "CANNOT DELETE MANUAL BRIEF IN CHAIN COURSE.")
                '
                If Reply = vbYes Then
                    ' LONGNAME is the text after the first backslash, and PARENTNAME drops its
                    ' last four characters. For example, "RawTags\Team12_1234.raw" gives
                    ' "Team12_1234.raw" and "Team12_1234". With no backslash, InStr returns 0 and
                    ' the whole name is kept.
                    I = InStr(THISFILENAME, "\")
                    LONGNAME = Right(THISFILENAME, Len(THISFILENAME) - I)

                    PARENTNAME = VB.Left(LONGNAME, Len(LONGNAME) - 4)
                    N = UBound(ComboCourses)

                    ' Removes the raw tag and the score records of each combo course.
                    For I = 1 To N
                        ' Each combo course ID, from index 1, has three files removed if they
                        ' exist: the raw copy under "Course ID", the combo course score file named
                        ' PARENTNAME(ID).txt, and the matching file in ScoredTags.
                        ID = ComboCourses(I)
                        Fullname = PARENTPATH & "\Course " & ID & "\" & LONGNAME
                        If My.Computer.FileSystem.FileExists(Fullname) Then
                            FileIO.FileSystem.DeleteFile(Fullname)

                        End If
                        ' This removes the Combocourse Score file
                        Fullname = PARENTPATH & "\Course " & COMBOCOURSENAME & "\" & _
                                   PARENTNAME & "(" & ID & ").txt"  '  A current score record file.
                        If My.Computer.FileSystem.FileExists(Fullname) Then
                            FileIO.FileSystem.DeleteFile(Fullname)

                        End If
                        Fullname = PARENTPATH & "\ScoredTags\" & PARENTNAME & "(" & ID & ").txt"
                        If My.Computer.FileSystem.FileExists(Fullname) Then FileIO.FileSystem.DeleteFile(Fullname)

                    Next


                    ' The selected index is saved because the two Command6_Click calls and
                    ' ReloadTags rebuild List1. It is put back before New_Tag_Scoring.
                    N = List1.SelectedIndex
                    ' The first call collapses the expanded layout, ReloadTags re-runs Form_Load
                    ' and Form_Activate, and the second call expands again. With RemovingManual
                    ' set, that second call stops right after selecting a tag and clears the flag
                    ' itself, so the discrepancy search is skipped.
                    Command6_Click()   '   Sets back to normal form
                    '
                    ReloadTags()
                    '
                    RemovingManual = True
                    Command6_Click()
                    RemovingManual = False

                    Check2.IsChecked = False
                    Check2_MouseUp()


                    List1.SelectedIndex = N
                    Code.N = N
                    New_Tag_Scoring()


                    SaveScoredTag()  '  Just re-writes the combo original.
                    ComboDoSummaryFiles()
                    '
                    If ComboON Then
                        ' Each pass lowers ComboCount and re-scores and saves at the new count. A
                        ' count of 3 gives passes at 2 and 1, then stops when it reaches 0, so
                        ' with the first score that makes three saved results. The count is left
                        ' at 1.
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
                    KillDTPicker = False

                    GoTo PROC_EXIT
                Else
                    KillDTPicker = False
                    GoTo PROC_EXIT

                End If

            End If


        End If
        ' Restores the punches saved on entry, so the scoring below uses the list as it was when
        ' READ was clicked.
        If UBound(AddedPunchHistory) > 0 Then
            ReDim PunchesAdded(UBound(AddedPunchHistory))
            For I = 1 To UBound(AddedPunchHistory)
                PunchesAdded(I) = AddedPunchHistory(I)
            Next

        End If


        ScoreRawTagFile()
        RemoveManual = False
        GetTeamCommonPunches()
        ' Added punches must be included before IncludeAndShowManualScore sets MANUALADDAPLIED.
        IncludeAddedPunches()   ' called before MANUALADDAPLIED = True set.
        AddThisTeamCommonPunches()
        AddHandicap()
        FindBonusFiles()

        FindFinalScore()
        IncludeAndShowManualScore()   ' Sets MANUALADDAPLIED = True
        '
        ProcessQueryPunch()
        ' MUST FOLLOW SCORE CALCULATIONS
        Command1.Visibility = Visibility.Hidden
        ' HIDE READ BUTTON UNTIL SCORES CHANGED

        ShowSaveButton()
        KillDTPicker = False

        ' When added punches exist, the user is told they survive a manual removal, first in a
        ' message box and then in a 3-second splash. In that case the code does not pass through
        ' the labels below.
        If UBound(AddedPunchHistory) > 0 Then
            MESSAGEACTIVE = True
            LastMessage = "You cannot remove AddedPunches by Removing Manual editing." & vbCrLf &
                "To do this, click the [PUNCH Failure] button" & vbCrLf &
                "and then click [Remove] button from the Lost Punch Window."
            Reply = MsgBox(LastMessage, vbInformation,
                 "WARNING - AddedPunches not deleted.")

            SPLASH(3000, "Defsound", LastMessage)
        Else

' The combo branch's GoTo PROC_EXIT jumps into this Else block. A trapped error jumps to PROC_ERR,
' where any nonzero Err.Number is logged.
PROC_EXIT:
            SUBMESSAGE = "ReadTags.Command1_Click"
PROC_ERR:
            If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command1_Click"

        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the form by re-running its load and activate handlers. DoEvents after each lets
    ''' queued UI work finish before the next step.
    ''' </summary>
    Private Sub ReloadTags()


        Form_Load()
        RogaineID.DoEvents()
        Form_Activate()
        RogaineID.DoEvents()


    End Sub

    Private Sub Command10_ClickHandler() Handles Command10.Click

        Command10_Click()

    End Sub

    ''' <summary>
    ''' Steps a combo tag back one course in the chain and re-scores it. ComboCount never drops
    ''' below 1; for example, going from 2 to 1 also hides this button. The save button is hidden
    ''' because the newly scored result has no edits yet.
    ''' </summary>
    Private Sub Command10_Click()

        If ERRORTRAP Then On Error GoTo PROC_ERR

        InsertedLine = ","
        ComboCount = ComboCount - 1   '   Do rescore in code next
        If ComboCount <= 1 Then
            ComboCount = 1
            Command10.Visibility = Visibility.Hidden ' No longer an option

        End If
        HideSaveButton() ' Prevents saving unchanged data
        LinesEdited = False
        ReScoreTag()

PROC_EXIT:
        SUBMESSAGE = "ReadTags.Command10_Click"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command10_Click"


    End Sub

    Private Sub Command11_ClickHandler() Handles Command11.Click

        Command11_Click()

    End Sub
    ''' <summary>
    ''' The caption decides the action. On "Stop scoring" it sets HaltDebug, which the Command12
    ''' loop checks after each tag, and changes the caption to "End Debug". On any other caption it
    ''' calls MnuDEBUGrawstop_Click.
    ''' </summary>
    Private Sub Command11_Click()

        If Command11.Content = "Stop scoring" Then
            HaltDebug = True
            Command11.Content = "End Debug"
        Else
            MnuDEBUGrawstop_Click()

        End If


    End Sub

    Private Sub Command12_ClickHandler() Handles Command12.Click

        Command12_Click()

    End Sub

    ''' <summary>
    ''' Runs DebugScoreTag for each tag selected in List2, in selection order. It does nothing when
    ''' none are selected.
    ''' </summary>
    Private Sub Command12_Click()
        '   REDEBUG  BUTTON

        If ERRORTRAP Then On Error GoTo PROC_ERR

        If List2.SelectedItems.Count < 1 Then Exit Sub
        RESCOREALL = False
        HaltDebug = False
        Command11.Content = "Stop scoring"

        For N = 0 To List2.SelectedItems.Count - 1

            DebugRawTagFile = List2.SelectedItems.Item(N).ToString

            If DebugRawTagFile <> "" Then
                DebugScoreTag()
                ' DoEvents lets a Command11 click be handled between tags, so HaltDebug can end
                ' the loop early.
                RogaineID.DoEvents()
            End If
            If HaltDebug Then Exit For

        Next
        '   If HaltDebug =False Shows 'complete'. Otherwise the caption remains unchanged.
        If Not HaltDebug Then Command11.Content = "End Debug"

PROC_EXIT:
        SUBMESSAGE = "ReadTags.Command12_Click"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command12_Click"

    End Sub

    Private Sub Command18_ClickHandler() Handles Command18.Click

        Command18_Click()

    End Sub
    ''' <summary>
    ''' Leaves combo mode and scores as a new tag. ComboON and COMBORESULTS are cleared, and the
    ''' save button is hidden, so the same tag cannot be recorded twice.
    ''' </summary>
    Private Sub Command18_Click()


        If ERRORTRAP Then On Error GoTo PROC_ERR
        HideSaveButton()   '   Stops duplicate tag recording
        Frame3.Visibility = Visibility.Hidden
        Command10.Visibility = Visibility.Hidden ' No longer an option
        ComboON = False   ' Does finish Time recalc
        COMBORESULTS = False
        ManualBriefWarning = False
        New_Tag_Scoring()

        If BASICFORM Then BASIC_READER.Label13.Visibility = Visibility.Hidden

PROC_EXIT:
        SUBMESSAGE = "ReadTags.Command18_Click"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command18_Click"

    End Sub

    Private Sub Command16_ClickHandler() Handles Command16.Click

        Command16_Click()

    End Sub
    ''' <summary>
    ''' Saves the reader options and closes the printer-choices and scroll-setup windows if they are
    ''' open. Under BASICFORM the window is only hidden and BASIC_READER hides its advanced view;
    ''' otherwise this window closes.
    ''' </summary>
    Private Sub Command16_Click()

        If ERRORTRAP Then On Error GoTo PROC_ERR

        Dim MYWINDOW As Window
        '
        Me.Cursor = Cursors.Wait
        SaveTagReaderOptions()
        For Each MYWINDOW In System.Windows.Application.Current.Windows
            If MYWINDOW.Name = "WPFPrinterChoices" Then MYWINDOW.Close()
            If MYWINDOW.Name = "WPFScrollSetup" Then MYWINDOW.Close()

        Next
        If BASICFORM Then
            Me.Hide()
            BASIC_READER.MnuHideAdvanced_click()

        Else
            Me.Close()
        End If
PROC_EXIT:
        SUBMESSAGE = "ReadTags.Command16_Click"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command16_Click"

    End Sub

    ''' <summary>
    ''' Each of the four step buttons sets the direction, steps the finish time once and starts
    ''' Timer5 at 800 ms, so holding the button repeats the step. PreviewMouseUp stops the repeat.
    ''' </summary>
    Private Sub Command2_MouseDown(sender As Object, e As MouseEventArgs) Handles Command2.PreviewMouseDown

        TimeScroll = "NegMins"
        TimeClick()
        Timer5.Interval = TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True

    End Sub

    Private Sub Command2_MouseUp(sender As Object, e As MouseEventArgs) Handles Command2.PreviewMouseUp
        Timer5.IsEnabled = False

    End Sub

    Private Sub Command3_MouseDown(sender As Object, e As MouseEventArgs) Handles Command3.PreviewMouseDown

        TimeScroll = "NegHours"
        TimeClick()
        Timer5.Interval = TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True

    End Sub

    Private Sub Command3_MouseUp(sender As Object, e As MouseEventArgs) Handles Command3.PreviewMouseUp
        Timer5.IsEnabled = False

    End Sub

    Private Sub Command4_MouseDown(sender As Object, e As MouseEventArgs) Handles Command4.PreviewMouseDown

        TimeScroll = "PosHours"
        TimeClick()
        Timer5.Interval = TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True

    End Sub

    Private Sub Command4_MouseUp(sender As Object, e As MouseEventArgs) Handles Command4.PreviewMouseUp

        Timer5.IsEnabled = False

    End Sub

    Private Sub Command5_MouseDown(sender As Object, e As MouseEventArgs) Handles Command5.PreviewMouseDown

        TimeScroll = "PosMins"
        TimeClick()
        Timer5.Interval = TimeSpan.FromMilliseconds(800)
        Timer5.IsEnabled = True

    End Sub

    Private Sub Command5_MouseUp(sender As Object, e As MouseEventArgs) Handles Command5.PreviewMouseUp

        Timer5.IsEnabled = False

    End Sub

    ''' <summary>
    ''' TimeClick resets the interval to 1000 ms. For minute steps it is then cut to 100 ms, so held
    ''' minute buttons repeat ten times a second while hour buttons repeat once a second. The first
    ''' repeat comes 800 ms after the press.
    ''' </summary>
    Private Sub Timer5_Tick()

        TimeClick()
        If TimeScroll = "NegMins" Or
                TimeScroll = "PosMins" Then
            Timer5.Interval = TimeSpan.FromMilliseconds(100)

        End If
    End Sub
    ''' <summary>
    ''' Moves DTPicker2 one minute or one hour in the direction in TimeScroll, shows the new value
    ''' and re-scores through FinishTimeChange. An unknown TimeScroll value leaves the time
    ''' unchanged but still re-scores.
    ''' </summary>
    Private Sub TimeClick()

        If ERRORTRAP Then On Error GoTo PROC_ERR

        Timer5.Interval = TimeSpan.FromMilliseconds(1000)
        If TimeScroll = "NegMins" Then
            DTPicker2 = DateAdd(DateInterval.Minute, -1, DTPicker2)
        ElseIf TimeScroll = "NegHours" Then
            DTPicker2 = DateAdd(DateInterval.Hour, -1, DTPicker2)
        ElseIf TimeScroll = "PosHours" Then
            DTPicker2 = DateAdd(DateInterval.Hour, 1, DTPicker2)
        ElseIf TimeScroll = "PosMins" Then
            DTPicker2 = DateAdd(DateInterval.Minute, 1, DTPicker2)

        End If
        DTPicker2text.Text = DTPicker2.ToString
        '
        MouseIsUp()
        SPEAK("START")
        FinishTimeChange()

PROC_EXIT:
        SUBMESSAGE = "ReadTags.TimeClick"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.TimeClick"


    End Sub
    ''' <summary>
    ''' Re-scores the current tag with a new finish time, running the same chain as READ. It exits
    ''' early when fewer than three tag lines are loaded, when KillDTPicker is set, when there is no
    ''' course, or on a checksum error.
    ''' </summary>
    Private Sub FinishTimeChange()
        '   Finish time changes.

        If ERRORTRAP Then On Error GoTo PROC_ERR
        Dim TEMPTIME As Date
        '
        Dim TEMPSecondDate As Date
        Dim TEMPCOUNT As Integer

        If TAGFILE Is Nothing Then Exit Sub
        If UBound(TAGFILE) < 2 Then Exit Sub
        If KillDTPicker Then Exit Sub
        If ThisCourse Is Nothing Then Exit Sub
        CourseFromTagID()
        If CheckSumError Then Exit Sub
        ' The picker value is saved first because SetCourse2Record may change DTPicker2. The Else
        ' branch below puts it back.
        TEMPTIME = DTPicker2
        KillDTPicker = True  ' Stop Dtpicker Firing picker2_change when altered in the following code:
        SetCourse2Record()
        KillDTPicker = False
        DEPARTTIME = CourseStartTime
        ReadScoredHistory()   ' gets the label8Clicked value.
        ' When Label8Clicked is set by ReadScoredHistory, the recognised finish is rounded down to
        ' the whole minute and 60 seconds are added. For example, time text "2:35:47 PM" has its
        ' last colon at 5, so BYTE3 is "2:35:", BYTE4 drops two characters to give " PM", and
        ' BYTE5 is "2:35:00 PM". The result is 2:36:00 PM.
        If Label8Clicked Then

            DTPicker2 = RecognisedFinish
            TEMPTIME = TimeValue(RecognisedFinish.ToString)
            BYTE1 = TEMPTIME
            BYTE5 = BYTE1
            TEMPCOUNT = InStrRev(BYTE1, ":")
            If TEMPCOUNT <> 0 Then
                BYTE3 = VB.Left(BYTE1, TEMPCOUNT)
                BYTE4 = Right(BYTE1, Len(BYTE1) - TEMPCOUNT - 2)
                BYTE5 = BYTE3 & "00" & BYTE4

            End If
            BYTE0 = DateValue(RecognisedFinish.ToString)
            BYTE2 = BYTE0 & " " & BYTE5
            ' If the rebuilt date text does not parse, DTPicker2 keeps the unrounded recognised
            ' finish.
            If IsDate(BYTE2) Then
                TEMPSecondDate = BYTE2
                TEMPSecondDate = DateAdd(DateInterval.Second, 60, TEMPSecondDate)  ' add 60 seconds
                DTPicker2 = TEMPSecondDate

            End If
        Else
            DTPicker2 = TEMPTIME   '  This resets the output file variable

        End If
        DTPicker2text.Text = DTPicker2.ToString
        ' The manual finish time and its string form are refreshed before ScoreRawTagFile, so the
        ' scoring that follows sees the new finish.
        MANUALFINISHTIME = DTPicker2
        MANUALFINISHTIMESTRING = NZtoAussie(MANUALFINISHTIME)
        LASTFINISH = MANUALFINISHTIMESTRING
        ScoreRawTagFile()
        GetTeamCommonPunches()
        IncludeAddedPunches()   ' called before MANUALADDAPLIED = True set.
        AddThisTeamCommonPunches()
        AddHandicap()
        FindBonusFiles()
        FindFinalScore()
        IncludeAndShowManualScore()   ' Sets MANUALADDAPLIED = True
        '
        ProcessQueryPunch()
        ' MUST FOLLOW SCORE CALCULATIONS

PROC_EXIT:
        SUBMESSAGE = "ReadTags.FinishTimeChange"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.FinishTimeChange"

    End Sub


    ''' <summary>
    ''' SearchBoxKilled is held True only while a button click runs Command6_Click. Clicks therefore
    ''' leave Text9 and the duplicate search unchanged, while direct calls from other handlers still
    ''' refresh them.
    ''' </summary>
    Private Sub Command6_ClickHandler() Handles Command6.Click

        SearchBoxKilled = True   ' Stops resetting of duplicate list.
        Command6_Click()
        SearchBoxKilled = False

    End Sub

    ''' <summary>
    ''' Switches between the normal layout and the expanded re-score layout. The current width sets
    ''' Magnification so any scaling is kept. For example, with NormalWidth 400, ReScoreWidth 300
    ''' and a width of 1050, Magnification is 1.5 and the normal width becomes 600; expanding from
    ''' 600 gives 1050 again.
    ''' </summary>
    Sub Command6_Click()

        If ERRORTRAP Then On Error GoTo PROC_ERR

        Dim N2 As Integer
        Dim N3 As Integer

        ProgressBar1.Visibility = Visibility.Hidden
        Lost_Tag.Visibility = Visibility.Hidden
        If BASICFORM Then BASIC_READER.Progressbar1.Visibility = Visibility.Hidden
        If BASICFORM Then BASIC_READER.Label11.Visibility = Visibility.Hidden  '   Stop Q Code button
        Text4.Text = ""
        '
        If EXPANDED Then
            ' Restores the original (narrow) form.
            Command1.Visibility = Visibility.Hidden
            Command9.Visibility = Visibility.Hidden
            MnuExpandedHelp.Visibility = Visibility.Hidden
            ' A visible Command18 means combo mode is still on, so it is cleared and the tag
            ' re-scored before the layout collapses.
            If Command18.Visibility = Visibility.Visible Then
                Command18_Click() ' selecting an existing team shows results

            End If
            EXPANDED = False
            ' PrintChecked and DisplayChecked record Check1 and Check5 as they were when the
            ' layout expanded. Collapsing restores Check1, and turns Check5 and the display off
            ' only if they were off before.
            If PrintChecked Then Check1.IsChecked = True : PrintChecked = False

            If Not DisplayChecked Then
                Check5 = False
                CheckFiveValue = "0"
                DISPLAYOBJECT.CallingForm = Me
                CloseDisplay()
                DisplayCalled = False
            End If
            Command10.Visibility = Visibility.Hidden
            Check2.IsChecked = False   ' restores the checked state of 'Select file'
            Magnification = Me.Width / (NormalWidth + ReScoreWidth)
            Me.Width = NormalWidth * Magnification
            menu.Width = NormalWidth
            MnuExpandedHelp.Visibility = Visibility.Hidden
            Do_Tag_Pointer = 0
            Command6.Content = "Re-score > >"
            MnuInsertBrief.IsChecked = False
            MnuInsertBrief.IsEnabled = False
            Command6.ToolTip = "Re-evaluates scores of Tags already recorded." & vbLf & vbCr &
                               "Use typically if Finish Time has altered."
            Label1.Height = 38
            Label1.Text = "   Insert Tag"
            Label1.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
            Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            Command9.Visibility = Visibility.Hidden
            Command9.ToolTip = "Allows allocation of a broken or misplaced Punch or punches to selected teams." & vbCrLf &
                "You can change the punches and teams after the window is opened."
            For Each MYWINDOW As Window In System.Windows.Application.Current.Windows
                If MYWINDOW.Name = "WPFDiscrepancy" Then MYWINDOW.Close()   ' Missing punches window.
                If MYWINDOW.Name = "WPFLostPunch" Then MYWINDOW.Close()
            Next
            Text6.Visibility = Visibility.Hidden
            HideSaveButton()  ' Not an option when scoring a new tag - can delete a tag and re-score
            Command8.Visibility = Visibility.Hidden
            Label8.Visibility = Visibility.Hidden

            OUTPUT_LINE = "T104"
            SendLineLF()
            If DISPLAYOBJECT IsNot Nothing Then DISPLAYOBJECT.MouseEnabled = False

        Else
            Label3.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
            Label3.Visibility = Visibility.Hidden

            FindFileChanges()
            Magnification = Me.Width / NormalWidth
            If BASICFORM Then

                ' On the basic form with BASIC_READER.Frame1 visible, the width stays normal and
                ' EXPANDED stays False. The next click therefore runs this expand path again
                ' instead of collapsing.
                If BASIC_READER.Frame1.Visibility = Visibility.Visible Then
                    Me.Width = NormalWidth * Magnification
                    menu.Width = NormalWidth
                    MnuExpandedHelp.Visibility = Visibility.Hidden
                    GoTo 100

                End If
            End If
            ' restore the expand width
            EXPANDED = True
            Me.Width = (NormalWidth + ReScoreWidth) * Magnification
            menu.Width = NormalWidth + ReScoreWidth + 6
            MnuExpandedHelp.Visibility = Visibility.Visible
100:        Command9.Visibility = Visibility.Visible
            MnuExpandedHelp.Visibility = Visibility.Visible
            Command9.Visibility = Visibility.Visible
            Command9.ToolTip = "Allows allocation of a broken Or misplaced Punch to all teams selected. You can change the selection when the window Is opened."
            For Each MYWINDOW As Window In System.Windows.Application.Current.Windows
                If MYWINDOW.Name = "WPFLostPunch" Then MYWINDOW.Close()


            Next
            PrintChecked = False
            If Check1.IsChecked = True Then
                PrintChecked = True
                Check1.IsChecked = False
            End If

            DisplayChecked = True
            If Not Check5 Then
                DisplayChecked = False
                Check5 = True
            End If
            Command10.Visibility = Visibility.Hidden

            ComboON = False   ' Does finish Time recalc
            COMBORESULTS = False

            DIRNAME = "RawTags"
            DoesDirectoryExist()
            ' DoesDirectoryExist checks DIRNAME and sets DIREXISTS. The RawTags folder is created
            ' under PARENTPATH when it is missing.
            If DIREXISTS = False Then DUMMYLINE = PARENTPATH & "\RawTags" : My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
            COLOR1 = Label1.Background
            Command6.Content = "<< Resume"
            Command6.ToolTip = "Return to normal Tag-reading operation."

            List1.ToolTip = "Click on a Tag to re-score it."
            Check2.ToolTip = "Click here to re-score all the Tags."
            LoadList1() ' loads the new listbox with tags already scored.
            N2 = 0

            ' N3 becomes the index of the last list entry whose name is Label12's content plus
            ' ".raw". The default of 0 selects the first tag when there is no match. On a match,
            ' Text6 and Label8 are also shown.
            If List1.Items.Count > 0 Then
                For N2 = 0 To List1.Items.Count - 1
                    If List1.Items.Item(N2).ToString = Label12.Content.ToString & ".raw" Then
                        N3 = N2
                        Text6.Visibility = Visibility.Visible
                        Label8.Visibility = Visibility.Visible ' Displays message if TAG selected is rescored
                    End If
                Next
            End If
            Label1.Height = 47
            Label1.Text = " Select a Tag"
            Label1.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))

            Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            If List1.Items.Count > 0 Then List1.SelectedIndex = N3

            ' On the RemovingManual pass, Command1_Click only needs the reloaded list and
            ' selection, so the discrepancy search and ScoreAll handling are skipped.
            If RemovingManual Then
                RemovingManual = False   ' Reset this Boolean variable
                GoTo PROC_EXIT

            End If
            ReDim TEAMDISCREPANCIES(0)
            '
            Call SearchForDiscrepancies() ' PointerA() setting comes from SearchforDiscrepancies()
            ' PointerA is filled by SearchForDiscrepancies. Its first entry goes into Text9 unless
            ' ScoreAll is on or a button click set SearchBoxKilled.
            If UBound(PointerA) > 0 And ScoreAll = False And SearchBoxKilled = False Then Text9.Text = PointerA(1)

            If Label4.Visibility = Visibility.Visible And N3 = 0 And ScoreAll = False Then
                If SearchBoxKilled = False Then Text9_Change()
                ReDim DISPLAYLINES(0)
            End If

            ' With ScoreAll on, checking Check2 and running its handler re-scores every tag.
            ' DoEvents on both sides lets the layout settle first.
            If ScoreAll Then RogaineID.DoEvents() : Check2.IsChecked = True : Call Check2_MouseUp() : RogaineID.DoEvents()

            If DISPLAYOBJECT IsNot Nothing Then DISPLAYOBJECT.MouseEnabled = True ' Re-Enable Clicking START

        End If


PROC_EXIT:
        SUBMESSAGE = "ReadTags.Command6_Click"
PROC_ERR:
        If Err.Number <> 0 Then ADDtoLOG() ' "ReadTags.Command6_Click"

    End Sub

    ''' <summary>
    ''' The button's caption decides whether the single-click path runs, which also updates the team
    ''' progress bar, or Command7_Click runs directly.
    ''' </summary>
    Public Sub Command7_ClickHandler() Handles Command7.Click

        If Command7.Content = "Rescore selected Tag -" Then
            List1SingleClick()

        Else
            Command7_Click()

        End If

    End Sub
    ''' <summary>
    ''' Re-scores the selected tag and then shows how many of that team's tags are scored. The team
    ''' name is the text before the first underscore, so "Team12_1234.raw" gives "Team12". A name
    ''' with no underscore skips the progress display.
    ''' </summary>
    Private Sub List1SingleClick()

        Dim TEAMNAME As String = ""
        Dim DELIMITCount As Integer
        Dim DirString As String


        ' If a Ctrl-click left nothing selected, the item at ClickedIndex is selected again so
        ' SelectedItems(0) exists.
        If List1.SelectedItems.Count < 1 Then List1.SelectedItems.Add(List1.Items(ClickedIndex)) '   User has single clicked out of selection (ctrl clicks).

        DirString = List1.SelectedItems(0).ToString

        DELIMITCount = InStr(DirString, "_")
        List1SingleName = DirString

        If DELIMITCount <> 0 Then
            TEAMNAME = VB.Left(DirString, DELIMITCount - 1)

        End If
        Command7_Click()
        ' If Command7_Click cleared the selection, the entry is selected again by its saved name.
        If List1.SelectedItems.Count = 0 Then List1.SelectedItems.Add(List1SingleName)
        '
        If TEAMNAME <> "" Then

            LocalTeam = TEAMNAME
            CURRENT_LINE = TAGLINES(1)
            GetTabDelimitedText()
            ' LOCALTAG takes characters 11 to 14 of the line. A line of 13 characters or fewer
            ' leaves LOCALTAG at its previous value.
            If Len(CURRENT_LINE) > 13 Then LOCALTAG = Right(VB.Left(CURRENT_LINE, 14), 4)

            If LOCALTAG <> "" And LocalTeam <> "" Then
                ChainCourse = ""
                DELIMITCount = InStr(CURRENT_LINE, "Course", vbTextCompare)
                If DELIMITCount <> 0 Then
                    ' This drops the text up to and including "Course" plus one more character. If
                    ' "chain" appears in what remains, case ignored, the delimited value becomes
                    ' ChainCourse in parentheses.
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - DELIMITCount - 6)
                    If InStr(CURRENT_LINE, "chain", vbTextCompare) <> 0 Then
                        GetDelimitedText()
                        ChainCourse = "(" & Trim(CURRENT_LINE) & ")"

                    End If
                End If
            End If
            List1Calling = True
            WhoScoredInTeam()   ' finds SCOREDTAGLIST
            List1Calling = False
            Dim UNSCOREDCount As Integer = 0
            Dim SCOREDCount As Integer = 0
            ' Each comma-separated list is counted by cutting off its last entry until it is
            ' empty, so a non-empty list counts commas plus one. For example, "A,B,C" counts 3 and
            ' "" counts 0.
            Do
                If ScoredTagList = "" Then Exit Do
                DELIMITCount = InStrRev(ScoredTagList, ",")
                If DELIMITCount = 0 Then
                    SCOREDCount = SCOREDCount + 1
                    ScoredTagList = ""

                Else
                    SCOREDCount = SCOREDCount + 1
                    ScoredTagList = VB.Left(ScoredTagList, DELIMITCount - 1)

                End If
            Loop
            Do
                If UnScoredTagList = "" Then Exit Do
                DELIMITCount = InStrRev(UnScoredTagList, ",")

                If DELIMITCount = 0 Then
                    UNSCOREDCount = UNSCOREDCount + 1
                    UnScoredTagList = ""

                Else
                    UNSCOREDCount = UNSCOREDCount + 1
                    UnScoredTagList = VB.Left(UnScoredTagList, DELIMITCount - 1)

                End If
            Loop
            ' The bar's maximum is scored plus unscored tags, and its value is the scored count.
            ' Lost_Tag appears when any team tag is unscored.
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = SCOREDCount + UNSCOREDCount
            ProgressBar1.Visibility = Visibility.Visible
            ProgressBar1.Value = SCOREDCount
            If UNSCOREDCount > 0 Then Lost_Tag.Visibility = Visibility.Visible


        End If


    End Sub


End Class
