' Pop-up window that lets the user pick a date and time from a six-week calendar grid, with step
' buttons for year, month, hour and minute, an AM/PM toggle and a typed time box. Every change
' rebuilds LocalDate from a "day month year hour:minute" string. That conversion throws for a day
' the month lacks, and each caller catches the error and either falls back to the previous date or
' shows a message. LoadDays is the one place that redraws the grid and re-derives MyYear, MyMonth,
' NowDate, NowHours and NowMinutes from LocalDate, so those fields match the shown date only after
' it runs. Holding a step button repeats the step on a DispatcherTimer whose interval shortens as
' it ticks, and the chosen date goes back through RETURNDATE and late-bound calls on CallingForm.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class DatePick
    ''' <summary>
    ''' Late-bound, so the calls made on it here (DateChosen, DateWindowKilled and
    ''' ReturnWithNewDate) are resolved only at run time.
    ''' </summary>
    Public CallingForm As Object
    ''' <summary>
    ''' Working date and time. Every control change rebuilds it and LoadDays redraws from it;
    ''' Form_load replaces an unset value with Now.
    ''' </summary>
    Public LocalDate As Date
    ''' <summary>
    ''' LoadDays puts LocalDate back to OldDate when it falls before MinDate or after MaxDate; an
    ''' unset MaxDate becomes Date.MaxValue.
    ''' </summary>
    Public MinDate As Date
    Public MaxDate As Date
    ''' <summary>
    ''' Copied back into LocalDate on Cancel and on any close that did not set ControlledCLose.
    ''' </summary>
    Public BackupDate As Date
    Public HoldDate As Date
    ''' <summary>
    ''' Read only by RemoteDateChanged.
    ''' </summary>
    Public RemoteDate As Date
    ''' <summary>
    ''' When True, each change LoadDays accepts is sent at once through
    ''' CallingForm.ReturnWithNewDate instead of waiting for a close button.
    ''' </summary>
    Public InstantReturn As Boolean
    ''' <summary>
    ''' Set by the Cancel and close buttons before Me.Close, so CloseForm can tell their closes from
    ''' any other.
    ''' </summary>
    Public ControlledCLose As Boolean
    ''' <summary>
    ''' Last date LoadDays accepted. It is the restore target when a rebuild throws or leaves the
    ''' Min/Max range, and the value compared against to decide whether the date really changed.
    ''' </summary>
    Private OldDate As Date
    Private MyColor As Color
    Private ValidDayBackColor As Color
    Private ValidDayForeColor As Color
    Private InvalidDayBackColor As Color
    Private InvalidDayForeColor As Color
    Private SelectedDayBackColor As Color
    Private SelectedDayForeColor As Color
    ''' <summary>
    ''' Upper bound 42 gives 43 slots; Form_load fills 1 to 42 and slot 0 stays Nothing, so the grid
    ''' is six rows of seven days.
    ''' </summary>
    Private Days(42) As Label
    Private Index As Integer
    ''' <summary>
    ''' MyYear and MyMonth hold the month on show; NewYear and NewMonth hold a proposed month that
    ''' CheckMonthDate copies across only after the date built from it converts.
    ''' </summary>
    Private MyYear As Integer
    Private MyMonth As Integer
    ''' <summary>
    ''' Day of the month, not a full date.
    ''' </summary>
    Private NowDate As Integer
    Private MyDay As Integer
    Private NowHours As Integer
    Private NowMinutes As Integer
    Private NewYear As Integer
    Private NewMonth As Integer
    Private TimerCount As Integer
    ''' <summary>
    ''' Set on mouse-down and read by the timer ticks so they repeat the same step.
    ''' </summary>
    Private ButtonName As String
    Private FirstLoad As Boolean
    ''' <summary>
    ''' One-shot flag: when True, the next LoadDays call clears it and returns without redrawing.
    ''' </summary>
    Private CancelLoadDays As Boolean
    Private MonthError As Boolean
    Private RemoteAccess As Boolean
    Private FormJustLoaded As Boolean
    Private Timer1 As System.Windows.Threading.DispatcherTimer
    Private Timer2 As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Height divided by width, fixed in DatePick_Loaded and then held by Datepick_Sizechanged.
    ''' </summary>
    Private MyRatio As Double
    Private Timer1Period As Integer
    Private Timer2Period As Integer
    Private Xleft As Integer
    Private Ytop As Integer
    Private Xwidth As Integer
    Private Yheight As Integer
    Private DLeft As Integer
    Private DTop As Integer
    Private DWidth As Integer
    Private DHeight As Integer
    Public StartX As Integer
    Public StartY As Integer

    ''' <summary>
    ''' Lets the owning code push RemoteDate in. RemoteAccess steers LoadDays into its last branch,
    ''' so the pushed date is shown with a brief panel flash but is neither written to RETURNDATE
    ''' nor sent through ReturnWithNewDate; LoadDays clears the flag itself.
    ''' </summary>
    Public Sub RemoteDateChanged()
        RemoteAccess = True
        LocalDate = RemoteDate
        LoadDays()
        MyMonth = NewMonth
        MyYear = NewYear
    End Sub
    ''' <summary>
    ''' A double-click selects the whole typed time so it can be overtyped.
    ''' </summary>
    Private Sub TextDouble() Handles TextDate.PreviewMouseDoubleClick
        TextDate.SelectAll()
    End Sub
    Private Sub TextChanged(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextDate.KeyUp

        ' Only Return commits the typed time; other keys just edit the box.
        If e.Key = System.Windows.Input.Key.Return Then TextDate_Test()

    End Sub

    ''' <summary>
    ''' Parses free text such as "7:30 pm", "1945" or "730p" into NowHours and NowMinutes, then
    ''' rebuilds LocalDate on the current day. Digits go into Number until the first non-digit and
    ''' into MyString after it; the second non-digit moves to the AM/PM stage, and a P met at either
    ''' switch ends the scan as PM.
    ''' </summary>
    Private Sub TextDate_Test()
        Dim MyText As String
        Dim MyString As String
        Dim Number As String
        Dim AMPM As String
        Dim OneLetter As String
        Dim WorkEFF As String
        'There is no input error checking in this routine
        'but an On Error statement is included in case the user
        'has entered nomsense times such as 111:222 k
        'Always trimmed for leading and trailing spaces
        MyText = Trim(TextDate.Text)
        Try
            Number = ""
            MyString = ""
            WorkEFF = "Hours"
            'Default
            AMPM = "AM"
            OneLetter = "A"
            ' Trace for "7:30 pm": 7 goes to Number, the colon switches to minutes, 30 goes to
            ' MyString, the space switches to the AMPM stage, and p sets PM and leaves the loop.
            Do While Len(MyText) <> 0
                OneLetter = Strings.Left(MyText, 1)
                MyText = Right(MyText, Len(MyText) - 1)
                If IsCharNumber(OneLetter) Then
                    If WorkEFF = "Hours" Then
                        Number = Number + OneLetter
                    Else
                        'WorkEFF is Minutes
                        MyString = MyString + OneLetter
                    End If
                Else
                    'OneLetter is not a number
                    'If the OneLetter is a floodgate as below, change WorkEFF
                    If WorkEFF = "Hours" Then
                        WorkEFF = "Minutes"
                        If UCase(OneLetter) = "P" Then AMPM = "PM" : Exit Do
                    ElseIf WorkEFF = "Minutes" Then
                        WorkEFF = "AMPM"
                        If UCase(OneLetter) = "P" Then AMPM = "PM" : Exit Do
                    ElseIf WorkEFF = "AMPM" Then
                        ' In the AMPM stage only an A or a P decides the suffix; other non-digits
                        ' are passed over.
                        If IsCharLetter(OneLetter) = True Then
                            If UCase(OneLetter) = "P" Then
                                AMPM = "PM"
                                Exit Do
                            ElseIf UCase(OneLetter) = "A" Then
                                AMPM = "AM"
                                Exit Do
                            End If
                        End If
                    End If
                End If
            Loop
            '
            'THERE ARE LETTERS WITHOUT NUMBERS
            If MyString = "" Then
                'Maybe 4 digits as hours and minutes
                If Len(Number) > 2 Then
                    ' No separator was typed, so the last two digits are the minutes: "1945" gives
                    ' Number "19" and MyString "45".
                    MyString = Right(Number, 2)
                    Number = Strings.Left(Number, Len(Number) - 2)
                    ' OneLetter still holds the last character read, so a trailing p, as in
                    ' "730p", turns hour 7 into 19 here; the lines after this block fold it back
                    ' to 7 PM.
                    If UCase(OneLetter) = "P" And Val(Number) < 12 Then Number = (Val(Number) + 12).ToString
                    'If OneLetter is P for PM then sets the AMPM
                    If UCase(OneLetter) = "P" Then
                        AMPM = "PM"
                    ElseIf UCase(OneLetter) = "A" Then
                        AMPM = "AM"
                    Else
                        'This is all 24 hour time, enter before midnight as PM
                        If Val(Number) < 12 Then
                            AMPM = "AM"
                        Else
                            AMPM = "PM"
                        End If
                    End If
                Else
                    ' Reached for one or two digits with no minutes, such as "7pm"; LocalDate is
                    ' left untouched.
                    MESSAGEACTIVE = True
                    reply = MsgBox("You need hours as well as minutes. Use" &
                    " a preceding 0 for minutes after midnight." &
                    vbCrLf & "Choose a different time and try again.",
                    MsgBoxStyle.Exclamation, "No hours value.")
                    Exit Sub
                End If
            End If
            '
            If Val(Number) > 23 Then Number = "0"
            ' Out-of-range hours are forced rather than rejected: above 23 has just become 0, and
            ' 13 to 23 become 1 to 11 with PM.
            If Val(Number) > 12 Then Number = (Val(Number) - 12).ToString : AMPM = "PM"
            ' Maps the 12-hour pair to 0-23: 12 AM gives 0, 12 PM gives 24 which is set back to
            ' 12, and 7 PM gives 19.
            If Number = "12" And AMPM = "AM" Then
                NowHours = 0
            ElseIf AMPM = "PM" Then
                NowHours = CInt(Val(Number) + 12)
                If NowHours > 23 Then NowHours = 12
            Else
                NowHours = CInt(Val(Number))
            End If
            'AM and PM handled separately because Number is 12 PM
            If Val(MyString) > 59 Then
                ' Minutes above 59 become 00.
                MyString = "00"
            End If
            TextDate.Text = Number + ":" + MyString + " " + AMPM
            ShowHOURS.Content = Number + ":" + MyString
            ShowAMPM.Content = AMPM
            'NowMinutes holds minutes as an integer not a string
            NowMinutes = CInt(MyString)
            HoldDate = LocalDate
            'Serious risk of error so "Try" again in LoadDays
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            ' Rebuilds the same day from NewMonth and NewYear, which LoadDays last synced with
            ' MyMonth and MyYear, and redraws the grid.
            CheckMonthDate()
            'Highlights that the day chosen has changed.
            CLOSEbutton.Focus()
        Catch ex As Exception
            ' Any exception in the parse or the date conversion ends here, with the old LocalDate
            ' kept.
            MESSAGEACTIVE = True
            reply = MsgBox("Cannot recognise " & Trim(TextDate.Text) &
            "as a time." + vbCrLf & "Choose a different time and try again.",
            MsgBoxStyle.Exclamation, "INVALID TIME FORMAT.")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Mouse-down applies one step at once and starts Timer1 at 700 ms so that holding the button
    ''' repeats it. The timer is not started when the first step was rejected, and mouse-up stops
    ''' it.
    ''' </summary>
    Private Sub YearLEFT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YearLEFT.PreviewMouseDown
        Timer1Period = 700
        Timer1.Interval = TimeSpan.FromMilliseconds(Timer1Period)
        ButtonName = "DownYear"
        DownYear()
        If MonthError = False Then Timer1.Start()
        'Timer is faster than clicking
    End Sub

    Private Sub YearLEFT_UnClick(sender As System.Object, e As System.EventArgs) Handles YearLEFT.PreviewMouseUp
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Drops one year with the same month, day and time. NewYear is floored at 0, and
    ''' CheckMonthDate decides whether the result converts.
    ''' </summary>
    Private Sub DownYear()
        NewYear = MyYear - 1
        If NewYear < 1 Then NewYear = 0
        NewMonth = MyMonth
        HoldDate = LocalDate
        CheckMonthDate()
    End Sub

    Private Sub YearRIGHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YearRIGHT.PreviewMouseDown
        Timer1Period = 700
        Timer1.Interval = TimeSpan.FromMilliseconds(Timer1Period)
        ButtonName = "UpYear"
        UpYear()
        If MonthError = False Then Timer1.Start()
        'Timer is faster than clicking
    End Sub

    Private Sub YearRIGHT_UnClick(sender As System.Object, e As System.EventArgs) Handles YearRIGHT.PreviewMouseUp
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Raises the year by one, capped at 2999.
    ''' </summary>
    Private Sub UpYear()
        NewYear = MyYear + 1
        If NewYear > 2999 Then NewYear = 2999
        NewMonth = MyMonth
        HoldDate = LocalDate
        CheckMonthDate()
    End Sub

    Private Sub MonthLEFT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonthLEFT.PreviewMouseDown
        Timer1Period = 700
        Timer1.Interval = TimeSpan.FromMilliseconds(Timer1Period)
        ButtonName = "DownMonth"
        'Timer is faster than clicking
        DownMonth()
        If MonthError = False Then Timer1.Start()
    End Sub

    Private Sub MonthLEFT_UnClick(sender As System.Object, e As System.EventArgs) Handles MonthLEFT.PreviewMouseUp
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Moves back one month, wrapping January to December of the previous year. The day and time
    ''' are kept, so CheckMonthDate rejects a day the new month lacks.
    ''' </summary>
    Private Sub DownMonth()
        ' With ERRORTRAP set, errors jump to the label. The label is also reached by falling
        ' through, so SUBMESSAGE is set on every exit and ADDtoLOG runs only when Err.Number is
        ' nonzero.
        If ERRORTRAP Then On Error GoTo Datepick_DownMonthERROR
        NewMonth = MyMonth - 1
        NewYear = MyYear
        If NewMonth < 1 Then NewMonth = 12 : NewYear = NewYear - 1
        HoldDate = LocalDate
        CheckMonthDate()
Datepick_DownMonthERROR:
        SUBMESSAGE = "Datepick_DownMonth"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MonthRIGHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonthRIGHT.PreviewMouseDown
        Timer1Period = 700
        Timer1.Interval = TimeSpan.FromMilliseconds(Timer1Period)
        ButtonName = "UpMonth"
        'Timer is faster than clicking
        UpMonth()
        If MonthError = False Then Timer1.Start()
    End Sub

    Private Sub MonthRIGHT_UnClick(sender As System.Object, e As System.EventArgs) Handles MonthRIGHT.PreviewMouseUp
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Moves forward one month, wrapping December to January of the next year.
    ''' </summary>
    Private Sub UpMonth()
        If ERRORTRAP Then On Error GoTo Datepick_UpMonthERROR
        NewMonth = MyMonth + 1
        NewYear = MyYear
        If NewMonth > 12 Then NewMonth = 1 : NewYear = NewYear + 1
        HoldDate = LocalDate
        CheckMonthDate()
Datepick_UpMonthERROR:
        SUBMESSAGE = "Datepick_Upmonth"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Commits NewMonth and NewYear only when the date built from them converts. Example: on 31
    ''' January, UpMonth proposes "31 2 ...", which throws, so MyMonth stays January, the message
    ''' shows, and MonthError keeps the click handler from starting the repeat timer.
    ''' </summary>
    Private Sub CheckMonthDate()

        'When the MonthRIGHT or MonthLEFT buttons are being used
        'an error is tried and trapped.
        MonthError = False
        Try
            'An important error trap that disables the rest of this subroutine
            'when the proposed date is incorrect.
            LocalDate = NowDate & " " & NewMonth & " " & NewYear &
            " " & NowHours & ":" & NowMinutes
            LoadDays()
            MyMonth = NewMonth
            MyYear = NewYear
        Catch ex As Exception
            ' Stopping here keeps a held button from raising the same message on every tick.
            Timer1.Stop()
            MESSAGEACTIVE = True
            reply = MsgBox("You are choosing a date outside" &
            " the days in " & MonthName(NewMonth, False) & "." &
            vbCrLf & "Choose a different date and try again.",
            MsgBoxStyle.Exclamation, "INVALID DATE")
            MonthError = True
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The hour and minute buttons use the same hold-to-repeat pattern on Timer2, but with no
    ''' rejection check, so the timer always starts.
    ''' </summary>
    Private Sub HoursUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoursUP.PreviewMouseDown
        Timer2Period = 700
        Timer2.Interval = TimeSpan.FromMilliseconds(700)
        ButtonName = "UpHours"
        UpHours()
        Timer2.Start()
    End Sub

    Private Sub HoursUP_UnClick(sender As System.Object, e As System.EventArgs) Handles HoursUP.PreviewMouseUp
        Timer2.Stop()
    End Sub

    Private Sub HoursDOWN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoursDOWN.PreviewMouseDown
        Timer2Period = 700
        Timer2.Interval = TimeSpan.FromMilliseconds(700)
        'Timer is faster than clicking
        ButtonName = "DownHours"
        DownHours()
        Timer2.Start()
    End Sub

    Private Sub HoursDOWN_UnClick(sender As System.Object, e As System.EventArgs) Handles HoursDOWN.PreviewMouseUp
        Timer2.Stop()
    End Sub

    ''' <summary>
    ''' Adds an hour and rolls over midnight into the next day, month and year. Example: 23:00 on 31
    ''' December gives NowHours 0, NowDate 1, NewMonth 1 and MyYear plus one, and CheckMonthDate
    ''' then redraws 1 January. If any rebuild throws, LocalDate goes back to OldDate.
    ''' </summary>
    Private Sub UpHours()
        OldDate = LocalDate
        Try
            NowHours = NowHours + 1
            If NowHours > 23 Then
                NowHours = 0
                NowDate = NowDate + 1
                ' Days are counted for the month on show, before NewMonth moves on.
                Dim DaysInMonth As Integer = Date.DaysInMonth(MyYear, MyMonth)
                If NowDate > DaysInMonth Then
                    NowDate = 1
                    NewMonth = NewMonth + 1
                    If NewMonth > 12 Then
                        NewMonth = 1 : MyYear = MyYear + 1
                        NewYear = MyYear
                    End If
                End If
                HoldDate = LocalDate
                CheckMonthDate()
            End If
            ' MyMonth and MyYear are read here, after CheckMonthDate may have moved them.
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            LoadDays()
        Catch ex As Exception
            LocalDate = OldDate
            LoadDays()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Takes off an hour and rolls back past midnight. When the day reaches 0 it becomes the last
    ''' day of the previous month, so 00:00 on 1 March 2024 gives 23:00 on 29 February.
    ''' </summary>
    Private Sub DownHours()
        OldDate = LocalDate
        Try
            NowHours = NowHours - 1
            If NowHours < 0 Then
                NowHours = 23
                NowDate -= 1
                If NowDate = 0 Then
                    NewMonth = NewMonth - 1
                    If NewMonth < 1 Then
                        NewMonth = 12
                        MyYear = MyYear - 1
                        NewYear = MyYear
                    End If
                    ' Counted after the month and year have moved, so the previous month's length
                    ' is used.
                    Dim DaysInMonth As Integer = Date.DaysInMonth(MyYear, NewMonth)
                    NowDate = DaysInMonth
                End If
                HoldDate = LocalDate
                CheckMonthDate()
            End If
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            LoadDays()
        Catch ex As Exception
            LocalDate = OldDate
            LoadDays()
            Exit Sub
        End Try
    End Sub

    Private Sub MinutesUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinutesUP.PreviewMouseDown
        Timer2Period = 700
        Timer2.Interval = TimeSpan.FromMilliseconds(700)
        ButtonName = "UpMinutes"
        UpMinutes()
        Timer2.Start()
    End Sub

    Private Sub MinutesUP_UnClick(sender As System.Object, e As System.EventArgs) Handles MinutesUP.PreviewMouseUp
        Timer2.Stop()
    End Sub

    Private Sub MinutesDOWN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinutesDOWN.PreviewMouseDown
        Timer2Period = 700
        Timer2.Interval = TimeSpan.FromMilliseconds(700)
        ButtonName = "DownMinutes"
        DownMinutes()
        Timer2.Start()
    End Sub

    ''' <summary>
    ''' Restores BackupDate before closing, and ControlledCLose stops CloseForm from restoring it
    ''' again. When the restored date differs from OldDate, this LoadDays still writes it to
    ''' RETURNDATE and, with InstantReturn, to ReturnWithNewDate.
    ''' </summary>
    Private Sub CANCELbutton_Click(sender As Object, e As RoutedEventArgs) Handles CANCELme.Click
        'Cancel the pop-up display
        LocalDate = BackupDate
        DATEPICKCANCELLED = True
        ControlledCLose = True
        LoadDays()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes keeping whatever LocalDate already holds; text in the time box is not parsed on this
    ''' path.
    ''' </summary>
    Private Sub CLOSE_clicked() Handles CLOSEme.Click
        DATEPICKCANCELLED = False
        ControlledCLose = True
        Me.Close()
        'This lets the form close in the subroutine CloseForm
    End Sub

    ''' <summary>
    ''' Parses the time box first, so a typed time counts even without Return. It then publishes
    ''' LocalDate to RETURNDATE and calls DateChosen on the caller, swallowing any exception from
    ''' those steps so the window still closes.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles CLOSEbutton.Click
        DATEPICKCANCELLED = False
        ControlledCLose = True
        'There's a danger that a delay between LoadDays and
        'FormClosed may return a changed date - set the width back
        DATEPICKWIDTH = 0
        TextDate_Test()
        Try
            If LocalDate <> RETURNDATE Then
                RETURNDATE = LocalDate
                LoadDays()
            End If
            'On error if the form has closed in converter
            CallingForm.DateChosen()
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub
    Private Sub MinutesDOWN_UnClick(sender As System.Object, e As System.EventArgs) Handles MinutesDOWN.PreviewMouseUp
        Timer2.Stop()
    End Sub
    ''' <summary>
    ''' Adds a minute; past 59 it resets to 0 and carries into UpHours. CancelLoadDays makes the
    ''' first LoadDays reached inside UpHours return at once, leaving the redraw to the LoadDays
    ''' below.
    ''' </summary>
    Private Sub UpMinutes()
        CancelLoadDays = False
        OldDate = LocalDate
        Try
            NowMinutes = NowMinutes + 1
            If NowMinutes > 59 Then
                NowMinutes = 0
                CancelLoadDays = True
                UpHours()
            End If
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            LoadDays()
        Catch ex As Exception
            LocalDate = OldDate
            LoadDays()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of UpMinutes: below 0 the minutes become 59 and borrow an hour through DownHours.
    ''' </summary>
    Private Sub DownMinutes()
        CancelLoadDays = False
        OldDate = LocalDate
        Try
            NowMinutes = NowMinutes - 1
            If NowMinutes < 0 Then
                NowMinutes = 59
                CancelLoadDays = True
                DownHours()
            End If
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            LoadDays()
        Catch ex As Exception
            LocalDate = OldDate
            LoadDays()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Flips the half of the day by moving NowHours 12 either way, so 09:15 AM becomes 21:15. The
    ''' label text, not NowHours, decides the direction.
    ''' </summary>
    Private Sub ShowAMPM_Click(sender As Object, e As RoutedEventArgs) Handles ShowAMPM.Click
        OldDate = LocalDate
        Try
            If ShowAMPM.Content.ToString = "AM" Then
                ShowAMPM.Content = "PM"
                If NowHours < 12 Then NowHours = NowHours + 12
            Else
                ShowAMPM.Content = "AM"
                If NowHours > 11 Then NowHours = NowHours - 12
            End If
            LocalDate = NowDate & " " & MyMonth & " " & MyYear &
                        " " & NowHours & ":" & NowMinutes
            LoadDays()
            ShowAMPM.Focus()
        Catch ex As Exception
            LocalDate = OldDate
            LoadDays()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the held hour or minute step. The interval set inside each case is replaced at the
    ''' end by Timer2Period, which runs 700, 300, 200, 150, 120, 100 and then falls back to 200, so
    ''' a long hold cycles through 200, 150, 120 and 100.
    ''' </summary>
    Private Sub Timer2_Tick()
        Select Case ButtonName
            Case "UpHours"
                UpHours()
                Timer2.Interval = TimeSpan.FromMilliseconds(150)
            Case "DownHours"
                DownHours()
                Timer2.Interval = TimeSpan.FromMilliseconds(150)
            Case "UpMinutes"
                UpMinutes()
                Timer2.Interval = TimeSpan.FromMilliseconds(100)
            Case "DownMinutes"
                DownMinutes()
                Timer2.Interval = TimeSpan.FromMilliseconds(100)
            Case Else
                Timer2.Stop()
        End Select
        'Accelerate
        Select Case Timer2Period
            Case 700
                Timer2Period = 300
            Case 300
                Timer2Period = 200
            Case 200
                Timer2Period = 150
            Case 150
                Timer2Period = 120
            Case 120
                Timer2Period = 100
            Case Else
                Timer2Period = 200
        End Select
        Timer2.Interval = TimeSpan.FromMilliseconds(Timer2Period)
        SPEAK("START")
    End Sub

    ''' <summary>
    ''' Repeats the held year or month step. Its period runs 700, 300, 200, 150 and then alternates
    ''' between 200 and 150 while the button stays down.
    ''' </summary>
    Private Sub Timer1_Tick()
        Select Case ButtonName
            Case "DownYear"
                DownYear()
            Case "UpYear"
                UpYear()
            Case "DownMonth"
                DownMonth()
            Case "UpMonth"
                UpMonth()
            Case Else
                Timer1.Stop()
        End Select
        'Accelerate
        Select Case Timer1Period
            Case 700
                Timer1Period = 300
            Case 300
                Timer1Period = 200
            Case 200
                Timer1Period = 150
            Case Else
                Timer1Period = 200
        End Select
        Timer1.Interval = TimeSpan.FromMilliseconds(Timer1Period)
    End Sub

    ''' <summary>
    ''' Runs from DatePick_Loaded after both timers exist. It wires the 42 labels into Days, sets
    ''' the grid colours, fills defaults for unset dates and draws the first grid.
    ''' </summary>
    Private Sub Form_load()
        'Form loads with the current date and time unless a date has been passed in.
        'The calendar shows 42 days starting from the beginning of the week
        'that holds the first day of the month.
        If ERRORTRAP Then On Error GoTo DateChoseERROR
        ' A non-zero DATEPICKWIDTH overrides the 400 default width.
        Me.Width = 400.0
        If DATEPICKWIDTH <> 0 Then Me.Width = DATEPICKWIDTH
        Days(1) = Label1
        Days(2) = Label2
        Days(3) = Label3
        Days(4) = Label4
        Days(5) = Label5
        Days(6) = Label6
        Days(7) = Label7
        Days(8) = Label8
        Days(9) = Label9
        Days(10) = Label10
        Days(11) = Label11
        Days(12) = Label12
        Days(13) = Label13
        Days(14) = Label14
        Days(15) = Label15
        Days(16) = Label16
        Days(17) = Label17
        Days(18) = Label18
        Days(19) = Label19
        Days(20) = Label20
        Days(21) = Label21
        Days(22) = Label22
        Days(23) = Label23
        Days(24) = Label24
        Days(25) = Label25
        Days(26) = Label26
        Days(27) = Label27
        Days(28) = Label28
        Days(29) = Label29
        Days(30) = Label30
        Days(31) = Label31
        Days(32) = Label32
        Days(33) = Label33
        Days(34) = Label34
        Days(35) = Label35
        Days(36) = Label36
        Days(37) = Label37
        Days(38) = Label38
        Days(39) = Label39
        Days(40) = Label40
        Days(41) = Label41
        Days(42) = Label42
        'SET THE DEFAULT COLOURS FOR THE CALENDAR DISPLAYS

        ValidDayBackColor = Colors.White
        ValidDayForeColor = Colors.Black
        InvalidDayBackColor = Colors.Gainsboro
        InvalidDayForeColor = Colors.DimGray
        SelectedDayBackColor = Colors.OliveDrab
        SelectedDayForeColor = Colors.White
        Dim I As Integer
        ' Every day cell routes its mouse-down to DayClicked.
        For I = 1 To 42
            AddHandler Days(I).PreviewMouseDown, AddressOf DayClicked
            Days(I).ToolTip = "Click to select this date." & vbCrLf &
                                "Selected date changes background colour."
        Next
        ' An unset Date field equals #12:00:00 AM#, so an unset LocalDate becomes the current date
        ' and time.
        If LocalDate = #12:00:00 AM# Then LocalDate = Now
        If MinDate = #12:00:00 AM# Then MinDate = #12:00:00 AM#
        'The end date is very distant
        If MaxDate = #12:00:00 AM# Then MaxDate = Date.MaxValue
        'An intital appearance of the calendar
        FirstLoad = True
        DATEPICKCANCELLED = False
        ControlledCLose = False
        ' FirstLoad, set just above, makes this first LoadDays skip its change-reporting branch,
        ' so opening the window does not touch RETURNDATE.
        LoadDays()
        'The form can now be expanded by the user
        FormJustLoaded = True
DateChoseERROR:
        SUBMESSAGE = "DatePick_Form_load"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Runs on every close, whichever route closed the window.
    ''' </summary>
    Private Sub Close_Form() Handles Me.Closed
        'The calling form is told to complete the closing tasks.
        CloseForm()
    End Sub

    ''' <summary>
    ''' A close not flagged by ControlledCLose, such as the title bar close, is treated as a cancel:
    ''' BackupDate comes back and DATEPICKCANCELLED is set. CallingForm.DateWindowKilled is then
    ''' called.
    ''' </summary>
    Public Sub CloseForm()
        If ERRORTRAP Then On Error GoTo Datepick_CloseFormERROR
        If ControlledCLose = False Then
            LocalDate = BackupDate
            DATEPICKCANCELLED = True
            LoadDays()
        End If
        CallingForm.DateWindowKilled()
Datepick_CloseFormERROR:
        SUBMESSAGE = "DatePick_CloseForm"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' MESSAGEACTIVE is set before each message box in this window, so the next activation clears
    ''' it and takes focus back.
    ''' </summary>
    Private Sub Form_Activate() Handles Me.Activated
        'Manipulation of the message box, in case it has been sent behind
        'Me is the active form.
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Me.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Selects a day in the month on show. Greyed cells belong to the adjoining months and are
    ''' ignored by comparing the cell's brush text with the invalid colour's text. Errors are
    ''' swallowed, including the empty slot 0 reached when GetIndex cannot read a name.
    ''' </summary>
    Private Sub DayClicked(sender As Object, e As EventArgs)
        Try
            Index = GetIndex(CType(sender, Label))
            'Index takes the number after "Label"
            MYBRUSH = New Windows.Media.SolidColorBrush(InvalidDayBackColor)
            If Days(Index).Background.ToString = MYBRUSH.Color.ToString Then
                Exit Sub
            End If
            OldDate = LocalDate
            ' The cell text is the day number; the time, month and year stay as they are.
            NowDate = CInt(Days(Index).Content)
            LocalDate = NowDate & " " & MyMonth & " " & MyYear & " " &
            NowHours & ":" & NowMinutes
            LoadDays()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the grid and re-derives MyYear, MyMonth, NowDate, NowHours and NowMinutes from
    ''' LocalDate, after first putting LocalDate back to OldDate if it falls outside MinDate to
    ''' MaxDate. Its last block reports a changed date to the caller, or flashes the panel when
    ''' nothing changed.
    ''' </summary>
    Public Sub LoadDays()
        If ERRORTRAP Then On Error GoTo Datepick_LoadDaysERROR
        If CancelLoadDays = True Then CancelLoadDays = False : Exit Sub
        'Declare variables
        Dim NumberDays As Integer
        Dim NumberDaysPrevMonth As Integer
        Dim NewDaysPrevMonth As Integer
        Dim NewDaysThisMonth As Integer
        Dim P As Integer
        Dim StringDate As Date
        Dim DayOfWeek1 As Integer
        Dim MondayFirst As Integer
        Dim NewDaysNextMonth As Integer
        Dim TempHour As Integer
        Dim TempMinute As String
        Dim MonthName As String

        If InStr(SUBMESSAGE, " LoadDays. ") = 0 Then
            SUBMESSAGE = SUBMESSAGE + " LoadDays. "
        End If
        If ERRORTRAP Then On Error GoTo Datepick_LoadDaysERROR
        ' A positive second count means LocalDate is before MinDate; the next test catches dates
        ' after MaxDate.
        If DateDiff(DateInterval.Second, LocalDate, MinDate) > 0 Then
            LocalDate = OldDate
        End If
        If DateDiff(DateInterval.Second, MaxDate, LocalDate) > 0 Then
            LocalDate = OldDate
        End If
        MyYear = Year(LocalDate)
        MyMonth = Month(LocalDate)
        NewMonth = MyMonth
        NewYear = MyYear
        MyDay = Weekday(LocalDate, FirstDayOfWeek.Sunday)
        NowDate = CInt(DatePart(DateInterval.Day, LocalDate,
        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        NowHours = CInt(DatePart(DateInterval.Hour, LocalDate,
        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        NowMinutes = CInt(DatePart(DateInterval.Minute, LocalDate,
        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        ShowAMPM.Content = "AM"
        TempHour = NowHours
        If NowHours >= 12 Then
            ShowAMPM.Content = "PM"
        End If
        If NowHours > 12 Then
            TempHour = NowHours - 12
        End If
        '
        ShowYEAR.Content = MyYear.ToString
        ' Hours show in 12-hour form, padded to two characters, with hour 0 shown as 12: 00:05
        ' shows as "12:05" AM and 13:05 as " 1:05" PM.
        ShowHOURS.Content = Right("  " + Trim(TempHour.ToString), 2)
        If ShowHOURS.Content.ToString = " 0" Then ShowHOURS.Content = "12"
        TempMinute = NowMinutes.ToString
        If Len(TempMinute) < 2 Then TempMinute = Strings.Left(("0" + TempMinute), 2)
        ShowHOURS.Content = ShowHOURS.Content.ToString + ":" + TempMinute
        DayOfWeek1 = 1
        ' NumberDaysPrevMonth is the previous month and NumberDays its year; they serve only to
        ' count the previous month's days for the leading cells.
        NumberDaysPrevMonth = MyMonth - 1 'One month earlier
        NumberDays = MyYear             'Year of the month earlier
        If NumberDaysPrevMonth < 1 Then
            NumberDaysPrevMonth = 12
            NumberDays = NumberDays - 1
        End If
        ' Date.DaysInMonth rejects year 0, which stepping back from January of year 1 would give.
        If NumberDays = 0 Then NumberDays = 1 : MyYear = 2
        'Only one time that this code failed due to a rounding error,
        'only way to stop it is to eliminate this undectable state
        'Month name for ShowMONTH
        MonthName = DateAndTime.MonthName(MyMonth, False)
        ShowMONTH.Content = MonthName
        NewDaysThisMonth = DateTime.DaysInMonth(MyYear, MyMonth)
        NewDaysPrevMonth = DateTime.DaysInMonth(NumberDays, NumberDaysPrevMonth)
        ' The 1st of the shown month, built with the current time.
        StringDate = "1 " & MyMonth & " " & MyYear & " " & NowHours & ":" & NowMinutes
        ' The number of leading cells is the weekday of the 1st minus one, Sunday being 1.
        ' Example: a month starting on Wednesday gives DayOfWeek1 4 and three leading cells, which
        ' show 28, 29 and 30 after a 30-day month.
        DayOfWeek1 = Weekday(StringDate, FirstDayOfWeek.Sunday)
        'One is Sunday
        MondayFirst = DayOfWeek1 - 1
        If DayOfWeek1 = 1 Then MondayFirst = 0
        'Month drawing from the beginning of this month
        For P = 1 To MondayFirst
            MYBRUSH = New Windows.Media.SolidColorBrush(InvalidDayBackColor)
            Days(P).Background = MYBRUSH
            MYBRUSH = New Windows.Media.SolidColorBrush(InvalidDayForeColor)
            Days(P).Foreground = MYBRUSH
            Days(P).Content = (NewDaysPrevMonth - MondayFirst + P).ToString
        Next
        ' The month's own days follow. At most 6 leading cells plus 31 days is 37, so they always
        ' fit in the 42 cells, and the remainder go to the next month counting from 1.
        For P = MondayFirst + 1 To NewDaysThisMonth + MondayFirst
            MYBRUSH = New Windows.Media.SolidColorBrush(ValidDayBackColor)
            Days(P).Background = MYBRUSH
            MYBRUSH = New Windows.Media.SolidColorBrush(ValidDayForeColor)
            Days(P).Foreground = MYBRUSH
            Days(P).Content = (P - MondayFirst).ToString
            ' The cell matching NowDate gets the selected colours.
            If Days(P).Content.ToString = Trim(NowDate.ToString) Then
                MYBRUSH = New Windows.Media.SolidColorBrush(SelectedDayBackColor)
                Days(P).Background = MYBRUSH
                MYBRUSH = New Windows.Media.SolidColorBrush(SelectedDayForeColor)
                Days(P).Foreground = MYBRUSH
            End If
        Next
        NewDaysNextMonth = 1
        For P = NewDaysThisMonth + MondayFirst + 1 To 42
            MYBRUSH = New Windows.Media.SolidColorBrush(InvalidDayBackColor)
            Days(P).Background = MYBRUSH
            MYBRUSH = New Windows.Media.SolidColorBrush(InvalidDayForeColor)
            Days(P).Foreground = MYBRUSH
            Days(P).Content = NewDaysNextMonth.ToString
            NewDaysNextMonth = NewDaysNextMonth + 1
        Next
        ' The first draw only clears FirstLoad. After that, a real change that RemoteDateChanged
        ' did not push in is published to RETURNDATE and, with InstantReturn, to the caller, and
        ' OldDate moves on. Otherwise, whether nothing changed, a change was reverted or a date
        ' was pushed remotely, the panel flashes gold for about 200 ms.
        If FirstLoad = True Then
            FirstLoad = False
        ElseIf LocalDate <> OldDate And RemoteAccess = False Then
            RETURNDATE = LocalDate
            If InstantReturn Then CallingForm.ReturnWithNewDate()
            OldDate = LocalDate
        Else
            NewMonth = MyMonth
            NewYear = MyYear
            MYBRUSH = New Windows.Media.SolidColorBrush(Colors.Gold)
            Panel1.Fill = MYBRUSH
            RogaineID.DoEvents()
            System.Threading.Thread.Sleep(200)
            MYBRUSH = New Windows.Media.SolidColorBrush(Colors.SteelBlue)
            Panel1.Fill = MYBRUSH
        End If
        RemoteAccess = False
        ' The time box is rewritten from the labels, so any text not yet committed with Return is
        ' replaced.
        TextDate.Text = ShowHOURS.Content.ToString + " " + ShowAMPM.Content.ToString
Datepick_LoadDaysERROR:
        SUBMESSAGE = "Datepick.LoadDays"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Reads the cell number from a label name by dropping its first five characters, so "Label17"
    ''' gives 17. A non-numeric remainder, or a name shorter than five characters that makes Right
    ''' throw, gives 0.
    ''' </summary>
    Private Function GetIndex(sender As Object) As Integer
        Dim T As String
        T = sender.Name.ToString
        Try
            T = Right(T, Len(T) - 5)
            If IsInteger(T) = True Then
                Return CInt(Val(T))
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' True only for a non-empty string made entirely of digit characters; signs, spaces and
    ''' decimal points fail.
    ''' </summary>
    Private Function IsInteger(ByVal Value As String) As Boolean
        If Value = "" Then Return False
        Dim CH As Char
        For Each CH In Value
            If Char.IsDigit(CH) = False Then Return False
        Next CH
        Return True
    End Function

    ''' <summary>
    ''' Sets the starting size and MyRatio, creates both repeat timers and then runs Form_load,
    ''' which sets the width again; the step buttons use these timers.
    ''' </summary>
    Private Sub DatePick_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        Me.MaxWidth = 1600
        Me.Width = 460
        Me.Height = 320
        ' 320 / 460, about 0.696.
        MyRatio = Me.Height / Me.Width
        'Using the DispatchTimers declared in windows.threading
        Timer1 = New System.Windows.Threading.DispatcherTimer
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
        Timer2 = New System.Windows.Threading.DispatcherTimer
        AddHandler Timer2.Tick, AddressOf Timer2_Tick
        Form_load()
    End Sub

    ''' <summary>
    ''' Once Form_load has finished, any resize keeps the height at MyRatio times the width, so a
    ''' 600-wide window gets a height of about 417. Before that, Form_load's own width change leaves
    ''' the height alone.
    ''' </summary>
    Private Sub Datepick_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then Me.Height = MyRatio * Me.Width
    End Sub
End Class
