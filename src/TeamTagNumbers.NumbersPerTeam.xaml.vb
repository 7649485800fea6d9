' Loads and saves the settings behind the team-tag window, and assigns read tags to teams.
' FindNumbersPerTeam reads up to six lines of NamesOptions.txt under PARENTPATH into shared
' globals that point to the names spreadsheet and its columns. LoadPrinterChoices,
' LoadTagReaderOptions and SaveTagReaderOptions share one tab-separated line in
' TagNumPrinter_Options.txt and move values between the My* working settings and the Form* copies.
' FitNamesToTeam rewrites the TAGGFILE line at IndexInFile with the team typed in Text6 and that
' team's category, course and names, checking the team's tag count against its names and the
' chosen tagging menu. The routines pass data through shared globals and report errors under a
' SUBMESSAGE label when ERRORTRAP lets them continue past failures.
Imports System.Windows

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    Private [to] As Boolean

    Private Sub FindNumbersPerTeam()
        'This is to find the relevant fields to capture Tags for.
        If ERRORTRAP = True Then On Error Resume Next
        ' These are the defaults for any line the options file lacks. A short file leaves the
        ' remaining BYTE values as set here.
        BYTE1 = " 0"
        BYTE2 = " 1"
        BYTE3 = " 2"
        BYTE4 = ""
        BYTE5 = ""
        BYTE6 = ""
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\NamesOptions.txt") = True Then
            FILEOPENED = True
        End If
        If FILEOPENED = True Then
            FileOpen(READFILENUMBER, PARENTPATH & "\NamesOptions.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        End If
        KILLNOFILEMESSAGE = False
        If FILEOPENED = False Then
            NamesIncluded = False
            GoTo EndRoutine
        End If
        ' Reads at most six lines. The EOF guards stop a shorter file from raising an error and
        ' keep the defaults above.
        If Not EOF(READFILENUMBER) Then BYTE1 = LineInput(READFILENUMBER)
        If Not EOF(READFILENUMBER) Then BYTE2 = LineInput(READFILENUMBER)
        If Not EOF(READFILENUMBER) Then BYTE3 = LineInput(READFILENUMBER)
        If Not EOF(READFILENUMBER) Then BYTE4 = LineInput(READFILENUMBER)
        If Not EOF(READFILENUMBER) Then BYTE5 = LineInput(READFILENUMBER)
        If Not EOF(READFILENUMBER) Then BYTE6 = LineInput(READFILENUMBER)
        FileClose(READFILENUMBER)
        ' Rebases the stored names file onto the current PARENTPATH. For example, with BYTE5
        ' "C:\Old\TeamData\teams.csv", N is 7, the tail "\TeamData\teams.csv" is kept and
        ' PARENTPATH is put in front of it.
        BYTEF = BYTE5
        N = InStr(1, BYTEF, "\TeamData\", CompareMethod.Text)
        If N > 0 Then
            BYTEF = Right(BYTEF, Len(BYTEF) - N + 1)
            BYTE5 = PARENTPATH & BYTEF
        End If
        ' Val reads leading digits, so the defaults " 1" and " 2" give columns 1 and 2, and a
        ' non-numeric line gives 0.
        NumberColumn = Val(BYTE2)
        NameColumn = Val(BYTE3)
        ' ShortName becomes the file name relative to PARENTPATH\TeamData\. With Position 1, the
        ' Right call keeps everything after that prefix, and a path outside that folder gives an
        ' empty ShortName.
        ShortName = PARENTPATH & "\TeamData\"
        Dim Position As Integer = InStr(1, BYTE5, ShortName, CompareMethod.Text)
        If Position <> 0 Then
            ShortName = Right(BYTE5, Len(BYTE5) - Len(ShortName) - Position + 1)
        Else
            ShortName = ""
        End If
        NamesIncluded = True
        NAMESFILE = BYTE5
        CatColumn = ""
        CourseColumn = ""
        ' The sixth line carries two comma-separated values, each read from BYTE0 after
        ' StripToComma. The first loses its first 10 characters to give CatColumn and the second
        ' its first 13 to give CourseColumn. "FALSE" anywhere from position 10 of the rest turns
        ' NamesIncluded off.
        If Not BYTE6 = "" Then
            CURRENT_LINE = BYTE6
            StripToComma()
            If Len(BYTE0) > 10 Then CatColumn = Right(BYTE0, Len(BYTE0) - 10)
            StripToComma()
            If Len(BYTE0) > 13 Then CourseColumn = Right(BYTE0, Len(BYTE0) - 13)
            If InStr(10, CURRENT_LINE, "FALSE", CompareMethod.Text) <> 0 Then NamesIncluded = False
        End If
' Reached directly when the options file is missing. Any error left over from resumed steps is
' logged under this routine's name.
EndRoutine:
        SUBMESSAGE = "TeamTagNumbers.FindNumbersPerTeam"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    Public Sub MnuOpenNames_Process()
    End Sub
    ''' <summary>
    ''' Loads printer settings into both the My* working values and the Form* copies. A missing file
    ''' gives A4, Portrait, 40 lines, Lucida Console at size 10 and a 100-character line limit.
    ''' </summary>
    Public Sub LoadPrinterChoices()
        If ERRORTRAP = True Then On Error Resume Next
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagNumPrinter_Options.txt") = True Then
            FILEOPENED = True
        End If
        If FILEOPENED = True Then
            FileOpen(READFILENUMBER, PARENTPATH & "\TagNumPrinter_Options.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        End If
        KILLNOFILEMESSAGE = False
        If FILEOPENED = False Then
            MyPaperSize = "A4"
            MyOrientation = "Portrait"
            LinesPerPage = "40"
            MyDefaultFont = "Lucida Console"
            LocalFontSize = "10"
            LineMaxLength = 100
        Else
            ' Only the first line is read. After each TabDelimitedText call, STRIPPEDSTRING is
            ' taken as the next field, in the same order that SaveTagReaderOptions writes them.
            CURRENT_LINE = LineInput(READFILENUMBER)
            Call TabDelimitedText()
            MyPaperSize = STRIPPEDSTRING
            Call TabDelimitedText()
            MyOrientation = STRIPPEDSTRING
            Call TabDelimitedText()
            LinesPerPage = STRIPPEDSTRING
            Call TabDelimitedText()
            MyDefaultFont = STRIPPEDSTRING
            Call TabDelimitedText()
            LocalFontSize = STRIPPEDSTRING
            Call TabDelimitedText()
            ' An empty sixth field keeps the current LineMaxLength rather than setting it to 0.
            If Not STRIPPEDSTRING = "" Then LineMaxLength = Val(STRIPPEDSTRING)
        End If
        FileClose(READFILENUMBER)
        FormOrientation = MyOrientation
        FormPaperSize = MyPaperSize
        FormLinesPerPage = LinesPerPage
        FormDefaultFont = MyDefaultFont
        FormFontSize = LocalFontSize
        ' Any error from the steps above is shown to the user once and then cleared.
        If Err.Number <> 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Some Printer configurations not available.", MsgBoxStyle.Information, "PRINTER WARNING")
            Err.Clear()
        End If
        SUBMESSAGE = "TeamTagNumbers.LoadPrinterChoices."
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Writes the Form* settings and LineMaxLength as one tab-separated line, replacing the whole
    ''' file, then makes them the working My* values. The field order must match what both loaders
    ''' read back.
    ''' </summary>
    Public Sub SaveTagReaderOptions()
        If ERRORTRAP = True Then On Error Resume Next
        WRITE_LINE = FormPaperSize & vbTab & FormOrientation & vbTab & FormLinesPerPage & vbTab & FormDefaultFont & vbTab & FormFontSize & vbTab & CStr(LineMaxLength)
        Dim FileNumber As Integer = FreeFile()
        FileOpen(FileNumber, PARENTPATH & "\TagNumPrinter_Options.txt", OpenMode.Output)
        Print(FileNumber, WRITE_LINE & vbCrLf)
        FileClose(FileNumber)
        MyOrientation = FormOrientation
        MyPaperSize = FormPaperSize
        LinesPerPage = FormLinesPerPage
        MyDefaultFont = FormDefaultFont
        LocalFontSize = FormFontSize
        If Err.Number <> 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Some Printer configurations not available.", MsgBoxStyle.Information, "PRINTER WARNING")
            Err.Clear()
        End If
        SUBMESSAGE = "TeamTagNumbers.SaveTagReaderOptions"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Fills only the Form* values from the saved line and leaves the My* working settings alone. A
    ''' missing or empty file leaves every Form* value and LineMaxLength unchanged.
    ''' </summary>
    Private Sub LoadTagReaderOptions()
        If ERRORTRAP = True Then On Error Resume Next
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagNumPrinter_Options.txt") = True Then
            FILEOPENED = True
        End If
        If FILEOPENED = True Then
            FileOpen(READFILENUMBER, PARENTPATH & "\TagNumPrinter_Options.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        End If
        KILLNOFILEMESSAGE = False
        CURRENT_LINE = ""
        If FILEOPENED = True Then
            If Not EOF(READFILENUMBER) Then CURRENT_LINE = LineInput(READFILENUMBER)
            FileClose(READFILENUMBER)
        End If

        If Not CURRENT_LINE = "" Then
            Call TabDelimitedText()
            FormPaperSize = STRIPPEDSTRING
            Call TabDelimitedText()
            FormOrientation = STRIPPEDSTRING
            Call TabDelimitedText()
            FormLinesPerPage = STRIPPEDSTRING
            Call TabDelimitedText()
            FormDefaultFont = STRIPPEDSTRING
            Call TabDelimitedText()
            FormFontSize = STRIPPEDSTRING
            Call TabDelimitedText()
            If Not STRIPPEDSTRING = "" Then LineMaxLength = Val(STRIPPEDSTRING)
        End If
        SUBMESSAGE = "TeamTagNumbers.LoadTagReaderOptions"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Assigns the tag at TAGGFILE(IndexInFile) to the team number typed in Text6, taking team data
    ''' from NEWNUMS and its parallel arrays. It updates TagsCount, PersonsNames and the status
    ''' labels. A zero or non-numeric team number does nothing.
    ''' </summary>
    Private Sub FitNamesToTeam()
        If ERRORTRAP = True Then On Error Resume Next
        If Val(Text6.Text) = 0 Then Exit Sub
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim OldText As String
        Dim DesiredText As String
        Dim MessageText As String
        Dim TeamFound As Boolean
        Dim DoneIt As Boolean
        DoneIt = False
        TagsCount = 0
        LastText6 = Text6.Text
        DesiredText = Text6.Text
        ' First pass: skips the first four entries and the last one, and counts lines whose second
        ' tab field already holds this team. It remembers the first such line in j (0 if none). It
        ' also parses the comma-separated fifth field of the first such line with data past its
        ' fourth field, and records that line in k.
        For i = 4 To UBound(TAGGFILE) - 1
            CURRENT_LINE = TAGGFILE(i)
            StripToTab()
            StripToTab()
            If DesiredText = BYTE0 Then
                TagsCount = TagsCount + 1
                If j = 0 Then j = i
                StripToTab()
                StripToTab()
                If Not Replace(CURRENT_LINE, vbTab, "") = "" And DoneIt = False Then
                    StripToTab()
                    CURRENT_LINE = BYTE0
                    BYTE8 = BYTE0
                    NamesCount = 0
                    ReDim PersonsNames(0)
Stripping:
                    ' Each pass adds one non-empty name. PersonsNames stays 1-based with slot 0
                    ' unused, so PersonsNames(n) is the nth name. The loop ends once BYTE0 comes
                    ' back empty.
                    If BYTE0 = "" Then GoTo NextLine
                    StripToComma()
                    If Not BYTE0 = "" Then
                        NamesCount = NamesCount + 1
                        ReDim Preserve PersonsNames(UBound(PersonsNames) + 1)
                        PersonsNames(UBound(PersonsNames)) = BYTE0
                    End If
                    GoTo Stripping
NextLine:
                    DoneIt = True
                    k = i
                End If
            End If
        Next i
        TeamFound = False
        DesiredText = ""
        ' With no names found for this team, PersonsNames is reset, so later lookups by tag count
        ' find nothing.
        If DoneIt = False Then ReDim PersonsNames(0)
        ' Second pass: finds the team in NEWNUMS. After Exit For, i is the matching index; if no
        ' entry matches, i ends one past the end.
        For i = 1 To UBound(NEWNUMS)
            If NEWNUMS(i) = Text6.Text Then
                ' When Text6New is set, the tag line is not rewritten. IndexInFile just advances
                ' to the next line, and only the labels are refreshed.
                If Text6New = True Then
                    TeamFound = True
                    ThisPerson = ""
                    IndexInFile = IndexInFile + 1
                    Call SPEAK("Ding")
                    GoTo MsgTag
                End If
                ' The second tab field of the current tag line is its present team. A different,
                ' non-empty team needs confirmation, and answering No leaves both the line and the
                ' labels untouched.
                CURRENT_LINE = TAGGFILE(IndexInFile)
                OldText = CURRENT_LINE
                StripToTab()
                StripToTab()
                BYTE2 = BYTE0
                If Not BYTE0 = Text6.Text And Not BYTE0 = "" Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("This Tag is already allocated to team " & BYTE0 & "." & vbCrLf & "Do you want to re-allocate it to team " & Text6.Text & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "TAG IN USE.")
                    If Reply = vbNo Then Exit Sub
                End If
                ' The new line keeps the first five characters of the old line, followed by team,
                ' category and course. Lines of four characters or fewer are not rewritten, so
                ' DesiredText stays empty.
                If Len(OldText) > 4 Then
                    DesiredText = Strings.Left(OldText, 5) & vbTab & NEWNUMS(i) & vbTab & NEWCATS(i) & vbTab & NEWCOURSES(i)
                    ' Names, NEWCAPS and NEWTEAMS go onto one line per team: the team's first
                    ' existing line, or this line when no names line was found. Any later line
                    ' gets only the four fields.
                    If DoneIt = False Or IndexInFile = j Then
                        DesiredText = DesiredText & vbTab & COMMANAMES(i) & vbTab & NEWCAPS(i) & vbTab & NEWTEAMS(i)
                        DesiredText = StripTrailingTabs(DesiredText)
                        TAGGFILE(IndexInFile) = DesiredText
                    ElseIf IndexInFile < j Then 'Take care - this is moving data.
                        DesiredText = DesiredText & vbTab & COMMANAMES(i) & vbTab & NEWCAPS(i) & vbTab & NEWTEAMS(i)
                        DesiredText = StripTrailingTabs(DesiredText)
                        TAGGFILE(IndexInFile) = DesiredText
                        CURRENT_LINE = TAGGFILE(k)
                        TABPOS = 4
                        Call TABCOUNT()
                        TAGGFILE(k) = BYTE1
                        TeamFound = True
                        Exit For
                    End If
                    DesiredText = StripTrailingTabs(DesiredText)
                End If
                ' Re-parses names from the line just built, so PersonsNames matches what will be
                ' written. A line without data past its fourth field keeps the names from the
                ' first pass.
                If Not DesiredText = "" Then
                    TeamFound = True
                    CURRENT_LINE = DesiredText
                    StripToTab()
                    StripToTab()
                    StripToTab()
                    StripToTab()
                    If Not Replace(CURRENT_LINE, vbTab, "") = "" Then
                        StripToTab()
                        CURRENT_LINE = BYTE0
                        NamesCount = 0
                        ReDim PersonsNames(0)
StrippingNames:
                        If BYTE0 = "" Then GoTo CheckTags
                        StripToComma()
                        If Not BYTE0 = "" Then
                            NamesCount = NamesCount + 1
                            ReDim Preserve PersonsNames(UBound(PersonsNames) + 1)
                            PersonsNames(UBound(PersonsNames)) = BYTE0
                        End If
                        GoTo StrippingNames
                    End If
CheckTags:
                    MessageText = ""
                    ' With DesiredCount 1 or 2, the user is asked before a tag is added beyond
                    ' that many. This applies only while TagsCount does not exceed NamesCount and
                    ' the team has names. With the no-count menu option, the line is written
                    ' without asking.
                    If TagsCount >= 1 And DesiredCount = 1 Then MessageText = "You already have one Tag assigned for this team." & vbCrLf & " Do you want to allocate this additional Tag ? Click YES if so."
                    If TagsCount >= 2 And DesiredCount = 2 Then MessageText = "You already have two Tags assigned for this team." & vbCrLf & " Do you want to allocate this additional Tag ? Click YES if so."
                    If Not MessageText = "" And TagsCount <= NamesCount And Not NamesCount = 0 Then
                        If MnuDontCount.IsChecked Then
                            Call SPLASH(1000, "Defsound", "MORE TAGS THAN NAMES.")
                            TAGGFILE(IndexInFile) = DesiredText
                        Else
                            MESSAGEACTIVE = True
                            Reply = MsgBox(MessageText, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "INVALID TAG COUNT.")
                            If Reply = vbYes Then
                                TAGGFILE(IndexInFile) = DesiredText
                                TagsCount = TagsCount + 1
                                GoTo NewTag
                            Else
                                GoTo NewTag
                            End If
                        End If
                    End If
                    ' When the team already has as many tags as names or more, for example 4 tags
                    ' for 4 names, the user is asked before a fifth is added, with the names shown
                    ' in a grey Text4. Answering No jumps on without writing the line.
                    If TagsCount >= NamesCount And Not NamesCount = 0 Then
                        MessageText = "You already have " & TagsCount & " Tags assigned for this team which matches the number of names." & vbCrLf & " Do you want to allocate this additional Tag ? Click YES if so."
                        If MnuDontCount.IsChecked Then
                            Call SPLASH(1000, "Defsound", "MORE TAGS THAN NAMES.")
                            TAGGFILE(IndexInFile) = DesiredText
                            GoTo NewTag
                        End If
                        Text4.Text = BYTE8
                        Text4.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(224, 224, 224))
                        MESSAGEACTIVE = True
                        Reply = MsgBox(MessageText, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "INVALID TAG COUNT.")
                        If Reply = vbYes Then
                            TAGGFILE(IndexInFile) = DesiredText
                            TagsCount = TagsCount + 1
                            GoTo NewTag
                        Else
                            GoTo NewTag
                        End If
                    End If
                    ' No limit was reached, so the line is written and counted.
                    TAGGFILE(IndexInFile) = DesiredText
                    TagsCount = TagsCount + 1
                End If
                Exit For
            End If
        Next i
NewTag:
        ' The person for this tag is chosen by order: the third tag for a team takes the third
        ' name in PersonsNames.
        If Not TagsCount = 0 And TagsCount <= UBound(PersonsNames) Then ThisPerson = PersonsNames(TagsCount)
        If MnuDontCount.IsChecked = True Then GoTo MsgTag
        ' Once the team is full for the chosen mode, the next team in NEWNUMS goes into NewText6
        ' and ShowText6 is set. NewText6 stays empty when this was the last team.
        If (TagsCount >= NamesCount And Not NamesCount = 0) Or (MnuTWOTagsPerTeam.IsChecked And TagsCount >= 2) Then
            NewText6 = ""
            If i < UBound(NEWNUMS) Then NewText6 = NEWNUMS(i + 1)
            ShowText6 = True
        ElseIf MnuONETagPerTeam.IsChecked And TagsCount >= 1 Then
            NewText6 = ""
            If i < UBound(NEWNUMS) Then NewText6 = NEWNUMS(i + 1)
            ShowText6 = True
        End If
MsgTag:
        ' Clamps i after a loop that ran to its end without a match, so the labels and
        ' CurrentCount use the last team instead of indexing past NEWNUMS.
        If i > UBound(NEWNUMS) Then i = UBound(NEWNUMS)
        If MnuONETagPerPerson.IsChecked Then
            Label8.Visibility = Visibility.Visible
            ' Shows progress such as "Team 12, 2/4" for two tags out of four names.
            Label8.Content = "Team " & NEWNUMS(i) & ", " & TagsCount & "/" & NamesCount
            Label9.Visibility = Visibility.Visible
            Label9.Content = ThisPerson
            If Text6New = True Then
                Label8.Content = ""
                Label9.Content = ""
            End If
        ElseIf MnuTWOTagsPerTeam.IsChecked Then
            Label8.Visibility = Visibility.Visible
            Label8.Content = "Team " & NEWNUMS(i)
        Else
            Label8.Visibility = Visibility.Visible
            Label8.Content = "Team " & NEWNUMS(i)
            Label9.Visibility = Visibility.Hidden
        End If
        CurrentCount = i
        Call ShowTagFile()
        ' TeamFound stays False when Text6 matches no NEWNUMS entry or no line was built, and the
        ' user is then directed to manual mode.
        If TeamFound = False Then
            MESSAGEACTIVE = True
            MessageText = "There is no data for team number " & Text6.Text & " in your spreadsheet file." & vbCrLf & "If you want to add Tags to your file, use the 'MANUAL' menu to enable full control, '" & vbCrLf &
                    "and read the Tags to add them. Then revert to normal mode to enter team numbers, categories and courses."
            Reply = MsgBox(MessageText, MsgBoxStyle.Exclamation, "CANNOT AUTOMATICALLY ASSIGN DATA.")
        End If
EndRoutine:
        SUBMESSAGE = "TeamTagNumbers.FitNamesToTeam"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
End Class
