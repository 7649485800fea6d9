' Validates, splits and reformats single text lines held in module-wide strings. Callers load
' CURRENT_LINE, LINEWITHTABS, PARENTPATH and DIRNAME, or a date string, call a routine, then read
' BYTE0, BYTE1, TABSPACEDLINE, MESSAGE4, DIREXISTS or the RANKORDER fields, so calls must follow
' that load-call-read order. The stripping routines peel one field off the front of CURRENT_LINE
' per call, shortening it, and LineRank chains such field reads with the four-letter base-25 code
' of Alpha2Dec to build a numeric sort key. The 5A checks report failure by setting STATECOUNTER
' to 200, DONEXTINLOOP to True and ErrorMessage. When ERRORTRAP is True, most routines run on past
' runtime errors and pass SUBMESSAGE to ADDtoLOG at the end.
Partial Module Code
    ''' <summary>
    ''' Module-wide state shared by the routines below; CURRENT_LINE is consumed by the stripping
    ''' routines and BYTE0 receives the field each one removes.
    ''' </summary>
    Public ErrorMessage As String, LINEWITHTABS As String, TABSPACEDLINE As String, CURRENT_LINE As String,
        LOCALCHARACTER As String, THISLINETAG As String, DATALINE As String, STRIPPEDSTRING As String,
        FIRSTRANK As Long, SECONDRANK As Long, RANKORDER1 As Long, RANKORDER2 As Long, RANKORDER3 As Long,
        RANKORDER4 As Long, RANKORDER5 As Long, BYTE0 As String, BYTE1 As String, BYTE3 As String, BASEIDSUM As Long,
        DECIN As Long, TAGREFERENCETIME As Date, TAGDECIMAL As String, PARENTPATH As String, SCOREDLINETAG As String,
        DIRNAME As String, FOUNDDIR As String, DONEXTINLOOP As Boolean, DIREXISTS As Boolean

    ''' <summary>
    ''' Normalises separators in two passes: each comma loses one space before it and gains a
    ''' leading space after it if none is there, then each "&amp;" gets the same treatment and is
    ''' replaced by a comma; e.g. "a ,b&amp;c" becomes "a, b" plus ", c", giving "a, b, c".
    ''' </summary>
    Function CommaSpace(stringin As String) As String
        ' With ERRORTRAP set, a runtime error skips to the next line and is logged once at the end
        ' via Err.Number.
        If ERRORTRAP = True Then On Error Resume Next
        CommaSpace = stringin
        Dim commaposition As Integer, workingstring As String, returnstring As String = ""
        workingstring = stringin
Again1:
        commaposition = InStr(1, workingstring, ",", vbBinaryCompare)
        If commaposition = 0 Then GoTo Done1
        returnstring = returnstring & Left(workingstring, commaposition - 1)
        ' Only one trailing space is removed, so "a  ,b" keeps one space before the comma.
        If Right(returnstring, 1) = " " Then returnstring = Left(returnstring, Len(returnstring) - 1)
        workingstring = Right(workingstring, Len(workingstring) - commaposition)
        If Left(workingstring, 1) <> " " And Len(workingstring) > 0 Then workingstring = " " & workingstring
        ' A comma is appended only when text follows it, so a trailing comma in the input is
        ' dropped rather than kept.
        If Len(workingstring) > 0 Then returnstring = returnstring & ","
        GoTo Again1
Done1:
        CommaSpace = returnstring & workingstring
        If Right(CommaSpace, 1) = "," Then CommaSpace = Left(CommaSpace, Len(CommaSpace) - 1)
        ' The second pass starts from the comma-normalised text, not from the original input.
        workingstring = returnstring & workingstring
        returnstring = ""
Again2:
        commaposition = InStr(1, workingstring, "&", vbBinaryCompare)
        If commaposition = 0 Then GoTo Done2
        returnstring = returnstring & Left(workingstring, commaposition - 1)
        If Right(returnstring, 1) = " " Then returnstring = Left(returnstring, Len(returnstring) - 1)
        workingstring = Right(workingstring, Len(workingstring) - commaposition)
        If Left(workingstring, 1) <> " " And Len(workingstring) > 0 Then workingstring = " " & workingstring
        ' The "&" itself is not copied back; a comma takes its place.
        If Len(workingstring) > 0 Then returnstring = returnstring & ","
        GoTo Again2
Done2:
        CommaSpace = returnstring & workingstring
        SUBMESSAGE = "Code.Function CommaSpace " & stringin
        If Err.Number <> 0 Then ADDtoLOG()
    End Function

    ''' <summary>
    ''' Succeeds silently; it never resets STATECOUNTER, so a 200 left by an earlier failure
    ''' persists.
    ''' </summary>
    Sub Check5A()
        If Left(CURRENT_LINE, 2) <> "5A" Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Line must start with 5A."

        End If

    End Sub

    ''' <summary>
    ''' Because Check5A does not clear STATECOUNTER, this also exits early if STATECOUNTER was
    ''' already 200 on entry.
    ''' </summary>
    Sub Check5A_and_SUM()
        Check5A()
        If STATECOUNTER = 200 Then Exit Sub
        GetDelimitedText()
        GetDelimitedText()
        ' The value compared is what BYTE0 holds after the second GetDelimitedText call, passed
        ' through Hex2Dec and checked against BASEIDSUM.
        If Hex2Dec(BYTE0) <> BASEIDSUM Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Line Checksum Error in 5A."

        End If
    End Sub
    ''' <summary>
    ''' Sums every field after the 5A marker except the last, starting from 90, and requires the
    ''' last field to equal that sum Mod 256; e.g. data fields giving 1 and 2 make SUM 93, so the
    ''' line passes only if the final field gives 93.
    ''' </summary>
    Sub CheckEpromLine()
        If ERRORTRAP = True Then On Error Resume Next
        Dim ORIGINALLINE As String, SUBMESS As String, SUM As Long, LINESUM As Long
        SUBMESS = "CheckEpromLine " & CURRENT_LINE & ". "
        Check5A()
        If STATECOUNTER = 200 Then Exit Sub
        SUM = 90
        DATALINE = ""
        ORIGINALLINE = CURRENT_LINE
        ' Drops the first three characters (the 5A marker and one following character) so parsing
        ' starts at the first data field.
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 3)
        ' Text of four characters or fewer left over is treated as the final checksum field and
        ' read after the loop.
        Do While Len(CURRENT_LINE) > 4
            GetDelimitedText()
            ' DATALINE collects the data fields concatenated in order, for use after a successful
            ' check.
            DATALINE = DATALINE & BYTE0
            SUM = SUM + Hex2Dec(BYTE0)
        Loop
        GetDelimitedText()
        LINESUM = Hex2Dec(BYTE0)
        If LINESUM <> SUM Mod 256 Then
            ' CURRENT_LINE was consumed by the parse, so both branches restore it for the caller.
            CURRENT_LINE = ORIGINALLINE
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Line Checksum Error in 5A."
        Else
            CURRENT_LINE = ORIGINALLINE
            SUBMESSAGE = SUBMESS
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Expands tabs to stops every eight columns after removing leading spaces; CHARACTERPOINTER
    ''' tracks the output column, starting at 1.
    ''' </summary>
    Sub Space_the_Tabs()
        If ERRORTRAP = True Then On Error Resume Next
        Dim NUMBERCHARACTERS As Integer, I As Integer, LOCALINCREMENT As Integer, SUBMESS As String
        SUBMESS = "Code.Space_the_Tabs " & LINEWITHTABS & ". "
        TABSPACEDLINE = ""
        ' The stripped text is written back to LINEWITHTABS, so the caller's input is changed too.
        LINEWITHTABS = StripLeadingSpaces(LINEWITHTABS)
        NUMBERCHARACTERS = Len(LINEWITHTABS)
        ' An empty line returns an empty TABSPACEDLINE without reaching the log step.
        If NUMBERCHARACTERS = 0 Then Exit Sub
        CHARACTERPOINTER = 1
        For I = 1 To NUMBERCHARACTERS
            LOCALCHARACTER = Left(Right(LINEWITHTABS, NUMBERCHARACTERS - I + 1), 1)
            If LOCALCHARACTER = vbTab Then
                ' Pads to the next column of the form 8k+1: at column 3 the increment is 6,
                ' reaching column 9; at column 8 the formula gives 9, which becomes 1, also
                ' reaching column 9.
                LOCALINCREMENT = 9 - (CHARACTERPOINTER Mod 8)
                If LOCALINCREMENT = 9 Then LOCALINCREMENT = 1
                For KOUNT As Integer = 1 To LOCALINCREMENT
                    TABSPACEDLINE = TABSPACEDLINE & " "
                    CHARACTERPOINTER = CHARACTERPOINTER + 1
                Next
            Else
                TABSPACEDLINE = TABSPACEDLINE & LOCALCHARACTER
                CHARACTERPOINTER = CHARACTERPOINTER + 1
            End If
        Next
        SUBMESSAGE = SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Reads PARENTPATH and DIRNAME; on return DIREXISTS and FOUNDDIR report a match and
    ''' DirSearchTimeout reports a slow miss.
    ''' </summary>
    Sub DoesDirectoryExist()
        ' Any error jumps to L0, leaving the flags as they were set at the failing step.
        On Error GoTo L0
        DIREXISTS = False
        FOUNDDIR = ""
        DirSearchTimeout = False
        Dim WRKSTR As String, StartTime As Long
        WRKSTR = PARENTPATH & "\" & DIRNAME
        ' Now.Ticks counts 100-nanosecond units, hence the division by 10,000,000 to get seconds
        ' below.
        StartTime = Now.Ticks

        If My.Computer.FileSystem.DirectoryExists(WRKSTR) = True Then
            DIREXISTS = True
            FOUNDDIR = DIRNAME
            WRKSTR = Dir(PARENTPATH & "\", 16) 'execute a dummy Dir command to avoid premature termination if the next search is successful
        Else
            ' The timeout flag is set only when the directory is not found and the check took more
            ' than five seconds.
            If (Now.Ticks - StartTime) / 10000000 > 5 Then DirSearchTimeout = True
        End If

        Exit Sub
L0:
        'Initialize Dir
        WRKSTR = Dir(PARENTPATH & "\", 16)
    End Sub

    ''' <summary>
    ''' Rewrites a date-time string into MESSAGE4 with a 0-23 style hour padded to two characters,
    ''' then applies NZtoAussie for the current ENGLISH setting.
    ''' </summary>
    Sub Twelve2Twentyfour(inputtime As String)
        If ERRORTRAP = True Then On Error Resume Next
        Dim SUBMESS As String _
            , slashposition As Integer _
            , firstspaceposition As Integer _
            , colonposition As Integer

        SUBMESS = "Code.Twelve2Twentyfour " & inputtime & ". "

        'The first conditional checks for Enter blank lines and  without checking the Retain AM/PM
        'pending lines box.
        If Right(inputtime, 2) = "AM" And Left(Right(inputtime, 11), 2) = "12" Then
            ' Eleven characters from the end is the start of a two-digit "hh:mm:ss AM" time, so
            ' "1/02/2020 12:30:00 AM" becomes "1/02/2020 0:30:00 AM".
            MESSAGE4 = Left(inputtime, Len(inputtime) - 11) & " 0" & Right(inputtime, 9)
        Else
            If Left(Right(inputtime, 11), 1) = " " Then
                ' A space at that position means a one-digit hour, so an extra space is inserted
                ' to keep the time column aligned.
                MESSAGE4 = Left(inputtime, Len(inputtime) - 11) & " " & Right(inputtime, 11)
            Else
                MESSAGE4 = inputtime
            End If
            ' A bare date shorter than 11 characters gets a midnight time appended.
            If Len(MESSAGE4) < 11 Then MESSAGE4 = MESSAGE4 & "  0:00:00 AM"
        End If

        'The following several lines are unnecessary,
        'given the previous code, unless entries are made
        'in the m/d/yy format
        slashposition = InStr(1, MESSAGE4, "/")
        ' A one-digit first date part is padded with a leading space to keep the date the same
        ' width.
        If slashposition = 2 Then MESSAGE4 = " " & MESSAGE4

        'see that there is not a spurious "0" before the hour
        firstspaceposition = InStr(8, MESSAGE4, " ")
        colonposition = InStr(firstspaceposition, MESSAGE4, ":")
        ' Exactly one character between that space and the colon means a one-digit hour; e.g. "
        ' 1/02/2020 0:30:00 AM" has the space at 11 and the colon at 13, and becomes " 1/02/2020
        ' 0:30:00 AM".
        If colonposition - firstspaceposition = 2 Then
            Dim STRING2 As String, STRING1 As String
            STRING2 = Right(MESSAGE4, Len(MESSAGE4) - colonposition + 2)
            STRING1 = Left(MESSAGE4, firstspaceposition)
            MESSAGE4 = STRING1 & " " & STRING2
        End If

        MESSAGE4 = NZtoAussie(MESSAGE4)

        SUBMESSAGE = SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes the value as four letters in base 25 from an alphabet that skips I; the digits are
    ''' output in the order fourth, first, third, second, e.g. 100 gives DEC2 = 4 and so "AAAE".
    ''' </summary>
    Function Dec2Alpha(DECIN As Long) As String 'DECIN is expected to be a 16-bit quantity
        'Each of the 4 alphas consists of a 2 digit set of base 25 numbers
        'The multiplier for the 2nd, third and fourth digit are 25, 625 and 15625
        Dim LOCALDECIN As Long
        ' 390625 is 25 to the fourth power, so only four base-25 digits are kept.
        LOCALDECIN = DECIN Mod 390625
        Dim ALPHAARRAY(25) As String
        Dim ALPHAINDEX As Integer, DEC1 As Integer, DEC2 As Integer, DEC3 As Integer, DEC4 As Integer
        For I As Integer = 1 To 25
            ALPHAINDEX = I
            ' Skipping index 9 leaves out the letter I, so entry 9 is J and entry 25 is Z.
            If ALPHAINDEX >= 9 Then ALPHAINDEX = ALPHAINDEX + 1
            ALPHAARRAY(I) = Chr(ALPHAINDEX + 64)
        Next
        DEC1 = LOCALDECIN Mod 25
        DEC2 = ((LOCALDECIN - DEC1) / 25) Mod 25
        DEC3 = ((LOCALDECIN - DEC1 - 25 * DEC2) / 625) Mod 25
        DEC4 = ((LOCALDECIN - DEC1 - 25 * DEC2 - 625 * DEC3) / 15625) Mod 25
        Dec2Alpha = ALPHAARRAY(DEC4 + 1) & ALPHAARRAY(DEC1 + 1) & ALPHAARRAY(DEC3 + 1) & ALPHAARRAY(DEC2 + 1)
    End Function


    ''' <summary>
    ''' Inverse of Dec2Alpha: "AAAE" gives 25 * 4 = 100; input is upper-cased and padded on the left
    ''' with A (digit 0), and only the last four characters count.
    ''' </summary>
    Function Alpha2Dec(ALPHAIN As String) As Long
        Dim ALPHADIGIT2 As Integer, ALPHADIGIT1 As Integer, ALPHADIGIT4 As Integer, ALPHADIGIT3 As Integer
        Dim ALPHAIN1 As String, ALPHASTRING As String
        ALPHAIN1 = Right("AAAA" & UCase(ALPHAIN), 4)
        ALPHASTRING = "ABCDEFGHJKLMNOPQRSTUVWXYZ"
        ALPHADIGIT1 = InStr(1, ALPHASTRING, Left(Right(ALPHAIN1, 4), 1), 1) - 1
        ALPHADIGIT2 = InStr(1, ALPHASTRING, Left(Right(ALPHAIN1, 3), 1), 1) - 1
        ALPHADIGIT3 = InStr(1, ALPHASTRING, Left(Right(ALPHAIN1, 2), 1), 1) - 1
        ALPHADIGIT4 = InStr(1, ALPHASTRING, Left(Right(ALPHAIN1, 1), 1), 1) - 1
        Alpha2Dec = 15625 * ALPHADIGIT1 + 625 * ALPHADIGIT3 + 25 * ALPHADIGIT4 + ALPHADIGIT2
    End Function

    ''' <summary>
    ''' Converts between regional date-time forms according to ENGLISH; strings shorter than four
    ''' characters, and the AUS, Canada and UK settings, return the input unchanged.
    ''' </summary>
    Function NZtoAussie(LineIn As String) As String
        If ERRORTRAP = True Then On Error Resume Next
        Dim SUBMESS As String, TESTLINE As String, LINE2 As String, USALINE As String
        SUBMESS = "Code.NZtoAussie. " & LineIn & ". "
        NZtoAussie = LineIn
        If Len(LineIn) < 4 Then Exit Function
        TESTLINE = LineIn
        If ENGLISH = "NZ" Then
            ' amPm is a shared field, so this overwrites any value a caller left in it.
            amPm = Right(TESTLINE, 4)
            ' NZ form ends in "a.m." or "p.m."; those four characters are replaced by AM or PM,
            ' chosen by their first letter.
            If Right(amPm, 1) = "." Then
                TESTLINE = Left(TESTLINE, Len(TESTLINE) - 4)
                If UCase(Left(amPm, 1)) = "A" Then
                    NZtoAussie = TESTLINE & "AM"
                Else
                    NZtoAussie = TESTLINE & "PM"
                End If
            End If
        Else
            If ENGLISH = "AUS" Then
            Else
                If ENGLISH = "USA" Then
                    Dim FIRSTSLASHPOS As Integer, SECONDSLASHPOS As Integer
                    ' USA swaps the first two slash-separated parts: "12/05/2020 1:00:00 PM" gives
                    ' USALINE "12" and LINE2 "05", which becomes "5", yielding "5/12/2020 1:00:00
                    ' PM".
                    FIRSTSLASHPOS = InStr(1, TESTLINE, "/")
                    USALINE = Left(TESTLINE, FIRSTSLASHPOS - 1)
                    ' The part moved to second place is padded to two digits, while a leading zero
                    ' is removed from the part moved to first place.
                    If Len(USALINE) = 1 Then USALINE = "0" & USALINE
                    SECONDSLASHPOS = InStr(FIRSTSLASHPOS + 1, TESTLINE, "/")
                    LINE2 = Left(TESTLINE, SECONDSLASHPOS - 1)
                    LINE2 = Right(LINE2, SECONDSLASHPOS - FIRSTSLASHPOS - 1)
                    If Len(LINE2) = 2 And Val(Left(LINE2, 1)) = 0 Then LINE2 = Right(LINE2, 1)
                    NZtoAussie = LINE2 & "/" & USALINE & Right(TESTLINE, Len(TESTLINE) - SECONDSLASHPOS + 1)
                Else
                    If ENGLISH = "Canada" Then
                    Else
                        If ENGLISH = "UK" Then
                        End If
                    End If
                End If
            End If
        End If
        SUBMESSAGE = SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()
    End Function

    ''' <summary>
    ''' Replaces a trailing AM or PM with "a.m." or "p.m." regardless of ENGLISH; any other ending,
    ''' or input of three characters or fewer, returns the input unchanged.
    ''' </summary>
    Function AussietoNZ(LineIn As String) As String
        If ERRORTRAP = True Then On Error Resume Next
        Dim SUBMESS As String, TESTLINE As String
        SUBMESS = "Code.AussietoNZ. " & LineIn & ". "
        AussietoNZ = LineIn
        If Len(LineIn) > 3 Then
            TESTLINE = LineIn
            amPm = Right(TESTLINE, 2)
            TESTLINE = Left(TESTLINE, Len(TESTLINE) - 2)
            If UCase(Left(amPm, 1)) = "A" Then
                AussietoNZ = TESTLINE & "a.m."
            Else
                If UCase(Left(amPm, 1)) = "P" Then
                    AussietoNZ = TESTLINE & "p.m."
                End If
            End If
        End If
        SUBMESSAGE = SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()
    End Function

    ''' <summary>
    ''' Builds a numeric sort key for a delimited result line by reading fields off CURRENT_LINE in
    ''' a fixed order, and sets the RANKORDER fields, FIRSTRANK, SECONDRANK, THISLINETAG, TAGDECIMAL
    ''' and SCOREDLINETAG as side results.
    ''' </summary>
    Function LineRank(rankThisLine As String) As Long
        If ERRORTRAP = True Then On Error Resume Next
        Dim I As Integer, ISQUADLINE As Boolean, LINEISNUMBER As Boolean,
            FIRSTRANKSTRING As String, WHOLETIMESTRING As String, TIMESTRING As String,
            STATESTRING As String, MOUNTINGPOINT As Long, SUBMESS As String,
            TAGSTRING As String, FINISHTIMESTRING As String
        SUBMESS = "Code.LineRank. " & rankThisLine & ". "
        RANKORDER1 = 0
        RANKORDER2 = 0
        RANKORDER3 = 0
        RANKORDER4 = 2592000    'another month
        RANKORDER5 = 0
        FIRSTRANKSTRING = ""
        TIMESTRING = ""
        LineRank = 0
        ' The caller's CURRENT_LINE is replaced and consumed by the field reads below.
        CURRENT_LINE = rankThisLine
        FIRSTRANK = 0
        SECONDRANK = 0
        MOUNTINGPOINT = 1000000

        TabDelimitedText()
        ' The first field serves both as the time string being ranked and as the tag that decides
        ' the sign of RANKORDER2.
        WHOLETIMESTRING = STRIPPEDSTRING
        THISLINETAG = STRIPPEDSTRING

        'Squads always have "With" in the second field, which is empty for Individuals
        'Advance 2 fields to reveal
        'If "With", retrieve field 5 as RANKORDER5
        TabDelimitedText()
        GetDelimitedText()
        BYTE3 = BYTE0
        GetDelimitedText()
        If Left(BYTE0, 4) = "With" Then RANKORDER5 = Val(BYTE3)

        GetDelimitedText()
        STATESTRING = BYTE0
        RANKORDER3 = Val(STATESTRING)

        TabDelimitedText()
        GetDelimitedText()
        TabDelimitedText()
        FINISHTIMESTRING = STRIPPEDSTRING
        TabDelimitedText()

        ' The tag is padded on the right to four letters, so "E" becomes "EAAA", which gives
        ' 62500.
        TAGSTRING = Left(STRIPPEDSTRING & "AAAA", 4)
        TAGDECIMAL = Str(Alpha2Dec(TAGSTRING))
        If THISLINETAG = "" Then
            ' Lines whose first field is empty get a negative RANKORDER2, but LineRank itself
            ' still adds the positive tag value.
            RANKORDER2 = -Val(TAGDECIMAL)
        Else
            RANKORDER2 = Val(TAGDECIMAL)
        End If

        SCOREDLINETAG = STRIPPEDSTRING

        'any of the fields could have nothing in them

        'finish time
        'This could be the first 8 characters in the remainder of the line.  
        If IsDate(FINISHTIMESTRING) = True Then
            If CStr(TAGREFERENCETIME) <> "" Then
                RANKORDER4 = DateDiff(DateInterval.Second, TAGREFERENCETIME, CDate(FINISHTIMESTRING))
            End If
        End If

        ' An empty time field is ranked as "0000" with no 1,000,000 base offset, so such lines
        ' sort before all others.
        If WHOLETIMESTRING = "" Then
            WHOLETIMESTRING = "0000"
            MOUNTINGPOINT = 0
        End If

        'Separate whole time string between characters and numbers
        If Val(WHOLETIMESTRING) = 0 And WHOLETIMESTRING <> "0000" Then
            ISQUADLINE = False
        Else
            ISQUADLINE = True
        End If

        ' Collects the leading run of digits, or of non-digits in the other branch; the character
        ' that ends the run is in LOCALCHARACTER but already removed from TIMESTRING.
        For I = 1 To Len(WHOLETIMESTRING)
            LOCALCHARACTER = Left(WHOLETIMESTRING, 1)
            WHOLETIMESTRING = Right(WHOLETIMESTRING, Len(WHOLETIMESTRING) - 1)
            TIMESTRING = WHOLETIMESTRING
            LINEISNUMBER = IsCharNumber(LOCALCHARACTER)
            If (LINEISNUMBER = True And ISQUADLINE = True) _
            Or (LINEISNUMBER = False And ISQUADLINE = False) Then
                FIRSTRANKSTRING = FIRSTRANKSTRING & LOCALCHARACTER
            Else
                Exit For
            End If
        Next
        If ISQUADLINE = True Then
            Dim TEMPORARYTIMESTRING As String
            TEMPORARYTIMESTRING = TIMESTRING
            FIRSTRANK = 0
            ' A stopping "(" is put back, and FIRSTRANK adds Asc plus position for each remaining
            ' character; for "12(3)" that is 41 + 53 + 44 = 138, plus 12 from the digits, giving
            ' 150.
            If LOCALCHARACTER = "(" Then
                TIMESTRING = LOCALCHARACTER & TIMESTRING
                TEMPORARYTIMESTRING = TIMESTRING
                For I = 1 To (Len(TIMESTRING))
                    LOCALCHARACTER = Left(TIMESTRING, 1)
                    TIMESTRING = Right(TIMESTRING, Len(TIMESTRING) - 1)
                    FIRSTRANK = FIRSTRANK + (Asc(LOCALCHARACTER) + I)
                Next
            End If
            TIMESTRING = TEMPORARYTIMESTRING
            FIRSTRANK = FIRSTRANK + Val(FIRSTRANKSTRING)
            SECONDRANK = AlphaRank(TIMESTRING)

            RANKORDER1 = 1000 * FIRSTRANK + SECONDRANK
            ' For "12(3)" the key is 1,000,000 + 10000 * 150 + AlphaRank("(3)"), before the tag
            ' value is added.
            LineRank = MOUNTINGPOINT + 10000 * FIRSTRANK + SECONDRANK
        Else
            FIRSTRANK = AlphaRank(FIRSTRANKSTRING)
            SECONDRANK = Val(TIMESTRING)
            ' In this branch the leading letters are ranked with AlphaRank and the number after
            ' them is added directly.
            RANKORDER1 = 10 * FIRSTRANK + SECONDRANK
            LineRank = MOUNTINGPOINT + 100 * FIRSTRANK + SECONDRANK
        End If

        LineRank = LineRank + Val(TAGDECIMAL)

        SUBMESSAGE = SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()

    End Function


    ''' <summary>
    ''' Moves the text before the first comma into BYTE0 and keeps the rest after the comma; "12,34"
    ''' gives "12" and "34", and text without a comma is moved whole, leaving CURRENT_LINE empty.
    ''' </summary>
    Sub StripToComma()
        Dim L As Integer
        BYTE0 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        L = InStr(1, CURRENT_LINE, ",", vbBinaryCompare)
        If L = 0 Then
            BYTE0 = CURRENT_LINE
            CURRENT_LINE = ""
            Exit Sub
        End If
        BYTE0 = Left(CURRENT_LINE, L - 1)
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - L)
    End Sub

    ''' <summary>
    ''' Skips leading characters that are not ASCII digits or letters, copies the next run of
    ''' letters and digits (any case) into BYTE0, then skips separators so CURRENT_LINE starts at
    ''' the next field; ", 3A; x" gives "3A" and "x".
    ''' </summary>
    Sub StripFirstNumber()
        If ERRORTRAP = True Then On Error Resume Next
        Dim SEARCHCHAR As String, SUBMESS As String
        SUBMESS = CURRENT_LINE
        BYTE0 = ""
Again0:
        If Len(CURRENT_LINE) = 0 Then GoTo DONE
        SEARCHCHAR = Left(CURRENT_LINE, 1)
        If (Asc(SEARCHCHAR) > 47 And Asc(SEARCHCHAR) < 58) Or
               (Asc(UCase(SEARCHCHAR)) > 64 And _
                Asc(UCase(SEARCHCHAR)) < 91) Then GoTo Found0
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        GoTo Again0
Found0:
Again1:
        If Len(CURRENT_LINE) = 0 Then GoTo DONE
        SEARCHCHAR = Left(CURRENT_LINE, 1)
        If (Asc(SEARCHCHAR) > 47 And Asc(SEARCHCHAR) < 58) Or
               (Asc(UCase(SEARCHCHAR)) > 64 And _
                Asc(UCase(SEARCHCHAR)) < 91) Then
            BYTE0 = BYTE0 & SEARCHCHAR
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            GoTo Again1
        End If
Again2:
        If Len(CURRENT_LINE) = 0 Then GoTo DONE
        SEARCHCHAR = Left(CURRENT_LINE, 1)
        If (Asc(SEARCHCHAR) > 47 And Asc(SEARCHCHAR) < 58) Or
               (Asc(UCase(SEARCHCHAR)) > 64 And _
                Asc(UCase(SEARCHCHAR)) < 91) Then Exit Sub
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        GoTo Again2
DONE:
        SUBMESSAGE = "Code. StripFirstNumber " & SUBMESS
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Drops one leading tab or space, then copies up to the next tab into BYTE0, leaving that tab
    ''' at the front for the next call; "\tA\tB" gives "A" then "B", and back-to-back tabs give an
    ''' empty field.
    ''' </summary>
    Sub Strip1Tab()
        Dim LOCALCHARACTER As String
        BYTE0 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        If Left(CURRENT_LINE, 1) = vbTab Or Left(CURRENT_LINE, 1) = " " Then CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Do
            If Len(CURRENT_LINE) = 0 Then Exit Do
            LOCALCHARACTER = Left(CURRENT_LINE, 1)
            If LOCALCHARACTER = vbTab Then Exit Do
            BYTE0 = BYTE0 & LOCALCHARACTER
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Loop While Len(CURRENT_LINE) <> 0 AndAlso Left(CURRENT_LINE, 1) <> vbTab
    End Sub

    ''' <summary>
    ''' Consumes through the third tab, collecting every character passed, tabs included, in BYTE1,
    ''' then leaves BYTE0 to GetDelimitedText on the remainder; with fewer than three tabs the whole
    ''' line ends up in BYTE1 and BYTE0 stays empty.
    ''' </summary>
    Sub Strip3Tabs()
        BYTE0 = ""
        BYTE1 = ""
        If Len(CURRENT_LINE) = 0 Then Exit Sub
        Dim KAP As Integer
        KAP = 0
        Do
            BYTE1 = BYTE1 & Left(CURRENT_LINE, 1)
            If Left(CURRENT_LINE, 1) = vbTab Then
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                KAP = KAP + 1
                If KAP = 3 Then
                    GetDelimitedText()
                    Exit Sub
                End If
            Else
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            End If
        Loop While Len(CURRENT_LINE) <> 0
    End Sub

End Module
