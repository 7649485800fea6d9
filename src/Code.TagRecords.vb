' Parses and checks space-separated hex reply lines from a tag or base unit, builds "B6" write
' commands for its E2ROM, and keeps the in-memory score list in rank order. The routines share
' module-level state rather than parameters. Tokens are pulled off CURRENT_LINE into BYTE0, copied
' into BYTE1..BYTE5 or BYTERECORD, and summed into CheckSum starting from 5A. A mismatch sets
' STATECOUNTER to 200, DONEXTINLOOP and ErrorMessage, which callers such as ReadTagCourse test
' before going on. LoadEventTime1 must run before LoadEventTime2, because the second reads the
' EVENTTIMESTRING that the first prepared.
Option Strict Off
Option Explicit On
Partial Module Code

    '  used for E2ROM write

    Public Sub ReadTagRecordCount()
        If ERRORTRAP Then On Error Resume Next

        Dim DATA As String = "Code.ReadTagRecordCount " & CURRENT_LINE & ". "

        '  skip first 5A
        Call GetDelimitedText()
        ' The leading 5A token is discarded but still counted: the checksum is the low byte of 5A
        ' plus the two data bytes. For data 10 and F0, 90+16+240 = 346, and 346 Mod 256 = 90, so
        ' the last token must be 5A.
        CheckSum = Hex2Dec("5A")
        Call GetDelimitedText() : BYTE1 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE2 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        ' The fourth token is the checksum itself, so it is kept in BYTE5 and compared rather than
        ' added.
        Call GetSpaceData() : BYTE5 = BYTE0 : CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            ' On failure BYTE1 and BYTE2 are still set but unverified, so callers must test
            ' STATECOUNTER for 200 before using them.
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Tag Record Count Checksum."
            Exit Sub
        End If
        SUBMESSAGE = DATA
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Rebuilds CURRENT_LINE as a four-token record from its first three tokens. It computes a
    ''' fresh checksum rather than reading and testing the old one, so whatever checksum token was
    ''' there is replaced.
    ''' </summary>
    Public Sub RestoreTagRecordCount()

        '  skip first 5A
        Call GetDelimitedText()
        CheckSum = Hex2Dec("5A")
        Call GetDelimitedText() : BYTE1 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE2 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        CheckSum = CheckSum Mod 256
        ' Right(..., 2) keeps at most the last two hex digits of the converted sum.
        BYTE0 = Right(Dec2Hex(CheckSum.ToString), 2)

        CURRENT_LINE = "5A " + BYTE1 + " " + BYTE2 + " " + BYTE0
    End Sub

    ''' <summary>
    ''' Runs the same 5A-seeded checksum test as ReadTagRecordCount and leaves BYTE1, BYTE2 and
    ''' BYTE5 set the same way.
    ''' </summary>
    Public Sub GenerateTagRecordCount()

        Dim DATA As String = "Code.GenerateTagRecordCount " & CURRENT_LINE & ". "

        If ERRORTRAP Then On Error Resume Next

        Call GetDelimitedText()
        CheckSum = Hex2Dec("5A")
        Call GetDelimitedText() : BYTE1 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE2 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE5 = BYTE0 : CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Tag Record Count Checksum."
            Exit Sub
        End If
        SUBMESSAGE = DATA
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub LoadEventTime1()
        If ERRORTRAP Then On Error Resume Next

        Dim DATA As String = "Code.LoadEventTime1 " & CURRENT_LINE & ". "

        ' Check5A_and_SUM reports failure through STATECOUNTER = 200, so nothing is written to the
        ' E2ROM after a bad reply.
        Call Check5A_and_SUM()
        If STATECOUNTER = 200 Then Exit Sub

        EVENTTIMESTRING = EVENTTIME

        ' A value holding only a date gets a midnight time appended, so LoadEventTime2 always
        ' finds the two spaces it splits on.
        If InStr(1, EVENTTIMESTRING, " ") = 0 Then
            EVENTTIMESTRING = EVENTTIMESTRING + " 12:00:00 a.m."
        End If

        ' The date is read by fixed offsets from the first slash. The field before the slash is
        ' left-padded to two characters, the two characters after it go to BYTE1, and the four
        ' characters starting three past it go to BYTE2. This assumes exactly two characters and
        ' one separator follow the slash.
        Dim L As Integer = InStr(EVENTTIMESTRING, "/")

        BYTE0 = Left(EVENTTIMESTRING, L - 1)
        BYTE0 = Right("00" & BYTE0, 2)
        BYTE1 = Right(Left(EVENTTIMESTRING, L + 2), 2)
        BYTE2 = Right(Left(EVENTTIMESTRING, L + 7), 4)
        ' An empty BYTE3 makes the command carry only three data bytes at 1FD0; LoadEventTime2
        ' writes the next four bytes at 1FD4.
        BYTE3 = ""
        E2ROMADDRESS = "1FD0"
        Call WriteBaseE2ROM()

        SUBMESSAGE = DATA
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub

    Public Sub LoadEventTime2()
        If ERRORTRAP Then On Error Resume Next

        Dim DATA As String = "Code.LoadEventTime2 " & EVENTTIMESTRING & ". "

        ' The time ends just before the second space as hh:mm:ss. The hour therefore sits eight
        ' and seven characters back, the minutes five and four back, and the character after the
        ' space gives a or p.
        Dim L1 As Integer = InStr(1, EVENTTIMESTRING, " ")
        Dim L2 As Integer = InStr(L1 + 1, EVENTTIMESTRING, " ")
        amPm = Right(Left(EVENTTIMESTRING, L2 + 1), 1)

        BYTE0 = Right(Left(EVENTTIMESTRING, L2 - 7), 2) ' before hours
        BYTE1 = Right(Left(EVENTTIMESTRING, L2 - 4), 2) ' after minutes

        ' Converts to 24-hour form. For 9 p.m., BYTE0 is " 9" (it includes the preceding space);
        ' Val gives 9, Str(21) gives " 21", and Right("00 21", 2) yields 21. 12 a.m. becomes 00
        ' and 12 p.m. stays 12.
        If (amPm = "p" Or amPm = "P") And BYTE0 <> "12" Then
            BYTE0 = Right("00" & Str(Val(BYTE0) + 12), 2)
        End If

        If (amPm = "a" Or amPm = "A") And BYTE0 = "12" Then
            BYTE0 = "00"
        End If

        ' A one-digit morning hour still carries the space before it, so " 9" becomes 09 here.
        If Left(BYTE0, 1) = " " Then
            BYTE0 = "0" + Right(BYTE0, 1)
        End If

        ' FF pads the four-byte write because only hour and minute are stored.
        BYTE2 = "FF"
        BYTE3 = "FF"
        E2ROMADDRESS = "1FD4"
        Call WriteBaseE2ROM()

        SUBMESSAGE = DATA
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Sends one unbroken hex string: B6, the address, then whatever BYTE0..BYTE3 hold. Callers
    ''' must set E2ROMADDRESS and all four bytes first, and an empty byte simply shortens the
    ''' command.
    ''' </summary>
    Public Sub WriteBaseE2ROM()
        OUTPUT_LINE = "B6" & E2ROMADDRESS & BYTE0 & BYTE1 & BYTE2 & BYTE3
        Call SendLineLF()
    End Sub

    Public Sub ReadTagCourse()
        Call ReadTagE2ROM()
        If STATECOUNTER = 200 Then Exit Sub
        ' Only the first stored byte is used. Its leading zeros are stripped before hex-to-decimal
        ' conversion, so BYTERECORD(0) ends up as decimal text.
        COURSEWARNING = False
        BYTERECORD(0) = Hex2Dec(TrimZero(BYTERECORD(0))).ToString

        ' A value of 255 (FF) marks an unprogrammed course and is turned into an empty string.
        If Val(BYTERECORD(0)) = 255 Then
            ' is freshly programmed tag
            BYTERECORD(0) = ""
        End If
    End Sub

    Public Sub ReadBaseE2ROM()
        If ERRORTRAP Then On Error Resume Next

        ' The first token is skipped but 5A is still counted in the sum. The sixteen data tokens
        ' are stored in reverse: the first received lands in BYTERECORD(15) and the last in
        ' BYTERECORD(0). The token after them is the checksum.
        CheckSum = Hex2Dec("5A")
        Call GetDelimitedText()
        For N As Integer = 0 To 15
            Call GetDelimitedText()
            BYTERECORD(15 - N) = BYTE0
            CheckSum = CheckSum + Hex2Dec(BYTE0)
        Next N
        Call GetDelimitedText() : BYTE5 = BYTE0 : CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Reading E2ROM Checksum."
            Exit Sub
        End If
        SUBMESSAGE = "Code.ReadBaseE2ROM"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub ReadTagE2ROM()
        If ERRORTRAP Then On Error Resume Next
        ' Uses the same record layout and checksum as ReadBaseE2ROM; only the SUBMESSAGE text
        ' differs.
        CheckSum = Hex2Dec("5A")
        Call GetDelimitedText()
        For N As Integer = 0 To 15
            Call GetDelimitedText()
            BYTERECORD(15 - N) = BYTE0
            CheckSum = CheckSum + Hex2Dec(BYTE0)
        Next N
        Call GetDelimitedText() : BYTE5 = BYTE0 : CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Reading E2ROM Checksum."
            Exit Sub
        End If
        SUBMESSAGE = "Code.ReadTagE2ROM"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Function TrimZero(ByVal stringin As String) As String
        Dim stringin0 As String = stringin
        If ERRORTRAP Then On Error Resume Next

        ' Because And binds tighter than Or, the loop strips leading spaces and zeros
        ' unconditionally, and tabs while the text is non-empty. Left of empty text returns empty,
        ' which ends the loop. "007F" gives "7F" and "000" gives an empty string.
        While Left(stringin, 1) = " " Or Left(stringin, 1) = "0" Or Left(stringin, 1) = vbTab And Left(stringin, 1) <> ""
            stringin = Right(stringin, Len(stringin) - 1)
        End While

        TrimZero = stringin
        SUBMESSAGE = "Code.Function TrimZero " & stringin0
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Function

    Public Sub ReadTagID()
        If ERRORTRAP Then On Error Resume Next

        ONTAGCOURSE = ""
        ' Drops the first two characters of the line before reading, instead of skipping a token
        ' as the other readers do.
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
        CheckSum = Hex2Dec("5A")
        ' BASEIDSUM is a separate low-byte sum of only the three ID bytes, without the 5A seed or
        ' the fourth byte.
        BASEIDSUM = 0


        Call GetSpaceData() : BYTE1 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0) : BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE2 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0) : BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        Call GetSpaceData() : BYTE3 = BYTE0 : CheckSum = CheckSum + Hex2Dec(BYTE0) : BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        BASEIDSUM = BASEIDSUM Mod 256

        Call GetSpaceData()
        BYTE4 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)

        ' ONTAGCOURSE is set before the checksum test, so after a failure it holds the unverified
        ' byte rather than the empty value set above.
        ONTAGCOURSE = BYTE0

        Call GetSpaceData() : BYTE5 = BYTE0 : CheckSum = CheckSum Mod 256

        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Reading TagID Checksum."
            Exit Sub
        End If
        ' The three hex bytes are concatenated into a six-digit ID. For example, 00 01 2C gives
        ' 00012C, whose decimal value 300 goes to Dec2Alpha.
        TAGID = BYTE1 + BYTE2 + BYTE3
        TAGIDALPHA = Dec2Alpha(Hex2Dec(TAGID))

        SUBMESSAGE = "Code.ReadTagID"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    '  delays as a function of milliseconds
    Public Function Delay(ByVal Milliseconds As Integer) As Integer
        On Error Resume Next

        ' Clamps the wait to 0..1000 ms, during which Thread.Sleep blocks the calling thread. The
        ' return value is always 0.
        If Milliseconds > 1000 Then Milliseconds = 1000
        If Milliseconds < 0 Then Milliseconds = 0

        System.Threading.Thread.Sleep(Milliseconds)

        Delay = 0
    End Function

    Public Sub OpenReadFile(ByVal name As String)
        If ERRORTRAP Then On Error Resume Next

        ' A message preset by the caller applies to this one call only, since both exit paths
        ' clear READFILEMESSAGE.
        If READFILEMESSAGE = "" Then READFILEMESSAGE = "Can't find file " + name
        Dim Filename1 As String = name
        ' Filename1 keeps only the text after the last backslash, because Dir returns a bare file
        ' name. The compare below ignores case.
        For K As Integer = Len(name) To 1 Step -1
            If Left(Right(name, Len(name) - K + 1), 1) = "\" Then
                Filename1 = Right(name, Len(name) - K)
                Exit For
            End If
        Next K
        Dim Fullname As String = PARENTPATH & "\" & name
        ' Dir returns the matched name without its folder, or empty text when nothing matches, so
        ' a missing file fails the compare below.
        Dim Filename0 As String = Dir(Fullname)

        ' The file is not opened here. A free number is reserved, and FILEOPENED records only
        ' whether Dir found the file.
        READFILENUMBER = FreeFile()
        FILEOPENED = False
        If UCase(Filename0) <> UCase(Filename1) Then
            ' With KILLNOFILEMESSAGE set, no box is shown and FILEOPENED False is the only sign of
            ' failure.
            If Not KILLNOFILEMESSAGE Then
                MESSAGEACTIVE = True
                reply = MsgBox(READFILEMESSAGE)
            End If
            READFILEMESSAGE = ""
            Exit Sub
        End If
        FILEOPENED = True
        READFILEMESSAGE = ""
        SUBMESSAGE = "Code.OpenReadFile " & name
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub OpenWriteFile(ByVal name As String)
        If ERRORTRAP Then On Error Resume Next
        SUBMESSAGE = "Code.OpenWriteFile " & name
        Dim Fullname As String = PARENTPATH & "\" & name
        Dim Filename1 As String = Dir(Fullname)
        ' NEWFILE must be decided before FileOpen, because opening for Output creates or empties
        ' the file, after which Dir would always find it.
        NEWFILE = False
        If Filename1 = "" Then NEWFILE = True
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, Fullname, OpenMode.Output)
        SUBMESSAGE = "Code.OpenWriteFile " & name
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub CloseReadFile()
        FileClose(READFILENUMBER)
    End Sub

    Public Sub CloseWriteFile()
        FileClose(WRITEFILENUMBER)
    End Sub

    Public Sub AddScore2File()
        If ERRORTRAP Then On Error Resume Next

        Dim GoLower As Boolean, GoHigher As Boolean
        Dim TAGNUMBER As Long
        Dim POSITION As Integer, TOPPOSITION As Integer
        Dim PREFIX As String, STRIPPEDLINE As String
        Dim FIELDTEXT As String
        Dim DATA As String = "Code.AddScoreFile" & WRITE_LINE & ". "

        ' Tab-led lines get a ranking key. The value left in STRIPPEDSTRING after seven
        ' TabDelimitedText calls goes through Alpha2Dec and is prefixed negated, so tag 42 gives
        ' "-42" followed by the line. Other lines are ranked with asterisks removed.
        NEWLINE = WRITE_LINE
        DUMMYLINE = ""
        If Left(NEWLINE, 1) = vbTab Then
            CURRENT_LINE = NEWLINE
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
            TAGNUMBER = Alpha2Dec(STRIPPEDSTRING)
            PREFIX = CStr(-TAGNUMBER)
            DUMMYLINE = PREFIX & NEWLINE
        End If

        If DUMMYLINE = "" Then
            STRIPPEDLINE = Replace(NEWLINE, "*", "")
            SORT1 = LineRank(STRIPPEDLINE)
        Else
            SORT1 = LineRank(DUMMYLINE)
        End If

        ' LineRank reports through RANKORDER1..5, which the scans below overwrite, so the new
        ' line's ranks and tags are saved first.
        LINERANK1 = RANKORDER1
        LINERANK2 = RANKORDER2
        LINERANK3 = RANKORDER3
        LINERANK4 = RANKORDER4
        LINERANK5 = RANKORDER5
        SOURCELINETAG = SCOREDLINETAG
        LASTLINETAG = THISLINETAG
        OLDTAGDECIMAL = TAGDECIMAL
        PRINTED = False
        TEAMLINETAGS = ""
        OLDLINE = ""
        ReDim SCORERAMFILE(1)

        I = 1
        Do While I < UBound(SCOREFILE) - 1
            CURRENT_LINE = SCOREFILE(I)
            If InStr(1, CURRENT_LINE, "NUMBER") <> 0 And Not PRINTED Then
                WRITE_LINE = NEWLINE
                Call PrintScoreRamFile()
                PRINTED = True
                Exit Do
            End If
            DUMMYLINE = CURRENT_LINE
            If Left(CURRENT_LINE, 1) = vbTab Then
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                TAGNUMBER = Alpha2Dec(STRIPPEDSTRING)
                PREFIX = CStr(-TAGNUMBER)
                DUMMYLINE = PREFIX & DUMMYLINE
            End If
            SORT2 = LineRank(DUMMYLINE)
            If LINERANK1 <> RANKORDER1 Then
                I = I + 1
            Else
                OLDLINE = SCOREFILE(I)
                TEAMLINETAGS = Replace(SCOREDLINETAG, "*", "")
                LASTRANK1 = RANKORDER1
                LASTRANK2 = RANKORDER2
                LASTRANK3 = RANKORDER3
                LASTRANK4 = RANKORDER4
                LASTRANK5 = RANKORDER5
                For J As Integer = I To UBound(SCOREFILE) - 1
                    SCOREFILE(J) = SCOREFILE(J + 1)
                Next J
                ReDim Preserve SCOREFILE(UBound(SCOREFILE) - 1)
                If OLDLINE <> "" Then
                    If Not COMBORESULTS Then
                        Call RedoScoringLine()
                    End If
                End If
            End If
        Loop

        ' The second pass finds the insertion point. POSITION starts just above the last line
        ' containing NUMBER in any case; a one-slot file inserts at index 1.
        POSITION = UBound(SCOREFILE)
        If POSITION = 1 Then
            POSITION = 0
        Else
            Do
                CURRENT_LINE = SCOREFILE(POSITION)
                If InStr(1, CURRENT_LINE, "NUMBER", CompareMethod.Text) <> 0 Then Exit Do
                POSITION = POSITION - 1
            Loop Until POSITION = 1
            POSITION = POSITION - 1
            TOPPOSITION = POSITION
            Do
                CURRENT_LINE = SCOREFILE(POSITION)
                If Left(CURRENT_LINE, 1) = vbTab Then
                    DUMMYLINE = CURRENT_LINE
                    Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                    Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                    Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                    Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                    Call TabDelimitedText() : FIELDTEXT = STRIPPEDSTRING
                    TAGNUMBER = Alpha2Dec(STRIPPEDSTRING)
                    ' Here the key comes from five TabDelimitedText calls and is offset by 1000,
                    ' unlike the negated keys above.
                    PREFIX = CStr(1000 + TAGNUMBER)
                    DUMMYLINE = PREFIX & DUMMYLINE
                    SORT2 = LineRank(DUMMYLINE)
                Else
                    SORT2 = LineRank(CURRENT_LINE)
                End If

                ' A larger new rank3 moves up. On equal rank3, unless the new line is tab-led and
                ' this one is not, a smaller rank4 moves up, and equal rank4 falls to rank1, where
                ' a non-smaller value is a tie. Rank5 then overrides: larger moves up and smaller
                ' moves down.
                GoLower = True
                GoHigher = False
                If LINERANK3 > RANKORDER3 Then
                    GoLower = False
                    GoHigher = True
                ElseIf LINERANK3 = RANKORDER3 Then
                    If Not (Left(NEWLINE, 1) = vbTab And Left(SCOREFILE(POSITION), 1) <> vbTab) Then
                        If LINERANK4 < RANKORDER4 Then
                            GoLower = False
                            GoHigher = True
                        ElseIf LINERANK4 = RANKORDER4 Then
                            If LINERANK1 < RANKORDER1 Then
                                GoLower = False
                                GoHigher = True
                            Else
                                GoLower = True
                                GoHigher = True
                            End If
                        End If
                    End If
                    If LINERANK5 > RANKORDER5 Then
                        GoLower = False
                        GoHigher = True
                    ElseIf LINERANK5 < RANKORDER5 Then
                        GoLower = True
                        GoHigher = False
                    End If
                End If

                If GoLower And Not GoHigher Then
                    If POSITION = TOPPOSITION Then Exit Do
                    If POSITION = TOPPOSITION - 1 Then Exit Do
                    POSITION = CInt(Fix((POSITION + TOPPOSITION) / 2))
                ElseIf GoHigher And Not GoLower Then
                    If POSITION <= 1 Then
                        POSITION = 0
                        Exit Do
                    End If
                    TOPPOSITION = POSITION
                    POSITION = CInt(Fix(POSITION / 2))
                Else
                    Exit Do
                End If
            Loop
        End If

        ' A tied placement changes the first Finish to "Equal ", which has the same six characters
        ' so columns stay aligned. A rank3 of zero keeps Finish.
        If GoLower And GoHigher Then
            If LINERANK3 <> 0 Then
                NEWLINE = Replace(NEWLINE, "Finish", "Equal ", 1, 1, CompareMethod.Text)
            End If
        End If

        ' Opens a slot at POSITION + 1 by shifting later lines down, then refreshes SCORERAMFILE
        ' as a copy of indices 1 upward.
        ReDim Preserve SCOREFILE(UBound(SCOREFILE) + 1)
        For J As Integer = UBound(SCOREFILE) To POSITION + 1 Step -1
            SCOREFILE(J) = SCOREFILE(J - 1)
        Next J
        SCOREFILE(POSITION + 1) = NEWLINE
        ReDim SCORERAMFILE(UBound(SCOREFILE))
        For J As Integer = 1 To UBound(SCOREFILE)
            SCORERAMFILE(J) = SCOREFILE(J)
        Next J

        SUBMESSAGE = DATA
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Public Sub GetTeamIndexNumber()
        If ERRORTRAP Then On Error Resume Next

        Dim J As Integer
        Dim FIRSTISNUMBER As Boolean, THISISNUMBER As Boolean
        Dim PART1 As String, PART2 As String, REMAINDER As String
        Dim DATA As String = "Code.GetTeamIndexNumber " & CURRENT_LINE & ". "

        PART1 = ""
        PART2 = ""
        Call GetDelimitedText()
        TEAMRANK = Alpha2Dec(BYTE0)
        FIRSTRANK = TEAMRANK
        SECONDRANK = 0
        ' With TAGSORTOPTION 1, the tag alone ranks the team and the team field is not read.
        If TAGSORTOPTION = 1 Then Exit Sub

        Call Strip1Tab()
        ' An empty team field gets FIRSTRANK 100000000 and uses the tag rank as SECONDRANK.
        If BYTE0 = "" Then
            FIRSTRANK = 100000000
            SECONDRANK = TEAMRANK
        Else
            ' Splits the field at the first change between digit and non-digit, where a minus
            ' counts as a digit. PART1 is the leading run, and PART2 is the rest from the first
            ' character of the other kind, or empty.
            FIRSTISNUMBER = IsCharNumber(Left(BYTE0, 1))
            For J = 1 To Len(BYTE0)
                PART2 = ""
                LOCALCHARACTER = Left(BYTE0, 1)
                REMAINDER = BYTE0
                BYTE0 = Right(BYTE0, Len(BYTE0) - 1)
                THISISNUMBER = IsCharNumber(LOCALCHARACTER)
                If (THISISNUMBER And FIRSTISNUMBER) Or (Not THISISNUMBER And Not FIRSTISNUMBER) Then
                    PART1 = PART1 & LOCALCHARACTER
                Else
                    PART2 = REMAINDER
                    Exit For
                End If
            Next J

            ' "12B" gives TEAMRANK 12, FIRSTRANK 1012 and SECONDRANK AlphaRank("B"), while "12"
            ' alone keeps FIRSTRANK 12. "AB3" gives AlphaRank("AB") with SECONDRANK 3.
            If FIRSTISNUMBER Then
                TEAMRANK = CLng(Val(PART1))
                SECONDRANK = AlphaRank(PART2)
                FIRSTRANK = TEAMRANK
                If PART2 <> "" Then
                    FIRSTRANK = FIRSTRANK + 1000
                End If
            Else
                TEAMRANK = AlphaRank(PART1)
                FIRSTRANK = TEAMRANK
                SECONDRANK = CInt(Val(PART2))
            End If

            SUBMESSAGE = DATA
            If Err.Number <> 0 Then Call ADDtoLOG()
        End If
    End Sub

    Public Function IsCharNumber(ByVal char_in As String) As Boolean
        If ERRORTRAP Then On Error Resume Next

        IsCharNumber = False
        If char_in = "" Then Exit Function

        ' Asc looks only at the first character; 45 is the minus sign, and 48 to 57 are the digits
        ' 0 to 9.
        If Asc(char_in) = 45 Then
            IsCharNumber = True
        Else
            If Asc(char_in) > 57 Or Asc(char_in) < 48 Then Exit Function
            IsCharNumber = True
            SUBMESSAGE = "Code.Function IsCharNumber"
            If Err.Number <> 0 Then Call ADDtoLOG()
        End If
    End Function

    Public Function ExtractNumber(ByVal team_in As String) As String
        Dim NUMBEROUT As String = ""
        If team_in <> "" Then
            ' Collects only leading digits, so "12B" gives "12", while "B12" and "-5" give empty
            ' text. OrElse keeps Asc from being called on empty text.
            Do Until team_in = "" OrElse (Asc(Left(team_in, 1)) < 48 Or Asc(Left(team_in, 1)) > 57)
                NUMBEROUT = NUMBEROUT & Left(team_in, 1)
                team_in = Right(team_in, Len(team_in) - 1)
            Loop
        End If
        Return NUMBEROUT
    End Function


End Module
