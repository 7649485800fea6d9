' Text-parsing helpers and in-memory line buffers for the punch, tag and score files.
' ReadPunchFile2RAM and ReadTagFile2RAM load PunchNums.txt and TagNums.txt into arrays starting at
' index 1 and set NEWFILE when the file is absent. The Print*RamFile routines append WRITE_LINE to
' those buffers, and the Write* routines flush them to disk, adding START:/END: framing only when
' NEWFILE is set. The field parsers consume text from the shared CURRENT_LINE and return it in
' BYTE0 or STRIPPEDSTRING, so callers set CURRENT_LINE first and each call advances it.
Option Strict Off
Option Explicit On

Partial Module Code

    ''' <summary>
    ''' Returns the first run of letters and digits in the input. For example, "  -12ab cd" skips "
    ''' -", copies "12ab" with its original case, and stops at the space.
    ''' </summary>
    Public Function ExtractAlphaNumeric(ByVal team_in As String) As String
        Dim team_out As String
        team_out = ""
        If team_in <> "" Then
            Do
                ' Leading characters are dropped until the first one is a digit 1 through 9 or a
                ' letter of either case.
                If (Asc(Left(team_in, 1)) > Asc("0") And Asc(Left(team_in, 1)) < Asc(":")) Or (Asc(UCase(Left(team_in, 1))) > Asc("@") And Asc(UCase(Left(team_in, 1))) < Asc("[")) Then Exit Do
                team_in = Right(team_in, Len(team_in) - 1)
            Loop Until Len(team_in) = 0
            ' OrElse short-circuits, so Asc is never called on an empty string. The run stops at
            ' any character outside "0".."Z" (compared in upper case) or in the punctuation gap
            ' between "9" and "A".
            Do Until team_in = "" OrElse ((Asc(Left(team_in, 1)) < Asc("0")) Or (Asc(UCase(Left(team_in, 1))) > Asc("Z"))) OrElse ((Asc(Left(team_in, 1)) < Asc("A")) And (Asc(Left(team_in, 1)) > Asc("9")))
                team_out = team_out & Left(team_in, 1)
                team_in = Right(team_in, Len(team_in) - 1)
            Loop
        End If
        Return team_out
    End Function

    ''' <summary>
    ''' Tests only the first character, case-insensitively. Parentheses also count as letters, so
    ''' GetNextNumOrLetter starts a token at "(" or ")".
    ''' </summary>
    Public Function IsCharLetter(ByVal char_in As String) As Boolean
        IsCharLetter = False
        If char_in <> "" Then
            If char_in = "(" Or char_in = ")" Then
                IsCharLetter = True
            Else
                If (Asc(UCase(char_in)) <= Asc("Z") And Asc(UCase(char_in)) >= Asc("A")) Then IsCharLetter = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns the last four characters into a base-50 number, each weighted by its distance from
    ''' "0". "0".."Z" map to 0..42, below 50, so equal-length strings rank in character order.
    ''' Strings that differ only before their last four characters tie.
    ''' </summary>
    Public Function AlphaRank(ByVal stringin As String) As Long
        Dim tempstring2 As String
        Dim multiplier As Long
        Dim stringlength As Integer
        Dim L As Integer
        ' When ERRORTRAP is set, errors are suppressed and reported afterwards by ADDtoLOG under
        ' SUBMESSAGE. The same pattern recurs in the other routines.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim message As String
        message = "Code.AlphaRank " + stringin + ". "
        tempstring2 = stringin
        stringlength = Len(stringin)
        If stringlength > 4 Then
            tempstring2 = Right(tempstring2, 4)
        End If
        stringlength = Len(tempstring2)
        multiplier = 1
        AlphaRank = 0
        If Len(stringin) > 0 Then
            For L = 1 To stringlength
                ' For "AB1": "1" gives 1*1, "B" gives 18*50 = 900, and "A" gives 17*2500 = 42500,
                ' for a total of 43401. Characters below "0" contribute negative amounts.
                AlphaRank = AlphaRank + multiplier * (Asc(UCase(Right(tempstring2, 1))) - Asc("0"))
                multiplier = multiplier * 50
                tempstring2 = Left(tempstring2, Len(tempstring2) - 1)
            Next L
        End If
        SUBMESSAGE = message
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Function

    ''' <summary>
    ''' The top slot of each RAM buffer is kept empty as the next write position. WRITE_LINE fills
    ''' it, then the array grows by one, so writers loop only to UBound - 1.
    ''' </summary>
    Public Sub PrintPunchRamFile()
        PUNCHRAMFILE(UBound(PUNCHRAMFILE)) = WRITE_LINE
        ReDim Preserve PUNCHRAMFILE(UBound(PUNCHRAMFILE) + 1)
    End Sub

    Public Sub PrintTagRamFile()
        TAGRAMFILE(UBound(TAGRAMFILE)) = WRITE_LINE
        ReDim Preserve TAGRAMFILE(UBound(TAGRAMFILE) + 1)
    End Sub

    Public Sub PrintScoreRamFile()
        SCORERAMFILE(UBound(SCORERAMFILE)) = WRITE_LINE
        ReDim Preserve SCORERAMFILE(UBound(SCORERAMFILE) + 1)
    End Sub

    ''' <summary>
    ''' Here the array grows first and then the top slot is filled, so WRITEFILE's last element
    ''' holds the newest line and there is no empty slot.
    ''' </summary>
    Public Sub Print2WriteFile()
        ReDim Preserve WRITEFILE(UBound(WRITEFILE) + 1)
        WRITEFILE(UBound(WRITEFILE)) = LINECONTENTS
    End Sub

    Public Sub WriteScoreFile()
        Dim L As Integer
        Call OpenWriteFile(THISFILENAME)
        For L = 1 To UBound(SCORERAMFILE) - 1
            BYTE8 = SCORERAMFILE(L)
            ' Any line containing "NUMBER OF LINES", in any case, is rewritten in the buffer and
            ' in the file to count the lines before it. At L = 5 it becomes " NUMBER OF LINES IS
            ' 4".
            If InStr(BYTE8, "NUMBER OF LINES", CompareMethod.Text) Then
                SCORERAMFILE(L) = " NUMBER OF LINES IS " + (L - 1).ToString
            End If
            Print(WRITEFILENUMBER, SCORERAMFILE(L) + Chr(13) + Chr(10))
        Next L
        FileClose(WRITEFILENUMBER)
    End Sub

    ''' <summary>
    ''' NEWFILE is shared with ReadPunchFile2RAM, so ReadTagFile2RAM must be the most recent read
    ''' before this call. A file that already existed was read with its header and END: line, so the
    ''' framing is written only for a new file.
    ''' </summary>
    Public Sub WriteTagSourceFile()
        Dim L As Integer
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Call OpenWriteFile("TagNums.txt")
        If NEWFILE = True Then
            WRITE_LINE = "TagID" & Chr(9) & "TEAM" & Chr(9) & "CLASS" & Chr(9) & "COURSE"
            Print(WRITEFILENUMBER, WRITE_LINE + Chr(13) + Chr(10))
            WRITE_LINE = ""
            Print(WRITEFILENUMBER, WRITE_LINE + Chr(13) + Chr(10))
            WRITE_LINE = "START:"
            Print(WRITEFILENUMBER, WRITE_LINE + Chr(13) + Chr(10))
        End If
        For L = 1 To UBound(TAGRAMFILE) - 1
            BYTE8 = TAGRAMFILE(L)
            Print(WRITEFILENUMBER, TAGRAMFILE(L) + Chr(13) + Chr(10))
        Next L
        If NEWFILE = True Then
            WRITE_LINE = "END:"
            Print(WRITEFILENUMBER, WRITE_LINE + Chr(13) + Chr(10))
        End If
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "Code.WriteTagSourceFile"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Same flow as WriteTagSourceFile, but the header lines carry their own CR LF. NEWFILE must
    ''' come from ReadPunchFile2RAM.
    ''' </summary>
    Public Sub WritePunchSourceFile()
        Dim L As Integer
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Call OpenWriteFile("PunchNums.txt")
        If NEWFILE = True Then
            WRITE_LINE = "CPID" & Chr(9) & "CPNUM" & Chr(9) & "Points" & Chr(9) & "Status" & Chr(13) & Chr(10)
            Print(WRITEFILENUMBER, WRITE_LINE)
            WRITE_LINE = Chr(13) & Chr(10)
            Print(WRITEFILENUMBER, WRITE_LINE)
            WRITE_LINE = "START:" & Chr(13) & Chr(10)
            Print(WRITEFILENUMBER, WRITE_LINE)
        End If
        For L = 1 To UBound(PUNCHRAMFILE) - 1
            Print(WRITEFILENUMBER, PUNCHRAMFILE(L) + Chr(13) + Chr(10))
        Next L
        If NEWFILE = True Then
            WRITE_LINE = "END:" + Chr(13) + Chr(10)
            Print(WRITEFILENUMBER, WRITE_LINE)
        End If
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "Code.WritePunchSourceFile"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Reloads PunchNums.txt into PUNCHLINES and PUNCHRAMFILE from index 1. If the file is absent,
    ''' it sets NEWFILE and leaves each array at UBound 1 with one empty slot, so the writer outputs
    ''' no rows.
    ''' </summary>
    Public Sub ReadPunchFile2RAM()
        Dim punchfilename As String
        Dim L As Integer
        If ERRORTRAP Then
            On Error Resume Next
        End If
        NEWFILE = False
        ReDim PUNCHLINES(1)
        ReDim PUNCHRAMFILE(1)
        FILEOPENED = False
        punchfilename = PARENTPATH & "\PunchNums.txt"
        ' Dir returns the bare file name when the file exists, so an upper-case comparison decides
        ' whether it is there.
        punchfilename = Dir(punchfilename) ' String representing the only file name.
        If UCase(punchfilename) = "PUNCHNUMS.TXT" Then
            FILEOPENED = True
        Else
            FILEOPENED = False
        End If
        If FILEOPENED = True Then
            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, PARENTPATH + "\PunchNums.txt", OpenMode.Input)
            L = 1
            ' Each line goes into both arrays, which grow together. Reading stops after a line
            ' beginning "END:", which is kept, and ENDLINE records its index.
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                If Left(CURRENT_LINE, 4) = "END:" Then ENDLINE = L
                PUNCHLINES(L) = CURRENT_LINE
                ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
                PUNCHRAMFILE(L) = CURRENT_LINE
                ReDim Preserve PUNCHRAMFILE(UBound(PUNCHRAMFILE) + 1)
                L = L + 1
                If Left(CURRENT_LINE, 4) = "END:" Then Exit Do
            Loop
            FileClose(READFILENUMBER)
        Else
            NEWFILE = True
        End If
        SUBMESSAGE = "Code.ReadPunchFile2RAM"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Loads TagNums.txt into TAGRAMFILE and SOURCETAGLINES (each with an empty top slot) and into
    ''' COURSELINES. If the file is missing, it sets NEWFILE.
    ''' </summary>
    Public Sub ReadTagFile2RAM()
        Dim L As Integer
        If ERRORTRAP Then
            On Error Resume Next
        End If
        NEWFILE = False
        FILEOPENED = False
        If My.Computer.FileSystem.FileExists(PARENTPATH + "\TagNums.txt") Then
            FILEOPENED = True
        Else
            FILEOPENED = False
        End If
        READFILENUMBER = FreeFile()
        ReDim TAGRAMFILE(1)
        ReDim SOURCETAGLINES(1)
        ' COURSELINES starts at 0 and is grown before each store, so its UBound equals the last
        ' line index, with no empty slot.
        ReDim COURSELINES(0)
        If FILEOPENED = True Then
            FileOpen(READFILENUMBER, PARENTPATH & "\Tagnums.txt", OpenMode.Input)
            L = 1
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                ' The END: test here is case-insensitive, but the exit test below is
                ' case-sensitive. A line with "end:" sets ENDLINE while reading continues.
                If InStr(1, CURRENT_LINE, "END:", CompareMethod.Text) Then
                    ENDLINE = L
                ElseIf L > 3 Then
                    If (Left(CURRENT_LINE, 1) <> " ") Then
                        If Left(CURRENT_LINE, 1) = "A" Or Left(CURRENT_LINE, 1) = "B" Then
                            CURRENT_LINE = " " & CURRENT_LINE
                        End If
                    End If
                End If
                SOURCETAGLINES(L) = CURRENT_LINE
                ReDim Preserve SOURCETAGLINES(UBound(SOURCETAGLINES) + 1)
                TAGRAMFILE(L) = CURRENT_LINE
                ReDim Preserve TAGRAMFILE(UBound(TAGRAMFILE) + 1)
                ReDim Preserve COURSELINES(UBound(COURSELINES) + 1)
                COURSELINES(L) = CURRENT_LINE
                L = L + 1
                If InStr(1, CURRENT_LINE, "END:", CompareMethod.Binary) Then GoTo ReadTagNumIntoRam_Exit
            Loop
ReadTagNumIntoRam_Exit:
            FileClose(READFILENUMBER)
        Else
            NEWFILE = True
        End If
        SUBMESSAGE = "Code.ReadTagFile2RAM"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Moves the first field of CURRENT_LINE into STRIPPEDSTRING and consumes its terminating tab
    ''' or quote. For example, "ab&lt;tab&gt;cd" gives "ab" and leaves "cd". STRINGSTRIPPED is True
    ''' for a Nothing or empty line, or when a quote ended the field.
    ''' </summary>
    Public Sub TabDelimitedText()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        STRIPPEDSTRING = ""
        STRINGSTRIPPED = True
        If CURRENT_LINE Is Nothing Then Exit Sub
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        STRINGSTRIPPED = False
        LOCALCHARACTER = Left(CURRENT_LINE, 1)
        ' A leading tab means an empty field: the tab is consumed and STRINGSTRIPPED stays False.
        If LOCALCHARACTER = Chr(9) Then
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            Exit Sub
        End If
        Do
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            If LOCALCHARACTER = Chr(9) Then Exit Do
            ' A double or single quote ends the field without being kept. For "ab'x",
            ' STRIPPEDSTRING is "ab" and CURRENT_LINE is "x".
            If LOCALCHARACTER = """" Or LOCALCHARACTER = "'" Then
                STRINGSTRIPPED = True
                Exit Do
            End If
            STRIPPEDSTRING = STRIPPEDSTRING + LOCALCHARACTER
            ' If the line runs out before any delimiter, the field is complete and STRINGSTRIPPED
            ' remains False.
            If Len(CURRENT_LINE) = 0 Then Exit Sub
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
        Loop
        SUBMESSAGE = "Code.TabDelimitedText"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Normalises CURRENT_LINE into tab-separated fields. Trailing tabs are removed, each tab is
    ''' copied so empty fields survive, spaces before fields are dropped, and each field is trimmed.
    ''' For example, "  a b &lt;tab&gt;&lt;tab&gt; c&lt;tab&gt;" becomes "a
    ''' b&lt;tab&gt;&lt;tab&gt;c".
    ''' </summary>
    Public Sub CURRENT_LINE_TRIM()
        Do
            If CURRENT_LINE = "" Then Exit Do
            If Right(CURRENT_LINE, 1) <> Chr(9) Then Exit Do
            CURRENT_LINE = Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Loop
        Dim REBUILD_LINE As String
        REBUILD_LINE = ""
        Do
            If Len(CURRENT_LINE) = 0 Then Exit Do
            If Left(CURRENT_LINE, 1) = Chr(9) Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                REBUILD_LINE = REBUILD_LINE & Chr(9)
            ElseIf Left(CURRENT_LINE, 1) = " " Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            Else
                ' The first character is neither tab nor space, so GetTabDelimitedText captures up
                ' to the next tab, keeping inner spaces. Trim then removes trailing ones. BYTE0 is
                ' overwritten.
                Call GetTabDelimitedText()
                REBUILD_LINE = REBUILD_LINE + Trim(BYTE0)
            End If
        Loop
        CURRENT_LINE = REBUILD_LINE
    End Sub

    ''' <summary>
    ''' Puts the next token into BYTE0 after skipping tabs and spaces. The token ends at a tab or
    ''' space, which is left at the front of CURRENT_LINE. A line of only whitespace yields "" and
    ''' an empty CURRENT_LINE.
    ''' </summary>
    Public Sub GetDelimitedText()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        BYTE0 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        Dim LOCALCHARACTER As String
Leading_Space:
        Do
            If Left(CURRENT_LINE, 1) = Chr(9) Or Left(CURRENT_LINE, 1) = " " Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            Else
                GoTo Got_data
            End If
            If Len(CURRENT_LINE) = 0 Then Exit Sub
        Loop
Got_data:
        Do
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
            BYTE0 = BYTE0 + LOCALCHARACTER
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            If Len(CURRENT_LINE) = 0 Then Exit Sub
            If Left(CURRENT_LINE, 1) = Chr(9) Or Left(CURRENT_LINE, 1) = " " Then Exit Sub
        Loop
        SUBMESSAGE = "Code.GetDelimitedText"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Like GetDelimitedText, but the token ends only at a tab, so inner spaces are kept. "  New
    ''' York&lt;tab&gt;X" gives BYTE0 "New York" and leaves "&lt;tab&gt;X".
    ''' </summary>
    Public Sub GetTabDelimitedText()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        BYTE0 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        Dim LOCALCHARACTER As String
Leading_Space:
        Do
            If Left(CURRENT_LINE, 1) = Chr(9) Or Left(CURRENT_LINE, 1) = " " Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            Else
                GoTo Got_data
            End If
            If Len(CURRENT_LINE) = 0 Then Exit Sub
        Loop
Got_data:
        Do
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
            BYTE0 = BYTE0 + LOCALCHARACTER
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            If Len(CURRENT_LINE) = 0 Then Exit Sub
            If Left(CURRENT_LINE, 1) = Chr(9) Then Exit Sub
        Loop
        SUBMESSAGE = "Code.GetTabDelimitedText"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Skips every character until IsCharNumber or IsCharLetter accepts one, then captures up to
    ''' the next tab. "--(A) 1&lt;tab&gt;x" gives "(A) 1". If nothing qualifies, CURRENT_LINE is
    ''' emptied and BYTE0 stays "".
    ''' </summary>
    Public Sub GetNextNumOrLetter()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        BYTE0 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        Dim LOCALCHARACTER As String
Skip_Spaces:
        Do
            If IsCharNumber(Left(CURRENT_LINE, 1)) Or IsCharLetter(Left(CURRENT_LINE, 1)) Then
                GoTo Get_characters
            Else
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                If Len(CURRENT_LINE) = 0 Then Exit Sub
            End If
        Loop
Get_characters:
        Do
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
            BYTE0 = BYTE0 + LOCALCHARACTER
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            If Len(CURRENT_LINE) = 0 Then Exit Sub
            If Left(CURRENT_LINE, 1) = Chr(9) Then Exit Sub
        Loop
        SUBMESSAGE = "Code.GetNextNumOrLetter"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Sets SECONDSINDAY to the whole seconds from TAGREFERENCETIME to the given time, via
    ''' DateDiff. For example, "10:00:00" to "10:01:30" gives 90, and earlier times give negatives.
    ''' Empty input leaves 0.
    ''' </summary>
    Public Sub TextTime2Seconds(ByVal TIMEINTEXT As String)
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim MESSAGE As String
        MESSAGE = "Code.TextTime2Seconds " + TIMEINTEXT + ". "
        SECONDSINDAY = 0
        If TIMEINTEXT = "" Then Exit Sub
        If CStr(TAGREFERENCETIME) <> "" Then
            TIMELEFT = DateDiff("s", CDate(TAGREFERENCETIME), CDate(TIMEINTEXT))
            SECONDSINDAY = TIMELEFT
        End If
        SUBMESSAGE = MESSAGE
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub ShowComBuffer()
        Dim L As Integer
        ' This local shadows the module-level LINECONTENTS, so Print2WriteFile's input is left
        ' untouched.
        Dim LINECONTENTS As String
        For L = 1 To UBound(READWRITEBUFFER)
            LINECONTENTS = READWRITEBUFFER(L)
        Next L
    End Sub

    ''' <summary>
    ''' Only spaces are removed, so "  &lt;tab&gt;x" returns "&lt;tab&gt;x".
    ''' </summary>
    Public Function StripLeadingSpaces(ByVal sourceLine As String) As String
        ' to eliminate all spaces at the left of the line. Leaves Zero when all spaces
        Do
            If Len(sourceLine) = 0 Then Exit Do
            If Left(sourceLine, 1) <> " " Then Exit Do
            sourceLine = Right(sourceLine, Len(sourceLine) - 1)
        Loop
        Return sourceLine
    End Function

    ''' <summary>
    ''' Only tabs are removed, so "a &lt;tab&gt;&lt;tab&gt;" returns "a ".
    ''' </summary>
    Public Function StripTrailingTabs(ByVal sourceLine As String) As String
        ' to eliminate all trailing tabs
        Do
            If Len(sourceLine) = 0 Then Exit Do
            If Right(sourceLine, 1) <> Chr(9) Then Exit Do
            sourceLine = Left(sourceLine, Len(sourceLine) - 1)
        Loop
        Return sourceLine
    End Function

    ''' <summary>
    ''' Any mix of trailing tabs and spaces goes, so "a &lt;tab&gt; &lt;tab&gt;" returns "a".
    ''' </summary>
    Public Function RightStrip(ByVal sourceLine As String) As String
        ' to eliminate all trailing tabs and spaces
        Do
            If Len(sourceLine) = 0 Then Exit Do
            If Right(sourceLine, 1) <> Chr(9) And Right(sourceLine, 1) <> " " Then Exit Do
            sourceLine = Left(sourceLine, Len(sourceLine) - 1)
        Loop
        Return sourceLine
    End Function

    ''' <summary>
    ''' Trims the right end, then the left. Tab, space and double quote may mix, so
    ''' "&lt;tab&gt;"Smith" " returns Smith. Inner quotes stay, as in "O"Neil".
    ''' </summary>
    Public Function StripBoundingSpaces(ByVal sourceLine As String) As String
        ' trims quote, tabs and spaces from each end of string to extract data.
        Do
            If Len(sourceLine) = 0 Then Exit Do
            If Right(sourceLine, 1) <> Chr(9) And Right(sourceLine, 1) <> " " And Right(sourceLine, 1) <> Chr(34) Then Exit Do
            sourceLine = Left(sourceLine, Len(sourceLine) - 1)
        Loop
        Do
            If Len(sourceLine) = 0 Then Exit Do
            If Left(sourceLine, 1) <> Chr(9) And Left(sourceLine, 1) <> " " And Left(sourceLine, 1) <> Chr(34) Then Exit Do
            sourceLine = Right(sourceLine, Len(sourceLine) - 1)
        Loop
        Return sourceLine
    End Function

End Module
