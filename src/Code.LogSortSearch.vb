' Procedures here share module-level state rather than parameters: most read or consume
' CURRENT_LINE and leave the extracted field or result in BYTE0, CURRENT_LINE or another global.
' Under ERRORTRAP, procedures run with On Error Resume Next, set SUBMESSAGE to their own name, and
' hand any pending error to ADDtoLOG, which keeps a de-duplicated ERRLOG. Sorting is a three-step
' sequence: SortFileSetup resets the parallel arrays, AddLineToSortfile is called once per
' SORTLINE to append it with up to three numeric keys, and SORTSortRamFile then reorders
' SORTRAMFILE by those keys. The other helpers look up lines in HUNTRAMFILE, split text into lines
' or tab fields, decode a hex voltage reply, clean hex input and list spreadsheet files.
Imports System.IO

Partial Module Code



    ''' <summary>
    ''' Scans PUNCHLINES from index 1 for the first line whose field, read after the second
    ''' StripToTab call, equals PUNCHTOADD, and takes the next field as PUNCHSCORE. The reject path
    ''' and the not-found path both leave before the error check at the end, so errors on those
    ''' paths are not logged here.
    ''' </summary>
    Public Sub FindPunchValue()

        If ERRORTRAP Then On Error Resume Next

        Dim L As Integer
        Dim PUNCHFOUND As Boolean = False
        ' Reset first so callers see 0 whenever no usable punch is found.
        PUNCHSCORE = 0
        For L = 1 To UBound(PUNCHLINES)
            CURRENT_LINE = PUNCHLINES(L)
            StripToTab()
            StripToTab()
            If CInt(Val(BYTE0)) = PUNCHTOADD Then
                StripToTab()
                PUNCHSCORE = CInt(Val(BYTE0))
                Dim STATUSPOS As Integer = InStr(CURRENT_LINE, "Status", CompareMethod.Text)
                ' Any text left after the score must contain "Status" (any case) or the punch is
                ' rejected, e.g. "Status OK" passes while "Used" is refused.
                If CURRENT_LINE <> "" And STATUSPOS = 0 Then
                    MESSAGEACTIVE = True
                    reply = MsgBox("Punch " & PUNCHTOADD & " has " & CURRENT_LINE & " STATUS. Cannot add to score.", vbAbortRetryIgnore, "INVALID SCORING PUNCH")
                    PUNCHSCORE = 0
                    ' 3 is the Abort button of vbAbortRetryIgnore.
                    If reply = 3 Then
                        ROGAINE_ID.Close()
                    End If
                    Return
                End If
                PUNCHFOUND = True
                Exit For
            End If
        Next L

        If PUNCHFOUND = False Then
            MESSAGEACTIVE = True
            reply = MsgBox("Punch value not found. Check the Punch number", 48, "No Punch VALUE.")
            Exit Sub
        End If

        SUBMESSAGE = "Code.FindPunchValue"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Builds one entry from Err.Description and the three context messages, then appends it to
    ''' ERRLOG unless the identical text is already stored. ERRLOG entries start at index 1.
    ''' </summary>
    Public Sub ADDtoLOG()

        Dim L As Integer
        Dim ADDERROR As Boolean = False

        Dim NEWERROR As String

        NEWERROR = "Error description = " & Err.Description &
                  vbCrLf & "WINDOWMESSAGE = " & WINDOWMESSAGE &
                  vbCrLf & "MAINMESSAGE = " & MAINMESSAGE &
                  vbCrLf & "SUBMESSAGE = " & SUBMESSAGE

        SUBMESSAGE = ""

        ' Created with only slot 0, so on first use the check loop runs zero times and the entry
        ' lands at index 1.
        If ERRLOG Is Nothing Then ReDim ERRLOG(0)

        For L = 1 To UBound(ERRLOG)
            BYTE8 = ERRLOG(L)
            If ERRLOG(L) = NEWERROR Then
                ADDERROR = True
            End If
        Next L

        ' A repeat of the same error in the same context keeps a single entry.
        If ADDERROR = False Then
            ReDim Preserve ERRLOG(UBound(ERRLOG) + 1)
            ERRLOG(UBound(ERRLOG)) = NEWERROR
        End If
        ' Err persists under Resume Next, so without clearing it the next caller's Err.Number
        ' check would log this error again under its own name.
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Drops every space character (tabs are kept) and uppercases the rest, e.g. "ab c" gives
    ''' "ABC"; empty input gives "".
    ''' </summary>
    Public Function UnSpaced(stringin As String) As String

        Dim temp As String = ""
        Dim testchar As String
        Dim workstring As String
        workstring = stringin

        While Len(workstring) <> 0
            testchar = Left(workstring, 1)
            If testchar = " " Then testchar = ""
            temp = temp & testchar
            workstring = Right(workstring, Len(workstring) - 1)
        End While

        UnSpaced = UCase(temp)
    End Function

    ''' <summary>
    ''' Writes DEBUGPRINTLINES from index 1 to DEBUGPrint.txt only when PRINTDEBUG or ROLLINGDISPLAY
    ''' is set, and leaves the file's full path in BYTE0 for the caller.
    ''' </summary>
    Public Sub DoDummyPrint()
        Dim L As Integer
        If PRINTDEBUG = False And ROLLINGDISPLAY = False Then Exit Sub
        OpenWriteFile("DEBUGPrint.txt")
        For L = 1 To UBound(DEBUGPRINTLINES)
            PrintLine(WRITEFILENUMBER, DEBUGPRINTLINES(L))
        Next L
        FileClose(WRITEFILENUMBER)

        If ERRORTRAP = False Then FreeFile()
        BYTE0 = PARENTPATH & "\DEBUGPrint.txt"

    End Sub

    ''' <summary>
    ''' Appending a space first lets a trailing "HOUR" match the " HOUR " pattern; a HOUR with no
    ''' space before it is not replaced. Example: "2 hour" becomes "2 HOUR ", then "2 HR ", then
    ''' "2HR".
    ''' </summary>
    Public Function HourEquiv(stringin As String) As String

        Dim workstring As String
        'this also removes a space from between numeric and letters
        '  this also changes the string to upper case
        workstring = UCase(stringin & " ")

        'fix use of HOUR instead of HR
        workstring = Replace(workstring, " HOUR ", " HR ", 1, -1, CompareMethod.Text)


        HourEquiv = workstring

        Dim testchar As String
        Dim temp As String = ""
        While Len(workstring) <> 0

            testchar = Left(workstring, 1)
            If testchar = " " Then testchar = ""
            temp = temp & testchar
            workstring = Right(workstring, Len(workstring) - 1)
        End While

        HourEquiv = temp

    End Function

    ''' <summary>
    ''' Must run before a batch of AddLineToSortfile calls; the five arrays restart at slot 0 so
    ''' entries begin at 1 and stay index-aligned.
    ''' </summary>
    Public Sub SortFileSetup()
        ReDim SORTRAMFILE(0)
        ReDim FIRSTSORT(0)
        ReDim SECONDSORT(0)
        ReDim THIRDSORT(0)
        ReDim SORTINDEX(0)
    End Sub

    ''' <summary>
    ''' Appends SORTLINE and one element to each parallel array, then fills its keys from
    ''' SORTINGORDER, a tab-separated list of "column,type" specs. The first three specs give
    ''' FIRSTSORT, SECONDSORT and THIRDSORT, and any key not given stays 0.
    ''' </summary>
    Public Sub AddLineToSortfile()
        If ERRORTRAP Then On Error Resume Next

        Dim workstring As String = SORTINGORDER
        Dim hostline As String = SORTLINE

        ReDim Preserve SORTRAMFILE(UBound(SORTRAMFILE) + 1)
        SORTRAMFILE(UBound(SORTRAMFILE)) = SORTLINE


        ReDim Preserve FIRSTSORT(UBound(FIRSTSORT) + 1)
        FIRSTSORT(UBound(FIRSTSORT)) = 0
        ReDim Preserve SECONDSORT(UBound(SECONDSORT) + 1)
        SECONDSORT(UBound(SECONDSORT)) = 0
        ReDim Preserve THIRDSORT(UBound(THIRDSORT) + 1)
        THIRDSORT(UBound(THIRDSORT)) = 0
        ReDim Preserve SORTINDEX(UBound(SORTINDEX) + 1)
        ' Records the line's own position in SORTRAMFILE, so SORTINDEX(i) equals i; the sort
        ' relies on this when it uses these values to index FIRSTSORT and SECONDSORT.
        SORTINDEX(UBound(SORTINDEX)) = UBound(SORTRAMFILE)

        Dim WORKTYPE As String
        Dim WORKVALUE As Integer

        Dim SORTINGINDEX As Integer = 1

        While True

            CURRENT_LINE = workstring
            StripToTab()

            ' An empty spec ends key parsing.
            If BYTE0 = "" Then Exit While

            workstring = CURRENT_LINE

            WORKVALUE = InStr(1, BYTE0, ",")

            ' Example spec "3,NUM": the comma is at 2, TABPOS becomes 2 and WORKTYPE "NUM".
            ' TABCOUNT and StripToTab are then run on SORTLINE and the field they leave in BYTE0
            ' is ranked.
            TABPOS = CInt(Val(Left(BYTE0, WORKVALUE - 1))) - 1

            WORKTYPE = Right(BYTE0, Len(BYTE0) - WORKVALUE)


            CURRENT_LINE = SORTLINE
            TABCOUNT()
            StripToTab()
            FIRSTRANK = 0

            If UCase(WORKTYPE) = "TAG" Then
                FIRSTRANK = Alpha2Dec(BYTE0)
            ElseIf UCase(WORKTYPE) = "ALPHA" Then
                Dim BACKLENGTHMULTIPLIER As Long
                BACKLENGTHMULTIPLIER = 1
                If Len(BYTE0) > 0 Then
                    For WORKVALUE = 1 To Len(BYTE0)
                        If Asc(UCase(Left(BYTE0, 1))) < 64 Then Exit For
                        FIRSTRANK = FIRSTRANK + BACKLENGTHMULTIPLIER * (Asc(UCase(Left(BYTE0, 1))) - 64)
                        BACKLENGTHMULTIPLIER = BACKLENGTHMULTIPLIER * 30
                        BYTE0 = Right(BYTE0, Len(BYTE0) - 1)
                    Next WORKVALUE
                End If
            ElseIf UCase(WORKTYPE) = "NUM" Then
                ' Val gives 0 for non-numeric text, so such fields rank as 0.
                FIRSTRANK = CLng(Val(BYTE0))
            End If

            If SORTINGINDEX = 1 Then
                FIRSTSORT(UBound(FIRSTSORT)) = FIRSTRANK
            ElseIf SORTINGINDEX = 2 Then
                SECONDSORT(UBound(SECONDSORT)) = FIRSTRANK
            ElseIf SORTINGINDEX = 3 Then
                THIRDSORT(UBound(THIRDSORT)) = FIRSTRANK
                ' Specs after the third are ignored.
                Exit While
            End If
            SORTINGINDEX = SORTINGINDEX + 1
        End While

        SUBMESSAGE = "Code.AddLineToSortfile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Insertion sort on indices. The first two lines are ordered directly by first key, then
    ''' second key, and ties keep arrival order. Each later line is placed by a binary search on
    ''' FIRSTSORT and, inside a run of equal first keys, by a scan on SECONDSORT. SORTRAMFILE is
    ''' then rewritten in the new order.
    ''' </summary>
    Public Sub SORTSortRamFile()
        If ERRORTRAP Then On Error Resume Next

        Dim L As Integer
        Dim GUESS As Integer

        ReDim FinalSortIndex(2)
        FinalSortIndex(1) = 1
        ' With fewer than two lines the order of SORTRAMFILE is left unchanged.
        If UBound(FIRSTSORT) < 2 Then Exit Sub
        If FIRSTSORT(1) < FIRSTSORT(2) Then
            FinalSortIndex(1) = SORTINDEX(1)
            FinalSortIndex(2) = SORTINDEX(2)
        ElseIf FIRSTSORT(1) > FIRSTSORT(2) Then
            FinalSortIndex(1) = SORTINDEX(2)
            FinalSortIndex(2) = SORTINDEX(1)
        ElseIf SECONDSORT(1) < SECONDSORT(2) Then
            FinalSortIndex(1) = SORTINDEX(1)
            FinalSortIndex(2) = SORTINDEX(2)
        ElseIf SECONDSORT(1) > SECONDSORT(2) Then
            FinalSortIndex(1) = SORTINDEX(2)
            FinalSortIndex(2) = SORTINDEX(1)
        ElseIf SECONDSORT(1) = SECONDSORT(2) Then
            FinalSortIndex(1) = SORTINDEX(1)
            FinalSortIndex(2) = SORTINDEX(2)
        End If

        For L = 3 To UBound(FIRSTSORT)
            Dim LOWERLIM As Integer = 1
            Dim UPPERLIM As Integer = UBound(FinalSortIndex)
            Dim FIRSTTES As Long

            Dim TESTVALUE As Long

            Dim OINSERT As Integer
            Dim ONEXTTEST As Long

            FIRSTTES = FIRSTSORT(L)

            While True
                ' Example with first keys [5,9] and a new key of 7: GUESS 1 finds 5<7, so LOWERLIM
                ' moves to 2. GUESS 2 finds 9>7 with both limits equal, so OINSERT becomes 2,
                ' giving [5,7,9].
                GUESS = Int((LOWERLIM + UPPERLIM) / 2)

                TESTVALUE = FIRSTSORT(FinalSortIndex(GUESS))

                ONEXTTEST = FIRSTSORT(FinalSortIndex(GUESS))
                OINSERT = UPPERLIM

                If TESTVALUE < FIRSTTES Then
                    If UPPERLIM = LOWERLIM + 1 Then LOWERLIM = UPPERLIM
                    If UPPERLIM > LOWERLIM + 1 Then LOWERLIM = GUESS

                ElseIf TESTVALUE > FIRSTTES Then
                    If UPPERLIM = LOWERLIM + 1 Then UPPERLIM = LOWERLIM
                    If UPPERLIM > LOWERLIM + 1 Then UPPERLIM = GUESS
                ElseIf TESTVALUE = FIRSTTES Then

                    ' On an equal first key, the limits widen to cover the whole run of entries
                    ' sharing that key, and the second key decides the place within it.
                    LOWERLIM = GUESS

                    While True
                        If LOWERLIM = 1 Then Exit While
                        If FIRSTSORT(FinalSortIndex(LOWERLIM - 1)) <> FIRSTTES Then Exit While
                        LOWERLIM = LOWERLIM - 1
                    End While
                    UPPERLIM = GUESS
                    While True
                        If UPPERLIM = UBound(FinalSortIndex) Then Exit While
                        If FIRSTSORT(FinalSortIndex(UPPERLIM + 1)) <> FIRSTTES Then Exit While
                        UPPERLIM = UPPERLIM + 1
                    End While
                    FIRSTTES = SECONDSORT(L)

                    ' Example run with second keys [2,4,6] at positions 3 to 5 and a new key of 5:
                    ' the scan reaches position 5, where 6>5, so the new line goes in before the
                    ' 6.
                    While True
                        If SECONDSORT(FinalSortIndex(LOWERLIM)) > FIRSTTES Then
                            OINSERT = LOWERLIM
                            Exit While
                        End If

                        If SECONDSORT(FinalSortIndex(UPPERLIM)) < FIRSTTES Then
                            OINSERT = UPPERLIM + 1
                        Else
                            OINSERT = UPPERLIM
                        End If
                        LOWERLIM = LOWERLIM + 1
                        If LOWERLIM > UPPERLIM Then Exit While
                    End While

                    If OINSERT <= UBound(FinalSortIndex) Then ONEXTTEST = SECONDSORT(FinalSortIndex(OINSERT))

                    Exit While
                End If

                If UPPERLIM = LOWERLIM Then
                    ONEXTTEST = FIRSTSORT(FinalSortIndex(LOWERLIM))
                    If ONEXTTEST > FIRSTTES Then
                        OINSERT = LOWERLIM
                    Else
                        OINSERT = LOWERLIM + 1
                    End If
                    If ONEXTTEST <> FIRSTTES Then Exit While
                End If
            End While

            ' The array grows by one and entries from OINSERT upward shift up a slot, so the new
            ' index can be written at OINSERT.
            ReDim Preserve FinalSortIndex(UBound(FinalSortIndex) + 1)

            If OINSERT < UBound(FinalSortIndex) Then
                For GUESS = UBound(FinalSortIndex) To OINSERT Step -1
                    FinalSortIndex(GUESS) = FinalSortIndex(GUESS - 1)
                Next GUESS
            End If

            FinalSortIndex(OINSERT) = SORTINDEX(L)
        Next L

        ' Copying through TEMPSTORE keeps lines from being overwritten while they are still to be
        ' read.
        ReDim TEMPSTORE(UBound(FinalSortIndex))

        For L = 1 To UBound(FinalSortIndex)
            GUESS = FinalSortIndex(L)
            TEMPSTORE(L) = SORTRAMFILE(GUESS)
        Next L

        For L = 1 To UBound(FinalSortIndex)
            SORTRAMFILE(L) = TEMPSTORE(L)
        Next L

        SUBMESSAGE = "Code.SORTSortRamFile"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Finds the HUNTRAMFILE line (index 1 up) whose first field matches BYTE0 and leaves it in
    ''' CURRENT_LINE, or "" if there is none. Here HIGHLIM holds the low index and LOWLIM the high
    ''' one.
    ''' </summary>
    Public Sub SearchHuntFile()
        If ERRORTRAP Then On Error Resume Next

        CURRENT_LINE = ""
        If UBound(HUNTRAMFILE) < 1 Then Exit Sub

        Dim L As Integer
        Dim LOWLIM As Integer
        Dim HIGHLIM As Integer
        Dim GUESS As Integer
        Dim HUNTLINE As String
        Dim TSTPOS As Integer

        Dim TESTVALUE As Double
        Dim HUNTVALUE As Double
        Dim WORKLEN As Integer


        Dim ISINTEGER As Boolean = False
        ' Only text that survives a Val/CStr round trip is numeric: "12" is, while "012" and "A12"
        ' take the prefix scan. The scan appends a tab to BYTE0, and callers see that change.
        If CStr(Val(BYTE0)) = BYTE0 Then ISINTEGER = True

        If ISINTEGER = False Then

            BYTE0 = BYTE0 & Chr(9)
            WORKLEN = Len(BYTE0)

            For L = 1 To UBound(HUNTRAMFILE)
                HUNTLINE = HUNTRAMFILE(L)
                If Left(HUNTLINE, WORKLEN) = BYTE0 Then
                    CURRENT_LINE = HUNTLINE
                    Exit For
                End If
            Next L
        Else
            ' The binary search needs HUNTRAMFILE ordered by ascending leading number, and it
            ' stops without a match once the limits meet.
            HIGHLIM = 1
            LOWLIM = UBound(HUNTRAMFILE)
            TESTVALUE = Val(BYTE0)
            WORKLEN = Len(BYTE0)
            While True
                GUESS = Int((HIGHLIM + LOWLIM) / 2)
                HUNTLINE = HUNTRAMFILE(GUESS)
                TSTPOS = InStr(1, HUNTLINE, vbTab)
                ' The slice keeps the tab, where Val stops; a line with no tab yields 0.
                HUNTVALUE = Val(Left(HUNTLINE, TSTPOS))
                If HUNTVALUE < TESTVALUE Then
                    If LOWLIM = HIGHLIM Then Exit While
                    If LOWLIM = HIGHLIM + 1 Then HIGHLIM = LOWLIM
                    If LOWLIM > HIGHLIM + 1 Then HIGHLIM = GUESS
                ElseIf HUNTVALUE > TESTVALUE Then
                    If LOWLIM = HIGHLIM Then Exit While
                    If LOWLIM = HIGHLIM + 1 Then LOWLIM = HIGHLIM
                    If LOWLIM > HIGHLIM + 1 Then LOWLIM = GUESS
                Else
                    CURRENT_LINE = HUNTLINE
                    Exit While
                End If
            End While

            SUBMESSAGE = "Code.SearchHuntFile"
            If Err.Number <> 0 Then ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' Moves the text before the first CR into BYTE0 and drops that CR and the character after it.
    ''' Further CR or LF characters are also dropped, so blank lines are skipped, e.g. "a" CR LF CR
    ''' LF "b" leaves BYTE0 "a" and CURRENT_LINE "b". Without a CR the whole text is taken.
    ''' </summary>
    Public Sub GetLine()

        BYTE0 = ""
        Dim POSIT As Integer
        POSIT = InStr(1, CURRENT_LINE, Chr(13))
        If POSIT = 0 Then
            BYTE0 = CURRENT_LINE
            CURRENT_LINE = ""
            Exit Sub
        End If

        BYTE0 = Left(CURRENT_LINE, POSIT - 1)
        CURRENT_LINE = Mid(CURRENT_LINE, POSIT + 2)

        While Left(CURRENT_LINE, 1) = Chr(13) Or Left(CURRENT_LINE, 1) = Chr(10)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        End While

    End Sub

    ''' <summary>
    ''' Text already ending in "Volts" is kept as it is. Otherwise four two-character hex fields are
    ''' read: CMD, VFL, VFH and RC. The two characters after RC, trimmed, choose the output form.
    ''' </summary>
    Public Sub DecodeVOLTS()
        If ERRORTRAP Then On Error Resume Next

        PUNCHVREF = "1.3"
        PUNCHRC = "127"
        If Right(CURRENT_LINE, 5) = "Volts" Then
            VOLTSTEXT = CURRENT_LINE
        Else
            Dim CMDSTR As String
            CMDSTR = Left(CURRENT_LINE, 2)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
            Dim VFLSTR As String = Left(CURRENT_LINE, 2)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
            Dim VFHSTR As String = Left(CURRENT_LINE, 2)
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
            Dim RCSTR As String = Left(CURRENT_LINE, 2)
            Dim OPTSTR As String = ""
            If Len(CURRENT_LINE) >= 2 Then OPTSTR = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
            OPTSTR = Trim(OPTSTR)
            OPTSTR = Left(OPTSTR, 2)
            Dim CMD As Double = Hex2Dec(CMDSTR)
            Dim VFL As Double = Hex2Dec(VFLSTR)
            Dim VFH As Double = Hex2Dec(VFHSTR)
            Dim RC As Double = Hex2Dec(RCSTR)
            If OPTSTR = "V0" Then
                ' Example with CMD 80, VFL 01, VFH 00 and RC 18 (hex): 4*32/32 = 4, times 256
                ' divided by 128 gives 8, less 0.02 is 7.98.
                Dim VOLTS As Double = 4 * (8 + RC) / 32 * (256 * VFL + VFH) / CMD - 0.02
                VOLTSTEXT = CStr(VOLTS)
                ' A decimal comma from the locale is turned into a point. The digits are padded
                ' with "00" and cut to two decimals, so 7.5 becomes "7.50Volts".
                VOLTSTEXT = Replace(VOLTSTEXT, ",", ".")
                Dim WL As Integer = InStr(1, VOLTSTEXT, ".")
                If WL = 0 Then
                    VOLTSTEXT = "0.00Volts"
                Else
                    VOLTSTEXT = Left(VOLTSTEXT & "00", WL + 2) & "Volts"
                End If
            ElseIf OPTSTR = "V2" Then
                VFL = Hex2Dec(VFLSTR) - 1
                VFH = Hex2Dec(VFHSTR)
                Dim PERCENTHEALTH As Integer
                ' Example with VFL "05" (less 1 is 4) and VFH "00": 100*262144/524288 = 50, giving
                ' "50%"; Fix drops any fraction.
                PERCENTHEALTH = Fix(100 * (65536 * VFL + 256 * VFH) / 524288)
                VOLTSTEXT = CStr(PERCENTHEALTH) & "%"
            Else
                VOLTSTEXT = "0.00Volts"
            End If

            SUBMESSAGE = "Code.DecodeVOLTS"
            If Err.Number <> 0 Then ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' Lists PARENTPATH. A file whose name holds ".xl" in any case, such as .xls or .xlsx, goes
    ''' into LOGFILE from index 1 and into LOGREAD with a trailing comma, e.g. "a.xlsx,b.xls,".
    ''' NAMESOPTIONSEXISTS is set when NAMESOPTIONS.TXT is present.
    ''' </summary>
    Public Sub FindSpreadSheet()
        If ERRORTRAP Then On Error Resume Next

        Dim FILENAME As String
        Dim SLASHPOS As Integer
        Dim LENGTH As Integer
        Dim XLPOS As Integer

        ReDim LOGFILE(0)
        LOGREAD = ""
        NAMESOPTIONSEXISTS = False

        For Each FILENAME In Directory.GetFiles(PARENTPATH)
            SLASHPOS = InStrRev(FILENAME, "\")
            LENGTH = Len(FILENAME) - SLASHPOS
            FILENAME = Right(FILENAME, LENGTH)
            XLPOS = InStrRev(FILENAME, ".xl", -1, CompareMethod.Text)
            If XLPOS <> 0 Then
                LOGREAD = LOGREAD & FILENAME & ","
                ReDim Preserve LOGFILE(UBound(LOGFILE) + 1)
                LOGFILE(UBound(LOGFILE)) = FILENAME
            End If
            If UCase(FILENAME) = "NAMESOPTIONS.TXT" Then NAMESOPTIONSEXISTS = True
        Next

        Dir(PARENTPATH & "\", vbDirectory)

        SUBMESSAGE = "Code.FindSpreadSheet"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Moves the next tab field of CURRENT_LINE into BYTE0. One leading tab is consumed (TABCOUNTER
    ''' then becomes 1), but the tab that ends the field stays in CURRENT_LINE for the next call.
    ''' Example: tab "ab" tab "cd" gives BYTE0 "ab", with CURRENT_LINE starting at the second tab.
    ''' </summary>
    Public Sub TakeATab()
        If ERRORTRAP Then On Error Resume Next

        BYTE0 = ""
        TABCOUNTER = 0
        If Len(CURRENT_LINE) = 0 Then Exit Sub 'no work to do
        Dim TESTCHAR As String

        If Left(CURRENT_LINE, 1) = Chr(9) Then
            TABCOUNTER = 1
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            If Len(CURRENT_LINE) = 0 Then Exit Sub 'only had 1 tab in line
        End If
        'line does not start with tab
        While True
            If Len(CURRENT_LINE) = 0 Then Exit Sub 'no more to do
            TESTCHAR = Left(CURRENT_LINE, 1)
            If TESTCHAR = Chr(9) Then Exit Sub 'tab found
            BYTE0 = BYTE0 & TESTCHAR
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        End While

        SUBMESSAGE = "Code.TakeATab"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Uppercases CURRENT_LINE and removes any character outside 0-9 and A-F, setting HEXERROR if
    ''' one was found, e.g. "1g-a" gives "1A". Bad characters are first replaced by CR, which keeps
    ''' the length, so Mid positions stay valid until all CRs are removed together.
    ''' </summary>
    Public Sub IsLineHex()
        If ERRORTRAP Then On Error Resume Next

        Dim L As Integer
        Dim TSTLINE As String = CURRENT_LINE
        TSTLINE = UCase(TSTLINE)
        Dim TSTCHAR As String
        Dim TSTASC As Integer

        HEXERROR = False

        For L = 1 To Len(TSTLINE)
            TSTCHAR = Mid(TSTLINE, L, 1)
            TSTASC = Asc(TSTCHAR)
            If (TSTASC > 47 And TSTASC < 58) Or (TSTASC > 64 And TSTASC < 71) Then Continue For
            TSTLINE = Replace(TSTLINE, TSTCHAR, Chr(13), 1, -1, CompareMethod.Text)
            HEXERROR = True
        Next L

        TSTLINE = Replace(TSTLINE, Chr(13), "", 1, -1, CompareMethod.Binary)

        CURRENT_LINE = TSTLINE

        SUBMESSAGE = "Code.IsLineHex"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub


    Public Function CheckFile(filename As String) As Boolean

        If ERRORTRAP Then On Error Resume Next

        CheckFile = False

        ' FileShare.None makes the open fail if the file is missing or already open elsewhere, and
        ' that error is then passed to ADDtoLOG.
        File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.None).Close()
        FileClose(1)
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Function

    End Function

End Module
