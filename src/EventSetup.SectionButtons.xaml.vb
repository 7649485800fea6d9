' Drives the section buttons of the event setup window, switching it between reference-time mode,
' course mode and the competitors, punch and spreadsheet windows. Each click routine closes open
' forms, gives up at once when RogaineID.QuitButton is False, then shows or hides Frames 2 to 14
' to lay out that section. The flags DTpickerRefTime and DTpickerCourse mark which mode the shared
' date picker DTPicker2 is serving. Moving between the reference and course modes runs
' CheckForStoreChanges and can ask Yes/No/Cancel: Yes saves, Cancel returns to the previous mode,
' and No restores values from PUNCHORIGINAL and CourseInfoOld. Mouse-move handlers rebuild the
' help text in TEXT_WINDOW when TEXTVISIBLE is set, and every routine logs suppressed errors
' through ADDtoLOG using SUBMESSAGE.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class EventSetup
    Inherits System.Windows.Window

    ' COLOURS FOR FRAME3 - holds REF and COURSE START TIMES

#Region "SETUP"

    ''' <summary>
    ''' Enters reference-time mode. If the window was in course mode it first checks for unsaved
    ''' changes, then lays out Frames 3 to 5, colours Frame3 and seeds DTPicker2 from the reference
    ''' label.
    ''' </summary>
    Private Sub ClickREF_Click()

        ' While ErrorTrap is set, runtime errors do not stop the routine; Err.Number is checked at
        ' the end and any error is passed to ADDtoLOG.
        If ErrorTrap Then On Error Resume Next

        CloseMyOpenForms()

        ' RogaineID.QuitButton gates this routine as it does the other click routines; a False
        ' value abandons the switch before any frame changes.
        If RogaineID.QuitButton = False Then Exit Sub Else RogaineID.QuitButton = True

        ' EXIT COURSE SETUP MODE
        If ClickCOURSEHot = True Then ExitCOURSEsetup()


        ' Checked again after ExitCOURSEsetup: if course mode is still flagged, the switch to
        ' reference mode is abandoned.
        If ClickCOURSEHot = True Then Exit Sub

        ' SavedText1 is taken from the label by ClickCOURSE_Click, ClickCOMPETITORS_Click and
        ' ClickPUNCH_Click and at the end of this routine, so a label that has been blanked gets
        ' back its last shown value.
        If SavedText1 <> "" And RefTimeLabel.Content.ToString = "" Then ' If you click REF twice but don't change..
            RefTimeLabel.Content = SavedText1
        End If

        ' PREPARE TO SET UP REFERENCE TIME
        Frame3.ToolTip = "Click here to open a Calendar, and choose a date." ' TOP
        Frame3Text.ToolTip = "Click here to open a Calendar, and choose a date."
        label209.ToolTip = "Click here to open a Calendar, and choose a date." ' BOTTOM PREVIOUSLY REF TIME TOOLTIP


        ' DTpickerCourse is set only by ClickCOURSE_Click, so the change check below runs only
        ' when leaving course mode.
        If DTpickerCourse = True Then '*********************** START DATEPICKING FROM A COURSE
            ' Message is preset here and compared after CheckForStoreChanges, which can replace
            ' it; a reference-time change message skips the save prompt.
            Message = " Data changed."
            CheckForStoreChanges()

            If Me.Message = " REFERENCE TIME changed." Then GoTo PastFinish

            ' When Label6 is hidden the save prompt is skipped and the routine goes straight to
            ' the reference-time layout.
            If Label6.Visibility = Visibility.Hidden Then GoTo PastFinish

            ' The prompt needs a parseable reference label because the Yes branch converts it with
            ' CDate. The flag is cleared before asking, so a later call does not ask again for the
            ' same change.
            If TagOptionsChanged = True And IsDate(RefTimeLabel.Content) = True Then
                TagOptionsChanged = False
                MessageActive = True
                Reply = MsgBox(Me.Message & " SAVE CHANGES ?", vbYesNoCancel, "* EVENT CHANGED ****")
                Dim CheckValue As Integer

                If Reply = vbYes Then
                    ' The label text is trimmed before conversion because restored labels carry a
                    ' leading space (see the No branch). WINDOWPICKER is set before the two save
                    ' calls run.
                    Dim REFERENCELABEL As String = RefTimeLabel.Content.ToString
                    WINDOWPICKER = CDate(Trim(REFERENCELABEL))
                    SavePunchOptions()
                    SaveTagReaderOptions()

                    Me.Command1.Visibility = Visibility.Hidden


                ElseIf Reply = vbCancel Then
                    ' On Cancel, DTPicker2 goes back to the course finish shown in Label17 and
                    ' course mode is entered again; Exit Sub skips the reference layout below.
                    DTPicker2 = CDate(Label17.Content.ToString)
                    ClickCOURSE_Click()
                    Exit Sub

                ElseIf Reply = vbNo Then
                    ' On No, the reference label is rebuilt from PUNCHORIGINAL(1) with the same
                    ' leading space that the Yes branch trims off.
                    RefTimeLabel.Content = " " & PUNCHORIGINAL(1)
                    ' PUNCHORIGINAL(4) holds one digit per checkbox in its first three characters,
                    ' for Check2, Check13 and Check4 in that order. For example, "101" checks
                    ' Check2, unchecks Check13 and checks Check4. A non-digit gives Val 0 and so
                    ' unchecks the box. The bound test keeps index 4 in range.
                    If UBound(PUNCHORIGINAL) >= 4 Then
                        CURRENT_LINE = PUNCHORIGINAL(4)
                        CheckValue = Val(Strings.Left(CURRENT_LINE, 1))
                        If CheckValue = 1 Then
                            Check2.IsChecked = True
                        Else
                            Check2.IsChecked = False
                        End If
                        ' Right(Left(s, 2), 1) picks the second character; for "101" that is "0".
                        CheckValue = Val(Right(Strings.Left(CURRENT_LINE, 2), 1))
                        If CheckValue = 1 Then
                            Check13.IsChecked = True
                        Else
                            Check13.IsChecked = False
                        End If

                        CheckValue = Val(Right(Strings.Left(CURRENT_LINE, 3), 1))
                        If CheckValue = 1 Then
                            Check4.IsChecked = True
                        Else
                            Check4.IsChecked = False
                        End If
                    End If
                    ' Course lines are copied back from CourseInfoOld starting at index 1; index 0
                    ' is left as it is.
                    For I = 1 To UBound(CourseInfo)
                        CourseInfo(I) = CourseInfoOld(I)
                    Next I

                End If ' reply
            End If ' tagoptionschanged
        End If ' ENDS datepickecourse = true

' Reached by both skips and after the Yes and No answers; from here on, the window is laid out for
' reference-time editing.
PastFinish:

        Command15.Visibility = Visibility.Hidden
        Frame2.Visibility = Visibility.Hidden
        Frame6.Visibility = Visibility.Hidden
        Frame7.Visibility = Visibility.Hidden
        Frame8.Visibility = Visibility.Hidden
        Frame13.Visibility = Visibility.Hidden
        Frame14.Visibility = Visibility.Hidden

        Frame3.Visibility = Visibility.Visible
        Frame4.Visibility = Visibility.Visible
        Frame5.Visibility = Visibility.Visible

        Frame3Text.Content = "       EVENT REFERENCE TIME       "

        Frame3.Background = Frame3Oldcolor
        ' Light blue (151, 210, 238) marks reference mode; ClickCOURSE_Click paints the same frame
        ' silver for course mode.
        Frame3.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(151, 210, 238))

        ' The two picker flags are kept opposite. ClickCOURSE_Click reads DTpickerRefTime to
        ' decide whether to run IsRefTimeChanged.
        DTpickerCourse = False
        DTpickerRefTime = True

        ' A parseable label seeds the picker and is remembered in SavedText1. Otherwise the picker
        ' starts at noon today: Now.Date is midnight, and adding 12 hours gives 12:00 of the same
        ' day.
        If IsDate(RefTimeLabel.Content) = True Then
            DTPicker2 = CDate(RefTimeLabel.Content)
            SavedText1 = RefTimeLabel.Content.ToString
        Else
            DTPicker2 = DateAdd(DateInterval.Hour, 12, Now.Date)
        End If
        DTPicker2text.Text = DTPicker2.ToString

        ' SUBMESSAGE names this routine for ADDtoLOG, which runs only when Resume Next has let an
        ' error pass.
        SUBMESSAGE = "EventSetup.ClickREF_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Forwards only after FormJustLoaded is True, and passes the form-level Button, Shift, LocX
    ''' and LocY values rather than anything from the event arguments.
    ''' </summary>
    Private Sub ClickREF_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ClickREF.MouseMove
        If FormJustLoaded = True Then
            ClickREF_MouseMove(Button, Shift, LocX, LocY)
        End If

    End Sub


    Private Sub ClickREF_MouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)

        If ErrorTrap Then On Error Resume Next

        ' The help text is rebuilt from scratch on every move, so it replaces whatever TEXT_WINDOW
        ' showed before.
        If TEXTVISIBLE Then
            HELPTEXT = vbCrLf & "The Reference Time tells the Punches when to wake up from SLEEP MODE." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "When awake, they search for Tags several times a second instead of every three seconds." & vbCrLf
            HELPTEXT = HELPTEXT & "They also stop doing the normal low-power flashing, which could otherwise confuse users." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "You should set this time for about two hours before the first course starts." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "This is the only thing you need to set before preparing Punches for the field." & vbCrLf
            HELPTEXT = HELPTEXT & "After the Punches have been programmed, you MUST NOT change this time." & vbCrLf
            TEXT_WINDOW.Text1.Text = HELPTEXT
        End If

        SUBMESSAGE = "EventSetup.ClickREF_MouseMove"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A click on the label starts reference setup only when it shows exactly "No EVENT REFERENCE
    ''' TIME"; in every other case the click does nothing. The mode switch runs before TimeButtonsGo
    ''' and ShowDatePick.
    ''' </summary>
    Private Sub RefTimeLabel_Clicked() Handles RefTimeLabel.MouseUp

        If RefTimeLabel.Content.ToString = "No EVENT REFERENCE TIME" Then
            ClickREF_Click()
            TimeButtonsGo()
            ShowDatePick()
        End If


    End Sub


    ''' <summary>
    ''' The date picker is hidden before the layout changes, and only once the form has finished
    ''' loading.
    ''' </summary>
    Private Sub ClickCOURSE_ClickHandler() Handles ClickCOURSE.PreviewMouseLeftButtonUp

        If FormJustLoaded = True Then
            HideDatePick()
            ClickCOURSE_Click()

        End If

    End Sub

    ''' <summary>
    ''' Enters course mode. The sentinel 1/1/1999 7:47 PM in CourseStartTime means no course start
    ''' has been set yet. A valid reference time is used to default a new course; without one, only
    ''' a warning is shown.
    ''' </summary>
    Private Sub ClickCOURSE_Click()

        If ErrorTrap Then On Error Resume Next
        CloseMyOpenForms()
        If RogaineID.QuitButton = False Then Exit Sub

        ' Keeps the reference label so ClickREF_Click can restore it. ClickCOURSEHot tells
        ' ClickREF_Click that course mode is active.
        SavedText1 = RefTimeLabel.Content.ToString
        ClickCOURSEHot = True

        Dim AA As Boolean

        ' First branch: there is a reference time but no course start yet. The course then starts
        ' at the reference time and finishes exactly one day later; for example, a reference of
        ' 10:00 gives a start at 10:00 and a finish at 10:00 the next day.
        If IsDate(SavedText1) = True And CourseStartTime = #1/1/1999 7:47:00 PM# Then
            CourseStartTime = CDate(SavedText1)
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CDate(SavedText1))
            DTPicker2 = CourseStartTime

            ' Frame2Color runs only if both formatted labels still parse as dates.
            Label16.Content = NZtoAussie(CourseStartTime)
            Label17.Content = NZtoAussie(CourseFinishTime)
            If IsDate(Label17.Content) = True And IsDate(Label16.Content) = True Then Frame2Color()

            ' After ReadDisplay2Current, CURRENT_LINE is stored as the entry at CourseIndex, then
            ' the tag reader options are saved and reloaded in that order.
            ReadDisplay2Current()
            CourseInfo(CourseIndex) = CURRENT_LINE
            SaveTagReaderOptions()
            LoadTagReaderOptions()
            AA = True
        ElseIf IsDate(RefTimeLabel.Content) = True And IsDate(CourseStartTime) = True Then

            If CDate(Label16.Content) = #1/1/1999 7:47:00 PM# Then
                Label16.Content = NZtoAussie(CourseStartTime)
                Label17.Content = NZtoAussie(CourseFinishTime)
                If IsDate(Label17.Content) = True And IsDate(Label16.Content) = True Then Frame2Color()

                ReadDisplay2Current()
                CourseInfo(CourseIndex) = CURRENT_LINE
            End If

            AA = True

        Else
            MessageActive = True
            Reply = MsgBox("You cannot save Course Data until EVENT REFERENCE TIME has been set.", vbCritical, "WARNING - DEMONSTRATION MODE ONLY.")
        End If

        If AA = True Then TooltipsOffReftime() ' REF and COURSE START TIMES

        ' Reply is preset to vbOK, so only the Cancel path in IsRefTimeChanged can stop the
        ' switch; any other path continues into course mode.
        If DTpickerRefTime = True And IsDate(RefTimeLabel.Content) = True Then
            Message = " Data changed."
            Reply = vbOK
            IsRefTimeChanged()
            If Reply = vbCancel Then Exit Sub
        Else
            CheckForStoreChanges()
        End If

        ' Course layout: Frames 2, 6, 7, 13 and 14 are shown, Frames 4 and 5 are hidden, and
        ' Frame3 is relabelled and turned silver.
        DTpickerRefTime = False
        Frame2.Visibility = Visibility.Visible
        Frame6.Visibility = Visibility.Visible
        Frame7.Visibility = Visibility.Visible
        Frame13.Visibility = Visibility.Visible
        Frame14.Visibility = Visibility.Visible

        Frame4.Visibility = Visibility.Hidden
        Frame5.Visibility = Visibility.Hidden
        Frame3.Visibility = Visibility.Visible

        Frame3Text.Content = "             Course  Start Time              "
        Frame3.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Silver)

        DTpickerCourse = True
        DTpickerRefTime = False

        ' Clamps the index to the top of CourseInfo; for example, 5 with an upper bound of 3
        ' becomes 3. Indexes below the lower bound are not changed here.
        If CourseIndex > UBound(CourseInfo) Then CourseIndex = UBound(CourseInfo)
        CURRENT_LINE = CourseInfo(CourseIndex)
        ShowCourseInfo()

        Dim ss As System.Windows.Point = Frame3.PointFromScreen(New System.Windows.Point(PickerLeft, PickerTop))

        ' Seeds DTPicker2 with the reference time while the course start is still the sentinel.
        ' Otherwise it uses the course finish time and shows editing instructions.
        If IsDate(RefTimeLabel.Content) = True And CourseStartTime = #1/1/1999 7:47:00 PM# Then
            CourseStartTime = CDate(RefTimeLabel.Content)
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CDate(RefTimeLabel.Content))
            DTPicker2 = CourseStartTime
        ElseIf IsDate(CourseFinishTime) = True Then
            DTPicker2text.Text = CourseFinishTime.ToString
            DTPicker2 = CourseFinishTime

            Information.Visibility = Visibility.Visible
            Information.Text = "Click on the Course Start time or Finish time buttons below to edit." & vbCrLf & "A CALENDAR window will open. You can change the times from any of the sets of buttons which show."
        End If
        ' Runs after Frame2 has been made visible and filled.
        DisableFrame2()
        SUBMESSAGE = "EventSetup.ClickCOURSE_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Replaces the calendar hints set by ClickREF_Click with a change-time hint and removes
    ''' label209's tooltip; it is called whenever the window leaves reference-time editing.
    ''' </summary>
    Private Sub TooltipsOffReftime()
        Frame3.ToolTip = "CLick to change the displayed time" ' TOP
        Frame3Text.ToolTip = "CLick to change the displayed time"
        label209.ToolTip = Nothing

    End Sub

    ''' <summary>
    ''' Called from ClickCOURSE_Click when leaving reference mode; its answer goes back through
    ''' Reply, where vbCancel keeps the window in reference mode.
    ''' </summary>
    Private Sub IsRefTimeChanged()

        If ErrorTrap Then On Error Resume Next

        CheckForStoreChanges()

        ' Returning here leaves Reply at the vbOK that ClickCOURSE_Click set.
        If RefTimeChanged = False Then Exit Sub ' saves screen flicker when ClickCourse button is clicked.

        ' This prompt needs TagReader_Options_Exists rather than a parseable label, and its Yes
        ' branch calls only SavePunchOptions.
        If TagOptionsChanged = True And TagReader_Options_Exists = True Then
            TagOptionsChanged = False
            MessageActive = True
            Reply = MsgBox(Me.Message & " SAVE CHANGES ?", vbYesNoCancel, "* EVENT CHANGED ****")
            Dim CheckValue As Integer

            If Reply = vbYes Then
                Dim REference As String = RefTimeLabel.Content.ToString
                WINDOWPICKER = CDate(Trim(REference))
                SavePunchOptions()

                Me.Command1.Visibility = Visibility.Hidden


            ElseIf Reply = vbCancel Then
                ClickREF_Click() ' back to refresh screen as before
                Reply = vbCancel ' ClickREF_Click can ask again and replace Reply; ClickCOURSE_Click reads it.

                Exit Sub

            ElseIf Reply = vbNo Then
                ' Unlike ClickREF_Click, this branch changes the reference label only when
                ' PUNCHORIGINAL reaches index 4; otherwise the label shows "  No PUNCH REFERENCE "
                ' and the course lines are not restored.
                If UBound(PUNCHORIGINAL) >= 4 Then
                    RefTimeLabel.Content = " " & PUNCHORIGINAL(1)
                    CURRENT_LINE = PUNCHORIGINAL(4)
                    ' Uses the same three-digit decoding of PUNCHORIGINAL(4) as ClickREF_Click, in
                    ' the order Check2, Check13, Check4.
                    CheckValue = Val(Strings.Left(CURRENT_LINE, 1))
                    If CheckValue = 1 Then
                        Check2.IsChecked = True

                    Else
                        Check2.IsChecked = False
                    End If
                    CheckValue = Val(Right(Strings.Left(CURRENT_LINE, 2), 1))
                    If CheckValue = 1 Then
                        Check13.IsChecked = True
                    Else
                        Check13.IsChecked = False
                    End If
                    CheckValue = Val(Right(Strings.Left(CURRENT_LINE, 3), 1))
                    If CheckValue = 1 Then
                        Check4.IsChecked = True
                    Else
                        Check4.IsChecked = False
                    End If
                    For I = 1 To UBound(CourseInfo)
                        CourseInfo(I) = CourseInfoOld(I)
                    Next I
                Else
                    RefTimeLabel.Content = "  No PUNCH REFERENCE "
                End If ' ubound(punchoriginal)
            End If ' reply
        End If

        SUBMESSAGE = "EventSetup.IsRefTimeChanged"
        If Err.Number Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Forwards on every move; the FormJustLoaded test is inside ClickCOURSE_MouseMove.
    ''' </summary>
    Private Sub ClickCOURSE_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ClickCOURSE.MouseMove

        ClickCOURSE_MouseMove(Button, Shift, LocX, LocY)

    End Sub

    Private Sub ClickCOURSE_MouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)
        ' Leaves before the error trap is set, so no help text is shown until the form has loaded.
        If FormJustLoaded = False Then Exit Sub

        If ErrorTrap Then On Error Resume Next
        If TEXTVISIBLE Then
            HELPTEXT = vbCrLf & "Click here to enter the Start and Finish times of your courses." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "Click in the box showing the Start time or Finish time," & vbCrLf
            HELPTEXT = HELPTEXT & "and select the time you want. Do the Start time first." & vbCrLf
            HELPTEXT = HELPTEXT & "When doing the Finish time, you can instead enter the course Duration in the right hand box, "
            HELPTEXT = HELPTEXT & "although you must enter the Finish time for duration-restricted courses since their duration is less than the start-finish timespan." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "You need a name for each course, even if you have only one." & vbCrLf
            HELPTEXT = HELPTEXT & "If necessary,use the up/down arrows beside the Course box to scroll down, then click on NEW." & vbCrLf
            HELPTEXT = HELPTEXT & "Then type in the name of your first course, check its start and finish times," & vbCrLf
            HELPTEXT = HELPTEXT & "and click SAVE." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "Repeat this for each course, using a different name." & vbCrLf
            HELPTEXT = HELPTEXT & "For example, you might have a 12Hr and a 6Hr course, so call them that ." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "Course names should preferably be less than 8 characters long to help printing format." & vbCrLf
            HELPTEXT = HELPTEXT & "You can also edit the names of existing courses in the Course box." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "For combining different courses, create a new course starting with Chain or Total, for example Chain1 or Total4. " & vbCrLf
            HELPTEXT = HELPTEXT & "Use Chain when competitors do several courses and keep the same Tags." & vbCrLf
            HELPTEXT = HELPTEXT & "Use Total when a course is open on two days but people can only compete on one day." & vbCrLf
            HELPTEXT = HELPTEXT & "You will see a window listing the courses you have already set up, and another window below." & vbCrLf
            HELPTEXT = HELPTEXT & "Drag courses from the top window to the bottom to create your combined course." & vbCrLf
            TEXT_WINDOW.Text1.Text = HELPTEXT
        End If
        SUBMESSAGE = "EventSetup.ClickCOURSE_MouseMove"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Unlike the course handler, this one has no FormJustLoaded test.
    ''' </summary>
    Private Sub ClickCOMPETITORS_ClickHandler() Handles ClickCOMPETITORS.PreviewMouseLeftButtonUp
        HideDatePick()
        ClickCOMPETITORS_Click()

    End Sub

    ''' <summary>
    ''' Leaves the reference and course layouts and opens the categories window. Frame3 is set
    ''' Visible and later Hidden, and the later assignment wins.
    ''' </summary>
    Private Sub ClickCOMPETITORS_Click()

        If ErrorTrap Then On Error Resume Next
        CloseMyOpenForms()
        If RogaineID.QuitButton = False Then Exit Sub

        SavedText1 = RefTimeLabel.Content.ToString

        Frame6.Visibility = Visibility.Hidden
        Frame7.Visibility = Visibility.Hidden
        Frame8.Visibility = Visibility.Hidden
        Frame3.Visibility = Visibility.Visible
        Frame13.Visibility = Visibility.Hidden
        Frame14.Visibility = Visibility.Hidden

        Frame4.Visibility = Visibility.Hidden
        Frame5.Visibility = Visibility.Visible
        Frame3.Visibility = Visibility.Hidden

        If DTpickerRefTime = True Then DTpickerRefTime = False
        Frame2.Visibility = Visibility.Hidden
        ' A new Categories window is created on each click and shown without blocking, so the
        ' routine carries on at once to its error check.
        Dim CATNAMES As New Categories
        CATNAMES.Show()

        SUBMESSAGE = "EventSetup.ClickCOMPETITORS_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub ClickCOMPETITORS_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ClickCOMPETITORS.MouseMove

        ClickCOMPETITORS_MouseMove(Button, Shift, LocX, LocY)

    End Sub


    Private Sub ClickCOMPETITORS_MouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)

        If ErrorTrap Then On Error Resume Next
        If TEXTVISIBLE Then
            HELPTEXT = vbCrLf & "Click here to create the age and gender classes within your event." & vbCrLf
            HELPTEXT = HELPTEXT & "For example, you may want  M, W, and X gender classes. " & vbCrLf
            HELPTEXT = HELPTEXT & "Within each class you may also want age classes, eg. M, MV, and MSV." & vbCrLf
            HELPTEXT = HELPTEXT & "Usually, the older people in the Age classes are also competing in the younger classes, and these Also Eligible classes are set up from here." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "Type each class as a Major Category in the left column." & vbCrLf
            HELPTEXT = HELPTEXT & "M, MV, MSV, W, WV, WSV etc. must all be entered as Major Categories." & vbCrLf
            HELPTEXT = HELPTEXT & "Then, drag the M major category line into the MV Also-Eligible box." & vbCrLf
            HELPTEXT = HELPTEXT & "Repeat for MSV, then continue for W and X etc." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "For an example, click Load Defaults and choose Load Standard Categories."
            HELPTEXT = HELPTEXT & vbCrLf & vbCrLf & "If you don't want categories, use the Menu bar to Load Defaults and" & vbCrLf & " REMOVE ALL CATEGORIES." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "Don't be afraid to play around. Nothing is permanent until you click SAVE." & vbCrLf & "When you click EXIT you will be asked if you want to save changes. Click NO if you don't want to." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "If there aren't enough rows in the Major categories, use the down scroll arrow on your keyboard to show more empty rows." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & vbCrLf

            TEXT_WINDOW.Text1.Text = HELPTEXT

        End If

        ' The reference-time tooltips are switched off just by hovering over this button, whether
        ' or not help text is shown.
        TooltipsOffReftime()
        SUBMESSAGE = "EventSetup.ClickCOMPETITORS_MouseMove"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub ClickPUNCH_ClickHandler() Handles ClickPUNCH.PreviewMouseLeftButtonUp
        HideDatePick()

        ClickPUNCH_Click()

    End Sub

    ''' <summary>
    ''' Tests FormJustLoaded before anything else. The error trap is set only after CloseMyOpenForms
    ''' and the QuitButton test, so it does not cover those two steps.
    ''' </summary>
    Private Sub ClickPUNCH_Click()

        If FormJustLoaded = False Then Exit Sub

        CloseMyOpenForms()
        If RogaineID.QuitButton = False Then Exit Sub

        If ErrorTrap Then On Error Resume Next
        SavedText1 = RefTimeLabel.Content.ToString

        Frame6.Visibility = Visibility.Hidden
        Frame7.Visibility = Visibility.Hidden
        Frame8.Visibility = Visibility.Hidden
        Frame3.Visibility = Visibility.Visible
        Frame13.Visibility = Visibility.Hidden
        Frame14.Visibility = Visibility.Hidden

        Frame4.Visibility = Visibility.Hidden
        Frame5.Visibility = Visibility.Visible

        Frame2.Visibility = Visibility.Hidden
        Frame3.Visibility = Visibility.Hidden

        If DTpickerRefTime = True Then DTpickerRefTime = False

        TooltipsOffReftime()

        ' The PunchValues window is created new and shown without blocking, just as the categories
        ' window is.
        Dim PP As New PunchValues
        PP.Show()

        SUBMESSAGE = "EventSetup.ClickPUNCH_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub ClickPUNCH_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ClickPUNCH.MouseMove

        ClickPUNCH_MouseMove(Button, Shift, LocX, LocY)

    End Sub


    Private Sub ClickPUNCH_MouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Double, ByVal Y As Double)

        If ErrorTrap Then On Error Resume Next
        If TEXTVISIBLE Then
            HELPTEXT = vbCrLf & "Click the PUNCH values button to assign special status to Punches." & vbCrLf
            HELPTEXT = HELPTEXT & "For example, you will need a few BRIEF Punches, and some FINISH Punches." & vbCrLf
            HELPTEXT = HELPTEXT & "You may also want a DEPART Punch, and perhaps a START Punch for special time-constraint courses." & vbCrLf
            HELPTEXT = HELPTEXT & "You may also want to group several Punches together at a busy checkpoint." & vbCrLf & vbCrLf
            HELPTEXT = HELPTEXT & "You should not normally have to change the points value of a Punch." & vbCrLf
            HELPTEXT = HELPTEXT & "When you assign a STATUS to a Punch its score value will be zero without you changing it." & vbCrLf & vbCrLf

            HELPTEXT = HELPTEXT & vbCrLf & "You can also use the Punch Values Window to add Punchnums.txt from other sets." & vbCrLf & "The Punch Values Window has additional HELP." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & vbCrLf
            TEXT_WINDOW.Text1.Text = HELPTEXT
        End If

        SUBMESSAGE = "ClickPUNCH_MouseMove"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub ClickSPREADSHEET_ClickHandler() Handles ClickSPREADSHEET.PreviewMouseLeftButtonUp

        HideDatePick()

        ClickSPREADSHEET_Click()

    End Sub

    ''' <summary>
    ''' Warns when spreadsheet files are found or when none are, then opens the Connect window.
    ''' LOGREAD is read straight after FindSpreadSheet to see what it found.
    ''' </summary>
    Private Sub ClickSPREADSHEET_Click()
        CloseMyOpenForms()
        If RogaineID.QuitButton = False Then Exit Sub

        If ErrorTrap Then On Error Resume Next
        Dim I As Integer
        ' Declared locally, so the messages built here do not change the form's own Message that
        ' ClickREF_Click and IsRefTimeChanged use.
        Dim Message As String = ""

        FindSpreadSheet()
        ' The position of the first comma picks the wording. For "A.xls,B.xls" (length 11) the
        ' comma is at 6, which is below 11, so the plural text is used. For "A.xls," the comma is
        ' at 6, equal to the length, so the singular text is used. With no comma, Message stays
        ' empty.
        I = InStr(1, LOGREAD, ",")

        If I <> 0 And I < Len(LOGREAD) Then
            Message = "There are some speadsheet files, " & LOGREAD & " in your event folder." & vbCrLf & "You should use one of these to assign Tags instead of this button."
        ElseIf I <> 0 Then
            Message = "There is a speadsheet file " & LOGREAD & " in your event folder." & vbCrLf & "You should use this to assign Tags instead of using this button."
        End If

        TooltipsOffReftime()
        ' Both prompts appear only while NAMESOPTIONSEXISTS is False. Each defaults to No; Yes on
        ' this one jumps to JustOpen so the second prompt is skipped.
        If LOGREAD <> "" And NAMESOPTIONSEXISTS = False Then
            MessageActive = True
            Reply = MsgBox(Message & vbCrLf & vbCrLf & "The 'TAGS to TEAMS' window should only be used if you are assigning tags by reading them." & vbCrLf & vbCrLf & "Do you still wish to create  a spreadsheet link?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "USE EVENTENTRIES.XLS")
            If Reply = vbNo Then Exit Sub Else GoTo JustOpen
        End If
        ' Reached with LOGREAD empty when nothing was found; here a No answer also ends the
        ' routine before any window opens.
        If LOGREAD = "" And NAMESOPTIONSEXISTS = False Then
            MessageActive = True
            Reply = MsgBox("You should place the spreadsheet EventEntries.xls in your event folder." & vbCrLf & "Use it to assign Tags to teams instead of this button." & vbCrLf + vbCrLf & "The 'TAGS to TEAMS' window should only be used if you are assigning tags by reading them." & vbCrLf & vbCrLf & "Do you still wish to create  a spreadsheet link?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "USE EVENTENTRIES.XLS")
            If Reply = vbNo Then Exit Sub
        End If
' Forms are closed again before the Connect window opens. NamesCallingForm gives that window a
' reference back to this form.
JustOpen:

        CloseMyOpenForms()
        Dim PP As New Connect
        PP.NamesCallingForm = Me

        PP.Show()

        ' Same final layout as the competitors and punch buttons: only Frame5 of the setup frames
        ' stays visible, and Frame3 ends hidden.
        Frame6.Visibility = Visibility.Hidden
        Frame7.Visibility = Visibility.Hidden
        Frame8.Visibility = Visibility.Hidden
        Frame3.Visibility = Visibility.Visible
        Frame13.Visibility = Visibility.Hidden
        Frame14.Visibility = Visibility.Hidden

        Frame4.Visibility = Visibility.Hidden
        Frame5.Visibility = Visibility.Visible
        Frame3.Visibility = Visibility.Hidden

        If DTpickerRefTime = True Then DTpickerRefTime = False

        SUBMESSAGE = "EventSetup.ClickSPREADSHEET_Click"
        If Err.Number Then ADDtoLOG()
    End Sub


    ''' <summary>
    ''' Forwards on every move, with no FormJustLoaded test, passing the form-level Button, Shift,
    ''' LocX and LocY values.
    ''' </summary>
    Private Sub ClickSPREADSHEET_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ClickSPREADSHEET.MouseMove
        ClickSPREADSHEET_MouseMove(Button, Shift, LocX, LocY)
    End Sub

#End Region

End Class
