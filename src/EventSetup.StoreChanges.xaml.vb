' Loads the Punch_Options.txt settings into the event setup window, and later compares the
' window's current settings and course lines against what was loaded. It also checks the order of
' courses added to the List2 chain. LoadOptions4Punch fills the controls and records each raw file
' line in PUNCHORIGINAL. CheckForStoreChanges rebuilds the same line formats from the controls,
' compares them slot by slot, and diffs CourseInfo against CourseInfoOld, collecting messages in
' DISPLAYLINES that MnuReview_Click shows in a Display window. AddToList2 rejects a course whose
' times clash with the last listed course, then CheckChainStartFinish shows the chain's first
' start and last finish, with all procedures passing values through shared fields such as
' CURRENT_LINE and BYTE0.
Option Explicit On
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Threading

Partial Public Class EventSetup
    Inherits System.Windows.Window

    Private Sub CheckForStoreChanges()

        '***********************************************************************************************************************************************
        'This procedure checks the punchnums file for changes since it was loaded
        '***********************************************************************************************************************************************

        If ERRORTRAP Then On Error Resume Next
        ' Starts an empty report; MnuReview_Click treats an upper bound still at 0 as nothing to
        ' report.
        ReDim DISPLAYLINES(0)
        Command1.Visibility = Windows.Visibility.Visible
        Information.Visibility = Windows.Visibility.Hidden
        TagOptionsChanged = False

        Dim J As Integer

        Dim UpperNew As Integer = UBound(CourseInfo)
        Dim UpperOld As Integer = UBound(CourseInfoOld)

        'Check the shared option items
        WRITE_LINE = RefTimeLabel.Content.ToString
        RefTimeChanged = False
        If WRITE_LINE = "" Then
        Else
            ' The label text is compared without its first character against the raw first line of
            ' the file.
            If PUNCHORIGINAL(1) <> Right(WRITE_LINE, Len(WRITE_LINE) - 1) Then
                RefTimeChanged = True
            Else
                RefTimeChanged = False
            End If
        End If
        Message = ""
        CURRENT_LINE = CourseInfo(UBound(CourseInfo))
        ' A different number of course lines alone marks the options as changed, before any line
        ' is compared.
        If UBound(CourseInfoOld) <> UBound(CourseInfo) Then TagOptionsChanged = True

        ' PUNCHORIGINAL keeps its reset upper bound of 1 when no complete options file was loaded,
        ' so only the reference-time message is set and nothing else is compared; a fully read
        ' file leaves an upper bound of 21.
        If UBound(PUNCHORIGINAL) < 10 Then
            'ReSet the Reference Time
            If IsDate(RefTimeLabel.Content) Then
                Message = " REFERENCE TIME SET."
                TIMESHIFT = 0
            Else
                Message = " NO REFERENCE TIME."
            End If
            Exit Sub
        End If
        'Test to see if the Reference time has changed
        WRITE_LINE = RefTimeLabel.Content.ToString
        If WRITE_LINE <> "" AndAlso PUNCHORIGINAL(1) <> Right(WRITE_LINE, Len(WRITE_LINE) - 1) Then
            TagOptionsChanged = True
            Message = " REFERENCE TIME changed."
            CURRENT_LINE = Message
            ADD_DISPLAYLINES()
        End If

        ' Clock margin
        WRITE_LINE = CStr(CLOCKMARGIN / 16) & " = Acceptable Clock tolerance in Seconds."
        ' Rebuilds the second file line in its stored form; CLOCKMARGIN is held in sixteenths of a
        ' second, so 32 gives "2 = Acceptable Clock tolerance in Seconds."
        If PUNCHORIGINAL(2) <> WRITE_LINE Then
            TagOptionsChanged = True
            Message = " CLOCK TOLERANCE changed."
            CURRENT_LINE = Message
            ADD_DISPLAYLINES()
        End If

        'Battery margin
        CURRENT_LINE = PUNCHORIGINAL(3)
        ' Re-parses the stored third line so BYTE0 holds the battery value from the file, to
        ' compare with the current BATTERYMARGIN.
        GetDelimitedText()
        If BATTERYMARGIN <> BYTE0 Then
            TagOptionsChanged = True
            Message = " BATTERY LIMIT changed."
            CURRENT_LINE = Message
            ADD_DISPLAYLINES()
        End If

        'Options
        If Check2.IsChecked Then
            WRITE_LINE = "1"
        Else
            WRITE_LINE = "0"
        End If
        If Check13.IsChecked Then
            WRITE_LINE = WRITE_LINE & "1"
        Else
            WRITE_LINE = WRITE_LINE & "0"
        End If
        If Check4.IsChecked Then
            WRITE_LINE = WRITE_LINE & "1"
        Else
            WRITE_LINE = WRITE_LINE & "0"
        End If
        WRITE_LINE &= vbTab & "FLASH options"
        If PUNCHORIGINAL(4) <> WRITE_LINE Then
            TagOptionsChanged = True
            Message = " FLASHING options changed."
            CURRENT_LINE = Message
            ADD_DISPLAYLINES()
        End If

        For I = 0 To UBound(PUNCHORIGINAL) - 6
            WRITE_LINE = "Course " & Right(Dec2Hex(I.ToString), 1) & " =" & Text8(I).Text
            If PUNCHORIGINAL(I + 5) <> WRITE_LINE Then
                TagOptionsChanged = True
                Message = " RESTRICTIONS changed."
                CURRENT_LINE = Message
                ADD_DISPLAYLINES()
            End If
        Next

        'Check the list of Course info
        'Test for deleted items first. Take each line from the older list of courses.
        'If it does not appear in the new list they much have deleted it
        For I = 1 To UpperOld
            CURRENT_LINE = CourseInfoOld(I)
            ' The two calls advance through CURRENT_LINE so BYTE0 holds the course key; it is
            ' copied to BYTE2 because the inner search reuses BYTE0.
            GetTabDelimitedText()
            GetTabDelimitedText()
            BYTE2 = BYTE0
            Dim found As Boolean = False
            ' The search carries on after a match; found needs only one hit.
            For J = 1 To UpperNew
                CURRENT_LINE = CourseInfo(J)
                GetTabDelimitedText()
                GetTabDelimitedText()
                If BYTE0 = BYTE2 Then
                    found = True
                End If
            Next J
            If found Then

            Else
                ' An old key with no match in CourseInfo is reported as deleted.
                CURRENT_LINE = "Course " & BYTE2 & " Deleted."
                ADD_DISPLAYLINES()
                TagOptionsChanged = True
            End If
        Next I

        ' Now test for additions or changes.
        CURRENT_LINE = " "
        ' A blank line separates deletions from additions and changes in the report.
        ADD_DISPLAYLINES()
        For I = 1 To UpperNew
            CURRENT_LINE = CourseInfo(I)
            ' BYTE8 keeps the whole new line and BYTE9 the whole old line under test; the Exit For
            ' at the first match leaves BYTE9 on the matching old line.
            BYTE8 = CURRENT_LINE
            GetTabDelimitedText()
            GetTabDelimitedText()
            BYTE2 = BYTE0
            Dim found As Boolean = False
            For J = 1 To UpperOld
                CURRENT_LINE = CourseInfoOld(J)
                BYTE9 = CURRENT_LINE
                GetTabDelimitedText()
                GetTabDelimitedText()
                If BYTE0 = BYTE2 Then
                    found = True
                    Exit For
                End If
            Next J
            If found Then
                ' Despite their names, Lastnew comes from the old line (BYTE9) and Lastold from
                ' the new line (BYTE8), which is why "Original=" prints Lastnew and "New line="
                ' prints Lastold; both pass through StripTrailingTabs and Trim before comparing.
                Dim Lastnew As String = Trim(StripTrailingTabs(BYTE9))
                Dim Lastold As String = Trim(StripTrailingTabs(BYTE8))
                If Lastnew <> Lastold Then
                    CURRENT_LINE = " CHANGES made to  " & BYTE2 & ".  "
                    ADD_DISPLAYLINES()
                    LINEWITHTABS = Lastnew
                    ' Space_the_Tabs reads LINEWITHTABS and its result is read from TABSPACEDLINE,
                    ' so the field is set before each call and read straight after.
                    Space_the_Tabs()
                    CURRENT_LINE = "Original= " & TABSPACEDLINE
                    ADD_DISPLAYLINES()
                    LINEWITHTABS = Lastold
                    Space_the_Tabs()
                    CURRENT_LINE = "New line= " & TABSPACEDLINE
                    ADD_DISPLAYLINES()
                    CURRENT_LINE = ""
                    ADD_DISPLAYLINES()
                    TagOptionsChanged = True
                    Message = " COURSE DATA changed."
                End If
            Else
                ' A new key with no old match is reported as added.
                CURRENT_LINE = "Course " & BYTE2 & " Added."
                ADD_DISPLAYLINES()
                TagOptionsChanged = True
            End If

        Next I


        ' Command1 and the review menu stay visible only when something differs.
        If TagOptionsChanged Or RefTimeChanged Then
            Command1.Visibility = Windows.Visibility.Visible
            Information.Visibility = Windows.Visibility.Hidden
            MnuReview.Visibility = Windows.Visibility.Visible
        Else
            Command1.Visibility = Windows.Visibility.Hidden
            MnuReview.Visibility = Windows.Visibility.Hidden
        End If

        ' Command15 is hidden for "New" whether or not changes were found.
        If Text4.Text = "New" Then
            Command15.Visibility = Windows.Visibility.Hidden
        End If


        ' Under On Error Resume Next a failing statement is skipped; this name goes to ADDtoLOG
        ' when Err.Number is non-zero.
        SUBMESSAGE = "EventSetup.CheckForStoreChanges"
        If Err.Number Then ADDtoLOG()


    End Sub
    Private Sub MnuReview_Click() Handles MnuReview.Click
        ' Reruns the full comparison so the report reflects the current controls; this also resets
        ' button visibility.
        CheckForStoreChanges()

        If UBound(DISPLAYLINES) = 0 Then Exit Sub
        ' The Display window is created once; LineCount is set only then, while later clicks just
        ' update the title and call Form_Resizing on the existing window.
        If DISPLAYOBJECT Is Nothing Then
            DISPLAYOBJECT = New Display
            DISPLAYOBJECT.LineCount = UBound(DISPLAYLINES)
            DISPLAYOBJECT.show()
        End If
        DISPLAYOBJECT.Title = "PunchNums File changes."
        DISPLAYOBJECT.Form_Resizing()
    End Sub

    Private Sub LoadOptions4Punch()

        '***********************************************************************************************************************************************
        'This procedure searches for "Punch_Options.txt" & loads options
        '***********************************************************************************************************************************************
        If ERRORTRAP Then On Error Resume Next

        'Set Defaults:
        CLOCKMARGIN = 16
        ' Defaults kept when the file is absent; CLOCKMARGIN is in sixteenths of a second, so 16
        ' is one second.
        BATTERYMARGIN = "1.20"

        '******************************************************************************************************************************
        'Now look for the OPTIONS file.
        '******************************************************************************************************************************

        OUTPUT_LINE = Dir(PARENTPATH & "\Punch_Options.txt", FileAttribute.Normal)
        FILEOPENED = False

        Dim RefTime As String
        Dim TimePosition As Integer
        Dim FlagValue As Integer
        Dim WorkDate As String

        ' The default reference time is now with its seconds replaced by "00": text up to the last
        ' colon is kept, two characters skipped and any suffix kept, so "14:37:52" becomes
        ' "14:37:00" and "2:37:52 PM" becomes "2:37:00 PM".
        RefTime = Now.ToString
        TimePosition = InStrRev(RefTime, ":")
        If TimePosition Then
            BYTE8 = Strings.Left(RefTime, TimePosition)
            BYTE9 = Right(RefTime, Len(RefTime) - TimePosition - 2)
            RefTime = BYTE8 & "00" & BYTE9
        End If
        WINDOWPICKER = CDate(RefTime)

        ' Slot 0 is unused; each file line goes into the last slot and the array then grows by
        ' one, leaving the empty end slot that CheckForStoreChanges counts on.
        ReDim PUNCHORIGINAL(1)
        PUNCHORIGINAL(1) = ""

        'Read the options file if found
        If UCase(OUTPUT_LINE) = "PUNCH_OPTIONS.TXT" Then
            Dim FILE1 As Integer = FreeFile()
            FileOpen(FILE1, PARENTPATH & "\Punch_Options.txt", OpenMode.Input)

            ' An empty file goes to CLOSEANDRESET, which deletes it.
            If EOF(FILE1) Then GoTo CLOSEANDRESET
            FILEOPENED = True

            CURRENT_LINE = LineInput(FILE1)
            PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
            ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
            'The first line contains the old "Registration mode" flag. If the text is a date it is the Reference time
            If CURRENT_LINE <> "" Then
                ' The raw line is already saved; a trailing period sends only the working copy
                ' through NZtoAussie before the date test, and a valid date replaces the default
                ' reference time.
                If Right(CURRENT_LINE, 1) = "." Then
                    CURRENT_LINE = NZtoAussie(CURRENT_LINE)
                End If
                If IsDate(CURRENT_LINE) Then WINDOWPICKER = CDate(CURRENT_LINE)
            End If


            If EOF(FILE1) Then GoTo CLOSEANDRESET

            CURRENT_LINE = LineInput(FILE1)
            PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
            ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
            'The second line contains a number corresponding to the clock accuracy check
            GetDelimitedText()
            ' The file holds seconds and CLOCKMARGIN sixteenths, so "2" gives 32; Val returns 0
            ' for non-numeric text.
            CLOCKMARGIN = 16 * Val(BYTE0)

            If EOF(FILE1) Then GoTo CLOSEANDRESET

            CURRENT_LINE = LineInput(FILE1)
            PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
            ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
            'The third line contains a number corresponding to the batterylife min  
            CURRENT_LINE = LTrim(CURRENT_LINE)
            GetDelimitedText()
            BATTERYMARGIN = BYTE0

            If EOF(FILE1) Then GoTo CLOSEANDRESET

            CURRENT_LINE = LineInput(FILE1)
            WorkDate = CURRENT_LINE
            'This line should contain the flash options. Due to earlier version, this line (if it exists) may be the Costs line
            If Strings.Left(WorkDate, 6) = "Course" Then CURRENT_LINE = "110" & vbTab & "FLASH options"
            PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
            ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)

            ' Each of the first three characters is a flag set only when it reads 1; "110" ticks
            ' Check2 and Check13 and clears Check4.
            FlagValue = Val(Strings.Left(CURRENT_LINE, 1))
            If FlagValue = 1 Then
                Check2.IsChecked = True
            Else
                Check2.IsChecked = False
            End If
            FlagValue = Val(Right(Strings.Left(CURRENT_LINE, 2), 1))
            If FlagValue = 1 Then
                Check13.IsChecked = True
            Else
                Check13.IsChecked = False
            End If
            FlagValue = Val(Right(Strings.Left(CURRENT_LINE, 3), 1))
            If FlagValue = 1 Then
                Check4.IsChecked = True
            Else
                Check4.IsChecked = False
            End If

            If Strings.Left(WorkDate, 6) = "Course" Then
                'The course line has already been read - so do not read the next line.
                CURRENT_LINE = WorkDate
            Else
                If EOF(FILE1) Then GoTo CLOSEANDRESET
                CURRENT_LINE = LineInput(FILE1)
                WorkDate = CURRENT_LINE
            End If
            PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = WorkDate
            ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
            ' The text after the first "=" found from position 2 goes to the box; "Course 0 =abc"
            ' has "=" at 10 and yields "abc", and a line without "=" is copied whole.
            TimePosition = InStr(2, WorkDate, "=", CompareMethod.Text)
            RefTime = Right(WorkDate, Len(WorkDate) - TimePosition)
            Text8(0).Text = RefTime
            ' Fifteen more course lines fill Text8(1) to Text8(15); running out early sends the
            ' file to CLOSEANDRESET, so a kept file has at least 20 lines, or 19 in the older
            ' layout.
            For I = 1 To 15
                If EOF(FILE1) Then GoTo CLOSEANDRESET
                CURRENT_LINE = LineInput(FILE1)
                PUNCHORIGINAL(UBound(PUNCHORIGINAL)) = CURRENT_LINE
                ReDim Preserve PUNCHORIGINAL(UBound(PUNCHORIGINAL) + 1)
                TimePosition = InStr(2, CURRENT_LINE, "=", CompareMethod.Text)
                RefTime = Right(CURRENT_LINE, Len(CURRENT_LINE) - TimePosition)
                Text8(I).Text = RefTime
            Next

            If Not EOF(FILE1) Then

                CURRENT_LINE = LineInput(FILE1)
                ' An optional last line sets TIMESHIFT; when "Timeshift=" appears, 10 characters
                ' are cut from the front, so "Timeshift=30" gives 30, and a bare number is read
                ' directly.
                If InStr(1, CURRENT_LINE, "Timeshift=", CompareMethod.Text) Then
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 10)
                End If
                TIMESHIFT = Val(CURRENT_LINE)
            End If
            FileClose(FILE1)
            GoTo OPTIONSLOADED

CLOSEANDRESET:
            ' Reached on an incomplete file: it is closed, its attributes set to Normal so
            ' read-only does not block deletion, deleted, and PUNCHORIGINAL reset so
            ' CheckForStoreChanges takes its short path; values already applied from earlier lines
            ' stay in effect.
            FileClose(FILE1)
            FILEOPENED = False
            IO.File.SetAttributes(PARENTPATH & "\Punch_Options.txt", IO.FileAttributes.Normal)
            DeleteFile(PARENTPATH & "\Punch_Options.txt")
            Dir(PARENTPATH & "\", FileAttribute.Directory)
            ReDim PUNCHORIGINAL(1)
            PUNCHORIGINAL(1) = ""

        End If

OPTIONSLOADED:
        ' Shows the tolerance in seconds, e.g. 32 becomes "2 Secs".
        Text6.Text = CStr(CLOCKMARGIN / 16) & " Secs"
        Text17.Text = BATTERYMARGIN

        SUBMESSAGE = "EventSetup.LoadOptions4Punch"
        If Err.Number Then ADDtoLOG()

    End Sub
    Private Sub AddToList2()
        '***********************************************************************************************************************************************
        'This procedure checks the course sequence.
        'IF ok the course is added to the list.
        '***********************************************************************************************************************************************

        SUBMESSAGE = "AddToList2"
        SUBMESSAGE &= List2.Items.Count.ToString & ". "
        If ERRORTRAP Then On Error Resume Next

        Dim I As Integer
        Dim NewStartCourse As Date = Now
        Dim StartCourse As Date = Now
        ' The course to add comes from BYTE0, so the caller sets it first.
        Dim Txt As String = BYTE0
        Dim found As String = ""

        ' A course already listed ends the procedure without adding, checking the chain or
        ' logging; after the loop found holds the last item, the course the new one would follow,
        ' or "" for an empty list.
        For I = 0 To List2.Items.Count - 1
            found = List2.Items(I).ToString
            If found = Txt Then
                Txt = ""
                Exit Sub
            End If
        Next

        If Txt <> "" And found <> "" Then
            Dim FinishTotal As Date
            Dim totaltime As Long

            ' For the last listed course, four Strip1Tab calls reach the field the messages treat
            ' as its finish; for the new course the third field is StartCourse and the fourth
            ' FinishTotal; a course not found keeps Now.
            For I = 1 To UBound(CourseInfo)
                CURRENT_LINE = CourseInfo(I)
                Strip1Tab()
                Strip1Tab()
                If found = BYTE0 Then
                    Strip1Tab()
                    Strip1Tab()
                    NewStartCourse = CDate(BYTE0)
                ElseIf Txt = BYTE0 Then
                    Strip1Tab()
                    StartCourse = CDate(BYTE0)
                    Strip1Tab()
                    FinishTotal = CDate(BYTE0)
                End If
            Next

            ' Seconds from the last course's finish to the new course's start, or its finish in
            ' Total mode; finish 10:00:00 and start 10:05:00 give 300, rejected when
            ' ComboCourseGap exceeds 300.
            totaltime = DateDiff("s", NewStartCourse, StartCourse)

            ' Text4 beginning "TOTAL" in any letter case selects Total mode.
            If UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Then totaltime = DateDiff("s", NewStartCourse, FinishTotal)

            SUBMESSAGE &= " " & totaltime.ToString & ", " & ComboCourseGap.ToString
            If totaltime < ComboCourseGap Then
                If UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Course " & Txt & " ends before Course " & found & " finishes." & vbNewLine & "You can not add it to the Total list after Course " & found & ".", MsgBoxStyle.Exclamation, "Course Sequence error.")
                Else
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Course " & Txt & " starts before Course " & found & " finishes." & vbNewLine & "You can not add it to the Combination list after Course " & found & ".", MsgBoxStyle.Exclamation, "Course Sequence error.")
                End If
                ' Clearing Txt is what stops the add below.
                Txt = ""
            End If
        End If


        If Txt <> "" Then List2.Items.Add(Txt)
        ' CheckChainStartFinish overwrites SUBMESSAGE, so it is parked in BYTE5 and restored for
        ' this procedure's error log.
        BYTE5 = SUBMESSAGE
        CheckChainStartFinish()
        SUBMESSAGE = BYTE5

        If Err.Number Then ADDtoLOG()

    End Sub
    Private Sub CheckChainStartFinish()

        If ERRORTRAP Then On Error Resume Next
        BYTE9 = ""
        BYTEA = ""
        Dim ThisCourse As String
        Dim I As Integer
        Dim J As Integer

        ' Only the first and last items are looked up; the first sets BYTE9 from its third field
        ' and BYTEA from its fourth, and the last, when there are at least two, replaces BYTEA, so
        ' a one-course list shows that course's own start and finish.
        For I = 0 To List2.Items.Count - 1
            ThisCourse = List2.Items(I).ToString
            If I = 0 Then  ' The first code in the list
                ' The loops do not stop at a match, so if a key appears twice in CourseInfo the
                ' later line wins.
                For J = 1 To UBound(CourseInfo)
                    CURRENT_LINE = CourseInfo(J)
                    Strip1Tab()
                    Strip1Tab()
                    If ThisCourse = BYTE0 Then
                        Strip1Tab()
                        BYTE9 = BYTE0
                        Strip1Tab()
                        BYTEA = BYTE0
                    End If
                Next

            ElseIf I = List2.Items.Count - 1 Then
                For J = 1 To UBound(CourseInfo)
                    CURRENT_LINE = CourseInfo(J)
                    Strip1Tab()
                    Strip1Tab()
                    If ThisCourse = BYTE0 Then
                        Strip1Tab()
                        Strip1Tab()
                        BYTEA = BYTE0
                    End If
                Next
            End If
        Next


        Label16.Content = BYTE9
        Label17.Content = BYTEA
        ' Frame2Color runs only when both labels parse as dates, so an empty list leaves both
        ' blank and skips it.
        If IsDate(Label17.Content) And IsDate(Label16.Content) Then Frame2Color()

        SUBMESSAGE = "EventSetup.CheckChainStartFinish"
        If Err.Number Then ADDtoLOG()

    End Sub

End Class
