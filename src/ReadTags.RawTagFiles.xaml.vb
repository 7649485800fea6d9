' Manages tag files for the ReadTags window. It names raw tag files in the RawTags folder as a
' seven-character team prefix padded with underscores, a space, a four-character code and ".raw".
' Existing files are renamed to match TAGRAMFILE. New tag files are written unless an identical
' copy is cached in SavedRaw, and each file's creation time is recorded in RawTagDate_Options.txt.
' It also checks ScoredTags for raw files that have no scored copy and for teams holding more than
' one tag. The routines share module-level state such as PARENTPATH, ThisFile, CONDENSED and
' TAGFILE, and log any trapped error through ADDtoLOG with SUBMESSAGE naming the routine.
Imports System.IO
Imports System.Windows

Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Copies the form's printer settings into Printing, falling back to A4 Portrait for any paper
    ''' size or orientation it does not recognise.
    ''' </summary>
    Public Sub LoadPrinterChoices()
        ' Defaults are set first so that an unmatched value, such as a FormPaperSize of "B5",
        ' leaves A4 in place.
        Printing.MyPaperSize = "A4"
        Printing.MyOrientation = "Portrait"

        Try
            If FormPaperSize = "Letter" Then Printing.MyPaperSize = "Letter"
            If FormPaperSize = "A5" Then Printing.MyPaperSize = "A5"
            If FormPaperSize = "A3" Then Printing.MyPaperSize = "A3"
            If FormOrientation = "Landscape" Then Printing.MyOrientation = "Landscape"
            Printing.LocalFontSize = FormFontSize
            Printing.MyDefaultFont = FormDefaultFont
            Printing.LinesPerPage = FormLinesPerPage
        Catch ex As Exception
            ' MESSAGEACTIVE is raised before the box is shown, so other code can tell that a
            ' message is on screen.
            MESSAGEACTIVE = True
            Reply = MsgBox("Some Printer configurations not available.",
                            MsgBoxStyle.Information, "PRINTER WARNING")
        End Try

        SUBMESSAGE = "ReadTags.LoadPrinterChoices"
        ' Err.Number is nonzero only if an earlier error was recorded in the Err object; in that
        ' case the routine name in SUBMESSAGE is logged.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub CloseForm()
        ' RogaineID.OpenForm is set back before the window closes.
        RogaineID.OpenForm = "RogaineID"
        Me.Close()
    End Sub

    Private Sub RenameRawTagFiles()
        ' With ERRORTRAP set, a failing rename, read or delete skips to the next statement, and
        ' the error is logged at the end.
        If ERRORTRAP = True Then On Error Resume Next

        Dim DestinationFile As String
        Dim FL As Integer
        Dim FN As Integer
        Dim PointerB As String
        Dim PointerC As String
        Dim PointerD As String
        Dim PointerE As String
        Dim RawTagPath As String
        Dim T As Integer
        Dim TargetFile As String
        Dim CurrentTeamNumber As String

        Dim GoodDirectory = PARENTPATH & "\RawTags"
        Dim FileExists As Boolean
        FileExists = My.Computer.FileSystem.DirectoryExists(GoodDirectory)
        If FileExists = True Then
        Else
            'EXIT IF THERE IS NO RawTags SUBDIRECTORY
            Exit Sub
        End If

        CurrentTeamNumber = ""
        Dim RawFiles As Array
        RawFiles = Directory.GetFiles(PARENTPATH & "\RawTags")
        For Each SourcePath As String In RawFiles
            PointerD = SourcePath
            ' The file name is taken after the last backslash, e.g. "C:\Ev\RawTags\12_____
            ' 0345.raw" gives "12_____ 0345.raw".
            FN = InStrRev(SourcePath, "\")
            ThisFile = Right(SourcePath, Len(SourcePath) - FN)
            PointerB = ""
            PointerE = ""
            If Len(ThisFile) >= 12 Then
                ' Characters 9 to 12 of the name are the tag code, e.g. "0345" from "12_____
                ' 0345.raw".
                PointerB = Right(Strings.Left(ThisFile, 12), 4)
            End If
            If PointerB <> "" And UBound(TAGRAMFILE) > 1 Then
                FL = UBound(TAGRAMFILE) - 1
                For T = 4 To FL
                    PointerE = Right(Strings.Left(TAGRAMFILE(T), 5), 4)
                    If PointerB = PointerE Then Exit For
                Next T
            End If
            ' If no line matched, PointerE holds the last line checked or stays empty, so the
            ' equality only holds on a real match, with T left at that line.
            If PointerB = PointerE And PointerB <> "" Then
                CURRENT_LINE = TAGRAMFILE(T)
                StripToTab()
                TabDelimitedText()
                ' The stripped first field is padded with underscores and cut to seven characters,
                ' e.g. "12" becomes "12_____" and the target is "12_____ 0345.raw".
                TargetFile = Strings.Left(STRIPPEDSTRING & "________", 7)
                TargetFile = TargetFile & " " & PointerB & ".raw"
                If ThisFile <> TargetFile Then
                    RawTagPath = PARENTPATH & "\RawTags\"
                    DestinationFile = PARENTPATH & "\RawTags\" & TargetFile
                    FileExists = My.Computer.FileSystem.FileExists(DestinationFile)
                    ' An existing file with the target name is deleted first, so the rename has a
                    ' free name to move to.
                    If FileExists = True Then My.Computer.FileSystem.DeleteFile(DestinationFile)
                    ' Only the code of the last renamed file is kept, and that code drives the
                    ' ScoredTags cleanup below.
                    CurrentTeamNumber = PointerB
                    Rename(RawTagPath & ThisFile, RawTagPath & TargetFile)
                    FL = FreeFile()
                    FileOpen(FL, PARENTPATH & "\RawTags\" & TargetFile, OpenMode.Input)
                    ' RawFile is filled from index 1 and grows one slot ahead of each line read.
                    ReDim RawFile(1)
                    I = 1
                    Do While Not EOF(FL)
                        CURRENT_LINE = LineInput(FL)
                        RawFile(I) = CURRENT_LINE
                        ReDim Preserve RawFile(UBound(RawFile) + 1)
                        I = I + 1
                    Loop
                    FileClose(FL)
                    CURRENT_LINE = RawFile(1)
                    T = InStr(1, TargetFile, "_", CompareMethod.Text) 'REPLACE CORRECT TEAM NUMBER IN TABDELIMITED LINE
                    ' The team number is the text of the target name before its first underscore,
                    ' e.g. "12" from "12_____ 0345.raw".
                    TeamNumber = Strings.Left(TargetFile, T - 1)
                    GetTabDelimitedText()
                    ' The first line is rebuilt with a "Team No. " prefix and the team number,
                    ' followed by whatever GetTabDelimitedText leaves in CURRENT_LINE.
                    RawFile(1) = "Team No. " & TeamNumber & CURRENT_LINE
                    WRITEFILENUMBER = FreeFile()
                    ' Output mode truncates the renamed file, which is then rewritten from RawFile
                    ' with the corrected first line.
                    FileOpen(WRITEFILENUMBER, PARENTPATH & "\RawTags\" & TargetFile, OpenMode.Output)
                    For J = 1 To UBound(RawFile)
                        LINECONTENTS = RawFile(J)
                        Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
                    Next J
                    FileClose(WRITEFILENUMBER)
                End If
            End If
        Next SourcePath

        ' If nothing was renamed, no scored tag is stale, so the ScoredTags pass is skipped.
        If CurrentTeamNumber = "" Then Exit Sub

        GoodDirectory = PARENTPATH & "\ScoredTags"
        FileExists = My.Computer.FileSystem.DirectoryExists(GoodDirectory)
        If FileExists = True Then
        Else
            'EXIT IF THERE IS NO ScoredTags SUBDIRECTORY
            Exit Sub
        End If

        'IF A RAW FILE WAS RENAMED AND THE SCORED TAG FILE EXISTS THEN DELETE THE SCORED TAG FILE
        RawFiles = Directory.GetFiles(GoodDirectory)
        For Each SourcePath As String In RawFiles
            PointerD = SourcePath
            FN = InStrRev(SourcePath, "\")
            ThisFile = Right(SourcePath, Len(SourcePath) - FN)
            PointerC = ""
            If Len(ThisFile) >= 12 Then
                ' The code is the four characters before the extension, e.g. "0345" from "12_____
                ' 0345.txt".
                PointerC = Right(Strings.Left(ThisFile, Len(ThisFile) - 4), 4)
            End If

            'ADDED NEXT SECTION TO DELETE DUPLICATE SCORED TAG FILES ::::::::::::::::::::::::::::::::::::::::
            If CurrentTeamNumber = PointerC Then
                'SPECIAL CONDITION TO OVERWRITE SCORED TAGS EXTENDED FILES
                File.SetAttributes(SourcePath, FileAttributes.Normal)
                ' Attributes are reset to Normal first so that a read-only scored file can still
                ' be deleted.
                My.Computer.FileSystem.DeleteFile(SourcePath)
            End If

        Next SourcePath

        SUBMESSAGE = "ReadTags.RenameRawTagFiles"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub WriteRawTagFile()
        ' Builds the raw file name from the team number and, on the temporary form, stamps and
        ' saves the tag. RAMrawtagfile depends on the CONDENSED and THISFILENAME values set here.
        If ERRORTRAP = True Then On Error Resume Next

        DIRNAME = "RawTags"
        DoesDirectoryExist()
        ' DoesDirectoryExist reports through DIREXISTS for the folder named in DIRNAME.
        If DIREXISTS = False Then
            'CREATE RawTags DIRECTORY
            DUMMYLINE = PARENTPATH & "\RawTags"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If

        If TAGTEAMNUMBER = "" Then
            ' With no team number the prefix is seven underscores and a space, e.g. "_______
            ' 0345".
            CONDENSED = Right("_______ ", 8) & TEMPCONDENSED
        Else
            Dim TeamPrefix As String = Strings.Left(TAGTEAMNUMBER & "_______", 7)
            ' The team number is padded or cut to seven characters and followed by a space, e.g.
            ' "12" gives "12_____ 0345".
            CONDENSED = Right(TeamPrefix & " ", 8) & TEMPCONDENSED
        End If

        'NOTE:  CONDENSED is the name used to save the raw file
        THISFILENAME = PARENTPATH & "\RawTags\" & CONDENSED & ".raw"

        'WRITE TAG FILE IF TEMPORARY FORM
        If TempFormFlag = True Then
            TAGREFERENCETIME = PUNCHREFERENCETIME
            ' The checksum is computed before the first line is extended, so SECURESUMSTRING is
            ' ready to append.
            CreateCheckSum()
            ' InStr returns 0 when "Check" is absent, which equals False, so the reference time
            ' and checksum are appended only once.
            If InStr(TAGFILE(1), "Check") = False Then
                TAGFILE(1) = TAGFILE(1) & vbTab & "ReferenceTime=" & LOCALTIME & vbTab
                TAGFILE(1) = TAGFILE(1) & "Check" & SECURESUMSTRING
            End If
            ' The local raw file is written or skipped first, then NetworkRawtags runs.
            RAMrawtagfile()
            NetworkRawtags()
        End If

        SUBMESSAGE = "ReadTags.WriteRawTagFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes TAGFILE to THISFILENAME unless the SavedRaw cache already holds the same name with
    ''' identical lines, then refreshes the cache and the creation-date list.
    ''' </summary>
    Private Sub RAMrawtagfile()
        If ERRORTRAP = True Then On Error Resume Next

        Dim A As Integer
        Dim T As Integer
        Dim TAA As Integer
        Dim WhereRaw As Integer
        Dim TagDateLine As String
        Dim SavedDateLine As String

        WhereRaw = 0
        BYTE7 = CONDENSED & ".raw"
        Dim TagWasFound As Boolean : TagWasFound = False
        ' A cache entry with the same name is remembered in WhereRaw even when its content
        ' differs, so it is overwritten rather than duplicated.
        For A = 1 To UBound(SavedRaw)
            BYTE8 = SavedRaw(A).FileName
            If BYTE8 = BYTE7 Then
                WhereRaw = A
                If UBound(TAGFILE) <> UBound(SavedRaw(A).FileLines) Then Exit For
                For T = 1 To UBound(SavedRaw(A).FileLines)
                    BYTE9 = SavedRaw(A).FileLines(T)
                    BYTEA = TAGFILE(T)
                    If BYTE9 <> BYTEA Then Exit For
                Next T
                ' After a full match T ends one past the last index, so T at or below the bound
                ' means a line differed.
                If T <= UBound(SavedRaw(A).FileLines) Then Exit For
                TagWasFound = True
            End If
        Next A

        ' An identical cached copy means the file on disk is current, so nothing is written or
        ' recorded.
        If TagWasFound = True Then Exit Sub

        ' SameRawTagExists suppresses the disk write for one call only and is cleared just after.
        If SameRawTagExists = False Then

            'IF NO RAW FILE OF THIS NAME EXISTS THEN CREATE ONE
            WRITEFILENUMBER = FreeFile()
            FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)

            TAA = UBound(TAGFILE)
            For J = 1 To TAA
                LINECONTENTS = TAGFILE(J)
                Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
            Next J
            FileClose(WRITEFILENUMBER)

        End If

        SameRawTagExists = False

        BYTE9 = My.Computer.FileSystem.GetFileInfo(THISFILENAME).LastWriteTime.ToString
        If WhereRaw = 0 Then
            ReDim Preserve SavedRaw(UBound(SavedRaw) + 1)
            WhereRaw = UBound(SavedRaw)
        End If
        ' FileLines restarts with an empty slot 0 and then takes TAGFILE lines at 1 onward,
        ' matching TAGFILE's indexing for the comparison above.
        ReDim SavedRaw(WhereRaw).FileLines(0)
        SavedRaw(WhereRaw).FileName = CONDENSED & ".raw"
        SavedRaw(WhereRaw).FileTime = BYTE9

        For J = 1 To UBound(TAGFILE)
            ReDim Preserve SavedRaw(WhereRaw).FileLines(UBound(SavedRaw(WhereRaw).FileLines) + 1)
            SavedRaw(WhereRaw).FileLines(UBound(SavedRaw(WhereRaw).FileLines)) = TAGFILE(J)
        Next J

        Dim Tag As Date
        Tag = My.Computer.FileSystem.GetFileInfo(THISFILENAME).CreationTime
        ' The date line is the last four characters of CONDENSED, a tab and the file's creation
        ' time.
        TagDateLine = Right(CONDENSED, 4) & vbTab & Tag.ToString

        TagWasFound = False
        ' A date line is added only when the exact code and time pair is not already in
        ' RawTagDates.
        For A = 0 To UBound(RawTagDates)
            SavedDateLine = RawTagDates(A)
            If SavedDateLine = TagDateLine Then
                TagWasFound = True
                Exit For
            End If
        Next A

        If TagWasFound = False Then

            ReDim Preserve RawTagDates(UBound(RawTagDates) + 1)
            RawTagDates(UBound(RawTagDates)) = TagDateLine

            WRITEFILENUMBER = FreeFile()
            ' Output mode overwrites the options file, which is rewritten from entry 1; slot 0 is
            ' not written.
            FileOpen(WRITEFILENUMBER, PARENTPATH & "\RawTagDate_Options.txt", OpenMode.Output)

            For J = 1 To UBound(RawTagDates)
                LINECONTENTS = RawTagDates(J)
                Print(WRITEFILENUMBER, LINECONTENTS & vbCrLf)
            Next J
            FileClose(WRITEFILENUMBER)

        End If
        SUBMESSAGE = "ReadTags.RAMrawtagfile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Matches each listed raw file to its scored file or files, warns once about raw files that
    ''' have no scored copy, and collects into PointerA the teams found with more than one tag.
    ''' </summary>
    Private Sub SearchForDiscrepancies()
        If ERRORTRAP = True Then On Error Resume Next

        Dim A As Integer
        Dim Course1 As String
        Dim L1 As Integer
        Dim PointerB As String
        Dim PointerC As String
        Dim S1 As Integer
        Dim S3 As Integer
        Dim T As Integer
        Dim T1 As Integer
        Dim T2 As Integer
        Dim TeamNo1 As String
        Dim TeamNo2 As String
        Dim TeamTrue As String
        Dim Test1 As String
        Dim Test2 As String
        Dim Test3 As String
        Dim X As String
        Dim SplitScored As Boolean

        ReDim TeamTagPairs(0)
        ReDim PointerA(0)
        ' PointerA(0) stays empty as a sentinel, so a bound above zero means at least one team was
        ' flagged.
        PointerA(0) = ""

        ScoreAll = False
        Label3.Visibility = Visibility.Visible

        FilePath1 = PARENTPATH & "\ScoredTags"

        Dim GoodDirectory = FilePath1
        Dim FileExists As Boolean
        FileExists = My.Computer.FileSystem.DirectoryExists(GoodDirectory)
        If FileExists = True Then
        Else
            ' Without a ScoredTags folder nothing can be matched, so the routine exits before any
            ' pair is built.
            Label4.Visibility = Visibility.Hidden
            LastMessage = "No RAW files scored." & vbCrLf & "Select all Tags and Rescore ALL Tags."
            MESSAGEACTIVE = True
            MsgBox(LastMessage)
            Exit Sub
        End If

        Dim SomeRawNotScored As Boolean
        SomeRawNotScored = False

        For A = 0 To List1.Items.Count - 1
            ThisFile = List1.Items(A).ToString
            L1 = Len(ThisFile)
            If L1 = 16 Then
                ' A 16-character raw name keeps its first 13 characters and takes a "txt" ending,
                ' e.g. "12_____ 0345.raw" becomes "12_____ 0345.txt".
                ThisFile = Strings.Left(ThisFile, 13) & "txt"
                FileExists = My.Computer.FileSystem.FileExists(FilePath1 & "\" & ThisFile)
                If FileExists = True Then
                    'A SCORED TAG EXISTS ************************************************
                    AddTeamTagPairs()
                Else
                    'THIS HANDLES RAW TAG FILES THAT HAVE BEEN UPGRADED
                    ThisFile = Strings.Left(ThisFile, 7) & Right(ThisFile, 8)
                    ' The space is dropped here, e.g. "12_____0345.txt" is the form without the
                    ' space.
                    FileExists = My.Computer.FileSystem.FileExists(FilePath1 & "\" & ThisFile)
                    If FileExists = True Then
                        AddTeamTagPairs()
                    Else
                        'THIS HANDLES SPLIT RAW TAG FILES
                        TeamNo1 = Right(ThisFile, 8)
                        TeamNo1 = Strings.Left(TeamNo1, 4)

                        ' The four-character code is looked up in TAGCOURSEPAIRS. The text after
                        ' the code and one separator is a comma list, and PointerB stays empty if
                        ' no entry matches.
                        PointerB = ""
                        '//////////////////////////////////////////////////////////////////////////////////
                        For S3 = 1 To UBound(TAGCOURSEPAIRS)
                            PointerB = TAGCOURSEPAIRS(S3)
                            If Strings.Left(PointerB, 4) = TeamNo1 Then
                                PointerB = Right(PointerB, Len(PointerB) - 5)
                                Exit For
                            End If
                            PointerB = ""
                        Next S3
                        '//////////////////////////////////////////////////////////////////////////////////
                        If PointerB <> "" Then

                            SplitScored = False

                            PointerC = ""
                            Course1 = Strings.Left(ThisFile, Len(ThisFile) - 4)
                            ' Each list item followed by a comma is tried as a suffix. The loop
                            ' ends when no comma remains or an item is empty.
                            While 1 = 1
                                S1 = InStr(1, PointerB, ",", CompareMethod.Text)
                                If S1 >= 2 Then
                                    PointerC = Strings.Left(PointerB, S1 - 1)
                                    PointerB = Right(PointerB, Len(PointerB) - S1)
                                    ' E.g. the item "A" checks for "12_____0345(A).txt".
                                    ThisFile = Course1 & "(" & PointerC & ").txt"
                                    FileExists = My.Computer.FileSystem.FileExists(FilePath1 & "\" & ThisFile)
                                    If FileExists = True Then
                                        AddTeamTagPairs()
                                        SplitScored = True
                                    End If
                                Else
                                    Exit While
                                End If
                            End While
                            ' One split file found counts as scored, so the warning below is
                            ' skipped.
                            If SplitScored = True Then Continue For

                        End If
                        '//////////////////////////////////////////////////////////////////////////////////
                        If SomeRawNotScored = False Then
                            ' SomeRawNotScored limits the warning to one message box per call.
                            LastMessage = "Some RAW files not scored." & vbCrLf & "Select all Tags and Rescore ALL Tags."
                            MESSAGEACTIVE = True
                            MsgBox(LastMessage)
                            SomeRawNotScored = True
                        End If
                    End If
                End If
            End If
        Next A

        Label3.Content = ""
        Label3.Visibility = Visibility.Hidden
        Label10.Visibility = Visibility.Hidden
        Label12.Visibility = Visibility.Hidden
        Label11.Visibility = Visibility.Hidden

        'HERE WE CHECK EACH COMBINATION OF TAG-TEAM PAIRS ************************************
        For I = 1 To UBound(TeamTagPairs)
            Test1 = TeamTagPairs(I)
            T = InStr(1, Test1, vbTab, CompareMethod.Text)
            If T > 1 Then
                TeamNo1 = Strings.Left(Test1, T - 1)
                For J = I To UBound(TeamTagPairs)
                    Test2 = TeamTagPairs(J)
                    T1 = InStr(1, Test2, vbTab, CompareMethod.Text)
                    If T1 > 1 Then
                        TeamNo2 = Strings.Left(Test2, T1 - 1)
                        If TeamNo2 = TeamNo1 And I <> J Then
                            X = Right(Test1, Len(Test1) - T)
                            T2 = InStr(1, X, vbTab, CompareMethod.Text)
                            ' Each entry splits on tabs: e.g. "7<tab>0345<tab>abcdXYZ" gives team
                            ' "7", tag "0345", and "XYZ" once four characters are dropped from the
                            ' third field.
                            TeamTrue = Right(X, Len(X) - T2 - 4)
                            X = Strings.Left(X, T2 - 1)
                            Test2 = Right(Test2, Len(Test2) - T1)
                            T1 = InStr(1, Test2, vbTab, CompareMethod.Text)
                            Test3 = Right(Test2, Len(Test2) - T1 - 4)
                            Test2 = Strings.Left(Test2, T1 - 1)
                            ' A team is flagged when two entries share the team and the third
                            ' field but carry different tags.
                            If X <> Test2 And TeamTrue = Test3 Then
                                'CREATE ARRAY OF TEAMS WITH MULTIPLE TAGS
                                If PointerA(UBound(PointerA)) <> TeamNo1 Then
                                    ' The inner loop stops after the first such partner, so each
                                    ' entry adds at most one flag.
                                    ReDim Preserve PointerA(UBound(PointerA) + 1)
                                    PointerA(UBound(PointerA)) = TeamNo1 & TeamTrue
                                    Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next J
            End If
        Next I
        If UBound(PointerA) > 0 Then Label4.Visibility = Visibility.Visible

        ' ScoreAll asks for a full rescore only when unscored files were found and EXPANDED is
        ' set.
        If SomeRawNotScored = True And EXPANDED = True Then ScoreAll = True

        SUBMESSAGE = "ReadTags.SearchForDiscrepancies"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
