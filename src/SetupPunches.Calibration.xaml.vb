' Handles punch clock calibration and punch options for the setup window. SaveStartTime records
' one tab-separated start entry per base ID in PunchEngineering.txt; FindClockCorrection later
' matches that entry, turns the clock error and the elapsed real time into a correction byte and
' writes it to the punch at E2ROM address 1FCC. CalibratePunchTime and EndCalibrate bracket this
' mode with INCALIBRATION and restore the reference time afterwards. LoadPunchOptions fills the
' option controls from Punch_Options.txt and keeps each raw line in PUNCHORIGINAL, which
' CheckChanges compares against the controls. Parsing helpers exchange data through shared fields
' such as CURRENT_LINE, STRIPPEDSTRING and BYTE0, so their call order matters.
Option Explicit On

Imports System.IO
Imports System.Windows.Media

Partial Public Class SetupPunches
    Inherits System.Windows.Window

    Private Sub GetSixteenths()
        SUBMESSAGE = "SetupPunches.GetSixteenths"
        If ERRORTRAP Then On Error Resume Next
        'OK attempt to use Ticks to get 16ths of a second
        Dim TickCounts As Long
        ' Only the fraction of the current second is used: ticks Mod 10,000,000 gives 0 to
        ' 9,999,999, /10000 gives milliseconds, and dividing by 62.5 gives sixteenths, e.g.
        ' 5,000,000 ticks is 500 ms, which is 8 sixteenths.
        TickCounts = Date.Now.Ticks
        Dim LessTickCounts As Long
        LessTickCounts = TickCounts Mod 10000000
        Dim LessMilliSeconds As Long
        LessMilliSeconds = CLng(CDbl(LessTickCounts) / 10000)
        Sixteenths = LessMilliSeconds / (1000 / 16)
        Dim TicksDate As Date
        TicksDate = New DateTime()
        TicksDate.AddTicks(TickCounts)
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Loads every line of PunchEngineering.txt into CalLines starting at index 1 and always leaves
    ''' one empty spare slot at the end, so N lines give UBound N+1. A missing file leaves UBound 1
    ''' with CalLines(1) empty, and callers test that as "no records".
    ''' </summary>
    Private Sub ReadPunchCalibration()
        If ERRORTRAP Then On Error Resume Next
        ' KILLNOFILEMESSAGE is raised only while the file is read and is cleared again before
        ' logging.
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\PunchEngineering.txt") Then FILEOPENED = True
        ReDim CalLines(1)
        CalLines(1) = ""
        If FILEOPENED Then
            Dim InitFileNumber As Integer
            InitFileNumber = FreeFile()
            I = 1
            FileOpen(InitFileNumber, PARENTPATH & "\PunchEngineering.txt", OpenMode.Input) 'Load all Punch Calibration Records
            While Not EOF(InitFileNumber)
                CURRENT_LINE = (LineInput(InitFileNumber))
                CalLines(I) = CURRENT_LINE
                ReDim Preserve CalLines(UBound(CalLines) + 1)
                I = I + 1
            End While
            FileClose(InitFileNumber)
        End If
        KILLNOFILEMESSAGE = False
        SUBMESSAGE = "SetupPunches.ReadPunchCalibration"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Output mode replaces the whole file. Slots 1 to UBound-1 are written, which skips the spare
    ''' empty slot kept by ReadPunchCalibration; with no records the file ends up empty.
    ''' </summary>
    Private Sub SavePunchCalibration()
        If ERRORTRAP Then On Error Resume Next
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\PunchEngineering.txt", OpenMode.Output)
        For I As Integer = 1 To UBound(CalLines) - 1
            WRITE_LINE = CalLines(I)
            Print(WRITEFILENUMBER, WRITE_LINE & vbCrLf)
        Next I
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "SetupPunches.SavePunchCalibration"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Enters calibration mode. The current reference time is kept in DToriginalTime so
    ''' EndCalibrate can put DTPicker2 back exactly.
    ''' </summary>
    Private Sub CalibratePunchTime()
        If ERRORTRAP Then On Error Resume Next
        Label3Name = Label3.Content.ToString
        DTPicker2text.Visibility = Windows.Visibility.Visible
        ' Pairs with the ADVANCEDLOADED test in EndCalibrate, which calls Command6_Click again on
        ' the way out.
        If ADVANCEDLOADED = False Then Command6_Click()
        Check1.IsChecked = False
        HideFlashOptions()
        Frame12.Visibility = Windows.Visibility.Visible
        INCALIBRATION = True
        DToriginalTime = DTPicker2
        Command6.Visibility = Windows.Visibility.Hidden
        Check1.Visibility = Windows.Visibility.Hidden
        Check1Background.Visibility = Windows.Visibility.Hidden
        Label1.Content = "   Insert Punch"
        Label1.Background = New SolidColorBrush(Colors.Blue)
        Label1.Height = 34
        SUBMESSAGE = "SetupPunches.CalibratePunchTime"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' The report file is written only when Option6 is checked and calibration was actually
    ''' entered; the controls hidden by CalibratePunchTime are shown again in every case.
    ''' </summary>
    Private Sub EndCalibrate()
        If ERRORTRAP Then On Error Resume Next
        If Option6.IsChecked And INCALIBRATION Then
            SaveCalibrationResults()
        End If
        Frame12.Visibility = Windows.Visibility.Hidden
        If ADVANCEDLOADED Then Command6_Click()
        INCALIBRATION = False
        Text4.Text = ""
        DTPicker2 = DToriginalTime
        Command6.Visibility = Windows.Visibility.Visible
        Check1.Visibility = Windows.Visibility.Visible
        Check1Background.Visibility = Windows.Visibility.Visible
        SUBMESSAGE = "SetupPunches.EndCalibrate"
        If Err.Number Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Re-reads the file first so the update works on current contents, then rewrites it whole.
    ''' </summary>
    Private Sub SaveStartTime()
        If ERRORTRAP Then On Error Resume Next
        ReadPunchCalibration()
        Dim I As Integer
        For I = 1 To UBound(CalLines) - 1
            If Strings.Left(CalLines(I), 4) = BASEIDALPHA Then Exit For
        Next I
        ' An empty first slot (missing file or blank first line) forces the entry into slot 1.
        If CalLines(1) = "" Then I = 1
        '    Punch number 	Calibration date and time (calculator)	Clock error relative to atomic time
        CalLines(I) = BASEIDALPHA & vbTab & ThisReading & vbTab & CStr(CLOCKERROR)
        ' Growing the array restores the spare trailing slot that SavePunchCalibration leaves out.
        If I = UBound(CalLines) Then
            ReDim Preserve CalLines(UBound(CalLines) + 1)
        End If
        SavePunchCalibration()
        SUBMESSAGE = "SetupPunches.SaveStartTime"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub FindClockCorrection()
        If ERRORTRAP Then On Error Resume Next
        ' The four bytes of BYTERECORD are taken in reverse order.
        BYTE0 = BYTERECORD(3)
        BYTE1 = BYTERECORD(2)
        BYTE2 = BYTERECORD(1)
        BYTE3 = BYTERECORD(0)
        ReadPunchCalibration()
        Dim I As Integer
        Dim EndDate As String
        For I = 1 To UBound(CalLines) - 1
            ' The match uses the first four characters of the line. Two TabDelimitedText calls
            ' leave the start date in STRIPPEDSTRING, and a third leaves the recorded end value.
            If Strings.Left(CalLines(I), 4) = BASEIDALPHA Then
                CURRENT_LINE = CalLines(I)
                TabDelimitedText()
                TabDelimitedText()
                CalibrationStartTime = CDate(STRIPPEDSTRING)
                TabDelimitedText()
                EndDate = STRIPPEDSTRING
                GoTo DateCalc
            End If
        Next I
        ' With no start record, DTPicker2 is used and the end value is taken as 0. DT4Calibration
        ' makes the notice appear only once.
        If DT4Calibration = False Then
            MESSAGE1 = "Using Punch setting time from DTpicker"
            BUTTONS = vbOKOnly + vbInformation + vbDefaultButton1
            Title = "No START TIME RECORD found."
            MESSAGEACTIVE = True
            MsgBox(MESSAGE1, BUTTONS, Title)
            DT4Calibration = True
        End If
        CalibrationStartTime = DTPicker2
        EndDate = "0"
DateCalc:
        Dim Lines, Elapsed, ByteOffset As Long
        ' Elapsed is the clock drift in sixteenths of a second (the report labels it "/16
        ' seconds"). Lines is the real time in seconds since the start, or 1,000,000,000 when the
        ' start is not a date, which makes the offset near zero.
        Elapsed = CLng(Val(EndDate)) - CLOCKERROR
        Lines = 1000000000
        If IsDate(CalibrationStartTime) Then Lines = DateDiff("s", CalibrationStartTime, Now)

        ' The drift is scaled to a rate per 32768 seconds. Example: 100 sixteenths over 86,400 s
        ' gives 3,276,800/86,400 = 37.9, which rounds to 38 when stored in the Long.
        ByteOffset = (Elapsed * 32768) / Lines

        ' Offsets over 32000 are reported as a clock failure and nothing is written to the punch.
        If Math.Abs(ByteOffset) > 32000 Then
            'It is a purely mechanical or electronic failure. Report to the operator
            MESSAGE1 = "Clock error. Elapsed clock time is " & CStr(-CLOCKERROR) & " seconds"
            BUTTONS = vbExclamation + vbOKOnly + vbDefaultButton1    'Show warning sign.

            Title = "PUNCH CLOCK FAILURE"
            MESSAGEACTIVE = True
            MsgBox(MESSAGE1, BUTTONS, Title)
        Else
            Dim ShortOffset As Integer
            ShortOffset = CInt(ByteOffset)

            ' Any offset larger than 96 in size is cut to 64 with the same sign.
            If Math.Abs(ShortOffset) > 96 Then
                ShortOffset = 64 * Math.Sign(ShortOffset)
                MESSAGE1 = "Limiting Correction to TEN Seconds per Day."
                BUTTONS = vbOKOnly + vbExclamation + vbDefaultButton1    'Show warning sign.

                Title = "CORRECTION VERY LARGE."
                MESSAGEACTIVE = True
                MsgBox(MESSAGE1, BUTTONS, Title)
            End If
            Dim NewByte3 As Long
            ' The offset is added to the current byte and the sum is wrapped Mod 256. Example: 250
            ' + 38 = 288 gives 32.
            NewByte3 = Hex2Dec(BYTERECORD(0)) + ShortOffset

            Dim WordOfsset As Integer
            WordOfsset = NewByte3 Mod 256

            BYTE3 = (Dec2Hex(WordOfsset.ToString))
            ' Only the last two characters of the converted value are kept, giving a single byte
            ' for the display and the E2ROM write.
            BYTE3 = Right(BYTE3, 2)
            Label7.Content = BYTE3

            'Report to the operator
            EngFile(I) = CalLines(I) & vbTab & BYTE3 & "H" & vbTab & "Error is " & Elapsed & "/16 seconds in " & Lines

            ' E2ROMADDRESS is shared state and must be set before WriteBaseE2ROM is called.
            E2ROMADDRESS = "1FCC"
            WriteBaseE2ROM()
            SUBMESSAGE = "SetupPunches.FindClockCorrection"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub
    Sub Label6Display()
        Dim Reply As String
        Reply = DTPicker2.ToString
        ' A string shorter than 11 characters is treated as a date only and gets a midnight time
        ' appended.
        If Len(Reply) < 11 Then Reply &= "  0:00:00 AM"
        Label6.Content = " Reference time " & Reply
    End Sub
    ''' <summary>
    ''' Rebuilds each setting in the same text form LoadPunchOptions stored it in PUNCHORIGINAL. Any
    ''' mismatch sets ChangedFile and shows Command1. Message holds only the last difference found.
    ''' </summary>
    Private Sub CheckChanges()
        If ERRORTRAP Then On Error Resume Next
        ChangedFile = False
        If Strings.Left(Label6.Content.ToString, 9) = " NO EVENT" Then Exit Sub    'The record has not been loaded. So no need to check for changes.
        ' PUNCHORIGINAL has fewer than 10 slots when the options file was missing or was deleted
        ' as incomplete.
        If UBound(PUNCHORIGINAL) < 10 Then
            Message = " NO ORIGINAL DATA."
            ChangedFile = True
            Command1.Visibility = Windows.Visibility.Visible
        Else
            WRITE_LINE = NZtoAussie(DTPicker2)
            If PUNCHORIGINAL(1) <> WRITE_LINE Then
                ChangedFile = True
                Message = " REFERENCE TIME changed."
            End If
            ' The tolerance line must match character for character, e.g. CLOCKMARGIN 16 gives "1
            ' = Acceptable Clock tolerance in Seconds.".
            WRITE_LINE = CStr(CLOCKMARGIN / 16) & " = Acceptable Clock tolerance in Seconds."
            If PUNCHORIGINAL(2) <> WRITE_LINE Then
                ChangedFile = True
                Message = " CLOCK TOLERANCE changed."
            End If
            CURRENT_LINE = PUNCHORIGINAL(3)
            GetDelimitedText()
            If BATTERYMARGIN <> BYTE0 Then
                ChangedFile = True
                Message = " BATTERY LIMIT changed."
            End If

            ' The three flags are built into a string such as "101" in the order Check2, Check13,
            ' Check4, matching the fourth options line.
            If Check2.IsChecked Then
                WRITE_LINE = "1"
            Else
                WRITE_LINE = "0"
            End If
            If Check13.IsChecked Then
                WRITE_LINE &= "1"
            Else
                WRITE_LINE &= "0"
            End If

            If Check4.IsChecked Then
                WRITE_LINE &= "1"
            Else
                WRITE_LINE &= "0"
            End If

            WRITE_LINE &= vbTab & "FLASH options"
            If PUNCHORIGINAL(4) <> WRITE_LINE Then
                ChangedFile = True
            End If

            If ChangedFile Then
                Command1.Visibility = Windows.Visibility.Visible
            Else
                Command1.Visibility = Windows.Visibility.Hidden
            End If
            SUBMESSAGE = "SetupPunches.CheckChanges"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub
    Private Sub SaveCalibrationResults()
        If ERRORTRAP Then On Error Resume Next
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\PunchCalReport.txt", OpenMode.Output)
        ' Overwrites PunchCalReport.txt with EngFile from index 1 through its upper bound.
        For I As Integer = 1 To UBound(EngFile)
            Print(WRITEFILENUMBER, EngFile(I) & vbCrLf)
        Next I
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "SetupPunches.SaveCalibrationResults"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub LoadPunchOptions()
        If ERRORTRAP Then On Error Resume Next
        ' CLOCKMARGIN is kept in sixteenths, so 16 means one second. Both defaults stay in place
        ' when the file is missing.
        CLOCKMARGIN = 16   'Tolerance is Plus or Minus one second.
        BATTERYMARGIN = "1.20" 'Less than 1.20 volts means the batteries need replacement.
        ' Dir returns the bare file name only when the file exists.
        OUTPUT_LINE = Dir(PARENTPATH & "\Punch_Options.txt")

        ReDim PUNCHORIGINAL(1)

        PUNCHORIGINAL(1) = ""
        If OUTPUT_LINE = "Punch_Options.txt" Then ' a record exists

            Dim temp As String

            Dim InitFileNumber As Integer
            InitFileNumber = FreeFile()
            FileOpen(InitFileNumber, PARENTPATH & "\Punch_Options.txt", OpenMode.Input)

            'FIRST = THE REFERENCE DATE
            If Not EOF(InitFileNumber) Then
                CURRENT_LINE = LineInput(InitFileNumber)
                ' Each line read is stored at the spare last slot, and the array then grows by
                ' one, so one empty slot is always kept at the end.
                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
                If CURRENT_LINE <> "" Then
                    If Right(CURRENT_LINE, 1) = "." Then
                        If Right(CURRENT_LINE, 1) = "." Then CURRENT_LINE = NZtoAussie(CURRENT_LINE)
                    ElseIf Right(CURRENT_LINE, 1) = "M" Then
                        a1 = 1
                    End If
                    StringToDate()
                    If IsDate(CURRENT_LINE) Then
                        WINDOWPICKER = AUSDATE
                        DTPicker2 = WINDOWPICKER
                    End If
                    Label6Display()
                End If

                If EOF(InitFileNumber) Then GoTo LASTREC

                'SECOND = THE ACCEPTABLE CLOCK CORRECTION IN SECONDS
                CURRENT_LINE = LineInput(InitFileNumber)
                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)

                ' Val of the seconds text times 16 gives sixteenths, e.g. "1.5" gives 24.
                GetDelimitedText()  'moves text before the first tab to BYTE0. Clears STRIPPEDSTRING
                CLOCKMARGIN = CLng(16 * Val(BYTE0))  '16ths of a second

                If EOF(InitFileNumber) Then GoTo LASTREC


                'THIRD = THE LOW BATTERY MARGIN
                CURRENT_LINE = LineInput(InitFileNumber)
                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)

                CURRENT_LINE = LTrim(CURRENT_LINE)
                GetDelimitedText()  'moves text before the first tab to BYTE0. Clears STRIPPEDSTRING
                BATTERYMARGIN = BYTE0

                If EOF(InitFileNumber) Then GoTo LASTREC

                'FOURTH = THE FLASH SELECTIONS
                CURRENT_LINE = LineInput(InitFileNumber)
                temp = CURRENT_LINE

                ' A fourth line starting with "Course" is an older layout with no flags line.
                ' Flags "110" are assumed, and that same line is reused below as the first Text8
                ' entry.
                If Strings.Left(CURRENT_LINE, 6) = "Course" Then
                    CURRENT_LINE = "110" & vbTab & "FLASH options"
                End If

                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)

                Dim FlashOptions, TextOption As Integer
                Dim ShortOption As String
                ' Each of the first three characters sets one checkbox; only the digit 1 counts as
                ' checked.
                FlashOptions = CInt(Val(Strings.Left(CURRENT_LINE, 1)))
                If FlashOptions = 1 Then
                    Check2.IsChecked = True  '01
                Else
                    Check2.IsChecked = False
                End If
                FlashOptions = CInt(Val(Right(Strings.Left(CURRENT_LINE, 2), 1)))
                If FlashOptions = 1 Then
                    Check13.IsChecked = True   '11
                Else
                    Check13.IsChecked = False
                End If

                FlashOptions = CInt(Val((Right(Strings.Left(CURRENT_LINE, 3), 1))))
                If FlashOptions = 1 Then
                    Check4.IsChecked = True   'FLASH = true
                Else
                    Check4.IsChecked = False
                End If


                If Strings.Left(temp, 6) = "Course" Then
                    CURRENT_LINE = temp
                Else
                    If EOF(InitFileNumber) Then GoTo LASTREC
                    CURRENT_LINE = LineInput(InitFileNumber)
                    temp = CURRENT_LINE
                End If
                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = temp
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
                ' InStr starts at position 2, so a "=" in the first character is ignored. Right
                ' then keeps the text after the "=", e.g. "X=abc" gives 2 and "abc". With no "=",
                ' TextOption is 0 and the whole line is kept.
                TextOption = InStr(2, temp, "=", CompareMethod.Text)

                ShortOption = Right(temp, Len(temp) - TextOption)
                Text8(0).Text = ShortOption

                ' Together with Text8(0), this loop fills sixteen entries. If the file ends before
                ' all of them are read, control jumps to LASTREC and the file is deleted.
                For I = 1 To 15
                    If EOF(InitFileNumber) Then GoTo LASTREC
                    CURRENT_LINE = LineInput(InitFileNumber)

                    PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                    ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)

                    TextOption = InStr(2, CURRENT_LINE, "=", CompareMethod.Text)
                    ShortOption = Right(CURRENT_LINE, Len(CURRENT_LINE) - TextOption)
                    Text8(I).Text = ShortOption
                Next I

                'TIMESHIFT ADDED 
                If Not EOF(InitFileNumber) Then
                    CURRENT_LINE = LineInput(InitFileNumber)
                    If InStr(1, CURRENT_LINE, "Timeshift=", CompareMethod.Text) Then
                        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 10)
                    End If
                    TIMESHIFT = CLng(Val(CURRENT_LINE))
                End If

                FileClose(InitFileNumber)

                GoTo EndFound

            End If
            'If there are less than 4 records it abandoms the files.
LASTREC:
            FileClose(InitFileNumber)
            File.SetAttributes(PARENTPATH & "\Punch_Options.txt", FileAttributes.Normal)
            File.Delete(PARENTPATH & "\Punch_Options.txt")
            BYTE3 = Dir(PARENTPATH & "\", FileAttribute.Directory)
            ReDim PUNCHORIGINAL(0)
        End If

EndFound:
        ' The tolerance is shown in seconds, e.g. 24 sixteenths shows "1.5 Secs".
        Text6.Text = CStr(CLOCKMARGIN / 16) & " Secs"
        Text17.Text = BATTERYMARGIN
        SUBMESSAGE = "SetupPunches.LoadPunchOptions"
        If Err.Number Then ADDtoLOG()
    End Sub

End Class
