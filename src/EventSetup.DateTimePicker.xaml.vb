' Handles the time-picking side of the event setup window. A text box holds the picked date and
' time, and clicks and the hour and minute step buttons feed that value into either the course
' start label (Label16) or the finish label (Label17), whichever one is highlighted blue. When
' both labels hold dates, the duration is recomputed into the hours and minutes boxes and, unless
' Check3 is ticked, into Label6 as H:MM:00. Editing the duration boxes works the other way, moving
' the finish time forward from the start. Most paths end by comparing the window's current course
' line with the stored course entry, to show or hide Command6.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Partial Public Class EventSetup
    Inherits System.Windows.Window

    ''' <summary>
    ''' A valid date in the text box is only stored; otherwise the upper-cased Frame3Text caption
    ''' decides whether the finish, start or reference target is being set.
    ''' </summary>
    Private Sub DTpicker2_Clicked() Handles DTPicker2text.PreviewMouseUp
        Dim CheckText As String

        ' With ERRORTRAP on, failures fall through and are logged at the end instead of being
        ' thrown.
        If ERRORTRAP Then On Error Resume Next

        CheckText = UCase(Frame3Text.Content.ToString)

        If IsDate(DTPicker2text.Text) Then
            DTPicker2 = DTPicker2text.Text
            If DateShown = False Then
                DateText = DTPicker2text.Text
                ShowDatePick()
            End If

        Else
            ' InStr returns a position, so any non-zero match counts as True; FINISH is tested
            ' first, so a caption containing both words takes the finish branch.
            If InStr(CheckText, "FINISH") Then
                Label17_Click()
                TimeButtonsGo()
                If IsDate(Label16.Content) And IsDate(Label17.Content) Then Frame2Color()
                If DateShown = False Then ShowDatePick()
                ' The date window is seeded from the most specific date available: the finish
                ' label, then the start label, then the typed text, else the current time.
                If IsDate(Label17.Content) Then
                    DATEWINDOW.RemoteDate = Label17.Content.ToString
                ElseIf IsDate(Label16.Content) Then
                    DATEWINDOW.RemoteDate = Label16.Content.ToString
                ElseIf IsDate(DTPicker2text.Text) Then
                    DATEWINDOW.RemoteDate = DTPicker2text.Text
                Else
                    DATEWINDOW.RemoteDate = Now()
                End If
                DATEWINDOW.RemoteDateChanged()
            ElseIf InStr(CheckText, "START") Then
                Label16_Click()
                TimeButtonsGo()
                If IsDate(Label16.Content) And IsDate(Label17.Content) Then Frame2Color()
                ShowDatePick()
            ElseIf InStr(CheckText, "REFERENCE") Then

                If DateShown = False Then ShowDatePick()
            End If
            ' Logging happens only in the non-date branch; the date branch returns without writing
            ' SUBMESSAGE.
            SUBMESSAGE = "EventSetup.DTpicker2_Clicked"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub
    Private Sub DTPicker2_Change()
        Dim CurrentTimeInt As Long

        Dim DiffTimeMins As Long
        Dim CurrentTimeStr As String
        Dim DiffTimeHours As String
        Dim FromTime, ToTime As Date

        If ERRORTRAP Then On Error Resume Next

        ' Changes arriving before FormJustLoaded is set are ignored.
        If FormJustLoaded = False Then Exit Sub
        ' In reference-time mode only the reference label changes, and the store check runs only
        ' when the displayed text actually differs.
        If DTpickerRefTime Then
            If RefTimeLabel.Content.ToString <> " " & NZtoAussie(DTPicker2text.Text) Then
                RefTimeLabel.Content = " " & NZtoAussie(DTPicker2text.Text)
                CheckForStoreChanges()
                Information.Visibility = Visibility.Hidden
            End If
        Else

            MYBRUSH = New SolidColorBrush(Colors.Blue)
            Dim PressBrush As Brush = MYBRUSH

            ' The label with the selected blue background receives the picked time; brushes are
            ' compared by their string form because each one is a new object.
            If Label16.Background.ToString = PressBrush.ToString Then
                PressBrush = New SolidColorBrush(Color.FromRgb(208, 192, 206)) '=press colour
                If Label16.Background.ToString <> PressBrush.ToString Then CourseStartTime = DTPicker2 'Eg 10:45

                Label16.Content = " " & NZtoAussie(CStr(CourseStartTime))
                Label16.Background = New SolidColorBrush(Colors.Blue)
                Label16.Foreground = New SolidColorBrush(Colors.White)
                TimeButtonsGo()
                DisableFrame2()
                If IsDate(Label17.Content) And IsDate(Label16.Content) Then Frame2Color()
            ElseIf Label17.Background.ToString = PressBrush.ToString Then
                CourseFinishTime = DTPicker2 'Eg 10:45
                Label17.Content = " " & NZtoAussie(CStr(CourseFinishTime))
                Label17.Background = New SolidColorBrush(Colors.Blue)
                Label17.Foreground = New SolidColorBrush(Colors.White)

                If IsDate(Label17.Content) And IsDate(Label16.Content) Then Frame2Color()
                EnableFrame2()

            End If
            ' Example: start 10:45 and finish 13:05 give 140 minutes, 20 left after Mod 60, and
            ' 120/60 = 2 hours, so the boxes show 2 and 20 and Label6 shows 2:20:00.
            If IsDate(Label16.Content) And IsDate(Label17.Content) Then
                FromTime = Label16.Content
                ToTime = Label17.Content
                DiffTimeMins = DateDiff(DateInterval.Minute, FromTime, ToTime)
                CurrentTimeInt = DiffTimeMins Mod 60
                CurrentTimeStr = CurrentTimeInt.ToString
                DiffTimeMins = DiffTimeMins - CurrentTimeInt
                ' The remainder has already been subtracted, so this division is exact.
                CurrentTimeInt = DiffTimeMins / 60
                DiffTimeHours = CurrentTimeInt.ToString
                CurrentTimeStr = Right("00" & CurrentTimeStr, 2)
                If Check3.IsChecked = False Then
                    Label6.Text = Trim(DiffTimeHours & ":" & CurrentTimeStr & ":00")
                End If
                TextHours.Text = DiffTimeHours
                TextMinutes.Text = CurrentTimeStr
            End If
            HasCourseChanged()
        End If
        SUBMESSAGE = "DTPicker2_Change"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub TimeClick()

        Const THISEVENT As String = " TimeClick. "

        If ERRORTRAP Then On Error Resume Next

        If InStr(SUBMESSAGE, THISEVENT) = 0 Then SUBMESSAGE = SUBMESSAGE & THISEVENT
        ' A zero Date value, the type's default, counts as unset and is reloaded from the text box
        ' before stepping.
        If DTPicker2 = #12:00:00 AM# Then DTPicker2 = DTPicker2text.Text ' May 2021
        Timer5.Interval = TimeSpan.FromMilliseconds(800)

        ' The four single-s tokens move the picker by one minute or one hour and push the result
        ' through DTPicker2_Change; the double-s tokens hand over to the command handlers instead.
        If TimeScroll = "NegMins" Then
            DTPicker2 = DateAdd(DateInterval.Minute, -1, DTPicker2)
        ElseIf TimeScroll = "NegHours" Then
            DTPicker2 = DateAdd(DateInterval.Hour, -1, DTPicker2)
        ElseIf TimeScroll = "PosHours" Then
            DTPicker2 = DateAdd(DateInterval.Hour, 1, DTPicker2)
        ElseIf TimeScroll = "PosMins" Then
            DTPicker2 = DateAdd(DateInterval.Minute, 1, DTPicker2)
        End If

        If TimeScroll = "NegMins" Or TimeScroll = "NegHours" Or TimeScroll = "PosHours" Or TimeScroll = "PosMins" Then
            UpdateFromButtons()
        End If
        If TimeScroll = "NeggMins" Then
            Command9_Click()
        ElseIf TimeScroll = "NeggHours" Then
            Command10_Click()
        ElseIf TimeScroll = "PossHours" Then
            Command11_Click()
        ElseIf TimeScroll = "PossMins" Then
            Command12_Click()

        End If

        SUBMESSAGE = "TimeClick"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Applies the stepped value to whichever label is selected, then writes it back into the text
    ''' box so both show the same time.
    ''' </summary>
    Private Sub UpdateFromButtons()
        DTPicker2_Change()
        SPEAK("START")
        DTPicker2text.Text = DTPicker2.ToString
    End Sub
    Private Sub TextMinutes_Keyup(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextMinutes.PreviewKeyUp
        ' Only Enter commits a duration edit; other keys leave the start and finish labels as they
        ' are.
        If e.Key = Key.Enter Then Duration_TextChanged()
    End Sub
    Private Sub TextHours_Keyup(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextHours.PreviewKeyUp
        If e.Key = Key.Enter Then Duration_TextChanged()
    End Sub

    '******************************************************************************************
    '******************************************************************************************

    Private Sub Duration_TextChanged()

        Dim DiffTimeHours, CurrentTimeInt, DiffTimeMins As Long
        Dim CurrentTimeStr, DiffTimeMinsString, DiffTimeHoursString As String
        Dim StartTime As Date, FinishTime As Date

        If ERRORTRAP Then On Error Resume Next

        ' The duration is measured from the start label, so nothing happens until a start time
        ' exists.
        If Not IsDate(Label16.Content) Then Exit Sub
        ' Val returns 0 for non-numeric text, so empty or text hours count as zero. Negative hours
        ' reset the whole duration to 0:00 and discard the minutes.
        If Val(TextHours.Text) < 0 Then
            TextHours.Text = "0"
            TextMinutes.Text = "00"
        End If

        ' Example: hours 1 and minutes 75 give 135 minutes; the round trip through DateAdd and
        ' DateDiff normalises this to 02 and 15, and the finish becomes start plus 2:15.
        DiffTimeMins = Val(TextHours.Text) * 60
        DiffTimeMins = DiffTimeMins + Val(TextMinutes.Text)

        StartTime = Label16.Content
        FinishTime = DateAdd(DateInterval.Minute, DiffTimeMins, StartTime)
        DurationFinish = FinishTime
        DiffTimeMins = DateDiff(DateInterval.Minute, StartTime, FinishTime)
        CurrentTimeInt = DiffTimeMins Mod 60
        DiffTimeMinsString = CurrentTimeInt.ToString
        DiffTimeMins = DiffTimeMins - CurrentTimeInt
        DiffTimeHours = DiffTimeMins / 60
        ' When the hour part comes out negative, for example with minutes of -90, the duration is
        ' clamped to 00:00.
        If DiffTimeHours < 0 Then
            DiffTimeHours = 0
            DiffTimeMinsString = "00"
        End If
        DiffTimeHoursString = DiffTimeHours.ToString
        DiffTimeHoursString = DiffTimeHoursString.PadLeft(2, "0"c)
        DiffTimeMinsString = Right("00" & DiffTimeMinsString, 2)
        If Check3.IsChecked = False Then Label6.Text = Trim(DiffTimeHoursString & ":" & DiffTimeMinsString & ":00")

        TextHours.Text = DiffTimeHoursString
        TextMinutes.Text = DiffTimeMinsString

        ' On the basis that the number of hours has been altered then calc rest

        DurationMins = Val(TextHours.Text) * 60
        DurationMins = DurationMins + Val(TextMinutes.Text)

        FinishTime = DateAdd(DateInterval.Minute, DurationMins, StartTime)
        Label17.Content = FinishTime.ToString
        DTPicker2 = FinishTime
        DTPicker2text.Text = FinishTime.ToString

        ' The date window is synced only while it is already shown.
        If DateShown Then
            DATEWINDOW.RemoteDate = FinishTime
            DATEWINDOW.RemoteDateChanged()
        End If

        SUBMESSAGE = "EventSetup.Duration_TextChanged"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Check5_CheckedChanged(sender As Object, e As EventArgs) Handles Check5.Click
        ' SkipCheck5 suppresses exactly one click and then clears itself.
        If SkipCheck5 Then
            SkipCheck5 = False
            Exit Sub
        End If

        Check5_Changed()

    End Sub
    Private Sub Check5_Changed()
        ' The course-change check runs only while the frame shows the earlier-course tags caption.
        If Frame12_1.Content = "Tags from earlier courses -" Then
            HasCourseChanged()
        End If
    End Sub
    Private Sub HasCourseChanged()

        If ERRORTRAP Then On Error Resume Next

        ' While IgnoreHasCourseChanged is set, the comparison is skipped and Command6 keeps its
        ' current visibility.
        If IgnoreHasCourseChanged Then Exit Sub
        ' Rebuilds CURRENT_LINE from the displayed fields; Command6 is shown whenever it differs
        ' from the reference line.
        ReadDisplay2Current()
        ' With an index past the end of CourseInfo, the line is compared with HoldLine, the last
        ' line recorded, instead of a stored entry, and the method exits before logging.
        If CourseIndex > UBound(CourseInfo) Then
            If HoldLine = CURRENT_LINE Then
                Command6.Visibility = Visibility.Hidden
            Else
                Command6.Visibility = Visibility.Visible
            End If
            Exit Sub
        End If
        ' HoldLine is refreshed before the comparison, so a later check on an index past the end
        ' compares against this latest line.
        HoldLine = CURRENT_LINE
        Dim CheckLine As String = CourseInfo(CourseIndex)
        If HoldLine <> CheckLine Then
            Command6.Visibility = Visibility.Visible
        Else
            Command6.Visibility = Visibility.Hidden
        End If

        SUBMESSAGE = "EventSetup.HasCourseChanged"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
 End Class
