' Lets the user program punches from a WPF window. It works through one set of shared global flags
' and arrays rather than through fields of its own. Serial input goes from RXInterrupt to
' ProcessBuffer, which updates HavePunch and STATECOUNTER and then calls PunchConnected.
' Timer1_Timer shows the running clock and blinks the warning frames and course boxes. The sixteen
' course-restriction boxes Text8(0) to Text8(15) are checked and packed by Text8_LostFocus and
' ClearBlankBoxes. Closing the window goes from CloseForm through Close to the Closed handler
' CloseMe, which saves the log and closes the helper windows.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Ports
Imports System.Printing
Imports System.Drawing
Imports System.Windows.Xps
Imports System.Windows.Documents.FixedPage
Imports System.Windows.Media.Animation


Partial Public Class SetupPunches
    Inherits System.Windows.Window

    Public Sub CloseForm() 'called by  RogaineIDFORM
        ' When ERRORTRAP is set, a failing statement is skipped and the next one runs. The routine
        ' then logs once at its end through ADDtoLOG, with SUBMESSAGE naming it; most routines
        ' here follow the same pattern.
        If ERRORTRAP Then On Error Resume Next
        If SetUpPunchesChanged Then
            MESSAGEACTIVE = True
            Reply = MsgBox("EVENT START TIME changed. SAVE CHANGES ?", MsgBoxStyle.YesNoCancel, "* EVENT CHANGED ****")
            ' Yes copies DTPicker2 into WINDOWPICKER before saving. No skips saving and closes.
            ' Cancel clears RogaineID.QuitButton, keeps the changed flag set and leaves the window
            ' open.
            If Reply = vbYes Then
                WINDOWPICKER = DTPicker2
                SavePunchOptions()
            ElseIf Reply = vbCancel Then
                RogaineID.QuitButton = False
                SetUpPunchesChanged = True
                Exit Sub
            End If
        End If

        ' Close raises the Closed event, so CloseMe runs before the rest of this routine
        ' continues.
        Close()
        SUBMESSAGE = "CloseForm"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Close_Form() Handles Me.Closed
        CloseMe()
    End Sub
    Private Sub CloseMe()
        If ERRORTRAP Then On Error Resume Next
        ' Calibration results are saved only when calibration is running and the calibrate option
        ' is still selected. INCALIBRATION is then cleared whatever happened.
        If INCALIBRATION = True And Option6.IsChecked = True Then SaveCalibrationResults()
        INCALIBRATION = False
        For Each FORM As System.Windows.Window In System.Windows.Application.Current.Windows
            If FORM.Name = "WPFDaylight" Then
                FORM.Close()
            End If
        Next
        ' QuitUsed is a one-shot flag: Command9_Click runs unless a quit path set it, and it is
        ' reset here for the next close.
        If QuitUsed = False Then
            Command9_Click()
        End If
        QuitUsed = False
        Timer1.IsEnabled = False
        ' The reset line goes out only while the port is open, so closing with no interface
        ' attached sends nothing.
        If RogaineID.MyPort.IsOpen = True Then
            OUTPUT_LINE = "B100" ' abort read,reset even if not read state
            SendLineLF()
        End If
        ' OpenMode.Output replaces Punch_log.txt with the whole PunchLog array. Entries from index
        ' 1 to UBound are written, so slot 0 is never saved.
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\Punch_log.txt", OpenMode.Output)
        For I = 1 To UBound(PunchLog)
            LINECONTENTS = PunchLog(I)
            Print(WRITEFILENUMBER, LINECONTENTS + vbCrLf)
        Next
        FileClose(WRITEFILENUMBER)
        ' The RogaineID window found here becomes CALLINGFORM; if none is open, CALLINGFORM keeps
        ' its earlier value.
        For Each FORM In System.Windows.Application.Current.Windows
            If FORM.Name = "WPFRogaineID" Then
                CALLINGFORM = FORM
                Exit For
            End If
        Next
        RogaineID.OpenForm = "WPFRogaineID"
        For Each FORM As System.Windows.Window In System.Windows.Application.Current.Windows
            If FORM.Name = "WPFHelpMaster" Then
                FORM.Close()
            End If
        Next
        SUBMESSAGE = "SetupPunches.Form_Unload"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub MnuBack_ClickHandler() Handles MnuBack.Click
        MnuBack_Click()
    End Sub
    Private Sub MnuBack_Click()
        ' Each click creates and shows a new Daylight window. CloseMe later closes any open window
        ' named WPFDaylight.
        Dim Daylight As New Daylight
        Daylight.Show()
    End Sub
    Private Sub MnuHelp_ClickHandler() Handles MnuHelp.Click
        MnuHelp_Click()
    End Sub
    Private Sub MnuHelp_Click()
        If ERRORTRAP Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "Punch clocks are set to your computer time when you program them," & vbCrLf & "and checked against your computer when you re-confirm them." & vbCrLf & vbCrLf & "If your computer changes time after punches are programmed, " & vbCrLf & "for example by advancing its clock 1 hour for daylight saving," & vbCrLf & "then you will get a clock error when you re-confirm a Punch." & vbCrLf &
              vbCrLf & "Just ignore the warning and correct the time." &
              vbCrLf & "A Punch_log.txt file is kept which records the time" &
              vbCrLf & "whenever you read a punch. This information is used" &
              vbCrLf & "to automatically correct timing errors when you score tags." & vbCrLf & vbCrLf &
              vbCrLf & "For this to work, you must set the date and time" &
              vbCrLf & " when Daylight Saving changes." &
              vbCrLf & "You can do this from the Daylight Saving window." &
              vbCrLf & "It is very simple - the correct change date for your country " &
              vbCrLf & "is displayed, and you just click the green button." & vbCrLf &
              vbCrLf & "NOTE: If daylight saving occurs in the middle of your event, " &
              vbCrLf & "set your computer clock back to its original time," &
              vbCrLf & "and run the entire event as if there had been no change." &
              vbCrLf, vbInformation, "HANDLING DAYLIGHT SAVING TIME CHANGES.")
        SUBMESSAGE = "SetupPunches.MnuHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub MnuRefLoad_ClickHandler() Handles MnuRefLoad.Click
        MnuRefLoad_Click()
    End Sub
    Private Sub MnuRefLoad_Click()
        ' ByPassErase follows the checked state this routine sets itself. Turning reference load
        ' on also unchecks display-only mode, while turning it off leaves display-only as it is.
        If MnuRefLoad.IsChecked = False Then 'ABOUT to change.
            ByPassErase = True
            MnuRefLoad.IsChecked = True ' This seems backwards, but is correct
            MnuDisplayOnly.IsChecked = False
        Else ' about to change again, Checkbox still toggling
            ByPassErase = False
            MnuRefLoad.IsChecked = False  ' ditto
        End If
    End Sub
    Private Sub Option1_ClickHandler() Handles Option1.Click 'Load New Event /Read 
        Option1_Click()
    End Sub
    Private Sub Option1_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Prompt As String
        ' The wording of the warning depends on ByPassErase through MnuRefLoad, because only the
        ' unchecked mode erases the punches.
        If MnuRefLoad.IsChecked Then
            Prompt = "This will load the REF TIME and set the clock, but will not erase old records." &
              vbCrLf & "To completely erase the Punches, un-check 'TOOLS... Allow REF TIME load without Erase'. Continue ?"
        Else
            Prompt = "This will ERASE ALL INFORMATION in the Punches. Continue ?"
        End If
        MESSAGEACTIVE = True
        Reply = MsgBox(Prompt, MsgBoxStyle.OkCancel, "LOAD NEW EVENT")
        ' Cancel falls back to the programming option instead of leaving Load New Event selected.
        If Reply = vbCancel Then
            Option3.IsChecked = True
        Else

            Prompt = "Restrictions loaded for Courses"
            ' Builds the list of restricted courses. For boxes holding "3" and "5" it gives
            ' "Restrictions loaded for Courses 3, 5," and then drops the trailing comma. If no box
            ' has text, the prompt is left unchanged and no question is asked.
            For I As Integer = 0 To 15
                If Text8(I).Text <> "" Then Prompt = Prompt + " " + Text8(I).Text + ","
            Next
            If Prompt <> "Restrictions loaded for Courses" Then
                Prompt = Strings.Left(Prompt, Len(Prompt) - 1)
                Prompt = Prompt + vbCrLf + "If you do not want these restrictions loaded, Click 'NO' to clear them."
                MESSAGEACTIVE = True
                Reply = MsgBox(Prompt, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "LOAD NEW EVENT")
                If Reply = vbNo Then
                    ' Choosing No empties every box and hides all but the first, so one empty
                    ' entry box stays on screen.
                    For I As Integer = 0 To 15
                        Text8(I).Text = ""
                        If Not I = 0 Then Text8(I).Visibility = Visibility.Hidden
                    Next
                End If
            End If
            MnuDisplayOnly.IsChecked = False
            Check1.Visibility = Visibility.Visible
            Check1Background.Visibility = Visibility.Visible
        End If
        If SetupPunchesLoaded Then CheckChanges()
        SUBMESSAGE = "SetupPunches.Option1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Option3_ClickHandler() Handles Option3.Click 'programming
        Option3_Click()
    End Sub
    Private Sub Option3_Click()
        DTPicker2text.Visibility = Visibility.Hidden
        MnuManufacture.IsChecked = False
        MnuManufacture.Visibility = Visibility.Collapsed
        ' Choosing programming always turns manufacturer mode off and hides its menu entry,
        ' resetting the header to its Enable wording.
        Manufacturer = False
        MnuManufacture.Header = "Enable adding to Punchnums.txt"
        If SetupPunchesLoaded Then CheckChanges()
    End Sub
    Private Sub Option6_ClickHandler() Handles Option6.Click 'CALIBRATE
        Option6_Click()
    End Sub
    Private Sub Option6_Click()
        If ERRORTRAP Then On Error Resume Next
        If Option6.IsChecked = True Then
            ReadPunchCalibration()
            ' Copies the calibration lines into EngFile from index 1. EngFile grows by one after
            ' each line, so n lines leave UBound at n+1 with one empty slot at the end.
            ReDim EngFile(1)
            If UBound(CalLines) >= 1 Then
                For R = 1 To UBound(CalLines)
                    EngFile(R) = CalLines(R)
                    ReDim Preserve EngFile(UBound(EngFile) + 1)
                Next
            End If
        ElseIf UBound(EngFile) > 0 Then
            SaveCalibrationResults()
        End If
        SUBMESSAGE = "SetupPunches.Option6_Click"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    Private Sub Text1_MouseDownHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Text1.MouseDown
        Text1_MouseDown()
    End Sub
    Private Sub Text1_MouseDown()
        TimeMouseDown()
    End Sub
    Private Sub Text1_DblClickHandler(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Text1.PreviewMouseDown
        ' The double click is detected on PreviewMouseDown by a left-button ClickCount of 2, and
        ' it shows Frame5.
        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then
            Text1_DblClick()
        End If
    End Sub
    Private Sub Text1_DblClick()
        Frame5.Visibility = Visibility.Visible
    End Sub
    Private Sub Text2_MouseDownHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Text2.MouseDown
        Text2_MouseDown()
    End Sub
    Private Sub Text2_MouseDown()
        TimeMouseDown()
    End Sub
    Private Sub Text1_MouseUpHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Text1.MouseUp
        Text1_MouseUp()
    End Sub
    Private Sub Text1_MouseUp()
        TimeMouseUp()
    End Sub
    Private Sub Text2_MouseUpHandler(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Text2.MouseUp
        Text2_MouseUp()
    End Sub
    Private Sub Text2_MouseUp()
        TimeMouseUp()
    End Sub
    Private Sub Text4_ChangeHandler() Handles Text4.TextChanged
        Text4_Change()
    End Sub
    Private Sub Text4_Change()
        ' Typed keywords control calibration: any text containing CALIBRATE starts it. STOP or
        ' QUIT ends it, but only while INCALIBRATION is set.
        If (InStr(1, UCase(Text4.Text), "CALIBRATE")) Then CalibratePunchTime()
        If (InStr(1, UCase(Text4.Text), "STOP") And INCALIBRATION = True) Then EndCalibrate()
        If (InStr(1, UCase(Text4.Text), "QUIT") And INCALIBRATION = True) Then EndCalibrate()
    End Sub
    Private Sub Text6_ChangeHandler() Handles Text6.TextChanged
        Text6_Change()
    End Sub
    Private Sub Text6_Change() 'Clock Margin - can be modified in AppsPath.txt
        ' The margin is stored as 16 times the number entered, so "2" gives 32. Text that is not
        ' numeric gives 0 through Val.
        CLOCKMARGIN = 16 * Val(Text6.Text)
        If SetupPunchesLoaded Then CheckChanges()
    End Sub
    Private Sub Text17_ChangeHandler() Handles Text17.TextChanged
        Text17_Change()
    End Sub
    Private Sub Text17_Change() 'Battery Margin -  can be modified in AppsPath.txt
        ' The text is assigned straight to BATTERYMARGIN without checking it.
        BATTERYMARGIN = Text17.Text
        If SetupPunchesLoaded Then CheckChanges()
    End Sub
    ''' <summary>
    ''' Each course box sends KeyUp to the shared validator with its own index, so validation runs
    ''' on every keystroke and not only when focus leaves.
    ''' </summary>
    Private Sub Text80() Handles Text8_0.KeyUp
        Text8_LostFocus(0)
    End Sub
    Private Sub Text81() Handles Text8_1.KeyUp
        Text8_LostFocus(1)
    End Sub
    Private Sub Text82() Handles Text8_2.KeyUp
        Text8_LostFocus(2)
    End Sub
    Private Sub Text83() Handles Text8_3.KeyUp
        Text8_LostFocus(3)
    End Sub
    Private Sub Text84() Handles Text8_4.KeyUp
        Text8_LostFocus(4)
    End Sub
    Private Sub Text85() Handles Text8_5.KeyUp
        Text8_LostFocus(5)
    End Sub
    Private Sub Text86() Handles Text8_6.KeyUp
        Text8_LostFocus(6)
    End Sub
    Private Sub Text87() Handles Text8_7.KeyUp
        Text8_LostFocus(7)
    End Sub
    Private Sub Text88() Handles Text8_8.KeyUp
        Text8_LostFocus(8)
    End Sub
    Private Sub Text89() Handles Text8_9.KeyUp
        Text8_LostFocus(9)
    End Sub
    Private Sub Text8A() Handles Text8_10.KeyUp
        Text8_LostFocus(10)
    End Sub
    Private Sub Text8B() Handles Text8_11.KeyUp
        Text8_LostFocus(11)
    End Sub
    Private Sub Text8C() Handles Text8_12.KeyUp
        Text8_LostFocus(12)
    End Sub
    Private Sub Text8D() Handles Text8_13.KeyUp
        Text8_LostFocus(13)
    End Sub
    Private Sub Text8E() Handles Text8_14.KeyUp
        Text8_LostFocus(14)
    End Sub
    Private Sub Text8F() Handles Text8_15.KeyUp
        Text8_LostFocus(15)
    End Sub
    Private Sub Text8_LostFocus(Index As Integer)
        '3 array variables
        If ERRORTRAP Then On Error Resume Next
        ' Packing happens first, so the box checked below is the one ActiveText8Index points to
        ' after packing, not the index passed in.
        ClearBlankBoxes()
        Index = ActiveText8Index
        Dim CourseInt As Integer ' as used for range checking
        Dim CheckedCourse As String ' as used for range checking
        Dim Upperlimit As Integer
        Dim NeedCourse As String = Text8(Index).Text 'array variable
        CourseInt = Val(Text8(Index).Text) 'summary variable integer  array
        Upperlimit = UBound(CourseNames) ' scalar integer
        Dim UpperStr As String = Upperlimit.ToString
        ' While typing, a lone "1" waits for its second digit when there are courses from 10 up.
        If DoubleClickedCourse = "" And NeedCourse = "1" And Upperlimit >= 10 Then Exit Sub
        If DoubleClickedCourse = "none" Then CourseInt = 0
        ' Range rule, for example with 12 courses: a lone "1" waits for a second digit; "13" or
        ' "0" shows the message and clears the box; "5" is kept. A blank box, or a
        ' DoubleClickedCourse of "Close", skips the message.
        If (CourseInt < 2 Or CourseInt > Upperlimit) And DoubleClickedCourse <> "Close" And NeedCourse <> "" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Only numbers between 2 and " & UpperStr & " or blank allowed.", MsgBoxStyle.Information, "COURSE NUMBER")
            CheckedCourse = ""
        ElseIf CourseInt = 0 Then
            CheckedCourse = ""
        Else
            CheckedCourse = CourseInt
        End If
        Text8(Index).Text = CheckedCourse
        ' A rejected or blank entry keeps focus in the same box. A valid one reveals and focuses
        ' the next box, but only up to box 14, so box 15 never opens another.
        If CheckedCourse = "" Then
            If Index < 15 Then Text8(Index).Focus()
        Else
            If Index < 15 Then
                ActiveText8Index = Index + 1
                Text8(Index + 1).Visibility = Visibility.Visible
                Text8(Index + 1).Focus()
            End If
        End If
        ' DoubleClickedCourse is cleared after each use, so a value set elsewhere affects only one
        ' validation.
        DoubleClickedCourse = "" ' This is a global variable
        If SetupPunchesLoaded Then CheckChanges()
        SUBMESSAGE = "SetupPunches.Text8_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub ClearBlankBoxes()
        If ERRORTRAP Then On Error Resume Next
        Dim BlankBox As Integer
        Dim SecondBlank As Integer
        BlankBox = 0
        ' Packs entries towards box 0. At each blank box, every later box moves up one place. If
        ' the box is still blank after the shift, the rest are taken as blank and the scan stops.
        For BlankBox = 0 To 15
            SecondBlank = BlankBox
            If Text8(BlankBox).Text = "" Then ' case of the containing first blank entry
                For R = BlankBox To 14
                    Text8(R).Text = Text8(R + 1).Text 'filled box or blank box
                Next
                If Text8(BlankBox).Text = "" Then
                    Exit For ' all subsequent boxes also blank
                End If
            Else
                Text8(BlankBox).Visibility = Visibility.Visible
            End If
        Next
        ' SecondBlank holds the index where the scan stopped. Every box after it is emptied and
        ' hidden. For "3","","5" this leaves "3","5" and sets ActiveText8Index to 1.
        For BlankBox = SecondBlank + 1 To 15
            Text8(BlankBox).Text = ""
            Text8(BlankBox).Visibility = Visibility.Hidden
        Next
        If SecondBlank > 0 Then ActiveText8Index = SecondBlank - 1
        SUBMESSAGE = "SetupPunches.ClearBlankBoxes"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Timer1_Timer()
        If ERRORTRAP Then On Error Resume Next
        If ERRORTRAP Then On Error Resume Next
        EIGHTHSOFSECONDS += 1
        TAGTIMER += 1
        ' Warnings blink only when FLASHWARNING and PunchFlashAllowed are both set. OLDPOINTTIMER
        ' makes each PUNCHTIMER value act once.
        If FLASHWARNING And PunchFlashAllowed Then
            If PUNCHTIMER <> OLDPOINTTIMER Then
                ' PUNCHTIMER Mod 6 gives three ticks showing the warning and three ticks showing
                ' normal colours. Counts 0 to 2 show it and counts 3 to 5 restore it.
                Select Case PUNCHTIMER Mod 6
                    Case 0, 1, 2
                        If TIMEWARNING Then
                            Frame8.Visibility = Visibility.Visible
                            Command7.Content = "Correct the error"
                            If BASICFORM = False Then Command7.Focus()
                            Frame8.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(128, 128, 128))
                            If BASICFORM = True Or MnuAutoTime.IsChecked = True Then
                                ' With basic form or auto-time set, the time error is corrected
                                ' without a click, but only while STATECOUNTER is 190.
                                If STATECOUNTER = 190 Then
                                    Command7_Click()
                                End If
                            End If
                        End If
                        If STARTTIMEWARNING = True Then
                            Frame8.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(128, 128, 128))
                        End If
                        If BATTERYWARNING Then
                            MYBRUSH = New SolidColorBrush(Colors.Red)
                            ' The beep sounds only when the frame is not already red and
                            ' display-only mode is off, so it sounds once as the blink starts
                            ' again.
                            If Not Frame4.Background.ToString() = MYBRUSH.ToString() And MnuDisplayOnly.IsChecked = False Then Beep()
                            Frame4.Background = New SolidColorBrush(Colors.Red)
                        End If
                        If COURSEWARNING Then
                            For I = 0 To 15
                                ' For flagged courses the box switches between BYTERECORD in white
                                ' on black and BYTEBACKUP in black on white, making the value
                                ' blink between the two.
                                If BYTERECORDSTATUS(I) Then
                                    Text8(I).Text = BYTERECORD(I)
                                    Text8(I).Background = New SolidColorBrush(Colors.Black)
                                    Text8(I).Foreground = New SolidColorBrush(Colors.White)
                                End If
                            Next
                        End If
                    Case Else
                        Frame8.Background = NORMALCOLOR
                        Frame4.Background = New SolidColorBrush(Colors.White)
                        If COURSEWARNING Then
                            For I = 0 To 15
                                If BYTERECORDSTATUS(I) Then
                                    Text8(I).Text = BYTEBACKUP(I)
                                    Text8(I).Background = New SolidColorBrush(Colors.White)
                                    Text8(I).Foreground = New SolidColorBrush(Colors.Black)
                                End If
                            Next
                        End If
                End Select
                OLDPOINTTIMER = PUNCHTIMER
            End If
        End If
        PUNCHTIMER += 1
        PUNCHTIMERDONE = True
        ' The time and date boxes are refreshed once every eighth tick. Synchronise resets
        ' EIGHTHSOFSECONDS so that this refresh lines up with the start of a second.
        If EIGHTHSOFSECONDS Mod 8 = 0 Then
            Text1.Text = TimeValue(DateAndTime.Now.ToString())
            Text2.Text = DateValue(DateAndTime.Now.ToString())
        End If
        SUBMESSAGE = "SetupPunches.Timer1_Timer"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Synchronise()
        If ERRORTRAP Then On Error Resume Next
        Timer1.IsEnabled = False
        Dim NextTime As DateTime
        NextTime = DateTime.MinValue  '(1/1/0001 12:00:00)
        Dim NewTicks As Long = Now.Ticks ' use millisecs because sos not set yet
        ' Ticks are 100 ns, so Mod 10,000,000 gives the part of the current second. Dividing by
        ' 100,000 turns it into hundredths, from 0 to 99, rounded on assignment to Integer.
        Dim CurrentTicks As Integer = NewTicks Mod 10000000
        CurrentTicks = CurrentTicks / 100000
        ' Waiting for the second half of the second first keeps the next loop from ending inside
        ' the second already under way.
        While CurrentTicks < 50
            NewTicks = Now.Ticks ' use millisecs because sos not set yet
            CurrentTicks = NewTicks Mod 10000000
            CurrentTicks = CurrentTicks / 100000
        End While
        ' Values from 3 to 9 count as 2, so a slow poll cannot miss the target. At 0.37 s, for
        ' example, the loops end roughly 0.02 to 0.1 s after the next whole second begins.
        While CurrentTicks <> 2
            NewTicks = Now.Ticks ' use millisecs because sos not set yet
            CurrentTicks = NewTicks Mod 10000000
            CurrentTicks = CurrentTicks / 100000
            If CurrentTicks > 2 And CurrentTicks < 10 Then CurrentTicks = 2
        End While
        Timer1.IsEnabled = True
        EIGHTHSOFSECONDS = 0
        NextTime = NextTime.AddTicks(NewTicks)
        Text1.Text = TimeValue(DateAndTime.Now.ToString())
        Text2.Text = DateValue(DateAndTime.Now.ToString())
        ' The picker is set 36 hours ahead of now: one day plus twelve hours.
        DTPicker2 = DateAndTime.Now.AddDays(1)
        DTPicker2 = DTPicker2.AddHours(12)
        SUBMESSAGE = "SetupPunches.Synchronise"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Public Sub TimeMouseDown()
        ' The label text and colour saved here are restored by TimeMouseUp, so the two must run in
        ' pairs.
        LabelText = Label1.Content.ToString
        LABELCOLOR = Label1.Background
        Label1.Content = "    NOT EDITABLE."
        Label1.Background = New SolidColorBrush(Colors.Red)
    End Sub

    Public Sub TimeMouseUp()
        Label1.Content = LabelText
        Label1.Background = LABELCOLOR
    End Sub
    Public Sub RXInterrupt()
        ' A line without CRLF is still coming in. The only thing done with it is to hide the
        ' RogaineID label when it holds "^" while connected.
        If Right(BUFFER, 2) <> vbCrLf Then
            If COMCONNECTED Then
                If InStr(1, BUFFER, "^", vbTextCompare) Then
                    ROGAINEIDOBJECT.HideLabel1()
                    Exit Sub
                End If
            End If
        Else  'eof seen i.e. terminated line received
            CURRENT_LINE = Strings.Left(BUFFER, Len(BUFFER) - 2) ' strip off CRLF 
            ' In state 100, a completed line shorter than 32 characters is kept in BUFFER without
            ' its CRLF, while a longer line is processed. In any other state Firstline is cleared
            ' and the line is processed straight away.
            If STATECOUNTER = 100 Then ' if now expecting a line
                If Len(CURRENT_LINE) < 32 Then
                    BUFFER = CURRENT_LINE
                Else
                    BUFFER = ""
                    ProcessBuffer()
                End If
            Else
                Firstline = ""
                BUFFER = ""
                ProcessBuffer()
            End If
        End If
    End Sub
    Private Sub MnuManufacture_Click(sender As Object, e As System.EventArgs) Handles MnuManufacture.Click
        Maker()
    End Sub
    Private Sub Maker()
        ' Turning manufacturer mode on while programming asks for confirmation and then selects
        ' Option1. Answering No leaves the mode off.
        If MnuManufacture.IsChecked = False Then
            If Option3.IsChecked = True Then
                MESSAGEACTIVE = True
                Reply = MsgBox("This will erase any Punch that you read. Continue?", MsgBoxStyle.YesNo, "CAUTION - -")
                If Reply = vbNo Then
                    Exit Sub
                End If
                Option1.IsChecked = True 'This will erase everything
            End If
            MnuManufacture.IsChecked = True
            Manufacturer = True
            MnuManufacture.Header = "Disable adding to Punchnums.txt."
        Else
            MnuManufacture.IsChecked = False
            Manufacturer = False
            MnuManufacture.Header = "Enable adding to Punchnums.txt"
        End If
    End Sub

    Private Sub ProcessBuffer()
        CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE)
        If CURRENT_LINE <> "" Then
            ' FOUND marks the punch present and moves to state 10. LOST clears it, stops the
            ' blinking and sets state 200, or 180 if it was in state 190. In state 20, LOST also
            ' sets VOLTSSTUCK.
            If InStr(1, CURRENT_LINE, "FOUND", vbTextCompare) Then
                HavePunch = True
                STATECOUNTER = 10
                PunchConnected()
            ElseIf InStr(1, CURRENT_LINE, "LOST", vbTextCompare) Then
                HavePunch = False
                PunchFlashAllowed = False
                Frame8.Visibility = Visibility.Hidden
                Command7.Content = "Correct the error"
                If STATECOUNTER = 20 Then
                    VOLTSSTUCK = True
                End If
                If STATECOUNTER <> 190 Then
                    STATECOUNTER = 200
                Else
                    STATECOUNTER = 180
                End If
                DONEXTINLOOP = False
                PunchConnected()
            ElseIf InStr(1, CURRENT_LINE, "Connected", vbTextCompare) Then
                ROGAINE_ID.Label1.Visibility = Visibility.Hidden
                If INTERFACEFOUND = False Then
                    SPEAK("Foundinterface")
                End If
                INTERFACEFOUND = True
                Delay(20)
                DONEXTINLOOP = False
                OUTPUT_LINE = "*B"
                SendLine()
            Else
                If HavePunch Then
                    DONEXTINLOOP = False
                    ' Any other line goes to PunchConnected only when a punch is present.
                    ' DONEXTINLOOP is cleared first, so PunchConnected is called again only if it
                    ' sets the flag itself. A STATECOUNTER of zero skips the calls.
                    If STATECOUNTER Then PunchConnected()
                    While DONEXTINLOOP
                        PunchConnected()
                    End While
                End If
            End If
        End If
    End Sub

End Class
