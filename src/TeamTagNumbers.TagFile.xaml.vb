Imports System.IO

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    Private Sub Check4Changes() 'this sub is used to detect any changes made to the TagFile
        'NB it compares the array 'TAGGFILE' with the array 'ORIGTAGFILE' which was set when the file was first openned
        'It does not include any End-of-file "padding" lines
        'It does not include any ordinary blank lines (that need to be inserted before the LATEs at either team-level or runner-level
        If ERRORTRAP Then On Error Resume Next
        TagChangeError = False 'change to TRUE with ANY changes
        TeamTagNumsChanged = False  'change to TRUE with ANY CHANGES
        ' Differences(0) stays empty. Entries start at index 1.
        ReDim Differences(0) 'will be used to display any changed lines
        If TAGGFILE Is Nothing Then Exit Sub 'no file loaded
        If UBound(TAGGFILE) < 5 Or UBound(ORIGTAGFILE) < 5 Then Exit Sub 'no tags to compare
        Dim I, J, CountRecurrences As Integer
        Dim ChangedLine, CheckTag As Boolean
        'LOOK FOR MISSING OR CHANGED LINES ONLY
        Dim Testtag, DeletedTag, TagOnLine1, TagOnLine2, MessageToDisplay, TAGtoTEST As String
        For J = 4 To UBound(ORIGTAGFILE) - 1 'the last line will be "END:"

            TAGtoTEST = ORIGTAGFILE(J)
            ' The tag is characters 2 to 5 of the line, e.g. " 0123\t12" gives "0123".
            Testtag = Right(Strings.Left(TAGtoTEST, 5), 4)

            CountRecurrences = 0
            For I = 4 To UBound(TAGGFILE) - 1
                TagOnLine2 = TAGGFILE(I)
                TagOnLine1 = Right(Strings.Left(TagOnLine2, 5), 4)
                If Testtag = TagOnLine1 Then
                    CountRecurrences = CountRecurrences + 1
                    CheckTag = True
                    If CountRecurrences > 1 Then  'this is a duplicate
                        ' OriginalDupes is comma-wrapped, e.g. ",0123,0456,", so the search
                        ' matches whole tags only and 0123 never matches inside 10123.
                        If InStr(OriginalDupes, "," & Testtag & ",") = 0 Then 'this is an ERROR as it was not in the original
                            If Not SuppressErrors Then
                                MESSAGEACTIVE = True
                                MessageToDisplay = "Tag " & Testtag & " is listed more than once," & vbCrLf & "on lines " & J & " and " & I & "." 'UNWANTED DUPLICATE
                                Reply = MsgBox(MessageToDisplay & vbCrLf, vbCritical, "CORRUPTED DATA.")
                            End If
                            'ALWAYS LOG THIS ERROR
                            ReDim Preserve Differences(UBound(Differences) + 1)
                            Differences(UBound(Differences)) = "Tag " & Testtag & " is listed more than once, on lines " & J & " and " & I & "."
                        Else
                            ' A duplicate that was already in the file at load is tolerated.
                            ' Taking the count back to 1 keeps it from being reported as deleted
                            ' or as changing the tag count. CheckTag False also skips the
                            ' whole-line comparison for this occurrence.
                            CountRecurrences = CountRecurrences - 1 'NOT AN ERROR this time
                            CheckTag = False
                        End If
                    End If
                    'CHECK THE ENTIRE LINE
                    If StripTrailingTabs(ORIGTAGFILE(J)) <> StripTrailingTabs(TAGGFILE(I)) And CheckTag = True Then
                        ' A changed line is logged only when its match sits at the same or a later
                        ' index than the original line.
                        If I >= J Then
                            TeamTagNumsChanged = True
                            Dim A As String = ""
                            CURRENT_LINE = ORIGTAGFILE(J) : MakeErrorLine() : A = "Original= " & BYTE1
                            ReDim Preserve Differences(UBound(Differences) + 1) : Differences(UBound(Differences)) = A
                            CURRENT_LINE = TAGGFILE(I) : MakeErrorLine() : A = "New line= " & BYTE1
                            ReDim Preserve Differences(UBound(Differences) + 1) : Differences(UBound(Differences)) = A
                            ReDim Preserve Differences(UBound(Differences) + 1) : Differences(UBound(Differences)) = " "
                        End If
                    End If
                End If
            Next
            If CountRecurrences = 0 Then
                ReDim Preserve Differences(UBound(Differences) + 1)
                Differences(UBound(Differences)) = "Tag " & Testtag & " has been deleted." & vbCrLf
            End If
            ' Any missing or extra copy, or any difference in line count, marks the file as
            ' changed unless doing live registration.
            If CountRecurrences <> 1 Or UBound(TAGGFILE) <> UBound(ORIGTAGFILE) Then
                If LiveRegistration = False Then
                    TeamTagNumsChanged = True
                End If
            End If
        Next
        ' Added tags are searched for only when memory holds more lines than the baseline.
        If Not UBound(TAGGFILE) = UBound(ORIGTAGFILE) Then
            If LiveRegistration = False Then
                If UBound(TAGGFILE) > UBound(ORIGTAGFILE) Then
                    'CHECK THE DIFFERENCES
                    For I = 4 To UBound(TAGGFILE) - 1
                        TagOnLine2 = TAGGFILE(I)
                        TagOnLine1 = Right(Strings.Left(TagOnLine2, 5), 4)
                        CountRecurrences = 0
                        For J = 4 To UBound(ORIGTAGFILE) - 1 'the last line will be "END:"
                            Testtag = ORIGTAGFILE(J)
                            DeletedTag = Right(Strings.Left(Testtag, 5), 4)
                            If TagOnLine1 = DeletedTag Then CountRecurrences = CountRecurrences + 1
                        Next
                        If CountRecurrences = 0 Then 'added tag
                            ReDim Preserve Differences(UBound(Differences) + 1)
                            Differences(UBound(Differences)) = "Tag " & TagOnLine1 & " has been added."
                        End If
                    Next
                End If
                'NB IT IS POSSIBLE THAT THESE NUMBERS ARE THE SAME AGAIN SO THE COUNT OF TAGS IS NOT ALWAYS AN ACCURATE WAY TO CHECK FOR CHANGES
                ReDim Preserve Differences(UBound(Differences) + 1)
                Differences(UBound(Differences)) = "There are " & UBound(TAGGFILE).ToString & " lines in memory, and " & UBound(ORIGTAGFILE).ToString & " lines on file."
            End If
        End If
        SUBMESSAGE = "TeamTagNumbers.Check4Changes"
        ' Under Resume Next, later steps run after a failure, and the error is logged only here.
        ' The early Exit Sub lines skip this logging.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MakeErrorLine()
        'extract the leading fields and convert tabs to spaces so that the output is a SPACE-DELIMITED "fixed" format
        'depends on "CURRENT_LINE" being set to the INPUT line, and BYTE1 is set to the result (the short line for comparison)

        Strip1Tab() : Dim A As String = BYTE0 'LABEL 
        ' Right-justifies the course to 5 characters ("12" becomes "   12"). Score and reason are
        ' left-justified to 6 and 12, and longer values are cut.
        Strip1Tab() : Dim B As String = A & " " & Right("      " & BYTE0, 5) & " " 'COURSE
        Strip1Tab() : Dim C As String = B & " " & Strings.Left(BYTE0 & "      ", 6) 'SCORE
        Strip1Tab() : Dim D As String = C & " " & Strings.Left(BYTE0 & "            ", 12) 'REASON
        BYTE0 = Replace(CURRENT_LINE, Chr(9), " ")
        BYTE1 = D & " " & Trim(BYTE0)
    End Sub

    Private Sub LoadTagFile() 'loads the data into memory, keeping END: as the last line
        If ERRORTRAP Then On Error Resume Next
        TagFileOpened = False
        Dim TestFile As String = PARENTPATH & "\" & FileSource
        TestFile = UCase(Dir(TestFile))
        ' A missing file is an error only for files other than TagNums.txt. TagNums.txt is created
        ' instead, with a header, a blank line, START: and END:.
        If Not TestFile = UCase(FileSource) And UCase(FileSource) <> "TAGNUMS.TXT" Then
            MESSAGEACTIVE = True
            MsgBox("File " & FileSource & " not found." & vbLf & vbCr & "Can't load data.")
        Else
            If Not TestFile = "TAGNUMS.TXT" And UCase(FileSource) = "TAGNUMS.TXT" Then
                Dim OutFile As Integer = FreeFile()
                FileOpen(OutFile, PARENTPATH & "\" & "Tagnums.txt", OpenMode.Output)
                WRITE_LINE = "TagID" & Chr(9) & "TEAM" & Chr(9) & "CLASS" & Chr(9) & "COURSE"
                Print(OutFile, WRITE_LINE & vbCrLf) : Print(OutFile, vbCrLf)
                Print(OutFile, "START:" & vbCrLf) : Print(OutFile, "END:" & vbCrLf) : FileClose(OutFile)
            End If
            ReDim TAGGFILE(0)
            ReDim ORIGTAGFILE(0)
            'NOW OPEN THE TAGGFILE
            Dim InFile As Integer = FreeFile()
            FileOpen(InFile, PARENTPATH & "\" & FileSource, OpenMode.Input)
            TagFileOpened = True
            Dim LineCount As Integer = 1
            Dim WorkingLine As String
            TagEndLine = 0
            Do While Not EOF(InFile)
                WorkingLine = LineInput(InFile) 'NOTE THAT TRAILING TABS ARE NEVER IMPORTED
                Do
                    ' Collapses a run of trailing tabs to one, which the check below then removes.
                    If Right(WorkingLine, 2) = vbTab & vbTab Then
                        WorkingLine = Strings.Left(WorkingLine, Len(WorkingLine) - 1)
                    Else
                        Exit Do
                    End If
                Loop
                ' Any line containing END:, in any case and at any position, becomes the
                ' terminator. Reading stops there, so later lines are dropped.
                If InStr(1, WorkingLine, "END:", CompareMethod.Text) <> 0 Then
                    TagEndLine = LineCount
                    WorkingLine = "END:"
                ElseIf LineCount > 3 Then
                    If Not Strings.Left(WorkingLine, 1) = " " Then 'THIS IS NOT BLANK
                        If Strings.Left(WorkingLine, 1) = "A" Or Strings.Left(WorkingLine, 1) = "B" Then WorkingLine = " " & WorkingLine
                    End If
                End If
                If Right(WorkingLine, 1) = vbTab Then
                    WorkingLine = Strings.Left(WorkingLine, Len(WorkingLine) - 1)
                End If
                ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1) : TAGGFILE(UBound(TAGGFILE)) = WorkingLine
                ReDim Preserve ORIGTAGFILE(UBound(ORIGTAGFILE) + 1) : ORIGTAGFILE(UBound(ORIGTAGFILE)) = WorkingLine
                ' Case-sensitive match, so a differently cased file name skips the zero-team
                ' trimming.
                If FileSource = "TagTeams.txt" Then
                    'lines whose team number is zero keep only the tag
                    'wm250      0                  104  c
                    CURRENT_LINE = WorkingLine
                    StripToTab() : BYTE1 = BYTE0
                    StripToTab()
                    If BYTE0 = "0" Then
                        ' TAGGFILE index equals LineCount because both arrays start empty at index
                        ' 0. Only TAGGFILE is trimmed, so ORIGTAGFILE keeps the full line and the
                        ' trimmed lines later compare as changed.
                        TAGGFILE(LineCount) = BYTE1 & vbTab
                    End If
                End If
                LineCount = LineCount + 1
                If Strings.Left(WorkingLine, 4) = "END:" Then Exit Do
            Loop
            FileClose(InFile) : TagChangeError = False : TeamTagNumsChanged = False
            ' No END: line was found, so one is appended to keep END: as the last element of both
            ' arrays.
            If TagEndLine = 0 Then
                ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1) : TAGGFILE(UBound(TAGGFILE)) = "END:"
                ReDim Preserve ORIGTAGFILE(UBound(ORIGTAGFILE) + 1) : ORIGTAGFILE(UBound(ORIGTAGFILE)) = "END:"
                TagEndLine = LineCount
            End If
            ' A newly created file holds only those four lines (UBound 4), so it always triggers
            ' this message.
            If (UBound(TAGGFILE) < 5 Or UBound(ORIGTAGFILE) < 5) And LiveRegistration = False Then 'new file with no contents
                MESSAGEACTIVE = True
                Reply = MsgBox("File " & FileSource & " has been created but is empty.", vbExclamation, "NEW FILE.")
            End If
            ' Starts with a comma so that every stored tag is enclosed in commas.
            OriginalDupes = ","
            '----------------------------------------------------------------------------------------------
            'NOW LOOK FOR DUPLICATE TAG NUMBERS AND SAVE THEIR TAG NUMBER
            '----------------------------------------------------------------------------------------------
            Dim I, J, CountRecurrences, CountMultiples As Integer
            Dim ChangedLine As Boolean
            Dim Testtag, TagOnLine1, TagOnLine2 As String
            'LOOK FOR MISSING OR CHANGED LINES ONLY
            For J = 4 To UBound(ORIGTAGFILE) - 1 'the last line will be "END:"
                TagOnLine2 = ORIGTAGFILE(J)
                Testtag = Right(Strings.Left(TagOnLine2, 5), 4)
                CountRecurrences = 0
                For I = 4 To UBound(TAGGFILE) - 1
                    TagOnLine2 = TAGGFILE(I)
                    TagOnLine1 = Right(Strings.Left(TagOnLine2, 5), 4)
                    If Testtag = TagOnLine1 Then
                        CountRecurrences = CountRecurrences + 1
                        If CountRecurrences > 1 Then 'have we seen this duplicate before?
                            If Not InStr(OriginalDupes, "," & Testtag & ",") <> 0 Then
                                If Not SuppressErrors Then
                                    MESSAGEACTIVE = True
                                    Dim MessageToDisplay As String = "Tag " & Testtag & " is listed more than once," & vbCrLf & "on lines " & J & " and " & I & "." 'UNWANTED DUPLICATE
                                    Reply = MsgBox(MessageToDisplay & vbCrLf, vbCritical, "CORRUPTED DATA.")
                                End If
                                OriginalDupes = OriginalDupes & Testtag & ","
                            End If
                        End If
                        'CHECK THE WHOLE LINE
                        If StripTrailingTabs(ORIGTAGFILE(J)) <> StripTrailingTabs(TAGGFILE(I)) Then TeamTagNumsChanged = True
                    End If
                Next
            Next
            '----------------------------------------------------------------------------------------------
            'SET UP THE SCROLL BAR FOR THE TAGNUMS FILE
            '----------------------------------------------------------------------------------------------
            If UCase(FileSource) = "TAGNUMS.TXT" Then
                ' Minimum 4 is the first tag line. With TagEndLine 6 the start index is 5, and
                ' otherwise it is 8.
                VScroll1.Maximum = TagEndLine
                VScroll1.Minimum = 4
                VScroll1.LargeChange = 9
                VScroll1.SmallChange = 1
                If TagEndLine < 9 Then
                    IndexInFile = TagEndLine - 1
                Else
                    IndexInFile = 8
                End If
                ' Reads the value back so IndexInFile holds what the scroll bar accepted.
                VScroll1.Value = IndexInFile : IndexInFile = VScroll1.Value
            End If
            ShowSave() 'values on display form
            SUBMESSAGE = "TeamTagNumbers.LoadTagFile" : If Err.Number <> 0 Then ADDtoLOG()
        End If '-------------------------------------------------------------------------------------------
    End Sub 'loads the data with END: as the last line

    Private Sub WriteTagFile()
        If ERRORTRAP Then On Error Resume Next
        Dim InLine As String
        Dim I, OutFile As Integer
        OutFile = FreeFile()
        TAGGFILE(1) = "TagID" & vbTab & "TEAM" & vbTab & "CLASS" & vbTab & "COURSE"
        TAGGFILE(2) = "" : TAGGFILE(3) = "START:"
        ' Always writes TagNums.txt, whatever FileSource was loaded.
        FileOpen(OutFile, PARENTPATH & "\TagNums.txt", OpenMode.Output)
        ' Trailing spaces and tabs are removed in TAGGFILE itself as well as in the output.
        For I = 1 To UBound(TAGGFILE) 'STRIP TRAILING SPACES AND TABS
            InLine = TAGGFILE(I)
            Do
                If Len(InLine) < 1 Then
                    TAGGFILE(I) = InLine : Exit Do
                Else
                    If Right(InLine, 1) = " " Or Right(InLine, 1) = vbTab Then
                        InLine = Strings.Left(InLine, Len(InLine) - 1)
                    Else
                        TAGGFILE(I) = InLine : Exit Do
                    End If
                End If
            Loop
        Next
        For I = 1 To UBound(TAGGFILE)
            InLine = TAGGFILE(I)
            ' END: counts only within the first six characters here, unlike the load, which
            ' accepts it anywhere in the line.
            If InStr(Strings.Left(InLine, 6), "END:", CompareMethod.Text) <> 0 Then
                InLine = "END:" 'LAST LINE IN FILE
            End If
            Print(OutFile, InLine & vbCrLf)
        Next
        FileClose(OutFile) : PermFile = False
        Label3.Content = " TagNums.txt     SAVED." : ShowFlash() : ShowSave()
        SUBMESSAGE = "TeamTagNumbers.WriteTagFile" : If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub SavePermanent()
        'this "merges the TEMPORARY tagnums.txt data (from "TAGGFILE" in memory) with the PERMANENT Tags listed in the separate "PERMANENT" file (and in "PermTagList") 
        If ERRORTRAP Then On Error Resume Next
        UpdateLine()
        'STEP 1:    need to make sure that TagNums is correctly formatted and checked for duplicates
        IndexInFile = VScroll1.Value
        ShowTagFile() : Check4Changes() 'this checks TAGGFILE against ORIGTAGFILE (the contents at Openning)
        Dim I, J, A, B As Integer
        Dim ChangedLine As Boolean
        If Not TagChangeError Then
            ' Makes the current lines the new baseline, so later Check4Changes calls compare
            ' against this state, not the file as it was first opened.
            ReDim Preserve ORIGTAGFILE(UBound(TAGGFILE))
            For I = 1 To UBound(ORIGTAGFILE)
                ORIGTAGFILE(I) = TAGGFILE(I)
            Next
        End If
        'DROP A ZERO TEAM NUMBER
        For I = 4 To UBound(TAGGFILE) - 1 'the last line will be "END:"
            CURRENT_LINE = TAGGFILE(I) : StripToTab() : BYTE1 = BYTE0 : StripToTab()
            If BYTE0 = "0" Then TAGGFILE(I) = BYTE1 & vbTab
        Next
        ' Row 0 is the column header for the warning list.
        ReadPermanentList() : ReDim PermTagErrors(0) : PermTagErrors(0) = "Existing Label" & vbTab & "New Label"
        Dim NameInPermFile, CheckLine, CheckName, TagPart As String
        B = UBound(PermTagList) - 1
        For I = 4 To UBound(TAGGFILE) - 1  'the last line will be "END:"
            TagPart = Strings.Left(TAGGFILE(I), 5) 'the temporary Taga file
            For J = 4 To UBound(PermTagList) - 1  'the last line will be "END:"
                ' Only a permanent line that begins with the same first five characters counts as
                ' a match.
                B = InStr(1, PermTagList(J), TagPart)
                If B = 1 And Trim(TagPart) <> "" Then  'FOUND IT
                    CheckLine = TAGGFILE(I) : CheckLine = StripTrailingTabs(CheckLine)
                    CheckName = ""
                    ' The label is everything after the first six characters. A shorter line is
                    ' treated as having no label.
                    If Len(CheckLine) >= 6 Then CheckName = Right(CheckLine, Len(CheckLine) - 6)
                    NameInPermFile = PermTagList(J)
                    Dim NameInPermFileA As String = ""
                    If Len(NameInPermFile) >= 6 Then NameInPermFileA = Right(NameInPermFile, Len(NameInPermFile) - 6)
                    CheckName = ExtractNumber(CheckName) : NameInPermFileA = ExtractNumber(NameInPermFileA)
                    ' In a single-line If every statement after Then is conditional, so the line
                    ' is rebuilt with the permanent label only when the tag had no label of its
                    ' own.
                    If CheckName = "" Then CheckName = NameInPermFileA : TAGGFILE(I) = CheckLine + vbTab + CheckName
                    If Not CheckName = NameInPermFileA Then
                        'This is the location where we can store alterations made to names "PER PERMANENT LABEL" after the Permanent file was created
                        ReDim Preserve PermTagErrors(UBound(PermTagErrors) + 1)
                        ' Stores the permanent line and the new line for the warning list.
                        PermTagErrors(UBound(PermTagErrors)) = NameInPermFile & vbTab & CheckLine
                    End If
                End If
            Next
        Next
        'PermTagErrors NOW holds any problems (if any)
        Dim Message1, Message2 As String
        Message1 = ""
        If UBound(PermTagErrors) > 0 Then
            A = UBound(PermTagErrors)
            ' Starts at 0 so the header row is printed above the entries.
            For B = 0 To A
                Message1 = Message1 & PermTagErrors(B) & vbCrLf
            Next
        End If
        Message2 = "Do you want to continue?" & vbCrLf
        ' With more than 2, the message advises not continuing because each change needs a tag
        ' re-labelled by hand.
        If A > 2 Then
            Message2 = "These all require manual Tag re-labelling." & vbCrLf & "Recommended that you do not continue." & vbCrLf & vbCrLf & Message2
        End If
        Message1 = Str(A) & " Permanent Label changes." & vbCrLf & Message2 & vbCrLf & Message1
        ' A keeps its initial zero when no mismatch was recorded, so no warning is shown then.
        If A > 0 Then  'warn the user
            MESSAGEACTIVE = True
            Reply = MsgBox(Message1, vbYesNo, "CAUTION- Permanent File Over-write.")
            ' Choosing No skips the permanent write, but the ORIGTAGFILE baseline copy and the
            ' zero-team trimming above have already changed the data in memory.
            If Reply = vbNo Then Exit Sub
        End If
        WritePermanentFile() 'writes the file PermTagList and gens file PERMANENT.txt
        TeamTagNumsChanged = False : ShowSave()
        SUBMESSAGE = "TeamTagNumbers.SavePermanent" : If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
