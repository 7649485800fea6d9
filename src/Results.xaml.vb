' Lists the course folders of the event, lets the user choose what kind of results to produce and
' how to print them, and turns each chosen course's score summary into ranked result lines.
' PrintThisCourse does the work for one course. A TOTAL course is first rebuilt by UniteResults
' and HoldingSort from its member courses, and a criterion course goes to CriterionScore instead.
' The lines end up on the printer, in a text file in the course folder, or in SCROLLINGprint.txt
' for the rolling display. Print settings come in sets per result kind and orientation:
' LoadResultsPrintOptions reads them, LandscapePortrait copies the active set into the shared
' globals and the Form* fields, and WriteTheFile saves them when Form_Unload runs. Most data
' passes through module-level globals such as CURRENT_LINE, BYTE0 and DIRNAME, which the parsing
' helpers read and overwrite, so the order of calls matters.
Option Explicit On
Imports System.Windows
Imports System.Windows.Media
Public Class Results
	''' <summary>
	''' The Form* fields hold the paper, orientation, lines per page, font and size of the result
	''' kind now shown. LandscapePortrait and the Option3/4/5 clicks fill them, and Command1_Click
	''' copies all but the orientation back into the shared globals before printing each course.
	''' </summary>
	Public FormPaperSize As String
	Public FormOrientation As String
	Public FormLinesPerPage As String
	Public FormDefaultFont As String
	Public FormFontSize As String
	Public FormName As String
	Private PrintList() As String
	Private PlaceInList As Integer
	Private ClickedIndex As Integer
	Private Reply As Integer
	Private KeyCode As Integer
	Dim Button As Integer = 0
	Dim Shift As Integer = 0
	Private X As Single
	Private Y As Single
	''' <summary>
	''' Hides the DONE label a moment after printing; it is set up in AddHandlersInFormLoad.
	''' </summary>
	Private Timer1 As System.Windows.Threading.DispatcherTimer
	''' <summary>
	''' One tab-separated line of a score summary, split into its fields so UniteResults can add up
	''' and re-rank lines from several member courses.
	''' </summary>
	Private Structure ResultsLine
		Dim TeamNum As String
		Dim nameOfCourse As String
		Dim grosS As String
		Dim penalTy As String
		Dim neTT As String
		Dim finishTime As String
		Dim tagString As String
		Dim nameString As String
		Dim pathName As String
		Dim cateGory As String
	End Structure
	''' <summary>
	''' SavingCourse holds the lines of the member course being read, and after HoldingSort the
	''' merged lines in ranked order; HoldingCourse collects the merged lines across members.
	''' </summary>
	Private SavingCourse() As ResultsLine
	Private HoldingCourse() As ResultsLine
	''' <summary>
	''' Height-to-width ratio of the client area at load, kept by Me_Sizechanged.
	''' </summary>
	Private MyRatio As Double
	Private TitleHeight As Double
	''' <summary>
	''' Becomes true only at the end of Form_Load; until then resizing keeps no ratio, Option2
	''' clicks are ignored and LoadResultsPrintOptions resets the kind to all results.
	''' </summary>
	Private FormJustLoaded As Boolean
	''' <summary>
	''' Remembers that ALLOWDISPLAYEDIT was on when the window opened, so Form_Unload can turn it
	''' back on.
	''' </summary>
	Private CallFromReadTags As Boolean
	''' <summary>The kind of results printed: "Results" (all), "Winners" or "Categories".</summary>
	Private ResultsType As String
	Private ResultsDebug As Boolean
	''' <summary>
	''' Raised while selections are being made by code; Option2_Click does nothing while it is set.
	''' </summary>
	Private DoingFormLoad As Boolean
	Private PrinterMessage As String
	Private DesiredOrientation As String
	''' <summary>The course folder printed, such as "Course 3".</summary>
	Public SelectedCourse As String
	''' <summary>Course lines of TagReader_Options.txt from index 1: name, start time, finish, ...</summary>
	Private CourseData() As String
	''' <summary>
	''' Per tag file of a member course: the four-character tag ID, a comma, then the file's second
	''' line. For members given by path, the folder and the category lines are added.
	''' </summary>
	Private TagAndNames() As String
	''' <summary>
	''' Lines of TagNums.txt: AreNamesAvailable stores every line, PrintThisCourse only the team
	''' lines that start with a space.
	''' </summary>
	Private TagNamesFile() As String
	''' <summary>
	''' Per team of a member course: its tag ID, or the ID, a tab and the Categories.txt lines of
	''' its classes.
	''' </summary>
	Private TagnumFile() As String
	''' <summary>
	''' Category IDs from index 1, one per Categories.txt line; an ID holding "(" is stored blank,
	''' so no team gets a place in it.
	''' </summary>
	Private CategoryNames() As String
	''' <summary>
	''' The same IDs, each after a tab, ready to append to a column heading line.
	''' </summary>
	Private CatString As String
	Private CriterionFile As String
	Private CriterionResults() As String
	''' <summary>
	''' Per punch index, the average seconds after PUNCHREFERENCETIME over the tag files that hold
	''' that punch.
	''' </summary>
	Private PunchAverage() As Double
	Private AverageTime As Date
	''' <summary>
	''' Per criterion tag file: the file name, then one tab-ended field per punch with its time,
	''' blank when the punch is missing.
	''' </summary>
	Private tagList() As String
	Private UnitedCourseName As String
	''' <summary>
	''' Member course entries of the TOTAL course being united, as listed after its number in
	''' UNITEDCOURSEMEMBERS.
	''' </summary>
	Private UnitedCourseNames() As String
	Private UnitedSummary() As String
	Private TotalNames() As String
	''' <summary>
	''' When true, UniteResults adds together member lines whose names match instead of listing them
	''' apart.
	''' </summary>
	Private CombineNames As Boolean
	Private NamesFound As Boolean
	Private NamesFillerLine As String
	''' <summary>
	''' LowResultIndex and LastLowResultIndex bound the search for an insert position in
	''' HoldingSort.
	''' </summary>
	Private LowResultIndex As Integer
	Private LastLowResultIndex As Integer
	Private lowER As Boolean
	Private highER As Boolean
	Private tempLine As String
	Private TempWrite() As String
	Private HeaderLine1 As String
	Private HeaderLine2 As String
	''' <summary>
	''' Heading lines at the top of each printed page: title, column headings and a blank line.
	''' </summary>
	Private ExtraLines As Integer
	Private LineCount As Long
	Private PageCount As Long
	Private TotalPages As Integer
	''' <summary>
	''' Read as the sixth field of the first line of Results_Printing_Options.txt (100 when missing)
	''' and written back there by WriteTheFile; Form_Load sets it to 0 after reading.
	''' </summary>
	Private LineMaxLength As Integer
	Private SaveFileName As String
	Private LocalPath As String
	''' <summary>
	''' Once loaded, keeps the height tied to the width: with a ratio of 0.5 and a width of 800, the
	''' height becomes 0.5 × 800 + 28 = 428.
	''' </summary>
	Private Sub Me_Sizechanged() Handles Me.SizeChanged
		If FormJustLoaded Then
			Me.Height = MyRatio * Me.Width + TitleHeight
		End If
	End Sub
	Private Sub Form_Load() Handles Me.Loaded
		' The ratio is taken from the design size after a 2-unit height nudge, without the 28-unit
		' title bar.
		TitleHeight = 28
		Me.Height += 2
		MyRatio = (Me.Height - TitleHeight) / Me.Width
		ReDim PrintList(0)
		Option1.ToolTip = "Click here to change printer orientation to Portrait." & vbCrLf _
		& "Change only applies to the type of results currently active."
		Option2.ToolTip = "Click here to change printer orientation to Landscape." & vbCrLf _
		& "Change only applies to the type of results currently active."
		List1.ToolTip = "Shows a list of all courses for this event." & vbCrLf _
		& "Double-click a Course To print the results," & vbCrLf _
		& "Or Click the PRINT button."
		' With ERRORTRAP, run-time errors are skipped, and the routine ends by logging through
		' ADDtoLOG under its SUBMESSAGE name when Err.Number is set; the same pattern runs through
		' this class.
		If ERRORTRAP Then On Error Resume Next
		FormName = "Results"
		CurrentPrintJob = "Results"
		CurrentPrintOrientation = "Landscape"
		NamesFillerLine = "___________________________________________________________________________________________________"
		' Keeps the ReadTags window's print settings in the O* globals so Form_Unload can put them
		' back; empty ones fall back to the current shared settings.
		OPaperSize = ReadTags.FormPaperSize
		OOrientation = ReadTags.FormOrientation
		OLinesPerPage = ReadTags.FormLinesPerPage
		ODefaultFont = ReadTags.FormDefaultFont
		OLocalFontSize = ReadTags.FormFontSize
		If OPaperSize = "" Then OPaperSize = MyPaperSize
		If OOrientation = "" Then OOrientation = MyOrientation
		If OLinesPerPage = "" Then OLinesPerPage = LinesPerPage
		If ODefaultFont = "" Then ODefaultFont = MyDefaultFont
		If OLocalFontSize = "" Then OLocalFontSize = LocalFontSize
		ResultsDebug = False
		If GLOBALDEBUG Then
			MESSAGEACTIVE = True
			Reply = MsgBox("Do you wish to debug this module?", vbYesNo, "DEBUG MODE ACTIVE.")
			If Reply = vbYes Then ResultsDebug = True
		End If
		If ResultsDebug Then
			MESSAGEACTIVE = True
			MsgBox(" STEP 1 ")
		End If
		' Landscape and the Results kind are set before LoadResultsPrintOptions, whose call to
		' LandscapePortrait picks the settings set from ResultsType.
		Option2.IsChecked = True
		ResultsType = "Results"
		CombineNames = False
		LoadResultsPrintOptions()
		FormPaperSize = MyPaperSize
		FormOrientation = MyOrientation
		FormLinesPerPage = LinesPerPage
		FormDefaultFont = MyDefaultFont
		FormFontSize = LocalFontSize
		If ResultsDebug Then
			MESSAGEACTIVE = True
			MsgBox(" STEP 2 ")
		End If
		DIREXISTS = False
		' Scans the event folder's subfolders. A name holding "Course" but not "Setter" is listed,
		' unless "SavedFiles" occurs from the 12th character on. A name holding "CRITERION" shows
		' Check4 ticked. Text compare makes every test case-insensitive.
		Dim MyFile As String = Dir(PARENTPATH & "\", FileAttribute.Directory)
		Do While MyFile <> ""
			If MyFile <> "." And MyFile <> ".." Then
				If (GetAttr(PARENTPATH & "\" & MyFile) And FileAttribute.Directory) = FileAttribute.Directory Then
					If InStr(1, MyFile, "Course", CompareMethod.Text) <> 0 And InStr(1, MyFile, "Setter", CompareMethod.Text) = 0 Then
						If InStr(12, MyFile, "SavedFiles", CompareMethod.Text) = 0 Then List1.Items.Add(MyFile)
					End If
					If InStr(1, UCase(MyFile), "CRITERION", CompareMethod.Text) <> 0 Then
						Check4.Visibility = Windows.Visibility.Visible
						Check4.IsChecked = True
						Check4_Checked = True
					End If
				End If
			End If
			MyFile = Dir()
		Loop
		' Pads the list to at least four rows with blank entries; blanks are skipped by
		' Check1_Click and List1_DblClick and deselected by List1_ListUp.
		Do
			If List1.Items.Count > 3 Then Exit Do
			List1.Items.Add("")
		Loop
		DoingFormLoad = True
		If Check1.IsChecked = True Then
			Check1_Click()
		End If
		ReDim TEAMNUMBERCOLUMN(0)
		ReDim TEAMNAMECOLUMN(0)
		If ResultsDebug Then
			MESSAGEACTIVE = True
			MsgBox(" STEP 2 ")
		End If
		' CourseData is needed later by UniteResults to find a TOTAL course's CombineNames flag.
		FindCourseStarts()
		' Each menu tick has a global twin flag. All start off and are then set from the saved
		' PRINT_* strings, which must be exactly "true".
		MnuAllResults.IsChecked = True
		mnuAllResults_Checked = True
		MnuWinners.IsChecked = False
		mnuWinners_Checked = False
		MnuGROSS.IsChecked = False
		mnuGROSS_Checked = False
		MnuFinishTime.IsChecked = False
		mnuFinishTime_Checked = False
		MnuNAMES.IsChecked = False
		mnuNAMES_Checked = False
		MnuHideUnscored.IsChecked = False
		mnuHideUnscored_Checked = False
		Check4.IsChecked = False
		Check4_Checked = False
		If PRINT_DISPLAY_Sect = "true" Then
			MnuWinners.IsChecked = True
			mnuWinners_Checked = True
			MnuAllResults.IsChecked = False
			mnuAllResults_Checked = False
		End If
		If PRINT_InclGr = "true" Then
			MnuGROSS.IsChecked = True
			mnuGROSS_Checked = True
		End If
		If PRINT_InclFin = "true" Then
			MnuFinishTime.IsChecked = True
			mnuFinishTime_Checked = True
		End If
		If PRINT_InclName = "true" Then
			MnuNAMES.IsChecked = True
			mnuNAMES_Checked = True
		End If
		If PRINT_OptHide = "true" Then
			MnuHideUnscored.IsChecked = True
			mnuHideUnscored_Checked = True
		End If
		' PRINT 3 COPIES OF RESULT DECLARED INDEPENDENTLY BY SETTING Check2_Checked TO FALSE.
		Check2_Checked = True
		Check2.IsChecked = True
		' THESE STATEMENTS APPLY TO FORMS READTAGS AND RESULTS.
		PRINT_2_PRINT = "1"
		' With PRINTDEBUG the window opens with printing turned off.
		If PRINTDEBUG Then Check2.IsChecked = False : Check2_Checked = False : PRINT_2_PRINT = "0"
		ReDim UnitedCourseNames(0)
		List1.ToolTip = "Shows a list of all courses for this event." & vbCrLf _
		& "Double-click a Course to print the results," & vbCrLf _
		& "or Click the PRINT button."
		LineMaxLength = 0
		SUBMESSAGE = "Results.Form_Load"
		If Err.Number Then ADDtoLOG()
		' Closes any printer choices window still open, found by its Name.
		For Each OneWin As Window In System.Windows.Application.Current.Windows
			If OneWin.Name = "WPFPrinterChoices" Then OneWin.Close()
		Next
		' NamesFound is only set by AreNamesAvailable, so the names option stays on only when it
		' was saved on and TagNums.txt has names.
		If MnuNAMES.IsChecked Then
			AreNamesAvailable()
		End If
		If NamesFound Then
		Else
			MnuNAMES.IsChecked = False
			mnuNAMES_Checked = False
			PRINT_InclName = "false"
		End If
		' MnuAllResults_Click makes all results the active kind, whatever the saved
		' PRINT_DISPLAY_Sect set above, and applies its settings through LandscapePortrait.
		MnuAllResults_Click()
		AddHandlersInFormLoad()
		' Display editing is switched off while this window is open; Form_Unload restores it
		' through CallFromReadTags.
		If ALLOWDISPLAYEDIT Then
			ALLOWDISPLAYEDIT = False
			CallFromReadTags = True
		End If
		DoingFormLoad = False
		' FormJustLoaded is set before the width is scaled by SCREENMAG, so the SizeChanged that
		' follows sets the height from MyRatio.
		FormJustLoaded = True
		Me.Width *= SCREENMAG
	End Sub
	Private Sub AddHandlersInFormLoad()
		' Ticks every 200 ms once enabled; Command1_Click stretches it to one second for the DONE
		' flash, and Timer1_Timer puts it back.
		Timer1 = New System.Windows.Threading.DispatcherTimer
		Timer1.Interval = TimeSpan.FromMilliseconds(200)
		AddHandler Timer1.Tick, AddressOf Timer1_Timer
	End Sub

	Private Sub Form_ActivateHandler() Handles Me.Activated
		Form_Activate()
	End Sub
	''' <summary>
	''' After a message box, flagged by MESSAGEACTIVE, the window takes the focus back once per
	''' message.
	''' </summary>
	Private Sub Form_Activate()
		If MESSAGEACTIVE Then
			MESSAGEACTIVE = False
			Me.Focus()
		End If
	End Sub
	Private Sub Check1_ClickHandler() Handles Check1.Click
		Check1_Click()
	End Sub

	''' <summary>
	''' Select-all box: ticking it selects every non-blank course, and unticking clears the
	''' selection.
	''' </summary>
	Private Sub Check1_Click()
		If ERRORTRAP Then On Error Resume Next
		If List1.Items.Count = 0 Then Exit Sub
		If Check1.IsChecked = True Then
			DoingFormLoad = True
			For N = 0 To List1.Items.Count - 1
				If List1.Items(N).ToString <> "" Then
					List1.SelectedItems.Add(List1.Items(N))
				End If
			Next
			DoingFormLoad = False
			List1.ToolTip = "Shows a list of all courses for this event." & vbCrLf _
				& "Double-click a Course to print the results," & vbCrLf _
				& "or Click the PRINT button."
		Else
			List1.SelectedItems.Clear()
		End If
		SUBMESSAGE = "Results.Check1_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Check2_ClickHandler() Handles Check2.Click
		Check2_Click()
	End Sub
	Private Sub Check2_Click()
		' BYTE8 takes STORERESULTS as text before the error trap is set.
		BYTE8 = STORERESULTS.ToString
		If ERRORTRAP Then On Error Resume Next
		Command1Content.Text = "PRINT"
		' The button caption names the result kind only when results go to the printer;
		' PRINT_2_PRINT records the choice as "1" or "0".
		If Check2.IsChecked Then
			If MnuAllResults.IsChecked = True Then Command1Content.Text = "PRINT RESULTS"
			If MnuWinners.IsChecked = True Then Command1Content.Text = "PRINT WINNERS"
			If MnuCatResults.IsChecked = True Then Command1Content.Text = "PRINT CATEGORIES"
			PRINT_2_PRINT = "1"
			' ResultsPrintToggle on READ_TAGS is called when ticking under PRINTDEBUG and when
			' unticking without it.
			If PRINTDEBUG Then READ_TAGS.ResultsPrintToggle()
			Check2_Checked = True
		Else
			PRINT_2_PRINT = "0"
			If PRINTDEBUG = False Then READ_TAGS.ResultsPrintToggle()
			Check2_Checked = False
		End If
		SUBMESSAGE = "Results.Check2_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Command1_ClickHandler() Handles Command1.Click
		Command1_Click()
	End Sub
	Private Sub Command1_Click()
		If ERRORTRAP Then On Error Resume Next
		Dim Nofile As Boolean
		' The orientation comes from the radio buttons; the other Form* settings are copied into
		' the shared globals for each course below.
		If Option1.IsChecked = True Then MyOrientation = "Portrait"
		If Option2.IsChecked = True Then MyOrientation = "Landscape"
		Nofile = True
		For N = 0 To List1.SelectedItems.Count - 1
			DoingFormLoad = True
			' The WAIT label is shown before the first course only, and DoEvents lets it paint
			' before the long print work.
			If Nofile = True Then
				Nofile = False
				Label1.Background = New SolidColorBrush(Colors.Black)
				Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
				Label1.Content = "WAIT -"
				Label1.Visibility = Windows.Visibility.Visible
				RogaineID.DoEvents()
			End If
			' SetUpPrintOptions copies the menu ticks into the flags PrintThisCourse reads.
			SetUpPrintOptions()
			SelectedCourse = List1.SelectedItems(N).ToString()
			MyPaperSize = FormPaperSize
			LinesPerPage = FormLinesPerPage
			MyDefaultFont = FormDefaultFont
			LocalFontSize = FormFontSize
			' An empty margin setting defaults to 15.
			If MyMargin = "" Then MyMargin = "15"
			PrintThisCourse()
			SPEAK("ding")
		Next N
		DoingFormLoad = False
		Check1.IsChecked = False
		Label1.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 255))
		Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 192, 0))
		Label1.Content = "DONE"
		' Nofile is still true only when nothing was selected; then there is no DONE flash, just a
		' splash asking for a choice.
		If Nofile = False Then
			Timer1.Interval = TimeSpan.FromMilliseconds(1000)
			Timer1.IsEnabled = True
			Label1.Visibility = Windows.Visibility.Visible
		Else
			SPLASH(1000, "Defsound", "No file chosen. Select a file to print")
		End If
		SUBMESSAGE = "Results.Command1_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Command2_ClickHandler() Handles Command2.Click
		Command2_Click()
	End Sub
	Private Sub Command2_Click()
		Me.Close()
	End Sub

	''' <summary>
	''' Makes a click on an already selected course toggle it off. ClickedIndex becomes the first
	''' list row with the text of the last selected item. ContItem remembers the item clicked last,
	''' so clicking the same item twice in a row removes it from the selection; any other click
	''' remembers it and selects it. Blank padding rows are deselected, and Check1 is unticked
	''' because the selection is now made by hand.
	''' </summary>
	Private Sub List1_ListUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles List1.PreviewMouseUp
		Static ContItem As String = ""
		Static OldClick As Integer = 0
		Dim Iter As Integer
		Dim M As String
		If List1.SelectedItems.Count > 0 Then
			M = List1.SelectedItems(List1.SelectedItems.Count - 1).ToString
			For Iter = 0 To List1.Items.Count - 1
				If List1.Items(Iter).ToString = M Then
					ClickedIndex = Iter
					Exit For
				End If
			Next
		End If
		' With nothing selected, the row clicked last is selected again.
		If List1.SelectedIndex = -1 Then List1.SelectedIndex = ClickedIndex
		If List1.SelectedItems.Count > 0 Then
			M = List1.Items(ClickedIndex).ToString
			For Iter = 0 To List1.SelectedItems.Count - 1
				If List1.SelectedItems(Iter).ToString() = M And ContItem = M Then
					List1.SelectedItems.RemoveAt(Iter)
					ContItem = ""
					OldClick = ClickedIndex
					Exit Sub
				End If
			Next
			ContItem = M
			For Iter = 1 To List1.Items.Count - 1
				If List1.Items(Iter).ToString = M Then
					List1.SelectedIndex = Iter
					Exit For
				End If
			Next
			OldClick = ClickedIndex
		Else
			List1.SelectedIndex = -1
		End If
		' A blank padding row cannot stay selected.
		If List1.SelectedItem Is Nothing Then
		ElseIf List1.SelectedItem.ToString = "" Then
			List1.SelectedIndex = -1
		End If
		Check1.IsChecked = False
	End Sub
	Private Sub List1_DblClickHandler(sender As Object, e As System.EventArgs) Handles List1.PreviewMouseDoubleClick
		List1_DblClick()
	End Sub
	''' <summary>
	''' Prints the row found by List1_ListUp, with the shared settings as they stand; unlike
	''' Command1_Click, it does not copy the Form* settings first.
	''' </summary>
	Private Sub List1_DblClick()
		If ERRORTRAP Then On Error Resume Next
		Check1.IsChecked = False
		' N is a shared global; a negative index or a blank padding row prints nothing.
		N = ClickedIndex
		If N < 0 Then Exit Sub
		If List1.Items(N).ToString = "" Then Exit Sub
		PlaceInList = N
		Label1.Background = New SolidColorBrush(Colors.Black)
		Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
		Label1.Content = "WAIT -"
		Label1.Visibility = Windows.Visibility.Visible
		RogaineID.DoEvents()
		SetUpPrintOptions()
		SelectedCourse = List1.Items(N).ToString()
		PrintThisCourse()
		Label1.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 255))
		Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 192, 0))
		Label1.Content = "DONE"
		SPEAK("ding")
		Label1.Visibility = Windows.Visibility.Visible
		Timer1.IsEnabled = True
		Check1.IsChecked = False
		SUBMESSAGE = "Results.List1_DblClick"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' PrintThisCourse and the printing code read the global flags, not the menus, so the flags are
	''' refreshed from the ticks before each print.
	''' </summary>
	Private Sub SetUpPrintOptions()
		If ERRORTRAP Then On Error Resume Next
		mnuFinishTime_Checked = False
		If MnuFinishTime.IsChecked = True Then mnuFinishTime_Checked = True
		mnuGROSS_Checked = False
		If MnuGROSS.IsChecked = True Then mnuGROSS_Checked = True
		mnuNAMES_Checked = False
		If MnuNAMES.IsChecked = True Then mnuNAMES_Checked = True
		mnuHideUnscored_Checked = False
		If MnuHideUnscored.IsChecked = True Then mnuHideUnscored_Checked = True
		mnuCatResults_Checked = False
		If MnuCatResults.IsChecked = True Then mnuCatResults_Checked = True
		mnuAllResults_Checked = False
		If MnuAllResults.IsChecked = True Then mnuAllResults_Checked = True
		Check4_Checked = False
		If Check4.IsChecked = True Then Check4_Checked = True
		SUBMESSAGE = "Results.SetUpPrintOptions"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Fills CourseData from the course lines of TagReader_Options.txt ("Course #", name, start,
	''' finish, ...). Each entry drops the "Course #" field, so it starts with the course name and
	''' its start time. UniteResults finds a TOTAL course's line, and its CombineNames flag, here.
	''' </summary>
	Private Sub FindCourseStarts()
		If ERRORTRAP Then On Error Resume Next
		ReDim CourseData(0)
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagReader_Options.txt") = False Then Exit Sub
		Dim CourseFileNumber As Integer = FreeFile()
		FileOpen(CourseFileNumber, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
		' The first line holds the print options.
		If Not EOF(CourseFileNumber) Then CURRENT_LINE = LineInput(CourseFileNumber)
		Do Until EOF(CourseFileNumber)
			CURRENT_LINE = LineInput(CourseFileNumber)
			' StripToTab puts the first tab field in BYTE0 and leaves the rest in CURRENT_LINE,
			' which is what gets stored.
			StripToTab()
			' Only lines whose first field contains "Course", and that have more after it, are
			' kept.
			If InStr(1, BYTE0, "Course", CompareMethod.Text) <> 0 And CURRENT_LINE <> "" Then
				ReDim Preserve CourseData(UBound(CourseData) + 1)
				CourseData(UBound(CourseData)) = CURRENT_LINE
			End If
		Loop
		FileClose(CourseFileNumber)
		SUBMESSAGE = "Results.FindCourseStarts"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Prints the results of one course from its "Course  &lt;n&gt; ScoreSummary.txt", in ranked
	''' order: all teams (ResultsType "Results"), the section winners ("Winners", the best team of
	''' each category in Categories.txt) or each team's place in every category it may win
	''' ("Categories"). Gross and penalty, finish time and names (from TagNums.txt) are included
	''' as the INCLUDE menus say. CourseName, a course folder such as "Course 3", becomes
	''' SelectedCourse; without it SelectedCourse is printed. The lines go to the printer through
	''' the Printing module when Check2 ("Send to printer") is ticked, and otherwise to
	''' "&lt;ResultsType&gt; Results.txt" in the course folder. For the rolling display
	''' (ScrollRescoring) they go to SCROLLINGprint.txt in the layout ScrollWindowShow reads, and the
	''' kind follows mnuCatResults_Checked. With Check4_Checked the course is scored as a criterion
	''' course instead.
	''' </summary>
	Public Sub PrintThisCourse(Optional ByVal CourseName As String = "")
		If ERRORTRAP Then On Error Resume Next
		Dim Row As Integer, Cat As Integer, Total As Integer, Scored As Integer, Place1 As String
		Dim Fields() As String
		' Kind starts as the menu choice; for the rolling display it is replaced below.
		Dim Kind As String = ResultsType
		Dim Title As String = " Results."
		If CourseName <> "" Then SelectedCourse = CourseName
		If SelectedCourse = "" Then Exit Sub
		DIRNAME = SelectedCourse
		LocalPath = SelectedCourse
		' A criterion course is scored, written and printed by CriterionScore alone.
		If Check4_Checked Then
			CriterionScore()
			Exit Sub
		End If
		' A TOTAL course's summary is first rebuilt from its member courses. UniteResults leaves
		' DIRNAME on the last member.
		If CourseData Is Nothing Then FindCourseStarts()
		' UniteResults returns at once unless SelectedCourse is a TOTAL course listed in
		' UNITEDCOURSEMEMBERS.
		If Not UNITEDCOURSEMEMBERS Is Nothing Then UniteResults()
		DIRNAME = SelectedCourse
		' Mid from the 8th character drops "Course ": "Course 3" gives "Course  3
		' ScoreSummary.txt", with two spaces, in the Course 3 folder.
		Dim SummaryName As String = PARENTPATH & "\" & DIRNAME & "\Course  " & Mid(DIRNAME, 8) & " ScoreSummary.txt"
		If My.Computer.FileSystem.FileExists(SummaryName) = False Then
			' The rolling display stays quiet when a course has no summary yet.
			If Not ScrollRescoring Then SPLASH(3000, "Defsound", "No results for " & DIRNAME & " yet. Score its tags first.")
			Exit Sub
		End If
		' One entry per summary line, in the file's ranked order, from index 1.
		Dim Team(0), Gross(0), Penalty(0), Net(0), Finish(0), Place(0), TeamClass(0), TeamCats(0), Names(0) As String
		Dim SummaryFileNumber As Integer = FreeFile()
		FileOpen(SummaryFileNumber, SummaryName, OpenMode.Input)
		Do Until EOF(SummaryFileNumber)
			' Team, "CRS n", gross, penalty, "  490 Points.", "Finish 14:01:34", tags. The
			' " NUMBER OF LINES IS" trailer ends the list.
			CURRENT_LINE = LineInput(SummaryFileNumber)
			If Strings.Left(CURRENT_LINE, 3) = " NU" Then Exit Do
			' Six extra tabs give at least seven fields, so short lines read blank instead of
			' failing: "12<tab>CRS 3" leaves Fields(2) to Fields(6) empty.
			Fields = Split(CURRENT_LINE & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab, vbTab)
			' Lines with a blank team field are skipped without using a place.
			If Trim(Fields(0)) = "" Then Continue Do
			Total += 1
			ReDim Preserve Team(Total), Gross(Total), Penalty(Total), Net(Total), Finish(Total), Place(Total)
			Team(Total) = Trim(Fields(0))
			Gross(Total) = Fields(2)
			Penalty(Total) = Fields(3)
			' Val reads the leading number: "  490 Points." becomes "490".
			Net(Total) = CStr(Val(Fields(4)))
			' "Finish " and the tie mark "Equal " are both 6 characters and a space.
			Finish(Total) = Trim(Mid(Fields(5), 7))
			' Place is the row number in the file's ranked order.
			Place(Total) = CStr(Total)
			' Equal net score and finish time share a place, marked "=".
			If Total > 1 AndAlso Net(Total) = Net(Total - 1) AndAlso Finish(Total) = Finish(Total - 1) Then
				' Example: rows 4 and 5, both 490 at 14:01:34, both become "4="; a row 6 tying
				' with them reads Val("4=") = 4 and also gets "4=".
				Place(Total - 1) = Val(Place(Total - 1)) & "="
				Place(Total) = Place(Total - 1)
			End If
		Loop
		FileClose(SummaryFileNumber)
		' Scored marks the last ranked team; category places, winners and the rolling display use
		' rows 1 to Scored only.
		Scored = Total
		' Teams of this course with no scored tag follow, unless hidden.
		If mnuHideUnscored_Checked = False And ScrollRescoring = False And Kind = "Results" Then
			UnscoredTeams()
			' UnscoredTeams can leave DIRNAME on "ScoredTags", so it is reset.
			DIRNAME = SelectedCourse
			For Row = 1 To UBound(UNSCOREDTAGS)
				Total += 1
				ReDim Preserve Team(Total), Gross(Total), Penalty(Total), Net(Total), Finish(Total), Place(Total)
				' An UNSCOREDTAGS entry starts with the team field padded to seven characters with
				' underscores; removing them turns "42_____ 1234" into team "42".
				Team(Total) = Replace(Strings.Left(UNSCOREDTAGS(Row), 7), "_", "")
				Net(Total) = "Not scored"
			Next
		End If
		ReDim Preserve TeamClass(Total), TeamCats(Total), Names(Total)
		' Categories.txt up to its first blank line. "MV,M" is category MV, whose teams may also
		' win M. A category such as "(none)" gets no column.
		ReDim CategoryFile(0), CategoryNames(0)
		CatString = ""
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\Categories.txt") Then
			READFILENUMBER = FreeFile()
			FileOpen(READFILENUMBER, PARENTPATH & "\Categories.txt", OpenMode.Input)
			Do Until EOF(READFILENUMBER)
				CURRENT_LINE = LineInput(READFILENUMBER)
				If CURRENT_LINE = "" Then Exit Do
				' CategoryFile keeps the whole line, needed below to expand a team's class into
				' all the categories it may win.
				ReDim Preserve CategoryFile(UBound(CategoryFile) + 1), CategoryNames(UBound(CategoryNames) + 1)
				CategoryFile(UBound(CategoryFile)) = CURRENT_LINE
				StripToComma()
				' StripToComma leaves the first comma field, the category ID, in BYTE0.
				If InStr(BYTE0, "(") Then BYTE0 = ""
				CategoryNames(UBound(CategoryNames)) = BYTE0
				CatString = CatString & vbTab & BYTE0
			Loop
			FileClose(READFILENUMBER)
		End If
		' TagNums.txt team lines: " TagID", team, class (category IDs, comma separated), course,
		' names (comma separated), team name. TeamCats lists every category a team may win, as
		' ",MSV,MV,M,".
		ReDim TagNamesFile(0)
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagNums.txt") Then
			READFILENUMBER = FreeFile()
			FileOpen(READFILENUMBER, PARENTPATH & "\TagNums.txt", OpenMode.Input)
			Do Until EOF(READFILENUMBER)
				CURRENT_LINE = LineInput(READFILENUMBER)
				' Team lines start with a space; others are skipped.
				If Strings.Left(CURRENT_LINE, 1) <> " " Then Continue Do
				ReDim Preserve TagNamesFile(UBound(TagNamesFile) + 1)
				TagNamesFile(UBound(TagNamesFile)) = CURRENT_LINE
			Loop
			FileClose(READFILENUMBER)
		End If
		For Row = 1 To Total
			' TeamCats starts and ends with a comma so that a search for ",M," matches only whole
			' IDs. Class "MV" with the line "MV,M" gives ",MV,MV,M,", so the team counts in MV and
			' M.
			TeamCats(Row) = ","
			' A part-course team such as "42(B)" is team 42.
			Place1 = Split(Team(Row), "(")(0)
			For Each TagLine As String In TagNamesFile
				Fields = Split(TagLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab, vbTab)
				' The team is matched on field 1 of the TagNums line, trimmed.
				If TagLine = "" OrElse Trim(Fields(1)) <> Place1 Then Continue For
				' Class and categories come from the first matching line that has a class; names
				' come from the first with names, else from the team name field.
				If TeamClass(Row) = "" And Fields(2) <> "" Then
					TeamClass(Row) = Fields(2)
					For Each ClassID As String In Split(Fields(2), ",")
						TeamCats(Row) = TeamCats(Row) & ClassID & ","
						For Cat = 1 To UBound(CategoryFile)
							If Split(CategoryFile(Cat), ",")(0) = ClassID Then TeamCats(Row) = TeamCats(Row) & CategoryFile(Cat) & ","
						Next
					Next
				End If
				' "Ann,Bob" is printed as "Ann, Bob".
				If Names(Row) = "" Then Names(Row) = Replace(Fields(4), ",", ", ")
				If Names(Row) = "" Then Names(Row) = Fields(5)
			Next
		Next
		' The team's place among the teams that may win each category.
		Dim CatPlace(Total, UBound(CategoryNames)) As String
		For Cat = 1 To UBound(CategoryNames)
			If CategoryNames(Cat) = "" Then Continue For
			Place1 = ""
			Dim CatCount As Integer = 0, PrevRow As Integer = 0
			' Eligible teams are counted in overall order: eligible teams at rows 2, 5 and 7 get
			' places 1, 2 and 3.
			For Row = 1 To Scored
				If InStr(TeamCats(Row), "," & CategoryNames(Cat) & ",") = 0 Then Continue For
				CatCount += 1
				CatPlace(Row, Cat) = CStr(CatCount)
				' A tie for the overall place is a tie here too.
				If Place(Row) = Place1 And InStr(Place(Row), "=") <> 0 Then CatPlace(Row, Cat) = CatPlace(PrevRow, Cat)
				Place1 = Place(Row)
				PrevRow = Row
			Next
		Next
		' Both statements after Then belong to the If: the rolling display shows all results, or
		' categories when that menu is ticked; Winners is not used there.
		If ScrollRescoring Then Kind = "Results" : If mnuCatResults_Checked Then Kind = "Categories"
		' Lines are gathered from LINECONTENTS through Print2WriteFile into WRITEFILE, read from
		' index 1 below.
		ReDim WRITEFILE(0)
		If ScrollRescoring And Kind = "Categories" Then
			' Per category a heading, then for each team: finish, score, "Team<n>", "<cat>:  (<place>",
			' and a names line.
			HeaderLine2 = "Category results"
			For Cat = 1 To UBound(CategoryNames)
				If CategoryNames(Cat) = "" Then Continue For
				LINECONTENTS = "Category " & CategoryNames(Cat) : Print2WriteFile()
				For Row = 1 To Scored
					If CatPlace(Row, Cat) = "" Then Continue For
					' An example line is "14:01:34<tab>490 points.<tab>Team42<tab>MV:  (2".
					LINECONTENTS = Finish(Row) & vbTab & Net(Row) & " points." & vbTab & "Team" & Team(Row) & vbTab & CategoryNames(Cat) & ":  (" & CatPlace(Row, Cat) : Print2WriteFile()
					LINECONTENTS = " " & vbTab & Names(Row) : Print2WriteFile()
				Next
			Next
		ElseIf ScrollRescoring Then
			' Place, score, gross, penalty, finish, team and its category places, then a names line.
			HeaderLine2 = "All results"
			For Row = 1 To Scored
				' The category places follow in the order of the category names, with blank names
				' skipped.
				LINECONTENTS = Place(Row) & vbTab & Net(Row) & vbTab & Gross(Row) & vbTab & Penalty(Row) & vbTab & Finish(Row) & vbTab & "Team " & Team(Row)
				For Cat = 1 To UBound(CategoryNames)
					If CategoryNames(Cat) <> "" Then LINECONTENTS = LINECONTENTS & vbTab & CatPlace(Row, Cat)
				Next
				Print2WriteFile()
				LINECONTENTS = " " & vbTab & Names(Row) : Print2WriteFile()
			Next
		ElseIf Kind = "Categories" Then
			' Overall place, team, score, then the team's place in each category column.
			Title = " Category Results."
			' PrintCatFile sets HeaderLine2 with a column heading per category from CatString.
			PrintCatFile()
			For Row = 1 To Scored
				LINECONTENTS = Place(Row) & vbTab & Team(Row)
				If mnuGROSS_Checked Then LINECONTENTS = LINECONTENTS & vbTab & Gross(Row) & vbTab & Penalty(Row)
				LINECONTENTS = LINECONTENTS & vbTab & Net(Row)
				' Every category column is written, blank ones included, so the columns line up
				' with the tabs in CatString.
				For Cat = 1 To UBound(CategoryNames)
					LINECONTENTS = LINECONTENTS & vbTab & CatPlace(Row, Cat)
				Next
				If mnuNAMES_Checked Then LINECONTENTS = LINECONTENTS & vbTab & Names(Row)
				Print2WriteFile()
			Next
		Else
			' All results: place, team, [gross, penalty], score, [finish], class, [names]. Section
			' winners: the category, then the same for the team(s) placed first in it.
			HeaderLine2 = "Team #"
			If mnuGROSS_Checked Then HeaderLine2 = HeaderLine2 & vbTab & "Gross" & vbTab & "Penalty"
			HeaderLine2 = HeaderLine2 & vbTab & "Score"
			If mnuFinishTime_Checked Then HeaderLine2 = HeaderLine2 & vbTab & "Finish"
			HeaderLine2 = "Place" & vbTab & HeaderLine2 & vbTab & "Class"
			If mnuNAMES_Checked Then HeaderLine2 = HeaderLine2 & vbTab & "Names"
			' Columns holds each team's line without the section column, so Winners can put the
			' category name in front.
			Dim Columns(Total) As String
			For Row = 1 To Total
				Columns(Row) = Place(Row) & vbTab & Team(Row)
				If mnuGROSS_Checked Then Columns(Row) = Columns(Row) & vbTab & Gross(Row) & vbTab & Penalty(Row)
				Columns(Row) = Columns(Row) & vbTab & Net(Row)
				If mnuFinishTime_Checked Then Columns(Row) = Columns(Row) & vbTab & Finish(Row)
				Columns(Row) = Columns(Row) & vbTab & TeamClass(Row)
				If mnuNAMES_Checked Then Columns(Row) = Columns(Row) & vbTab & Names(Row)
			Next
			If Kind = "Winners" Then
				Title = " Section Winners."
				HeaderLine2 = "Section" & vbTab & HeaderLine2
				For Cat = 1 To UBound(CategoryNames)
					If CategoryNames(Cat) = "" Then Continue For
					For Row = 1 To Scored
						' A team placed "1" in a category is printed under it; a tie for first
						' copies "1" to the tied team, so both are listed.
						If CatPlace(Row, Cat) = "1" Then LINECONTENTS = CategoryNames(Cat) & vbTab & Columns(Row) : Print2WriteFile()
					Next
				Next
			Else
				For Row = 1 To Total
					LINECONTENTS = Columns(Row) : Print2WriteFile()
				Next
			End If
		End If
		' The title line reads like "<tab>Course 3 Results."; DIRNAME is the course again here.
		HeaderLine1 = vbTab & DIRNAME & Title
		If ScrollRescoring Then
			WRITEFILENUMBER = FreeFile()
			FileOpen(WRITEFILENUMBER, PARENTPATH & "\SCROLLINGprint.txt", OpenMode.Output)
			' The rolling display file gets the title, the headings and the lines, with no blank
			' line between.
			Print(WRITEFILENUMBER, HeaderLine1 & vbCrLf & HeaderLine2 & vbCrLf)
			For Row = 1 To UBound(WRITEFILE)
				Print(WRITEFILENUMBER, WRITEFILE(Row) & vbCrLf)
			Next
			FileClose(WRITEFILENUMBER)
		ElseIf Check2.IsChecked Then
			' Every page starts with the title, page number, column headings and a blank line. With
			' "Auto" lines per page, only the first page has them.
			ReDim DEBUGPRINTLINES(0)
			ReDim PRINTBUFFER(0)
			STORERESULTS = True
			ExtraLines = 3
			' Val of a non-number such as "Auto" is 0, giving one page and no breaks. With 40
			' lines a page, 37 are data lines, so 80 lines make Ceiling(80 / 37) = 3 pages.
			Dim PageLines As Integer = CInt(Val(LinesPerPage))
			TotalPages = 1
			If PageLines > ExtraLines Then TotalPages = CInt(Math.Ceiling(UBound(WRITEFILE) / (PageLines - ExtraLines)))
			PageCount = 0
			LineCount = 0
			For Row = 1 To UBound(WRITEFILE)
				If LineCount = 0 Then
					PageCount += 1
					SENDPRINT(HeaderLine1 & vbTab & vbTab & "PAGE " & PageCount & " of " & TotalPages)
					SENDPRINT(HeaderLine2)
					SENDPRINT("")
					' LineCount starts each page at 3 for the heading lines.
					LineCount = ExtraLines
				End If
				SENDPRINT(WRITEFILE(Row))
				LineCount += 1
				' A page is broken after its 40th line only if rows remain, so no empty last page
				' is started.
				If PageLines > ExtraLines And LineCount >= PageLines And Row < UBound(WRITEFILE) Then
					NEXTPAGE()
					LineCount = 0
				End If
			Next
			' ENDPRINT and DoDummyPrint finish the job queued through SENDPRINT.
			ENDPRINT()
			DoDummyPrint()
		Else
			' Without the printer, results go to a file named after the kind, such as "Winners
			' Results.txt", in the course folder.
			SaveFileName = PARENTPATH & "\" & DIRNAME & "\" & Kind & " Results.txt"
			WRITEFILENUMBER = FreeFile()
			FileOpen(WRITEFILENUMBER, SaveFileName, OpenMode.Output)
			Print(WRITEFILENUMBER, HeaderLine1 & vbCrLf & HeaderLine2 & vbCrLf & vbCrLf)
			For Row = 1 To UBound(WRITEFILE)
				Print(WRITEFILENUMBER, WRITEFILE(Row) & vbCrLf)
			Next
			FileClose(WRITEFILENUMBER)
			SPLASH(3000, "Defsound", "Not sent to the printer. Results saved in " & SaveFileName)
		End If
		SUBMESSAGE = "Results.PrintThisCourse"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Prints "Criterion Results.txt", which CriterionScore has just written in the course folder.
	''' ENDPRINT breaks the pages at LinesPerPage.
	''' </summary>
	Private Sub SendToPrinter()
		If ERRORTRAP Then On Error Resume Next
		' The print buffers are emptied before each job.
		ReDim DEBUGPRINTLINES(0)
		ReDim PRINTBUFFER(0)
		STORERESULTS = True
		Dim CriterionFileNumber As Integer = FreeFile()
		FileOpen(CriterionFileNumber, PARENTPATH & "\" & DIRNAME & "\Criterion Results.txt", OpenMode.Input)
		Do Until EOF(CriterionFileNumber)
			SENDPRINT(LineInput(CriterionFileNumber))
		Loop
		FileClose(CriterionFileNumber)
		ENDPRINT()
		DoDummyPrint()
		SUBMESSAGE = "Results.SendToPrinter"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Form_UnloadHandler(sender As Object, e As EventArgs) Handles Me.Closed
		Form_Unload()
	End Sub
	''' <summary>
	''' Restores the ReadTags window's settings and the shared globals saved in Form_Load, then
	''' WriteTheFile saves the option file with these restored values.
	''' </summary>
	Private Sub Form_Unload()
		If ERRORTRAP Then On Error Resume Next
		ReadTags.FormPaperSize = OPaperSize
		MyPaperSize = OPaperSize
		ReadTags.FormOrientation = OOrientation
		MyOrientation = OOrientation
		ReadTags.FormLinesPerPage = OLinesPerPage
		LinesPerPage = OLinesPerPage
		ReadTags.FormDefaultFont = ODefaultFont
		MyDefaultFont = ODefaultFont
		ReadTags.FormFontSize = OLocalFontSize
		LocalFontSize = OLocalFontSize
		For Each OneWin As Window In System.Windows.Application.Current.Windows
			If OneWin.Name = "WPFPrinterChoices" Then OneWin.Close()
		Next
		WriteTheFile()
		' Leaves the printer flag off for the next window.
		Check2_Checked = False
		If CallFromReadTags Then ALLOWDISPLAYEDIT = True
		SUBMESSAGE = "Results.Form_Unload"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Stores the Form* settings as current, then into the P or L set chosen by FormOrientation,
	''' and ticks the matching radio. That tick then decides between the landscape and portrait set
	''' of the kind whose option is on: Option4 for results, Option3 for winners, else categories.
	''' The file is then saved.
	''' </summary>
	Public Sub SaveTagReaderOptions()
		If ERRORTRAP Then On Error Resume Next
		MyPaperSize = FormPaperSize
		MyOrientation = FormOrientation
		LinesPerPage = FormLinesPerPage
		MyDefaultFont = FormDefaultFont
		LocalFontSize = FormFontSize
		If FormOrientation = "Portrait" Then
			PPaperSize = FormPaperSize
			POrientation = FormOrientation
			PLinesPerPage = FormLinesPerPage
			PDefaultFont = FormDefaultFont
			PFontSize = FormFontSize
			Option1.IsChecked = True
		Else
			LPaperSize = FormPaperSize
			LOrientation = FormOrientation
			LLinesPerPage = FormLinesPerPage
			LDefaultFont = FormDefaultFont
			LFontSize = FormFontSize
			Option2.IsChecked = True
		End If
		If Option4.IsChecked = True Then
			If Option2.IsChecked = True Then
				RPaperSize = FormPaperSize
				RLinesPerPage = FormLinesPerPage
				RDefaultFont = FormDefaultFont
				RFontSize = FormFontSize
			Else
				RPPaperSize = FormPaperSize
				RPLinesPerPage = FormLinesPerPage
				RPDefaultFont = FormDefaultFont
				RPFontSize = FormFontSize
			End If
		ElseIf Option3.IsChecked = True Then
			If Option2.IsChecked = True Then
				WPaperSize = FormPaperSize
				WLinesPerPage = FormLinesPerPage
				WDefaultFont = FormDefaultFont
				WFontSize = FormFontSize
			Else
				WPPaperSize = FormPaperSize
				WPLinesPerPage = FormLinesPerPage
				WPDefaultFont = FormDefaultFont
				WPFontSize = FormFontSize
			End If
		Else
			If Option2.IsChecked = True Then
				CPaperSize = FormPaperSize
				CLinesPerPage = FormLinesPerPage
				CDefaultFont = FormDefaultFont
				CFontSize = FormFontSize
			Else
				CPPaperSize = FormPaperSize
				CPLinesPerPage = FormLinesPerPage
				CPDefaultFont = FormDefaultFont
				CPFontSize = FormFontSize
			End If
		End If
		WriteTheFile()
		SUBMESSAGE = "Results.SaveTagReaderOptions"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Writes ten lines in the order LoadResultsPrintOptions reads them: current settings with
	''' LineMaxLength; the P and L sets; the landscape sets for results, winners and categories;
	''' their portrait sets; and the three kind orientations.
	''' </summary>
	Private Sub WriteTheFile()
		If ERRORTRAP Then On Error Resume Next
		Dim WriteFileNumber As Integer = FreeFile()
		FileOpen(WriteFileNumber, PARENTPATH & "\Results_Printing_Options.txt", OpenMode.Output)
		WRITE_LINE = MyPaperSize & vbTab _
		& MyOrientation & vbTab _
		& LinesPerPage & vbTab _
		& MyDefaultFont & vbTab _
		& LocalFontSize & vbTab _
		& LineMaxLength
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		WRITE_LINE = PPaperSize & vbTab _
		& POrientation & vbTab _
		& PLinesPerPage & vbTab _
		& PDefaultFont & vbTab _
		& PFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		WRITE_LINE = LPaperSize & vbTab _
		& LOrientation & vbTab _
		& LLinesPerPage & vbTab _
		& LDefaultFont & vbTab _
		& LFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		WRITE_LINE = RPaperSize & vbTab _
		& RLinesPerPage & vbTab _
		& RDefaultFont & vbTab _
		& RFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)

		WRITE_LINE = WPaperSize & vbTab _
		& WLinesPerPage & vbTab _
		& WDefaultFont & vbTab _
		& WFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)

		WRITE_LINE = CPaperSize & vbTab _
		& CLinesPerPage & vbTab _
		& CDefaultFont & vbTab _
		& CFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)

		WRITE_LINE = RPPaperSize & vbTab _
		& RPLinesPerPage & vbTab _
		& RPDefaultFont & vbTab _
		& RPFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)

		WRITE_LINE = WPPaperSize & vbTab _
		& WPLinesPerPage & vbTab _
		& WPDefaultFont & vbTab _
		& WPFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		WRITE_LINE = CPPaperSize & vbTab _
		& CPLinesPerPage & vbTab _
		& CPDefaultFont & vbTab _
		& CPFontSize
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		WRITE_LINE = ROrientation & vbTab _
		& WOrientation & vbTab _
		& COrientation
		Print(WriteFileNumber, WRITE_LINE & vbCrLf)
		FileClose(WriteFileNumber)
		SUBMESSAGE = "Results.WriteTheFile"
		If Err.Number Then ADDtoLOG()
	End Sub

	Public Sub LoadPrinterChoices()
	End Sub
	''' <summary>
	''' Sets defaults first, so a missing or short file keeps them for the lines it lacks.
	''' </summary>
	Private Sub LoadResultsPrintOptions()
		If ERRORTRAP Then On Error Resume Next
		KILLNOFILEMESSAGE = True
		FILEOPENED = False
		READFILENUMBER = FreeFile()
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\Results_Printing_Options.txt") Then FILEOPENED = True
		If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\Results_Printing_Options.txt", OpenMode.Input)
		KILLNOFILEMESSAGE = False
		MyPaperSize = "A4"
		MyOrientation = "Landscape"
		LinesPerPage = "40"
		MyDefaultFont = "Times New Roman"
		LocalFontSize = "10"
		LineMaxLength = 100
		PPaperSize = "A4"
		POrientation = "Landscape"
		PLinesPerPage = "40"
		PDefaultFont = "Lucida Console"
		PFontSize = "10"
		RPaperSize = "A4"
		RLinesPerPage = "40"
		RDefaultFont = "Lucida Console"
		RFontSize = "10"
		WPaperSize = "A4"
		WLinesPerPage = "40"
		WDefaultFont = "Lucida Console"
		WFontSize = "10"
		CPaperSize = "A4"
		CLinesPerPage = "40"
		CDefaultFont = "Lucida Console"
		CFontSize = "10"
		RPPaperSize = "A4"
		RPLinesPerPage = "64"
		RPDefaultFont = "Lucida Console"
		RPFontSize = "10"
		WPPaperSize = "A4"
		WPLinesPerPage = "64"
		WPDefaultFont = "Lucida Console"
		WPFontSize = "10"
		CPPaperSize = "A4"
		CPLinesPerPage = "64"
		CPDefaultFont = "Lucida Console"
		CPFontSize = "10"
		ROrientation = "Landscape"
		WOrientation = "Portrait"
		COrientation = "Portrait"
		If FILEOPENED Then
			' Each TabDelimitedText call moves the next tab field of CURRENT_LINE into
			' STRIPPEDSTRING, so the order of calls is the field order.
			CURRENT_LINE = LineInput(READFILENUMBER)
			TabDelimitedText()
			MyPaperSize = STRIPPEDSTRING
			TabDelimitedText()
			MyOrientation = STRIPPEDSTRING
			TabDelimitedText()
			LinesPerPage = STRIPPEDSTRING
			TabDelimitedText()
			MyDefaultFont = STRIPPEDSTRING
			TabDelimitedText()
			LocalFontSize = STRIPPEDSTRING
			TabDelimitedText()
			' An empty sixth field keeps the default of 100.
			If STRIPPEDSTRING <> "" Then LineMaxLength = Val(STRIPPEDSTRING)
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				PPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				POrientation = STRIPPEDSTRING
				TabDelimitedText()
				PLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				PDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				PFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				LPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				LOrientation = STRIPPEDSTRING
				TabDelimitedText()
				LLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				LDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				LFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				RPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				RLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				RDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				RFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				WPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				WLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				WDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				WFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				CPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				CLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				CDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				CFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				RPPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				RPLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				RPDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				RPFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				WPPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				WPLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				WPDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				WPFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				CPPaperSize = STRIPPEDSTRING
				TabDelimitedText()
				CPLinesPerPage = STRIPPEDSTRING
				TabDelimitedText()
				CPDefaultFont = STRIPPEDSTRING
				TabDelimitedText()
				CPFontSize = STRIPPEDSTRING
			End If
			If Not EOF(READFILENUMBER) Then
				CURRENT_LINE = LineInput(READFILENUMBER)
				TabDelimitedText()
				ROrientation = STRIPPEDSTRING
				TabDelimitedText()
				WOrientation = STRIPPEDSTRING
				TabDelimitedText()
				COrientation = STRIPPEDSTRING
			End If
			FileClose(READFILENUMBER)
		End If
		READFILENUMBER = FreeFile()
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\WPF_Print_Options.txt") Then
			FileOpen(READFILENUMBER, PARENTPATH & "\WPF_Print_Options.txt", OpenMode.Input)
			CURRENT_LINE = LineInput(READFILENUMBER)
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			RLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			WLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			CLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			RPLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			WPLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			CPLinesPerPage = CURRENT_LINE
			CURRENT_LINE = LineInput(READFILENUMBER)
			StripToTab()
			MyMargin = CURRENT_LINE
			FileClose(READFILENUMBER)
		End If
		' Only while loading is the kind reset to all results and the Form* settings filled from
		' the results landscape set; LandscapePortrait then applies the set for ResultsType.
		If FormJustLoaded = False Then
			FormOrientation = ROrientation
			FormPaperSize = RPaperSize
			FormLinesPerPage = RLinesPerPage
			FormDefaultFont = RDefaultFont
			FormFontSize = RFontSize
			CurrentPrintOrientation = ROrientation
			ResultsType = "Results"
		End If
		LandscapePortrait()
		SUBMESSAGE = "Results.LoadResultsPrintOptions"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Rereads the option files and reapplies them, so settings changed elsewhere take effect.
	''' </summary>
	Public Sub ReturnFromPrinterSettings()
		LoadResultsPrintOptions()
	End Sub
	Public Sub MnuAllResults_ClickHandler() Handles MnuAllResults.Click
		MnuAllResults_Click()
	End Sub
	''' <summary>
	''' Makes all results the active kind: it sets the shared display flags, the caption and a
	''' default orientation, applies the settings through LandscapePortrait, and unticks the other
	''' kinds.
	''' </summary>
	Public Sub MnuAllResults_Click()
		If ERRORTRAP Then On Error Resume Next
		MnuAllResults.IsChecked = True
		mnuAllResults_Checked = True
		PRINT_DISPLAY_all = "true"
		PRINT_DISPLAY_Sect = "false"
		If Check2.IsChecked Then
			Command1Content.Text = "PRINT RESULTS"
		Else
			Command1Content.Text = "PRINT"
		End If
		If ROrientation = "" Then ROrientation = "Landscape"
		PrinterMessage = "A Printer is set to Portrait orientation. Landscape is best for overall results."
		ResultsType = "Results"
		LandscapePortrait()
		MnuWinners.IsChecked = False
		mnuWinners_Checked = False
		MnuCatResults.IsChecked = False
		SUBMESSAGE = "Results.MnuAllResults_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub MnuHideUnscored_ClickHandler() Handles MnuHideUnscored.Click
		MnuHideUnscored_Click()
	End Sub
	''' <summary>
	''' Mirrors the tick into the global flag and into the saved PRINT_OptHide as "true" or "false".
	''' </summary>
	Private Sub MnuHideUnscored_Click()
		If ERRORTRAP Then On Error Resume Next
		If MnuHideUnscored.IsChecked = True Then
			mnuHideUnscored_Checked = True
			PRINT_OptHide = "true"
		Else
			mnuHideUnscored_Checked = False
			PRINT_OptHide = "false"
		End If
		SUBMESSAGE = "Results.mnuHideUnscored_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub MnuPrinters_ClickHandler() Handles MnuPrinters.Click
		MnuPrinters_Click()
	End Sub
	''' <summary>
	''' Opens a fresh printer choices window with this window as CallingForm, closing any open one
	''' first.
	''' </summary>
	Private Sub MnuPrinters_Click()
		For Each OneWin As Window In System.Windows.Application.Current.Windows
			If OneWin.Name = "WPFPrinterChoices" Then OneWin.Close()
		Next
		Dim WPFPrinterChoices1 As New PrinterChoices
		WPFPrinterChoices1.CallingForm = Me
		WPFPrinterChoices1.Show()
	End Sub

	Public Sub MnuWinners_ClickHandler() Handles MnuWinners.Click
		MnuWinners_Click()
	End Sub
	''' <summary>
	''' Section winners need categories. Categories.txt is counted up to its first blank line, and
	''' fewer than two lines, or no file, shows a message and changes nothing; a single line "M"
	''' counts 1 and is refused.
	''' </summary>
	Public Sub MnuWinners_Click()
		If ERRORTRAP Then On Error Resume Next
		KILLNOFILEMESSAGE = True
		FILEOPENED = False
		READFILENUMBER = FreeFile()
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\Categories.txt") Then FILEOPENED = True
		If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\Categories.txt", OpenMode.Input)
		KILLNOFILEMESSAGE = False
		If FILEOPENED Then
			I = 0
			Do Until EOF(READFILENUMBER)
				CURRENT_LINE = LineInput(READFILENUMBER)
				If CURRENT_LINE = "" Then Exit Do
				I += 1
			Loop
			FileClose(READFILENUMBER)
			If I < 2 Then
				MESSAGEACTIVE = True
				MsgBox("Can't have section winners because there are no categories.")
				Exit Sub
			End If
		Else
			MESSAGEACTIVE = True
			MsgBox("Can't have section winners because there are no categories.")
			Exit Sub
		End If

		MnuWinners.IsChecked = True
		mnuWinners_Checked = True
		PRINT_DISPLAY_Sect = "true"
		PRINT_DISPLAY_all = "false"
		If Check2.IsChecked Then
			Command1Content.Text = "PRINT WINNERS"
		Else
			Command1Content.Text = "PRINT"
		End If
		' With no saved winners orientation, the current radio decides.
		If WOrientation = "" Then
			WOrientation = "Portrait"
			If Option2.IsChecked Then WOrientation = "Landscape"
		End If
		PrinterMessage = "A Printer is set to Landscape orientation. Portrait is possibly better for Winners results."
		ResultsType = "Winners"
		LandscapePortrait()
		MnuAllResults.IsChecked = False
		mnuAllResults_Checked = False
		MnuCatResults.IsChecked = False
		SUBMESSAGE = "Results.MnuWinners_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub MnuCatResults_ClickHandler() Handles MnuCatResults.Click
		MnuCatResults_Click()
	End Sub
	''' <summary>
	''' Toggles the categories tick, and turning it on unticks the other two kinds. ResultsType
	''' becomes "Categories", and LandscapePortrait applies its settings.
	''' </summary>
	Private Sub MnuCatResults_Click()
		If ERRORTRAP Then On Error Resume Next
		If MnuCatResults.IsChecked = False Then
			MnuCatResults.IsChecked = True
			If Check2.IsChecked Then
				Command1Content.Text = "PRINT CATEGORIES"
			Else
				Command1Content.Text = "PRINT"
			End If
		Else
			MnuCatResults.IsChecked = False
			Command1Content.Text = "PRINT"
		End If
		If MnuCatResults.IsChecked = True Then
			MnuAllResults.IsChecked = False
			mnuAllResults_Checked = False
			MnuWinners.IsChecked = False
			mnuWinners_Checked = False
		End If
		PrinterMessage = "A Printer is set to Landscape orientation. Portrait is possibly better for Category results."
		ResultsType = "Categories"
		LandscapePortrait()
		SUBMESSAGE = "Results.MnuCatResults_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Public Sub MnuFinishTime_ClickHandler() Handles MnuFinishTime.Click
		MnuFinishTime_Click()
	End Sub
	Public Sub MnuFinishTime_Click()
		If ERRORTRAP Then On Error Resume Next
		If MnuFinishTime.IsChecked = True Then
			mnuFinishTime_Checked = True
			PRINT_InclFin = "true"
		Else
			mnuFinishTime_Checked = False
			PRINT_InclFin = "false"
		End If
		SUBMESSAGE = "Results.nuFinishTime_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Public Sub MnuGROSS_ClickHandler() Handles MnuGROSS.Click
		MnuGROSS_Click()
	End Sub
	Public Sub MnuGROSS_Click()
		If ERRORTRAP Then On Error Resume Next
		If MnuGROSS.IsChecked = True Then
			mnuGROSS_Checked = True
			PRINT_InclGr = "true"
		Else
			mnuGROSS_Checked = False
			PRINT_InclGr = "false"
		End If
		SUBMESSAGE = "Results.MnuGROSS_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Public Sub MnuNAMES_ClickHandler() Handles MnuNAMES.Click
		MnuNAMES_Click()
	End Sub
	''' <summary>
	''' Names stay ticked only when AreNamesAvailable finds names in TagNums.txt; otherwise the tick
	''' and the saved PRINT_InclName are turned off.
	''' </summary>
	Public Sub MnuNAMES_Click()
		If ERRORTRAP Then On Error Resume Next
		If MnuNAMES.IsChecked = True Then
			mnuNAMES_Checked = True
			PRINT_InclName = "true"
			AreNamesAvailable()
			If NamesFound Then
			Else
				MnuNAMES.IsChecked = False
				mnuNAMES_Checked = False
				PRINT_InclName = "false"
			End If
		Else
			mnuNAMES_Checked = False
			PRINT_InclName = "false"
		End If
		SUBMESSAGE = "Results.MnuNAMES_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Option1_ClickHandler() Handles Option1.Click
		Option1_Click()
	End Sub
	''' <summary>
	''' ResultsType briefly holds the word "Portrait". It is stored as the orientation of the kind
	''' whose option is on (Option4 results, Option3 winners, else categories). ResultsType then
	''' becomes that kind, and LandscapePortrait applies its portrait set.
	''' </summary>
	Private Sub Option1_Click()
		If ERRORTRAP Then On Error Resume Next
		ResultsType = "Portrait"
		If Option4.IsChecked = True Then
			ROrientation = ResultsType
			ResultsType = "Results"
		ElseIf Option3.IsChecked = True Then
			WOrientation = ResultsType
			ResultsType = "Winners"
		Else
			COrientation = ResultsType
			ResultsType = "Categories"
		End If
		CurrentPrintOrientation = "Portrait"
		LandscapePortrait()
		SUBMESSAGE = "Results.Option1_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Option2_ClickHandler() Handles Option2.Click
		' Ignored until Form_Load has finished and while selections are made by code.
		If FormJustLoaded = True And DoingFormLoad = False Then
			Option2_Click()
		End If
	End Sub
	Private Sub Option2_Click()
		If ERRORTRAP Then On Error Resume Next
		If DoingFormLoad = True Then Exit Sub
		ResultsType = "Landscape"
		If Option4.IsChecked = True Then
			ROrientation = ResultsType
			ResultsType = "Results"
		ElseIf Option3.IsChecked = True Then
			WOrientation = ResultsType
			ResultsType = "Winners"
		Else
			COrientation = ResultsType
			ResultsType = "Categories"
		End If
		CurrentPrintOrientation = "Landscape"
		LandscapePortrait()
		SUBMESSAGE = "Results.Option2_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Option3_ClickHandler() Handles Option3.Click
		Option3_Click()
	End Sub
	''' <summary>
	''' Highlights the winners option, fills the Form* settings from the winners set matching
	''' WOrientation and ticks the matching radio; MnuWinners_Click then makes winners the kind and
	''' applies the set.
	''' </summary>
	Private Sub Option3_Click()
		If ERRORTRAP Then On Error Resume Next
		Option4Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Option3Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
		Option5Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		If WOrientation = "Landscape" Then
			FormPaperSize = WPaperSize
			FormOrientation = "Landscape"
			FormLinesPerPage = WLinesPerPage
			FormDefaultFont = WDefaultFont
			FormFontSize = WFontSize
			Option2.IsChecked = True
		Else
			FormPaperSize = WPPaperSize
			FormOrientation = "Portrait"
			FormLinesPerPage = WPLinesPerPage
			FormDefaultFont = WPDefaultFont
			FormFontSize = WPFontSize
			Option1.IsChecked = True
		End If
		CurrentPrintJob = "Winners"
		CurrentPrintOrientation = FormOrientation
		MnuWinners_Click()
		SUBMESSAGE = "Results.Option3_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Option4_ClickHandler() Handles Option4.Click
		Option4_Click()
	End Sub
	''' <summary>
	''' Works as Option3_Click does, for all results, using ROrientation and the R or RP set.
	''' </summary>
	Private Sub Option4_Click()
		If ERRORTRAP Then On Error Resume Next
		Option4Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
		Option3Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Option5Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		If ROrientation = "Landscape" Then
			FormPaperSize = RPaperSize
			FormOrientation = "Landscape"
			FormLinesPerPage = RLinesPerPage
			FormDefaultFont = RDefaultFont
			FormFontSize = RFontSize
		Else
			FormPaperSize = RPPaperSize
			FormOrientation = "Portrait"
			FormLinesPerPage = RPLinesPerPage
			FormDefaultFont = RPDefaultFont
			FormFontSize = RPFontSize
			Option1.IsChecked = True
		End If
		CurrentPrintJob = "Results"
		CurrentPrintOrientation = FormOrientation
		MnuAllResults_Click()
		SUBMESSAGE = "Results.Option4_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub Option5_ClickHandler() Handles Option5.Click
		Option5_Click()
	End Sub
	''' <summary>
	''' Works as Option3_Click does, for categories, using COrientation and the C or CP set.
	''' </summary>
	Private Sub Option5_Click()
		If ERRORTRAP Then On Error Resume Next
		Option4Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Option3Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
		Option5Back.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
		If COrientation = "Landscape" Then
			FormPaperSize = CPaperSize
			FormOrientation = "Landscape"
			FormLinesPerPage = CLinesPerPage
			FormDefaultFont = CDefaultFont
			FormFontSize = CFontSize
			Option2.IsChecked = True
		Else
			FormPaperSize = CPPaperSize
			FormOrientation = "Portrait"
			FormLinesPerPage = CPLinesPerPage
			FormDefaultFont = CPDefaultFont
			FormFontSize = CPFontSize
			Option1.IsChecked = True
		End If
		CurrentPrintJob = "Categories"
		CurrentPrintOrientation = FormOrientation
		MnuCatResults_Click()
		SUBMESSAGE = "Results.Option5_Click"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Hides the DONE label, stops the timer and restores its 200 ms interval.
	''' </summary>
	Private Sub Timer1_Timer()
		Label1.Visibility = Windows.Visibility.Hidden
		Timer1.IsEnabled = False
		Timer1.Interval = TimeSpan.FromMilliseconds(200)
	End Sub
	''' <summary>
	''' Scores a criterion course. For each punch it averages the seconds after PUNCHREFERENCETIME
	''' over the tag files that recorded it. Each team's seconds early at every punch are then
	''' summed into "Net Seconds Early". The course is SelectedCourse, as PrintThisCourse set it.
	''' </summary>
	Public Sub CriterionScore()
		If ERRORTRAP Then On Error Resume Next
		Dim last As Long
		Dim MyI As Integer, MyJ As Integer
		Dim Temp As String, FileOnly As String
		Dim MyA() As Long
		Dim MyB() As Integer
		DIRNAME = SelectedCourse
		' DoesDirectoryExist checks the folder named by DIRNAME and sets DIREXISTS.
		DoesDirectoryExist()
		If DIREXISTS = False Then Exit Sub
		ReDim tagList(0)
		Dim foldername As String = Dir(PARENTPATH & "\", FileAttribute.Directory)
		Dim files As Array = System.IO.Directory.GetFiles(PARENTPATH & "\" & DIRNAME)
		For Each sFilename As String In files
			MyI = InStrRev(sFilename, "\")
			FileOnly = Right(sFilename, Len(sFilename) - MyI)
			' Every file in the course folder whose name contains "__" is taken as a tag file and
			' read into tagList.
			If InStr(1, FileOnly, "__", CompareMethod.Text) Then
				CriterionFile = FileOnly
				Call AddTagToCriterion()
			End If
			FileOnly = ""
		Next
		ReDim PunchAverage(UBound(PunchList))
		For I = 1 To UBound(PunchList)
			PunchAverage(I) = 0
			MyJ = 0
			For J = 1 To UBound(tagList)
				CURRENT_LINE = tagList(J)
				GetTabDelimitedText()
				For K = 1 To I
					Strip1Tab()
				Next
				If BYTE0 <> "" Then
					' Seconds from the reference time: 10:00:00 to 10:05:30 gives 330.
					TIMELEFT = DateDiff("s", PUNCHREFERENCETIME, CDate(BYTE0))
					PunchAverage(I) += TIMELEFT
					MyJ += 1
				End If
			Next
			' The sum is divided by the number of files that had this punch, not by all files.
			PunchAverage(I) = PunchAverage(I) / MyJ
		Next
		ReDim CriterionResults(0)
		ReDim MyA(UBound(tagList))
		ReDim MyB(UBound(tagList))
		For J = 1 To UBound(tagList)
			CURRENT_LINE = tagList(J)
			GetTabDelimitedText()
			NEWLINE = BYTE0 & vbTab
			last = 0
			For K = 1 To UBound(PunchAverage)
				' Average time is the reference plus the average seconds, e.g. 10:00:00 + 330 s =
				' 10:05:30.
				AverageTime = DateAdd(DateInterval.Second, PunchAverage(K), PUNCHREFERENCETIME)
				Strip1Tab()
				If BYTE0 = "" Then
					TIMELEFT = 0
				Else
					' Positive means earlier than average: punching at 10:05:00 against 10:05:30
					' gives 30. A missing punch counts 0.
					TIMELEFT = DateDiff("s", CDate(BYTE0), AverageTime)
				End If
				last += TIMELEFT
				NEWLINE = NEWLINE & TIMELEFT & vbTab
			Next
			NEWLINE = NEWLINE & "Net Seconds Early =" _
				& Right("        " & last, 8)
			' MyA keeps each total and MyB its row; the two are sorted together below.
			MyA(J) = last
			MyB(J) = J
			ReDim Preserve CriterionResults(UBound(CriterionResults) + 1)
			CriterionResults(UBound(CriterionResults)) = NEWLINE
		Next
		' Bubble sort, largest total first, moving MyB along with MyA: totals 30, 90 and -10 leave
		' MyB as 2, 1, 3, so the earliest team prints first.
		For J = 1 To UBound(CriterionResults)
			For I = 2 To UBound(CriterionResults)
				If MyA(I - 1) < MyA(I) Then
					Temp = MyA(I).ToString
					MyA(I) = MyA(I - 1)
					MyA(I - 1) = CLng(Temp)
					Temp = MyB(I).ToString
					MyB(I) = MyB(I - 1)
					MyB(I - 1) = CInt(Val(Temp))
				End If
			Next
		Next
		Dim PunchString As String = ""
		For counter As Integer = 1 To UBound(PunchList)
			PunchString = PunchString & PunchList(counter) & vbTab
		Next
		HeaderLine1 = vbTab & DIRNAME & " Results." & vbTab & "Numbers are seconds earlier than average at each Punch. Negative means late."
		HeaderLine2 = vbTab & "Punch number = " & vbTab & PunchString
		WRITEFILENUMBER = FreeFile()
		FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & DIRNAME & "\Criterion Results.txt", OpenMode.Output)
		ReDim WRITEFILE(0)
		' The file gets the title, a blank line, the punch heading, a blank line and the ranked
		' rows; WRITEFILE gets the title, one blank line and the rows.
		LINECONTENTS = HeaderLine1
		Call Print2WriteFile()
		Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
		Print(WRITEFILENUMBER, vbCrLf)
		LINECONTENTS = HeaderLine2
		Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
		LINECONTENTS = ""
		Call Print2WriteFile()
		Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
		For I = 1 To UBound(CriterionResults)
			LINECONTENTS = CriterionResults(MyB(I))
			Call Print2WriteFile()
			Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
		Next
		FileClose(WRITEFILENUMBER)
		LineCount = 0
		PageCount = 0
		PrintfileName = "CRITERION"
		' SendToPrinter prints the file just written; Check2 is not consulted on this path.
		SendToPrinter()
		LineCount = 0
		PageCount = 0
		PrintfileName = "CRITERION"
		SUBMESSAGE = "Results.CriterionScore"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Adds one tagList entry for CriterionFile. The file's first three lines are skipped, and the
	''' lines up to one containing "END:" are kept in SCOREFILE. Then, for each punch in PunchList,
	''' the second field of the first line whose first field is that punch is appended, each
	''' followed by a tab.
	''' </summary>
	Private Sub AddTagToCriterion()
		If ERRORTRAP Then On Error Resume Next
		Dim thisPunch As String
		If CriterionFile = "" Then Exit Sub
		THISFILENAME = PARENTPATH & "\" & DIRNAME & "/" & CriterionFile
		If My.Computer.FileSystem.FileExists(THISFILENAME) = False Then Exit Sub
		' The entry is added before reading, so with no punches it stays blank.
		ReDim Preserve tagList(UBound(tagList) + 1)
		Dim ScoreFileNumber As Integer = FreeFile()
		FileOpen(ScoreFileNumber, THISFILENAME, OpenMode.Input)
		ReDim SCOREFILE(0)
		CURRENT_LINE = LineInput(ScoreFileNumber)
		CURRENT_LINE = LineInput(ScoreFileNumber)
		CURRENT_LINE = LineInput(ScoreFileNumber)
		I = 1
		Do Until EOF(ScoreFileNumber)
			CURRENT_LINE = LineInput(ScoreFileNumber)
			If InStr(1, CURRENT_LINE, "END:", CompareMethod.Text) <> 0 Then Exit Do
			TabDelimitedText()
			ReDim Preserve SCOREFILE(UBound(SCOREFILE) + 1)
			SCOREFILE(I) = CURRENT_LINE
			I += 1
		Loop
		FileClose(ScoreFileNumber)
		If UBound(PunchList) = 0 Then Exit Sub
		tagList(UBound(tagList)) = CriterionFile & vbTab
		For PunchIndex As Integer = 1 To UBound(PunchList)
			thisPunch = PunchList(PunchIndex)
			For LineIndex As Integer = 1 To UBound(SCOREFILE)
				CURRENT_LINE = SCOREFILE(LineIndex)
				GetTabDelimitedText()
				If BYTE0 = thisPunch Then
					Strip1Tab()
					GetTabDelimitedText()
					tagList(UBound(tagList)) = tagList(UBound(tagList)) & BYTE0
					Exit For
				End If
			Next
			tagList(UBound(tagList)) = tagList(UBound(tagList)) & vbTab
		Next
		SUBMESSAGE = "Results.AddTagToCriterion"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Resets the page counters and sets the category column headings: place, team, gross and
	''' penalty when the menu is ticked, score, then one column per category from CatString.
	''' </summary>
	Private Sub PrintCatFile()
		If ERRORTRAP Then On Error Resume Next
		LineCount = 0
		PageCount = 0
		ExtraLines = 3
		Dim PageTotal As Integer = Math.Ceiling((UBound(WRITEFILE) + 1) / (Val(LinesPerPage) - ExtraLines)) ' The count from 0 has to be corrected to a count from 1.
		TotalPages = Int(PageTotal * -1) * -1
		HeaderLine1 = vbTab & DIRNAME & " Results." & vbTab & vbTab & "PAGE " & Str(PageCount + 1) & " of " & Str(TotalPages)
		' THIS CORRECTS LINES-COUNT FOR 1 ROW OF HEADERS.
		' LAST CORRECTION IS TO ALLOW PageCount TO START WITH 1 FOR FIRST PAGE. BUT NOT REALLY NEEDED.
		If MnuGROSS.IsChecked = False Then
			HeaderLine2 = "Place" & vbTab & "Team #" & vbTab & "Score" & CatString
		Else
			HeaderLine2 = "Place" & vbTab & "Team #" & vbTab & "Gross" & vbTab & "Penalty" & vbTab & "Score" & CatString
		End If
		SUBMESSAGE = "Results.PrintCatFile"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Lists the teams of the course in DIRNAME that have no scored tag file. Team lines of
	''' TagNums.txt are read, and their fourth field is matched by looking for a space and that
	''' value in DIRNAME, so "3" matches "Course 3"; a blank value counts as "0". An entry is the
	''' second field padded with underscores to seven characters, a space, then the first field:
	''' "42" and "1234" give "42_____ 1234".
	''' </summary>
	Public Sub UnscoredTeams()
		If ERRORTRAP Then On Error Resume Next
		Dim FileName As String = PARENTPATH & "\TagNums.txt"
		Dim CatLine As String
		Dim MyList As String = ""
		ReDim UNSCOREDTAGS(0)
		Dim LineString As String
		Dim I As Integer
		If My.Computer.FileSystem.FileExists(FileName) = False Then Exit Sub
		Dim ReadFileNumber As Integer = FreeFile()
		Dim FullTag As String, CatString As String, TeamString As String, NewTag As String
		Dim LoopControl As Integer, KeepFileName As String
		LineString = ""
		FileOpen(ReadFileNumber, FileName, OpenMode.Input)
		Do Until EOF(ReadFileNumber)
			CatLine = LineInput(ReadFileNumber)
			CURRENT_LINE = CatLine
			If Strings.Left(CURRENT_LINE, 1) = " " Then
				GetDelimitedText()
				TeamString = BYTE0
				Strip1Tab()
				MyList = BYTE0
				Strip1Tab()
				Strip1Tab()
				CatString = BYTE0
				If BYTE0 = "" Then CatString = "0"
				If MyList <> "" And InStr(1, DIRNAME, " " & CatString, CompareMethod.Text) <> 0 And CatString <> "" Then
					' A course value starting with "CHAIN" gets one entry per part. The COMBOLINKS
					' line whose first field matches lists the parts up to a blank or "=" field,
					' and each part is added as "(part)" after the tag.
					If UCase(Strings.Left(CatString, 5)) = "CHAIN" Then
						For I = 1 To UBound(COMBOLINKS)
							CURRENT_LINE = COMBOLINKS(I)
							Strip1Tab()
							If BYTE0 = CatString Then
								Do
									Strip1Tab()
									If BYTE0 = "" Or Strings.Left(BYTE0, 1) = "=" Then Exit Do
									NewTag = Strings.Left(MyList & "_________", 7) & " " & TeamString & "(" & BYTE0 & ")"
									ReDim Preserve UNSCOREDTAGS(UBound(UNSCOREDTAGS) + 1)
									UNSCOREDTAGS(UBound(UNSCOREDTAGS)) = NewTag
									LineString = LineString & NewTag & vbCrLf
								Loop
							End If
						Next
					Else
						NewTag = Strings.Left(MyList & "_________", 7) & " " & TeamString
						ReDim Preserve UNSCOREDTAGS(UBound(UNSCOREDTAGS) + 1)
						UNSCOREDTAGS(UBound(UNSCOREDTAGS)) = NewTag
						LineString = LineString & NewTag & vbCrLf
					End If
				End If
			End If
		Loop
		FileClose(ReadFileNumber)
		' DIRNAME is switched to ScoredTags to check that folder exists; callers must restore it.
		DIRNAME = "ScoredTags"
		DoesDirectoryExist()
		If DIREXISTS = False Then
			Exit Sub
		End If
		' 1010.2 ADDED CHAIN FOR FUTURE.
		For I = UBound(UNSCOREDTAGS) To 1 Step -1
			NewTag = UNSCOREDTAGS(I)
			FullTag = Strings.Left(NewTag, 7) & Right(NewTag, Len(NewTag) - 8) & ".txt"
			NewTag = NewTag & ".txt"
			KeepFileName = NewTag
			If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & KeepFileName) Then
				For loopcontrol = I To UBound(UNSCOREDTAGS) - 1
					UNSCOREDTAGS(loopcontrol) = UNSCOREDTAGS(loopcontrol + 1)
				Next loopcontrol
				ReDim Preserve UNSCOREDTAGS(UBound(UNSCOREDTAGS) - 1)
			End If
			KeepFileName = FullTag
			If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & KeepFileName) Then
				For loopcontrol = I To UBound(UNSCOREDTAGS) - 1
					UNSCOREDTAGS(loopcontrol) = UNSCOREDTAGS(loopcontrol + 1)
				Next loopcontrol
				ReDim Preserve UNSCOREDTAGS(UBound(UNSCOREDTAGS) - 1)
			End If
		Next
		SUBMESSAGE = "Results.UnscoredTeams"
		If Err.Number Then ADDtoLOG()
	End Sub
	Private Sub TempPrint()
		ReDim Preserve TempWrite(UBound(TempWrite) + 1)
		TempWrite(UBound(TempWrite)) = tempLine
	End Sub
	Private Sub AreNamesAvailable()
		If ERRORTRAP Then On Error Resume Next
		NamesFound = False
		ReDim TagNamesFile(0)
		KILLNOFILEMESSAGE = True
		FILEOPENED = False
		READFILENUMBER = FreeFile()
		If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagNums.txt") Then FILEOPENED = True
		If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\TagNums.txt", OpenMode.Input)
		KILLNOFILEMESSAGE = False
		If FILEOPENED Then
			Do Until EOF(READFILENUMBER)
				CURRENT_LINE = LineInput(READFILENUMBER)
				ReDim Preserve TagNamesFile(UBound(TagNamesFile) + 1)
				TagNamesFile(UBound(TagNamesFile)) = CURRENT_LINE
			Loop
			FileClose(READFILENUMBER)
			TABPOS = 4 ' NAME GOES IN FIRST COLUMN BEYOND "Chk" column.
			For I = 4 To UBound(TagNamesFile) - 2
				CURRENT_LINE = TagNamesFile(I)
				Call TABCOUNT()
				If ExtractAlphaNumeric(CURRENT_LINE) <> "" Then
					NamesFound = True
					Exit For
				End If
			Next
			If NamesFound = False Then
				SPLASH(5000, "Defsound", "No names found in Tagnums.txt" & vbCrLf & vbCrLf & "To include names, go back to the TAGS to TEAMS Window," & vbCrLf & "Run AUTO Tags to Teams, and link to your spreadsheet text file " & vbCrLf _
					& "in the TeamData subdirectory. Make sure you Keep Existing Teams.")
			End If
		End If

		SUBMESSAGE = "Results.AreNamesAvailable"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Rebuilds the score summary of the TOTAL course in DIRNAME from its member courses. Each
	''' member's summary is read into SavingCourse and merged into HoldingCourse, adding matching
	''' names together when CombineNames is on. HoldingSort then ranks the result, and it is written
	''' as the TOTAL course's own summary.
	''' </summary>
	Public Sub UniteResults() ' Loops through unscored tags file to find items to write to new line
		Dim MyI As Integer
		If ERRORTRAP Then On Error Resume Next
		Static AnsiFileName As String = ""
		Dim CourseIndex As Integer, ListIndex As Integer, TagIndex As Integer
		Dim HoldIndex As Integer, SaveIndex As Integer, TagIdPos As Integer
		Dim SummaryFileNumber As Integer
		Dim FullFileName As String, DoThisFileName As String, DoThisTagNum As String
		Dim CourseFolder As String, CourseTail As String, LineIsNumber As String, TagPath As String
		Dim LookForThisTagname As String, FirstPart As String, SecondPart As String
		Dim NoDupes As Boolean
		Dim files As Array
		' With no TOTAL courses defined there is nothing to do.
		If UBound(UNITEDCOURSEMEMBERS) = 0 Then Exit Sub
		ReDim SavingCourse(0)
		ReDim HoldingCourse(0)
		ReDim UnitedCourseNames(0)
		ReDim TotalNames(0)
		Dim WriteFileName As String = ""
		' The TOTAL course folder is created when missing, so the summary can be written into it.
		DoesDirectoryExist()
		DUMMYLINE = PARENTPATH & "\" & DIRNAME
		If DIREXISTS = False Then My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
		For CourseIndex = 1 To UBound(UNITEDCOURSEMEMBERS)
			CURRENT_LINE = UNITEDCOURSEMEMBERS(CourseIndex)
			StripToComma()
			' Right(DIRNAME, Len - 7) drops "Course ". A member line "9,3,4" matches "Course 9",
			' names the output "Course  9 ScoreSummary.txt" and lists courses 3 and 4 as members.
			If BYTE0 = Right(DIRNAME, Len(DIRNAME) - 7) Then
				WriteFileName = "Course  " & BYTE0 & " ScoreSummary.txt"
				Do
					StripToComma()
					' The first empty field ends both the member list and the search through
					' UNITEDCOURSEMEMBERS.
					If BYTE0 = "" Then Exit For
					ReDim Preserve UnitedCourseNames(UBound(UnitedCourseNames) + 1)
					UnitedCourseNames(UBound(UnitedCourseNames)) = BYTE0
				Loop
			End If
		Next
		' A course not listed as TOTAL has no members and is left alone.
		If UBound(UnitedCourseNames) = 0 Then Exit Sub
		UnitedCourseName = Right(DIRNAME, Len(DIRNAME) - 7)
		CURRENT_LINE = DIRNAME
		StripToTab()
		' MyI is still 0 here, so BYTE2 is the first field less its first seven characters, the
		' course number.
		If InStr(BYTE0, "Course ", CompareMethod.Text) Then BYTE2 = Right(BYTE0, Len(BYTE0) - MyI - 7)
		' CombineNames comes from that course's CourseData line: it is on when the rest of the
		' line mentions CombineNames.
		For ListIndex = 1 To UBound(CourseData)
			BYTE1 = CourseData(ListIndex)
			CURRENT_LINE = CourseData(ListIndex)
			StripToTab()
			If BYTE2 = BYTE0 Then
				If InStr(CURRENT_LINE, "CombineNames", CompareMethod.Text) Then
					CombineNames = True
				Else
					CombineNames = False
				End If
			End If
		Next
		For CourseIndex = 1 To UBound(UnitedCourseNames)
			DIRNAME = UnitedCourseNames(CourseIndex)
			' A member may end with a tab and a CombineNames mark, which is cut off before the
			' member is used as a name.
			MyI = InStrRev(DIRNAME, vbTab, , CompareMethod.Text)
			If MyI Then
				If InStr(UCase(DIRNAME), "COMBINENAMES", CompareMethod.Text) Then
					DIRNAME = Strings.Left(DIRNAME, MyI - 1)
				End If
			End If
			files = System.IO.Directory.GetFiles(PARENTPATH)
			' A member with a backslash is a full course folder path, possibly of another event.
			' Its summary is named from the folder's last part with "Course " widened to "Course
			' ", and Categories.txt and TagNums.txt come from its parent folder. Otherwise member
			' "3" means PARENTPATH\Course 3\Course  3 ScoreSummary.txt.
			MyI = InStrRev(DIRNAME, "\", , CompareMethod.Text)
			If MyI Then
				CourseFolder = DIRNAME
				CourseTail = Right(DIRNAME, Len(DIRNAME) - MyI)
				AnsiFileName = CourseTail & " ScoreSummary.txt"
				FullFileName = Replace(AnsiFileName, "Course ", "Course  ", , 1, CompareMethod.Text)
				FullFileName = DIRNAME & "\" & FullFileName
				MyI = InStrRev(DIRNAME, "\", , CompareMethod.Text)
				DoThisFileName = Strings.Left(DIRNAME, MyI - 1)
			Else
				AnsiFileName = "Course  " & DIRNAME & " ScoreSummary.txt"
				FullFileName = PARENTPATH & "\Course " & DIRNAME & "\" & AnsiFileName
				CourseFolder = PARENTPATH & "\Course " & DIRNAME
				DoThisFileName = PARENTPATH
			End If
			Dim DirExists As Boolean
			DirExists = My.Computer.FileSystem.FileExists(FullFileName)
			If DirExists Then
				files = System.IO.Directory.GetFiles(CourseFolder)
				CatString = ""
				ReDim CategoryNames(0)
				ReDim CategoryFile(0)
				READFILENUMBER = FreeFile()
				If My.Computer.FileSystem.FileExists(DoThisFileName & "\Categories.txt") Then FILEOPENED = True
				If FILEOPENED Then FileOpen(READFILENUMBER, DoThisFileName & "\Categories.txt", OpenMode.Input)
				KILLNOFILEMESSAGE = False
				If FILEOPENED Then
					I = 1
					' Categories are read up to and including the first blank line.
					Do Until EOF(READFILENUMBER)
						CURRENT_LINE = LineInput(READFILENUMBER)
						ReDim Preserve CategoryFile(UBound(CategoryFile) + 1)
						CategoryFile(I) = CURRENT_LINE
						I += 1
						If CURRENT_LINE = "" Then Exit Do
					Loop
					FileClose(READFILENUMBER)
					If UBound(CategoryFile) > 0 Then
						For I = 1 To UBound(CategoryFile)
							CURRENT_LINE = CategoryFile(I)
							StripToComma()
							If InStr(1, BYTE0, "(", CompareMethod.Text) Then BYTE0 = ""
							CatString = CatString & vbTab & BYTE0
							ReDim Preserve CategoryNames(UBound(CategoryNames) + 1)
							CategoryNames(UBound(CategoryNames)) = BYTE0
						Next
					End If
				End If
				ReDim TagnumFile(0)
				KILLNOFILEMESSAGE = True
				FILEOPENED = False
				READFILENUMBER = FreeFile()
				If My.Computer.FileSystem.FileExists(DoThisFileName & "\TagNums.txt") Then FILEOPENED = True
				If FILEOPENED Then FileOpen(READFILENUMBER, DoThisFileName & "\TagNums.txt", OpenMode.Input)
				KILLNOFILEMESSAGE = False
				If FILEOPENED Then
					' Builds TagnumFile from the team lines: the tag ID, then each comma-separated
					' class ID replaced by its full Categories.txt line, so class "MV" with the
					' line "MV,M" gives "1234<tab>MV,M".
					Do Until EOF(READFILENUMBER)
						CURRENT_LINE = LineInput(READFILENUMBER)
						If Strings.Left(CURRENT_LINE, 1) = " " Then
							GetDelimitedText()
							BYTE2 = BYTE0
							GetDelimitedText()
							BYTE3 = BYTE0
							GetDelimitedText()
							BYTE5 = BYTE0 ' THE COMMA SEPARATED CAT IDs.
							BYTE6 = ""
							Do
								If BYTE5 = "" Then Exit Do
								MyI = InStr(BYTE5, ",", CompareMethod.Text)
								If MyI Then
									BYTE4 = Strings.Left(BYTE5, MyI - 1)
									BYTE5 = Right(BYTE5, Len(BYTE5) - MyI)
								Else
									BYTE4 = BYTE5
									BYTE5 = ""
								End If
								For ListIndex = 1 To UBound(CategoryFile)
									CURRENT_LINE = CategoryFile(ListIndex)
									StripToComma()
									If BYTE0 = BYTE4 Then
										BYTE6 = BYTE6 & CategoryFile(ListIndex) & ","
										' Once an ID is matched, Continue Do moves on to the next
										' ID.
										Continue Do
									End If
								Next
							Loop
							ReDim Preserve TagnumFile(UBound(TagnumFile) + 1)
							If BYTE6 <> "" Then
								BYTE6 = Strings.Left(BYTE6, Len(BYTE6) - 1)
								TagnumFile(UBound(TagnumFile)) = BYTE2 & vbTab & BYTE6
							Else
								TagnumFile(UBound(TagnumFile)) = BYTE2
							End If
						End If
					Loop
					FileClose(READFILENUMBER)
				End If
				If DirExists Then
					ReDim TagAndNames(0)
					For Each FileEntry As String In files
						MyI = InStrRev(FileEntry, "\")
						DoThisTagNum = Right(FileEntry, Len(FileEntry) - MyI)
						' Files whose name starts with a digit are tag files. Their first line
						' carries the tag ID: for "Tag ID = 1234", the four characters after "= "
						' give "1234". Their second line is stored with it.
						If IsCharNumber(Strings.Left(DoThisTagNum, 1)) Then
							SummaryFileNumber = FreeFile()
							FileOpen(SummaryFileNumber, FileEntry, OpenMode.Input)
							CURRENT_LINE = LineInput(SummaryFileNumber)
							TagIdPos = InStr(1, CURRENT_LINE, "Tag ID =", CompareMethod.Text)
							If TagIdPos Then
								LineIsNumber = Right(CURRENT_LINE, Len(CURRENT_LINE) - TagIdPos - 8)
								LineIsNumber = Strings.Left(LineIsNumber, 4)
							Else
								LineIsNumber = ""
							End If
							CURRENT_LINE = LineInput(SummaryFileNumber)
							If LineIsNumber <> "" Then
								ReDim Preserve TagAndNames(UBound(TagAndNames) + 1)
								TagAndNames(UBound(TagAndNames)) = LineIsNumber & "," & CURRENT_LINE
								' For a member given by path, the folder and the team's category
								' lines are added after a tab.
								If InStr(DIRNAME, "\", CompareMethod.Text) Then
									BYTE5 = ""
									For counter As Integer = 1 To UBound(TagnumFile)
										Dim OneLine As String = TagnumFile(counter)
										If Strings.Left(OneLine, 4) = LineIsNumber Then
											' Drops the four-character ID and its tab.
											BYTE5 = Right(OneLine, Len(OneLine) - 5)
											Exit For
										End If
									Next
									If BYTE5 <> "" Then
										TagAndNames(UBound(TagAndNames)) = LineIsNumber & "," & CURRENT_LINE & vbTab & DIRNAME & vbTab & BYTE5
									Else
										TagAndNames(UBound(TagAndNames)) = LineIsNumber & "," & CURRENT_LINE & vbTab & DIRNAME
									End If
								End If
							End If
							FileClose(SummaryFileNumber)
						End If
					Next
					Dir(PARENTPATH & "\", FileAttribute.Directory)
					SummaryFileNumber = FreeFile()
					FileOpen(SummaryFileNumber, FullFileName, OpenMode.Input)
					Do Until EOF(SummaryFileNumber)
						CURRENT_LINE = LineInput(SummaryFileNumber)
						If Strings.Left(CURRENT_LINE, 3) = " NU" Then Exit Do
						ReDim Preserve SavingCourse(UBound(SavingCourse) + 1)
						StripToTab()
						SavingCourse(UBound(SavingCourse)).TeamNum = BYTE0
						StripToTab()
						' Each line is relabelled with the TOTAL course name.
						SavingCourse(UBound(SavingCourse)).nameOfCourse = "CRS " & UnitedCourseName
						StripToTab()
						SavingCourse(UBound(SavingCourse)).grosS = BYTE0
						StripToTab()
						SavingCourse(UBound(SavingCourse)).penalTy = BYTE0
						StripToTab()
						SavingCourse(UBound(SavingCourse)).neTT = BYTE0
						StripToTab()
						' "Equal " and "Finish" are the same width, so the time keeps its place;
						' HoldingSort marks ties again after re-ranking.
						BYTE0 = Replace(BYTE0, "Equal ", "Finish", 1, 1, CompareMethod.Text)
						SavingCourse(UBound(SavingCourse)).finishTime = BYTE0
						StripToTab()
						SavingCourse(UBound(SavingCourse)).tagString = BYTE0
						SavingCourse(UBound(SavingCourse)).nameString = ""
						SavingCourse(UBound(SavingCourse)).pathName = ""
						If InStr(DIRNAME, "\", CompareMethod.Text) Then
							SavingCourse(UBound(SavingCourse)).pathName = DIRNAME
						End If
						' A line's names come from the tag entry whose first four characters match
						' the start of its tag field.
						For TagIndex = 1 To UBound(TagAndNames)
							If Strings.Left(TagAndNames(TagIndex), 4) = Strings.Left(SavingCourse(UBound(SavingCourse)).tagString, 4) Then
								MyI = InStr(BYTE2, vbTab, CompareMethod.Binary)
								If MyI = 0 Then
									SavingCourse(UBound(SavingCourse)).nameString = Right(TagAndNames(TagIndex), Len(TagAndNames(TagIndex)) - 5)
								Else
									TagPath = Right(BYTE2, Len(BYTE2) - MyI)
									TagPath = Strings.Left(BYTE2, MyI - 1)
									TagPath = Right(TagPath, Len(TagPath) - 5)
									SavingCourse(UBound(SavingCourse)).nameString = TagPath
									TagPath = Right(BYTE2, Len(BYTE2) - MyI)
									SavingCourse(UBound(SavingCourse)).pathName = TagPath
								End If
							End If
						Next
					Loop
					FileClose(SummaryFileNumber)
					' From the second member on, each held line is looked up among the new
					' member's lines by names, cut at a tab. With CombineNames on and a match,
					' gross, penalty and net are added into the new line. The penalty gets a
					' leading space when not negative, and the net is padded: 300 + 190 gives "
					' 490 Points.". Unmatched held lines are appended.
					If UBound(HoldingCourse) > 0 And UBound(SavingCourse) > 0 Then
						For HoldIndex = 1 To UBound(HoldingCourse)
							LookForThisTagname = HoldingCourse(HoldIndex).nameString
							NoDupes = False
							For SaveIndex = 1 To UBound(SavingCourse)
								BYTE4 = SavingCourse(SaveIndex).nameString
								MyI = InStr(BYTE4, vbTab, CompareMethod.Text)
								If MyI <> 0 And CombineNames = True Then BYTE4 = Strings.Left(BYTE4, MyI - 1)
								If BYTE4 = LookForThisTagname And CombineNames = True Then
									SavingCourse(SaveIndex).grosS = Val(SavingCourse(SaveIndex).grosS) + Val(HoldingCourse(HoldIndex).grosS)
									SavingCourse(SaveIndex).penalTy = Val(SavingCourse(SaveIndex).penalTy) + Val(HoldingCourse(HoldIndex).penalTy)
									SavingCourse(SaveIndex).neTT = Val(SavingCourse(SaveIndex).neTT) + Val(HoldingCourse(HoldIndex).neTT)
									If Val(SavingCourse(SaveIndex).penalTy) >= 0 Then SavingCourse(SaveIndex).penalTy = " " & SavingCourse(SaveIndex).penalTy
									SavingCourse(SaveIndex).neTT = Right("     " & SavingCourse(SaveIndex).neTT, 5) & " Points."
									NoDupes = True
									Exit For
								End If
							Next SaveIndex
							If Not NoDupes Then
								ReDim Preserve SavingCourse(UBound(SavingCourse) + 1)
								SavingCourse(UBound(SavingCourse)) = HoldingCourse(HoldIndex)
							End If
						Next
					End If
					' The merged list becomes HoldingCourse for the next member, and SavingCourse
					' is emptied.
					If UBound(SavingCourse) > 0 Then
						ReDim HoldingCourse(UBound(SavingCourse))
						For HoldIndex = 1 To UBound(SavingCourse)
							HoldingCourse(HoldIndex) = SavingCourse(HoldIndex)
						Next
					End If
					ReDim SavingCourse(0)
				End If
			Else
				Exit Sub ' THERE'S NO SCORESUMMARY, WHICH MEANS WE ARE AT THE END OF THE LINE. DONE WITH THE JOB.
			End If
		Next
		Call HoldingSort() ' GETS ORDERED IN SavingCourse ARRAY
		' TotalNames pairs each team with its names.
		For ListIndex = 1 To UBound(HoldingCourse)
			BYTE1 = HoldingCourse(ListIndex).TeamNum
			BYTE2 = HoldingCourse(ListIndex).nameString
			ReDim Preserve TotalNames(UBound(TotalNames) + 1)
			TotalNames(UBound(TotalNames)) = BYTE1 & "," & BYTE2
		Next
		ReDim UnitedSummary(0)
		' Fields are written in the order PrintThisCourse reads them: team, "CRS <total>", gross,
		' penalty, net, finish and tags, then the path for members given by path.
		For CourseIndex = 1 To UBound(SavingCourse)
			FirstPart = SavingCourse(CourseIndex).TeamNum & vbTab _
				& SavingCourse(CourseIndex).nameOfCourse & vbTab _
				& SavingCourse(CourseIndex).grosS & vbTab
			SecondPart = SavingCourse(CourseIndex).penalTy & vbTab _
				& SavingCourse(CourseIndex).neTT & vbTab _
				& SavingCourse(CourseIndex).finishTime & vbTab _
				& SavingCourse(CourseIndex).tagString
			If SavingCourse(CourseIndex).pathName <> "" Then SecondPart = SecondPart & vbTab _
				& SavingCourse(CourseIndex).pathName
			ReDim Preserve UnitedSummary(UBound(UnitedSummary) + 1)
			UnitedSummary(UBound(UnitedSummary)) = FirstPart & SecondPart
		Next
		' LocalPath is the TOTAL course folder set by PrintThisCourse; DIRNAME now names the last
		' member, so it is not used here.
		SaveFileName = PARENTPATH & "\" & LocalPath & "\" & WriteFileName
		WRITEFILENUMBER = FreeFile()
		FileOpen(WRITEFILENUMBER, SaveFileName, OpenMode.Output)
		For CourseIndex = 1 To UBound(UnitedSummary)
			Print(WRITEFILENUMBER, UnitedSummary(CourseIndex) & vbCrLf)
		Next
		' The trailer line starting with " NU" ends the list for readers of the summary.
		Print(WRITEFILENUMBER, " NUMBER OF LINES IS " & UBound(UnitedSummary) & vbCrLf)
		FileClose(WRITEFILENUMBER)
		SUBMESSAGE = "Results.UniteResults"
		If Err.Number Then ADDtoLOG()
	End Sub
	''' <summary>
	''' Builds SavingCourse from HoldingCourse by inserting each line in order. A higher net goes
	''' first; equal nets go by earlier finish; with equal finish, a higher gross goes above, and
	''' otherwise the line is a tie placed below and marked "Equal ". The search starts at the last
	''' line and halves toward the top. With nets 500, 400, 300 and a new 450, it compares 300 (go
	''' up, to 1), 500 (go down, to 2), 400 (up, to 1) and 500 (stop), then inserts at 2.
	''' </summary>
	Private Sub HoldingSort()
		If ERRORTRAP Then On Error Resume Next
		Dim HoldIndex As Integer, grosSLC As Integer, LowEndValue As Integer
		Dim myTime As Date, LowEndTime As Date
		Dim MyTimeSpan As Long
		ReDim SavingCourse(0)
		For HoldIndex = 1 To UBound(HoldingCourse) ' GET THE SAVESUMMARY DATA IN TEMP ARRAY.
			' grosSLC holds the net score, read by Val.
			grosSLC = Val(HoldingCourse(HoldIndex).neTT)
			BYTE0 = HoldingCourse(HoldIndex).finishTime
			' The first seven characters, "Finish " or the "Equal" mark, are dropped before the
			' time is parsed.
			BYTE0 = Right(BYTE0, Len(BYTE0) - 7)
			myTime = CDate(BYTE0)
			LowResultIndex = UBound(SavingCourse)
			If LowResultIndex = 0 Then
				' 2009.4230 SORT IS OK
				' DO NOTHING, ALREADY AT END
			Else
				LastLowResultIndex = LowResultIndex
				Do
					LowEndValue = Val(SavingCourse(LowResultIndex).neTT)
					BYTE0 = SavingCourse(LowResultIndex).finishTime
					' CLEAN UP TEXT
					BYTE0 = Right(BYTE0, Len(BYTE0) - 7)
					LowEndTime = CDate(BYTE0)
					' Positive when the compared line finished later than the new one.
					MyTimeSpan = DateDiff("s", myTime, LowEndTime)
					lowER = True
					highER = False
					' FIRST SEE IF LOW END VALUE IS OK
					Select Case grosSLC
						Case Is < LowEndValue ' MADE BETTER GROSS SCORE THAN LOW END ONE, WORK DOWN.
						Case LowEndValue   ' FINISH EQUAL TAGGED, GOOD GROSS
							If MyTimeSpan < 0 Then
								' CONTINUE ON
							ElseIf MyTimeSpan > 0 Then
								lowER = False
								highER = True
							Else
								lowER = True
								highER = True
								If Val(HoldingCourse(HoldIndex).grosS) > Val(SavingCourse(LowResultIndex).grosS) Then
									' BETTER GROSS THAN RIGHT ONE, WORK DOWN THE LIST
									lowER = False
									highER = True
								ElseIf Val(SavingCourse(LowResultIndex).grosS) < Val(HoldingCourse(HoldIndex).grosS) Then
									lowER = True
									highER = False
								End If
							End If
						Case Else   ' MADE BETTER SCORE THAN ONE HIGHER, WORK UP.
							lowER = False
							highER = True
					End Select
					If lowER = True And highER = False Then
						If LowResultIndex = LastLowResultIndex Then Exit Do
						If LowResultIndex = LastLowResultIndex - 1 Then Exit Do
						LowResultIndex = Fix((LowResultIndex + LastLowResultIndex) / 2)
					ElseIf highER = True And lowER = False Then
						If LowResultIndex <= 1 Then LowResultIndex = 0 : Exit Do
						LastLowResultIndex = LowResultIndex
						LowResultIndex = Fix(LowResultIndex / 2)
					Else
						Exit Do
					End If
				Loop
			End If
			If lowER = True And highER = True Then
				If HoldingCourse(HoldIndex).finishTime <> "" Then
					HoldingCourse(HoldIndex).finishTime = Replace(HoldingCourse(HoldIndex).finishTime, "Finish", "Equal ", 1, 1, CompareMethod.Text)
				End If
			End If
			ReDim Preserve SavingCourse(UBound(SavingCourse) + 1)
			' Lines from the insert point down shift one place to make room.
			For I = UBound(SavingCourse) To LowResultIndex + 1 Step -1
				SavingCourse(I) = SavingCourse(I - 1)
			Next
			SavingCourse(LowResultIndex + 1) = HoldingCourse(HoldIndex)
		Next
		SUBMESSAGE = "Results.HoldingSort"
		If Err.Number Then ADDtoLOG()
	End Sub
	Public Sub StartReader()
	End Sub
	''' <summary>
	''' Copies the settings set of the active kind into the shared globals: ResultsType picks
	''' winners, categories or all results, and that kind's orientation picks its landscape set or
	''' its portrait set. It then tries that orientation on the chosen printer. If setting landscape
	''' throws, it falls back to the P set, or to 64 lines when that set is empty, and ticks
	''' Portrait. The result is copied to the Form* fields, and the radio buttons are set to match.
	''' </summary>
	Public Sub LandscapePortrait()
		If ResultsType = "Winners" Then
			If WOrientation = "Landscape" Then
				DesiredOrientation = WOrientation
				MyPaperSize = WPaperSize
				MyOrientation = WOrientation
				LinesPerPage = WLinesPerPage
				MyDefaultFont = WDefaultFont
				LocalFontSize = WFontSize
			Else
				DesiredOrientation = "Portrait"
				MyPaperSize = WPPaperSize
				MyOrientation = WOrientation
				LinesPerPage = WPLinesPerPage
				MyDefaultFont = WPDefaultFont
				LocalFontSize = WPFontSize
			End If
		ElseIf ResultsType = "Categories" Then
			If COrientation = "Landscape" Then
				DesiredOrientation = COrientation
				MyPaperSize = CPaperSize
				MyOrientation = COrientation
				LinesPerPage = CLinesPerPage
				MyDefaultFont = CDefaultFont
				LocalFontSize = CFontSize
			Else
				DesiredOrientation = "Portrait"
				MyPaperSize = CPPaperSize
				MyOrientation = COrientation
				LinesPerPage = CPLinesPerPage
				MyDefaultFont = CPDefaultFont
				LocalFontSize = CPFontSize
			End If
		Else
			If ROrientation = "Landscape" Then
				DesiredOrientation = ROrientation
				MyPaperSize = RPaperSize
				MyOrientation = ROrientation
				LinesPerPage = RLinesPerPage
				MyDefaultFont = RDefaultFont
				LocalFontSize = RFontSize
			Else
				DesiredOrientation = ROrientation
				MyPaperSize = RPPaperSize
				MyOrientation = "Portrait"
				LinesPerPage = RPLinesPerPage
				MyDefaultFont = RPDefaultFont
				LocalFontSize = RPFontSize
			End If
		End If
		If DesiredOrientation = "" Then DesiredOrientation = "Landscape"
		' A PrintDocument on RogaineID.MyPrinter is used only to try the orientation; nothing is
		' printed with it.
		Dim pd As New System.Drawing.Printing.PrintDocument()
		Dim myDefaultPrinter As String = RogaineID.MyPrinter
		pd.PrinterSettings.PrinterName = myDefaultPrinter
		Dim ProblemWithPrinter As String = ""
		Try
			If DesiredOrientation = "Portrait" Then
				pd.DefaultPageSettings.Landscape = False
			End If
			If DesiredOrientation = "Landscape" Then
				pd.DefaultPageSettings.Landscape = True
			End If
		Catch e As Exception
			If DesiredOrientation = "Landscape" Then
				ProblemWithPrinter = "Portrait"
				MESSAGEACTIVE = True
				MsgBox(DesiredOrientation & " orientation is not supported on this printer. Reverting to Portrait.")
			Else
				MESSAGEACTIVE = True
				MsgBox("Some error in setting Portrait orientation for your printer " & myDefaultPrinter & vbCrLf & "Use Printer Options to select another printer.")
			End If
			' TRY portrait instead.
		End Try
		If ProblemWithPrinter = "Portrait" Then
			If PPaperSize <> "" Then
				MyPaperSize = PPaperSize
				MyOrientation = POrientation
				LinesPerPage = PLinesPerPage
				MyDefaultFont = PDefaultFont
				LocalFontSize = PFontSize
			Else
				LinesPerPage = "64"
			End If
			Option1.IsChecked = True
		End If
		FormPaperSize = MyPaperSize
		FormOrientation = MyOrientation
		FormLinesPerPage = LinesPerPage
		FormDefaultFont = MyDefaultFont
		FormFontSize = LocalFontSize
		If MyOrientation = "Portrait" Then
			' THESE LOOK BACKWARDS BUT THEY ARE NOT.
			If Option2.IsChecked Then
				Option1.IsChecked = True
				Exit Sub
			End If
		Else
			If Option1.IsChecked Then
				Option2.IsChecked = True
				Exit Sub
			End If
		End If
	End Sub
End Class
