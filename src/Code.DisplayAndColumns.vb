Imports System.Windows

Partial Module Code


    Public Function SPEAK(SoundName As String) As Boolean

        SPEAK = True

        ' SOUND_OPTIONS 3 plays nothing and 2 beeps. Any other value plays the named chime without
        ' waiting. Only an unknown name under chimes returns False, after a beep.
        If SOUND_OPTIONS = 3 Then
            '   "Speak", no particular sound
        Else
            If SOUND_OPTIONS = 2 Then
                Beep()
            Else            '   play one of the chimes

                Select Case UCase(SoundName)
                    Case "DING"
                        My.Computer.Audio.Play(My.Resources.DING, AudioPlayMode.Background)
                    Case "CHORD"
                        My.Computer.Audio.Play(My.Resources.CHORD, AudioPlayMode.Background)
                    Case "RINGIN"
                        My.Computer.Audio.Play(My.Resources.RINGIN, AudioPlayMode.Background)
                    Case "START"
                        My.Computer.Audio.Play(My.Resources.START, AudioPlayMode.Background)
                    Case "INSERT"
                        My.Computer.Audio.Play(My.Resources.Insert, AudioPlayMode.Background)
                    Case Else
                        Beep()
                        SPEAK = False

                End Select
            End If
        End If

    End Function

    Public Sub ADD_DISPLAYLINES()
        '   CURRENT_LINE is ready to be displayed

        Dim L1 As String, BLANKCOLUMN As String, SAVElINE As String
        Dim LINELengtH As Integer, LINEisBreak As Boolean

        '       DISPLAYLINES may not be dimensioned yet
        Try
            ' UBound on an array never dimensioned throws, so the catch creates it.
            If UBound(DISPLAYLINES) = 0 Then ReDim DISPLAYLINES(0)
        Catch ex As Exception
            ReDim DISPLAYLINES(0)
        End Try

        BLANKCOLUMN = "   "
        SAVElINE = CURRENT_LINE
        ' When set, LINEtoDISPLAY is shown in place of CURRENT_LINE for one call only; it is
        ' cleared and CURRENT_LINE restored at the end. Otherwise CURRENT_LINE comes back with
        ' tabs turned to spaces.
        If LINEtoDISPLAY <> "" Then CURRENT_LINE = LINEtoDISPLAY     '   for clock display

        L1 = ""
        LINELengtH = 0
        While Len(CURRENT_LINE) > 0
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
            ' Each tab becomes a single space, not padding to a tab stop.
            If LOCALCHARACTER = vbTab Then LOCALCHARACTER = " "
            L1 = L1 + LOCALCHARACTER
            LINELengtH = LINELengtH + 1
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        End While

        ' The length is measured before the line break is removed. DISPLAYLINELENGTH only grows
        ' here and is reset by SHOWDISPLAY.
        If LINELengtH > DISPLAYLINELENGTH Then DISPLAYLINELENGTH = LINELengtH

        CURRENT_LINE = L1
        LINEisBreak = False
        ' A trailing line feed is taken as a CR LF pair and both characters are removed; the break
        ' then shows as an extra blank entry.
        If Right(CURRENT_LINE, 1) = vbLf Then
            CURRENT_LINE = Left(CURRENT_LINE, Len(CURRENT_LINE) - 2)
            LINEisBreak = True
        End If

        ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) + 1)
        ' Every entry ends with three spaces and CR LF, so "AB" is stored as "AB   " plus CR LF, 7
        ' characters.
        DISPLAYLINES(UBound(DISPLAYLINES)) = CURRENT_LINE + BLANKCOLUMN + vbCrLf
        If LINEisBreak = True Then
            ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) + 1)
            DISPLAYLINES(UBound(DISPLAYLINES)) = vbCrLf
            CURRENT_LINE = CURRENT_LINE & vbCrLf
        End If

        If LINEtoDISPLAY <> "" Then
            CURRENT_LINE = SAVElINE
            LINEtoDISPLAY = ""
        End If

    End Sub

    Public Sub SHOWDISPLAY()
        Dim L1 As Integer, B As String
        Dim DISPLAYLength As Integer

        ' When ERRORTRAP is set, failing statements are skipped and the error is logged once at
        ' the end under SUBMESSAGE. When it is clear, errors go to the caller.
        If ERRORTRAP Then On Error Resume Next

        If DISPLAYLINES Is Nothing Then Exit Sub
        ' There is nothing to show when only the unused slot 0 exists.
        If UBound(DISPLAYLINES) < 1 Then Exit Sub

        LabelText = ""
        DISPLAYLength = 1

        For L1 = 1 To UBound(DISPLAYLINES)
            BYTEA = DISPLAYLINES(L1)
            If Len(DISPLAYLINES(L1)) > DISPLAYLength Then DISPLAYLength = Len(DISPLAYLINES(L1))
            If L1 <> UBound(DISPLAYLINES) Then
                LabelText = LabelText & DISPLAYLINES(L1)
            Else
                B = DISPLAYLINES(UBound(DISPLAYLINES))
                ' The last entry loses its CR LF so the text does not end in an empty line. An
                ' entry that is only CR LF is kept.
                If Len(B) > 2 Then B = Left(B, Len(B) - 2)
                LabelText = LabelText & B
            End If
        Next

        ' Widths include the blank column and CR LF: a longest entry of "AB   " plus CR LF gives
        ' DISPLAYMAXCHARS 8.
        DISPLAYMAXCHARS = DISPLAYLength + 1
        DISPLAYLINELENGTH = DISPLAYMAXCHARS
        DISPLAYLINEINDEX = 1
        ' DISPLAYOBJECT is typed Object, so LineCount, show and Form_Resizing are bound at run
        ' time. A wrong member name fails only when the call is reached.
        If DISPLAYOBJECT Is Nothing Then
            DISPLAYOBJECT = New Display
            DISPLAYOBJECT.LineCount = UBound(DISPLAYLINES)
            DISPLAYOBJECT.show()
            DISPLAYOBJECT.Form_Resizing()
        Else
            DISPLAYOBJECT.LineCount = UBound(DISPLAYLINES)
            DISPLAYOBJECT.Form_Resizing()
        End If

        SUBMESSAGE = "Code.SHOWDISPLAY"
        If Err.Number <> 0 Then ADDtoLOG()


    End Sub

    Public Sub ShowTeamTagNumbers()

        If ERRORTRAP Then On Error Resume Next

        ' Only the first call closes any leftover tag-number window and makes a new one; later
        ' calls show the stored window again.
        If RogaineID.TeamTagNumbersLoaded = False Then
            RogaineID.TeamTagNumbersLoaded = True

            Dim obj As TeamTagNumbers

            For Each Item As Window In System.Windows.Application.Current.Windows
                If Item.Name = "WPFTeamTagNumbers" Then
                    Item.Close()
                End If
            Next

            obj = New TeamTagNumbers
            obj.Show()
            TEAM_TAG_NUMBERS = obj

        Else
            TEAM_TAG_NUMBERS.Show()
        End If

        SUBMESSAGE = "Code.ShowTeamTagNumbers"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub StripToTab()

        BYTE0 = ""
        ' Empty input leaves BYTE0 "". "12<tab>A<tab>B" gives BYTE0 "12" and leaves "A<tab>B";
        ' with no tab the whole line moves to BYTE0.
        If Len(CURRENT_LINE) = 0 Then Exit Sub  '   17 jul '13 - drop out if nothing

        Dim L1 As Integer = InStr(1, CURRENT_LINE, vbTab)
        If L1 = 0 Then
            BYTE0 = CURRENT_LINE        '   no tab, everything to BYTE0
            CURRENT_LINE = ""
        Else                            '   strip to tab
            BYTE0 = Left(CURRENT_LINE, L1 - 1)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - L1)      '   strip to tab
        End If

    End Sub

    Public Sub TABCOUNT()
        '   goes to the TABPOS-th tab character and returns BYTE0 as the string up to and including that tab,
        '   BYTE1 as the same string without that tab
        '   enables access to e.g. 9th field in a tab-separated array.

        Dim L1 As Integer

        If ERRORTRAP Then On Error Resume Next

        BYTE0 = ""
        BYTE1 = ""
        ' TABPOS outside 1 to 50 returns both empty and leaves CURRENT_LINE untouched. Otherwise
        ' CURRENT_LINE is consumed: "a<tab>b<tab>c<tab>d" with TABPOS 2 gives BYTE0 "a<tab>b<tab>"
        ' and BYTE1 "a<tab>b", and leaves "c<tab>d". With fewer tabs than TABPOS the whole line
        ' goes to BYTE0 and CURRENT_LINE becomes empty.
        If TABPOS > 50 Or TABPOS < 1 Then Exit Sub     '   25 Oct '13

        TABCOUNTER = 0
        Do
            L1 = InStr(1, CURRENT_LINE, vbTab)
            If L1 = 0 Then                              '   no more TABS left on line
                BYTE0 = BYTE0 + CURRENT_LINE            '   give whole line up to requested tabcount
                CURRENT_LINE = ""
                Exit Do
            Else
                TABCOUNTER = TABCOUNTER + 1
                BYTE0 = BYTE0 + Left(CURRENT_LINE, L1)  '   increment BYTE0
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - L1)
            End If
        Loop While TABCOUNTER < TABPOS

        BYTE1 = BYTE0
        If Right(BYTE1, 1) = vbTab Then BYTE1 = Left(BYTE1, Len(BYTE1) - 1)

        SUBMESSAGE = "Code.TABCOUNT"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub STRIP_PUNCH_STATUS()


        '   copies PunchNums.txt to array, strips trailing status, restores file.
        '   punchline contains fields to followng effect:
        '   1 - punch character, if over 10 punchStatus= 0
        '   2 - punchTime (seconds since start); 3 - punchSpeed
        '   2 (old) punch drift; 3 (old) - relative time; 
        '   4 - 0 or elapsed time on control
        '   (triple field - clock time (8 char), elapsed time (-5 or 8 char), elapsed minutes)
        '   5 - travel speed (if valid); if RAW distance given 6 - distance
        '   (travel speed, distance both included into punchLine)

        Dim PATH As String, punchLINE As String, B As String
        Dim L1 As Integer, FILENUM As Integer

        If ERRORTRAP Then On Error Resume Next

        PATH = PARENTPATH & "\PunchNums.txt"

        B = Dir(PATH, FileAttribute.Normal)
        ' Dir returns the name only if the file exists; the name is compared in upper case.
        If UCase(B) <> "PUNCHNUMS.TXT" Then Exit Sub

        FILENUM = FreeFile()
        FileOpen(FILENUM, PARENTPATH & "\PunchNums.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)

        ReDim PUNCHLINES(0)          '    MAIN ARRAY
        L1 = 0
        punchLINE = ""
        Do Until EOF(FILENUM)
            punchLINE = LineInput(FILENUM)
            ReDim Preserve PUNCHLINES(UBound(PUNCHLINES) + 1)
            PUNCHLINES(UBound(PUNCHLINES)) = punchLINE          '   store the whole punchLine

            L1 = L1 + 1
            If Left(punchLINE, 4) = "END:" Then Exit Do
            ' The first three lines are kept whole. From the fourth on, only the first three
            ' fields are kept, still followed by their tab. The "END:" line is stored whole and
            ' ends reading, so lines after it are not written back.
            If L1 > 3 Then
                CURRENT_LINE = punchLINE
                TABPOS = 3                       '   strip to status flag  - no spid
                TABCOUNT()
                PUNCHLINES(UBound(PUNCHLINES)) = BYTE0
            End If
        Loop

        FileClose(FILENUM)
        ' Fewer than five lines read leaves the file unchanged; five or more rewrite it in place.
        If UBound(PUNCHLINES) < 5 Then Exit Sub   '   no punches, nothing to do

        FILENUM = FreeFile()
        FileOpen(FILENUM, PARENTPATH & "\PunchNums.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default)  '   reset file
        For L1 = 1 To UBound(PUNCHLINES)
            Print(FILENUM, PUNCHLINES(L1) & vbCrLf)       '   statuses stripped
        Next
        FileClose(FILENUM)

        SUBMESSAGE = "Code.STRIP_PUNCH_STATUS"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub STRIP_TAG_FILE()
        '   copies TagNums.txt to array,strips trailing space delimited tag numbers, restores file
        Dim TagNumsPath As String, tagNums As String, tagLINE As String
        Dim TAGLINESinMEMORY As Integer, FILENUM As Integer

        If ERRORTRAP Then On Error Resume Next

        TagNumsPath = PARENTPATH & "\TagNums.txt"

        tagNums = Dir(TagNumsPath, FileAttribute.Normal)

        If UCase(tagNums) <> "TAGNUMS.TXT" Then Exit Sub   '   if file doesn't exist, nothing to do

        FILENUM = FreeFile()
        FileOpen(FILENUM, PARENTPATH & "\TagNums.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)

        ReDim TAGSTRINGS(0)          '    MAIN ARRAY
        tagLINE = ""
        TAGLINESinMEMORY = 0
        Do Until EOF(FILENUM)
            tagLINE = LineInput(FILENUM)
            ReDim Preserve TAGSTRINGS(UBound(TAGSTRINGS) + 1)
            TAGSTRINGS(UBound(TAGSTRINGS)) = tagLINE          '   store the whole tagLine

            TAGLINESinMEMORY = TAGLINESinMEMORY + 1
            If Left(tagLINE, 4) = "END:" Then Exit Do
            ' From the fourth line on, only the first field and its tab are kept.
            If TAGLINESinMEMORY > 3 Then
                CURRENT_LINE = tagLINE
                TABPOS = 1
                TABCOUNT()                      '   strip to first tab
                TAGSTRINGS(UBound(TAGSTRINGS)) = BYTE0
            End If
        Loop

        FileClose(FILENUM)
        ' Fewer than five lines read leaves the file unchanged.
        If UBound(TAGSTRINGS) < 5 Then Exit Sub   '   no tags, nothing to do

        FILENUM = FreeFile()
        FileOpen(FILENUM, PARENTPATH & "\TagNums.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default)  '   reset file
        For TAGLINESinMEMORY = 1 To UBound(TAGSTRINGS)
            Print(FILENUM, TAGSTRINGS(TAGLINESinMEMORY) & vbCrLf)       '   tag numbers stripped
        Next
        FileClose(FILENUM)

        SUBMESSAGE = "Code.STRIP_TAG_FILE"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub GetColumn()

        '   given CURRENT_LINE, returns in BYTE0 the tab-separated field number COLUMN, or "" if there is none

        Dim TEMP As String = CURRENT_LINE & "."
        Dim L1 As Integer, C1 As Integer

        Dim TBE As String

        If ERRORTRAP Then On Error Resume Next

        TBE = CURRENT_LINE     '   TO BE EDITED

        BYTE0 = ""
        C1 = 1
        Do
            If Len(TBE) = 0 Then
                BYTE0 = ""
                Exit Do
            End If
            L1 = InStr(1, TBE, vbTab)      '       find each TAB position
            If L1 = 0 Then
                BYTE0 = TBE
                TBE = ""                 '   LINE HANDLED
                Exit Do
            End If

            BYTE0 = Left(TBE, L1 - 1)     '       position of the column requested
            TBE = Right(TBE, Len(TBE) - L1)      '       leaving only the bit to be searched
            If C1 = COLUMN Then Exit Do
            C1 = C1 + 1                  '   NEXT COLUMN

        Loop

        ' COLUMN counts from 1; zero, a negative value or a column past the last field gives "".
        ' Unlike TABCOUNT, this leaves CURRENT_LINE as it was.
        If C1 <> COLUMN Then BYTE0 = ""
        If BYTE0 = vbTab Then BYTE0 = ""

        SUBMESSAGE = "Code.GetColumn " & TEMP
        If Err.Number <> 0 Then ADDtoLOG()


    End Sub

    Public Sub TabsToCommas()
        '   changes tabs to commas everywhere
        Dim L1 As Integer
        Dim TEMP As String = CURRENT_LINE & "."          '       preserve original string for error message
        SUBMESSAGE = "Sub TabsToCommas"
        If ERRORTRAP Then On Error Resume Next
        Do
            L1 = InStr(1, CURRENT_LINE, vbTab)
            If L1 = 0 Then Exit Do
            CURRENT_LINE = Left(CURRENT_LINE, L1 - 1) & ", " & Right(CURRENT_LINE, Len(CURRENT_LINE) - L1)
        Loop

        SUBMESSAGE = "Code.TabsToCommas " & TEMP
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub OnlyMAXnumNAMES()
        '   given string containing names, service to return to BYTE0 a string containing only MAXnumNAMES of names
        '   and including maximum length MAXlineLENGTH
        '   Modified 29 Jan '13 to remove duplicate names on the line.

        Dim C1 As Integer, L1 As Integer, K2 As Integer
        Dim NONAME As String, ONENAME As String, REGISTERNAME As String

        Dim KX As String

        If ERRORTRAP Then On Error Resume Next

        NONAME = "Code.OnlyMAXnumNAMES. " & CURRENT_LINE & ". "
        NAMESinLINE = 0                                         ' numberednames
        NAMESLefT = 0
        BYTE0 = ""
        ONENAME = ""

        Do           '   up to MAXnumNAMES names and up to MAXLINELENGTH characters
            L1 = InStr(1, CURRENT_LINE, ",")
            ' Empty input returns BYTE0 "" with NAMESinLINE 0.
            If L1 = 0 And Len(CURRENT_LINE) = 0 Then Exit Do    '   and be done
            If L1 = 0 Then
                REGISTERNAME = CURRENT_LINE
                ONENAME = ""
            Else
                REGISTERNAME = Left(CURRENT_LINE, L1 - 1)
                ONENAME = LTrim(Right(CURRENT_LINE, Len(CURRENT_LINE) - L1))     '   remaining names
            End If

            NAMESinLINE = NAMESinLINE + 1     '   copy names up to MAXnumNAMES previously listed
            If NAMESinLINE = 1 Then
                KX = REGISTERNAME
                ' An empty first name, as in a line starting with a comma, ends the loop with
                ' CURRENT_LINE untouched. When MAXnumNAMES is above 1 the whole line is then
                ' passed through as one name.
                If REGISTERNAME = "" Then Exit Do

                '                   here we remove repeated names on the line.
                K2 = 0
                ' Copies of the first name at the start of the remaining text are removed, in up
                ' to eleven passes, ignoring case.
                Do
                    If REGISTERNAME = "" Then Exit Do
                    L1 = InStr(1, ONENAME & ",", KX & ",", vbTextCompare)
                    If L1 = 1 Then
                        ONENAME = Trim(Mid(ONENAME, Len(KX) + 2))
                        K2 = K2 + 1
                    Else
                        Exit Do
                    End If
                Loop While K2 <= 10

                BYTE0 = REGISTERNAME

            Else
                ' A later name already in BYTE0 is skipped, ignoring case.
                If InStr(1, ", " & BYTE0 & ",", ", " & REGISTERNAME & ",", vbTextCompare) = 0 Then BYTE0 = BYTE0 & ", " & REGISTERNAME
            End If

            CURRENT_LINE = ONENAME
            ' With no length limit the line stops at exactly MAXnumNAMES names. With a limit,
            ' names keep being added past MAXnumNAMES while the next one still fits.
            If NAMESinLINE >= MAXnumNAMES And MAXLineLENGTH = 0 Then Exit Do   '   MAXnumNAMES on the line, don't add up to length.

            K2 = Len(ONENAME)                        '   add no more than length of remaining names to the line
            L1 = InStr(1, ONENAME, ",")          '   limiting number of characters to MAXLineLENGTH
            If L1 <> 0 Then K2 = L1 - 1

        Loop While Len(BYTE0) + K2 <= MAXLineLENGTH Or MAXLineLENGTH = 0 Or NAMESinLINE < MAXnumNAMES

        ' When fewer than MAXnumNAMES names were taken, the leftover text is appended whole and
        ' counted as one name.
        If NAMESinLINE < MAXnumNAMES And CURRENT_LINE <> "" Then
            If BYTE0 <> "" Then BYTE0 = BYTE0 & ", " & CURRENT_LINE Else BYTE0 = CURRENT_LINE
            CURRENT_LINE = ""
            NAMESinLINE = NAMESinLINE + 1
            Exit Sub
        End If

        If ONENAME = "" Then Exit Sub        '   exit immediately, names accounted for
        '   count names left in line
        Do
            L1 = InStr(1, ONENAME, ", ")
            If L1 = 0 Then
                If Len(ONENAME) > 1 Then NAMESLefT = NAMESLefT + 1          ' last name over the limit
                Exit Do
            End If

            If Left(ONENAME, 1) <> "," And Len(ONENAME) > 1 Then
                NAMESLefT = NAMESLefT + 1     '   include any name starting with a non-comma leading (sloppy comma handling by operator)
            End If

            ONENAME = Right(ONENAME, Len(ONENAME) - L1 - 1)

        Loop

        SUBMESSAGE = NONAME
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Function HEX2BINARY(sourceLine As String) As String
        '   Converts HEX string to BINARY VALUES 0 & 1
        Dim BITS As String, B As String, CH As String
        Dim LINE As String, L1 As Integer
        BITS = ""
        LINE = sourceLine
        Do           '        'continue string until exhausted
            If Len(LINE) = 0 Then Exit Do
            B = Left(LINE, 1)     '        'pick off each hex character
            LINE = Right(LINE, Len(LINE) - 1)
            CH = "&H" & B
            ' Val reads "&H" plus one character, so hex digits are read without regard to case. A
            ' non-hex character reads as 0 and adds "0000". For example, "A3" gives "10100011".
            L1 = CInt(Val(CH))
            Select Case L1
                Case 0
                    BITS = BITS & "0000"
                Case 1
                    BITS = BITS & "0001"
                Case 2
                    BITS = BITS & "0010"
                Case 3
                    BITS = BITS & "0011"
                Case 4
                    BITS = BITS & "0100"
                Case 5
                    BITS = BITS & "0101"
                Case 6
                    BITS = BITS & "0110"
                Case 7
                    BITS = BITS & "0111"
                Case 8
                    BITS = BITS & "1000"
                Case 9
                    BITS = BITS & "1001"
                Case 10
                    BITS = BITS & "1010"
                Case 11
                    BITS = BITS & "1011"
                Case 12
                    BITS = BITS & "1100"
                Case 13
                    BITS = BITS & "1101"
                Case 14
                    BITS = BITS & "1110"
                Case 15
                    BITS = BITS & "1111"
            End Select
        Loop

        HEX2BINARY = BITS            '    'end of string - hex.2 bin


    End Function

    Public Function Binary2Dec(LineIn As String) As Long
        Dim exponent As Integer, bits As Long, S As String
        exponent = 0                 '        'count each place for power of 2
        bits = 0                     '        filled with binary values (0,1) too big for integer...
        S = LineIn
        Do
            If Len(S) = 0 Then Exit Do
            ' The rightmost character is worth 2^0, and any character other than "1" counts as 0,
            ' so "1011" gives 11. A 1 at place 63 or beyond overflows the Long.
            Dim CHARS As String = Right(S, 1)     '        pick off each byte from right to left
            S = Left(S, Len(S) - 1)      '        set for next char

            If CHARS = "1" Then
                bits = bits + (2 ^ exponent)     '        add to value if 1
            End If

            '        (no need to add if byte=0)
            exponent = exponent + 1      '        next power of 2

        Loop

        Binary2Dec = bits            '        'done

    End Function

    Public Sub SPLASH(timeCount As Integer, toneS As String, stoRy As String)
        Dim L1 As Integer, C1 As Integer

        ' While rescoring, the message is discarded, not queued.
        If ScrollRescoring = True Then Exit Sub       '   "Cannot display while rescoring."

        If ERRORTRAP Then On Error Resume Next

        ' The three queues are parallel strings of entries, each ended by a null character. Every
        ' call appends one entry to each and a drop removes one from each, which keeps them
        ' aligned. Message text must not itself contain a null character.
        SPLASHTIME = SPLASHTIME & timeCount & vbNullChar
        SPLASHTONE = SPLASHTONE & toneS & vbNullChar
        SPLASHMESSAGE = SPLASHMESSAGE & stoRy & vbNullChar

        ' C1 ends as the number of queued entries, counting every terminator but the final one.
        ' With three already queued, the new one makes C1 reach 4.
        C1 = 1                       '       message #1
        L1 = 1
        Do
            L1 = InStr(L1, SPLASHMESSAGE, vbNullChar)
            If L1 = 0 Or L1 = Len(SPLASHMESSAGE) Then Exit Do
            C1 = C1 + 1

            If C1 > 3 Then Exit Do         '   more than three messages queued

            L1 = L1 + 1
        Loop

        ' Only the oldest entry is dropped, so at most three stay queued: A, B, C plus a new D
        ' leave B, C, D.
        If C1 > 3 Then
            '       drop the oldest message
            L1 = InStr(1, SPLASHTIME, vbNullChar)
            SPLASHTIME = Right(SPLASHTIME, Len(SPLASHTIME) - L1)
            L1 = InStr(1, SPLASHTONE, vbNullChar)
            SPLASHTONE = Right(SPLASHTONE, Len(SPLASHTONE) - L1)
            L1 = InStr(1, SPLASHMESSAGE, vbNullChar)
            SPLASHMESSAGE = Right(SPLASHMESSAGE, Len(SPLASHMESSAGE) - L1)
        End If

        ' When SPLASHINUSE is set the message only waits in the queue; otherwise any open flash
        ' window is closed and a new one is shown.
        If SPLASHINUSE = False Then                  '       retrieve first splash message
            For Each Item As Window In System.Windows.Application.Current.Windows
                If Item.Name = "WPFMessageFlash" Then
                    Item.Close()
                End If
            Next

            Dim obj As New MessageFlash
            MESSAGE_FLASH = obj
            obj.Show()

        End If

        SUBMESSAGE = "Code.SPLASH " & SPLASHTIME & "; " & SPLASHTONE & "; " & SPLASHMESSAGE & "."

        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Module
