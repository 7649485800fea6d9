' Drives one pass of a reader dialogue with an inserted punch as a step-by-step state machine in
' which each call to PunchConnected runs only the case matching STATECOUNTER. Most steps read the
' reply to the previous command through a helper, update the window, send the next command with
' SendLineLF and set STATECOUNTER to the step that will handle the reply. DONEXTINLOOP is set
' alongside each transition, and any helper that sets STATECOUNTER to 200 diverts the pass into
' the error step. The pass reads battery level, ID, flags, record count and clocks, then
' optionally programs time or courses, and finally announces removal and resets in state 180. When
' BASICFORM is set, status text and colours are mirrored onto BASIC_READER.Label21.
Imports System.Windows.Media
Imports System.Runtime.InteropServices
Imports System.Windows.Markup
Imports Microsoft.Win32
Imports System.Windows

Partial Public Class SetupPunches
    Inherits System.Windows.Window

    Private Sub PunchConnected()

        ' Static, so the clock error text kept on one pass is still here on a later pass through
        ' state 110, where it is reworded instead of re-read.
        Static rt As String = ""
        ' With ERRORTRAP on, runtime errors are skipped rather than raised, and they are logged by
        ' the Err.Number check after the Select.
        If ERRORTRAP = True Then
            On Error Resume Next
        End If
        ' VB evaluates this left to right as (Visibility = Visible) = False, so the block runs
        ' whenever Frame11 is not currently visible.
        If Frame11.Visibility = Windows.Visibility.Visible = False Then
            Check1.IsChecked = False
            Frame11.Visibility = Windows.Visibility.Hidden
            Text7.Visibility = Windows.Visibility.Hidden
            ShowFlashOptions()
        End If

        ' A STATECOUNTER value with no case here (0 after a reset, for example) falls to Case Else
        ' and returns, so the machine idles until it is set to a handled state.
        Select Case STATECOUNTER
            Case 10
                ' Entry step: sets up the status label and clears the time flags before the first
                ' command goes out.
                STATECOUNTER = 20 : TimeUpdated = False
                DTPicker2text.Visibility = Windows.Visibility.Hidden
                ' Label1 is kept at height 34 for a one-line status; the error step enlarges it to
                ' 64 for two lines.
                Label1.Height = 34 : INPUNCHLOOP = True
                Label1.Content = "  Reading Punch"
                If BASICFORM = True Then BASIC_READER.Label21.Content = "  Reading Punch"
                Label1.Background = New SolidColorBrush(Colors.White)
                If BASICFORM = True Then BASIC_READER.Label21.Background = New SolidColorBrush(Colors.White)
                Label8.Visibility = Windows.Visibility.Hidden
                If Option1.IsChecked = True Then
                    Label1.Content = "  Programming Punch"
                    Label1.Background = New SolidColorBrush(Colors.Blue)
                    Label1.Foreground = New SolidColorBrush(Colors.White)
                End If
                Label7.Content = ""
                AutoTimeSetting = False
                ' When VOLTSSTUCK is set, the voltage read is skipped: B9 is sent at once and the
                ' pass jumps straight to state 30 without starting Timer2.
                If VOLTSSTUCK = True Then
                    STATECOUNTER = 30
                    Frame4.Content = " Battery Voltage"
                    VOLTSSTUCK = False
                    Label2.Content = "not available"
                    OUTPUT_LINE = "B9" : SendLineLF()
                    Exit Select
                End If
                OUTPUT_LINE = "B4" : SendLineLF()
                ' Timer2 is left running only while the B4 reply is awaited; states 20 and 30
                ' switch it off again.
                Timer2.IsEnabled = True
            Case 20
                Timer2.IsEnabled = False : STATECOUNTER = 30
                DecodeVOLTS()
                Label2.Content = VOLTSTEXT
                ' A reply ending in "%" is treated as a fuel level, anything else as a voltage.
                ' For example, if the first four characters give 3.15 and BATTERYMARGIN is 3.3,
                ' the voltage warning fires, while "85%" stays above the fixed 50 limit.
                If Right(VOLTSTEXT, 1) <> "%" Then
                    Frame4.Content = " Battery Voltage"
                    If Val(Strings.Left(VOLTSTEXT, 4)) < Val(BATTERYMARGIN) Then
                        ' FLASHWARNING later picks the "chord" sound and blocks the removal prompt
                        ' under auto time; state 180 clears both flags.
                        FLASHWARNING = True : BATTERYWARNING = True
                        Frame4.Background = New SolidColorBrush(Colors.Red)
                        If MnuDisplayOnly.IsChecked = False Then SPEAK("ringin")
                    End If
                Else
                    Frame4.Content = " FUEL TANK"
                    If Val(VOLTSTEXT) < 50 Then
                        FLASHWARNING = True : BATTERYWARNING = True
                        Frame4.Background = New SolidColorBrush(Colors.Red)
                        If MnuDisplayOnly.IsChecked = False Then SPEAK("ringin")
                    End If
                End If
                OUTPUT_LINE = "B9" : SendLineLF()
            Case 30
                Timer2.IsEnabled = False : VOLTSSTUCK = False
                STATECOUNTER = 40
                ' ReadBaseID may switch the machine to state 200; returning here stops the rest of
                ' this step from using a bad ID.
                ReadBaseID()
                If STATECOUNTER = 200 Then Exit Sub
                ' The last three characters of BASEIDALPHA serve as the punch number for the
                ' look-ups below.
                Dim Jagermeister As String = Right(BASEIDALPHA, 3)
                Text4.Text = "  " & Jagermeister
                Text3.Text = "  " & Text4.Text
                ' PunchData is scanned from index 1. The first StripToTab leaves the first tab
                ' field in BYTE0 and the second leaves the next field, so a matching line's second
                ' field becomes the displayed name. The scan stops at the first matching number
                ' even when that name is empty.
                For I As Integer = 1 To UBound(PunchData)
                    CURRENT_LINE = PunchData(I)
                    StripToTab()
                    If BYTE0 = Jagermeister Then
                        StripToTab()
                        If BYTE0 <> "" Then
                            Text4.Text = " " & BYTE0
                            Exit For
                        End If
                        Exit For
                    End If
                Next
                If MnuDisplayOnly.IsChecked = True Then
                    Dim Jagerfound As Boolean = False
                    ' In display-only mode red means no name was found. The name branch above
                    ' writes a single leading space, so any found name differs from the two-space
                    ' raw number and turns the box white.
                    Text4.Background = New SolidColorBrush(Colors.Red)
                    If Text4.Text <> "  " & Jagermeister Then Text4.Background = New SolidColorBrush(Colors.White)
                    If UBound(PunchGroups) > 0 Then
                        ' Only the first group line containing the number followed by a tab counts
                        ' (Jagerfound). Groups 1 to 7 each get their own colour, and any later
                        ' group index gets light grey or white and ends the search.
                        For I As Integer = 1 To UBound(PunchGroups)
                            CURRENT_LINE = Trim(PunchGroups(I))
                            If Len(CURRENT_LINE) >= 4 Then
                                Dim DUTCH As Integer = InStr(CURRENT_LINE, Jagermeister & Chr(9))
                                If DUTCH <> 0 And Jagerfound = False Then
                                    Jagerfound = True
                                    Text3.Text = PunchPaths(I)
                                    Select Case I
                                        Case 1 : Text4.Background = New SolidColorBrush(Colors.Yellow)
                                        Case 2 : Text4.Background = New SolidColorBrush(Colors.Lime)
                                        Case 3 : Text4.Background = New SolidColorBrush(Colors.Blue)
                                        Case 4 : Text4.Background = New SolidColorBrush(Colors.Magenta)
                                        Case 5 : Text4.Background = New SolidColorBrush(Colors.Pink)
                                        Case 6 : Text4.Background = New SolidColorBrush(Colors.Turquoise)
                                        Case 7 : Text4.Background = New SolidColorBrush(Colors.Orange)
                                        Case Else
                                            Text4.Background = New SolidColorBrush(Colors.LightGray)
                                            If Text4.Text <> "  " & Jagermeister Then Text4.Background = New SolidColorBrush(Colors.White) 'unknown
                                            Exit For
                                    End Select
                                    If Trim(Text4.Text) = Jagermeister Then
                                        ' Takes the text after the number and its tab, which
                                        ' together are four characters starting at DUTCH. For "G1"
                                        ' & Tab & "123" & Tab & "FOX,9" (length 12), DUTCH is 4
                                        ' and Right(…, 12-4-3) gives "FOX,9". The part before the
                                        ' comma, "FOX", then replaces the raw number.
                                        Dim SHEEP As String = Right(CURRENT_LINE, Len(CURRENT_LINE) - DUTCH - 3)
                                        If Strings.Left(SHEEP, 1) = "," = False Then
                                            DUTCH = InStr(SHEEP, ",")
                                            If DUTCH <> 0 Then
                                                SHEEP = Strings.Left(SHEEP, DUTCH - 1)
                                                Text4.Text = "  " & SHEEP
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                Frame4Frame.Visibility = Windows.Visibility.Visible : Frame5.Visibility = Windows.Visibility.Visible
                ' Command1 is hidden during the read. Command1Toggle records that it was visible
                ' so state 180 can show it again.
                Command1Toggle = False
                If Command1.Visibility = Windows.Visibility.Visible Then
                    Command1.Visibility = Windows.Visibility.Hidden
                    Command1Toggle = True
                End If
                Command9.Visibility = Windows.Visibility.Hidden
                Dim FlagOR_ As Integer = 0
                ' Builds the flag byte sent in state 40: Check2 off adds &H10, Check13 off adds
                ' &H8 and Check4 on adds &H20. With only Check13 off the result is 8, padded to
                ' "08"; with all three the result is &H38, giving "38".
                If Check2.IsChecked = False Then FlagOR_ = FlagOR_ + &H10
                If Check13.IsChecked = False Then FlagOR_ = FlagOR_ + &H8
                If Check4.IsChecked = True Then FlagOR_ = FlagOR_ + &H20
                FlagOR = Right("00" & Hex(FlagOR_), 2)
                OUTPUT_LINE = "BCFF00FF00" : SendLineLF()
            Case 40 '0.1 second interrupted again
                STATECOUNTER = 45
                ReadFlags()
                ' The flag reply's checksum must match the value in BYTE0; on a mismatch the pass
                ' goes to the error step with this message.
                If Hex2Dec(BYTE0) <> CheckSum Then STATECOUNTER = 200 : DONEXTINLOOP = True : ErrorMessage = "Event Flag Checksum error." : Exit Sub
                ' The flag byte built in state 30 is appended to this command; state 45 then
                ' checks the reply the same way.
                OUTPUT_LINE = "BCF700C4" & FlagOR : SendLineLF()
            Case 45 '0.1 seconds interrupted again
                STATECOUNTER = 50
                ReadFlags()
                If Hex2Dec(BYTE0) <> CheckSum Then STATECOUNTER = 200 : DONEXTINLOOP = True : ErrorMessage = "Event Flag Checksum error." : Exit Sub
                OUTPUT_LINE = "BF" : SendLineLF()
            Case 50
                ' DecodeRecordCountOld can divert to state 200, and the check after it stops the
                ' display updating from a failed read.
                DecodeRecordCountOld()
                If STATECOUNTER = 200 Then Exit Sub
                Text5.Text = RECORDTEXT & " of 4062"
                Frame6.Visibility = Windows.Visibility.Visible
                EVENTTIME = DTPicker2 : AdjustedNow = Now
                ' TIMELEFT is the seconds from the event time in DTPicker2 to now, scaled to
                ' sixteenths, with the current sixteenth added when positive. For example, 10
                ' seconds with Sixteenths = 5 gives 16*10+5 = 165.
                TIMELEFT = DateDiff("s", EVENTTIME, AdjustedNow)
                GetSixteenths()
                Dim UBIISOFT As Long = Sixteenths
                TIMELEFT = 16 * TIMELEFT
                If UBIISOFT > 0 Then TIMELEFT = TIMELEFT + UBIISOFT
                ' Only programming mode without ByPassErase sends B8 and checks it in state 60;
                ' every other case goes straight to the time step with no command sent.
                If Option1.IsChecked = True And ByPassErase = False Then
                    STATECOUNTER = 60
                    OUTPUT_LINE = "B8" : SendLineLF()
                Else
                    STATECOUNTER = 70 : DONEXTINLOOP = True
                End If
            Case 60
                Check5A_and_SUM() : If STATECOUNTER = 200 Then Exit Sub
                ' After the B8 step succeeds the record count is shown as the literal "1 of 4064"
                ' rather than re-read.
                Text5.Text = "1 of 4064"
                STATECOUNTER = 70 : DONEXTINLOOP = True
            Case 70 'the time loading loop
                STATECOUNTER = 80 : DONEXTINLOOP = False
                ' In programming mode the computed TIMELEFT goes out as hex and is confirmed
                ' through states 80, 82 and 84. Otherwise BE1FD0 is sent now and the pass jumps to
                ' 90, the same command state 84 ends with.
                If Option1.IsChecked = True Then
                    OUTPUT_LINE = "BA" & Dec2Hex(TIMELEFT.ToString) : SendLineLF() : Exit Select
                End If
                OUTPUT_LINE = "BE1FD0" : SendLineLF() : STATECOUNTER = 90
            Case 80
                STATECOUNTER = 82
                ' Each of these steps checks the previous write's reply before sending the next,
                ' so a failed check in any one aborts the chain at state 200.
                LoadEventTime1()
                If STATECOUNTER = 200 Then Exit Sub
            Case 82
                STATECOUNTER = 84
                Check5A()
                If STATECOUNTER = 200 Then Exit Sub
                LoadEventTime2()
            Case 84 'the base station memory reading loops
                STATECOUNTER = 90
                Check5A()
                If STATECOUNTER = 200 Then Exit Sub
                OUTPUT_LINE = "BE1FD0" : SendLineLF()
            Case 90 'the time reading loop
                STATECOUNTER = 100
                ReadStartTime()
                If STATECOUNTER = 200 Then Exit Sub
                Dim Synch As Integer = 1
                ' Busy-waits on the PC clock until Sixteenths lies between 1 and 15, so the
                ' reading below is taken just after a whole-second boundary rather than on it.
                Do While Synch <> 20
                    GetSixteenths()
                    SYNCHPART = Sixteenths
                    Synch = SYNCHPART
                    If Synch > 0 And Synch < 16 Then Synch = 20
                Loop
                ' DateTime.MinValue has zero ticks, so adding the current tick count rebuilds the
                ' present local time in ThisReading.
                TotalTicks = DateTime.Now.Ticks
                MyDate = DateTime.MinValue
                MyDate = MyDate.AddTicks(TotalTicks)
                ThisReading = MyDate
                OUTPUT_LINE = "B3" : SendLineLF() 'read the base TIME
            Case 100
                STATECOUNTER = 110
                ReadBaseTime()
                If STATECOUNTER = 200 Then Exit Sub
                DONEXTINLOOP = True
                ReadPunchRTC()
            Case 102
                STATECOUNTER = 110
                DONEXTINLOOP = True
            Case 110
                ' The default next step is 160. The calibration and course branches below override
                ' it.
                STATECOUNTER = 160
                DONEXTINLOOP = True
                ' Calibration leaves through Exit Sub, so these branches skip the SUBMESSAGE and
                ' error-log lines after the Select. Option5 saves the start time and reads 1FC0
                ' for state 240; otherwise state 300 reads the same address for clock correction.
                If INCALIBRATION = True Then
                    If Option5.IsChecked = True Then
                        SaveStartTime()
                        OUTPUT_LINE = "BE1FC0" : SendLineLF()
                        STATECOUNTER = 240 : DONEXTINLOOP = False
                        Exit Sub
                    End If
                    E2ROMADDRESS = "1FC0"
                    OUTPUT_LINE = "BE" & E2ROMADDRESS : SendLineLF()
                    STATECOUNTER = 300 : DONEXTINLOOP = False
                    Exit Sub
                End If
                ' The punch's reference time is shown with its abbreviated weekday, and a
                ' date-only value of under 11 characters gets a midnight time appended.
                If CStr(PUNCHREFERENCETIME) <> "" And AutoTimeSetting = False Then
                    Dim Mandarin As String = WeekdayName(Weekday(PUNCHREFERENCETIME, FirstDayOfWeek.System), True, FirstDayOfWeek.System)
                    DISPLAYTIME = PUNCHREFERENCETIME
                    If Len(DISPLAYTIME) < 11 Then DISPLAYTIME = DISPLAYTIME & "  0:00:00 AM"
                    Label3.Content = " " & Mandarin & " " & DISPLAYTIME
                    ' In the basic form a mismatch closes the window. Otherwise the user is shown
                    ' both times and told how to re-program the punch.
                    If PUNCHREFERENCETIME <> DTPicker2 And MnuDisplayOnly.IsChecked = False Then
                        If BASICFORM = True Then
                            MESSAGEACTIVE = True
                            MsgBox("This Punch needs New Event programming from the Program Punches Window. Quitting.")
                            Me.Close()
                        Else
                            MESSAGE1 = "Your Reference time is different from the Punch Time. " + vbCrLf + vbCrLf + _
                            "Your Software  =   " & DTPicker2 & vbCrLf + _
                            "Punch = " & PUNCHREFERENCETIME & vbCrLf + vbCrLf + _
                            "Check Regional Language settings from Control Panel." & vbCrLf + _
                            "Only English(NZ) and English(Australia) are supported." & vbCrLf + _
                            "If you change this, re-do your event setup times," & vbCrLf + _
                            "then use the New Event Option to re-program the Punch."
                            MESSAGEACTIVE = True
                            Reply = MsgBox(MESSAGE1, vbCritical + vbQuestion + vbDefaultButton2, "REFERENCE TIME DIFFERENT.")
                        End If
                    End If
                Else
                    If PUNCHREFERENCETIME <> DTPicker2 Then Label3.Content = "Reference time not loaded."
                End If
                Frame8.Visibility = Windows.Visibility.Visible
                ' AutoTimeSetting is true when this state is reached again after a correction
                ' through states 172 and 174. The static rt from the earlier pass is then reworded
                ' from " Clock Error =" to " Corrected by" (case-insensitive) instead of being
                ' re-read.
                If AutoTimeSetting = True Then
                    Command7.Content = "DONE."
                    rt = Replace(rt, " Clock Error =", " Corrected by", 1, -1, CompareMethod.Text)
                    Label5.Content = rt
                Else
                    rt = CLOCKERRORTEXT
                    Label5.Content = CLOCKERRORTEXT : Command7.Content = "Correct the error"
                End If
                Command7.Background = New SolidColorBrush(Colors.Green)
                ' Course programming needs both programming mode and Check1. Otherwise the 16
                ' course bytes at 1FE0 are read in state 140.
                If Option1.IsChecked = True And Check1.IsChecked = True Then
                    SortPunchCourses()
                    PUNCHHUNT = 0
                    STATECOUNTER = 120 : DONEXTINLOOP = True
                Else
                    E2ROMADDRESS = "1FE0"
                    OUTPUT_LINE = "BE" & E2ROMADDRESS : SendLineLF()
                    STATECOUNTER = 140 : DONEXTINLOOP = False
                End If
            Case 120
                LoadPunchCourses()
                ' LoadPunchCourses supplies E2ROMADDRESS and BYTE0–BYTE3 for this write; state 125
                ' checks the reply before the next one.
                OUTPUT_LINE = "B6" & E2ROMADDRESS & BYTE0 & BYTE1 & BYTE2 & BYTE3
                SendLineLF()
                STATECOUNTER = 125
                DONEXTINLOOP = False
            Case 125
                Check5A() 'the punch course program loop
                If STATECOUNTER = 200 Then Exit Sub
                ' PUNCHHUNT counts from 0, so four writes are made: after the fourth it reaches 4
                ' and the loop goes on to 160.
                PUNCHHUNT = PUNCHHUNT + 1
                If PUNCHHUNT > 3 Then
                    STATECOUNTER = 160 : DONEXTINLOOP = True
                Else
                    STATECOUNTER = 120 : DONEXTINLOOP = True
                End If
            Case 130
                STATECOUNTER = 160 : DONEXTINLOOP = True
                Check5A()
                If STATECOUNTER = 200 Then Exit Sub
            Case 140
                STATECOUNTER = 160 : DONEXTINLOOP = True
                ReadBaseE2ROM()
                If STATECOUNTER = 200 Then Exit Sub
                NotExpanded = False
                PunchUnrestricted = True
                Label8.Content = "Restrict "
                ' Each of the 16 bytes is one course slot, and "FF" marks an empty slot. Any other
                ' value makes the punch restricted and opens the advanced panel once. NotExpanded
                ' records that this pass opened it so state 180 can close it again.
                For I As Integer = 0 To 15 'the punch course reading loop
                    Dim JAGERBAHN As String = BYTERECORD(I)
                    If JAGERBAHN <> "FF" Then
                        PunchUnrestricted = False
                        If ADVANCEDLOADED = False Then Command6_Click()
                        NotExpanded = True
                        Frame11.Visibility = Windows.Visibility.Visible
                        Text8(0).Visibility = Windows.Visibility.Visible
                        ' Values "" and "0" keep the slot hidden. Others are shown and appended to
                        ' Label8, for example "Restrict 3,5,".
                        If JAGERBAHN <> "" And JAGERBAHN <> "0" Then
                            Label8.Content = Label8.Content.ToString & JAGERBAHN & ","
                            Text8(I).Visibility = Windows.Visibility.Visible
                            Text8(I).Text = JAGERBAHN
                        Else
                            Text8(I).Visibility = Windows.Visibility.Hidden : Text8(I).Text = ""
                        End If
                        HideFlashOptions()
                    Else
                        Text8(I).Visibility = Windows.Visibility.Hidden : Text8(I).Text = ""
                    End If
                Next
                ReadPunchCourses()
                Check1.Visibility = Windows.Visibility.Hidden : Check1Background.Visibility = Windows.Visibility.Hidden
                If PunchUnrestricted = True Then
                    Label8.Visibility = Windows.Visibility.Hidden
                Else
                    Label8.Visibility = Windows.Visibility.Visible
                    Text7.Visibility = Windows.Visibility.Visible
                    Text7.Text = ""
                    LoadShortNames() 'for individual Punch course names
                End If
            Case 160
                STATECOUNTER = 190 : DONEXTINLOOP = False
                ' In manufacture mode the last three characters of Text4 are recorded in the punch
                ' number file. ReadPunchFile2RAM sets NEWFILE to report whether a file already
                ' existed.
                If Option1.IsChecked = True And MnuManufacture.IsChecked = True Then
                    PUNCHNUM = Right(Text4.Text, 3)
                    PunchMatch = False : READFILEMESSAGE = "Starting a new Punchnums.txt file."
                    ReadPunchFile2RAM()
                    If NEWFILE = False Then
                        ' The scan starts at index 4. An "END:" line is replaced by the new number
                        ' and the array is grown by two to hold a new "END:" and a blank line. A
                        ' line starting with the number marks it as already listed, and the scan
                        ' stops at whichever comes first.
                        For I As Integer = 4 To UBound(PUNCHRAMFILE)
                            If Strings.Left(PUNCHRAMFILE(I), 4) = "END:" Then
                                PUNCHRAMFILE(I) = PUNCHNUM & Chr(9) 'end of file marker
                                ReDim Preserve PUNCHRAMFILE(I + 2) : PUNCHRAMFILE(I + 1) = "END:" : PUNCHRAMFILE(I + 2) = ""
                                Exit For
                            ElseIf Strings.Left(PUNCHRAMFILE(I), 3) = PUNCHNUM Then
                                PunchMatch = True 'existing Punch found in file
                                Exit For
                            End If
                        Next
                    Else
                        ' For a new file the array is rebuilt with only the number line and a
                        ' blank.
                        ReDim PUNCHRAMFILE(2)
                        PUNCHRAMFILE(1) = PUNCHNUM & Chr(9) : PUNCHRAMFILE(2) = ""
                    End If
                    If PunchMatch = False Then WritePunchSourceFile() 'put in a new line in the text file for the new Punch.
                    PunchMatch = False
                End If

                ' With auto time on and a warning pending but no correction made yet, the removal
                ' prompt and sounds are left out; state 110 still set 160 as the next step.
                If MnuAutoTime.IsChecked = True And AutoTimeSetting = False And FLASHWARNING = True Then

                Else
                    Label1.Content = "Remove Punch"
                    ' "ding" marks a clean read or a finished auto correction; "chord" marks a
                    ' pass with a warning.
                    If FLASHWARNING = False Or AutoTimeSetting = True Then
                        SPEAK("ding")
                    ElseIf FLASHWARNING = True Then
                        SPEAK("chord")
                    End If
                    OUTPUT_LINE = "B104" : SendLineLF()
                    System.Threading.Thread.Sleep(50) 'prevents the notes on top of each other
                    OUTPUT_LINE = "B106" : SendLineLF()
                    If BASICFORM = True Then BASIC_READER.Label21.Content = "Remove Punch"
                End If
                PunchFlashAllowed = True
                Label1.Background = New SolidColorBrush(Colors.Yellow)
                Label1.Foreground = New SolidColorBrush(Colors.Black)
                If BASICFORM = True Then BASIC_READER.Label21.Background = New SolidColorBrush(Colors.Yellow)
                If BASICFORM = True Then BASIC_READER.Label21.Foreground = New SolidColorBrush(Colors.Black)
                ' Frame8's background is saved here so state 180 can restore it after warning
                ' colours.
                NORMALCOLOR = Frame8.Background

                If INCALIBRATION = False And MnuDisplayOnly.IsChecked = False Then AddToLogFile()
            Case 172
                STATECOUNTER = 174 : DONEXTINLOOP = False
                UpdatePunchTime()
            Case 174
                ' After the time update is confirmed, BE1FD0 is sent again and the pass loops back
                ' to 90. The time is re-read and state 110 runs again with AutoTimeSetting in
                ' effect.
                STATECOUNTER = 90
                Check5A_and_SUM() : If STATECOUNTER = 200 Then Exit Sub
                OUTPUT_LINE = "BE1FD0" : SendLineLF()
            Case 180
                ' Reset after removal: the advanced panel is closed only if this pass opened it,
                ' and every display and warning flag is returned to idle.
                If NotExpanded = True And ADVANCEDLOADED = True Then Command6_Click()
                PunchUnrestricted = True : NotExpanded = False
                Label9.Visibility = Windows.Visibility.Hidden
                Label8.Visibility = Windows.Visibility.Hidden
                DONEXTINLOOP = False : STATECOUNTER = 0
                Label1.Content = "   Insert Punch"
                Label1.Background = New SolidColorBrush(Colors.Blue)
                If BASICFORM = True Then BASIC_READER.Label21.Content = "   Insert Punch"
                ' The basic form's label turns green here while Label1 turns blue.
                If BASICFORM = True Then BASIC_READER.Label21.Background = New SolidColorBrush(Colors.Green)
                If BASICFORM = True Then BASIC_READER.Label23.Content = ""
                If BASICFORM = True Then BASIC_READER.Label24.Visibility = Windows.Visibility.Hidden
                If BASICFORM = True Then BASIC_READER.PunchErrorText1 = ""
                Check2.Background = New SolidColorBrush(Colors.White)
                Check13.Background = New SolidColorBrush(Colors.White)
                Frame8.Background = NORMALCOLOR
                Frame4.Background = New SolidColorBrush(Colors.White)
                Label3.Content = ""
                Frame4Frame.Visibility = Windows.Visibility.Hidden : Frame6.Visibility = Windows.Visibility.Hidden
                Frame8.Visibility = Windows.Visibility.Hidden
                Command7.Content = "Correct the error"
                If Command1Toggle = True Then
                    Command1.Visibility = Windows.Visibility.Visible : Command1Toggle = False
                End If
                Command9.Visibility = Windows.Visibility.Visible : Label2.Content = ""
                ' When COURSEWARNING is set, each course box flagged in BYTERECORDSTATUS gets its
                ' BYTEBACKUP text and normal colours back.
                If COURSEWARNING = True Then
                    For I = 0 To 15
                        If BYTERECORDSTATUS(I) = True Then
                            Text8(I).Text = BYTEBACKUP(I)
                            Text8(I).Background = New SolidColorBrush(Colors.White)
                            Text8(I).Foreground = New SolidColorBrush(Colors.Black)
                        End If
                    Next
                End If
                COURSEWARNING = False : FLASHWARNING = False : PunchFlashAllowed = False
                TIMEWARNING = False : BATTERYWARNING = False : STARTTIMEWARNING = False
                If Command1.Visibility = Windows.Visibility.Visible Then Command1.Focus()
                INPUNCHLOOP = False
                Text4.Background = New SolidColorBrush(Colors.White)
            ' Waiting step: does nothing until STATECOUNTER is moved elsewhere, though the log
            ' lines below still run.
            Case 190
            Case 200 'error handling
                ' Resets STATECOUNTER to 0 so later calls idle, and shows ErrorMessage on a second
                ' line of the taller label.
                DONEXTINLOOP = False : STATECOUNTER = 0
                Label1.Content = "ERROR. Re-insert Punch." & vbCrLf & ErrorMessage
                Label1.Background = New SolidColorBrush(Colors.Red)
                Label1.Foreground = New SolidColorBrush(Colors.Black)
                If BASICFORM = True Then BASIC_READER.Label21.Content = "ERROR. Re-insert Punch." & vbCrLf & ErrorMessage
                If BASICFORM = True Then BASIC_READER.Label21.Background = New SolidColorBrush(Colors.Red)
                If BASICFORM = True Then BASIC_READER.Label21.Foreground = New SolidColorBrush(Colors.Black)
                PunchFlashAllowed = False : Label1.Height = 64
            Case 240
                ReadBaseE2ROM()
                If STATECOUNTER = 200 Then Exit Sub
                ' Writes bytes 3, 2 and 1 of the 1FC0 block in reverse order, followed by FF, to
                ' address 1FCC; state 320 checks the write.
                OUTPUT_LINE = "B61FCC" & BYTERECORD(3) & BYTERECORD(2) & BYTERECORD(1) & "FF"
                SendLineLF() : STATECOUNTER = 320 : DONEXTINLOOP = False
            Case 300 'Calibration programming Start Time
                ReadBaseE2ROM()
                If STATECOUNTER = 200 Then Exit Sub
                ' FindClockCorrection works from the 1FC0 block just read, and state 320 then
                ' checks the reply.
                FindClockCorrection()
                STATECOUNTER = 320 : DONEXTINLOOP = False
            Case 320
                STATECOUNTER = 190 : DONEXTINLOOP = False
                ' Calibration ends here, once the last write is confirmed, with the same removal
                ' prompt and sounds as a normal pass but no log entry.
                Check5A_and_SUM() : If STATECOUNTER = 200 Then Exit Sub
                Label1.Content = "Remove Punch"
                If BASICFORM = True Then BASIC_READER.Label21.Content = "Remove Punch"
                SPEAK("ding")
                OUTPUT_LINE = "B104" : SendLineLF() : System.Threading.Thread.Sleep(50)
                OUTPUT_LINE = "B106" : SendLineLF()
                Label1.Background = New SolidColorBrush(Colors.Yellow)
                Label1.Foreground = New SolidColorBrush(Colors.Black)
            Case 330
                ' Gives the removal prompt and sounds without checking any reply and without
                ' changing the label colours.
                STATECOUNTER = 190 : DONEXTINLOOP = False
                Label1.Content = "Remove Punch"
                If BASICFORM = True Then BASIC_READER.Label21.Content = "Remove Punch"
                SPEAK("ding")
                OUTPUT_LINE = "B104" : SendLineLF() : System.Threading.Thread.Sleep(50)
                OUTPUT_LINE = "B106" : SendLineLF()
            Case Else
                Exit Sub
        End Select

        ' Records the state reached for the log. Steps that leave by Exit Sub never get here, so
        ' only errors from steps that finish the Select are logged.
        SUBMESSAGE = "SetupPunches.PunchConnected " & STATECOUNTER.ToString
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
