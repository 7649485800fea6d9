' Fills the course section of the event setup window from one tab-separated course record.
' ShowCourseInfo walks the record field by field through repeated Strip1Tab calls, each leaving
' the next field in BYTE0, and sets the name, start and finish times, limits and tie-breaker
' controls from it. For names starting with CHAIN or TOTAL, it also builds the member-course
' lists. The start and finish labels share one time editor, and the Label16 and Label17 routines
' decide which time it edits. Flags such as IgnoreHasCourseChanged, SkipOption5 and Check3Called
' are raised while controls are set programmatically and lowered before the method ends normally.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class EventSetup
    Inherits System.Windows.Window

#Region " SHOW COURSE INFO "

    Private Sub ShowCourseInfo()

        If ERRORTRAP Then On Error Resume Next

        IgnoreHasCourseChanged = True

        ' Course 1 is the default course, so its name box stays read-only and greyed.
        If CourseIndex = 1 Then

            Text4.IsEnabled = False
            Text4.Background = New SolidColorBrush(Color.FromRgb(192, 192, 192))

        Else

            Text4.IsEnabled = True
            Text4.Background = New SolidColorBrush(Colors.White)

        End If

        ' The index is past the loaded records, so it falls back to course 1, except when "New" is
        ' selected, which keeps CURRENT_LINE as it is.
        If CourseIndex > UBound(CourseInfo) Then

            If List3.Items(List3.SelectedIndex).ToString = "New" Then GoTo ContinueFromMessage

            If Not DeletingCourse Then
                MESSAGEACTIVE = True
                Reply = MsgBox("No data for this course" & Str(CourseIndex) & ". Create this course.", vbExclamation, "COURSE INFO NOT LOADED.")
            End If

            CourseIndex = 1
            CURRENT_LINE = CourseInfo(CourseIndex)

            Text4.IsEnabled = False
            Text4.Background = New SolidColorBrush(Color.FromRgb(192, 192, 192))

        End If

ContinueFromMessage:

        ' An empty record leaves every control untouched apart from the name-box state set above.
        If CURRENT_LINE = "" Then IgnoreHasCourseChanged = False : Exit Sub

        ' A copy is kept because Strip1Tab consumes CURRENT_LINE, and the loop further down reuses
        ' CURRENT_LINE for other records.
        Dim CourseLine As String = CURRENT_LINE

        SkipCheck5 = True
        ' InStr returns a position, so any match at position 1 or later counts as True; the check
        ' ignores case and can match anywhere in the record.
        If InStr(UCase(CURRENT_LINE), "COMBINENAMES", CompareMethod.Text) Then
            Check5.IsChecked = True
        Else
            Check5.IsChecked = False
        End If
        SkipCheck5 = False

        ' The first two calls leave the course name, the second field, in BYTE0.
        Strip1Tab()
        Strip1Tab()

        Text4.Text = BYTE0

        If CourseIndex = 1 Then Text4.Text = "Default Course 0"

        If Text4.Text = "Default Course 0" Then Command15.Visibility = Visibility.Hidden

        Strip1Tab() : 'STARTTIME
        ' Times stored as, for example, "9:00 a.m." become "9:00 AM" so that IsDate accepts them.
        If Right(BYTE0, 4) = "a.m." Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 4) & "AM"
        If Right(BYTE0, 4) = "p.m." Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 4) & "PM"
        ' A bad start time stops the load here, before the later fields are read.
        If Not IsDate(BYTE0) Then
            IgnoreHasCourseChanged = False
            Exit Sub
        End If

        CourseStartTime = BYTE0
        DTPicker2 = CourseStartTime
        WINDOWPICKER = CourseStartTime

        Strip1Tab() : 'FINISHTIME
        If Right(BYTE0, 4) = "a.m." Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 4) & "AM"
        If Right(BYTE0, 4) = "p.m." Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 4) & "PM"
        ' An unreadable finish time is skipped, and CourseFinishTime keeps its previous value.
        If Not IsDate(BYTE0) Then
            GoTo ContinueTAB
        End If

        CourseFinishTime = BYTE0

ContinueTAB:

        ' Both calls refresh the label text, and with the clicked flags False they do not reload
        ' the picker. Each call highlights its own label, and Label17_Click also enables the
        ' editor. The next lines therefore restore both labels to the unselected colour and
        ' disable the editor again.
        Label16_Click()
        Label17_Click()

        Label16.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Label16.Foreground = New SolidColorBrush(Colors.Black)
        Label17.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Label17.Foreground = New SolidColorBrush(Colors.Black)

        TimeButtonsStop()
        DisableFrame2()

        EVENTSTARTTIME = CourseStartTime

        Strip1Tab() : 'LATE STARTSFACTOR
        Text2.Text = BYTE0

        Strip1Tab() : 'TIMERSTARTS
        Text7.Text = BYTE0

        Strip1Tab() : 'LIMITON
        Dim LimitLogic As Boolean = False
        ' Only the exact text "True" turns the limit on.
        If BYTE0 = "True" Then LimitLogic = True

        Strip1Tab() : 'IDENTIFIER
        Label6.Text = Trim(BYTE0)

        Strip1Tab() : 'MAXSCORE
        Text1.Text = BYTE0

        Strip1Tab() : 'TIEBREAKER
        If BYTE0 = "Fastest Tag" Then Option4.IsChecked = True
        If BYTE0 = "Slowest Tag" Then Option3.IsChecked = True

        'READ IN THE COURSES INVOLVED.....

        Dim k, j As Integer
        Dim BYTES6 As String : 'For storing and truncating the course folder path.

        ' A name starting with CHAIN or TOTAL, in any case, marks a combined course built from
        ' other courses.
        If UCase(Microsoft.VisualBasic.Left(Text4.Text, 5)) = "CHAIN" Or _
        UCase(Microsoft.VisualBasic.Left(Text4.Text, 5)) = "TOTAL" Then

            Frame8.Visibility = Visibility.Visible
            Frame3.Visibility = Visibility.Hidden

            List1.Items.Clear()
            List2.Items.Clear()

            ' List2Shadow runs parallel to List2, with slot 0 unused, so List2 item i is matched
            ' by List2Shadow(i + 1).
            ReDim List2Shadow(0)

            Do

                Strip1Tab()

                ' Member course names are read until an empty field or a field starting with "=",
                ' which is then left in BYTE0 for the test below.
                If BYTE0 = "" Or Microsoft.VisualBasic.Left(BYTE0, 1) = "=" Then Exit Do

                List2.Items.Add(BYTE0)

                ReDim Preserve List2Shadow(UBound(List2Shadow) + 1)

                List2Shadow(UBound(List2Shadow)) = BYTE0

            Loop

            If BYTE0 = "=True" Then


                If UCase(Microsoft.VisualBasic.Left(Text4.Text, 5)) = "TOTAL" Then

                    Option5.IsChecked = True
                    Option5.IsHitTestVisible = False

                    Do

                        Strip1Tab()

                        If BYTE0 = "" Then Exit Do
                        If BYTE0 = "Combined" Then Exit Do

                        ' k ends at the second-last backslash, so only the last two path segments
                        ' are kept. For "C:\Events\Spring\Course1", k is 10, and BYTE2 is
                        ' "\Spring\Course1", which becomes "C:\ - - \Spring\Course1".
                        k = InStrRev(BYTE0, "\")
                        k = InStrRev(BYTE0, "\", k - 1)
                        BYTE2 = Right(BYTE0, Len(BYTE0) - k + 1)

                        BYTE2 = Microsoft.VisualBasic.Left(BYTE0, 3) & " - - " & BYTE2

                        ' The list shows the shortened form, while the shadow array keeps the full
                        ' path.
                        If InStr(BYTE2, "\") Then

                            List2.Items.Add(BYTE2)

                            ReDim Preserve List2Shadow(UBound(List2Shadow) + 1)

                            List2Shadow(UBound(List2Shadow)) = BYTE0

                        End If

                    Loop

                Else

                    Option5.IsChecked = True
                    Option6.IsChecked = False

                End If

            Else

                SkipOption5 = True

                If UCase(Microsoft.VisualBasic.Left(Text4.Text, 5)) = "TOTAL" Then
                    Option5.IsChecked = True
                    Option6.IsChecked = False
                Else
                    Option5.IsChecked = False
                    Option6.IsChecked = True
                End If

            End If

            ' This loop overwrites CURRENT_LINE. Afterwards it holds the last CourseInfo entry.
            ' The "=true" search below reads CourseLine, the line of the course shown.
            For k = 1 To UBound(CourseInfo)

                CURRENT_LINE = CourseInfo(k)

                Strip1Tab() ' Ignore ROGAINE_SCOREetc...
                Strip1Tab() ' Ignore Course Name

                If (UCase(Microsoft.VisualBasic.Left(BYTE0, 5)) <> "CHAIN" And _
                UCase(Microsoft.VisualBasic.Left(BYTE0, 5)) <> "TOTAL") Then

                    If BYTE0 <> "" And BYTE0 <> "New" Then

                        List1.Items.Add(BYTE0)

                    End If

                End If

            Next k

            If UCase(Microsoft.VisualBasic.Left(Text4.Text, 5)) = "CHAIN" Then

                Label12.Content = "COURSES IN CHAINED EVENT"
                Frame12.Visibility = Visibility.Visible
                Frame12_1.Content = "Common Checkpoints - - -"
                Option5.Content = "Can be re-used."
                Option5.ToolTip = "Checkpoints can be re-used on different courses."
                Option5.IsHitTestVisible = True
                Option6.Content = "Can not be re-used."
                Option6.ToolTip = "Checkpoints can only be scored once, during the whole event."
                Check5.Visibility = Visibility.Hidden

                CheckChainStartFinish()

                Label16_Click()
                Label17_Click()

                Label16.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
                Label16.Foreground = New SolidColorBrush(Colors.Black)

                Label17.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
                Label17.Foreground = New SolidColorBrush(Colors.Black)

                DisableFrame2()

            Else

                Label12.Content = "COURSES IN TOTAL EVENT"

                Frame12.Visibility = Visibility.Visible
                Frame12_1.Content = "Tags from earlier courses -"
                Option5.Content = "Can be re-used."
                Option5.ToolTip = "Tags must be erased between courses." & vbCrLf & _
                "Courses must have different names, or be in different folders."


                Option5.IsHitTestVisible = False
                Option6.Content = "Add another event"
                Option6.ToolTip = "Choose a different Event folder if the courses have the same name."
                Check5.Visibility = Visibility.Visible

                ' j points at the "=" of "=true". Skipping the five marker characters leaves the
                ' text after it: with a 50-character line and j = 30, the last 16 characters
                ' remain.
                j = InStr(CourseLine, "=true", CompareMethod.Text)

                If j Then

                    BYTES6 = Right(CourseLine, Len(CourseLine) - j - 4)
                    If Microsoft.VisualBasic.Left(BYTES6, 1) = Chr(9) Then BYTES6 = Right(BYTES6, Len(BYTES6) - 1)

                    TotalPath = BYTES6

                    ' Only the text before the last tab is kept as the path.
                    j = InStrRev(TotalPath, Chr(9))
                    If j Then TotalPath = Microsoft.VisualBasic.Left(TotalPath, j - 1)

                    ' Text with no backslash is not taken as a folder path, so TotalPath is
                    ' cleared and HoldTotal keeps its previous value.
                    If InStr(TotalPath, "\") = 0 Then

                        TotalPath = ""

                    Else

                        HoldTotal = TotalPath

                    End If

                End If

                SkipOption5 = True

            End If

            ' For combined courses, the start and finish labels cannot be clicked, because their
            ' times come from CheckChainStartFinish or stay fixed.
            Label16.IsHitTestVisible = False
            Label17.IsHitTestVisible = False


        Else

            Option5.IsHitTestVisible = True
            Label16.IsHitTestVisible = True
            Label17.IsHitTestVisible = True

            List1.Items.Clear()
            List2.Items.Clear()
            ReDim List2Shadow(0)
            Frame8.Visibility = Visibility.Hidden
            Frame3.Visibility = Visibility.Visible

        End If

        ' Check3Called is raised while Check3 is set from code, so the checkbox can be synced with
        ' the stored limit flag.
        Check3Called = True

        ' The limit controls are shown only when the box is switched on here, and hidden whenever
        ' it ends up unchecked.
        If Not Check3.IsChecked And LimitLogic Then
            Check3.IsChecked = True
            ShowLimits()
        ElseIf Check3.IsChecked And Not LimitLogic Then
            Check3.IsChecked = False
        End If

        If Not Check3.IsChecked Then HideLimits()

        Check3Called = False

        IgnoreHasCourseChanged = False

        SkipOption5 = False

' Reached by falling through. With Resume Next active, Err still holds the last error, if any,
' which is then logged under this method's name.
ErrorHandler:

        SUBMESSAGE = "EventSetup.ShowCourseInfo" : If Err.Number Then ADDtoLOG()

    End Sub
#End Region

    ''' <summary>
    ''' Records the click point, label size and text before ShowDatePick runs, then sets
    ''' Label16_clicked so Label16_Click loads the start time into the picker.
    ''' </summary>
    Private Sub Label16_ClickHandler(sender As Object, e As MouseButtonEventArgs) Handles Label16.PreviewMouseLeftButtonUp

        ' Clicks are ignored while FormJustLoaded is False.
        If Not FormJustLoaded Then Exit Sub

        HideDatePick()
        DatePoint = e.GetPosition(Label16)
        DateWidth = Label16.RenderSize.Width
        DateHeight = Label16.RenderSize.Height

        DateText = Label16.Content.ToString

        Label16_clicked = True
        Label16_Click()

        TimeButtonsGo()

        'Change the frame2 colour to blue if both dates are set.
        If IsDate(Label16.Content) And IsDate(Label17.Content) Then Frame2Color()

        ShowDatePick()

    End Sub

    Private Sub Label16_Click()

        If Not FormJustLoaded Then Exit Sub

        If ERRORTRAP Then On Error Resume Next

        Dim CourseName As String

        If List3.SelectedItem IsNot Nothing Then
            CourseName = List3.SelectedItem.ToString
        Else
            CourseName = ""
        End If

        CourseName = Text4.Text

        ' CourseName always ends up as the name box text.
        Frame3Text.Content = "         " & CourseName & " Start Time              "

        Label16.Background = New SolidColorBrush(Colors.Blue)
        Label16.Foreground = New SolidColorBrush(Colors.White)
        Label17.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Label17.Foreground = New SolidColorBrush(Colors.Black)


        ' The picker is reloaded only on a real click. When called from ShowCourseInfo, only the
        ' label text is refreshed.
        If Label16_clicked Then
            DTPicker2 = CourseStartTime
            DTPicker2text.Text = CourseStartTime.ToString
        End If

        Label16_clicked = False
        ' The flag is cleared before the label is rewritten, so a later programmatic call does not
        ' reload the picker.
        Label16.Content = " " & NZtoAussie(CourseStartTime)

        ' Selecting the start time leaves the hour, minute and step controls disabled. Only the
        ' finish selection enables them.
        DisableFrame2()

ErrorHandler:

        SUBMESSAGE = "EventSetup.Label16_Click" : If Err.Number Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Mirrors the Label16 handler for the finish time: it stores the picker placement and sets
    ''' Label17_clicked.
    ''' </summary>
    Private Sub Label17_ClickHandler(sender As Object, e As MouseButtonEventArgs) Handles Label17.PreviewMouseLeftButtonUp

        If Not FormJustLoaded Then Exit Sub

        HideDatePick()
        DatePoint = e.GetPosition(Label17)
        DateWidth = Label17.RenderSize.Width
        DateHeight = Label17.RenderSize.Height

        DateText = Label17.Content.ToString

        Label17_clicked = True
        Label17_Click()

        TimeButtonsGo()

        'Change the frame2 colour to blue if both dates are set.
        If IsDate(Label16.Content) And IsDate(Label17.Content) Then Frame2Color()

        ShowDatePick()

    End Sub

    Private Sub Label17_Click()

        If ERRORTRAP Then On Error Resume Next

        Dim CourseName As String

        If List3.SelectedItem IsNot Nothing Then
            CourseName = List3.SelectedItem.ToString
        Else
            CourseName = ""
        End If

        CourseName = Text4.Text

        Frame3Text.Content = "         " & CourseName & " Finish Time              "
        Label17.Background = New SolidColorBrush(Colors.Blue)
        Label17.Foreground = New SolidColorBrush(Colors.White)
        Label16.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Label16.Foreground = New SolidColorBrush(Colors.Black)

        EnableFrame2()

        ' The duration is in minutes and is measured before any adjustment below.
        Dim ACTUALDURATION As Long = DateDiff(DateInterval.Minute, CourseStartTime, CourseFinishTime)
        Dim HHint As Integer
        Dim MMint As Integer
        Dim IncrementHours As Integer = 6
        If Label17_clicked Then

            ' A finish earlier than the start is replaced by the start plus 6 hours, or plus 24
            ' hours when the start is exactly 12:00. For example, a 14:00 start with a 10:00
            ' finish gives a 20:00 finish.
            If ACTUALDURATION < 0 Then
                'SO FINISH TIME IS ADVANCED JUST AS START-TIME SET TO 12:00

                HHint = Hour(CourseStartTime)
                MMint = Minute(CourseStartTime)
                If HHint = 12 And MMint = 0 Then IncrementHours = 24
                CourseFinishTime = DateAdd(DateInterval.Hour, IncrementHours, CourseStartTime)

            End If
            DTPicker2 = CourseFinishTime
            DTPicker2text.Text = CourseFinishTime.ToString

            ' 1800 minutes is 30 hours. The warning uses the duration measured before the
            ' correction, so a corrected finish never triggers it.
            If ACTUALDURATION > 1800 Then
                'Give warning about Event length.
                MESSAGEACTIVE = True
                Reply = MsgBox("Your Course duration exceeds 30 hours. Change it if this is wrong.", vbInformation, "IS THIS CORRECT?")
            End If

        End If

        Label17_clicked = False
        ' The label always shows the finish time, whether or not it was clicked.
        Label17.Content = " " & NZtoAussie(CourseFinishTime)

        'Change the frame2 colour to blue if both dates are set.
        If IsDate(Label17.Content) And IsDate(Label16.Content) Then Frame2Color()

ErrorHandler:

        SUBMESSAGE = "EventSetup.Label17_Click" : If Err.Number Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' A mouse-up anywhere on the time frame is passed to the picker's click routine.
    ''' </summary>
    Private Sub Frame3_Click() Handles Frame3.MouseUp

        DTpicker2_Clicked()

    End Sub

#Region " ENABLE / DISABLE DATES SUBROUTINES"

    ''' <summary>
    ''' Makes the hour and minute boxes usable and shows the four step buttons with a uniform
    ''' background. ShowCourseInfo and Label16_Click undo this through DisableFrame2.
    ''' </summary>
    Private Sub EnableFrame2()

        Dim t As Brush = Frame2.Background() : 'From "Darker" , Cyan
        TextHours.IsHitTestVisible = True
        TextHours.Focusable = True

        TextMinutes.IsHitTestVisible = True
        TextMinutes.Focusable = True

        Button1.Visibility = Visibility.Visible
        Button2.Visibility = Visibility.Visible
        Button3.Visibility = Visibility.Visible
        Button4.Visibility = Visibility.Visible

        Button1.Background = New SolidColorBrush(Color.FromArgb(255, 208, 206, 192))
        Button2.Background = New SolidColorBrush(Color.FromRgb(208, 206, 192))
        Button3.Background = New SolidColorBrush(Color.FromRgb(208, 206, 192))
        Button4.Background = New SolidColorBrush(Color.FromRgb(208, 206, 192))

    End Sub

    ''' <summary>
    ''' Hides the step buttons and stops the hour and minute boxes taking clicks or focus.
    ''' </summary>
    Private Sub DisableFrame2()

        TextHours.IsHitTestVisible = False
        TextMinutes.IsHitTestVisible = False
        TextHours.Focusable = False
        TextMinutes.Focusable = False


        Button1.Visibility = Visibility.Hidden
        Button2.Visibility = Visibility.Hidden
        Button3.Visibility = Visibility.Hidden
        Button4.Visibility = Visibility.Hidden

        ' Focus moves to ClickCOURSE because the boxes it could have been on are now no longer
        ' focusable.
        ClickCOURSE.Focus()

    End Sub

#End Region

#Region " ENABLE / DISABLE LIMITS SUBROUTINES "

    ''' <summary>
    ''' Shows the identifier label, the max-score box and its four command buttons together,
    ''' matching the limit being on.
    ''' </summary>
    Private Sub ShowLimits()

        Label6.Visibility = Visibility.Visible
        Command9.Visibility = Visibility.Visible
        Command10.Visibility = Visibility.Visible
        Command11.Visibility = Visibility.Visible
        Command12.Visibility = Visibility.Visible
        Text1.Visibility = Visibility.Visible

    End Sub
    ''' <summary>
    ''' Hides the same group of controls that ShowLimits shows, and is called whenever Check3 is
    ''' unchecked.
    ''' </summary>
    Private Sub HideLimits()

        Label6.Visibility = Visibility.Hidden
        Command9.Visibility = Visibility.Hidden
        Command10.Visibility = Visibility.Hidden
        Command11.Visibility = Visibility.Hidden
        Command12.Visibility = Visibility.Hidden
        Text1.Visibility = Visibility.Hidden

    End Sub

#End Region

End Class
