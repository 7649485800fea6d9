Imports System.Windows
Imports System.Windows.Media

Partial Public Class EventSetup
	Inherits System.Windows.Window

	Dim Reply As Integer
	Dim LocX As Double
	Dim LocY As Double
	Dim CourseInfo() As String 'in the Events form; holds information about the courses
	Dim CourseInfoOld() As String 'contents of course info before changes
	Dim Message As String
	Dim CourseIndex As Integer
	Dim CourseStartTime As Date
	Dim CourseFinishTime As Date
	Dim ReadTagsChanged As Boolean
	Dim MessageFast As Boolean
	Dim MessageBack As System.Windows.Media.Brush 'panel background color
	Dim MessageFore As System.Windows.Media.Brush 'letters  color
	Dim DTpickerRefTime As Boolean
	Dim TagOptionsChanged As Boolean
	Dim KeepDaylight As Boolean 'set once CheckDaylight opens the Daylight window, so EXIT's closing leaves it open
	Dim DeletingCourse As Boolean
	Dim RefTimeChanged As Boolean
	Dim ClickCOURSEHot As Boolean
	Dim LastListIndex As Integer
	Dim Check3Called As Boolean
	Dim SkipOption5 As Boolean
	Dim FormJustLoaded As Boolean
	Dim Timer1 As System.Windows.Threading.DispatcherTimer ' Declare Timer.
	Dim DTPicker2 As Date
	'Used in the alternative time-setup system.
	Dim DurationFinish As Date

	Dim DatePoint As Point
	Dim DateWidth As Double
	Dim DateHeight As Double
	Dim DateText As String
	Dim dy As String

	Private Sub Check3_Click() 'LImits enable only if required
		If ERRORTRAP Then On Error Resume Next

		Dim Message As String, TimeDiff As Long
		Dim Tzero As Date

		' When first ticked, the user must confirm, because every course already has a limit equal
		' to its Start-Finish gap. Answering No unticks the box and leaves before HasCourseChanged
		' and the error log run.
		If Check3.IsChecked Then
			' LIMITS: Set up TIME limits in a course.
			If Check3Called = False Then
				Message = "Caution - -  All courses automatically have a time limit,
which is the elapsed time between the course Start and Finish.

You impose this additional time limit ONLY if the course is restricted
to less time than the Start-Finish time difference.

Do you want to continue with this Time Limit setup?
"
				MESSAGEACTIVE = True
				Reply = MsgBox(Message, MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, "CAUTION - - -")
				If Reply = MsgBoxResult.No Then
					Check3.IsChecked = False
					Exit Sub
				End If
				Text1.Text = Text2.Text
			End If

			dy = Label6.Text
			'*     Recalculate time diffs, show limits for time check frame.
			ShowLimits()
			'*     Uses & changes: CourseStartTime, CourseFinishTime,
			'*       DURATIONSECONDS, DURATIONTEXT
			DURATIONSECONDS = DateDiff("s", CourseStartTime, CourseFinishTime)
			'DateDiff(interval, date1, date2[, firstdayofweek[, firstweekofyear]])
			'"s" means return the difference between date1 and date2 in Seconds

			If IsDate(Label6.Text) Then
				'This is used for a duration of 1 minute or longer.

				Tzero = "0:0:0"
				' The limit text is read as a time of day and counted in seconds from midnight, so
				' "3:00:00" gives 10800. It can only shorten DURATIONSECONDS: on a 6 hour course
				' (21600 s) it drops to 10800, but a limit longer than the course is ignored.
				TimeDiff = DateDiff("s", Tzero, CDate(Label6.Text))
				If TimeDiff < DURATIONSECONDS Then DURATIONSECONDS = TimeDiff
			End If

			If Text1.Text = "" Then Text1.Text = "10"
			'SECONDS2DURATONTEXT calculation
			Seconds2DuratonText()
			' Label6 is rewritten in the standard format from TIMEINTEXT, whatever format the user
			' typed.
			Label6.Text = Trim(TIMEINTEXT)
		Else
			'*    Hide limits if already shown or not likely to be needed.
			HideLimits()
			' An index beyond the stored array means the course has not been stored yet, so there
			' are no saved fields to restore.
			If CourseIndex > UBound(CourseInfo) Then
				Text1.Text = "10" 'this is for a new course.
			Else
				CURRENT_LINE = CourseInfo(CourseIndex) 'Get the saved CHAR variables from the stored list.
				' After the two Strip3Tabs calls, the next two tab-delimited fields supply Label6
				' and then Text1, in that order.
				Strip3Tabs()
				Strip3Tabs()
				GetTabDelimitedText()
				Label6.Text = BYTE0
				GetTabDelimitedText()
				Text1.Text = BYTE0
				If Text1.Text = "" Then Text1.Text = "10" 'this shouldn't happen.
			End If
		End If
		'*    Must go check if code has changed, just in case.
		HasCourseChanged()

		' Errors are passed over while the sub runs and logged once here, so SUBMESSAGE must be
		' set before ADDtoLOG.
		SUBMESSAGE = "EventSetup.Check3_Click" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()

	End Sub

	Private Sub Command1_ClickHandler() Handles Command1.Click
		Command1_Click()
	End Sub
	Private Sub Command1_Click() 'Exit ALL course stuff, prepare to save the event and punch options.
		If ERRORTRAP Then On Error Resume Next

		' ExitCOURSEsetup gets a chance to close the course edit first. If the course is still hot
		' afterwards, nothing is saved.
		If ClickCOURSEHot = True Then ExitCOURSEsetup()
		If ClickCOURSEHot = True Then Exit Sub
		' Nothing is written without a valid reference time, since it is the time that wakes the
		' Punches.
		If IsDate(RefTimeLabel.Content) Then
			WINDOWPICKER = RefTimeLabel.Content
		Else
			SPLASH(1000, "Defsound", " REFERENCE TIME NOT SET." & vbNewLine & "CAN'T SAVE SETUP UNTIL REFERENCE TIME SET.")
			Exit Sub
		End If
		'*   Save entries to disk if course setup done.
		ReadDisplay2Store()
		ReadTagsChanged = False 'this is to flag the Write to disk procedure.
		Command15.Visibility = Visibility.Hidden
		If RefTimeChanged Then
			'*   This persuades the data-write to disk to
			'*     re-write the first line of the .btf data file
			'*     and to avoid saving the new refernce data
			'*     in the array of Punch times.
			TIMESHIFT = 0
		Else
			Information.Visibility = Visibility.Visible
		End If
		' Both option saves run only after the reference time check has passed and the display has
		' been read into the store.
		SavePunchOptions()
		SaveTagReaderOptions()
		Command1.Visibility = Visibility.Hidden
		SUBMESSAGE = "EventSetup.Command1_Click"
		If Err.Number <> 0 Then ADDtoLOG()

	End Sub



	Private Sub Command6_ClickHandler() Handles Command6.Click
		Command6_Click()
		HideDatePick()

	End Sub
	Private Sub Command6_Click() 'save everything valid, prepare for next course
		Dim DurationMinutes As Long
		Dim Message As String
		Dim DuplicateCheck, ListCheck As String
		Dim inum As Integer
		Dim often As Boolean
		often = True
		If ERRORTRAP Then On Error Resume Next

		Message = ""
		' The name check ignores case and starts at item 0. The selected item may match itself, so
		' re-saving the same course is allowed. A real duplicate resets the name to "New" and
		' nothing is saved.
		DuplicateCheck = UCase(Text4.Text)
		For inum = 0 To List3.Items.Count - 1
			ListCheck = UCase(List3.Items(inum).ToString)
			If ListCheck = DuplicateCheck Then
				If List3.SelectedIndex <> inum Then
					MESSAGEACTIVE = True
					Reply = MsgBox("Warning - You already have a course called " & Text4.Text & "." & vbNewLine &
					"Either re-name this course or edit the first course.", MsgBoxStyle.Exclamation,
					"DUPLICATION NOT ALLOWED.")
					Text4.Text = "New"
					Exit Sub
				End If
			End If
		Next

		'*   check beginning and end of course.
		DurationMinutes = DateDiff(DateInterval.Minute, Label16.Content, Label17.Content)
		If DurationMinutes <= 0 Then
			MESSAGEACTIVE = True
			Message = "Finish time is before start time. This is not allowed."		 'avoid wrong order of Start-Finish
			If DurationMinutes = 0 Then Message = "Start and Finish times are the same. This is not allowed." 'special message.
			Reply = MsgBox(Message, MsgBoxStyle.Critical, "ERROR - ")
			Exit Sub		'let it try again.
		End If
		' Under 30 or over 1440 minutes asks for confirmation. Values in between save without a
		' question.
		If DurationMinutes < 30 Then
			'duration less than 30 minutes
			MESSAGEACTIVE = True
			Reply = MsgBox("Warning - duration is less than 30 minutes." & vbNewLine &
			"Do you want to save this course?", MsgBoxStyle.YesNo, "CAUTION - ")
			If Reply = MsgBoxResult.No Then Exit Sub
		ElseIf DurationMinutes > 1440 Then
			'duration greater than 24 hours.
			MESSAGEACTIVE = True
			Reply = MsgBox("Warning - duration exceeds 24 hours." & vbNewLine &
			"Do you want to save this course?", MsgBoxStyle.YesNo, "CAUTION - ")
			If Reply = MsgBoxResult.No Then Exit Sub
		End If
		'*   read form string values into the array
		ReadDisplay2Store()
		'*   Restore label colors in seconds.
		Label16.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Label16.Foreground = New SolidColorBrush(Colors.Black)
		Label17.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Label17.Foreground = New SolidColorBrush(Colors.Black)
		'*   Stop timer, set day ranges, no longer hot to click labels
		TimeButtonsStop()
		'*   Enable the code-switching frames.
		EnableFrame2()
		DTPicker2 = DurationFinish
		Frame2.Visibility = Visibility.Visible
		'** Check for differences here for the better user interface
		'   Compare CourseInfoOld with Courseinfo and look for differences.
		'   If all differences are +++ 1 tab
		'   or if all differences are +++ the label tab
		'   then don't show the Exit course setup button. Easy.
		If UBound(CourseInfo) > 1 And UBound(CourseInfoOld) = UBound(CourseInfo) Then
			'FIND OUT IF A COURSE IS NOT CHANGED AT ALL. The HASCHANGED thing
			'then enable the Quit. It's nothing but a click that is easy to undo.
			'First see if all lines are the same as before - knee-jerk save.
			For inum = 1 To UBound(CourseInfo)
				'** Optimize: this is only a quick test where most courses differ in some way
				'** Maybe a tabbing system to skip over some lines can be used
				'** Don't worry about it - the procedure will still run in 0.01 second.
				If CourseInfo(inum) <> CourseInfoOld(inum) Then often = False
			Next inum
		ElseIf UBound(CourseInfo) > 0 Then
			often = False
		End If
		' The save button is hidden only when nothing differs from the stored copy.
		If often = True Then Command1.Visibility = Visibility.Hidden
		Command6.Visibility = Visibility.Hidden
		List3.SelectedIndex = LastListIndex
		DisableFrame2()
		SUBMESSAGE = "EventSetup.Command6_Click"
		If Err.Number <> 0 Then ADDtoLOG()

	End Sub

	Private Sub Form_UnloadHandler() Handles Me.Closed
		If ERRORTRAP Then On Error Resume Next
		CloseMyOpenForms()

		RogaineID.OpenForm = ""
		Dim W As Object
		' The windows are held as Object, so Name is resolved late. The main window is kept as
		' CALLINGFORM and the helper windows are closed.
		For Each W In System.Windows.Application.Current.Windows
			If W.Name = "WPFRogaineID" Then CALLINGFORM = W   'this avoids the error on next line for system setups.
			If W.Name = "WPFTextWindow" Then W.Close()
			If W.Name = "WPFPunchValues" Then W.Close()  'Close this window as you move on.
			If W.Name = "WPFCategories" Then W.Close()
			If W.Name = "WPFHelpMaster" Then W.Close()
			If W.Name = "WPFDatePick" Then W.Close()

		Next
		SUBMESSAGE = "EventSetup.CloseForm" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()
		WINDOWMESSAGE = "RogaineID"
		MAINMESSAGE = "RogaineID"

	End Sub

	Public Sub CloseForm()
		EXITCommand_Click()
	End Sub

	Private Sub EXITCommand_ClickHandler() Handles EXITCommand.Click
		'*     Quit button clicked
		Err.Clear()
		EXITCommand_Click()
		'       becuase we will not allow the exiting of the form under some circumstances.
		If RogaineID.QuitButton = True Then
			CloseMyOpenForms()
			' QuitButton is read again after CloseMyOpenForms, and the window closes only if it is
			' still True.
			If RogaineID.QuitButton = True Then
				CALLINGFORMCLEAR()
				Me.Close()
			End If
		End If
	End Sub

	Private Sub EXITCommand_Click() 'check if new event date setup OK. If not OK, then a click or 2 to change date.
		If ERRORTRAP Then On Error Resume Next
		' 6 equals MsgBoxResult.Yes. Unless a dialog below replaces Reply, the daylight check at
		' the end still runs.
		Reply = 6
		'*   Exit Course Setup properly.
		'** And if not, tell the user what is required.
		RogaineID.QuitButton = True
		ExitCOURSEsetup()
		'*    If user says don't quit, stop quitting.
		If RogaineID.QuitButton = False Then Exit Sub


		'*  Everything else possible has been done, prepare to save and exit.
		If TagOptionsChanged Then


			'**   Daylight check only if reference time is OK. No other time questions on the page.
			If IsDate(RefTimeLabel.Content) Then
				MESSAGEACTIVE = True
				Reply = MsgBox(Message + " SAVE CHANGES ?", MsgBoxStyle.YesNoCancel, "* EVENT CHANGED ****")
				If Reply = MsgBoxResult.Yes Then
					TagOptionsChanged = False
					'* Two options for saving Reference time
					If DTpickerRefTime Then
						WINDOWPICKER = DTPicker2
					Else
						If IsDate(RefTimeLabel.Content) Then WINDOWPICKER = RefTimeLabel.Content
					End If
					SavePunchOptions()
					SaveTagReaderOptions()
					Command1.Visibility = Visibility.Hidden
				ElseIf Reply = MsgBoxResult.Cancel Then
					' Cancel clears QuitButton, so the calling handler leaves the window open.
					RogaineID.QuitButton = False
					Exit Sub '** DONT QUIT
				End If
			Else
				MESSAGEACTIVE = True
				Reply = MsgBox(" REFERENCE TIME NOT SET." & vbNewLine &
			"CAN'T SAVE SETUP UNTIL REFERENCE TIME SET." & vbNewLine &
			"QUIT ANYWAY?", MsgBoxStyle.OkCancel, "* INSUFFICIENT DATA. ****")
				' OK quits without saving, and leaves Reply as OK, so the daylight check is
				' skipped.
				If Reply <> MsgBoxResult.Ok Then
					RogaineID.QuitButton = False
					Exit Sub
				End If
			End If
		End If
		If Reply = MsgBoxResult.Yes Then CheckDaylight()
		SUBMESSAGE = "EventSetup.EXITCommand_Click" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()
	End Sub

	Private Sub CheckDaylight()
		'----   Check daylight Saving wraparound ---
		If ERRORTRAP Then On Error Resume Next
		DAYLIGHTDATA()
		If DAYSAVINGWARNING Then
			MESSAGEACTIVE = True
			Reply = MsgBox("Your event may cross a Daylight Saving boundary." & vbNewLine &
				"You can set up automatic Daylight Saving now," & vbNewLine &
				"or later from the READTAGS menus," & vbNewLine &
				"or ignore Daylight Saving for your event. (WA, NT, QLD). " & vbNewLine & vbNewLine &
				"Click YES to do it now, NO to do it later, or CANCEL so this message does not re-appear.",
				MsgBoxStyle.YesNoCancel, "DAYLIGHT SAVING WARNING")
			If Reply = MsgBoxResult.Yes Then
				' Open helper forms are closed before the Daylight window is shown.
				CloseMyOpenForms()
				KeepDaylight = True
				Dim DaylightWindow As Daylight = New Daylight
				DaylightWindow.Show()
			ElseIf Reply <> MsgBoxResult.No Then
				' ReDim Preserve keeps existing entries and sets the upper bound to exactly 22.
				ReDim Preserve PUNCHFILE(22) 'add extra line to PUNCHFILE if it does not exist.
				Dim NewDate As Date
				NewDate = FINALFINISHTIME
				' Cancel stores a date one day after FINALFINISHTIME in slot 22 and writes it to
				' disk. No stores nothing, so the warning can appear again.
				NewDate = DateAdd(DateInterval.Day, 1, NewDate)
				PUNCHFILE(22) = NewDate.ToString
				WritePunchOptions()     '** very important to save the changes made, esp.in DaylightSetup
			End If
		End If
		SUBMESSAGE = "EventSetup.CheckDaylight" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()
	End Sub

	Private Sub Command15_ClickHandler() Handles Command15.Click
		Command15_Click()
	End Sub
	Private Sub Command15_Click()  ' DELETE a CourseInfo line.
		'delete one course each click.
		If ERRORTRAP Then On Error Resume Next

		' Entry 0 is the event name and entry 1 the first course, and neither can be deleted.
		If CourseIndex = 1 Then Exit Sub 'ignore it if the first course is selected
		If Text4.Text = "New" Then Exit Sub 'ignore it if NEW course is selected
		'*  Reindex information from this point.
		'   a CourseInfo index of 0 is the Event name itself.
		'   If courses are filled in above and below, then shunt the lower ones up to fill the hole.
		'*   Recall the name of the punch or course in the next line down
		For J = CourseIndex To UBound(CourseInfo) - 1
			' The later entries shift up one place and the array shrinks by one. With UBound 4,
			' deleting 2 moves 3 and 4 into 2 and 3, leaving UBound 3.
			CourseInfo(J) = CourseInfo(J + 1)
		Next J
		ReDim Preserve CourseInfo(UBound(CourseInfo) - 1)
		'*  Reload for this course.
		List3.Items.RemoveAt(CourseIndex - 1) 'this shows what it is doing. It is the visual list box you see.
		List3.SelectedIndex = LastListIndex - 1
		'                                            'IMPORTANT. The indexes in  this screen and the main screen are 1 different.
		LastListIndex = LastListIndex - 1
		' DeletingCourse is True only while ShowCourseInfo reloads the previous course.
		DeletingCourse = True
		CourseIndex = CourseIndex - 1
		CURRENT_LINE = CourseInfo(CourseIndex) 'Get the saved CHAR variables from the stored list.
		ShowCourseInfo()
		DeletingCourse = False
		CheckForStoreChanges()
		Message = "Deleting - -"
		MessageFast = True
		' The DispatcherTimer ticks on the UI thread after this handler returns, so the colours
		' set below are in place before the first tick.
		Timer1.IsEnabled = True
		MessageBack = Brushes.Red
		MessageFore = Brushes.DarkBlue
		SUBMESSAGE = "EventSetup.Command15_Click" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()
	End Sub

	Private Sub ShowChains()
		If ERRORTRAP Then On Error Resume Next
		HideDatePick()
		'*   List the ordinary courses, skipping the chained or total event itself.
		For CourseNum As Integer = 1 To UBound(CourseInfo)
			CURRENT_LINE = CourseInfo(CourseNum)
			Strip1Tab()
			Strip1Tab()
			' Courses whose names start with CHAIN or TOTAL (any case) are left out, as are blank
			' and "New" names.
			If UCase(Strings.Left(BYTE0, 5)) <> "CHAIN" And UCase(Strings.Left(BYTE0, 5)) <> "TOTAL" Then
				If BYTE0 <> "" And BYTE0 <> "New" Then
					List1.Items.Add(BYTE0)
				End If
			End If
		Next
		' SkipOption5 is raised before Option5 is checked in code.
		SkipOption5 = True
		Option5.IsChecked = True
		' Only names starting with CHAIN get the chained layout. Any other name is treated as a
		' total event.
		If UCase(Strings.Left(Text4.Text, 5)) = "CHAIN" Then
			Label12.Content = "COURSES IN CHAINED EVENT"
			Frame12.Visibility = Visibility.Visible
			Frame12_1.Content = "Common Checkpoints - - -"
			Option5.Content = "Can be re-used."
			Option5.ToolTip = "Checkpoints can be re-used on different courses."
			Option6.Content = "Can not be re-used."
			Option6.ToolTip = "Checkpoints can only be scored once, during the whole event."
			Check5.Visibility = Visibility.Hidden
			Option6.IsChecked = True
			List2.PointFromScreen(New Point(24, 129))
			Option5.IsHitTestVisible = True
		Else
			Label12.Content = "COURSES IN TOTAL EVENT"
			Frame12.Visibility = Visibility.Visible
			Frame12_1.Content = "Tags from earlier courses -"
			Option5.Content = "Can be re-used."
			Option5.ToolTip = "Tags must be erased between courses." & vbNewLine &
			"Courses must have different names, or be in different folders."
			Option6.Content = "Add another Event."
			Option6.ToolTip = "Choose a different Event folder if the courses have the same name."
			Check5.IsChecked = False
			Check5.Visibility = Visibility.Visible
			Option5.IsHitTestVisible = False
			List2.PointFromScreen(New Point(24, 106))
		End If
		Frame8.Visibility = Visibility.Visible
		Frame3.Visibility = Visibility.Hidden
		' The start and finish labels stop taking clicks while the chain frame is shown.
		Label16.IsHitTestVisible = False
		Label17.IsHitTestVisible = False
		Label16.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Label16.Foreground = New SolidColorBrush(Colors.Black)
		Label17.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Label17.Foreground = New SolidColorBrush(Colors.Black)
		SUBMESSAGE = "EventSetup.ShowChains" '*** Change name for each sub ***
		If Err.Number <> 0 Then ADDtoLOG()
	End Sub

	Private Sub Frame5_DblClick() Handles Frame5.PreviewMouseDoubleClick
		ClickREF_Click()
	End Sub

	Private Sub Frame5_MouseMoveHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Frame5.MouseMove
		Button = 0
		Shift = 0
		' The left button wins when both are pressed. 0 means neither.
		If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed Then
			Button = 1
		ElseIf e.RightButton = System.Windows.Input.MouseButtonState.Pressed Then
			Button = 2
		End If
		Frame5_MouseMove(Button, Shift, LocX, LocY)
	End Sub

	Private Sub Frame5_MouseMove(Button As Integer, Shift As Integer, X As Double, Y As Double)
		If TEXTVISIBLE Then
			HELPTEXT = vbNewLine & "This Time and date tells the Punches when to wake up from SLEEP MODE." & vbNewLine & vbNewLine &
			"You should set this time for about two hours before the first course starts." & vbNewLine & vbNewLine &
			"This is the only thing you need to set before preparing Punches for the field." & vbNewLine &
			"After the Punches have been programmed, you MUST NOT change this time." & vbNewLine
			TEXT_WINDOW.Text1.Text = HELPTEXT
		End If
	End Sub

	Private Sub ClickREF_ClickHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ClickREF.PreviewMouseLeftButtonUp
		' Clicks are acted on only once FormJustLoaded is set.
		If FormJustLoaded Then
			HideDatePick()
			ClickREF_Click()
			' The position is taken relative to the reference label, and its size is rounded to
			' whole units for the picker.
			DatePoint = e.GetPosition(RefTimeLabel)
			DateWidth = CInt(Math.Round(RefTimeLabel.RenderSize.Width))
			DateHeight = CInt(Math.Round(RefTimeLabel.RenderSize.Height))
			DateText = RefTimeLabel.Content.ToString
			' The time buttons and the date picker start only when no course is in edit.
			If Not ClickCOURSEHot Then TimeButtonsGo()
			If Not ClickCOURSEHot Then ShowDatePick()
		End If
	End Sub
End Class
