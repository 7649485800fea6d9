' Deletes scoring output under PARENTPATH and prints a scored tag file. MnuDeleteSummaries_Click
' removes summary files, builds a list of tag keys from TAGRAMFILE, and deletes ScoredTags files
' whose first 11 characters match no key. MnuDeleteAllScores_Click empties the Course and
' ScoredTags directories, optionally keeping files whose names start with EDIT. PrintScoredFile
' loads a ScoredTags file into TAGLINES and then calls PrintWriteFile, which sends those lines
' through SENDPRINT with page headers. Both delete routines end by calling ListScoredDirectory and
' FindFileChanges, and every routine logs through ADDtoLOG if Err is set.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private Sub MnuDeleteSummaries_Click()
        '================================
        '      deletes all score summaries though keeps scoredTags directory files

        If ERRORTRAP Then On Error Resume Next
        Dim Parent As String = ""
        Label10.Visibility = Windows.Visibility.Visible
        Label10.Content = " WORKING - -"
        RogaineID.DoEvents()
        ' Index 0 stays empty, so the key search further down starts at 1.
        ReDim TagsWithScores(0)
        Dim MinimalName As String
        Dim TagName As String
        Dim Count, X, SlashPos As Integer
        Dim TagVerify As String
        Dim DeleteList As String
        Dim Found As Boolean
        Dim StartCharacter As Integer
        ' The first four entries of TAGRAMFILE, indexes 0 to 3, are skipped.
        StartCharacter = 4
        'Parse array by tagname. R and S are normally together.
        For X = StartCharacter To UBound(TAGRAMFILE)
            CURRENT_LINE = TAGRAMFILE(X)
            StripToTab()
            ' The trimmed first field is kept in BYTE2, and the second StripToTab call leaves the
            ' next field in BYTE0. The END: test uses the untrimmed value.
            BYTE2 = Trim(BYTE0)
            If BYTE0 = "END:" Then Exit For
            StripToTab()
            If BYTE0 <> "" Then
                ' Builds the key from the second field, padded or cut to 7 characters with
                ' underscores, followed by the first field. For example, fields "ABCD" and "1234"
                ' give "1234___ABCD", which is 11 characters, the length compared further down.
                TagName = Microsoft.VisualBasic.Left(BYTE0 & "_______", 7) & BYTE2
                ReDim Preserve TagsWithScores(UBound(TagsWithScores) + 1)
                TagsWithScores(UBound(TagsWithScores)) = TagName
            End If
        Next
        TagName = ""

        ' Only the last path segment is tested. The COURSE and SCOREDTAGS prefixes are matched
        ' case-insensitively here.
        For Each DirPath In FileIO.FileSystem.GetDirectories(PARENTPATH)
            SlashPos = InStrRev(DirPath, "\")
            TagVerify = Microsoft.VisualBasic.Right(DirPath, Len(DirPath) - SlashPos)
            If UCase(Microsoft.VisualBasic.Left(TagVerify, 6)) = "COURSE" Then
                ' Parent ends up holding the last directory matched by either test, and the
                ' deletion pass further down looks only in that directory.
                Parent = PARENTPATH & "\" & TagVerify
                Dim UniqueTagDirList() = Directory.GetFiles(DirPath)
                For Each FilePath In UniqueTagDirList
                    ' The test runs on the whole upper-cased path, so the text can match anywhere
                    ' in it.
                    If InStr(1, UCase(FilePath), "SCORESUMMARY.TXT") Then
                        System.IO.File.SetAttributes(FilePath, IO.FileAttributes.Normal)
                        FileIO.FileSystem.DeleteFile(FilePath)
                    End If
                Next
            End If
            TagName = ""
            If UCase(Microsoft.VisualBasic.Left(TagVerify, 10)) = "SCOREDTAGS" Then
                Parent = PARENTPATH & "\" & TagVerify
                Dim UniqueTagDirList() = Directory.GetFiles(DirPath)
                For Each FilePath In UniqueTagDirList
                    If InStr(1, UCase(FilePath), "SCORESUMMARY.TXT") Then
                        System.IO.File.SetAttributes(FilePath, IO.FileAttributes.Normal)
                        FileIO.FileSystem.DeleteFile(FilePath)
                    Else
                        SlashPos = InStrRev(FilePath, "\")
                        TagName = Microsoft.VisualBasic.Right(FilePath, Len(FilePath) - SlashPos)
                        ' Each file in ScoredTags that is not a summary is appended to a
                        ' comma-separated list of bare file names. MinimalName starts as Nothing,
                        ' which Len and concatenation treat as empty.
                        MinimalName = MinimalName & TagName & ","
                    End If
                Next
            End If
        Next
        DeleteList = ""
        If Len(MinimalName) > 1 Then
            Do
                ' The search for a comma starts at position 15, so each entry is taken as running
                ' to the first comma after its 14th character.
                Count = InStr(15, MinimalName, ",")
                If Count = 0 Then Exit Do
                TagName = Microsoft.VisualBasic.Left(MinimalName, Count - 1)
                MinimalName = Microsoft.VisualBasic.Right(MinimalName, Len(MinimalName) - Count)
                'if count = 0 there is only one record left. ?ignored.
                TagVerify = Microsoft.VisualBasic.Left(TagName, 11)
                Found = False
                For X = 1 To UBound(TagsWithScores)
                    If TagsWithScores(X) = TagVerify Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found = False Then DeleteList = DeleteList & TagName & ","
            Loop Until MinimalName = ""
        End If
        If DeleteList <> "" Then
            ' The leading comma puts every entry between two commas, so the ",name," search below
            ' matches whole names only.
            DeleteList = "," & DeleteList
            Dim UniqueTagDirList() = Directory.GetFiles(Parent)
            Do
                Count = InStr(15, DeleteList, ",")
                ' The loop stops once only the single leading comma remains.
                If Microsoft.VisualBasic.Len(DeleteList) < 3 Then Exit Do
                Found = False
                For Each FilePath In UniqueTagDirList
                    Count = InStrRev(FilePath, "\")
                    MinimalName = Microsoft.VisualBasic.Right(FilePath, Len(FilePath) - Count)
                    ' The match ignores case.
                    Count = InStr(1, DeleteList, "," & MinimalName & ",", vbTextCompare)
                    If Count Then
                        ' Removes the leading comma and the name, and keeps the trailing comma as
                        ' the next entry's leading comma. For example, ",A.txt,B.txt," with name
                        ' A.txt gives Count 1, and Right(13-1-5) leaves ",B.txt,".
                        DeleteList = Microsoft.VisualBasic.Left(DeleteList, Count - 1) & Microsoft.VisualBasic.Right(DeleteList, Len(DeleteList) - Count - 0 - Microsoft.VisualBasic.Len(MinimalName))
                        FileIO.FileSystem.DeleteFile(FilePath)
                        Found = True
                    End If
                Next
                ' The same file array is scanned again until a full pass deletes nothing.
                If Not Found Then Exit Do
            Loop
        End If
        ListScoredDirectory()
        Label10.Visibility = Windows.Visibility.Hidden
        Label10.Content = ""
        SPEAK("ding")
        FindFileChanges()
        ' The prompt is suppressed while RESCOREALL is set.
        If RESCOREALL = False Then
            MESSAGEACTIVE = True
            MsgBox("Summary files deleted. Re-score all Tags.")
        End If

        ' SUBMESSAGE names the routine for the log entry.
        SUBMESSAGE = "ReadTags.MnuDeleteSummaries_Click"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' The handler only forwards the click, so the routine can also be called directly.
    ''' </summary>
    Private Sub MnuDeleteAllScores_ClickHandler() Handles MnuDeleteAllScores.Click
        MnuDeleteAllScores_Click()
    End Sub

    Private Sub MnuDeleteAllScores_Click()
        '=====================================
        '       delete all score files
        '=================================
        If ERRORTRAP Then On Error Resume Next
        LastMessage = "This will remove all manual changes. Continue?"
        MESSAGEACTIVE = True
        Reply = MsgBox("This will remove all manual changes. " & vbCrLf & "If in doubt, Cancel this message and use HELP from the Menu." & vbCrLf & "Continue anyway? If so, you must re-score all Tags afterwards.", vbOKCancel, "REMOVING SCORED RESULTS.")
        ' Nothing is deleted if the user cancels.
        If Reply = vbCancel Then Exit Sub

        Label1.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Colors.Black.R, Colors.Black.G, Colors.Black.B))
        Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Colors.White.R, Colors.White.G, Colors.White.B))
        Label1.Text = "WAIT - - -"
        RogaineID.DoEvents()
        ReDim ScoredTagsDirList(0)
        Dim FILE As String
        Dim TagName As String
        Dim Count As Integer
        Dim R As String = ""
        Dim EditPaths As String = ""
        For Each X In FileIO.FileSystem.GetDirectories(PARENTPATH)
            Count = InStrRev(X, "\")
            FILE = Microsoft.VisualBasic.Right(X, Len(X) - Count)
            ' This prefix test is case-sensitive, unlike the one in MnuDeleteSummaries_Click.
            ' Every file in a Course directory is deleted.
            If Microsoft.VisualBasic.Left(FILE, 6) = "Course" Then
                Dim UniqueTagDirList() = Directory.GetFiles(X)
                For Each Filex In UniqueTagDirList
                    System.IO.File.SetAttributes(Filex, IO.FileAttributes.Normal)
                    FileIO.FileSystem.DeleteFile(Filex)
                Next
            End If
            If Microsoft.VisualBasic.Left(FILE, 10) = "ScoredTags" Then
                Dim UniqueTagDirList() = Directory.GetFiles(X)
                For Each Filex In UniqueTagDirList
                    System.IO.File.SetAttributes(Filex, IO.FileAttributes.Normal)
                    Count = InStrRev(Filex, "\")
                    TagName = Microsoft.VisualBasic.Right(Filex, Len(Filex) - Count)
                    ' Files whose names start with EDIT, in any case, are kept for now. Their
                    ' names go into R, separated by ", ", and their full paths go into EditPaths,
                    ' separated by tabs, in the same order.
                    If Microsoft.VisualBasic.UCase(Microsoft.VisualBasic.Left(TagName, 4)) = "EDIT" Then
                        R = R & TagName & ", "
                        EditPaths = EditPaths & Filex & vbTab
                    Else
                        FileIO.FileSystem.DeleteFile(Filex)
                    End If
                Next
            End If
        Next
        If R <> "" Then
            MESSAGEACTIVE = True
            LastMessage = "Some Punch Sequence editing has occurred in these tags." & vbCrLf & R & vbCrLf & "Normally you would want to keep these. Click 'YES' to keep, or 'NO' to delete."
            Reply = (MsgBox(LastMessage, vbYesNo + MsgBoxStyle.Information, "KEEP PUNCH INSERTIONS?"))
            If Reply = vbNo Then
                Dim PARFILE As String
                Do
                    ' Takes one name off the front of R. For example, "EDIT1, EDIT2, " gives Count
                    ' 6, and Right(14-6-1) leaves "EDIT2, ".
                    Count = InStr(R, ", ")
                    If Count = 0 Then Exit Do
                    TagName = Microsoft.VisualBasic.Left(R, Count - 1)
                    R = Microsoft.VisualBasic.Right(R, Len(R) - Count - 1)
                    ' The path is taken from the kept files' full paths, in the same order as R, so
                    ' each file is deleted from the directory it was collected from.
                    Count = InStr(EditPaths, vbTab)
                    PARFILE = Microsoft.VisualBasic.Left(EditPaths, Count - 1)
                    EditPaths = Microsoft.VisualBasic.Mid(EditPaths, Count + 1)
                    FileIO.FileSystem.DeleteFile(PARFILE)
                Loop
            End If
        End If
        ' The lime label replaces the black WAIT label once deletion is done.
        Label1.Text = "Scored records deleted."
        Label1.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Colors.Lime.R, Colors.Lime.G, Colors.Lime.B))
        Label1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Colors.Black.R, Colors.Black.G, Colors.Black.B))
        ListScoredDirectory()
        SPEAK("ding")
        FindFileChanges()
        MESSAGEACTIVE = True
        MsgBox("All scored results deleted. Re-score all, then redo manual modifications.")
        SUBMESSAGE = "ReadTags.MnuDeleteAllScores_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Prints TAGLINES, which PrintScoredFile fills first. The print buffers are cleared, and
    ''' ALLOCATED is resized to match TAGGFILE.
    ''' </summary>
    Private Sub PrintWriteFile()
        '==============================
        '    prints the current scored and/or unscored data
        If ERRORTRAP Then On Error Resume Next
        ReDim DEBUGPRINTLINES(0)
        ReDim ALLOCATED(UBound(TAGGFILE))
        ReDim PRINTBUFFER(0)

        STORERESULTS = True
        LoadPrinterChoices()
        Dim STRINGLENGTH As Integer
        Dim PRINTERID As String
        Dim FORMLINES As String
        ' When printers are listed, the one at PRINTERINDEX is selected if it is installed. The
        ' index then advances and wraps to 1, so successive prints rotate through the list. For
        ' example, with UBound 3, index 3 becomes 1.
        If UBound(PRINTERLIST) > 0 Then
            PRINTERID = PRINTERLIST(PRINTERINDEX)
            For Each A In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                FORMLINES = A
                If PRINTERID = FORMLINES Then
                    RogaineID.MyPrinter = FORMLINES
                    LoadPrinterChoices()
                    Exit For
                End If
            Next
            PRINTERINDEX += 1
            If PRINTERINDEX > UBound(PRINTERLIST) Then
                PRINTERINDEX = 1
            End If
        End If
        LineCount = 0
        PageCount = 0
        ExtraLines = 2
        '       Added in 29.4.0
        FORMLINES = FormLinesPerPage
        ' "Auto" is treated as 72 lines for the page count.
        If FORMLINES = "Auto" Then FORMLINES = "72"
        ' Two lines per page are reserved. For example, UBound(TAGLINES) 150 with 72 lines per
        ' page gives 150/70 = 2.14, which rounds up to 3 pages.
        STRINGLENGTH = Math.Ceiling(UBound(TAGLINES) / (Val(FORMLINES) - ExtraLines))
        ' 0 - Int(0 - x) also rounds up, so the whole number already in STRINGLENGTH passes
        ' through unchanged.
        TotalPages = 0 - Int(0 - STRINGLENGTH)
        HeaderLine = Chr(9) & FileLine & Chr(9) & Chr(9) & "CRS " & CURRENTCOURSE & Chr(9) & Chr(9) & "PAGE " & Str(PageCount + 1L) & " of " & Str(TotalPages)
        ' With a BasisLine, the header shows FileLine and the course. Without one, TAGLINES(1) is
        ' the title. In both cases, printing of the body starts at TAGLINES(2).
        If Not BasisLine = "" Then
            SENDPRINT(BasisLine)
            LineCount += 1
            SENDPRINT(HeaderLine)
            LineCount += 1
            '       blank line for spacing.
            SENDPRINT("")
            LineCount += 1
        Else
            HeaderLine = Chr(9) & TAGLINES(1) & Chr(9) & "PAGE " & Str(PageCount + 1L) & " of " & Str(TotalPages)
            SENDPRINT(HeaderLine)
            LineCount += 1
            '       blank line for spacing.
            SENDPRINT("")
            LineCount += 1
        End If

        For I = 2 To UBound(TAGLINES)
            CURRENT_LINE = Chr(9) & TAGLINES(I)
            'Until 29.5.1 Writer did not see NewLine as a separate line, but expects it to be.
            If InStr(1, TAGLINES(I), vbCr, 1) Then LineCount += 1
            SENDPRINT(CURRENT_LINE)

            LineCount += 1

            ' A remainder of 1 is also accepted, because the carriage-return case can step
            ' LineCount past an exact multiple. For example, with 72 lines per page, 71 + 2 = 73
            ' still breaks. The divisor comes from FormLinesPerPage itself, not from the adjusted
            ' FORMLINES.
            If LineCount Mod (Val(FormLinesPerPage)) = 0 Or LineCount Mod (Val(FormLinesPerPage)) = 1 Then ' new page
                ' Each new page starts with four lines: BasisLine, a blank line, a header using
                ' CONDENSED, and a blank line. All four are counted.
                NEXTPAGE()
                '                   change 14/11/2015 to clarify what is line 69.
                PageCount += 1
                HeaderLine = Chr(9) & CONDENSED & Chr(9) & Chr(9) & "CRS " & CURRENTCOURSE & Chr(9) & Chr(9) & "PAGE " & Str(PageCount + 1L) & " of " & Str(TotalPages)
                SENDPRINT(BasisLine)
                LineCount += 1
                '   blank line
                SENDPRINT("")
                LineCount += 1

                SENDPRINT(HeaderLine)
                LineCount += 1
                '   blank line
                SENDPRINT("")
                LineCount += 1
            End If
        Next
        ' The trailing blank line is sent before ENDPRINT and DoDummyPrint finish the job.
        SENDPRINT("")
        ENDPRINT()
        DoDummyPrint()
        SPEAK("Ding")

        SUBMESSAGE = "ReadTags.PrintWriteFile"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub PrintScoredFile()
        '============================
        '   Starts printing file.
        If ERRORTRAP Then On Error Resume Next
        Dim ParentFILE As String
        Dim TempLine As String = FileLine
        Dim TxtFile As String
        Dim SpacePos As Integer
        '   INITIAL LINE MAY CONTAIN A NUMBER of records SCANNED.
        SpacePos = InStr(1, FileLine, Chr(32), CompareMethod.Text)
        If SpacePos Then
            TempLine = Microsoft.VisualBasic.Left(TempLine, SpacePos - 1) & Microsoft.VisualBasic.Right(TempLine, Len(TempLine) - SpacePos)
        End If
        ' The file is looked up first under its FileLine name. If that fails, FNQprintfile with
        ' .txt is tried.
        ParentFILE = PARENTPATH & "\" & "ScoredTags" & "\" & FileLine
        READFILENUMBER = FreeFile()
        ReDim TAGLINES(0)
        Dim FILE As String
        ' Dir returns the matching name, or an empty string if there is none, so a mismatch means
        ' the file was not found under that name.
        FILE = Dir(ParentFILE, FileAttribute.Normal)
        If FILE <> FileLine Then
            TxtFile = FNQprintfile & ".txt"
            ParentFILE = PARENTPATH & "\" & "ScoredTags" & "\" & TxtFile
            FILE = Dir(ParentFILE, FileAttribute.Normal)
            If FILE <> TxtFile Then
                MESSAGEACTIVE = True
                MsgBox("Can't open file Scoredtags\" & FileLine)
                Exit Sub
            Else
                ' FileLine takes the fallback name, which then appears in the printed header.
                FileLine = TxtFile
            End If
        End If
        ' Every line is appended from index 1 on, leaving TAGLINES(0) empty.
        FileOpen(READFILENUMBER, ParentFILE, OpenMode.Input)
        Do Until EOF(READFILENUMBER)
            CURRENT_LINE = LineInput(READFILENUMBER)
            ReDim Preserve TAGLINES(UBound(TAGLINES) + 1)
            TAGLINES(UBound(TAGLINES)) = CURRENT_LINE
        Loop
        FileClose(READFILENUMBER)
        ' On the basic form, the file is printed only while BASIC_READER.Frame1 is hidden.
        ' Otherwise the lines are loaded but not printed.
        If BASICFORM Then
            If BASIC_READER.Frame1.Visibility = Windows.Visibility.Hidden Then
                PrintWriteFile()
            End If
        Else
            PrintWriteFile()
        End If

        SUBMESSAGE = "ReadTags.PrintScoredFile"
        If Err.Number Then ADDtoLOG()
    End Sub

End Class
