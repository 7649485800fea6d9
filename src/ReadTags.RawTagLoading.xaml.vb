' Loads the event options, course lines and unusual-punch list into window state, and loads one
' team's raw punch file into memory for checking and editing. LoadTagReaderOptions fills print
' defaults and then overwrites them from the options file. It stores every course line and derives
' the chain links and combined-course member lists from those lines. Raw punch loading runs in two
' steps: ReadRawTag2RAM normalises the team name and builds the file path, then LoadRawTag2RAM
' fills TAGFILE from the SavedRaw cache or from disk. ReadRawTag2RAM then checks the checksum,
' removes duplicates and builds the edit view. The routines pass data through shared globals such
' as CURRENT_LINE, BYTE0 and TABPOS, which the parsing helpers read and change, so the order of
' calls matters.
Imports System.IO
Imports System.Printing

Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region " Load some default globals "

    ''' <summary>
    ''' Defaults are set before the file is read, so any field that is missing or empty keeps a
    ''' usable value. When the file is absent, one default course line is built instead of being
    ''' read.
    ''' </summary>
    Private Sub LoadTagReaderOptions()
        If ERRORTRAP Then
            ' With errors resumed, a failing step is skipped and the routine carries on;
            ' Err.Number is checked only at the end, where it is logged.
            On Error Resume Next
        End If
        READFILEMESSAGE = "Can't find TagReader_Options.txt. Loading defaults."
        ReDim CourseInfo(1)
        ReDim CourseInfoOld(1)
        UnusualPunches = ","
        If IsDate(CourseFinishTime) Then
            Label2.Content = CStr(CourseFinishTime)
        End If
        KILLNOFILEMESSAGE = True
        FILEOPENED = False
        ' The file number is reserved before the existence check, but the file is opened only when
        ' it exists.
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagReader_Options.txt") Then FILEOPENED = True
        If FILEOPENED Then
            FileOpen(READFILENUMBER, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
        End If
        KILLNOFILEMESSAGE = False
        FormPaperSize = "A4"
        FormOrientation = "Portrait"
        FormLinesPerPage = "74"
        FormDefaultFont = "Lucida Console"
        FormFontSize = "8"
        Dim PrintCompare As String
        Dim hFile As Integer
        If FILEOPENED = False Then
            OrigPrintOptions = FormPaperSize & vbTab & FormOrientation & vbTab _
            & FormLinesPerPage & vbTab & FormDefaultFont & vbTab & FormFontSize
            ' With no options file, the finish time is one day after the start, for example a
            ' start at 08:00 on day 1 gives 08:00 on day 2.
            CourseFinishTime = DateAdd(DateInterval.Day, 1, CourseStartTime)
            DTPicker2 = CourseFinishTime
            DTPicker2text.Text = DTPicker2.ToString()
            NormalPenalty = "10"
            DisqualMinutes = "30"
            Text8.Text = ""
            Label2.Content = CStr(CourseFinishTime)
            Label6.Content = CStr(NormalPenalty)
            Label9.Content = CStr(DisqualMinutes)
            LineMaxLength = 100
            MnuNetworkEnable.IsChecked = False
            ' The default course line uses the same tab layout as a file line: label, course text,
            ' start, finish, penalty, disqualification minutes, chained flag, duration max and
            ' duration penalty. The later field-position reads depend on this order.
            CURRENT_LINE = "Course #" & vbTab & Text8.Text & vbTab _
            & NZtoAussie(CourseStartTime) & vbTab & NZtoAussie(CourseFinishTime) & vbTab _
            & NormalPenalty & vbTab & DisqualMinutes & vbTab & "False" & vbTab _
            & DurationMax & vbTab & DurationPenalty
            CourseInfo(1) = CURRENT_LINE
            CourseInfoOld(1) = CURRENT_LINE
            ReDim CoursesList(0)
            ReDim CourseSubstitute(0)
        Else
            ' The first line holds the print settings. An empty file shows a message and exits
            ' before LoadPrinterChoices and the course parsing run, so the defaults stay in place.
            If EOF(READFILENUMBER) = False Then
                CURRENT_LINE = LineInput(READFILENUMBER)
            Else
                FileClose(READFILENUMBER)
                MESSAGEACTIVE = True
                MsgBox("TagReader_Options file is empty. Run Event Setup.")
                Exit Sub
            End If
            OrigPrintOptions = CURRENT_LINE
            ' Each TabDelimitedText call takes the next field into STRIPPEDSTRING, in this order:
            ' paper, orientation, lines per page, font, font size, line length. An empty field
            ' keeps its default.
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then FormPaperSize = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then FormOrientation = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then FormLinesPerPage = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then FormDefaultFont = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then FormFontSize = STRIPPEDSTRING
            TabDelimitedText()
            ' Val returns 0 for non-numeric text, so a field such as "abc" sets LineMaxLength to
            ' 0.
            If STRIPPEDSTRING <> "" Then LineMaxLength = CInt(Val(STRIPPEDSTRING))
            PrintCompare = FormPaperSize & vbTab & FormOrientation & vbTab _
            & FormLinesPerPage & vbTab & FormDefaultFont & vbTab & FormFontSize
            ' If any print field was empty and fell back to its default, the rebuilt string no
            ' longer appears in the original line. For example, "A4<tab><tab>74…" becomes
            ' "A4<tab>Portrait<tab>74…", which is not found, so a1 is set.
            If InStr(OrigPrintOptions, PrintCompare) = 0 Then
                a1 = 1 ' this line triggers an update on exit
            End If
            TabDelimitedText()
            ' "Network_Off" unchecks the menu and any other suffix checks it. A field without the
            ' "Network_" prefix leaves the menu as it was.
            If Strings.Left(STRIPPEDSTRING, 8) = "Network_" Then
                PrintCompare = Right(STRIPPEDSTRING, Len(STRIPPEDSTRING) - 8)
                If PrintCompare = "Off" Then
                    MnuNetworkEnable.IsChecked = False
                Else
                    MnuNetworkEnable.IsChecked = True
                End If
            End If
            ' The second line is the event header course and becomes CourseInfo(1). A file with
            ' only one line is treated as empty.
            If EOF(READFILENUMBER) = False Then
                CURRENT_LINE = LineInput(READFILENUMBER)
                LookForChainOrDuration()
            Else
                FileClose(READFILENUMBER)
                MESSAGEACTIVE = True
                MsgBox("TagReader_Options file is empty. Run Event Setup.")
                Exit Sub
            End If
            CourseInfo(1) = CURRENT_LINE
            CourseInfoOld(1) = CURRENT_LINE
            CourseIndex = 1
            ReDim CoursesList(0) ' coursedisplay memory
            ReDim CourseSubstitute(0) ' coursedisplay memory
            Strip1Tab()
            Strip1Tab()
            ' CoursesList and CourseSubstitute grow in step with CourseInfo, so the same index
            ' refers to the same course in all three arrays; element 0 stays unused.
            ReDim Preserve CoursesList(UBound(CoursesList) + 1)
            CoursesList(UBound(CoursesList)) = BYTE0
            ReDim Preserve CourseSubstitute(UBound(CourseSubstitute) + 1)
            CourseSubstitute(UBound(CourseSubstitute)) = ""
            ' The next field is the start time, converted with NZtoAussie and kept as
            ' EVENTSTARTTIME only when it is not empty. The three fields after it are shown on the
            ' labels.
            GetTabDelimitedText()
            BYTE0 = NZtoAussie(BYTE0)
            If BYTE0 <> "" Then EVENTSTARTTIME = CDate(BYTE0)
            GetTabDelimitedText() : Label2.Content = CStr(BYTE0)
            GetTabDelimitedText() : Label6.Content = CStr(BYTE0)
            GetTabDelimitedText() : Label9.Content = CStr(BYTE0)
            ' Every later line passes through LookForChainOrDuration, but only lines containing
            ' "Course" (in any case) are kept in the course arrays.
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                LookForChainOrDuration()
                If InStr(CURRENT_LINE, "Course", CompareMethod.Text) <> 0 Then
                    ReDim Preserve CourseInfo(UBound(CourseInfo) + 1)
                    CourseInfo(UBound(CourseInfo)) = CURRENT_LINE
                    ReDim Preserve CourseInfoOld(UBound(CourseInfoOld) + 1)
                    CourseInfoOld(UBound(CourseInfoOld)) = CURRENT_LINE
                    Strip1Tab()
                    Strip1Tab()
                    ReDim Preserve CoursesList(UBound(CoursesList) + 1)
                    CoursesList(UBound(CoursesList)) = BYTE0
                    ReDim Preserve CourseSubstitute(UBound(CourseSubstitute) + 1)
                    CourseSubstitute(UBound(CourseSubstitute)) = ""
                End If
                If CURRENT_LINE = "" Then Continue Do
            Loop
            FileClose(READFILENUMBER)
            CourseIndex = 1
        End If ' if file opened
        LoadPrinterChoices()

        ' RUN THROUGH CourseInfo and WRITE THE COMBOLINKS DATA STREAM ()
        ReDim COMBOLINKS(0)
        ReDim UNITEDCOURSEMEMBERS(0)
        ' The loop starts at 1, so the header line is also tested as a possible chain or combined
        ' course.
        For I = 1 To UBound(CourseInfo)
            CURRENT_LINE = CourseInfo(I)
            Strip1Tab() ' this strips the leading ','
            Strip1Tab() ' this extracts course number. Must be NOT zero
            ' For a chained course, the entry is its course field followed by tab-joined fields
            ' from tab position 9 onward. Collection stops at an empty field or at one starting
            ' with "=".
            If UCase(Strings.Left(BYTE0, 5)) = "CHAIN" Then
                ReDim Preserve COMBOLINKS(UBound(COMBOLINKS) + 1)
                COMBOLINKS(UBound(COMBOLINKS)) = BYTE0
                TABPOS = 9
                TABCOUNT() ' this resets CURRENTLINE
                Do
                    Strip1Tab() ' strip team code from beginning (ie day1)
                    If BYTE0 = "" Or Strings.Left(BYTE0, 1) = "=" Then Exit Do
                    COMBOLINKS(UBound(COMBOLINKS)) = COMBOLINKS(UBound(COMBOLINKS)) & vbTab & BYTE0
                Loop
            ElseIf UCase(Strings.Left(BYTE0, 5)) = "TOTAL" Then
                ' DoesDirectoryExist reads DIRNAME and reports through DIREXISTS. The folder is
                ' created under PARENTPATH only when it is missing.
                DIRNAME = "Course " & BYTE0
                DoesDirectoryExist()
                If DIREXISTS = False Then
                    DUMMYLINE = PARENTPATH & "\Course " & BYTE0
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
                End If
                ReDim Preserve UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS) + 1)
                UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS)) = BYTE0 & ","
                TABPOS = 9
                TABCOUNT() ' this resets CURRENTLINE
                Do
                    StripToTab() ' strip team code from beginning (ie day1)
                    If BYTE0 = "" Or Strings.Left(BYTE0, 1) = "=" Then Exit Do
                    UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS)) = UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS)) & BYTE0 & ","
                Loop
                If InStr(CURRENT_LINE, "\", CompareMethod.Text) <> 0 And UCase(BYTE0) = "=TRUE" Then
                    UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS)) = UNITEDCOURSEMEMBERS(UBound(UNITEDCOURSEMEMBERS)) & CURRENT_LINE & ","
                End If
            End If
        Next
        ' The list is reset to "," so that a missing file, or a first line without the keyword,
        ' leaves exactly ",".
        UnusualPunches = ","
        hFile = FreeFile()
        FILEOPENED = False
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\FailedPunch_Options.txt") Then FILEOPENED = True
        If FILEOPENED = True Then ' must be called hFile to avoid conflict with FinishesWindow
            FileOpen(hFile, PARENTPATH & "\FailedPunch_Options.txt", OpenMode.Input)
            If EOF(hFile) = False Then
                CURRENT_LINE = LineInput(hFile)
                ' Only the first line is examined. The text after its first tab becomes the list,
                ' and empty text becomes ",".
                If InStr(CURRENT_LINE, "UnusualPunches", CompareMethod.Text) <> 0 Then
                    StripToTab()
                    If CURRENT_LINE = "" Then CURRENT_LINE = ","
                    UnusualPunches = CURRENT_LINE
                End If
            End If
            FileClose(hFile)
        End If
        ' SUBMESSAGE tells ADDtoLOG which routine recorded the error.
        SUBMESSAGE = "ReadTags.LoadTagReaderOptions"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

#End Region

#Region " LoadTagReaderOptions looks for Chain and Duration "

    ''' <summary>
    ''' Sets KillEraseMenu when the course field starts with "CHAIN" or the chained-team field is
    ''' "TRUE". It never clears the flag, so one flagged line keeps it set for the rest of the load.
    ''' CURRENT_LINE is saved and restored because the field readers consume it.
    ''' </summary>
    Private Sub LookForChainOrDuration()
        BYTE8 = CURRENT_LINE ' To preserve CURRENT_LINE
        GetTabDelimitedText() ' from courseinfo, get course# field
        GetTabDelimitedText() ' from courseinfo, get course name
        If UCase(Strings.Left(BYTE0, 5)) = "CHAIN" Then
            KillEraseMenu = True
        End If
        TABPOS = 5 ' Chained team (false/true) field
        TABCOUNT() ' this resets CURRENT_LINE
        GetTabDelimitedText()
        If UCase(BYTE0) = "TRUE" Then
            KillEraseMenu = True
        End If
        CURRENT_LINE = BYTE8
    End Sub

#End Region

#Region " If possible, load from RAM version of file "

    ' This returns the complete raw punch file for a selected team in 3 variables Tagfile,
    ' TagTeamNumber, and CheckSumError
    Private Sub ReadRawTag2RAM()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim FoundPos As Integer
        Dim CheckSumText As String
        Dim LineIndex As Integer
        ' A space is expected after the seventh character; if none is found from position 8 on,
        ' one is inserted there. For example, "ABC1234X" becomes "ABC1234 X".
        FoundPos = InStr(8, CONDENSED, " ", CompareMethod.Text)
        If FoundPos = 0 Then CONDENSED = Strings.Left(CONDENSED, 7) & " " & Right(CONDENSED, Len(CONDENSED) - 7)
        FoundPos = InStr(CONDENSED, "(", CompareMethod.Text)
        ' Anything from "(" onward is dropped, so "ABC1234 X(2)" becomes "ABC1234 X".
        If FoundPos <> 0 Then CONDENSED = Strings.Left(CONDENSED, FoundPos - 1)
        THISFILENAME = "RawTags\" & CONDENSED & ".raw"
        TAGTEAMNUMBER = ""
        TAGREFERENCETIME = PUNCHREFERENCETIME
        CheckSumError = False
        ' The team number is the first seven characters with trailing underscores removed, so
        ' "AB12___" gives "AB12". A name made only of underscores ends as "", which stops the
        ' loop.
        If Len(CONDENSED) >= 7 Then
            TAGTEAMNUMBER = Strings.Left(CONDENSED, 7)
            Do
                If Right(TAGTEAMNUMBER, 1) = "_" Then
                    TAGTEAMNUMBER = Strings.Left(TAGTEAMNUMBER, Len(TAGTEAMNUMBER) - 1)
                Else
                    Exit Do
                End If
            Loop Until Len(TAGTEAMNUMBER) = 0
        End If
        ' When no raw file exists, NEWFILE stays True and TAGFILE holds a single empty slot.
        NEWFILE = True
        ReDim TAGFILE(1)
        ' This determines whether the file opens as a NEWFILE or as LOADFROMFILE
        FILEOPENED = False
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then
            FILEOPENED = True
        End If
        If FILEOPENED = False Then Exit Sub
        NEWFILE = False
        ' This returns the complete raw punch file for a team in variable TagFile
        LoadRawTag2RAM()

        CURRENT_LINE = TAGFILE(1)
        FoundPos = InStr(20, CURRENT_LINE, "ReferenceTime=", CompareMethod.Text) ' must start beyond the termination sequence
        If FoundPos <> 0 Then
            ' This removes everything up to and including the 14-character "ReferenceTime=". For
            ' example, with a match at position 30, the text from position 44 onward is kept.
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - FoundPos - 13)
            GetTabDelimitedText()
            ' An empty time field keeps the default PUNCHREFERENCETIME.
            If BYTE0 <> "" Then TAGREFERENCETIME = CDate(BYTE0)
            ' strip off from tab separated [REFERENCETIME] + timestring + termination
            CheckSumText = Right(CURRENT_LINE, Len(CURRENT_LINE) - 6)
            ' Are there alternate team names that follow ReferenceTime?
            FoundPos = InStr(CheckSumText, vbTab)
            If FoundPos <> 0 Then CheckSumText = Strings.Left(CheckSumText, FoundPos - 1)
            ' CreateCheckSum supplies SECURESUMSTRING. The stored checksum must be at least four
            ' characters long and equal the same number of trailing characters of SECURESUMSTRING;
            ' otherwise the file is flagged.
            CreateCheckSum()
            If Len(CheckSumText) < 4 Then CheckSumError = True
            If Right(SECURESUMSTRING, Len(CheckSumText)) <> CheckSumText Then CheckSumError = True
            ' Duplicates are removed only when the ReferenceTime line is found.
            RemoveRawtagDuplicates()
        Else
            CheckSumError = True ' termination line missing
        End If
        ' TagFileRaw is a copy of the lines taken before LoadEditTagLines and EditTag2TAGFILE run;
        ' index 0 stays unused.
        ReDim TagFileRaw(UBound(TAGFILE))
        For LineIndex = 1 To UBound(TAGFILE)
            TagFileRaw(LineIndex) = TAGFILE(LineIndex)
        Next
        CLICKLINE = -10 'initialize the editwindow listbox
        LoadEditTagLines() ' convert the Tagupdatefile() to punchdisplay()
        EditTag2TAGFILE()
        SUBMESSAGE = "ReadTags.ReadRawTag2RAM"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

#End Region


#Region " This loads raw tag if available "

    ''' <summary>
    ''' Caches each raw file in SavedRaw by name and last-write time, so a file is read from disk
    ''' again only after it changes. THISFILENAME must already be set by ReadRawTag2RAM.
    ''' </summary>
    Private Sub LoadRawTag2RAM()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        BYTE7 = CONDENSED & ".raw"
        Dim SPINCOURSE As Integer
        Dim SPINVALS As Integer
        Dim ISTHERE As Boolean
        Dim EXISTINGINDEX As Integer
        ISTHERE = False
        ' An empty time is stored when the file is missing, and it then matches only an entry that
        ' was cached with an empty time.
        BYTE9 = "" ' default time if no rawtag file exists yet
        EXISTINGINDEX = 0
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\RawTags\" & CONDENSED & ".raw") Then
            BYTE9 = FileIO.FileSystem.GetFileInfo(PARENTPATH & "\RawTags\" & CONDENSED & ".raw").LastWriteTime.ToString
        End If
        ' searching for requested rawtag in saved raw archive
        For SPINCOURSE = 1 To UBound(SavedRaw)
            BYTE8 = SavedRaw(SPINCOURSE).FileName
            If BYTE8 = BYTE7 Then
                EXISTINGINDEX = SPINCOURSE
                BYTEA = SavedRaw(SPINCOURSE).FileTime
                If BYTEA = BYTE9 Then
                    ISTHERE = True
                Else
                    ' This means the file times are different
                End If
                Exit For
            End If
        Next
        ReDim TAGFILE(1)
        If ISTHERE = True Then
            ' After Exit For, SPINCOURSE still points at the matching entry. TAGFILE grows after
            ' each line, so it ends with one empty slot, just as in the disk-read branch.
            For SPINVALS = 1 To UBound(SavedRaw(SPINCOURSE).FileLines)
                BYTEA = SavedRaw(SPINCOURSE).FileLines(SPINVALS)
                TAGFILE(UBound(TAGFILE)) = BYTEA
                ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
            Next
        Else
            ' Need a new entry in SavedRaw(). But first check there is room
            If EXISTINGINDEX = 0 Then
                ReDim Preserve SavedRaw(UBound(SavedRaw) + 1)
                EXISTINGINDEX = UBound(SavedRaw)
                SavedRaw(EXISTINGINDEX).FileName = BYTE7
            End If
            SavedRaw(EXISTINGINDEX).FileTime = BYTE9
            ' Clearing FileLines makes a reload replace the old lines rather than add to them.
            ReDim SavedRaw(EXISTINGINDEX).FileLines(0)
            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Input)
            SPINVALS = 1
            ' An empty file leaves TAGFILE(1) empty and FileLines with no lines after index 0.
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                TAGFILE(SPINVALS) = CURRENT_LINE '  ".raw" holds the saved team's file
                ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                SPINVALS = SPINVALS + 1
                ReDim Preserve SavedRaw(EXISTINGINDEX).FileLines(UBound(SavedRaw(EXISTINGINDEX).FileLines) + 1)
                SavedRaw(EXISTINGINDEX).FileLines(UBound(SavedRaw(EXISTINGINDEX).FileLines)) = CURRENT_LINE
            Loop
            FileClose(READFILENUMBER)
            ' Errors are logged only in this branch, since a cache hit performs no file input.
            SUBMESSAGE = "ReadTags.LoadRawTag2RAM"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

#End Region

End Class
