' Handles a punch's clock and course table from the setup window. ReadStartTime decodes and
' checksums the stored event reference time into PUNCHREFERENCETIME. UpdatePunchTime sets the
' punch clock from that time, and ReadPunchRTC later compares the clock against it, both counting
' in sixteenths of a second. LoadPunchCourses packs the course text boxes into four-byte groups,
' and ReadPunchCourses compares course bytes read back against those boxes. All of these pass
' values through shared module-level variables such as BYTE0–BYTE4, CURRENT_LINE, SYNCHPART,
' TIMELEFT and SUBMESSAGE. When ERRORTRAP is set, each routine keeps going past errors and logs
' them once at its end.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class SetupPunches
    Inherits System.Windows.Window

    ''' <summary>
    ''' Works out how far the punch clock is from the reference time, in sixteenths of a second, and
    ''' flags it if the gap is beyond tolerance.
    ''' </summary>
    Private Sub ReadPunchRTC()
        If ERRORTRAP Then On Error Resume Next
        Dim CLOCKREF As Long
        Call Seconds2Time()
        TIMEWARNING = False
        Dim ERRORTEXT As String = ""
        If PUNCHREFERENCETIME <> "" And ThisReading <> "" Then
            ' Whole seconds elapsed between the event reference time and this reading.
            TIMELEFT = DateDiff(DateInterval.Second, PUNCHREFERENCETIME, ThisReading)
            CORRECTIONFUDGE = 5 ' seems needed due to some time lag in reading timestamp
            ' Expected count is 16 × elapsed seconds plus the sub-second part SYNCHPART, and
            ' CLOCKERROR is the punch's count minus that. Example: 5 + 1608 − 1600 − 5 = 8
            ' sixteenths, shown as 0.5 seconds.
            CLOCKERROR = CORRECTIONFUDGE + PUNCHREADTIME - (16 * TIMELEFT) - SYNCHPART
            CLOCKERRORTEXT = " Clock Error = " & Math.Round(CLOCKERROR / 16, 2) & " seconds"
            ERRORTEXT = " Corrected by " & Math.Round(CLOCKERROR / 16, 2) & " seconds."
        Else
            FLASHWARNING = True
            STARTTIMEWARNING = True
            ' With no reference time or reading, CLOCKERROR is not recomputed here, so the test
            ' below uses the value it already held.
            CLOCKERRORTEXT = "  Clock can't run."
            If BASICFORM Then
                MESSAGEACTIVE = True
                MESSAGE1 = "This Punch needs New Event programming from the Program Punches Window. Quitting."
                BUTTONS = MsgBoxStyle.Exclamation
                TITLE = ""
                MESSAGEACTIVE = True
                MsgBox(MESSAGE1, BUTTONS, TITLE)
                Me.Close()
            End If
        End If
        ' CLOCKMARGIN is in sixteenths (SavePunchOptions writes it divided by 16 as seconds); the
        ' basic form uses a fixed 2 sixteenths, i.e. 0.125 s. So the 8-sixteenth example above
        ' would be flagged there.
        CLOCKREF = CLOCKMARGIN
        If BASICFORM Then CLOCKREF = 2
        ' A clock inside the band, or any result during calibration, takes the Else branch and
        ' raises no time warning.
        If (CLOCKERROR > CLOCKREF Or CLOCKERROR < -CLOCKREF) And Not INCALIBRATION Then
            FLASHWARNING = True
            TIMEWARNING = True
            If BASICFORM Then
                BASIC_READER.PunchErrorText1 = ERRORTEXT
            End If
        Else
            If BASICFORM Then
                BASIC_READER.PunchErrorText2 = CLOCKERRORTEXT
                BASIC_READER.Label23.Content = CLOCKERRORTEXT
                BASIC_READER.Label23.Width = 340
                ' PunchErrorText1 holds the correction text stored by an earlier out-of-tolerance
                ' reading, so Label24 shows it only when such a reading happened.
                If BASIC_READER.PunchErrorText1 <> "" Then
                    BASIC_READER.Label24.Content = BASIC_READER.PunchErrorText1
                    BASIC_READER.Label24.Visibility = Windows.Visibility.Visible
                Else
                    BASIC_READER.Label24.Visibility = Windows.Visibility.Hidden
                End If
            End If
        End If
        SUBMESSAGE = "SetupPunches.RadPunchRTC"
        If Err.Number Then AddToLOG()
    End Sub
    ''' <summary>
    ''' Decodes the 17-byte start-time record from CURRENT_LINE, checks its checksum, and sets
    ''' PUNCHREFERENCETIME when the fields are usable.
    ''' </summary>
    Private Sub ReadStartTime()
        If ERRORTRAP Then On Error Resume Next
        Dim FlagBadTime As Boolean = False
        Dim LENGTHSUBMESSAGE As Integer
        ' The original length is kept so the unprogrammed-punch path can cut SUBMESSAGE back and
        ' drop the text appended here.
        LENGTHSUBMESSAGE = Len(SUBMESSAGE)
        SUBMESSAGE = SUBMESSAGE & "SetupPunches.ReadStartTime, Seconds2Time " & CURRENT_LINE & ". "
        CheckSum = 0
        NEWLINE = ""
        ' After each GetDelimitedText call the code takes BYTE0 as the next two-character hex
        ' field, adding it to the text and to the running checksum.
        For I = 1 To 17
            Call GetDelimitedText()
            NEWLINE = NEWLINE & BYTE0
            CheckSum = CheckSum + Hex2Dec(BYTE0)
        Next
        ' Drops the first byte's two characters. That leaves day in characters 1–2, month 3–4,
        ' year 5–8, hours 9–10 and minutes 11–12.
        NEWLINE = Right(NEWLINE, Len(NEWLINE) - 2)
        Call GetDelimitedText()
        ' The 18th field must equal the low byte of the sum of the first 17. Example: a total of
        ' 300 gives 300 Mod 256 = 44.
        CheckSum = CheckSum Mod 256
        ' On a mismatch, STATECOUNTER and DONEXTINLOOP are set for the calling loop, and
        ' PUNCHREFERENCETIME is left unchanged.
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            ErrorMessage = "Reading Start Time checksum error."
            DONEXTINLOOP = True
            Exit Sub
        Else
            EVENTDATE = Microsoft.VisualBasic.Left(NEWLINE, 2)
            If Val(EVENTDATE) < 1 Or Val(EVENTDATE) > 31 Then FlagBadTime = True
            EVENTMONTH = Right(Microsoft.VisualBasic.Left(NEWLINE, 4), 2)
            If Val(EVENTMONTH) < 1 Or Val(EVENTMONTH) > 12 Then FlagBadTime = True
            EVENTYEAR = Right(Microsoft.VisualBasic.Left(NEWLINE, 8), 4)
            EVENTHOURS = Right(Microsoft.VisualBasic.Left(NEWLINE, 10), 2)
            If Val(EVENTHOURS) < 0 Or Val(EVENTHOURS) > 23 Then FlagBadTime = True
            EVENTMINUTES = Right(Microsoft.VisualBasic.Left(NEWLINE, 12), 2)
            If Val(EVENTMINUTES) < 0 Or Val(EVENTMINUTES) > 59 Then FlagBadTime = True
            ' The "FF" test runs before the range checks. An hours field of "FF" is let through in
            ' display-only mode, but a day field of "FF" never is.
            If (EVENTDATE = "FF") Or (EVENTHOURS = "FF" And Not MnuDisplayOnly.IsChecked) Then
                MESSAGEACTIVE = True
                Reply = MsgBox("Punch not programmed.", MsgBoxStyle.Exclamation, "Punch Error.")
                SUBMESSAGE = Microsoft.VisualBasic.Left(SUBMESSAGE, LENGTHSUBMESSAGE)
                If BASICFORM Then
                    MESSAGEACTIVE = True
                    MsgBox("This Punch needs New Event programming from the Program Punches Window. Quitting.")
                    Me.Close()
                End If
                Exit Sub
            End If
            ' The year is not range-checked. In display-only mode, out-of-range fields fall
            ' through to building the date anyway.
            If FlagBadTime And Not MnuDisplayOnly.IsChecked Then
                If BASICFORM Then
                    MESSAGEACTIVE = True
                    MsgBox("This Punch needs New Event programming from the Program Punches Window. Quitting.")
                    Me.Close()
                Else
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Reference Time error in Punch." & vbCrLf & "Date = " & EVENTDATE & ", Month = " & EVENTMONTH & ", Year = " & EVENTYEAR & vbCrLf & "Hours = " & EVENTHOURS & ", Minutes = " & EVENTMINUTES & "." & vbCrLf & vbCrLf & "Re-program the Punch for New Event.", MsgBoxStyle.Exclamation, "Punch Error")
                End If
            Else
                ' Seconds are set to zero, so the reference time is whole-minute precise.
                Dim T2 As Date = New DateTime(CInt(Val(EVENTYEAR)), CInt(Val(EVENTMONTH)), CInt(Val(EVENTDATE)), CInt(Val(EVENTHOURS)), CInt(Val(EVENTMINUTES)), 0, 0)
                PUNCHREFERENCETIME = T2
            End If
            If Err.Number Then AddToLOG()
        End If
    End Sub

    ''' <summary>
    ''' Sends the punch the number of sixteenths of a second since the event reference time, so its
    ''' clock counts from that time.
    ''' </summary>
    Private Sub UpdatePunchTime()
        If ERRORTRAP Then On Error Resume Next
        Dim K As Integer = 1
        ' Polls until the sixteenths count is between 3 and 13. Setting K to 20 ends the loop, so
        ' the time is taken away from the edges of a whole second.
        Do While K <> 20
            Call GetSixteenths()
            SYNCHPART = Sixteenths
            K = SYNCHPART
            If K > 2 And K < 14 Then K = 20
        Loop

        TotalTicks = Date.Now().Ticks
        ' Nothing makes MyDate the minimum date, so adding the current tick count gives the local
        ' time now.
        MyDate = Nothing
        MyDate = MyDate.AddTicks(TotalTicks)
        ThisReading = MyDate
        If PUNCHREFERENCETIME <> "" Then
            TIMELEFT = DateDiff(DateInterval.Second, PUNCHREFERENCETIME, ThisReading)
        End If
        Dim FLAG32BIT As Boolean = False
        Call GetSixteenths()
        ' Example: 3600 seconds with SYNCHPART 7 gives 16 × 3600 + 7 − 2 = 57605.
        TIMELEFT = 16 * TIMELEFT + SYNCHPART - 2 ' The clock hardware ticks each 16th second
        ' The value has to fit a signed 32-bit count. Values outside that range get a message and
        ' are never sent, unless in display-only mode.
        If TIMELEFT > 2147483647 And Not MnuDisplayOnly.IsChecked Then
            FLAG32BIT = True
            TIMELEFT = 2147483600
            MESSAGEACTIVE = True
            Reply = MsgBox("The EVENT REFERENCE TIME is too far away from the present time. Cannot set Punch clock.", MsgBoxStyle.Critical, "Change EVENT REFERENCE TIME")
        ElseIf TIMELEFT < -2147483647 And Not MnuDisplayOnly.IsChecked Then
            FLAG32BIT = True
            TIMELEFT = -2147483600
            MESSAGEACTIVE = True
            Reply = MsgBox("The EVENT REFERENCE TIME is too far away from the present time. Cannot set Punch clock.", MsgBoxStyle.Critical, "Change EVENT REFERENCE TIME")
        End If
        ' TimeUpdated is read by AddToLogFile, which then records the action as "Time".
        If Not FLAG32BIT Then
            TimeUpdated = True
            OUTPUT_LINE = "BA" + Dec2Hex(TIMELEFT.ToString)
            Call SendLineLF()
        End If
        SUBMESSAGE = SUBMESSAGE & "SetupPunches.UpdatePunchTime " & PUNCHREFERENCETIME & ". "
        If Err.Number Then AddToLOG()
    End Sub
    Sub StartReader()
        'the operator has chosen to start reading the next contestants.
        Delay(200)
        ' The short delay above comes before this command is sent.
        OUTPUT_LINE = "*B"
        Call SendLine()
    End Sub

    ''' <summary>
    ''' Builds one tab-separated log record for the inserted punch and adds it to PunchLog. In
    ''' manufacturer mode it may also add the punch to PUNCHRAMFILE.
    ''' </summary>
    Private Sub AddToLogFile()
        If ERRORTRAP Then On Error Resume Next
        ' Spaces are stripped from every field so it can be matched against PunchData and kept as
        ' a single token in the record.
        Dim LogPunch As String = Text3.Text
        LogPunch = Replace(LogPunch, " ", "")
        Dim VOLTSANDID As String
        VOLTSANDID = Frame4.Content.ToString
        VOLTSANDID = Replace(VOLTSANDID, "Battery", "", , , CompareMethod.Text)
        VOLTSANDID = Replace(VOLTSANDID, "voltage", "Volts", , , CompareMethod.Text)
        VOLTSANDID = Replace(VOLTSANDID, "Fuel", "", , , CompareMethod.Text)
        VOLTSANDID = Replace(VOLTSANDID, " ", "")
        VOLTSANDID = VOLTSANDID & "=" & Label2.Content.ToString
        VOLTSANDID = Replace(VOLTSANDID, " ", "")
        Dim FLASH As String
        ' The three check boxes become a three-character flag string, e.g. "101", in the same
        ' order SavePunchOptions writes.
        If Check2.IsChecked = True Then
            FLASH = "1"
        Else : FLASH = "0"
        End If
        If Check13.IsChecked = True Then
            FLASH = FLASH & "1"
        Else : FLASH = FLASH & "0"
        End If
        If Check4.IsChecked = True Then
            FLASH = FLASH & "1"
        Else : FLASH = FLASH & "0"
        End If
        FLASH = FLASH & vbTab & "FLASH options"
        FLASH = Replace(FLASH, " ", "")
        Dim T As String = Text5.Text
        T = Replace(T, " ", "")
        Dim PUNCHNUMHEX As String = ""   'will be blank if found in no record
        Dim FLAG As Boolean = False
        Dim I As Integer
        'search the PunchData array for that punch number
        For I = 1 To UBound(PunchData)
            CURRENT_LINE = PunchData(I)
            GetDelimitedText()
            If LogPunch = BYTE0 Then
                GetDelimitedText()
                PUNCHNUMHEX = BYTE0
                ' In manufacturer mode, a punch found with a blank number is logged as "AA" and
                ' skips the blank-number handling below.
                If PUNCHNUMHEX = "" And Manufacturer Then PUNCHNUMHEX = "AA"
                FLAG = True
                Exit For
            End If
        Next
        Dim FUNCTIONSEL As String = "No function"
        If Option1.IsChecked Then
            FUNCTIONSEL = "New"
        ElseIf Option3.IsChecked Then
            FUNCTIONSEL = "Read"
        End If
        ' Restrict needs the check box, the New option and a non-empty first course. Example:
        ' boxes "3" and "7" give "Restrict3,7".
        If Check1.IsChecked And Text8(0).Text <> "" And Option1.IsChecked Then
            FUNCTIONSEL = "Restrict" & Text8(0).Text
            For I = 1 To 15
                If Text8(I).Text <> "" Then
                    FUNCTIONSEL = FUNCTIONSEL & "," & Text8(I).Text
                End If
            Next
        End If
        ' A clock update overrides "Read" or "No function" but never New or Restrict.
        If TimeUpdated And (FUNCTIONSEL <> "New" And Microsoft.VisualBasic.Left(FUNCTIONSEL, 8) <> "Restrict") Then FUNCTIONSEL = "Time"
        Dim ThisNow As String = Now
        Dim LOGPUNCH1 = LogPunch & vbTab & PUNCHNUMHEX & vbTab & FUNCTIONSEL & vbTab & VOLTSANDID & vbTab & FLASH & vbTab & "Now=" & ThisNow & vbTab & "PunchRef=" & PUNCHREFERENCETIME & vbTab & T
        ' PunchLog grows by one per call, and the new record goes in the last slot.
        ReDim Preserve PunchLog(UBound(PunchLog) + 1)
        PunchLog(UBound(PunchLog)) = LOGPUNCH1
        ' now possibly add this punch's data to the Punch_ram.txt file, from which the latest Punch data file is created
        If PUNCHNUMHEX = "" And Not MnuDisplayOnly.IsChecked Then
            Label9.Visibility = Windows.Visibility.Visible
            If Not FLAG Then ' the punch number does not exist in the punchnums.txt file
                If Not Manufacturer Then
                    Label9.Content = "Punch " & LogPunch & " does not exist in Punchnums.txt." & vbCrLf & "Use Event setup.. Punch values.. Function.." & vbCrLf & "ADD NEW PUNCHES menu to add it."
                Else
                    PunchMatch = False
                    ' Scanning starts at index 4. An END: marker is replaced by this punch and
                    ' moved down one slot, with a blank line after it.
                    If Not NEWFILE Then
                        For I = 4 To UBound(PUNCHRAMFILE)
                            BYTE8 = PUNCHRAMFILE(I)
                            If Microsoft.VisualBasic.Left(PUNCHRAMFILE(I), 4) = "END:" Then
                                PUNCHRAMFILE(I) = LogPunch & vbTab
                                ReDim Preserve PUNCHRAMFILE(I + 2)
                                PUNCHRAMFILE(I + 1) = "END:"
                                PUNCHRAMFILE(I + 2) = ""
                                Exit For
                            End If
                            ' A line whose first three characters equal PUNCHNUM stops the scan
                            ' without adding anything, and the file is not rewritten.
                            If Microsoft.VisualBasic.Left(PUNCHRAMFILE(I), 3) = PUNCHNUM Then
                                PunchMatch = True
                                Exit For
                            End If
                        Next
                    Else
                        ' For a new file, the array starts with just this punch at index 1 and a
                        ' blank index 2.
                        ReDim PUNCHRAMFILE(2)
                        PUNCHRAMFILE(1) = LogPunch & vbTab
                        PUNCHRAMFILE(2) = ""
                    End If
                    If Not PunchMatch Then WritePunchSourceFile()
                End If
            Else
                Label9.Content = "Punch " & LogPunch & " has no CP number." & vbCrLf & "Use Event setup.. Punch values.. Function.." & vbCrLf & "EDIT PUNCH VALUES menu to assign one."
            End If
        End If
        SUBMESSAGE = "SetupPunches.AddToLogFile"
        If Err.Number Then AddToLOG()
    End Sub

    Private Sub SavePunchOptions()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        ReDim PUNCHORIGINAL(21)
        WRITEFILENUMBER = FreeFile()
        WRITE_LINE = (NZtoAussie(WINDOWPICKER))
        PUNCHORIGINAL(1) = WRITE_LINE
        FileOpen(WRITEFILENUMBER, PARENTPATH + "\" + "Punch_Options.txt", OpenMode.Output)
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        ' CLOCKMARGIN is held in sixteenths. Example: 32 is written as 2 seconds.
        WRITE_LINE = CLOCKMARGIN / 16 & " = Acceptable Clock tolerance in Seconds."
        PUNCHORIGINAL(2) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        WRITE_LINE = BATTERYMARGIN & "   Volts  Lowest Battery Limit."
        PUNCHORIGINAL(3) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        If Check2.IsChecked = True Then
            WRITE_LINE = "1"
        Else : WRITE_LINE = "0"
        End If
        If Check13.IsChecked = True Then
            WRITE_LINE = WRITE_LINE & "1"
        Else : WRITE_LINE = WRITE_LINE & "0"
        End If
        If Check4.IsChecked = True Then
            WRITE_LINE = WRITE_LINE & "1"
        Else : WRITE_LINE = WRITE_LINE & "0"
        End If
        WRITE_LINE = WRITE_LINE & vbTab & "FLASH options"
        PUNCHORIGINAL(4) = WRITE_LINE
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)

        ' The 16 course boxes are labelled by their last hex digit, "Course 0" to "Course F", and
        ' stored in PUNCHORIGINAL(5) to (20).
        For I = 0 To 15
            WRITE_LINE = "Course " & Microsoft.VisualBasic.Right(Dec2Hex(I.ToString), 1) & " =" & Text8(I).Text
            PUNCHORIGINAL(I + 5) = WRITE_LINE
            Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        Next
        WRITE_LINE = "Timeshift=" & TIMESHIFT
        Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        Call FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "SetupPunches.SavePunchOptions"
        If Err.Number Then AddToLOG()
    End Sub
    ''' <summary>
    ''' Sorts the 16 course boxes into ascending numeric order with blanks at the end, using 15
    ''' passes of adjacent swaps, which is enough for 16 items.
    ''' </summary>
    Private Sub SortPunchCourses()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer, J As Integer, K As Integer, L As Integer
        Dim HOLDING As String
        For I = 1 To 15
            For J = 1 To 15
                K = Val(Text8(J - 1).Text)
                ' Blank, zero, non-numeric or above-254 entries are cleared and ranked as 500, so
                ' they sink to the end. Example: "12", "", "5" becomes "5", "12", "".
                If K = 0 Or K > 254 Then
                    K = 500
                    Text8(J - 1).Text = ""
                End If
                L = Val(Text8(J).Text)
                If L = 0 Or L > 254 Then
                    L = 500
                    Text8(J).Text = ""
                End If
                If K > L Then
                    HOLDING = Text8(J).Text
                    Text8(J).Text = Text8(J - 1).Text
                    Text8(J - 1).Text = HOLDING
                End If
            Next
        Next
        SUBMESSAGE = "SetupPunches.SortPunchCourses"
        If Err.Number Then AddToLOG()
    End Sub
    ''' <summary>
    ''' Packs the four course boxes for group PUNCHHUNT into BYTE0–BYTE3 and sets the address they
    ''' belong at.
    ''' </summary>
    Private Sub LoadPunchCourses()
        If ERRORTRAP Then On Error Resume Next
        'need to trim the text in the textboxes from n digits to 2, and reverse their order
        I = PUNCHHUNT
        ' Boxes are taken in reverse order: group 0 uses boxes 15, 14, 13, 12 and group 3 uses
        ' boxes 3, 2, 1, 0. A course of 200 becomes "C8".
        BYTE4 = Right(Dec2Hex(Val(Text8(15 - I * 4).Text).ToString), 2)
        ' A blank or zero box is stored as FF. ReadPunchCourses turns 255 back into a blank.
        If BYTE4 = "00" Then BYTE4 = "FF"
        BYTE0 = BYTE4
        BYTE4 = Right(Dec2Hex(Val(Text8(14 - I * 4).Text).ToString), 2)
        If BYTE4 = "00" Then BYTE4 = "FF"
        BYTE1 = BYTE4
        BYTE4 = Right(Dec2Hex(Val(Text8(13 - I * 4).Text).ToString), 2)
        If BYTE4 = "00" Then BYTE4 = "FF"
        BYTE2 = BYTE4
        BYTE4 = Right(Dec2Hex(Val(Text8(12 - I * 4).Text).ToString), 2)
        If BYTE4 = "00" Then BYTE4 = "FF"
        BYTE3 = BYTE4
        ' Each group is four bytes past the previous one. Example: group 0 is at 1FE0 and group 3
        ' at 1FEC.
        E2ROMADDRESS = Right(Dec2Hex((Hex2Dec("1FE0") + 4 * I).ToString), 4)
        SUBMESSAGE = "SetupPunches.LoadPunchCourses"
        If Err.Number Then AddToLOG()
    End Sub
    ''' <summary>
    ''' Compares the 16 course bytes read from the punch with the text boxes and marks each one that
    ''' differs.
    ''' </summary>
    Sub ReadPunchCourses()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        COURSEWARNING = False
        For I = 0 To 15
            ' Hex becomes a decimal string, and 255 becomes empty. Example: "FF" matches an empty
            ' box, and "0A" becomes "10".
            BYTERECORD(I) = Hex2Dec(TrimZero(BYTERECORD(I)))
            If CInt(Val(BYTERECORD(I))) = 255 Then BYTERECORD(I) = ""
            BYTERECORDSTATUS(I) = False
            ' A mismatched slot keeps the box's text in BYTEBACKUP and raises the course warning.
            If BYTERECORD(I) <> Text8(I).Text Then
                BYTERECORDSTATUS(I) = True
                BYTEBACKUP(I) = Text8(I).Text
                FLASHWARNING = True
                COURSEWARNING = True
            End If
        Next
        SUBMESSAGE = "SetupPunches.ReadPunchCourses"
        If Err.Number Then AddToLOG()
    End Sub
    ''' <summary>
    ''' Turns itself off after showing the error, so the message is set once each time the timer is
    ''' enabled.
    ''' </summary>
    Private Sub Timer2_Tick()
        Label1.Content = "ERROR. Re-insert Punch."
        Label1.Background = New SolidColorBrush(Windows.Media.Colors.Red)
        Label1.Foreground = New SolidColorBrush(Windows.Media.Colors.Black)
        Timer2.IsEnabled = False
    End Sub

    Private Sub MnuAutoTime_Click(sender As Object, e As EventArgs) Handles MnuAutoTime.Click
        If MnuAutoTime.IsChecked Then
            MnuAutoTime.IsChecked = False
        Else
            MnuAutoTime.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Any help window already open is closed first, so only the new one remains.
    ''' </summary>
    Private Sub MnuToolsHelp_Click(sender As Object, e As EventArgs) Handles MnuToolsHelp.Click
        For Each item As Window In Application.Current.Windows
            If item.Name = "WPFHelpMaster" Then
                item.Close()
            End If
        Next
        Dim HelpFrm As New HelpMaster
        HelpFrm.HelpCallingName = "SetupPunches"
        HelpFrm.HelpCallingForm = Me
        HelpFrm.Show()
    End Sub

    ''' <summary>
    ''' Turning display-only on also selects Option3 and unchecks MnuRefLoad. Turning it off hides
    ''' the Manufacture menu again.
    ''' </summary>
    Private Sub MnuDisplayOnly_Click() Handles MnuDisplayOnly.Click
        If MnuDisplayOnly.IsChecked = False Then 'normal for punching
            MnuDisplayOnly.IsChecked = True
            Option3.IsChecked = True
            MnuRefLoad.IsChecked = False
            MnuManufacture.Visibility = Windows.Visibility.Visible
        Else ' just display
            MnuDisplayOnly.IsChecked = False
            ' If the hidden Manufacture item is still checked, Maker runs before the menu is
            ' hidden.
            If MnuManufacture.IsChecked Then Maker()
            MnuManufacture.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

End Class
