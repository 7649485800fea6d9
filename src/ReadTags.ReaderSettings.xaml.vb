' Saves the reader options to Reader_Settings.txt under PARENTPATH and restores them onto this
' window's menu items and shared globals, and builds display text from raw tag data.
' SaveReaderSettings and LoadReaderSettings must agree on line and field order: options and erase
' mode, print display options and debug flag, rank/hide/print options, a comma list of printers,
' dummy print, then the BRIEF option. The parsing helpers share state: the code sets CURRENT_LINE,
' then reads each successive field from BYTE0 after each helper call. When ERRORTRAP is set,
' errors are suppressed, and each method logs through ADDtoLOG if Err.Number is nonzero at its
' end.
Imports System
Imports System.IO
Imports System.Windows.Threading


Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' OpenMode.Output replaces any existing settings file, so every option is rewritten in full
    ''' each time.
    ''' </summary>
    Private Sub SaveReaderSettings()
        If ERRORTRAP Then On Error Resume Next

        Dim CCC As String = "False"
        Dim DDD As String = "0"
        Dim EEE As String = "0"
        Dim GGG As String = "false"
        ' GGG is "True" if the KillPrint control is shown or PRINTDEBUG is set. LoadReaderSettings
        ' reads it back as the sixth field of the second line.
        If KillPrint.Visibility = Windows.Visibility.Visible Then GGG = "True"
        If PRINTDEBUG = True Then GGG = "True"
        Dim KKK As String = "KeepTags"
        If MnuErase.IsChecked Then KKK = "EraseTags"

        If MnuTeamPrintout.IsChecked = True Then CCC = "True"
        ' Either the Check1 box or the PrintChecked flag is enough to store "1".
        If Check1.IsChecked = True OrElse PrintChecked = True Then DDD = "1"
        If Check5 = True Then EEE = "1"

        Dim II As Integer
        Dim AA As Integer
        II = FreeFile()

        FileOpen(II, PARENTPATH & "\Reader_Settings.txt", OpenMode.Output)
        WRITE_LINE = DISPLAYCHOICE & vbTab & CCC & vbTab & DDD & vbTab & EEE & vbTab & KKK
        Print(II, WRITE_LINE & vbNewLine)
        WRITE_LINE = PRINT_DISPLAY_all & vbTab & PRINT_DISPLAY_Sect & vbTab & PRINT_InclGr & vbTab & PRINT_InclFin & vbTab & PRINT_InclName & vbTab & GGG
        Print(II, WRITE_LINE & vbNewLine)
        WRITE_LINE = PRINT_OptRank & vbTab & PRINT_OptHide & vbTab & PRINT_2_PRINT
        Print(II, WRITE_LINE & vbNewLine)
        WRITE_LINE = DEFAULTPRINTER
        ' Index 0 of PRINTERLIST is not written. Entries from 1 up are appended after
        ' DEFAULTPRINTER, so a default "A" with entries "B" and "C" gives "A,B,C".
        If UBound(PRINTERLIST) > 0 Then
            For AA = 1 To UBound(PRINTERLIST)
                WRITE_LINE = WRITE_LINE & "," & PRINTERLIST(AA)
            Next
        End If
        Print(II, WRITE_LINE & vbNewLine)
        WRITE_LINE = "False"
        If MnuDummyPrint.IsChecked Then WRITE_LINE = "True"
        Print(II, WRITE_LINE & vbNewLine)
        ' An empty line is still written when the option is off, so the line count stays the same
        ' either way.
        If MnuAllBrief.IsChecked Then
            WRITE_LINE = "BRIEF allowed from Line 1"
        Else
            WRITE_LINE = ""
        End If
        Print(II, WRITE_LINE & vbNewLine)

        If Printing.PrintThreadEnabled Then
            WRITE_LINE = "PrintThreadEnabled = True"
        Else
            WRITE_LINE = "PrintThreadEnabled = False"
        End If
        Print(II, WRITE_LINE & vbNewLine)

        FileClose(II)

        ' SUBMESSAGE is set before the error check so a log entry names this method.
        SUBMESSAGE = "ReadTags.SaveReaderSettings"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' If the file is missing, the controls keep their current state and only the erase warning
    ''' below runs. Each line after the first is guarded by EOF, so a shorter file loads and leaves
    ''' the remaining options untouched.
    ''' </summary>
    Private Sub LoadReaderSettings()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        Dim GoBrief As Boolean

        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Reader_Settings.txt") Then
            MnuTeamPrintout.IsChecked = True
            CheckFiveValue = "1"

            I = FreeFile()
            FileOpen(I, PARENTPATH & "\Reader_Settings.txt", OpenMode.Input)

            CURRENT_LINE = ""
            If Not EOF(I) Then
                CURRENT_LINE = LineInput(I)
            Else
                FileClose(I)
                MESSAGEACTIVE = True
                ' An empty file exits here, skipping both the erase warning and error logging.
                MsgBox("Reader_Settings file Is empty. Close this Window And Try again")
                Exit Sub
            End If

            GetTabDelimitedText()
            DISPLAYCHOICE = BYTE0
            GetTabDelimitedText()
            MnuTeamPrintout.IsChecked = True
            ' Only a case-insensitive "FALSE" unchecks the item. Any other value, including empty,
            ' leaves it checked.
            If UCase$(BYTE0) = "FALSE" Then MnuTeamPrintout.IsChecked = False
            GetTabDelimitedText()
            Check1.IsChecked = True
            ' Only an exact "0" unchecks Check1.
            If BYTE0 = "0" Then Check1.IsChecked = False
            GetTabDelimitedText()
            If BYTE0 = "1" Then
                CheckFiveValue = "1"
                Check5 = True
            Else
                CheckFiveValue = "0"
                Check5 = False
            End If
            GetTabDelimitedText()
            ' A saved EraseTags mode is applied only while MnuErase is visible; otherwise it is
            ' ignored.
            If UCase$(BYTE0) = "ERASETAGS" And MnuErase.Visibility = Windows.Visibility.Visible Then
                MnuErase.IsChecked = True
            End If

            If Not EOF(I) Then
                CURRENT_LINE = LineInput(I)
                GetTabDelimitedText()
                PRINT_DISPLAY_all = BYTE0
                GetTabDelimitedText()
                PRINT_DISPLAY_Sect = BYTE0
                GetTabDelimitedText()
                PRINT_InclGr = BYTE0
                GetTabDelimitedText()
                PRINT_InclFin = BYTE0
                GetTabDelimitedText()
                PRINT_InclName = BYTE0
                GetTabDelimitedText()
                ' The debug flag is honoured only when BASICFORM is False, and it also starts
                ' Timer7.
                If UCase$(BYTE0) = "TRUE" And BASICFORM = False Then
                    KillPrint.Visibility = Windows.Visibility.Visible
                    Timer7.Start()
                    PRINTDEBUG = True
                End If
            End If
            If Not EOF(I) Then
                CURRENT_LINE = LineInput(I)
                GetTabDelimitedText()
                PRINT_OptRank = BYTE0
                GetTabDelimitedText()
                PRINT_OptHide = BYTE0
                GetTabDelimitedText()
                PRINT_2_PRINT = BYTE0
            End If
            If Not EOF(I) Then
                ' The list is reset to its unused slot 0. The first comma field becomes
                ' RogaineID.MyPrinter, and the loop appends fields until an empty one. "A,B,C"
                ' gives MyPrinter "A", PRINTERLIST(1) "B" and PRINTERLIST(2) "C".
                ReDim PRINTERLIST(0)
                CURRENT_LINE = LineInput(I)
                StripToComma()
                RogaineID.MyPrinter = BYTE0
                Do
                    StripToComma()
                    If BYTE0 = "" Then Exit Do
                    ReDim Preserve PRINTERLIST(UBound(PRINTERLIST) + 1)
                    PRINTERLIST(UBound(PRINTERLIST)) = BYTE0
                    PRINTERINDEX = 1
                Loop
            End If
            If Not EOF(I) Then
                CURRENT_LINE = LineInput(I)
                ' The comparison is case-sensitive and exact, so only "True" as written by
                ' SaveReaderSettings turns the item on.
                If CURRENT_LINE = "True" Then
                    MnuDummyPrint.IsChecked = True
                End If
            End If
            GoBrief = False
            If Not EOF(I) Then
                CURRENT_LINE = LineInput(I)
                If CURRENT_LINE = "BRIEF allowed from Line 1" Then GoBrief = True
            End If

            FileClose(I)
            ' The BRIEF bypass is not restored silently; it is turned on only if the user answers
            ' Yes.
            If GoBrief Then
                MESSAGEACTIVE = True
                Reply = MsgBox("You are allowing Tags To be scored without a BRIEF punch. " & vbCrLf & "Do you want To Continue To Do this? Click NO To turn the Option off.", MsgBoxStyle.YesNo, "Confirm OPTIONS For BRIEF Punch.")
                If Reply = MsgBoxResult.Yes Then MnuAllBrief.IsChecked = True
            End If
        End If

        ' This runs whether or not the file existed. Reply 7 is the No result, and DefaultButton2
        ' makes No the default.
        If MnuErase.IsChecked = True Then
            MESSAGEACTIVE = True
            Reply = MsgBox("'Erase Tags when read' is enabled. This is not standard, and requires caution." & vbCrLf &
                           "Recommended that you turn it off if not sure." & vbCrLf &
                           "Click NO To turn it off, or YES to leave it on.", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "CAUTION - ")
            If Reply = 7 Then MnuErase.IsChecked = False
        End If

        SUBMESSAGE = "ReadTags.LoadReaderSettings"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' ONETAGRECORD must be exactly 10 characters. The first 4 and last 6 characters together cover
    ''' the whole record.
    ''' </summary>
    Private Sub OneTagRecord2TAGFILE()
        If ERRORTRAP Then On Error Resume Next
        Dim TimeSeconds As Long
        If Len(ONETAGRECORD) <> 10 Then
            SPLASH(2000, "Ringin", "Tag Record wrong length.")
            Exit Sub
        End If
        BYTEF = HEX2BINARY(Strings.Left(ONETAGRECORD, 4))
        ' The time value is the two characters just before BYTEF's last two, followed by BYTEF's
        ' first 12 characters.
        BYTEE = Strings.Left(Right(BYTEF, 4), 2)
        BYTEE = BYTEE & Strings.Left(BYTEF, 12)
        TimeSeconds = Binary2Dec(BYTEE)
        BYTED = Dec2Alpha(TimeSeconds)
        ' Dec2Alpha's result is left-padded with "A" and cut to its last 3 characters, so "B"
        ' becomes " AAB".
        BYTEC = " " & Right("AAAA" & BYTED, 3)
        ' The duration is BYTEF's last two characters followed by the binary form of the record's
        ' last 6 characters.
        BYTEB = Right(BYTEF, 2) & HEX2BINARY(Right(ONETAGRECORD, 6))
        DURATIONSECONDS = Binary2Dec(BYTEB)
        Seconds2DuratonText()
        ' The current last slot is filled and the array then grows, leaving an empty slot at the
        ' end for the next record.
        TAGFILE(UBound(TAGFILE)) = BYTEC & " " & LONGTIME
        ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)

        SUBMESSAGE = "ReadTags.OneTagRecord2TAGFILE"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Searches SOURCETAGLINES from index 1 for the line whose second tab field equals LocalTeam.
    ''' If none matches, CURRENT_LINE is left holding the last line scanned.
    ''' </summary>
    Private Sub TeamNamesFromTagFile()
        If ERRORTRAP Then On Error Resume Next
        Dim X As Integer
        Dim SaveCurrentLine As String = CURRENT_LINE
        TeamNameString = ""
        TABPOS = 3 'for GetTabDelimited()
        For X = 1 To UBound(SOURCETAGLINES)
            CURRENT_LINE = SOURCETAGLINES(X)
            GetTabDelimitedText()
            GetTabDelimitedText()
            If BYTE0 = LocalTeam Then
                TABCOUNT()
                Exit For
            End If
        Next
        TabsToCommas()
        ' Names are capped at two, with the line length limited only when LineMaxLength is
        ' positive. The remainder is reported as a count, so NAMESLefT of 3 adds " and 3 others.".
        MAXnumNAMES = 2
        MAXLineLENGTH = 0
        If LineMaxLength > 0 Then
            MAXLineLENGTH = LineMaxLength
        End If
        OnlyMAXnumNAMES()
        TeamNameString = BYTE0
        If NAMESLefT = 1 Then TeamNameString &= " and 1 other."
        If NAMESLefT > 1 Then TeamNameString &= " and " & NAMESLefT & " others."
        ' Restores the caller's CURRENT_LINE, which this method overwrote while scanning.
        CURRENT_LINE = SaveCurrentLine

        SUBMESSAGE = "ReadTags.TeamNamesFromTagFile"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Resets the per-tag scoring state, loads the raw tag through ReadRawTag2RAM, then fills
    ''' TAGLINES 1 to 3 with the tag header, team names and column titles.
    ''' </summary>
    Public Sub CourseFromTagID()
        If ERRORTRAP Then On Error Resume Next
        Dim Z As Integer
        Dim X As Integer
        Dim CourseNumber As String
        If CONDENSED Is Nothing Then Exit Sub
        QUERYPUNCH = ""
        RepeatingTag = False
        ' The previous first line is kept so that re-reading the same tag can be detected after
        ' the reload.
        Dim SaveFirstFileLine = TAGFILE(1)
        ReDim TAGLINES(4)
        LASTFINISH = Now  'TAG finish only occurs when there is no manualfinishtime
        AfterFinishScore = 0
        FinishScore = 0
        BriefBypass = False
        Brief_OverRide = False
        ManualScoreText = "  Nil"
        MANUALFINISHTIMESTRING = ""
        LastBriefLine = 4
        TIMEONCOURSE = 0
        MANUALFINISHTIME = #1/1/1990#
        Text6.Text = ManualScoreText
        NoBrief = True
        TAGREFERENCETIME = PUNCHREFERENCETIME
        ReDim PunchesAdded(0)
        WindowPunchesAdded = False
        Label13.Visibility = Windows.Visibility.Hidden
        Vscroll1.Visibility = Windows.Visibility.Hidden
        ReadRawTag2RAM()

        ' A checksum failure abandons the tag unless SkipSecurity is set. Reply 6 (Yes) also
        ' closes the window.
        If CheckSumError = True And SkipSecurity = False Then
            MESSAGEACTIVE = True
            Reply = MsgBox("TagFile " & LOCALTAG & ".raw has been tampered with. Do you want to close the program?", MsgBoxStyle.YesNo, "ABORTING THIS TAG.")
            If Reply = 6 Then ' Close the program.
                Me.Close()
            End If
            Exit Sub
        End If
        CheckSumError = False
        If TAGFILE(1) Is Nothing Then
            Exit Sub
        End If

        If TAGFILE(1) = SaveFirstFileLine Then RepeatingTag = True

        TAGLINES(1) = TAGFILE(1)
        CURRENT_LINE = TAGLINES(1)
        StripToTab()
        ' TeamNumber is the first tab field with its first 9 characters removed.
        TeamNumber = Right(BYTE0, Len(BYTE0) - 9)
        ' The case-insensitive search starts at position 20. The line is cut 8 characters past the
        ' match, keeping "Tags=" plus the 4 characters after it.
        Z = InStr(20, TAGLINES(1), "Tags=", vbTextCompare)
        If Z <> 0 Then TAGLINES(1) = Strings.Left(TAGLINES(1), Z + 8)
        BYTE8 = TAGLINES(1)  'make available. NO tab applied to it
        If UBound(Tagid_Names) > 0 Then
            For X = 1 To UBound(Tagid_Names)
                CURRENT_LINE = ""
                ' An entry matches when its first 4 characters equal the last 4 of CONDENSED. Only
                ' the first match is used.
                If Strings.Left(Tagid_Names(X), 4) = Right(CONDENSED, 4) Then
                    CURRENT_LINE = Tagid_Names(X)
                    StripToTab()
                    Exit For
                End If
            Next
            MAXnumNAMES = 2
            MAXLineLENGTH = 0
            If LineMaxLength > 0 Then
                MAXLineLENGTH = LineMaxLength
            End If
            OnlyMAXnumNAMES()
            TeamNameString = BYTE0
            If NAMESLefT = 1 Then TeamNameString &= " and 1 other."
            If NAMESLefT > 1 Then TeamNameString &= " and " & NAMESLefT & " others."
        Else
            TeamNameString = ""
        End If
        TAGLINES(2) = TeamNameString
        ThisCourse = "0"
        ' Course lines are read from index 4 up. The fields are start punch, finish punch, maximum
        ' seconds and score. An empty score counts as "0", and a tag with no matching start punch
        ' gets course "0".
        If UBound(COURSELINES) > 3 Then
            For X = 4 To UBound(COURSELINES)
                CURRENT_LINE = LTrim(COURSELINES(X))
                Strip1Tab()
                CourseNumber = BYTE0  'this is the start punchid
                Strip1Tab()  'ignore this, 'this is the finish punchid
                Strip1Tab()  'ignore this, 'this is the max seconds duration
                Strip1Tab()
                BYTE3 = BYTE0 'this is the normal course score
                If BYTE3 = "" Then BYTE3 = "0"
                If Right(CONDENSED, 4) = Strings.Left(CourseNumber, 4) Then
                    ThisCourse = BYTE3
                    Exit For
                End If
            Next
        End If
        Text8.Text = ThisCourse
        If BASICFORM Then BASIC_READER.CourseFromReadTags = ThisCourse
        ' A course of "0" is shown as blank in Text8, while BASIC_READER and the header line still
        ' receive "0".
        If Text8.Text = "0" Then Text8.Text = ""
        TAGLINES(1) = TAGLINES(1) & vbTab & "Course " & ThisCourse
        TAGLINES(3) = "Line #" & vbTab & "PunchID" & vbTab & "Value" & vbTab & " Time Punched" & vbTab & vbTab & "Split Time." & vbCrLf
        FailedPunchThisCourse = ThisCourse

        SUBMESSAGE = "ReadTags.CourseFromTagID"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

End Class
