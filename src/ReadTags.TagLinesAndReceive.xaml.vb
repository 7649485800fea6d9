' Loads tag-edit lines, rebuilds TAGFILE from tag lines and edit markers, caches scored and course
' files in RAM, and handles serial lines received from the interface. LoadEditTagLines fills
' EDITTAGLINES from an edit file, or copies TagFileRaw when there is none, and EditTag2TAGFILE
' then walks TagFileRaw and EDITTAGLINES side by side to write the merged result into TAGFILE.
' LoadScoredTag2RAM and LoadCourseTag2Ram fill ScoredRamLines, and reuse lines held in SavedScored
' or SavedCourse when the stored write time matches the file's. RXInterrupt takes one
' CRLF-terminated line off BUFFER and hands it to ProcessBuffer, which acts on FOUND, LOST or
' Connected messages and passes other lines to TagConnected while a tag is inserted. When
' ERRORTRAP is set, errors are skipped and logged once at the end through ADDtoLOG, with
' SUBMESSAGE naming the routine.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public Class ReadTags
    Inherits Window

    ''' <summary>
    ''' Both arrays keep slot 0 empty and hold lines from index 1, and EditedLines records the
    ''' numbers of the "Insert" lines, so every caller must start counting at 1.
    ''' </summary>
    Private Sub LoadEditTagLines()

        'load EDITTAGLINES from the edit file, or from the tag file if there is none

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' Reset first, so an early exit still leaves empty arrays and no stale edit markers.
        ReDim EDITTAGLINES(0)
        ReDim EditLinesRaw(0)
        EditedLines = ","
        EditedLineCount = 0

        'create EditFile full path name
        Dim underscorePos As Integer = InStr(CONDENSED, "_ ")
        ' Without the "_ " separator no edit file name can be built, and the arrays stay empty.
        If underscorePos = 0 Then Exit Sub

        ' The text after the two-character "_ " separator becomes the name; for example "abc_ 12"
        ' has length 7 and the separator at 4, so Right takes 7-4-1 = 2 characters, giving "12"
        ' and the file Edit12.txt.
        EditFile = Right(CONDENSED, Len(CONDENSED) - underscorePos - 1)
        EditFile = PARENTPATH & "\ScoredTags\Edit" & EditFile & ".txt"

        Dim lineCount As Integer
        If Not My.Computer. _
          FileSystem.FileExists(EditFile) Then

            'copy tagfile lines
            For lineCount = 1 To UBound(TagFileRaw)

                ' With no edit file, both arrays become copies of TagFileRaw from index 1, so the
                ' merge later finds no markers and keeps each line.
                ReDim Preserve EDITTAGLINES(UBound(EDITTAGLINES) + 1)
                EDITTAGLINES(UBound(EDITTAGLINES)) = TagFileRaw(lineCount)

                ReDim Preserve EditLinesRaw(UBound(EditLinesRaw) + 1)
                EditLinesRaw(UBound(EditLinesRaw)) = TagFileRaw(lineCount)
            Next

        Else

            lineCount = 0

            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, EditFile, OpenMode.Input)

            While Not EOF(READFILENUMBER)

                lineCount += 1
                CURRENT_LINE = LineInput(READFILENUMBER)
                If Strings.Left(CURRENT_LINE, 6) = "Insert" Then
                    EditedLineCount += 1
                    EditedLines = EditedLines & lineCount.ToString & ","
                End If
                REDIM PRESERVE EDITTAGLINES (UBOUND(EDITTAGLINES)+1)
                EDITTAGLINES (UBOUND(EDITTAGLINES)) = CURRENT_LINE
                ReDim Preserve EditLinesRaw(UBound(EditLinesRaw) + 1)
                EditLinesRaw(UBound(EditLinesRaw)) = CURRENT_LINE
            End While

            FileClose(READFILENUMBER)

        End If

        SUBMESSAGE = "ReadTags.LoadEditTagLines"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' TagFileRaw from index 2 is matched against EDITTAGLINES shifted by ZeroCount, the number of
    ''' extra entries that inserts have added; a matching first word keeps the tag line, "Delete"
    ''' drops it, and "Insert" adds the edit text without its marker.
    ''' </summary>
    Private Sub EditTag2TAGFILE()

        'rebuild TAGFILE from the tag file lines,
        'insert lines with "Insert" in EDITTAGLINES
        'delete lines with "Delete" in EDITTAGLINES

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Dim FILELINE As Integer
        Dim LOGCOUNT As Integer
        Dim thisLine As String
        Dim firstLine As String
        Dim deleteLine As String
        Dim insertLine As String
        Dim editLine As String
        ' Lines are written into the top slot and the array then grows, so entries sit at 1..n
        ' with an empty slot at n+1.
        Dim TAGFILETHISTEAMLINES(1) As String
        Dim ZeroCount As Integer

        ZeroCount = 0

        'now extract the edits
        For FILELINE = 2 To UBound(TagFileRaw)

            ' This stops the walk once the tag line number passes the edit list.
            If FILELINE > UBound(EDITTAGLINES) Then

                Exit For

            End If

            ' The first words are compared, not the whole lines, so a line with the same first
            ' word counts as unchanged.
            firstLine = FirstString(TagFileRaw(FILELINE))
            insertLine = EDITTAGLINES(FILELINE + ZeroCount)

            deleteLine = FirstString(insertLine)

            If firstLine = deleteLine Then

                TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES)) = TagFileRaw(FILELINE)
                ReDim Preserve TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES) + 1)

            Else

                If deleteLine = "Delete" Then

                    'skip the deleted line

                ElseIf deleteLine = "Insert" Then

                    ' Dropping the six-character "Insert" marker leaves the line text to store.
                    thisLine = EDITTAGLINES(FILELINE + ZeroCount)
                    thisLine = Right(thisLine, Len(thisLine) - 6)
                    TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES)) = thisLine
                    ReDim Preserve TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES) + 1)
                    ' Following "Insert" lines go in as a block, and each advances ZeroCount; the
                    ' first line without a marker ends the block.
                    For LOGCOUNT = FILELINE + ZeroCount + 1 To UBound(EDITTAGLINES)
                        editLine = EDITTAGLINES(LOGCOUNT)
                        If Strings.Left(editLine, 6) = "Insert" Then

                            editLine = Right(editLine, Len(editLine) - 6)
                            TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES)) = editLine
                            ReDim Preserve TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES) + 1)
                            ZeroCount += 1

                        ElseIf Strings.Left(editLine, 6) = "Delete" Then

                            ' A "Delete" right after inserts ends the block and drops the current
                            ' tag line.
                            ZeroCount += 1
                            Exit For

                        Else
                            ' A plain line after the inserts keeps the current tag line after the
                            ' inserted ones.
                            TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES)) = TagFileRaw(FILELINE)
                            ReDim Preserve TAGFILETHISTEAMLINES(UBound(TAGFILETHISTEAMLINES) + 1)
                            ZeroCount += 1
                            Exit For

                        End If

                    Next

                End If

            End If

            ' "END" ends the walk after the END line itself has been handled.
            If TagFileRaw(FILELINE) = "END" Then

                Exit For

            End If

        Next

        ' TAGFILE is resized so the copy below fits; it keeps one extra slot if that slot already
        ' holds a value.
        If UBound(TAGFILETHISTEAMLINES) < UBound(TAGFILE) Then

            insertLine = TAGFILE(UBound(TAGFILETHISTEAMLINES) + 1)
            If insertLine IsNot Nothing Then

                ReDim Preserve TAGFILE(UBound(TAGFILETHISTEAMLINES) + 1)

            Else

                ReDim Preserve TAGFILE(UBound(TAGFILETHISTEAMLINES))

            End If

        ElseIf UBound(TAGFILETHISTEAMLINES) > UBound(TAGFILE) Then

            ReDim Preserve TAGFILE(UBound(TAGFILETHISTEAMLINES))

        End If

        ' The shift by one puts merged entry k into TAGFILE(k+1), so 3 kept lines (UBound 4) fill
        ' TAGFILE(2..4) and TAGFILE(0) and TAGFILE(1) stay as they were.
        For FILELINE = 1 To UBound(TAGFILETHISTEAMLINES) - 1

            TAGFILE(FILELINE + 1) = TAGFILETHISTEAMLINES(FILELINE)

        Next

        ' This trims TAGFILE to end at the last merged line, dropping any old lines past it.
        ReDim Preserve TAGFILE(UBound(TAGFILETHISTEAMLINES))

        SUBMESSAGE = "ReadTags.EditTag2TAGFILE"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' This returns "END" unchanged; otherwise it returns the trimmed text before the first space
    ''' at or after position 2, or "" when there is no such space.
    ''' </summary>
    Private Function FirstString(ByVal source As String) As String

        FirstString = source

        If source = "END" Then Exit Function

        FirstString = ""

        ' The search starts at position 2, so a single leading space is passed over; " 12 x" gives
        ' " 12", trimmed to "12".
        Dim spacePos As Integer = InStr(2, source, " ")

        If spacePos <> 0 Then FirstString = Trim(Strings.Left(source, spacePos - 1))

    End Function

    ''' <summary>
    ''' The cache entry is matched by file name only, and its stored lines are reused only when the
    ''' saved FileTime equals the file's current write time.
    ''' </summary>
    Private Sub LoadScoredTag2RAM()

        ' LOAD SCOREDTAGS FILE INTO RAM IF NEW

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' A name without ".txt" is replaced by BYTE0 plus ".txt", not extended.
        If InStr(BYTE7, ".txt", CompareMethod.Text) = 0 Then

            BYTE7 = BYTE0 & ".txt"

        End If
        Dim LINENUMBER As Integer
        Dim MOVEFILE As Integer
        Dim theFound As Boolean = False
        BYTE9 = ""
        Dim RETURNOUT As Integer = 0

        ReDim ScoredRamLines(0)

        If My.Computer. _
        FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & BYTE7) Then

            BYTE9 = FileIO.FileSystem.GetFileInfo(
                    "ScoredTags\" & BYTE7).LastWriteTime.ToString

            'is this file in the saved list?

            For MOVEFILE = 1 To UBound(SavedScored)

                ' After Exit For, MOVEFILE still holds the index of the match, and the copy below
                ' depends on that.
                BYTE8 = SavedScored(MOVEFILE).FileName
                If BYTE8 = BYTE7 Then

                    RETURNOUT = MOVEFILE
                    BYTEA = SavedScored(MOVEFILE).FileTime
                    ' A name match with a different time keeps RETURNOUT, so the old cache slot is
                    ' reused instead of adding a new one.
                    If BYTEA = BYTE9 Then

                        theFound = True

                    End If
                    Exit For

                End If

            Next

            If theFound = True Then

                For LINENUMBER = 1 To UBound(SavedScored(MOVEFILE).FileLines)

                    BYTEA = SavedScored(MOVEFILE).FileLines(LINENUMBER)
                    ReDim Preserve ScoredRamLines(UBound(ScoredRamLines) + 1)
                    ScoredRamLines(UBound(ScoredRamLines)) = BYTEA

                Next

            Else

                ' A file that is not in the list yet gets a new slot at the end of SavedScored.
                If RETURNOUT = 0 Then

                    ReDim Preserve SavedScored(UBound(SavedScored) + 1)
                    RETURNOUT = UBound(SavedScored)

                End If

                SavedScored(RETURNOUT).FileName = BYTE7
                SavedScored(RETURNOUT).FileCourse = "ScoredTags"
                ReDim SavedScored(RETURNOUT).FileLines(0)

                ' The write time is read before the file is read and again after it, and the two
                ' values decide which FileTime is stored.
                BYTE8 = ""
                If My.Computer. _
                FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & BYTE7) Then

                    BYTE8 = FileIO.FileSystem.GetFileInfo(
                    PARENTPATH & "\ScoredTags\" & BYTE7).LastWriteTime.ToString

                End If

                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, PARENTPATH & "\ScoredTags\" & BYTE7, OpenMode.Input)

                While Not EOF(READFILENUMBER)

                    CURRENT_LINE = LineInput(READFILENUMBER)
                    ReDim Preserve ScoredRamLines(UBound(ScoredRamLines) + 1)
                    ScoredRamLines(UBound(ScoredRamLines)) = CURRENT_LINE
                    ReDim Preserve SavedScored(RETURNOUT).FileLines(
                        UBound(SavedScored(RETURNOUT).FileLines) + 1)
                    SavedScored(RETURNOUT).FileLines(UBound(SavedScored(RETURNOUT).FileLines)) = CURRENT_LINE

                End While

                FileClose(READFILENUMBER)

                BYTE9 = FileIO.FileSystem.GetFileInfo(
                PARENTPATH & "\ScoredTags\" & BYTE7).LastWriteTime.ToString
                If BYTE8 = BYTE9 Then

                    SavedScored(RETURNOUT).FileTime = "1/01/1900 11:00:00 AM"

                Else

                    SavedScored(RETURNOUT).FileTime = BYTE9

                End If

                SUBMESSAGE = "ReadTags.LoadScoredTag2RAM"
                If Err.Number <> 0 Then ADDtoLOG()

            End If

        End If

    End Sub

    ''' <summary>
    ''' THISFILENAME is split into a folder and a file name, and the cache entry must match both;
    ''' ScoreSummary.txt is never reused from the cache and is read again on every call.
    ''' </summary>
    Private Sub LoadCourseTag2Ram()

        'LOAD SCOREDTAGS OR SCORESUMMARY FILE INTO RAM IF NEW

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Dim LINENUMBER As Integer
        Dim MOVEFILE As Integer
        Dim RETURNOUT As Integer
        ' For "Course1\Tags.txt" the slash is at 8, so BYTE7 = "Tags.txt" and BYTE5 = "Course1".
        Dim slashlocation As Integer = InStrRev(THISFILENAME, "\", , CompareMethod.Text)
        BYTE7 = Right(THISFILENAME, Len(THISFILENAME) - slashlocation)
        Dim theFound As Boolean = False
        BYTE5 = Strings.Left(THISFILENAME, slashlocation - 1)
        BYTE9 = ""
        RETURNOUT = 0
        If My.Computer. _
        FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then

            BYTE9 = FileIO.FileSystem.GetFileInfo(
                    PARENTPATH & "\" & THISFILENAME).LastWriteTime.ToString

        End If
        'is this file in the saved list?
        For MOVEFILE = 1 To UBound(SavedCourse)

            BYTE8 = SavedCourse(MOVEFILE).FileName
            BYTE6 = SavedCourse(MOVEFILE).FileCourse
            If BYTE8 = BYTE7 And BYTE5 = BYTE6 Then

                RETURNOUT = MOVEFILE
                BYTEA = SavedCourse(MOVEFILE).FileTime
                ' This exits before the time check, so theFound stays False and the summary is
                ' reloaded from disk.
                If InStr(THISFILENAME, "ScoreSummary.txt", CompareMethod.Text) <> 0 Then Exit For
                If BYTEA = BYTE9 Then
                    theFound = True
                End If
                Exit For

            End If

        Next
        ReDim ScoredRamLines(0)
        If theFound = True Then

            For LINENUMBER = 1 To UBound(SavedCourse(RETURNOUT).FileLines)

                BYTEA = SavedCourse(RETURNOUT).FileLines(LINENUMBER)
                ReDim Preserve ScoredRamLines(UBound(ScoredRamLines) + 1)
                ScoredRamLines(UBound(ScoredRamLines)) = BYTEA

            Next

        Else

            ' A new cache slot is added only when no name and folder match exists; otherwise the
            ' matched slot is overwritten.
            If RETURNOUT = 0 Then

                ReDim Preserve SavedCourse(UBound(SavedCourse) + 1)
                RETURNOUT = UBound(SavedCourse)

            End If
            SavedCourse(RETURNOUT).FileName = BYTE7
            ' The time is stored before the read, so a later write to the file forces a reload.
            SavedCourse(RETURNOUT).FileTime = BYTE9
            SavedCourse(RETURNOUT).FileCourse = BYTE5
            ReDim SavedCourse(RETURNOUT).FileLines(0)
            If My.Computer. _
            FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then

                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, PARENTPATH & "\" & THISFILENAME,
                    OpenMode.Input)

                While Not EOF(READFILENUMBER)

                    CURRENT_LINE = LineInput(READFILENUMBER)
                    ReDim Preserve ScoredRamLines(UBound(ScoredRamLines) + 1)
                    ScoredRamLines(UBound(ScoredRamLines)) = CURRENT_LINE
                    ReDim Preserve SavedCourse(RETURNOUT).FileLines(UBound(SavedCourse(RETURNOUT).FileLines) + 1)
                    SavedCourse(RETURNOUT).FileLines(UBound(SavedCourse(RETURNOUT).FileLines)) = CURRENT_LINE

                End While

                FileClose(READFILENUMBER)

            End If

            SUBMESSAGE = "ReadTags.LoadCourseTag2Ram"
            If Err.Number <> 0 Then ADDtoLOG()

        End If

    End Sub

    ''' <summary>
    ''' Each call takes off at most one line; any other complete lines stay in BUFFER for later
    ''' calls.
    ''' </summary>
    Public Sub RXInterrupt()

        'capture serial inputs, one line at a time

        If ERRORTRAP Then
            On Error Resume Next
        End If

        Dim RXPOINTER As Integer

        ' With BUFFER = "FOUND" & vbCrLf & "LO" (length 9), the match is at 6, ReceivedLine
        ' becomes "FOUND" and BUFFER keeps Right(9-6-1) = "LO", so the two CRLF characters are
        ' dropped.
        RXPOINTER = InStr(1, BUFFER, vbCrLf, CompareMethod.Text)

        If RXPOINTER <> 0 Then

            ReceivedLine = Strings.Left(BUFFER, RXPOINTER - 1)
            BUFFER = Right(BUFFER, Len(BUFFER) - RXPOINTER - 1)
            ProcessBuffer()

        ElseIf ROGAINE_ID.Label1.Visibility = Visibility.Visible Then

            ' With no full line yet, a "^" in the partial buffer is enough to hide the label.
            If InStr(1, BUFFER, "^", CompareMethod.Text) <> 0 Then ROGAINE_ID.Label1.Visibility = Visibility.Hidden

        End If

        SUBMESSAGE = "ReadTags.RXInterrupt"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Checks are made in order, and the first match wins: FOUND, then LOST, then Connected, then
    ''' any other line while a tag is inserted; CompareMethod.Text makes each match
    ''' case-insensitive.
    ''' </summary>
    Public Sub ProcessBuffer()

        'program interupt driven. Called after a line-delimeted string is received

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' This is cleared first, so the loop below repeats only when TagConnected sets it again.
        DONEXTINLOOP = False

        CURRENT_LINE = StripLeadingSpaces(ReceivedLine)
        If CURRENT_LINE = "" Then
            Exit Sub
        End If
        If InStr(1, CURRENT_LINE, "FOUND", CompareMethod.Text) <> 0 Then
            TAGINSERTED = True
            If ScannerFound Then

                ' In states 21 and 24 a FOUND hands control back through ReturnFromField, and in
                ' state 23 with the field window open it is ignored.
                If STATECOUNTER = 21 Or STATECOUNTER = 24 Then
                    ReturnFromField()
                    Exit Sub
                End If
                If STATECOUNTER = 23 And FIELDOPEN Then Exit Sub
                ScannerFound = False
                If FIELDOPEN Then Field_Window.Close()

            End If

            DoingManual = False
            STATECOUNTER = 10

            ' State 10 is set before TagConnected runs, either now or later through Timer3 when
            ' rescoring is scrolling.
            If ScrollRescoring Then Timer3.IsEnabled = True Else TagConnected()

        ElseIf InStr(1, CURRENT_LINE, "LOST", CompareMethod.Text) <> 0 Then

            TAGINSERTED = False
            If ScannerFound Then 'detected when MAIN2 is looking for scanner, got field insert

                ' In state 160 a LOST during the scanner search leaves Label11 unchanged.
                If STATECOUNTER <> 160 Then
                    Label11.Content = "Re-checking - "
                    If FIELDOPEN Then Label11.Content = "Close FieldScanner"
                    Label11.Visibility = Visibility.Hidden
                End If


            ElseIf DoingManual Then

                STATECOUNTER = 0

            Else

                ' Both branches set 180, so every LOST that gets here moves to state 180 before
                ' TagConnected runs.
                If STATECOUNTER = 190 Or STATECOUNTER = 0 Then STATECOUNTER = 180 Else STATECOUNTER = 180
                DONEXTINLOOP = False
                TagConnected()

            End If

        ElseIf InStr(1, CURRENT_LINE, "Connected", CompareMethod.Text) <> 0 Then

            ROGAINE_ID.Label1.Visibility = Visibility.Hidden
            ' The announcement is made only on the first Connected after INTERFACEFOUND was False.
            If INTERFACEFOUND = False Then SPEAK("Foundinterface")
            INTERFACEFOUND = True
            Delay(20)
            DONEXTINLOOP = False
            ' "*T" is sent back to the interface after a short delay.
            OUTPUT_LINE = "*T"
            SendLine()

        ElseIf TAGINSERTED = True Then

            DONEXTINLOOP = False
            TagConnected()

            ' TagConnected is called again for as long as it sets DONEXTINLOOP, so one received
            ' line can drive several state steps.
            While DONEXTINLOOP = True

                TagConnected()

            End While

            SUBMESSAGE = "ReadTags.ProcessBuffer"
            If Err.Number <> 0 Then ADDtoLOG()

        End If

    End Sub

    ''' <summary>
    ''' Timer6 is stopped and disabled before printing, so its next tick does not print the team
    ''' result again.
    ''' </summary>
    Private Sub DelayPrint()

        PrintTheTeam = False
        Timer6.Stop()
        Timer6.IsEnabled = False
        PrintTagTeamResult()

    End Sub

End Class
