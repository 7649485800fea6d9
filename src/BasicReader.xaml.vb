' Runs a simplified tag-reading window that sits over the fuller READ_TAGS window. It shows the
' event's courses as rows of name, start and finish labels, recolours those rows against the clock
' once per second, and lets the user double-click a course name to print its results through
' RESULT_S. Form_Load builds the label arrays and loads courses from TagReader_Options.txt into
' CourseCollection. LoadArrays copies up to seven of those rows into ScrollCells for display, and
' a 100 ms DispatcherTimer, aligned to the second boundary by Synchronise, drives the analogue
' clock and the colouring. Mode switches for correction options, punch clock sync and brief punch
' reading hide or show READ_TAGS controls, with SaveAllCONTROLS recording their visibility so
' RestoreAllControls can undo it. Label17_Click refreshes team tag data from the linked
' spreadsheet text file, and the tutorial swaps the current event for a teaching event and steps
' through a command script with DoNextTutor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


''' <summary>
''' Most handlers share one pattern. When ERRORTRAP is set, On Error Resume Next lets the remaining
''' steps run past a failure, and the closing check logs through ADDtoLOG, with SUBMESSAGE naming
''' the method. A method that leaves early through Exit Sub skips that log.
''' </summary>
Public Class BasicReader
    ''' <summary>
    ''' Both punch-error texts are cleared to empty each time the punch clock sync or brief punch
    ''' mode is entered.
    ''' </summary>
    Public PunchErrorText1 As String
    Public PunchErrorText2 As String
    ''' <summary>
    ''' Created by AddHandlersInFormLoad but not started there; Synchronise enables it, so
    ''' Synchronise must run after AddHandlersInFormLoad. Close_Form stops it before Form_Unload
    ''' runs.
    ''' </summary>
    Private Timer1 As System.Windows.Threading.DispatcherTimer

    ''' <summary>
    ''' Course text given to HighLightCourse; the value "0" is turned into "Default Course 0" there
    ''' before matching.
    ''' </summary>
    Public CourseFromReadTags As String
    ''' <summary>
    ''' Shared, so one value serves every instance. The double-click handlers set it to the clicked
    ''' row's name text, and PrintIt strips its leading spaces, so " Course 3" becomes "Course 3".
    ''' </summary>
    Public Shared CourseToPrint As String
    ''' <summary>
    ''' Replaced by a new Save_As each time ShowSAVE_AS runs, which happens when the tutorial saves
    ''' or loads an event.
    ''' </summary>
    Private Save_Window As Save_As
    Private Set_Up_Punches As SetupPunches
    ''' <summary>
    ''' Tutorial script position used by DoNextTutor. MnuTutorial_Click sets it to 0 on start, and
    ''' the value 1 makes DoNextTutor perform the one-time event swap instead of running a step.
    ''' </summary>
    Public TeachIndex As Integer
    ''' <summary>
    ''' Set by DoNextTutor to the script line where the step just shown begins.
    ''' </summary>
    Public OldTextIndex As Integer
    Private Reply As Integer
    Private KeyCode As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X As Single, Y As Single
    Public PageNum As Integer
    Public FalseTag As String
    ''' <summary>
    ''' Read1 to Read14 hold saved visibilities of fourteen READ_TAGS controls, in the same order in
    ''' SaveAllCONTROLS, HideAllCONTROLS and RestoreAllControls; a control added to one of those
    ''' methods needs adding to all three.
    ''' </summary>
    Private Read1 As Visibility, Read2 As Visibility, Read3 As Visibility, Read4 As Visibility, Read5 As Visibility, Read6 As Visibility, Read7 As Visibility, Read8 As Visibility
    Private Read9 As Visibility, Read10 As Visibility, Read11 As Visibility, Read12 As Visibility, Read13 As Visibility, Read14 As Visibility, Read15 As Boolean
    ''' <summary>
    ''' Raw lines of TagReader_Options.txt. Index 0 holds the file's first line, whatever it is, and
    ''' course lines follow from index 1. After loading, the last slot is an empty spare, so UBound
    ''' is one past the last course.
    ''' </summary>
    Private Courses() As String
    ''' <summary>
    ''' The three display strings of the course being loaded by LoadBytes: name, start and finish.
    ''' </summary>
    Private LocalBytes() As String
    ''' <summary>
    ''' One entry per loaded course from index 1, each in the form " Course name,overtime", so
    ''' ColourLabels can find a row's overtime from its name label text.
    ''' </summary>
    Private CourseOvertime() As String
    ''' <summary>
    ''' The Label array that ColourLabels works on; because it is declared Object, its indexing and
    ''' members are resolved at run time.
    ''' </summary>
    Private LabelName As Object
    ''' <summary>
    ''' Counts 100 ms timer ticks. It is reset to 0 whenever the clock second changes, so a value
    ''' divisible by 10 marks the first tick of a new second.
    ''' </summary>
    Private TenthsOfSeconds As Integer
    ''' <summary>
    ''' Input to GetNowPlusMinutes: the number of minutes added to the next whole minute to give
    ''' PlusTime.
    ''' </summary>
    Private AddMins As Integer
    ''' <summary>
    ''' The second value seen on the previous tick; a difference restarts TenthsOfSeconds.
    ''' </summary>
    Private PreviousSecond As Integer
    Private DebugStatus As Boolean
    ''' <summary>
    ''' Date built from the date and time label texts on the first tick of each second; ColourLabels
    ''' measures course start and finish times against it.
    ''' </summary>
    Private CurrentTime As Date
    ''' <summary>
    ''' True on even seconds; ColourLabels shows yellow only then, so a course about to start blinks
    ''' in one-second steps.
    ''' </summary>
    Private EvenOrOdd As Boolean ' for flashing times
    ''' <summary>
    ''' Event name in use before the tutorial swap, kept so that stopping the tutorial can put it
    ''' back after reloading the EasyBack archive.
    ''' </summary>
    Private EventNameStore As String
    ''' <summary>
    ''' Outputs of GetNowPlusMinutes: the next whole minute, and that minute plus AddMins, both
    ''' passed through NZtoAussie.
    ''' </summary>
    Private NowTime As String
    Private PlusTime As String
    ''' <summary>
    ''' Which row name ("Label3" to "Label9") was double-clicked, so PrintIt can restore that row's
    ''' name cell afterwards.
    ''' </summary>
    Private PrintingLabel As String
    ''' <summary>
    ''' Label3 to Label9 are the seven visible course rows, from top to bottom. Each array has four
    ''' slots, but Form_Load fills only indices 0 to 2, which are name, start and finish.
    ''' </summary>
    Private Label3() As Label
    Private Label4() As Label
    Private Label5() As Label
    Private Label6() As Label
    Private Label7() As Label
    Private Label8() As Label
    Private Label9() As Label
    ''' <summary>
    ''' The rectangles behind each row's three labels; LoadArrays shows and collapses them together
    ''' with their labels.
    ''' </summary>
    Private Rect3() As System.Windows.Shapes.Rectangle
    Private Rect4() As System.Windows.Shapes.Rectangle
    Private Rect5() As System.Windows.Shapes.Rectangle
    Private Rect6() As System.Windows.Shapes.Rectangle
    Private Rect7() As System.Windows.Shapes.Rectangle
    Private Rect8() As System.Windows.Shapes.Rectangle
    Private Rect9() As System.Windows.Shapes.Rectangle


    ''' <summary>
    ''' Client-area height divided by width, fixed at load; Me_Sizechanged uses it with TitleHeight
    ''' to derive the height from the width.
    ''' </summary>
    Private MyRatio As Double
    Private TitleHeight As Double
    Private FirstWidth As Double
    ''' <summary>
    ''' Stays False until Form_Loading finishes, so size changes made during setup are not forced to
    ''' the ratio.
    ''' </summary>
    Private FormJustLoaded As Boolean
    ''' <summary>
    ''' One cell of a course row. LoadArrays copies BackGround and Content to the screen label, and
    ''' Seen decides whether the cell's label and rectangle are shown.
    ''' </summary>
    Public Structure CourseBox
        Dim BackGround As System.Windows.Media.SolidColorBrush
        Dim ForeGround As System.Windows.Media.SolidColorBrush
        Dim OldBackGround As System.Windows.Media.SolidColorBrush
        Dim OldForeGround As System.Windows.Media.SolidColorBrush
        Public Content As String ' only has three chars or less
        ''' <summary>
        ''' False collapses the cell in LoadArrays; LoadBytes and LoadArrays set it True.
        ''' </summary>
        Dim Seen As Boolean
    End Structure

    ''' <summary>
    ''' MyLabels is an array and therefore a reference. Copying a CourseRow structure copies only
    ''' that reference, so after ScrollCells(k) = CourseCollection(I) both rows share the same three
    ''' CourseBox elements, and a Seen change made through either is seen by both.
    ''' </summary>
    Public Structure CourseRow
        Dim MyLabels() As CourseBox ' array of three
    End Structure
    ''' <summary>
    ''' Slots 3 to 9 feed Label3 to Label9. Form_Load also allocates slots 1 and 2, which are not
    ''' displayed, and slot 0 gets no MyLabels array.
    ''' </summary>
    Dim ScrollCells(9) As CourseRow
    ''' <summary>
    ''' Indexed by course number from 1, matching Courses. Row 0 gets no MyLabels array, and the top
    ''' index is 20.
    ''' </summary>
    Dim CourseCollection(20) As CourseRow
    ''' <summary>
    ''' Set by LoadBytes to the index of the last row loaded, which is also the count of course
    ''' rows.
    ''' </summary>
    Dim NumberOfCourses As Integer
    ''' <summary>
    ''' First CourseCollection row shown in Label3. It is 1 unless there are more than seven
    ''' courses, in which case it takes the scroll bar value.
    ''' </summary>
    Dim LabelRowIndex As Integer
    ''' <summary>
    ''' Slot being painted during LoadArrays, from 3 up to 9.
    ''' </summary>
    Dim ScrollRowIndex As Integer
    ''' <summary>
    ''' Lines of EasyHelp_Options.txt stored from index 1; index 0 stays empty.
    ''' </summary>
    Dim TeachCommand() As String
    ''' <summary>
    ''' Lines of the current tutorial step, stored from index 1.
    ''' </summary>
    Dim ThisCommandLines() As String
    ''' <summary>
    ''' Lines of Tagnums.txt stored from index 1.
    ''' </summary>
    Dim TagNumList() As String
    Dim NamesOptionsFile() As String
    ''' <summary>
    ''' Number taken from a tutorial exe line; TutorExecase acts on it.
    ''' </summary>
    Dim TeachCase As Integer
    ''' <summary>
    ''' True once DoNextTutor has saved the user's event and loaded the tutorial event; stopping the
    ''' tutorial restores EasyBack only in that case.
    ''' </summary>
    Dim TutorialLoaded As Boolean
    ''' <summary>
    ''' Set when the tutorial starts and cleared by ReturnFromHelpDialog.
    ''' </summary>
    Dim ConnectHelpClicked As Boolean
    ''' <summary>
    ''' While True, every even tick swaps Label25 between two colour pairs, so it flashes during the
    ''' spreadsheet update.
    ''' </summary>
    Dim WarningToggle As Boolean

    'these are for the clock on the screen
    Private SecondsLength As Integer
    ''' <summary>
    ''' Form_Load sets the hand lengths to 64 for seconds, 40 for minutes and 24 for hours.
    ''' </summary>
    Private MinutesLength As Integer
    Private HoursLength As Integer
    ''' <summary>
    ''' Centre of each hand; Form_Load sets all three to 890,130. Timer1_Timer moves only the X1,Y1
    ''' end of each line from this centre.
    ''' </summary>
    Private MinutesX As Double
    Private MinutesY As Double
    Private HoursX As Double
    Private HoursY As Double
    Private SecondsX As Double
    Private SecondsY As Double


    ''' <summary>
    ''' Sets the height from the width. Example: loaded at width 1000 and height 700, Form_Loading
    ''' makes the height 704 and MyRatio 668 / 1000 = 0.668; widening to 1200 then gives 0.668 ×
    ''' 1200 + 36 = 837.6. Setting Height raises SizeChanged again, but the height it computes is
    ''' the same.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            Dim NewHeight As Double
            NewHeight = MyRatio * Me.Width + TitleHeight
            Me.Height = NewHeight
        End If

    End Sub
    ''' <summary>
    ''' Order matters here. The ratio is taken before Form_Load, and FormJustLoaded is set only
    ''' after it, so layout changes during Form_Load are not forced to the ratio. LookForErrors runs
    ''' last, after the rest of startup.
    ''' </summary>
    Public Sub Form_Loading() Handles Me.Loaded
        TitleHeight = 36
        Dim extraheight As Double = 4
        FirstWidth = Me.Width
        ' This change raises SizeChanged, which is ignored because FormJustLoaded is still False.
        Me.Height += extraheight
        MyRatio = (Me.Height() - TitleHeight) / Me.Width() ' the height includes the title bar at the top.
        Me.Form_Load()
        FormJustLoaded = True

        LookForErrors()  ' at end of startup
    End Sub
    ''' <summary>
    ''' Only creates the timer and attaches its Tick handler; Synchronise starts it later.
    ''' </summary>
    Private Sub AddHandlersInFormLoad()
        Timer1 = New System.Windows.Threading.DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, AddressOf Timer1_Timer
    End Sub

    ''' <summary>
    ''' Stops the timer first so no tick runs while Form_Unload is closing the helper windows.
    ''' </summary>
    Private Sub Close_Form() Handles Me.Closed
        If Timer1 IsNot Nothing Then Timer1.Stop()
        Form_Unload()
    End Sub

    ''' <summary>
    ''' Sets the same globals as Form_Unload. Close then raises Closed, so Form_Unload runs as well.
    ''' </summary>
    Public Sub CloseForm()
        RogaineID.OpenForm = "WPFRogaineID"
        BASICFORM = False
        EASYTUTORIAL = False
        Me.Close()  ' provides a way for a menu item on one form to close the other form.
    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.PreviewMouseUp
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Closing raises Closed, which stops the timer and closes the helper windows before the start
    ''' window is shown.
    ''' </summary>
    Private Sub Command1_Click()
        Me.Close()
        ROGAINE_ID.Show()

    End Sub

    Public Sub Command8_ClickHandler() Handles Command8.PreviewMouseUp
        Command8_Click()
    End Sub
    ''' <summary>
    ''' Opens READ_TAGS at full size with its listed controls hidden, then shows only the control
    ''' for the chosen correction option. Option1 shows Command9, Option2 Label8, Option3 Label13
    ''' with Vscroll1, Option4 Text6, and Option5 runs the lost-tag menu handler. It then swaps
    ''' Command8 for Command9, whose click restores the saved READ_TAGS controls.
    ''' </summary>
    Public Sub Command8_Click()
        If ERRORTRAP Then On Error Resume Next

        ' this is the button on this form - - labelled READ TAGS.
        ' Brings up the main Reading form, in reduced format.
        If Not EXPANDED Then
            READ_TAGS.Command6_Click()
        End If
        READ_TAGS.Command7_Click() ' expand to full size
        READ_TAGS.Show()
        ' HideAllCONTROLS does not save. The state restored later is whatever SaveAllCONTROLS
        ' stored in Form_Load or Label12_Click.
        HideAllCONTROLS()

        If Option1.IsChecked Then
            READ_TAGS.Command9.Visibility = Visibility.Visible

        ElseIf Option2.IsChecked Then
            READ_TAGS.Label8.Visibility = Visibility.Visible
        ElseIf Option3.IsChecked Then
            READ_TAGS.Label13.Visibility = Visibility.Visible
            READ_TAGS.Vscroll1.Visibility = Visibility.Visible
        ElseIf Option4.IsChecked Then
            READ_TAGS.Text6.Visibility = Visibility.Visible
        ElseIf Option5.IsChecked Then
            READ_TAGS.MnuLostTag_Click()
        End If
        Label13.Visibility = System.Windows.Visibility.Visible
        ' Puts the help text for the checked option into Label13.
        Label13Contents()
        Command8.Visibility = Visibility.Hidden
        Command9.Visibility = Visibility.Visible
        SUBMESSAGE = "BasicReader.Command8_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub
    ''' <summary>
    ''' Each MsgBox in this class is preceded by MESSAGEACTIVE = True; activating this window again
    ''' clears that flag.
    ''' </summary>
    Private Sub Form_Activate()

        If MESSAGEACTIVE = True Then MESSAGEACTIVE = False

    End Sub

    ''' <summary>
    ''' Runs once from Form_Loading, in this order: gather the named labels and rectangles into
    ''' arrays, create the timer, open READ_TAGS, prepare the RESULT_S menus, save READ_TAGS control
    ''' visibility, allocate the course rows, load the courses, and then synchronise and start the
    ''' clock.
    ''' </summary>
    Private Sub Form_Load()
        If ERRORTRAP Then On Error Resume Next

        BASICFORM = True
        ' ReDim with bound 3 gives four slots, 0 to 3; only 0 to 2 are assigned below.
        ReDim Label3(3), Label4(3), Label5(3), Label6(3), Label7(3), Label8(3), Label9(3)
        ReDim Rect3(3), Rect4(3), Rect5(3), Rect6(3), Rect7(3), Rect8(3), Rect9(3)
        Label3(0) = Label3_0
        Label3(1) = Label3_1
        Label3(2) = Label3_2
        Label4(0) = Label4_0
        Label4(1) = Label4_1
        Label4(2) = Label4_2
        Label5(0) = Label5_0
        Label5(1) = Label5_1
        Label5(2) = Label5_2
        Label6(0) = Label6_0
        Label6(1) = Label6_1
        Label6(2) = Label6_2
        Label7(0) = Label7_0
        Label7(1) = Label7_1
        Label7(2) = Label7_2
        Label8(0) = Label8_0
        Label8(1) = Label8_1
        Label8(2) = Label8_2
        Label9(0) = Label9_0
        Label9(1) = Label9_1
        Label9(2) = Label9_2

        Rect3(0) = Rect3_0
        Rect3(1) = Rect3_1
        Rect3(2) = Rect3_2
        Rect4(0) = Rect4_0
        Rect4(1) = Rect4_1
        Rect4(2) = Rect4_2
        Rect5(0) = Rect5_0
        Rect5(1) = Rect5_1
        Rect5(2) = Rect5_2
        Rect6(0) = Rect6_0
        Rect6(1) = Rect6_1
        Rect6(2) = Rect6_2
        Rect7(0) = Rect7_0
        Rect7(1) = Rect7_1
        Rect7(2) = Rect7_2
        Rect8(0) = Rect8_0
        Rect8(1) = Rect8_1
        Rect8(2) = Rect8_2
        Rect9(0) = Rect9_0
        Rect9(1) = Rect9_1
        Rect9(2) = Rect9_2
        ' All three hands share one centre point; the hand lengths are set near the end of this
        ' method.
        HoursX = 890
        MinutesX = 890
        SecondsX = 890
        HoursY = 130
        MinutesY = 130
        SecondsY = 130


        AddHandlersInFormLoad()
        ShowREAD_TAGS()
        RogaineID.DoEvents()
        READ_TAGS.Check1.IsChecked = True
        Dim Msg As String
        Dim Q As Boolean = False
        ' Windows are found by their Name property. RESULT_S is created only when no window named
        ' WPFResults is open; otherwise the existing global reference is used.
        For Each MYWINDOW As Window In Application.Current.Windows
            If MYWINDOW.Name = ("WPFResults") Then Q = True
        Next
        If Not Q Then RESULT_S = New Results
        RESULT_S.Show()
        ' Leaves RESULT_S with gross unchecked and names and finish time checked. Each menu
        ' handler is called only when its check state needs to change.
        If RESULT_S.MnuGROSS.IsChecked Then RESULT_S.MnuGROSS_Click()
        If Not RESULT_S.MnuNAMES.IsChecked Then RESULT_S.MnuNAMES_Click()
        If Not RESULT_S.MnuFinishTime.IsChecked Then RESULT_S.MnuFinishTime_Click()
        RESULT_S.Hide()
        Q = False
        For Each MYWINDOW As Window In Application.Current.Windows
            If MYWINDOW.Name = ("WPFRogaineID") Then Q = True
        Next
        ' ROGAINE_ID is likewise created only when no WPFRogaineID window is open.
        If Not Q Then ROGAINE_ID = New RogaineID
        RogaineID.DoEvents()
        DISPLAYOBJECT.Top = 100
        ' Places DISPLAYOBJECT 100 from the top and 100 from the right edge of the screen's
        ' working area.
        DISPLAYOBJECT.Left = My.Computer.Screen.WorkingArea.Width - DISPLAYOBJECT.Width - 100

        READ_TAGS.Hide()
        ' Saved once READ_TAGS is set up, so BACK to start restores it even before BACK TO START
        ' (Label12) has saved it.
        SaveAllCONTROLS()
        NumberOfCourses = 0 ' counting all courses into the array.
        Dim TOPSEEN As Integer
        TOPSEEN = UBound(CourseCollection)
        ' ReDim without Preserve inside the J loop recreates the three-cell array on every pass,
        ' so each row ends with three fresh cells whose Seen is False. The loops start at 1, so
        ' row 0 gets no array.
        For I = 1 To TOPSEEN
            For J = 0 To 2
                ReDim CourseCollection(I).MyLabels(2)
                CourseCollection(I).MyLabels(J).Seen = False
            Next
        Next
        ' ScrollCells rows 1 to 9 get their own cells here; LoadArrays later replaces rows 3
        ' onward with arrays shared with CourseCollection.
        TOPSEEN = UBound(ScrollCells)
        For I = 1 To TOPSEEN
            For J = 0 To 2
                ReDim ScrollCells(I).MyLabels(2)
            Next
        Next


        ' Fills CourseCollection and paints the visible rows; it needs the label arrays and the
        ' row allocation above.
        LoadCourses()

        ' With no title, only the label text is set and the window title is left as it is.
        If ROGAINE_ID.Title Is Nothing Then
            Msg = "This event has no name yet."
        Else
            Msg = "This event is " & ROGAINE_ID.Title & "."
            Title = "Today's event is " & ROGAINE_ID.Title & "."
        End If

        Label1.Content = Msg

        Top = 110
        Left = 110

        TenthsOfSeconds = 0 ' start my own Timer1 code
        ' Synchronise busy-waits for the next second boundary and then enables Timer1, which must
        ' already exist; AddHandlersInFormLoad created it above.
        Synchronise()
        ' ScrollCells rows share MyLabels arrays with the CourseCollection rows copied into them,
        ' so this also clears Seen on the displayed cells. Labels already shown stay visible until
        ' the next LoadArrays call.
        For I = 1 To UBound(CourseCollection) ' RESET all course labels being seen to False since each form load.
            For J = 0 To 2
                CourseCollection(I).MyLabels(J).Seen = False ' turns them on when first seen.
            Next
        Next
        RogaineID.OpenForm = "WPFBasicReader"
        TutorialLoaded = False
        WarningToggle = False
        ' Hand lengths must be set before the first timer tick draws the clock.
        SecondsLength = 64
        MinutesLength = 40
        HoursLength = 24

        SUBMESSAGE = "BasicReader.Form_Load"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A running tutorial is stopped first through MnuTutorial_Click, which reloads the backed-up
    ''' event, before the helper windows are closed.
    ''' </summary>
    Private Sub Form_Unload()
        If ERRORTRAP Then On Error Resume Next

        ' The menu header text is the only record here of whether the tutorial is running.
        If MnuTutorial.Header.ToString = "STOP Tutorial" Then MnuTutorial_Click()
        RogaineID.OpenForm = "WPFRogaineID"
        BASICFORM = False
        EASYTUTORIAL = False
        ' Helper windows are matched by their Name property; any that are not open are simply not
        ' found.
        For Each MYWINDOW As Window In Application.Current.Windows
            If MYWINDOW.Name = ("WPFHelpDialog") Then MYWINDOW.Close()
            If MYWINDOW.Name = ("WPFTextWindow") Then MYWINDOW.Close()
            If MYWINDOW.Name = ("WPFReadTags") Then MYWINDOW.Close()
            If MYWINDOW.Name = ("WPFResults") Then MYWINDOW.Close()
            If MYWINDOW.Name = ("WPFSetupPunches") Then MYWINDOW.Close()
            If MYWINDOW.Name = ("WPFDisplay") Then MYWINDOW.Close()
        Next MYWINDOW


        SUBMESSAGE = "BasicReader.Form_Unload"
        If Err.Number Then ADDtoLOG()
    End Sub


    Private Sub Command9_ClickHandler() Handles Command9.PreviewMouseUp
        Command9_Click()
    End Sub
    ''' <summary>
    ''' Reverses Label12_Click: restores the READ_TAGS controls saved there (or at load) and
    ''' returns to tag reading.
    ''' </summary>
    Private Sub Command9_Click()
        If ERRORTRAP Then On Error Resume Next

        ' this is the button on the main form - - labelled BACK TO TAG READER

        RestoreAllControls()
        ' Called after the controls are restored.
        READ_TAGS.Command6_Click()
        Frame1.Visibility = System.Windows.Visibility.Hidden
        Frame2.Visibility = System.Windows.Visibility.Visible
        Label1.Visibility = System.Windows.Visibility.Visible
        READ_TAGS.Command6.Visibility = Visibility.Visible
        READ_TAGS.Check1.IsChecked = True
        READ_TAGS.Hide()
        ' Back in reading mode, Hide is disabled and Show is enabled, because READ_TAGS was just
        ' hidden.
        MnuHideAdvanced.IsEnabled = False ' HIDE READER
        MnuAdvanced.IsEnabled = True ' SHOW READER

        Label12.Visibility = System.Windows.Visibility.Visible ' the Back To Start LABEL
        Label13.Visibility = System.Windows.Visibility.Hidden ' progress text box
        Label10.Visibility = System.Windows.Visibility.Visible
        Label25.Visibility = System.Windows.Visibility.Visible
        Command9.Visibility = Visibility.Hidden
        Command8.Visibility = Visibility.Visible
        SUBMESSAGE = "BasicReader.Command9_Click"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub Label12_ClickHandler() Handles Label12.PreviewMouseUp
        Label12_Click()
    End Sub
    ''' <summary>
    ''' Enters options mode. It shows Frame1, hides the reading frame and labels, and saves
    ''' READ_TAGS control visibility before hiding those controls, so Command9_Click can put them
    ''' back. Hiding before saving would record the hidden state instead.
    ''' </summary>
    Private Sub Label12_Click()

        ' This is the LABEL to go back to the options.
        If ERRORTRAP Then On Error Resume Next

        If EXPANDED Then
            READ_TAGS.Command6_Click()
        End If

        Frame1.Visibility = System.Windows.Visibility.Visible
        Frame2.Visibility = System.Windows.Visibility.Hidden
        Label1.Visibility = System.Windows.Visibility.Hidden
        Label10.Visibility = System.Windows.Visibility.Hidden
        Label25.Visibility = System.Windows.Visibility.Hidden
        READ_TAGS.Command6_Click()
        READ_TAGS.Command6.Visibility = Visibility.Hidden
        SaveAllCONTROLS()
        HideAllCONTROLS()
        ' Both menu items are disabled while an option is being chosen.
        MnuHideAdvanced.IsEnabled = False ' HIDE READER
        MnuAdvanced.IsEnabled = False ' SHOW READER
        Label12.Visibility = System.Windows.Visibility.Hidden
        ' Refreshes the help text for whichever of Option1 to Option4 is checked; each of those
        ' handlers only calls Label13Contents.
        If Option1.IsChecked Then
            Option1_Click()
        End If
        If Option2.IsChecked Then
            Option2_Click()
        End If
        If Option3.IsChecked Then
            Option3_Click()
        End If
        If Option4.IsChecked Then
            Option4_Click()
        End If
        SUBMESSAGE = "BasicReader.Label12_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub Label17_ClickHandler() Handles Label17.PreviewMouseUp
        Label17_Click()
    End Sub
    ''' <summary>
    ''' Refreshes team tag data from the linked spreadsheet. It finds the spreadsheet path in
    ''' NamesOptions.txt, with a fallback to the TeamData folder, and tallies how tags are grouped
    ''' in Tagnums.txt. It then settles the tags-per-team choice in AutoTag_Options.txt, skips the
    ''' refresh when the spreadsheet's file time is unchanged unless the user asks for it, and
    ''' finally drives the team tag windows through their update steps.
    ''' </summary>
    Private Sub Label17_Click()
        ' - - it updates from the chosen spreadsheet
        If ERRORTRAP Then On Error Resume Next
        ' This statement turns on error skipping even when ERRORTRAP is off.
        On Error Resume Next
        Dim filepath As String = ""
        Dim spreadsheetFILEPATH As String = ""
        Dim CurrentLine As String
        Dim spreadSheetDate As String = ""
        Dim ListCtr As Integer
        Dim FOUND As Boolean = False
        Dim SEENMODS As Boolean = False
        Dim DONTDOANY As Boolean = True
        Dim STRING1 As String
        Dim countA As Integer
        Dim countB As Integer
        Dim ModCount As Integer
        Dim alphacount As Integer
        Dim COUNT2 As Integer
        Dim NumTagsPP As Integer
        Dim LastNum As String
        Dim PeopleNumber As Integer
        Dim TWOTAGS As Integer
        Dim ONETAGSBOTH As Integer
        Dim ONETAG As Integer
        Dim ONETAGONLY As Integer
        Dim TWOTAGSBOTH As Integer
        Dim FILENUMBER As Integer
        Dim STRING2 As String
        Dim ANSWER As String = ""
        Dim ITCONTROL As Integer

        ' FOUND and SEENMODS record only whether each options file exists in PARENTPATH at this
        ' point.
        FOUND = FileIO.FileSystem.FileExists(PARENTPATH & "\NamesOptions.txt") 'is the path declared?
        SEENMODS = FileIO.FileSystem.FileExists(PARENTPATH & "\AutoTag_Options.txt") 'is the path declared?
        ReDim NamesOptionsFile(0)
        If FOUND = False Then
            MESSAGEACTIVE = True
            ANSWER = "You cannot update data because no linkage to a spreadsheet file has been established." _
            & vbNewLine & "You should go back to the EVENT SETUP Window and click Spreadsheet link - - to find your spreadsheet text file."
            Reply = MsgBox(ANSWER, MsgBoxStyle.Exclamation, "NO SPREADSHEET FILE FOUND")
            STRING1 = Dir(PARENTPATH & "\", vbDirectory)

        Else
            KILLNOFILEMESSAGE = True
            FILEOPENED = False
            READFILENUMBER = FreeFile()
            ' FreeFile gives an unused file number. The file is opened only if it exists, and
            ' FILEOPENED tells the later code whether it must be read and closed.
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & "NamesOptions.txt") Then
                FILEOPENED = True
                FileOpen(READFILENUMBER, PARENTPATH & "\" & "NamesOptions.txt", OpenMode.Input)
            End If
            KILLNOFILEMESSAGE = False
            'NamesOptions is the way to protect the spreadsheet file name, not the path
            If Not FILEOPENED Then
                ' GetParentPath of the current directory joined with the file name returns the
                ' current directory itself, so this second attempt looks for NamesOptions.txt in
                ' the working directory.
                STRING1 = FileIO.FileSystem.GetParentPath(FileIO.FileSystem.CurrentDirectory & "\NamesOptions.txt")
                STRING1 = STRING1 & "\NamesOptions.txt" ' this just adds \ to the parent folder, then the file name
                If My.Computer.FileSystem.FileExists(STRING1) Then
                    READFILENUMBER = FreeFile()
                    FileOpen(READFILENUMBER, STRING1, OpenMode.Input)
                    FILEOPENED = True

                Else
                    MESSAGEACTIVE = True
                    ANSWER = "You have not created a link to a spreadsheet. You should make updates directly from your event spreadsheet."
                    Reply = MsgBox(ANSWER, MsgBoxStyle.Information, "ile NamesOptions.txt not found.")
                End If

            End If
            If FILEOPENED Then 'there is a NamesOptions.txt file
                ITCONTROL = 0
                Do While EOF(READFILENUMBER) = False
                    CurrentLine = (LineInput(READFILENUMBER))
                    ReDim Preserve NamesOptionsFile(UBound(NamesOptionsFile) + 1)
                    NamesOptionsFile(UBound(NamesOptionsFile)) = CurrentLine
                    ITCONTROL = ITCONTROL + 1
                    If ITCONTROL = 5 Then
                        filepath = CurrentLine ' the spreadsheet file path
                    End If
                    If ITCONTROL = 7 Then spreadSheetDate = CurrentLine 'the copy of the spreadsheet date.
                Loop
                FileClose(READFILENUMBER)
                'LINE 5 of the options file has the file path of the spreadsheet
                FOUND = FileIO.FileSystem.FileExists(filepath) 'is the FILE where we saw it last?
                If FOUND = False Then 'not at the stored address.  Try looking in the TeamData folder
                    ' Example: the stored path C:\Old\Teams.txt has its last backslash at position
                    ' 7, so Right keeps 16 - 7 = 9 characters, "Teams.txt", and the file is looked
                    ' for as PARENTPATH\TeamData\Teams.txt.
                    ListCtr = InStrRev(filepath, "\") 'find the last \
                    ANSWER = Right(filepath, Len(filepath) - ListCtr) ' cut the path down to just the file name
                    spreadsheetFILEPATH = PARENTPATH & "\TeamData\" & ANSWER
                    FOUND = FileIO.FileSystem.FileExists(spreadsheetFILEPATH)
                    If FOUND = True Then
                        MESSAGEACTIVE = True
                        Reply = MsgBox(filepath & " not found. Using" & vbNewLine & PARENTPATH & "\TeamData\" & ANSWER & " Instead.", MsgBoxStyle.Information, "FILEPATH QUESTIONABLE")
                        filepath = PARENTPATH & "\TeamData\" & ANSWER
                        SEENMODS = FileIO.FileSystem.FileExists(PARENTPATH & "\AutoTag_Options.txt") 'is the path declared?
                    End If
                End If

                ' The failure message is shown only when both the stored path and the TeamData
                ' copy are missing.
                If FOUND = False Then
                    MESSAGEACTIVE = True
                    ANSWER = "You cannot update data because no linkage to a spreadsheet file has been established." _
                    & vbNewLine & "You should go back to the EVENT SETUP Window and click Spreadsheet link - - to find your spreadsheet text file."
                    Reply = MsgBox(ANSWER, MsgBoxStyle.Exclamation, "NO SPREADSHEET FILE FOUND")
                    STRING1 = Dir(PARENTPATH & "\", vbDirectory)
                Else

                    ' the file is there as far as we can tell
                    KILLNOFILEMESSAGE = True
                    FILEOPENED = False
                    READFILENUMBER = FreeFile()
                    ' If Tagnums.txt is missing, every tally stays 0, which leads the code below
                    ' to ask the user for the tag option.
                    If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & "Tagnums.txt") Then
                        FILEOPENED = True
                        FileOpen(READFILENUMBER, PARENTPATH & "\" & "Tagnums.txt", OpenMode.Input)
                    End If
                    KILLNOFILEMESSAGE = False
                    If FILEOPENED Then 'does this file exist or not?
                        ReDim TagNumList(0)
                        Do While EOF(READFILENUMBER) = False
                            CURRENT_LINE = LineInput(READFILENUMBER)
                            ReDim Preserve TagNumList(UBound(TagNumList) + 1)
                            TagNumList(UBound(TagNumList)) = CURRENT_LINE
                        Loop
                        FileClose(READFILENUMBER)
                        LastNum = "Null"
                        countA = 0
                        ONETAGSBOTH = 0
                        countB = 0
                        TWOTAGSBOTH = 0
                        PeopleNumber = 0
                        NumTagsPP = 0
                        ONETAG = 0
                        TWOTAGS = 0
                        COUNT2 = 0
                        ModCount = 0
                        alphacount = 0
                        ONETAGONLY = 0

                        'COUNTS THE NUMBER IN GROUP
                        If UBound(TagNumList) > 4 Then
                            TABPOS = 1 ' one based.
                            For ListCtr = 4 To UBound(TagNumList) - 1
                                CURRENT_LINE = TagNumList(ListCtr)
                                ' The code reads BYTE1 after the two TABCOUNT calls; BYTE3 keeps
                                ' that value, letter suffix included, before ExtractNumber and
                                ' GetTabDelimitedText run, so the pair test below checks this
                                ' line's suffix.
                                TABCOUNT() ' in modules   # 1
                                TABCOUNT() ' in modules  #2
                                BYTE3 = BYTE1
                                ' Fields ending in A are tallied in ModCount, and fields ending in
                                ' B in alphacount.
                                If Right(BYTE1, 1) = "A" Then
                                    ModCount = ModCount + 1
                                End If
                                If Right(BYTE1, 1) = "B" Then
                                    alphacount = alphacount + 1
                                End If
                                BYTE2 = (ExtractNumber(BYTE1))
                                GetTabDelimitedText()
                                'byte2 has just the whole number only
                                If BYTE2 = LastNum And BYTE2 <> "" Then
                                    COUNT2 = COUNT2 + 1 ' number in pair, or it might be a THIRD person

                                    If COUNT2 = 2 Then
                                        'is a pair
                                        NumTagsPP = NumTagsPP - 1
                                        ONETAG = ONETAG + 1
                                        If Right(BYTE3, 1) = "A" Then
                                            ONETAGONLY = ONETAGONLY + 1
                                        End If
                                        ' Whether BYTE0 is empty after GetTabDelimitedText decides
                                        ' which of the paired tallies goes up.
                                        If BYTE0 <> "" Then
                                            ONETAGSBOTH = ONETAGSBOTH + 1
                                        Else
                                            TWOTAGSBOTH = TWOTAGSBOTH + 1
                                        End If
                                    Else
                                        ONETAG = ONETAG - 1
                                        TWOTAGS = TWOTAGS + 1
                                        If BYTE0 <> "" Then
                                            countB = countB + 1
                                        Else
                                            TWOTAGSBOTH = TWOTAGSBOTH + 1
                                        End If
                                    End If

                                Else
                                    ' LastNum takes every line's number, including an empty one,
                                    ' so a line without a number ends the current group; such a
                                    ' line adds to PeopleNumber.
                                    LastNum = BYTE2
                                    If BYTE2 <> "" Then ' a new team number

                                        COUNT2 = 1
                                        NumTagsPP = NumTagsPP + 1
                                        If BYTE0 <> "" Then
                                            countA = countA + 1
                                        Else
                                            TWOTAGSBOTH = TWOTAGSBOTH + 1
                                        End If

                                    Else

                                        'no Tag Number in this line
                                        PeopleNumber = PeopleNumber + 1
                                    End If

                                End If
                            Next
                        End If

                    End If
                    ' Only whether TWOTAGS, ONETAG or NumTagsPP is positive matters here. If none
                    ' is, SEENMODS is forced False so the user is asked, and DONTDOANY False
                    ' writes Keep Existing = FALSE; otherwise DONTDOANY stays True.
                    DONTDOANY = True
                    If TWOTAGS > 0 Then
                    ElseIf ONETAG > 0 And NumTagsPP > 0 Then
                    ElseIf ONETAG > 0 Then
                    ElseIf NumTagsPP > 0 Then
                    Else
                        SEENMODS = False
                        DONTDOANY = False
                    End If

                    STRING1 = ""
                    STRING2 = ""
                    If SEENMODS = False Then
                        MESSAGEACTIVE = True
                        ANSWER = "Do you want two Tags/Team, one Tag/Team, or one tag per person?" _
                        & vbNewLine & "The default is two Tags/Team. Click CANCEL to keep this option." _
                        & vbNewLine & vbNewLine & "If you want one Tag/person, click YES." _
                        & vbNewLine & "If you want only one Tag per Team, click NO."
                        ' The two style flags OR to 3, which is the Yes/No/Cancel button set, with
                        ' the third button, Cancel, as the default. Yes selects THREE, No selects
                        ' ONE, and Cancel or any other reply keeps TWO.
                        Reply = MsgBox(ANSWER, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.DefaultButton3, "CHOOSE ONE OF THESE THREE CHOICES.")
                        STRING2 = "TWO optionbutton" ' the default
                        If Reply = MsgBoxResult.Yes Then ' one tag per person
                            STRING2 = "THREE optionbutton"
                        End If
                        If Reply = MsgBoxResult.No Then 'one tag per team
                            STRING2 = "ONE optionbutton"
                        End If
                        FILENUMBER = FreeFile()
                        ' AutoTag_Options.txt holds two lines: the Keep Existing line, then the
                        ' option line.
                        FileOpen(FILENUMBER, PARENTPATH & "\" & "AutoTag_Options.txt", OpenMode.Output)
                        STRING1 = "Keep Existing = FALSE"
                        If DONTDOANY = True Then STRING1 = ("Keep Existing = TRUE")
                        Print(FILENUMBER, STRING1 & vbNewLine)
                        Print(FILENUMBER, STRING2 & vbNewLine)
                        FileClose(FILENUMBER)
                    Else

                        KILLNOFILEMESSAGE = True
                        FILEOPENED = False
                        READFILENUMBER = FreeFile()
                        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & "AutoTag_Options.txt") Then
                            FILEOPENED = True
                            FileOpen(READFILENUMBER, PARENTPATH & "\" & "AutoTag_Options.txt", OpenMode.Input)
                        End If
                        KILLNOFILEMESSAGE = False
                        ' Each of the two lines is read only if present; a missing second line
                        ' leaves STRING2 empty, and that empty value is what gets written back.
                        If Not EOF(READFILENUMBER) Then
                            STRING1 = (LineInput(READFILENUMBER)) 'Keep Existing is here
                        End If
                        If Not EOF(READFILENUMBER) Then
                            STRING2 = (LineInput(READFILENUMBER)) ' the number of tags per team option
                        End If
                        FileClose(READFILENUMBER)
                        ' Any first line other than exactly Keep Existing = TRUE is replaced, and
                        ' the stored option line is kept.
                        If STRING1 <> "Keep Existing = TRUE" Then ' start a new file
                            STRING1 = "Keep Existing = TRUE"
                            FILENUMBER = FreeFile()
                            FileOpen(FILENUMBER, PARENTPATH & "\" & "AutoTag_Options.txt", OpenMode.Output)
                            Print(FILENUMBER, "Keep Existing = TRUE" & vbNewLine)
                            Print(FILENUMBER, STRING2 & vbNewLine)
                            FileClose(FILENUMBER)
                        End If

                    End If
                    'check if the spreadsheet file has been updated before refreshing
                    STRING1 = Dir(PARENTPATH & "\", vbDirectory)
                    STRING1 = "SpreadSheetDate=" & FileDateTime(filepath)
                    If STRING1 = spreadSheetDate Then
                        MESSAGEACTIVE = True
                        ANSWER = "The spreadsheet file " & filepath & " has not changed" & vbNewLine & _
                        "since its original time of " & FileDateTime(filepath) & vbNewLine & vbNewLine & "Do you want to Refresh Tagnums.txt anyway?"
                        Reply = MsgBox(ANSWER, MsgBoxStyle.YesNo, "DATA HAS NOT CHANGED.")
                        ' Answering No leaves without refreshing and without the error-log check
                        ' at the end.
                        If Reply = MsgBoxResult.No Then Exit Sub
                    Else
                        WRITEFILENUMBER = FreeFile()
                        FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & "NamesOptions.txt", OpenMode.Output)
                        For ITCONTROL = 1 To 6
                            Print(WRITEFILENUMBER, (NamesOptionsFile(ITCONTROL) & vbNewLine))
                        Next ITCONTROL
                        Print(WRITEFILENUMBER, (STRING1 & vbNewLine))
                        FileClose(WRITEFILENUMBER)
                    End If
                    ' Starts the Label25 flashing in Timer1_Timer; it is switched off after the
                    ' update steps below.
                    WarningToggle = True

                    Label25.Content = ("WORKING - - PLEASE WAIT.       ")


                    ' DEFAULT VALUES:

                    Label25.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 0))
                    Label25.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                    RogaineID.DoEvents()
                    ' The team tag windows are driven in a fixed order: open the names, run the
                    ' automatic tag step, activate, then the two command buttons, with DoEvents
                    ' after each call.
                    ShowTeamTagNumbers()

                    TEAM_TAG_NUMBERS.Hide()
                    RogaineID.DoEvents()
                    TEAM_TAG_NUMBERS.MnuOpenNames_Click()
                    RogaineID.DoEvents()
                    AUTO_TAG_NUMS.Command1_Click()
                    RogaineID.DoEvents()
                    TEAM_TAG_NUMBERS.Form_Activate()
                    RogaineID.DoEvents()
                    TEAM_TAG_NUMBERS.Command2_Click()
                    RogaineID.DoEvents()
                    TEAM_TAG_NUMBERS.Command1_Click()
                    RogaineID.DoEvents()
                    CALLINGFORM = READ_TAGS
                    RogaineID.OpenForm = "WPFBasicReader"
                    FILENUMBER = FreeFile()
                    ' Rewrites AutoTag_Options.txt with Keep Existing = TRUE and the option line
                    ' STRING2, whichever branch set it.
                    FileOpen(FILENUMBER, PARENTPATH & "\" & "AutoTag_Options.txt", OpenMode.Output)
                    Print(FILENUMBER, "Keep Existing = TRUE" & vbNewLine)
                    Print(FILENUMBER, STRING2 & vbNewLine)
                    FileClose(FILENUMBER)
                    WarningToggle = False
                    Label25.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 0))
                    Label25.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                    Label25.Content = "After reading Tags, Double-click a COURSE to print its RESULT_S."
                    ' Label25 is left red with the printing instruction once the update finishes.
                    SPLASH(2000, "Defsound", "FINISHED")
                    SUBMESSAGE = "BasicReader.Label17_Click"
                    If Err.Number Then ADDtoLOG()

                End If
            End If
        End If

    End Sub


    Private Sub Label18_ClickHandler() Handles Label18.PreviewMouseUp
        Label18_Click()
    End Sub
    ''' <summary>
    ''' One label switches between two modes by its own text. The first text enters punch clock
    ''' sync, and any other text returns to tag reading, so the caption set here must stay identical
    ''' to the one compared.
    ''' </summary>
    Private Sub Label18_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Instructions As String
        If Label18.Text = "Click HERE to synchronise the FINISH PUNCH CLOCKS." Then
            Label21.Content = "Insert Punch."
            PunchErrorText1 = ("")
            PunchErrorText2 = ("")
            ' The punch window is created, shown once and hidden again with three of its controls
            ' hidden. It stays in the background until the return branch closes it.
            Set_Up_Punches = New SetupPunches
            Set_Up_Punches.Show()
            Set_Up_Punches.Command6.Visibility = Visibility.Hidden
            Set_Up_Punches.Frame5.Visibility = Visibility.Hidden
            Set_Up_Punches.Frame7.Visibility = Visibility.Hidden
            Set_Up_Punches.Hide()
            Label18.Text = "Return to Reading TAGS."
            Label25.Visibility = System.Windows.Visibility.Hidden
            Label10.Visibility = System.Windows.Visibility.Hidden
            Label12.Visibility = System.Windows.Visibility.Hidden
            Label13.Visibility = System.Windows.Visibility.Visible
            Label17.Visibility = System.Windows.Visibility.Hidden
            Label23.Content = ("")
            Label1.Visibility = System.Windows.Visibility.Hidden
            Frame2.Visibility = System.Windows.Visibility.Hidden
            Instructions = ("Place each FINISH Punch in the Reader sometime before people start finishing." & vbNewLine & _
                "The Clock in each Punch will be corrected to your computer clock." & vbNewLine & vbNewLine & _
                "When finished, click the Return to Reading TAGS button to resume scoring." & vbNewLine)
            Label13.Text = Instructions
        Else
            Label18.Text = "Click HERE to synchronise the FINISH PUNCH CLOCKS."
            Label25.Visibility = System.Windows.Visibility.Visible
            Label10.Visibility = System.Windows.Visibility.Visible
            Label12.Visibility = System.Windows.Visibility.Visible
            Label13.Visibility = System.Windows.Visibility.Hidden
            Label17.Visibility = System.Windows.Visibility.Visible
            Label23.Content = ("")
            Label1.Visibility = System.Windows.Visibility.Visible
            Frame2.Visibility = System.Windows.Visibility.Visible
            ' Closing uses the window made in the first branch. The reader is then sent "*T" after
            ' Delay(200), the same sequence as StartReader.
            Set_Up_Punches.Close()
            CALLINGFORM = READ_TAGS
            RogaineID.OpenForm = "WPFBasicReader"
            STATECOUNTER = 0
            Delay(200)
            OUTPUT_LINE = "*T"
            SendLine()
            Label21.Content = "Insert Tag."
            Label23.Width = 167
        End If
        SUBMESSAGE = "BasicReader.Label18_Click"
        If Err.Number Then ADDtoLOG()

    End Sub


    Private Sub Label27_ClickHandler() Handles Label27.PreviewMouseUp
        Label27_Click()
    End Sub
    ''' <summary>
    ''' Works like Label18_Click, switching on Label27's own text between brief punch reading and
    ''' tag reading.
    ''' </summary>
    Private Sub Label27_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Instructions As String
        If Label27.Text = "Click HERE to read the BRIEF Punches for missing teams." Then
            Label21.Content = "Insert Punch."
            PunchErrorText1 = ("")
            PunchErrorText2 = ("")
            ' Held only in a local variable, so the return branch finds the window again by its
            ' Name in order to close it.
            Dim Read_Punches As ReadPunches = New ReadPunches
            Read_Punches.Show()
            Read_Punches.Hide()
            Label27.Text = "Return to Reading TAGS."
            Label25.Visibility = System.Windows.Visibility.Hidden
            Label10.Visibility = System.Windows.Visibility.Hidden
            Label12.Visibility = System.Windows.Visibility.Hidden
            Label13.Visibility = System.Windows.Visibility.Visible
            Label17.Visibility = System.Windows.Visibility.Hidden
            Label23.Content = ("")
            Label1.Visibility = System.Windows.Visibility.Hidden
            Frame2.Visibility = System.Windows.Visibility.Hidden
            Instructions = (" 15 minutes before the start, you need to get all competitors into a controlled space for 'Briefing'. " & vbNewLine & _
                " You must then clear each person's tag with a 'BRIEF' punch. Any team who does not get 'Briefed' will, at best, lose any CP's recorded before an hour after the start." & vbNewLine & _
                " This process is designed to stop people from starting the course earlier that they are supposed to. Read each BRIEF Punch." & vbNewLine & _
                " When all BRIEF punches have been read, a list will show of any teams which have not been cleared." & vbNewLine & _
                " When finished, click the Return to Reading TAGS button to resume scoring. " & vbNewLine)
            Label13.Text = Instructions
        Else
            Label27.Text = "Click HERE to read the BRIEF Punches for missing teams."
            Label25.Visibility = System.Windows.Visibility.Visible
            Label10.Visibility = System.Windows.Visibility.Visible
            Label12.Visibility = System.Windows.Visibility.Visible
            Label13.Visibility = System.Windows.Visibility.Hidden
            Label17.Visibility = System.Windows.Visibility.Visible
            Label23.Content = ("")
            Label1.Visibility = System.Windows.Visibility.Visible
            Frame2.Visibility = System.Windows.Visibility.Visible
            ' Closes the brief punch window by Name, because no field keeps a reference to it.
            For Each MYWINDOW As Window In Application.Current.Windows
                If MYWINDOW.Name = ("WPFReadPunches") Then MYWINDOW.Close()
            Next MYWINDOW
            CALLINGFORM = READ_TAGS
            RogaineID.OpenForm = "WPFBasicReader"
            STATECOUNTER = 0
            Delay(200)
            OUTPUT_LINE = "*T"
            SendLine()
            Label21.Content = "Insert Tag."
            Label23.Width = 167
        End If
        SUBMESSAGE = "BasicReader.Label27_Click"
        If Err.Number Then ADDtoLOG()

    End Sub


    ''' <summary>
    ''' The double-click handlers are attached to the name cells (index 0) only. The clicked cell
    ''' turns GreenYellow until PrintIt finishes and restores the neutral background.
    ''' </summary>
    Private Sub Label3_DblClick(sender As Object, e As System.EventArgs) Handles Label3_0.PreviewMouseDoubleClick
        CourseToPrint = Label3(0).Content.ToString
        PrintingLabel = "Label3"
        Label3_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub

    Private Sub Label4_DblClick(sender As Object, e As System.EventArgs) Handles Label4_0.PreviewMouseDoubleClick
        CourseToPrint = Label4(0).Content.ToString
        PrintingLabel = "Label4"
        Label4_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub
    Private Sub Label5_DblClick(sender As Object, e As System.EventArgs) Handles Label5_0.PreviewMouseDoubleClick
        CourseToPrint = Label5(0).Content.ToString
        PrintingLabel = "Label5"
        Label5_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub

    Private Sub Label6_DblClick(sender As Object, e As System.EventArgs) Handles Label6_0.PreviewMouseDoubleClick
        CourseToPrint = Label6(0).Content.ToString
        PrintingLabel = "Label6"
        Label6_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub
    Private Sub Label7_DblClick(sender As Object, e As System.EventArgs) Handles Label7_0.PreviewMouseDoubleClick
        CourseToPrint = Label7(0).Content.ToString
        PrintingLabel = "Label7"
        Label7_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub
    Private Sub Label8_DblClick(sender As Object, e As System.EventArgs) Handles Label8_0.PreviewMouseDoubleClick
        CourseToPrint = Label8(0).Content.ToString
        PrintingLabel = "Label8"
        Label8_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub
    Private Sub Label9_DblClick(sender As Object, e As System.EventArgs) Handles Label9_0.PreviewMouseDoubleClick
        CourseToPrint = Label9(0).Content.ToString
        PrintingLabel = "Label9"
        Label9_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.GreenYellow)
        PrintIt() ' expecting LabelNum 0 first
    End Sub
    Public Sub MnuAdvanced_ClickHandler() Handles MnuAdvanced.PreviewMouseUp
        MnuAdvanced_Click()
    End Sub
    ''' <summary>
    ''' Keeps PRINTDEBUG, READ_TAGS' MnuDummyPrint check and its KillPrint control in step with this
    ''' menu's check. READ_TAGS is changed only when its state differs.
    ''' </summary>
    Private Sub MnuDontPrint_Click(sender As Object, e As System.EventArgs) Handles MnuDontPrint.Click
        If ERRORTRAP Then On Error Resume Next
        If MnuDontPrint.IsChecked Then
            PRINTDEBUG = True
            If Not READ_TAGS.MnuDummyPrint.IsChecked Then
                READ_TAGS.MnuDummyPrint.IsChecked = True
                READ_TAGS.KillPrint.Visibility = Visibility.Visible
            End If
        Else
            PRINTDEBUG = False
            If READ_TAGS.MnuDummyPrint.IsChecked Then
                READ_TAGS.MnuDummyPrint.IsChecked = False
                READ_TAGS.KillPrint.Visibility = Visibility.Hidden
            End If
        End If
        SUBMESSAGE = "BasicReader.mnuDontPrint_Click"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Shows READ_TAGS as it stands. The two menu items are set so only the action opposite to the
    ''' current state is enabled.
    ''' </summary>
    Public Sub MnuAdvanced_Click()
        READ_TAGS.Show()
        MnuHideAdvanced.IsEnabled = True ' HIDE reader 
        MnuAdvanced.IsEnabled = False ' SHOW reader
    End Sub
    Private Sub MnuHelp_ClickHandler() Handles MnuHelp.PreviewMouseUp
        MnuHelp_Click()
    End Sub
    ''' <summary>
    ''' TEXTVISIBLE prevents a second text window from being made. When it is already set, the
    ''' existing TEXT_WINDOW just receives the new text.
    ''' </summary>
    Private Sub MnuHelp_Click()

        Dim Instruct As String
        If ERRORTRAP Then On Error Resume Next

        Instruct = "This Simple Reader Window appears automatically on Event Day." & vbNewLine & _
                 " It can be started at any time from the EVENT... Menu of the startup screen." & vbNewLine & vbNewLine & _
        "If you prefer to use the traditional READ TAGS Window, just close this one and continue as you are used to." & vbNewLine & vbNewLine & _
        "The Simple Reader automatically accesses the appropriate main ReadTag functions," & vbNewLine & _
        "but with reduced options and therefore less knowledge required." & vbNewLine & vbNewLine & _
        "Follow the on-screen instructions to score Tags and print results." & vbNewLine & _
        "The Spreadsheet Update function works only if the spreadsheet text file in the TeamData sub-folder has been updated." & vbNewLine & vbNewLine & _
        "Your event sequence should be:" & vbNewLine & _
        "  1.  Make sure everyone uses a BRIEF Punch before starting." & vbNewLine & _
        "  2.  Sometime during the event, you should synchronise the FINISH PUNCH clocks." & vbNewLine & _
        "      Click the correct purple Button and insert each Punch in turn into the Reader." & vbNewLine & vbNewLine & _
        "  3.  Read Tags as teams return, ensuring that all team members have surrendered their Tags." & vbNewLine & _
        "  4.  Get people to wait for their results printout as you score their Tags." & vbNewLine & _
        "  5.  If their are any complains, for example, a damaged or mis-placed Punch, write the comlaints in a log book." & vbNewLine & _
        "  6.  When most or all people have finished, process any complaints." & vbNewLine & _
        "       It is much easier to add a failed Punch to many teams at once rather than one at a time." & vbNewLine & _
        "       Click the COMPLAINTS button and follow the insrtructions. You will need to re-read any Tags which want corrections." & vbNewLine & vbNewLine & vbNewLine


        On Error Resume Next
        If Not TEXTVISIBLE Then
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.LastWindow = Me ' allows for setting the color and size of the window text.
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
        End If
        TEXT_WINDOW.Text1.Text = Instruct
        SUBMESSAGE = "BasicReader.mnuHelp_Click"
        If Err.Number Then ADDtoLOG()

    End Sub


    Public Sub MnuHideAdvanced_clickHandler() Handles MnuHideAdvanced.PreviewMouseUp
        MnuHideAdvanced_click()
    End Sub
    Public Sub MnuHideAdvanced_click()
        ' when the window is already shown and the MENU item clicked again.
        READ_TAGS.Hide()
        MnuHideAdvanced.IsEnabled = False ' HIDE READER 
        MnuAdvanced.IsEnabled = True ' SHOW READER
    End Sub
    ''' <summary>
    ''' Hides the same fourteen READ_TAGS controls that SaveAllCONTROLS records; call
    ''' SaveAllCONTROLS first when the current state must be recoverable.
    ''' </summary>
    Private Sub HideAllCONTROLS()
        If ERRORTRAP Then On Error Resume Next
        READ_TAGS.Label1.Visibility = Visibility.Hidden
        READ_TAGS.Label10.Visibility = Visibility.Hidden
        READ_TAGS.Label11.Visibility = Visibility.Hidden
        READ_TAGS.Label12.Visibility = Visibility.Hidden 'its progress label
        READ_TAGS.Label13.Visibility = Visibility.Hidden
        READ_TAGS.Vscroll1.Visibility = Visibility.Hidden
        READ_TAGS.Label7.Visibility = Visibility.Hidden
        READ_TAGS.Label8.Visibility = Visibility.Hidden
        READ_TAGS.Text6.Visibility = Visibility.Hidden
        READ_TAGS.Frame3.Visibility = Visibility.Hidden
        READ_TAGS.Frame5.Visibility = Visibility.Hidden
        READ_TAGS.Command9.Visibility = Visibility.Hidden
        READ_TAGS.KillPrint.Visibility = Visibility.Hidden
        READ_TAGS.Check1.Visibility = Visibility.Hidden
        SUBMESSAGE = "BasicReader.HideAllCONTROLS"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Puts back the visibilities from the last SaveAllCONTROLS. Form_Load saves once at startup,
    ''' so there is always a stored state to restore.
    ''' </summary>
    Private Sub RestoreAllControls()
        If ERRORTRAP Then On Error Resume Next

        READ_TAGS.Label1.Visibility = Read1
        READ_TAGS.Label10.Visibility = Read2
        READ_TAGS.Label11.Visibility = Read3
        READ_TAGS.Label12.Visibility = Read4
        READ_TAGS.Label13.Visibility = Read5
        READ_TAGS.Vscroll1.Visibility = Read6
        READ_TAGS.Label7.Visibility = Read7
        READ_TAGS.Label8.Visibility = Read8
        READ_TAGS.Text6.Visibility = Read9
        READ_TAGS.Frame3.Visibility = Read10
        READ_TAGS.Frame5.Visibility = Read11
        READ_TAGS.Command9.Visibility = Read12
        READ_TAGS.KillPrint.Visibility = Read13
        READ_TAGS.Check1.Visibility = Read14
        SUBMESSAGE = "BasicReader.RestoreAllControls"
        If Err.Number Then ADDtoLOG()
    End Sub


    ''' <summary>
    ''' Copies the current visibility of each listed READ_TAGS control into Read1 to Read14, so
    ''' RestoreAllControls can reverse HideAllCONTROLS.
    ''' </summary>
    Private Sub SaveAllCONTROLS()
        If ERRORTRAP Then On Error Resume Next

        Read1 = READ_TAGS.Label1.Visibility
        Read2 = READ_TAGS.Label10.Visibility
        Read3 = READ_TAGS.Label11.Visibility
        Read4 = READ_TAGS.Label12.Visibility
        Read5 = READ_TAGS.Label13.Visibility
        Read6 = READ_TAGS.Vscroll1.Visibility
        Read7 = READ_TAGS.Label7.Visibility
        Read8 = READ_TAGS.Label8.Visibility
        Read9 = READ_TAGS.Text6.Visibility
        Read10 = READ_TAGS.Frame3.Visibility
        Read11 = READ_TAGS.Frame5.Visibility
        Read12 = READ_TAGS.Command9.Visibility
        Read13 = READ_TAGS.KillPrint.Visibility
        Read14 = READ_TAGS.Check1.Visibility
        SUBMESSAGE = "BasicReader.SaveAllCONTROLS"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Resets the display to a single placeholder row and reads the course lines from
    ''' TagReader_Options.txt. While the tutorial is running it adds two short timed courses. It
    ''' then builds one CourseCollection row per course through LoadBytes, sets up the scroll bar,
    ''' and fills the visible rows with LoadArrays.
    ''' </summary>
    Private Sub LoadCourses()
        Dim FirstMinIf0hrs As String

        If ERRORTRAP Then On Error Resume Next

        ReDim Courses(0)
        ReDim LocalBytes(2)
        ReDim CourseOvertime(0)

        Label3(0).Content = "Course 0"
        Label3(1).Content = "Not known."
        Label3(2).Content = "Not known."
        ' Visibility 2 is Collapsed in the WPF enumeration (0 is Visible, 1 is Hidden), so rows 4
        ' to 9 disappear until LoadArrays shows the ones in use; row 3 stays.
        For I = 0 To 2
            Label4(I).Visibility = 2
            Label5(I).Visibility = 2
            Label6(I).Visibility = 2
            Label7(I).Visibility = 2
            Label8(I).Visibility = 2
            Label9(I).Visibility = 2
            Rect4(I).Visibility = 2
            Rect5(I).Visibility = 2
            Rect6(I).Visibility = 2
            Rect7(I).Visibility = 2
            Rect8(I).Visibility = 2
            Rect9(I).Visibility = 2
        Next I
        'read the TAGREADER_OPTIONS file, in its NORMAL place
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & "TagReader_Options.txt") Then
            FILEOPENED = True
            FileOpen(READFILENUMBER, PARENTPATH & "\" & "TagReader_Options.txt", OpenMode.Input)
        End If
        KILLNOFILEMESSAGE = False

        If FILEOPENED = False Then
            MESSAGEACTIVE = True
            ' Without the options file, no course rows are built and the placeholder row stays.
            MsgBox("TagReader_Options file is empty. Run Event Setup.") ' this is a major error condition
        Else
            If Not EOF(READFILENUMBER) Then ' THE FIRST LINE IS ODD - - it may not be the first course
                CURRENT_LINE = LineInput(READFILENUMBER)
                Courses(UBound(Courses)) = CURRENT_LINE ' save this line even though it might already exist.
                ReDim Preserve Courses(UBound(Courses) + 1) ' courses is always one too big!
            End If

            Do While EOF(READFILENUMBER) = False
                CURRENT_LINE = LineInput(READFILENUMBER)
                ' Only lines starting with "Course #" become courses; every other line after the
                ' first is dropped.
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 8) = "Course #" Then ' only add courses actually
                    Courses(UBound(Courses)) = CURRENT_LINE
                    ReDim Preserve Courses(UBound(Courses) + 1)
                End If
            Loop

            FileClose(READFILENUMBER)

            ' Example at 10:14:40: One Minute runs from 10:15:00 to 10:16:00, and Five Minutes
            ' from 10:18:00 to 10:22:00, from GetNowPlusMinutes calls with AddMins 0, 1, 3 and 7.
            ' Stopping the tutorial clears EASYTUTORIAL before reloading, so these rows disappear.
            If EASYTUTORIAL Then
                AddMins = 0
                GetNowPlusMinutes()
                FirstMinIf0hrs = PlusTime
                AddMins = 1
                GetNowPlusMinutes()
                Courses(UBound(Courses)) = "Course #" & vbTab & "One Minute" & vbTab & FirstMinIf0hrs & vbTab & PlusTime & vbTab & "10" & vbTab & "1" & vbTab & "False" & vbTab & "00:01:00" & vbTab & "10" & vbTab & "Slowest Tag"
                ReDim Preserve Courses(UBound(Courses) + 1)
                AddMins = 3
                GetNowPlusMinutes()
                FirstMinIf0hrs = PlusTime
                AddMins = 7
                GetNowPlusMinutes()
                Courses(UBound(Courses)) = "Course #" & vbTab & "Five Minutes" & vbTab & FirstMinIf0hrs & vbTab & PlusTime & vbTab & "10" & vbTab & "3" & vbTab & "False" & vbTab & "00:05:00" & vbTab & "10" & vbTab & "Slowest Tag"
                ReDim Preserve Courses(UBound(Courses) + 1)
            End If
            ' Hidden (1) by default; made Visible (0) below only when there are at least eight
            ' courses.
            Vscroll1.Visibility = 1
            I = 1 ' ONE is the first course
            Do
                LoadBytes() ' LoadBytes does the label loading based on courses line count.
                I = I + 1
            Loop While I < UBound(Courses)
            If I > 8 Then
                Vscroll1.Visibility = 0
                Vscroll1.Maximum = UBound(Courses) - 7
                Vscroll1.Minimum = 1
                RogaineID.DoEvents()
            End If

            ' Paints the visible rows from the rows just built.
            LoadArrays()

            SUBMESSAGE = "BasicReader.LoadCourses"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub
    ''' <summary>
    ''' Builds CourseCollection(I) from Courses(I) for the current I. As the code reads BYTE0 after
    ''' successive StripToTab calls, the second result is the course name, the third the start, the
    ''' fourth the finish, the fifth is skipped, and the sixth is the overtime appended to
    ''' CourseOvertime.
    ''' </summary>
    Private Sub LoadBytes()
        If ERRORTRAP Then On Error Resume Next

        ReDim Preserve CourseOvertime(UBound(CourseOvertime) + 1)
        CURRENT_LINE = Courses(I)
        StripToTab()
        StripToTab()
        ' An empty name on the first row is shown as Course 0.
        If BYTE0 = ("") And I = 1 Then BYTE0 = "0"
        LocalBytes(0) = (" Course " & BYTE0)
        CourseOvertime(UBound(CourseOvertime)) = LocalBytes(0)
        StripToTab()
        ' AddMidnight appends a midnight time to a start or finish that has no time part.
        LocalBytes(1) = AddMidnight(BYTE0)
        StripToTab()
        LocalBytes(2) = AddMidnight(BYTE0)
        StripToTab() ' ignore always open
        StripToTab() ' overtime hrs
        CourseOvertime(UBound(CourseOvertime)) = CourseOvertime(UBound(CourseOvertime)) & "," & BYTE0
        'so I can call the results more easily according to the course index

        CourseCollection(I).MyLabels(0).Content = LocalBytes(0)
        ' The leading space on the time cells and on " Course " is part of the text that
        ' HighLightCourse and ColourLabels compare against.
        CourseCollection(I).MyLabels(1).Content = " " & LocalBytes(1)
        CourseCollection(I).MyLabels(2).Content = " " & LocalBytes(2)
        CourseCollection(I).MyLabels(0).BackGround = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        CourseCollection(I).MyLabels(1).BackGround = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        CourseCollection(I).MyLabels(2).BackGround = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        ' Only the name cell is marked Seen here; LoadArrays marks all three cells when the row is
        ' displayed.
        CourseCollection(I).MyLabels(0).Seen = True ' turns them on when first seen.
        NumberOfCourses = I

        SUBMESSAGE = "BasicReader.LoadBytes"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Chooses the help text for the first checked option, in order Option1 to Option5; with none
    ''' checked, Label13 is emptied and hidden.
    ''' </summary>
    Private Sub Label13Contents()
        If ERRORTRAP Then On Error Resume Next

        Dim MSG As String = ""
        Label13.Visibility = System.Windows.Visibility.Visible
        If Option1.IsChecked Then
            MSG = ("To correct for missed or failed Punches, wait until all Teams on a Course have been scored," & vbNewLine & _
                "click Punch Failure again, then re-read any Tag." & vbNewLine & "The Tag Reader window will open showing a button labelled Punch Failure..." & vbNewLine & _
                "When you click the PUNCH Failure Button, you will see a brown Window with two white text boxes in it." & vbNewLine & _
            "Enter the list of mising Punches in the Add this Punch box," & vbNewLine & _
            "And enter the list of team numbers in the To these Teams box, And click OK." & vbNewLine & _
            "The numbers should be separated by commas.")
        ElseIf Option2.IsChecked Then
            MSG = ("Click on the Alter Finish Time button to display the Tag Finish Time." & vbNewLine & _
                "Use the left And right Arrows Min <, Hr <, > Hr, > Min to alter the Tag's Finish time. " & vbNewLine & _
                "The effect of the changes shows immediately in the white SCORE Window." & vbNewLine & _
            "When the result is what you want, click the SAVE button, or CANCEL to go back.")
        ElseIf Option3.IsChecked Then
            MSG = ("Click the Insert BRIEF from Line 1 button," & vbNewLine & _
                "and use the up and down arrows to choose the line you want." & vbNewLine & _
            "The effect of the changes shows immediately in the white SCORE Window." & vbNewLine & _
            "When the result is what you want, click the SAVE button, or CANCEL to go back.")
        ElseIf Option4.IsChecked Then
            MSG = ("As a last resort, you can over-ride all scoring with a Manual addition." & vbNewLine & _
                "Enter the score you want to add in the Nil box. Negative numbers are allowed." & vbNewLine & _
            "The effect of the changes shows immediately in the white SCORE Window." & vbNewLine & _
            "When the result is what you want, click the SAVE button, or CANCEL to go back.")
        ElseIf Option5.IsChecked Then
            MSG = ("If a team has lost a Tag, and you believe them," & vbNewLine & _
            "you can replace the lost tag with a copy of another tag from the same team." & vbNewLine & _
            "Enter the team number in the box which opens." & vbNewLine)
        Else
            MSG = ("")
            Label13.Visibility = System.Windows.Visibility.Hidden
        End If
        Label13.Text = MSG
        SUBMESSAGE = "BasicReader.Label13Contents"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Feeds the tutorial's FalseTag to READ_TAGS as if it had been read. The last four characters
    ''' are converted with Alpha2Dec and Dec2Hex into TAGID, and the whole FalseTag goes into
    ''' CONDENSED before BasicOfflineTutor runs.
    ''' </summary>
    Private Sub TutorialNext()
        RogaineID.DoEvents()
        TAGIDALPHA = Right(FalseTag, 4)
        TAGID = Dec2Hex(Alpha2Dec(TAGIDALPHA).ToString)
        CONDENSED = FalseTag
        READ_TAGS.BasicOfflineTutor()
    End Sub
    Private Sub MnuTutorial_ClickHandler() Handles MnuTutorial.Click
        MnuTutorial_Click()
    End Sub
    ''' <summary>
    ''' The menu header text holds the tutorial state: START Tutorial means not running and STOP
    ''' Tutorial means running, and Form_Unload checks the same text. Starting opens a help dialog
    ''' and sets TeachIndex to 0, while the event swap itself happens later in DoNextTutor. Stopping
    ''' restores the backed-up event only if that swap took place.
    ''' </summary>
    Public Sub MnuTutorial_Click()

        Dim MSG As String
        Dim Filepath As String
        Dim EasyTeachFound As Boolean = False
        Dim MYWINDOW As Window
        If ERRORTRAP Then On Error Resume Next

        ReDim TeachCommand(0)
        Filepath = PARENTPATH & "\Archive\" & "EasyTeach.ach"
        EasyTeachFound = My.Computer.FileSystem.FileExists(Filepath)
        ' Without the archive, nothing changes and the header keeps its current text.
        If Not EasyTeachFound Then
            MSG = "The file EasyTeach.ach does not exist in the Archive subdirectory." & vbNewLine & _
                "You cannot run the tutorial without this file." & vbNewLine & vbNewLine & _
                "Contact your administrator, or download the file from the ARA Website or NZRA Website."
            MESSAGEACTIVE = True
            MsgBox(MSG)
        Else
            If MnuTutorial.Header.ToString = "START Tutorial" Then
                MnuTutorial.Header = "STOP Tutorial"
                EASYTUTORIAL = True
                ConnectHelpClicked = True
                ' Any open help dialog is closed first, so only the new one remains.
                For Each MYWINDOW In Application.Current.Windows
                    If MYWINDOW.Name = ("WPFHelpDialog") Then
                        MYWINDOW.Close()
                    End If
                Next
                HELP_DIALOG = New HelpDialog
                HELP_DIALOG.MyCancelButton.Content = "CLOSE"
                HELP_DIALOG.BackButton.Visibility = System.Windows.Visibility.Hidden
                HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Hidden

                HELP_DIALOG.CallingForm = Me
                HELP_DIALOG.NewTitle = "TUTORIAL HELP."
                HELP_DIALOG.Show()
                MSG = ""
                MSG = MSG & " This Tutorial will take a few minutes. Your current event will be backed up in an archive called EasyBack.ach and a tutorial event will be loaded." & vbNewLine
                MSG = MSG & " When you exit the tutorial, your existing event will be re-loaded again." & vbNewLine
                MSG = MSG & vbNewLine
                MSG = MSG & " You can run this Tutorial even while an event is underway, but any Tags you read during the tutorial will be ignored and must be re-read after exiting the tutorial." & vbNewLine
                MSG = MSG & vbNewLine
                MSG = MSG & " If you have a Reader connected, and a spare Tag, you must step through the tutorial by reading the tag." & vbNewLine
                MSG = MSG & " Any Tag will do, even an erased one, as it is used only to activate the reading process." & vbNewLine
                MSG = MSG & vbNewLine
                MSG = MSG & " If a Reader is not connected, you can still step through by  clicking the green  NEXT  button. " & vbNewLine
                MSG = MSG & vbNewLine
                MSG = MSG & " You can exit the Tutorial at any time from this Menu." & vbNewLine
                MSG = MSG & vbNewLine
                MSG = MSG & " Click NEXT to continue, then wait for files to load."
                CURRENT_LINE = MSG
                ' The introduction text is passed to LoadLinesDirect through CURRENT_LINE.
                HELP_DIALOG.LoadLinesDirect()
                ' TeachIndex 0 means no step has run yet; DoNextTutor treats 1 as the event swap.
                TeachIndex = 0
                TutorialLoaded = False ' Not yet
            Else

                MnuTutorial.Header = "START Tutorial"
                READ_TAGS.Close()
                ' EVENTNAME is set to EasyBack so the Save_As window loads the archive that
                ' DoNextTutor saved; the user's name from EventNameStore is put back and saved
                ' afterwards.
                If TutorialLoaded Then EVENTNAME = "EasyBack"
                If TutorialLoaded Then
                    LOADSAVE = "LOAD"
                    ShowSAVE_AS()

                    FORMINUSE = "EasyLoad" ' skips the Error Checking code in the Save_As window.
                    Save_Window.CommandLoad() 'LOADS THE BACKUP ACH FILE  EasyBack.ach

                    FORMINUSE = ""
                    EVENTNAME = EventNameStore
                    Save_Window.SaveEventName()
                    Save_Window.Close()

                    ' EASYTUTORIAL is cleared before LoadCourses, so the two tutorial courses are
                    ' not added again.
                    EASYTUTORIAL = False
                    EVENTNAME = EventNameStore
                    LoadCourses()

                    MSG = "This event is " & ROGAINE_ID.Title & "."
                    Label1.Content = MSG

                End If
                For Each MYWINDOW In Application.Current.Windows
                    If MYWINDOW.Name = ("WPFHelpDialog") Then
                        MYWINDOW.Close()
                    End If
                Next MYWINDOW
                ' READ_TAGS was closed above, so it is recreated and then hidden again.
                ShowREAD_TAGS()
                RogaineID.OpenForm = "WPFBasicReader"
                READ_TAGS.Hide()

                SUBMESSAGE = "BasicReader.nuTutorial_Click"
                If Err.Number Then ADDtoLOG()
            End If
        End If
    End Sub


    Public Sub ReturnFromHelpDialog()
        ' Clears the flag that MnuTutorial_Click set when it opened the help dialog.
        ConnectHelpClicked = False
    End Sub
    Private Sub Option1_ClickHandler() Handles Option1.Click
        Option1_Click()
    End Sub
    Private Sub Option1_Click()
        ' punch failure
        Label13Contents()
    End Sub
    Private Sub Option2_ClickHandler() Handles Option2.Click
        Option2_Click()
    End Sub
    Private Sub Option2_Click()
        ' alter a tag finish time
        Label13Contents()
    End Sub
    Private Sub Option3_ClickHandler() Handles Option3.Click
        Option3_Click()
    End Sub
    Private Sub Option3_Click()
        ' choose an alternative brief punch
        Label13Contents()
    End Sub
    Private Sub Option4_ClickHandler() Handles Option4.Click
        Option4_Click()
    End Sub
    Private Sub Option4_Click()
        ' total score override
        Label13Contents()
    End Sub
    Private Sub Option5_ClickHandler() Handles Option5.Click
        Option5_Click()
    End Sub
    Private Sub Option5_Click()
        ' make a copy of a tag for a lost tag
        Label13Contents()
    End Sub
    ''' <summary>
    ''' Prints two reports for CourseToPrint through RESULT_S, the winners list and then all
    ''' results, with Check2 forced on and PRINTDEBUG forced False. Both settings are put back
    ''' afterwards, and the clicked row's name cell returns to the neutral colour.
    ''' </summary>
    Private Sub PrintIt()
        Dim Setting As Boolean

        If ERRORTRAP Then On Error Resume Next

        ' Rolling results are refreshed first when ROLLINGDISPLAY is set.
        If ROLLINGDISPLAY Then READ_TAGS.RollingResults()
        Setting = False
        ' Setting records whether Check2 was already on, so it is switched off again only if this
        ' method turned it on.
        If RESULT_S.Check2.IsChecked Then Setting = True
        If Not Setting Then RESULT_S.Check2.IsChecked = True
        CourseToPrint = (StripLeadingSpaces(CourseToPrint))
        Label24.Content = ("Printing " & CourseToPrint)
        Label24.Visibility = System.Windows.Visibility.Visible
        Label24.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 128))
        RogaineID.DoEvents()
        ' DebugStatus keeps the caller's PRINTDEBUG value so it can be restored after both prints.
        DebugStatus = PRINTDEBUG
        PRINTDEBUG = False
        RESULT_S.Show()

        RESULT_S.MnuWinners_Click() ' just for winners list
        RESULT_S.PrintThisCourse(CourseToPrint)
        Beep()

        RESULT_S.MnuAllResults_Click()

        RESULT_S.PrintThisCourse(CourseToPrint)
        Beep()

        Label24.Content = ("")
        Label24.Visibility = System.Windows.Visibility.Hidden

        Label24.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))

        PRINTDEBUG = DebugStatus
        RESULT_S.Hide()

        If Not Setting Then
            RESULT_S.Check2.IsChecked = False ' set to previous setting
        End If

        ' PrintingLabel selects which row's name cell to restore; any other value leaves all rows
        ' as they are.
        Select Case PrintingLabel
            Case "Label3"
                Label3_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label4"
                Label4_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label5"
                Label5_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label6"
                Label6_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label7"
                Label7_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label8"
                Label8_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            Case "Label9"
                Label9_0.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        End Select
        RogaineID.DoEvents()
        SUBMESSAGE = "BasicReader.PrintIt"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub Timer1_TimerHandler()
        Timer1_Timer()
    End Sub
    ''' <summary>
    ''' Runs every 100 ms. On the first tick of each new second it refreshes the date and time
    ''' labels, CurrentTime and EvenOrOdd, recolours the course rows and moves the three clock
    ''' hands. On every even tick it also flashes Label25 while WarningToggle is set.
    ''' </summary>
    Private Sub Timer1_Timer()
        Dim SecondChars As String
        Dim HourChars As Integer
        If ERRORTRAP Then On Error Resume Next

        TenthsOfSeconds += 1
        ' HourChars holds the current second, 0 to 59.
        HourChars = Now.Second
        Dim Minute As Integer
        Dim Hour As Integer
        Minute = Now.Minute
        Hour = Now.Hour
        Dim MinuteAngle As Double
        Dim SecondsAngle As Double
        Dim xx As Integer
        Dim yy As Integer

        ' When the second changes, the tick count restarts at 0, so the Mod 10 test below passes
        ' on the first tick of each second even if ticks drift.
        If HourChars <> PreviousSecond Then
            TenthsOfSeconds = 0
            PreviousSecond = HourChars
        End If

        If (TenthsOfSeconds Mod 10) = 0 Then
            TenthsOfSeconds = 0
            Label26.Content = CStr(DateValue(Now.ToString))
            SecondChars = CStr(TimeValue(Now.ToString))
            Label20.Content = NZtoAussie(SecondChars)
            ' CurrentTime is assigned from text, so it is parsed with the current culture's date
            ' format.
            CurrentTime = Label26.Content.ToString & " " & Label20.Content.ToString
            If HourChars Mod 2 = 0 Then
                EvenOrOdd = True
            Else
                EvenOrOdd = False
            End If

            ' Recolours the rows using the CurrentTime and EvenOrOdd just set.
            ColourCourseTimes()

            ' HOUR HAND
            If Hour > 11 Then Hour = Hour - 12

            ' The angle is in radians, clockwise from 12: π × (2h/12 + m/360) turns 2π per 12
            ' hours plus 2π per 720 minutes. Example at 3:30: π × (0.5 + 0.0833) ≈ 1.833 radians,
            ' which is 105 degrees.
            MinuteAngle = 3.14159265358979 * (((Hour * 2) / 12) + (Minute / 360))
            xx = CInt(HoursLength * Math.Sin(MinuteAngle))
            yy = CInt(HoursLength * Math.Cos(MinuteAngle))
            ' Sin gives the sideways offset and Cos the upward offset; Y is subtracted because
            ' screen Y grows downward.
            HoursLine.X1 = HoursX + xx
            HoursLine.Y1 = HoursY - yy


            ' MINUTE HAND
            MinuteAngle = 3.14159265358979 * ((Minute / 30) + (HourChars / 1800))
            ' The minute angle π × (m/30 + s/1800) turns 2π per 60 minutes, with the seconds added
            ' in. At 15 minutes and 0 seconds it is π/2, so the tip sits 40 right of the centre,
            ' at 930,130.
            xx = CInt(MinutesLength * Math.Sin(MinuteAngle))
            yy = CInt(MinutesLength * Math.Cos(MinuteAngle))
            MinutesLine.X1 = MinutesX + xx
            MinutesLine.Y1 = MinutesY - yy


            ' SECOND HAND
            SecondsAngle = 3.14159265358979 * HourChars / 30
            ' The second angle π × s/30 turns 2π per minute. At 15 seconds, xx = 64 and yy = 0, so
            ' the tip sits at 954,130.
            xx = CInt((SecondsLength * Math.Sin(SecondsAngle)))
            yy = CInt((SecondsLength * Math.Cos(SecondsAngle)))
            SecondsLine.X1 = SecondsX + xx
            SecondsLine.Y1 = SecondsY - yy

        End If
        ' Runs on every even tick, so the colours swap every 200 ms. The brush text comparison
        ' tells whether the background is currently red; red swaps to black with white text, and
        ' anything else to red with black text.
        If WarningToggle Then
            If (TenthsOfSeconds Mod 2) = 0 Then
                MYBRUSH = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 0))
                If Label25.Background.ToString = MYBRUSH.ToString Then
                    Label25.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 0))
                    Label25.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                Else
                    Label25.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 0))
                    Label25.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 0))
                End If
            End If
        End If
        SUBMESSAGE = "BasicReader.Timer1_Timer"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Busy-waits on the UI thread, for up to about one and a half seconds, so that Timer1 is
    ''' enabled just after a second boundary.
    ''' </summary>
    Private Sub Synchronise()
        Dim TenUnit As Long
        Dim OneUnit As Integer
        Dim OneSecond As Date
        If ERRORTRAP Then On Error Resume Next

        Timer1.IsEnabled = False ' stop the timer
        'we need to synch up with the bottom unit of the second.
        OneSecond = Nothing
        ' Ticks count 100 ns units, so Ticks Mod 10,000,000 is the position inside the current
        ' second, and dividing by 100,000 rounds it to hundredths, from 0 to 100. Example: a
        ' remainder of 3,456,789 gives 35, which is still in the first half.
        TenUnit = Date.Now.Ticks
        OneUnit = TenUnit Mod 10000000
        OneUnit = Math.Round(OneUnit / 100000)
        ' wait for the second half of the second
        Do While OneUnit < 50
            TenUnit = Date.Now.Ticks
            OneUnit = TenUnit Mod 10000000
            OneUnit = Math.Round(OneUnit / 100000)
        Loop
        ' wait until the start of the next second
        Do While OneUnit <> 2
            TenUnit = Date.Now.Ticks
            OneUnit = TenUnit Mod 10000000
            OneUnit = Math.Round(OneUnit / 100000)
            ' Values from 3 to 9 count as 2, so a poll that misses exactly 2 still ends the wait
            ' within the first tenth of the second.
            If OneUnit > 2 And OneUnit < 10 Then OneUnit = 2
        Loop
        ' Enabling starts the 100 ms ticks from this point, just after the boundary.
        Timer1.IsEnabled = True
        EIGHTHSOFSECONDS = 0
        OneSecond.AddTicks(TenUnit)
        SUBMESSAGE = "BasicReader.Synchronise"
        If Err.Number Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Turns yellow the name cell of the first visible row whose text is " Course " plus
    ''' CourseFromReadTags; names containing chain or either are never highlighted. Only rows on
    ''' screen are checked, and LoadArrays replaces each background with the stored cell colour, so
    ''' the highlight does not survive scrolling.
    ''' </summary>
    Public Sub HighLightCourse()
        Dim TargetLabel As String

        If ERRORTRAP Then On Error Resume Next

        If CourseFromReadTags = "0" Then CourseFromReadTags = "Default Course 0"

        TargetLabel = " Course " & CourseFromReadTags
        If InStr(1, CourseFromReadTags, "chain", vbTextCompare) <> 0 Then Exit Sub
        If InStr(1, CourseFromReadTags, "either", vbTextCompare) <> 0 Then Exit Sub
        If Label3(0).Content.ToString = TargetLabel Then
            Label3(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label4(0).Content.ToString = TargetLabel Then
            Label4(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label5(0).Content.ToString = TargetLabel Then
            Label5(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label6(0).Content.ToString = TargetLabel Then
            Label6(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label7(0).Content.ToString = TargetLabel Then
            Label7(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label8(0).Content.ToString = TargetLabel Then
            Label8(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        ElseIf Label9(0).Content.ToString = TargetLabel Then
            Label9(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
        End If

        SUBMESSAGE = "BasicReader.HighLightCourse"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Returns the name cell of every visible row to the neutral colour, undoing HighLightCourse
    ''' and any leftover print marking.
    ''' </summary>
    Public Sub LowLightCourse()
        If ERRORTRAP Then On Error Resume Next

        Label3(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label4(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label5(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label6(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label7(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label8(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        Label9(0).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        SUBMESSAGE = "BasicReader.LowLightCourse"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Each scroll change repaints the seven visible rows from the new first row.
    ''' </summary>
    Private Sub VScroll1_Change() Handles Vscroll1.Scroll
        LoadArrays()
    End Sub
    ''' <summary>
    ''' Copies up to seven CourseCollection rows, starting at LabelRowIndex, into ScrollCells slots
    ''' 3 to 9, then paints Label3 to Label9 and their rectangles from those slots. A cell with Seen
    ''' False is collapsed; otherwise it is shown with its stored background and text. Example: ten
    ''' courses with the scroll bar at 4 show rows 4 to 10, with row 4 in Label3.
    ''' </summary>
    Private Sub LoadArrays()
        Dim HighestRow As Integer
        Dim I As Integer
        Dim Colctr As Integer
        If ERRORTRAP Then On Error Resume Next
        LabelRowIndex = 1
        HighestRow = NumberOfCourses
        If NumberOfCourses > 7 Then
            LabelRowIndex = Vscroll1.Value ' row to start scroll
            HighestRow = LabelRowIndex + 6 ' display 7 rows at one time
            If HighestRow > NumberOfCourses Then HighestRow = NumberOfCourses
        End If ' else it is the default start rowindex
        For I = LabelRowIndex To HighestRow ' scrolled rows
            CourseCollection(I).MyLabels(0).Seen = True
            CourseCollection(I).MyLabels(1).Seen = True
            CourseCollection(I).MyLabels(2).Seen = True
            ' 3 + I - LabelRowIndex maps the first shown row to slot 3. The copy shares the
            ' MyLabels array, so the Seen flags set just above are the ones read below.
            ScrollCells(3 + I - LabelRowIndex) = CourseCollection(I)
        Next I


        ' With fewer than seven courses, the leftover slots are marked unseen so their rows
        ' collapse. Example: four courses clear slots 7 to 9 (Label7 to Label9). A slot that still
        ' shares an array with a CourseCollection row clears that row's flags too.
        If NumberOfCourses < 7 Then
            For I = NumberOfCourses + 1 To 7
                ScrollCells(I + 2).MyLabels(0).Seen = False ' clear the rows that are not used
                ScrollCells(I + 2).MyLabels(1).Seen = False
                ScrollCells(I + 2).MyLabels(2).Seen = False
            Next I
        End If

        ' Each of the seven blocks below paints one row; they differ only in the slot and in the
        ' Label and Rect arrays used.
        ScrollRowIndex = 3
        For Colctr = 0 To 2
            'for the three columns across the screen.
            'if not seen then Hide the label AND rectangle.
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen Then
                ' Collapsed (2) hides both the label and its rectangle; Visible (0) shows them.
                Label3(Colctr).Visibility = 2
                Rect3(Colctr).Visibility = 2
            Else
                Label3(Colctr).Visibility = 0
                Rect3(Colctr).Visibility = 0
            End If
            Label3(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label3(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr

        ScrollRowIndex = ScrollRowIndex + 1
        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen Then
                Label4(Colctr).Visibility = 2
                Rect4(Colctr).Visibility = 2
            Else
                Label4(Colctr).Visibility = 0
                Rect4(Colctr).Visibility = 0
            End If

            Label4(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label4(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1

        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen Then
                Label5(Colctr).Visibility = 2
                Rect5(Colctr).Visibility = 2
            Else
                Label5(Colctr).Visibility = 0
                Rect5(Colctr).Visibility = 0
            End If

            Label5(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label5(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content

        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1

        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen = True Then
                Label6(Colctr).Visibility = 2
                Rect6(Colctr).Visibility = 2
            Else
                Label6(Colctr).Visibility = 0
                Rect6(Colctr).Visibility = 0
            End If
            Label6(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label6(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1

        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen = True Then
                Label7(Colctr).Visibility = 2
                Rect7(Colctr).Visibility = 2
            Else
                Label7(Colctr).Visibility = 0
                Rect7(Colctr).Visibility = 0
            End If
            Label7(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label7(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1

        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen = True Then
                Label8(Colctr).Visibility = 2
                Rect8(Colctr).Visibility = 2
            Else
                Label8(Colctr).Visibility = 0
                Rect8(Colctr).Visibility = 0
            End If
            Label8(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label8(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1

        For Colctr = 0 To 2
            If Not ScrollCells(ScrollRowIndex).MyLabels(Colctr).Seen Then
                Label9(Colctr).Visibility = 2
                Rect9(Colctr).Visibility = 2
            Else
                Label9(Colctr).Visibility = 0
                Rect9(Colctr).Visibility = 0
            End If
            Label9(Colctr).Background = ScrollCells(ScrollRowIndex).MyLabels(Colctr).BackGround
            Label9(Colctr).Content = ScrollCells(ScrollRowIndex).MyLabels(Colctr).Content
        Next Colctr
        ScrollRowIndex = ScrollRowIndex + 1
        SUBMESSAGE = "BasicReader.LoadArrays"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Points LabelName at each row's Label array in turn and runs ColourLabels, so all seven
    ''' visible rows are recoloured once per second.
    ''' </summary>
    Private Sub ColourCourseTimes()
        'Look at the course times and colour the labels for courses which are starting, running or in overtime.
        Dim OvertimeString As String

        If ERRORTRAP Then On Error Resume Next


        OvertimeString = CurrentTime
        OvertimeString = NZtoAussie(OvertimeString)

        LabelName = Label3
        ColourLabels()
        LabelName = Label4
        ColourLabels()
        LabelName = Label5
        ColourLabels()
        LabelName = Label6
        ColourLabels()
        LabelName = Label7
        ColourLabels()
        LabelName = Label8
        ColourLabels()
        LabelName = Label9
        ColourLabels()
        SUBMESSAGE = "BasicReader.ColourCourseTimes"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Colours the start and finish cells of the row in LabelName from CurrentTime. The start
    ''' blinks yellow in the 15 minutes before it and turns green once the course has started. The
    ''' finish turns red from the finish time until the course's overtime minutes have passed, and
    ''' shows green while the course has started but not finished. Example with start 9:00, finish
    ''' 15:00 and overtime 30: at 8:50 the start blinks, at 10:00 both are green, at 15:10 the
    ''' finish is red, and at 15:40 both are neutral.
    ''' </summary>
    Private Sub ColourLabels()
        Dim TheSeconds As Long
        Dim SearchText As String
        Dim I As Integer
        Dim Overtime As String
        Dim Colon As Integer
        Dim ColourLabel3 As Boolean

        If ERRORTRAP Then On Error Resume Next
        ' An empty row is left as it is.
        If LabelName(0).Content Is Nothing Then Exit Sub
        SearchText = LabelName(0).Content.ToString()
        ColourLabel3 = False
        Overtime = "0" ' if not found then no over time is mentioned in spreadsheet.
        ' The first CourseOvertime entry that contains the name text, ignoring case, supplies the
        ' text after its comma. With no match the overtime is 0, and the finish cell then cannot
        ' turn red, because the range 0 ≤ t < 0 is empty.
        For I = 1 To UBound(CourseOvertime)
            Overtime = CourseOvertime(I)
            If InStr(1, Overtime, SearchText, vbTextCompare) Then
                Colon = InStr(1, Overtime, ",", vbBinaryCompare)
                If Colon Then
                    Overtime = Right(Overtime, Len(Overtime) - Colon)
                    ColourLabel3 = True
                    Exit For
                End If
            End If
        Next
        If ColourLabel3 = False Then Overtime = "0"

        'Now figure out the colourings of the start time.
        LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))

        ColourLabel3 = False
        ' Text that is not a date, such as Not known., leaves the cell neutral.
        If IsDate(LabelName(1).Content) Then
            ' At exactly 0 seconds the yellow test also passes, but the green test below overrides
            ' it.
            TheSeconds = DateDiff("s", CurrentTime, CDate(LabelName(1).Content))
            If TheSeconds >= 0 And TheSeconds < (15 * 60) Then ' flash yellow in the 15 minutes before the start.
                If EvenOrOdd = True Then
                    LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 0))
                Else
                    LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
                End If
            End If
            If TheSeconds <= 0 Then
                LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 192, 0))
                ColourLabel3 = True ' the course has started - GREEN
            End If

        End If

        'now the finish time
        LabelName(2).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        If IsDate(LabelName(2).Content) Then
            TheSeconds = DateDiff("s", CDate(LabelName(2).Content), CurrentTime) ' positive if currenttime is > then finishing time.

            If TheSeconds >= 0 And TheSeconds < (CLng(Val(Overtime)) * 60) Then 'RED at FINISH time and OFF when the overtime runs out
                LabelName(2).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 0, 0))
                LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            End If
            ' ColourLabel3 was set above only when the start time has passed.
            If TheSeconds < 0 And ColourLabel3 Then
                LabelName(2).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 192, 0))
            End If
            If TheSeconds >= 0 Then
                LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            End If



        End If
        ' A row whose name contains chain, ignoring case, is always shown neutral, whatever its
        ' times.
        If InStr(1, LabelName(0).Content.ToString, "chain", vbTextCompare) Then
            LabelName(1).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
            LabelName(2).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 192, 160))
        End If
        SUBMESSAGE = "BasicReader.ColourLabels"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub GetNowPlusMinutes()
        ' gets the start of the next minute, and that time plus AddMins minutes.
        Dim NowMINUTES As Integer
        Dim NowHOURS As Integer
        Dim NowSECONDS As Integer
        Dim SUPERTIME As Date
        Dim TimeNow As Date
        Dim ADDTHEMINS As Date
        If ERRORTRAP Then On Error Resume Next

        NowSECONDS = Now.Second
        NowMINUTES = Now.Minute
        NowHOURS = Now.Hour
        Dim T1 As Integer
        Dim T2 As Integer
        Dim T3 As Integer
        T1 = Now.Day
        T2 = Now.Month
        T3 = Now.Year
        ' Example: at 10:14:40 with AddMins 3, NowTime is for 10:15:00 and PlusTime for 10:18:00.
        ' Seconds are always "00".
        ' The date text is built day/month/year and read back by CDate under the current culture;
        ' one minute is then added, so minute 59 carries into the next hour and day.
        SUPERTIME = T1 & "/" & T2 & "/" & T3 & " " & NowHOURS & ":" & NowMINUTES & ":" & "00"
        SUPERTIME = DateAdd(DateInterval.Minute, 1, SUPERTIME)
        ' NowTime and PlusTime both come from the same next-minute value, which keeps PlusTime
        ' exactly AddMins after NowTime.
        NowTime = NZtoAussie(SUPERTIME)
        TimeNow = CDate(SUPERTIME)
        ADDTHEMINS = DateAdd(DateInterval.Minute, AddMins, TimeNow)
        PlusTime = NZtoAussie(ADDTHEMINS)
        SUBMESSAGE = "BasicReader.GetNowPlusMinutes"
        If Err.Number Then ADDtoLOG()
    End Sub
    Public Sub DoNextTutor()
        Dim TEACH1 As Integer
        Dim FILENUMBER As Integer
        Dim PrepText As String
        Dim TheCourse As String
        Dim EasyTeachFound As Boolean
        Dim LOCALBOOL As Boolean
        Dim LOCALINT As Integer

        If ERRORTRAP Then On Error Resume Next


        If TeachIndex = 1 Then
            ' READ_TAGS is closed before the events are swapped and is recreated near the end of
            ' this branch.
            READ_TAGS.Close()

            ' deal with backing up current event first
            FILENUMBER = FreeFile()
            PrepText = ""
            PrepText = PrepText & " Your existing event is being saved, and the tutorial loaded. This may take a while." & vbNewLine
            PrepText = PrepText & vbNewLine
            PrepText = PrepText & " The Tutorial has five courses. The last two will not have any teams in them." & vbNewLine
            HELP_DIALOG.Label1.Text = PrepText
            HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Hidden
            RogaineID.DoEvents()

            For Each MYWINDOW As Window In Application.Current.Windows
                If MYWINDOW.Name = ("WPFSave_As") Then
                    MYWINDOW.Close()
                End If
            Next MYWINDOW
            ROGAINE_ID.ClearAll()
            LOADSAVE = "SAVEAS"
            ' The current event name is kept in EventNameStore before the event is saved as
            ' EasyBack; MnuTutorial_Click later restores from that archive and name.
            EventNameStore = EVENTNAME
            EVENTNAME = "EasyBack"
            ShowSAVE_AS()
            Save_Window.Command1_Click()
            RogaineID.OpenForm = "WPFBasicReader"
            RogaineID.DoEvents()
            EVENTNAME = "EasyTeach"
            LOADSAVE = "LOAD"
            ShowSAVE_AS()
            FORMINUSE = "EasyLoad"
            'EasyLoad skips the error checking in the Save_As window, so the code just opens the eventname.ach
            Save_Window.Form_Activate()
            Save_Window.CommandLoad() 'LOADS THE ACH FILE  EasyTeach.ach
            FORMINUSE = ""
            ' From here on, stopping the tutorial reloads EasyBack.
            TutorialLoaded = True
            RogaineID.DoEvents()

            KILLNOFILEMESSAGE = True
            FILEOPENED = False
            READFILENUMBER = FreeFile()
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & "EasyHelp_Options.txt") Then
                FILEOPENED = True
                FileOpen(READFILENUMBER, PARENTPATH & "\" & "EasyHelp_Options.txt", OpenMode.Input)
            End If
            KILLNOFILEMESSAGE = False
            If FILEOPENED = True Then ' was the tutor event saved?
                Do While EOF(FILENUMBER) = False
                    CURRENT_LINE = LineInput(FILENUMBER)
                    ReDim Preserve TeachCommand(UBound(TeachCommand) + 1)
                    TeachCommand(UBound(TeachCommand)) = CURRENT_LINE
                Loop
                FileClose(FILENUMBER)

            Else
                MESSAGEACTIVE = True
                ' Without the script file the tutorial is stopped at once through
                ' MnuTutorial_Click. TutorialLoaded is already True, so that also reloads the
                ' saved event.
                MsgBox("Can't find file EasyHelp_Options.txt. Your Easyteach.ach file is out of date.")
                MnuTutorial_Click() ' end the tutorial - no help file
                Exit Sub
            End If

            ' Reloading now picks up the tutorial event's courses, plus the two timed ones added
            ' while EASYTUTORIAL is set.
            LoadCourses()
            TheCourse = "This event is " & ROGAINE_ID.Title & "."
            Label1.Content = TheCourse
            RogaineID.OpenForm = ("WPFBasicReader")
            PrepText = PrepText & vbNewLine & vbNewLine & vbNewLine
            PrepText = PrepText & "         Click NEXT now."
            HELP_DIALOG.Label1.Text = PrepText
            SPEAK("ding")
            ShowREAD_TAGS()
            RogaineID.OpenForm = "WPFBasicReader"
            READ_TAGS.Hide()
            HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Visible
        Else
            ' TeachIndex is kept between 1 and the last script line before the backward walk.
            If TeachIndex > UBound(TeachCommand) Then TeachIndex = UBound(TeachCommand)
            If TeachIndex = 0 Then TeachIndex = 1
            ReDim ThisCommandLines(0)
            EasyTeachFound = False
            ' The walk tests each line before stepping back, so when TeachIndex already sits on a
            ' marker, that line starts the step. Only a tag marker sets EasyTeachFound, which
            ' later reads the false tag when no reader is connected.
            Do
                CURRENT_LINE = TeachCommand(TeachIndex)
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "tes" Then
                    Exit Do ' do not permit going past this level.
                End If
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "tag" Then
                    EasyTeachFound = True
                    Exit Do ' do not permit going past this level.
                End If
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "exi" Then
                    Exit Do
                End If
                TeachIndex = TeachIndex - 1
                If TeachIndex = 1 Then Exit Do
            Loop
            OldTextIndex = TeachIndex
            ' now the tutorial step is defined
            Do
                ' The first line added is the marker line found above. TeachIndex is left on the
                ' marker that ends the step, or on the last line, so the next call starts from
                ' there.
                ReDim Preserve ThisCommandLines(UBound(ThisCommandLines) + 1)
                ThisCommandLines(UBound(ThisCommandLines)) = CURRENT_LINE
                If TeachIndex = UBound(TeachCommand) Then Exit Do
                TeachIndex = TeachIndex + 1
                CURRENT_LINE = TeachCommand(TeachIndex)
                LOCALBOOL = False
                If InStr(CURRENT_LINE, "Read your TAG again") Then LOCALBOOL = True
                If InStr(CURRENT_LINE, "Read the next Tag") Then LOCALBOOL = True
                ' Without a reader connection, a line asking for a tag read keeps its first nine
                ' characters and has "Click NEXT to continue." appended instead.
                If LOCALBOOL And Not COMCONNECTED Then CURRENT_LINE = (Microsoft.VisualBasic.Left(CURRENT_LINE, 9) & "Click NEXT to continue.")
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "tes" Then
                    Exit Do
                End If
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "tag" Then
                    Exit Do  ' so we can inject the false tag
                End If
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "exi" Then
                    Exit Do
                End If
            Loop

            HELP_DIALOG.Label1.Text = ""
            For TEACH1 = 1 To UBound(ThisCommandLines)
                CURRENT_LINE = ThisCommandLines(TEACH1)

                ' For show lines, everything after the first four characters is appended to the
                ' dialog text, one line each.
                If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "sho" Then
                    'if seen "show " then show text up to end of line.
                    CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Microsoft.VisualBasic.Len(CURRENT_LINE) - 4)
                    HELP_DIALOG.Label1.Text = HELP_DIALOG.Label1.Text & CURRENT_LINE & vbNewLine
                ElseIf Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "tag" Then
                    'replace next tag read with following content of this line.
                    LOCALINT = InStr(4, CURRENT_LINE, " ", vbBinaryCompare)
                    FalseTag = Microsoft.VisualBasic.Right(CURRENT_LINE, Microsoft.VisualBasic.Len(CURRENT_LINE) - LOCALINT)
                ElseIf Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "exe" Then
                    ' For exe lines, the number after the first space from character 4 onward
                    ' becomes TeachCase; Val gives 0 for text that is not a number.
                    LOCALINT = InStr(4, CURRENT_LINE, " ", vbBinaryCompare)
                    TeachCase = Val(Microsoft.VisualBasic.Right(CURRENT_LINE, Microsoft.VisualBasic.Len(CURRENT_LINE) - LOCALINT)) ' this is the case
                    TutorExecase()
                End If
            Next TEACH1
            ' Without a reader, the NEXT button is shown, print suppression follows MnuDontPrint,
            ' and a step that began with a tag marker reads FalseTag through TutorialNext.
            If Not COMCONNECTED Then
                HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Visible
                If MnuDontPrint.IsChecked Then

                    READ_TAGS.KillPrint.Visibility = System.Windows.Visibility.Visible
                    PRINTDEBUG = True
                    If Not READ_TAGS.MnuDummyPrint.IsChecked Then READ_TAGS.MnuDummyPrint.IsChecked = True
                End If
                If EasyTeachFound Then TutorialNext()
            End If
            SUBMESSAGE = "BasicReader.DoNextTutor"
            If Err.Number Then ADDtoLOG()
        End If


    End Sub

    ''' <summary>
    ''' Closes any open WPFSave_As window and shows a fresh Save_As with Command1 and Command2
    ''' hidden and CallingForm set to this window. It always returns True.
    ''' </summary>
    Private Function ShowSAVE_AS() As Boolean
        ShowSAVE_AS = True
        For Each MYWINDOW As Window In Application.Current.Windows
            If MYWINDOW.Name = ("WPFSave_As") Then
                MYWINDOW.Close() ' so it only creates one SAVE_Window object.
            End If
        Next MYWINDOW
        Save_Window = New Save_As
        Save_Window.Command1.Visibility = System.Windows.Visibility.Hidden ' Save Button is HIDDEN
        Save_Window.Command2.Visibility = System.Windows.Visibility.Hidden ' Close Button is HIDDEN
        Save_Window.CallingForm = Me
        Save_Window.Show()

    End Function
    ''' <summary>
    ''' Returns True when a window named WPFReadTags was already open. A new ReadTags is created
    ''' when none is open or when the global reference is Nothing, and the window is then shown.
    ''' </summary>
    Private Function ShowREAD_TAGS() As Boolean
        ShowREAD_TAGS = False
        For Each MYWINDOW As Window In Application.Current.Windows
            If MYWINDOW.Name = ("WPFReadTags") Then ShowREAD_TAGS = True
        Next MYWINDOW
        If Not ShowREAD_TAGS Then READ_TAGS = New ReadTags
        If READ_TAGS Is Nothing Then READ_TAGS = New ReadTags
        READ_TAGS.Show()
    End Function
    ''' <summary>
    ''' Acts on the exe case number: 2 hides NEXT, 5 shows it, 3 and 4 replace the dialog text, and
    ''' 6 steps TeachIndex back by one line. Case 1 and any other value do nothing.
    ''' </summary>
    Private Sub TutorExecase()
        If ERRORTRAP Then On Error Resume Next

        Select Case TeachCase
            Case 2
                HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Hidden
            Case 3 ' Read tag again
                HELP_DIALOG.Label1.Text = "    Keep reading the Tag to continue, just like a real event. "
            Case 4
                HELP_DIALOG.Label1.Text = ""
            Case 5
                HELP_DIALOG.NextButton.Visibility = System.Windows.Visibility.Visible
            Case 6 ' go back one step.
                TeachIndex = TeachIndex - 1
            Case 1
        End Select
        SUBMESSAGE = "BasicReader.TutorExecase"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Appends " 00:00:00 AM" when there is no space at or after character 5, so a bare date such
    ''' as d/m/yyyy gets midnight, while a value that already has a time part after a space is left
    ''' unchanged.
    ''' </summary>
    Private Function AddMidnight(ByVal LineIn As String) As String
        AddMidnight = LineIn
        If InStr(5, LineIn, " ", vbBinaryCompare) = 0 Then
            AddMidnight = AddMidnight & " 00:00:00 AM"
        End If
    End Function
    ''' <summary>
    ''' The same delay-then-send sequence that the punch modes use when returning to tag reading.
    ''' </summary>
    Public Sub StartReader()
        Delay(200)
        OUTPUT_LINE = "*T"
        SendLine()
    End Sub
    Private Sub BasicReader_PreviewStylusButtonUp(sender As Object, e As StylusButtonEventArgs) Handles Me.PreviewStylusButtonUp

    End Sub

End Class
