' Checks an event's setup text files in PARENTPATH: the punch list, the punch options and
' reference time, the categories, the courses and the tag list. Problems are reported by appending
' lines to the shared DISPLAYLINES buffer through ADD_DISPLAYLINES. LookForErrors runs the checks
' in a fixed order because later checks read what earlier ones fill: Check_Punch_Options sets
' PUNCHREFERENCETIME for Check_Courses, and MajorCats and Courses are read by SyntaxCheck while
' Check_Tagnums walks Tagnums.txt. SyntaxCheck keeps Static state across calls so that consecutive
' tag lines form one team, and Check4TeamErrors re-reads the TAGGFILE copy to find teams split
' across categories or courses. Arrays here are filled from index 1 with element 0 left empty, so
' UBound equals the number of entries.
Imports System.Windows
Imports System.Windows.Input

Module Errors

    Public PunchList() As String
    ''' <summary>
    ''' Every non-empty punch code seen so far, in order; each new line's code is compared against
    ''' these to find duplicates.
    ''' </summary>
    Private PunchCodes() As String
    ''' <summary>
    ''' Scratch buffer shared by the checks; each check ReDims it before loading its own file, so
    ''' its contents only belong to the most recent check.
    ''' </summary>
    Private FileLines() As String
    ''' <summary>
    ''' First comma field of each Categories.txt line, appended even when empty or duplicated, so
    ''' MajorCats(n) came from file line n and duplicate messages can quote line numbers directly.
    ''' </summary>
    Private MajorCats() As String
    Private MinorCats() As String
    ''' <summary>
    ''' Course names taken from the "Course #" lines of Tagreader_Options.txt, in file order;
    ''' SyntaxCheck matches each tag line's course against them.
    ''' </summary>
    Private Courses() As String
    ''' <summary>
    ''' One tab-separated record per team closed by SyntaxCheck: first line, line span, name count,
    ''' tag listing, team number, course and names. Later teams are compared against every earlier
    ''' record.
    ''' </summary>
    Private ReportLines() As String
    ''' <summary>
    ''' One entry per punch with a valid CPNUM, holding "cpnum," with the accepted status appended,
    ''' e.g. "12,FINISH". G- grouped punches search these entries for their master's status.
    ''' </summary>
    Private PunchLabel() As String

    ''' <summary>
    ''' Set by SyntaxCheck when a tag line fails a check; for the tag ID checks it causes the rest
    ''' of the line to be skipped, and it is cleared before the next stage.
    ''' </summary>
    Private LineKilled As Boolean
    ''' <summary>
    ''' Teams are bucketed by tag count (1 to 5): TnTag/TnTags hold team numbers whose tag count
    ''' equals their name count, and the Extra arrays hold teams with more names than tags.
    ''' Check_Tagnums compares the bucket sizes.
    ''' </summary>
    Private T1Tag() As String
    Private T1TagExtra() As String
    Private T2Tags() As String
    Private T2TagsExtra() As String
    Private T3Tags() As String
    Private T3TagsExtra() As String
    Private T4Tags() As String
    Private T4TagsExtra() As String
    Private T5Tags() As String
    Private T5TagsExtra() As String

    ''' <summary>
    ''' Per-team record built by Check4TeamErrors. Category and Course are comma-terminated lists of
    ''' the distinct values seen on that team's lines, and ErrorFound is set once a second distinct
    ''' value is added.
    ''' </summary>
    Private Structure TeamData
        Dim Team As String
        Dim Category As String
        Dim Course As String
        Dim ErrorFound As Boolean
    End Structure

    ''' <summary>
    ''' Window whose cursor LookForErrors resets to the arrow at the end; it must be set before
    ''' LookForErrors is called.
    ''' </summary>
    Public ErrorCallingForm As Window
    Public ERRORSFOUND As Boolean

    ''' <summary>
    ''' When True, Check_Punchnums takes its lines from PUNCH_LINES instead of reading
    ''' PunchNums.txt, and some checks on the second-to-last line are relaxed.
    ''' </summary>
    Public SKIPPUNCHLOAD As Boolean
    Public PUNCH_LINES() As String

    Private TeamCLasses() As TeamData

    ''' <summary>
    ''' Runs the five checks in order, each preceded by a heading line in DISPLAYLINES. Success or
    ''' failure is judged only by how many display lines were produced.
    ''' </summary>
    Public Sub LookForErrors()

        ERRORSFOUND = False

        ' With ERRORTRAP on, a runtime error does not stop the checks. Err is examined at the end
        ' and logged through ADDtoLOG under the routine name in SUBMESSAGE.
        If ERRORTRAP = True Then On Error Resume Next
        ' Clears the report buffer; every check below appends to it, so the final count covers the
        ' whole run.
        ReDim DISPLAYLINES(0)
        CURRENT_LINE = "Checking PUNCHNUMS.TXT" : ADD_DISPLAYLINES()
        Check_Punchnums()
        If UBound(DISPLAYLINES) > 1 Then
        End If

        CURRENT_LINE = "" : ADD_DISPLAYLINES()
        CURRENT_LINE = "Checking PUNCH_OPTIONS.TXT" : ADD_DISPLAYLINES()
        ' Must run before Check_Courses, which measures course times against the
        ' PUNCHREFERENCETIME set here.
        Check_Punch_Options()

        CURRENT_LINE = "" : ADD_DISPLAYLINES()
        CURRENT_LINE = "Checking CATEGORIES.TXT" : ADD_DISPLAYLINES()
        ' Fills MajorCats, which SyntaxCheck later uses to validate the categories on tag lines.
        Check_Categories()

        CURRENT_LINE = "" : ADD_DISPLAYLINES()
        CURRENT_LINE = "Checking TAGREADER_OPTIONS.TXT for Course information." : ADD_DISPLAYLINES()
        ' Fills Courses, which SyntaxCheck later uses to validate each tag line's course.
        Check_Courses()

        CURRENT_LINE = "" : ADD_DISPLAYLINES()
        CURRENT_LINE = "Checking TAGNUMS.TXT" : ADD_DISPLAYLINES()
        Check_Tagnums()

        ' The threshold of 11 includes the heading and blank lines written in this routine, so
        ' ERRORSFOUND and the chord sound mean that more than those lines were produced. Adding or
        ' removing a heading shifts where this test triggers.
        If UBound(DISPLAYLINES) > 11 Then ERRORSFOUND = True : SPEAK("chord") Else SPEAK("ding")

        ErrorCallingForm.Cursor = Cursors.Arrow

        SUBMESSAGE = "Errors.LookForErrors."

        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Validates the punch list. After the START: line, each line up to END: must hold
    ''' tab-separated fields: a three-letter code that is not repeated, a CPNUM, a non-zero value, a
    ''' status, and nothing else. Problems on one line build up in LINEtoDISPLAY. PINDEX non-zero
    ''' means a message for this line has already begun, so later problems are appended with commas
    ''' and one display line is written per bad line. The code also counts BRIEF and FINISH
    ''' statuses.
    ''' </summary>
    Public Sub Check_Punchnums()
        Dim fp As Integer = FreeFile()
        Dim PunchnumFile As String = "\PunchNums.txt"

        Dim FILELINE As String
        Dim CHAR0 As String
        Dim BYTE2 As String
        Dim BYTE5 As String
        Dim CODE As String, GRUP As String, SBYTE4 As String
        Dim J As Integer
        Dim PINDEX As Integer
        Dim EINDEX As Integer
        Dim TEMPNUM As Integer, LINECOUNT As Integer, BYTE3 As Integer
        Dim BYTE4 As Boolean, CPNUMOK As Boolean
        Dim NUMBRIEF As Integer = 0
        Dim NUMFINISH As Integer = 0

        If ERRORTRAP = True Then On Error Resume Next

        ' Reset on every call so that repeated runs start from empty lists and duplicate detection
        ' does not see the previous run's codes.
        ReDim PunchList(0)
        ReDim PunchCodes(0)
        ReDim PunchLabel(0)

        If SKIPPUNCHLOAD = False Then
            If My.Computer.FileSystem.FileExists(PARENTPATH + PunchnumFile) Then
                FileOpen(fp, PARENTPATH + PunchnumFile, OpenMode.Input)
                While Not EOF(fp)
                    FILELINE = LineInput(fp)
                    ReDim Preserve PunchList(UBound(PunchList) + 1)
                    PunchList(UBound(PunchList)) = FILELINE
                End While
                FileClose(fp)
                ' Skips the PUNCH_LINES copy below, which only applies when SKIPPUNCHLOAD is True.
                GoTo READPUNCHESFROMFILE
            Else
                CURRENT_LINE = "FATAL ERROR - Punchnums.txt not found. Check which Event folder you are in."
                ADD_DISPLAYLINES()
                Exit Sub
            End If
        End If

        ' Copies from index 1 so the copy keeps PunchList's 1-based line layout. If PUNCH_LINES is
        ' Nothing, PunchList stays at UBound 0 and the next test reports that there are no
        ' punches.
        If Not PUNCH_LINES Is Nothing Then
            ReDim PunchList(UBound(PUNCH_LINES))
            For J = 1 To UBound(PUNCH_LINES)
                PunchList(J) = PUNCH_LINES(J)
            Next
        End If

READPUNCHESFROMFILE:

        ' Five lines is the minimum that leaves room for the header lines, the START: line at 3,
        ' at least one punch at 4 and a following line.
        If UBound(PunchList) < 5 Then
            CURRENT_LINE = "FATAL ERROR - Punchnums.txt does not have any Punches in it."
            ADD_DISPLAYLINES()
            Exit Sub
        End If

        CURRENT_LINE = PunchList(3)
        'must start with START:
        CHAR0 = Left(CURRENT_LINE, 6)
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 6)
        GetDelimitedText()
        If CHAR0 <> "START:" Or BYTE0 <> "" Then
            CURRENT_LINE = "START: line is wrong on line 3."
            ADD_DISPLAYLINES()
        End If
        J = 4
        Do
            CURRENT_LINE = PunchList(J)
            ' Reaching END: jumps over the "no END: line" message straight to the BRIEF/FINISH
            ' summary.
            If InStr(CURRENT_LINE, "END:") <> 0 Then GoTo CHECKNOPUNCHLOAD

            'CODE
            StripToTab()
            ' Compares this line's code with every earlier code before it is added, so a line
            ' never matches itself. The first duplicate found produces the message.
            For I = 1 To UBound(PunchCodes)
                If PunchCodes(I) = BYTE0 And BYTE0 <> "" Then
                    LINEtoDISPLAY = "Punch code " + BYTE0 + " duplicated on lines " + (I + 3).ToString + " and " + J.ToString
                    ADD_DISPLAYLINES()
                    PINDEX = J
                    Exit For
                End If
            Next
            ' Empty codes are not stored, so several blank code fields are not reported as
            ' duplicates of each other.
            If BYTE0 <> "" Then
                ReDim Preserve PunchCodes(UBound(PunchCodes) + 1)
                PunchCodes(UBound(PunchCodes)) = BYTE0
            End If

            ' PINDEX restarts at 0 here, so it only reflects problems on the current line from
            ' this point on.
            PINDEX = 0
            LINEtoDISPLAY = ""
            If Len(BYTE0) <> 3 Then
                ' An empty code is tolerated only on the second-to-last line when punches come
                ' from PUNCH_LINES; that case goes straight to the CPNUM check.
                If BYTE0 = "" And J = UBound(PunchList) - 1 And SKIPPUNCHLOAD = True Then GoTo CHECKCPNUM
                LINEtoDISPLAY = "Invalid Punch CPID " + BYTE0 + " in line " + J.ToString
                PINDEX = J
            Else
                BYTE4 = False
                CODE = BYTE0
                ' Consumes BYTE0 one character at a time, so BYTE0 is empty afterwards; CODE keeps
                ' the original text for the message. Any non-letter, e.g. "AB1", flags the code.
                Do
                    BYTE5 = Left(BYTE0, 1)
                    BYTE0 = Right(BYTE0, Len(BYTE0) - 1)
                    If IsCharLetter(BYTE5) = False Then BYTE4 = True
                Loop While BYTE0 <> ""
                If BYTE4 = True Then
                    LINEtoDISPLAY = "Invalid Punch CPID " + CODE + " in line " + J.ToString
                    PINDEX = J
                End If
            End If

CHECKCPNUM:
            StripToTab()
            'CPNUM
            CPNUMOK = False
            ' Keeps the CPNUM text as typed, for the grouped-punch message further down.
            BYTE2 = BYTE0
            BYTE5 = Left(BYTE0, 1)
            ' A CPNUM may carry one leading letter followed by digits, or start with a number.
            ' Examples: "A12" gives 12; "12" gives 12; "12x" gives 12 because "12" is a prefix;
            ' "A1B" gives 0 because "1" differs from "1B"; "0" and "X" give 0. Zero means invalid.
            If IsCharLetter(BYTE5) = True Then
                BYTE1 = Right(BYTE0, Len(BYTE0) - 1)
                EINDEX = Val(BYTE1)
                If EINDEX.ToString <> BYTE1 Then EINDEX = 0
            Else
                EINDEX = Val(BYTE0)
                BYTE1 = EINDEX.ToString
                If BYTE1 <> BYTE0 Then
                    If Left(BYTE0, Len(BYTE1)) <> BYTE1 Then EINDEX = 0
                End If
            End If
            If EINDEX = 0 Then
                If PINDEX <> 0 Then
                    LINEtoDISPLAY = LINEtoDISPLAY + ", Invalid Punch CPNUM"
                Else
                    ' A lone invalid CPNUM is only reported when punches were read from the file
                    ' and the line is not the second-to-last.
                    If J <> UBound(PunchList) - 1 And SKIPPUNCHLOAD = False Then LINEtoDISPLAY = "Invalid Punch CPNUM " + BYTE0 + " in line " + J.ToString
                End If
                PINDEX = J
            Else
                CPNUMOK = True
                ReDim Preserve PunchLabel(UBound(PunchLabel) + 1)
                ' Records the number with a trailing comma; the status is appended below when
                ' accepted, and group lookups split on this comma.
                PunchLabel(UBound(PunchLabel)) = EINDEX.ToString + ","
            End If

            'CPVAL
            StripToTab()
            ' Val gives 0 for non-numeric text, so "abc" and "0" are both treated as an invalid or
            ' zero value.
            EINDEX = Val(BYTE0)
            If EINDEX = 0 Then
                If PINDEX <> 0 Then
                    If J <> UBound(PunchList) - 1 And SKIPPUNCHLOAD = False Then LINEtoDISPLAY = LINEtoDISPLAY + ", invalid or zero Punch Value"
                Else
                    LINEtoDISPLAY = "Warning - Invalid or zero Punch Value in line " + J.ToString
                End If
                PINDEX = J
            End If

            'CPSTATUS
            StripToTab()
            ' The status is kept in BYTE5. GetDelimitedText then leaves any further text in BYTE0,
            ' which is checked as unwanted trailing text at the end of the line.
            BYTE5 = BYTE0
            GetDelimitedText()

            BYTE4 = False
            ' A "G-" prefix marks a punch grouped to a master punch; the text after it is the
            ' master's CPNUM.
            If Left(BYTE5, 2) = "G-" Then BYTE4 = True

            If BYTE5 = "TEST" Or BYTE5 = "BRIEF" Or BYTE5 = "START" Or BYTE5 = "DEPART" Or BYTE5 = "FINISH" Or BYTE5 = "LAP" Or BYTE4 = True Then
                If BYTE5 = "BRIEF" Then NUMBRIEF = NUMBRIEF + 1
                If BYTE5 = "FINISH" Then NUMFINISH = NUMFINISH + 1

                BYTE4 = False

                ' BYTE4 is reused here to mean that the status was appended to this punch's
                ' PunchLabel entry.
                If CPNUMOK = True Then
                    PunchLabel(UBound(PunchLabel)) = PunchLabel(UBound(PunchLabel)) + BYTE5
                    BYTE4 = True
                End If

                If Left(BYTE5, 2) = "G-" Or BYTE5 = "" Then
                    ' Scans earlier PunchLabel entries, excluding the current one, whose number
                    ' before the comma equals the group. LINECOUNT counts these matches and BYTE3
                    ' counts the matches that carry a status. The message is used only when every
                    ' match has a status. Example: "G-12" with an earlier "12,FINISH" gives 1 and
                    ' 1, so it is reported; with an earlier "12," it gives 1 and 0, so it is not.
                    If Left(BYTE5, 2) = "G-" And CPNUMOK = True Then
                        GRUP = Right(BYTE5, Len(BYTE5) - 2)
                        LINECOUNT = 0
                        BYTE3 = 0
                        SBYTE4 = ""
                        For I = 1 To UBound(PunchLabel) - 1
                            CHAR0 = PunchLabel(I)
                            TEMPNUM = InStr(CHAR0, ",")
                            If GRUP = Left(CHAR0, TEMPNUM - 1) Then
                                LINECOUNT = LINECOUNT + 1
                                BYTE5 = Right(CHAR0, Len(CHAR0) - TEMPNUM)
                                If BYTE5 <> "" Then
                                    BYTE3 = BYTE3 + 1
                                    SBYTE4 = LINEtoDISPLAY + "Punch " + BYTE2 + " is grouped to master Punch " + GRUP + " which has a STATUS " + BYTE5 + "." + vbCrLf + " Master punches must not have a status."
                                End If
                            End If
                        Next I
                        If LINECOUNT = BYTE3 Then LINEtoDISPLAY = SBYTE4
                    End If
                End If
            ElseIf BYTE5 <> "" Then
                If PINDEX <> 0 Then
                    LINEtoDISPLAY = LINEtoDISPLAY + ", Invalid Punch STATUS"
                Else
                    If BYTE4 = False Then LINEtoDISPLAY = "Invalid Punch status in line " + J.ToString
                End If
                PINDEX = J
            End If

            ' BYTE0 still holds whatever GetDelimitedText left after the status field.
            If BYTE0 <> "" Then
                If PINDEX <> 0 Then
                    LINEtoDISPLAY = LINEtoDISPLAY + ", unwanted text at end."
                Else
                    LINEtoDISPLAY = "Unwanted text at end of the line in line " + J.ToString
                End If
                PINDEX = J
            End If
            ' At most one display line per punch line, carrying all of its problems.
            If LINEtoDISPLAY <> "" Then ADD_DISPLAYLINES()

            J = J + 1
        Loop While J <= UBound(PunchList)

        ' Reached only when the loop runs out of lines without meeting END:; J is then one past
        ' the last line.
        LINEtoDISPLAY = "No 'END:' line found on line " + J.ToString
        ADD_DISPLAYLINES()

CHECKNOPUNCHLOAD:
        ' Also reached by the jump on END:, so the summary warnings are given either way.
        If NUMBRIEF = 0 Then LINEtoDISPLAY = "WARNING - You have no BRIEF punches." : ADD_DISPLAYLINES()

        If NUMFINISH = 0 Then LINEtoDISPLAY = "WARNING - You have no FINISH punches." : ADD_DISPLAYLINES()

        ' When little more than the heading is in DISPLAYLINES, the routine returns without
        ' calling SHOWDISPLAY.
        If UBound(DISPLAYLINES) < 2 Then Exit Sub

        SHOWDISPLAY()

        SUBMESSAGE = "Errors.Check_Punchnums"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Confirms that an event reference time can be read and sets PUNCHREFERENCETIME from it. The
    ''' outcome depends on FILEOPENED and CURRENT_LINE as left by the second ReadEventReference
    ''' call. PUNCHREFERENCETIME is set to Now just before that call. Both failure paths add a
    ''' message and return before the file is loaded.
    ''' </summary>
    Public Sub Check_Punch_Options()
        Dim fp As Integer = FreeFile()
        Dim PunchOptsFile As String = "\Punch_Options.txt"

        If ERRORTRAP = True Then On Error Resume Next

        ReDim FileLines(0)

        ReadEventReference()
        PUNCHREFERENCETIME = Now
        ReadEventReference()
        If FILEOPENED = True Then
            ' Rewrites "a.m."/"p.m." endings to the AM/PM form before IsDate and the Date
            ' conversion parse the text, e.g. "9:00:00 a.m." becomes "9:00:00 AM".
            If Right(CURRENT_LINE, 4) = "a.m." Then CURRENT_LINE = Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) + "AM"
            If Right(CURRENT_LINE, 4) = "p.m." Then CURRENT_LINE = Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) + "PM"
            If CURRENT_LINE <> "" And IsDate(CURRENT_LINE) = True Then
                ' The string is converted implicitly to Date; Check_Courses measures every
                ' course's start and finish against this value.
                PUNCHREFERENCETIME = CURRENT_LINE
                GoTo FILEOK
            Else
                CURRENT_LINE = "ERROR - Event Reference Time error. Run 'Event Setup' and save a Reference Time." : ADD_DISPLAYLINES()
                Exit Sub
            End If
        Else
            CURRENT_LINE = "ERROR - Punch_Options.txt missing. Run 'Event Setup' and set an Event Reference Time." : ADD_DISPLAYLINES()
            Exit Sub
        End If

FILEOK:

        ' Loads Punch_Options.txt into FileLines, one line per element from index 1.
        FileOpen(fp, PARENTPATH + PunchOptsFile, OpenMode.Input)
        While Not EOF(fp)
            Dim BYTE0 As String = LineInput(fp)
            ReDim Preserve FileLines(UBound(FileLines) + 1)
            FileLines(UBound(FileLines)) = BYTE0
        End While
        FileClose(fp)

        SHOWDISPLAY()

        SUBMESSAGE = "Errors.Check_Punch_Options"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Each Categories.txt line is a comma list: the first item is a major category, and the
    ''' remaining items are sub-categories that must also appear as major categories. A first pass
    ''' builds MajorCats with one entry per line and reports empty, space-padded and duplicate
    ''' majors. A second pass checks the sub-categories against the complete list, so a sub-category
    ''' may name a major that appears on a later line.
    ''' </summary>
    Public Sub Check_Categories()

        Dim fp As Integer = FreeFile()
        Dim CatsFile As String = "\Categories.txt"
        Dim I As Integer
        Dim J As Integer
        Dim CATFOUND As Boolean

        If ERRORTRAP = True Then On Error Resume Next

        ReDim FileLines(0)

        ReDim MajorCats(0)
        ReDim MinorCats(0)

        If My.Computer.FileSystem.FileExists(PARENTPATH + CatsFile) Then
            FileOpen(fp, PARENTPATH + CatsFile, OpenMode.Input)
            While Not EOF(fp)
                Dim BYTE0 As String = LineInput(fp)
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = BYTE0
            End While
            FileClose(fp)
        Else
            CURRENT_LINE = "ERROR - Categories.txt is missing. Run 'Event Setup' and create them." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        ' Fewer than two lines counts as empty: the mandatory "(none)" line alone defines no
        ' category.
        If UBound(FileLines) < 2 Then
            CURRENT_LINE = "WARNING - Categories.txt is empty. If you want categories, run 'Event Setup' and create them." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        ' The first line must be exactly "(none)"; it also becomes MajorCats(1), so "(none)" is
        ' accepted later as a valid category.
        If FileLines(1) <> "(none)" Then
            CURRENT_LINE = "WARNING - Categories.txt first line must be (none). Run 'Event Setup' and create Caterories." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        Dim PINDEX As Integer
        For J = 1 To UBound(FileLines)
            PINDEX = 0
            CURRENT_LINE = FileLines(J)
            ' StripToComma leaves the first comma field of CURRENT_LINE in BYTE0.
            StripToComma()
            BYTE1 = BYTE0
            If BYTE0 = "" Then
                LINEtoDISPLAY = "WARNING - There is no Major Category on line " + J.ToString : ADD_DISPLAYLINES()
            Else
                ' Trim only removes leading and trailing spaces, so " Open" and "Open " are
                ' flagged while "Open Age" is not.
                If Trim(BYTE1) <> BYTE0 Then LINEtoDISPLAY = "WARNING - Major Category " + BYTE0 + " on line " + J.ToString + " has spaces in it." : ADD_DISPLAYLINES() : PINDEX = J

                For I = 1 To UBound(MajorCats)
                    If UCase(MajorCats(I)) = UCase(BYTE0) Then
                        If PINDEX = 0 Then LINEtoDISPLAY = "WARNING - Major Category " + BYTE0 + " is duplicated on lines " + I.ToString + " and " + J.ToString : ADD_DISPLAYLINES() _
                        Else LINEtoDISPLAY = LINEtoDISPLAY + ", WARNING - Major Category " + BYTE0 + " is duplicated on lines " + I.ToString + " and " + J.ToString : ADD_DISPLAYLINES()
                    End If
                Next
            End If
            ' Appended even when empty or duplicated, so that MajorCats stays aligned with the
            ' file line numbers.
            ReDim Preserve MajorCats(UBound(MajorCats) + 1)
            MajorCats(UBound(MajorCats)) = BYTE0

        Next J

        For J = 1 To UBound(FileLines)
            PINDEX = 0
            CURRENT_LINE = FileLines(J)
            ' The first StripToComma discards the major category; the loop below reads the
            ' sub-categories.
            StripToComma()
            Do
                StripToComma()
                ' Stops only when the field and the remainder are both empty, so an empty field in
                ' the middle, as in "A,,B", is still checked and reported.
                If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do
                BYTE1 = BYTE0
                If Trim(BYTE1) <> BYTE0 Then LINEtoDISPLAY = "WARNING - Minor Category " + BYTE0 + " on line " + J.ToString + " has spaces in it" : ADD_DISPLAYLINES() : PINDEX = J

                CATFOUND = False

                ' Unlike the duplicate test, this match is case-sensitive: a sub-category "open"
                ' does not match the major "Open".
                For I = 1 To UBound(MajorCats)
                    If BYTE0 = MajorCats(I) Then CATFOUND = True
                Next

                If CATFOUND = False Then
                    If PINDEX = 0 Then LINEtoDISPLAY = "Sub-category " + BYTE0 + " on line " + J.ToString + " does not exist in Major categories" : ADD_DISPLAYLINES() _
                    Else LINEtoDISPLAY = LINEtoDISPLAY + "Sub-category " + BYTE0 + " on line " + J.ToString + " does not exist in Major categories" : ADD_DISPLAYLINES()
                    PINDEX = J
                End If

            Loop

        Next J

        SHOWDISPLAY()

        SUBMESSAGE = "Errors.Check_Categories"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Reads Tagreader_Options.txt. Each line whose first tab field is "Course #" defines a course
    ''' with its name, start time and finish time. Names are collected into Courses; both times must
    ''' lie from 0 to 36 hours after PUNCHREFERENCETIME, and the start must come before the finish.
    ''' Duplicate names are reported at the end.
    ''' </summary>
    Public Sub Check_Courses()
        Dim fp As Integer = FreeFile()
        Dim FILENAME As String = "\Tagreader_Options.txt"
        Dim BYTE1 As String
        Dim I As Integer
        Dim J As Integer

        If ERRORTRAP = True Then On Error Resume Next

        ReDim FileLines(0)
        ReDim Courses(0)

        If My.Computer.FileSystem.FileExists(PARENTPATH + FILENAME) Then
            FileOpen(fp, PARENTPATH + FILENAME, OpenMode.Input)
            While Not EOF(fp)
                Dim BYTE0 As String = LineInput(fp)
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = BYTE0
            End While
            FileClose(fp)
        Else
            CURRENT_LINE = "ERROR - Tagreader_Options.txt is missing. Run 'Event Setup' and create some Courses." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        If UBound(FileLines) < 2 Then
            CURRENT_LINE = "WARNING - Tagreader_Options.txt exists but is empty. Run 'Event Setup' and create some Courses." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        CURRENT_LINE = FileLines(1)
        TabDelimitedText()
        If STRIPPEDSTRING = "Course #" Then LINEtoDISPLAY = "WARNING - First line of Tagreader_Options.txt is missing. Run 'Event Setup' and re-do your Courses." : ADD_DISPLAYLINES()
        CURRENT_LINE = FileLines(2)
        TabDelimitedText() : TabDelimitedText()
        If STRIPPEDSTRING <> "Default Course 0" Then LINEtoDISPLAY = "WARNING - First Course in course setup must be 'Default Course 0'. Run 'Event Setup' and re-do your Courses." : ADD_DISPLAYLINES()

        For J = 1 To UBound(FileLines)
            ' Missing or unparseable times stay at this default, which is reported unless the
            ' reference time is itself within 36 hours before it. The finish is only parsed when
            ' the start parsed.
            Dim TempStartTime As Date = "01/01/2000"
            Dim TempFinishTime As Date = "01/01/2000"
            CURRENT_LINE = FileLines(J)
            TabDelimitedText()
            If STRIPPEDSTRING = "Course #" Then
                TabDelimitedText()
                If STRIPPEDSTRING <> "" Then
                    ReDim Preserve Courses(UBound(Courses) + 1)
                    Courses(UBound(Courses)) = STRIPPEDSTRING
                    TabDelimitedText()
                    If IsDate(STRIPPEDSTRING) = True Then
                        TempStartTime = STRIPPEDSTRING
                        TabDelimitedText()
                        If IsDate(STRIPPEDSTRING) = True Then TempFinishTime = STRIPPEDSTRING
                    End If
                    ' Cleared so that the warnings below can tell whether this course already has
                    ' a message; later warnings then use a shorter text without the course name.
                    CURRENT_LINE = ""
                    Dim TIMEDIFF As Long = DateDiff(DateInterval.Second, PUNCHREFERENCETIME, TempStartTime)
                    ' 129600 seconds is 36 hours. Example: with a reference of 08:00, a start of
                    ' 07:00 the same day gives -3600 and a warning, while 19:00 the next day gives
                    ' 126000 and no warning.
                    If TIMEDIFF < 0 Or TIMEDIFF > 129600 Then
                        CURRENT_LINE = "Warning - Course " + Courses(UBound(Courses)) + " Start time is more than 36 hours away from Event reference Time."
                        ADD_DISPLAYLINES()
                    End If
                    TIMEDIFF = DateDiff(DateInterval.Second, PUNCHREFERENCETIME, TempFinishTime)
                    If TIMEDIFF < 0 Or TIMEDIFF > 129600 Then
                        If CURRENT_LINE = "" Then CURRENT_LINE = "Warning - Course " + Courses(UBound(Courses)) + " Finish time is more than 36 hours away from Event reference Time." Else CURRENT_LINE = "Finish time is more than 36 hours away from Event reference Time."
                        ADD_DISPLAYLINES()
                    End If
                    TIMEDIFF = DateDiff(DateInterval.Second, TempStartTime, TempFinishTime)
                    ' Equal times also warn, so a course with both times left at the default is
                    ' reported.
                    If TIMEDIFF <= 0 Then
                        If CURRENT_LINE = "" Then CURRENT_LINE = "Warning - Course " + Courses(UBound(Courses)) + " Start time is after Finish time." Else CURRENT_LINE = "Start time is after Finish time."
                        ADD_DISPLAYLINES()
                    End If
                Else
                    LINEtoDISPLAY = "WARNING - No Course on line " + J.ToString + ". File corrupted." : ADD_DISPLAYLINES()
                End If
            End If
        Next

        ' Compares every pair once (J < I). The numbers quoted are positions in Courses, not file
        ' lines, so three copies of one name produce three messages.
        For J = 1 To UBound(Courses)
            BYTE1 = Courses(J)
            For I = 1 To UBound(Courses)
                If Courses(I) = BYTE1 And J < I Then
                    LINEtoDISPLAY = "WARNING - Course " + BYTE1 + " is duplicated on lines " + J.ToString + " and " + I.ToString() : ADD_DISPLAYLINES()
                End If
            Next I
        Next J

        SHOWDISPLAY()

        SUBMESSAGE = "Errors.Check_Courses"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Loads Tagnums.txt into FileLines and into the shared TAGGFILE. It passes each tag line after
    ''' START: to SyntaxCheck, which fills ReportLines and the tag-count buckets. The bucket sizes
    ''' then decide which tagging scheme the event appears to use (METHOD), and the teams that break
    ''' it are listed. Check4TeamErrors follows and checks category and course consistency.
    ''' </summary>
    Public Sub Check_Tagnums()
        Dim fp As Integer = FreeFile()
        Dim TagnumsFile As String = "\Tagnums.txt"
        Dim J As Integer

        If ERRORTRAP = True Then On Error Resume Next

        ReDim FileLines(0)
        ' TAGGFILE is kept for Check4TeamErrors, which reads it after SyntaxCheck has finished.
        ReDim TAGGFILE(0)
        ReDim T1Tag(0)
        ReDim T1TagExtra(0)
        ReDim T2Tags(0)
        ReDim T2TagsExtra(0)
        ReDim T3Tags(0)
        ReDim T3TagsExtra(0)
        ReDim T4Tags(0)
        ReDim T4TagsExtra(0)
        ReDim T5Tags(0)
        ReDim T5TagsExtra(0)

        If My.Computer.FileSystem.FileExists(PARENTPATH + TagnumsFile) Then
            FileOpen(fp, PARENTPATH + TagnumsFile, OpenMode.Input)
            While Not EOF(fp)
                Dim BYTE0 As String = LineInput(fp)
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = BYTE0
                ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1)
                TAGGFILE(UBound(TAGGFILE)) = BYTE0
            End While
            FileClose(fp)
        Else
            CURRENT_LINE = "ERROR - Tagnums.txt is missing. It may be in another folder and must be in " + PARENTPATH : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        ' Fewer than four lines leaves no tag line after the START: line.
        If UBound(FileLines) < 4 Then
            CURRENT_LINE = "WARNING - Tagnums.txt is empty. You must erase all tags to create it, then allocate tags to people." : ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        ' SyntaxCheck compares each new team against every record here, so the list must be empty
        ' before the first line.
        ReDim ReportLines(0)

        If Left(FileLines(3), 6) = "START:" Then

        Else
            CURRENT_LINE = "ERROR - no START: on line 3." : ADD_DISPLAYLINES()
        End If

        Dim FULLTEAMS As Integer
        Dim MISTEAMS As Integer

        For I = 4 To UBound(FileLines)

            CURRENT_LINE = FileLines(I)
            If Left(CURRENT_LINE, 4) = "END:" Then Exit For

            SyntaxCheck()

        Next

        ' FULLTEAMS counts teams whose tag count equals their name count; MISTEAMS counts teams
        ' with more names than tags.
        FULLTEAMS = UBound(T1Tag) + UBound(T2Tags) + UBound(T3Tags) + UBound(T4Tags) + UBound(T5Tags)

        MISTEAMS = UBound(T1TagExtra) + UBound(T2TagsExtra) + UBound(T3TagsExtra) + UBound(T4TagsExtra) + UBound(T5TagsExtra)

        Dim METHOD As Integer = 2

        Dim TEAMrate As Single = FULLTEAMS
        Dim MISrate As Single = MISTEAMS
        Dim PERCENTmis As Single

        PERCENTmis = MISrate / TEAMrate
        ' A ratio below 1/30 selects METHOD 3, one tag per person, and lists the short teams. A
        ' ratio above 0.98 selects METHOD 1, one tag per team, and lists fully tagged teams with
        ' more than one tag. Anything else keeps METHOD 2, two tags per team. Examples: 60 full
        ' and 1 short gives 0.017, so 3; 30 full and 40 short gives 1.33, so 1; 50 full and 10
        ' short gives 0.2, so 2.
        If PERCENTmis < 0.03333333333333333 Then METHOD = 3 Else If MISrate / TEAMrate > 0.98 Then METHOD = 1

        If METHOD = 3 Then
            CURRENT_LINE = ""
            If UBound(T1TagExtra) <> 0 Then
                For J = 1 To UBound(T1TagExtra)
                    CURRENT_LINE = CURRENT_LINE + T1TagExtra(J) + ","
                Next J
            End If
            If UBound(T2TagsExtra) <> 0 Then
                For J = 1 To UBound(T2TagsExtra)
                    CURRENT_LINE = CURRENT_LINE + T2TagsExtra(J) + ","
                Next J
            End If
            If UBound(T3TagsExtra) <> 0 Then
                For J = 1 To UBound(T3TagsExtra)
                    CURRENT_LINE = CURRENT_LINE + T3TagsExtra(J) + ","
                Next J
            End If
            If UBound(T4TagsExtra) <> 0 Then
                For J = 1 To UBound(T4TagsExtra)
                    CURRENT_LINE = CURRENT_LINE + T4TagsExtra(J) + ","
                Next J
            End If
            If CURRENT_LINE <> "" Then
                LINEtoDISPLAY = "WARNING: These teams do not have one tag for each person - " : ADD_DISPLAYLINES()
                LINEtoDISPLAY = CURRENT_LINE
                ' Drops the trailing comma left by the list building.
                LINEtoDISPLAY = Left(LINEtoDISPLAY, Len(LINEtoDISPLAY) - 1)
                ADD_DISPLAYLINES()
                If UBound(T3Tags) > 0 Then
                    CURRENT_LINE = "" : For J = 1 To UBound(T3Tags)
                        CURRENT_LINE = CURRENT_LINE + T3Tags(J) + ","
                    Next J
                    LINEtoDISPLAY = "INFORMATION - These teams have three tags. " + CURRENT_LINE : ADD_DISPLAYLINES()
                End If
            End If
        Else

            CURRENT_LINE = ""

            ' Under METHOD 2 every fully tagged team whose count is not two is listed.
            If METHOD = 2 Then
                If UBound(T1Tag) <> 0 Then
                    For J = 1 To UBound(T1Tag)
                        CURRENT_LINE = CURRENT_LINE + T1Tag(J) + ","
                    Next J
                End If
                If UBound(T3Tags) <> 0 Then
                    For J = 1 To UBound(T3Tags)
                        CURRENT_LINE = CURRENT_LINE + T3Tags(J) + ","
                    Next J
                End If
                If UBound(T4Tags) <> 0 Then
                    For J = 1 To UBound(T4Tags)
                        CURRENT_LINE = CURRENT_LINE + T4Tags(J) + ","
                    Next J
                End If
                If UBound(T5Tags) <> 0 Then
                    For J = 1 To UBound(T5Tags)
                        CURRENT_LINE = CURRENT_LINE + T5Tags(J) + ","
                    Next J
                End If
            End If

            If CURRENT_LINE <> "" Then
                LINEtoDISPLAY = "WARNING: These teams do not have two tags - " : ADD_DISPLAYLINES()
                LINEtoDISPLAY = CURRENT_LINE
                LINEtoDISPLAY = Left(LINEtoDISPLAY, Len(LINEtoDISPLAY) - 1)
                ADD_DISPLAYLINES()
            End If

            If METHOD = 1 Then

                CURRENT_LINE = ""
                If UBound(T2Tags) <> 0 Then
                    For J = 1 To UBound(T2Tags)
                        CURRENT_LINE = CURRENT_LINE + T2Tags(J) + ","
                    Next J
                End If
                If UBound(T3Tags) <> 0 Then
                    For J = 1 To UBound(T3Tags)
                        CURRENT_LINE = CURRENT_LINE + T3Tags(J) + ","
                    Next J
                End If
                If UBound(T4Tags) <> 0 Then
                    For J = 1 To UBound(T4Tags)
                        CURRENT_LINE = CURRENT_LINE + T4Tags(J) + ","
                    Next J
                End If
                If UBound(T5Tags) <> 0 Then
                    For J = 1 To UBound(T5Tags)
                        CURRENT_LINE = CURRENT_LINE + T5Tags(J) + ","
                    Next J
                End If

                If CURRENT_LINE <> "" Then
                    LINEtoDISPLAY = "WARNING: These teams have more than 1 tag - " : ADD_DISPLAYLINES()
                    LINEtoDISPLAY = CURRENT_LINE
                    LINEtoDISPLAY = Left(LINEtoDISPLAY, Len(LINEtoDISPLAY) - 1)
                    ADD_DISPLAYLINES()
                End If

            End If

        End If
        ' Blank separator between the tag-count summary and the team consistency messages.
        CURRENT_LINE = "" : ADD_DISPLAYLINES()

        Check4TeamErrors()

        CURRENT_LINE = "" : SHOWDISPLAY()

        SUBMESSAGE = "Errors.Check_Tagnums"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub Check4TeamErrors()
        Dim I As Integer, J As Integer
        Dim ERRORFOUND As Boolean

        If ERRORTRAP = True Then On Error Resume Next

        ReDim TeamCLasses(0)

        For J = 4 To UBound(TAGGFILE) - 1
            CURRENT_LINE = TAGGFILE(J)
            Strip1Tab()
            Strip1Tab()
            ' The first team is added directly; after that, each line's team is searched for among
            ' the existing records.
            If UBound(TeamCLasses) > 0 Then
                ERRORFOUND = False
                For I = 1 To UBound(TeamCLasses)
                    If TeamCLasses(I).Team = BYTE0 Then
                        ERRORFOUND = True
                        Exit For
                    End If
                Next
                If ERRORFOUND = True Then
                    Strip1Tab()
                    If BYTE0 = "" Then BYTE0 = "<none>"
                    ' Lists are comma-terminated, so membership is tested with "value,". Example:
                    ' Category "Open," and a new value "Vets" gives "Open,Vets," and marks the
                    ' team.
                    If InStr(TeamCLasses(I).Category, BYTE0 + ",") = 0 Then
                        TeamCLasses(I).Category = TeamCLasses(I).Category + BYTE0 + ","
                        TeamCLasses(I).ErrorFound = True
                    End If
                    Strip1Tab()
                    If BYTE0 = "" Then BYTE0 = "<none>"
                    If InStr(TeamCLasses(I).Course, BYTE0 + ",") = 0 Then
                        TeamCLasses(I).Course = TeamCLasses(I).Course + BYTE0 + ","
                        TeamCLasses(I).ErrorFound = True
                    End If
                Else
                    ReDim Preserve TeamCLasses(UBound(TeamCLasses) + 1)
                    TeamCLasses(UBound(TeamCLasses)).Team = BYTE0
                    Strip1Tab() : If BYTE0 = "" Then BYTE0 = "<none>"
                    TeamCLasses(UBound(TeamCLasses)).Category = BYTE0 + ","
                    Strip1Tab() : If BYTE0 = "" Then BYTE0 = "<none>"
                    TeamCLasses(UBound(TeamCLasses)).Course = BYTE0 + ","
                End If
            Else
                ReDim Preserve TeamCLasses(UBound(TeamCLasses) + 1)
                TeamCLasses(UBound(TeamCLasses)).Team = BYTE0
                Strip1Tab() : If BYTE0 = "" Then BYTE0 = "<none>"
                TeamCLasses(UBound(TeamCLasses)).Category = BYTE0 + ","
                Strip1Tab() : If BYTE0 = "" Then BYTE0 = "<none>"
                TeamCLasses(UBound(TeamCLasses)).Course = BYTE0 + ","
            End If
        Next

        ' A list holds more than one value when text continues past its first comma. Example:
        ' "Open,Vets," has its first comma at 5 and length 10, so it is reported as "Open,Vets";
        ' "Open," has 5 and 5, so it is not.
        For I = 1 To UBound(TeamCLasses)
            If TeamCLasses(I).ErrorFound = True Then
                CURRENT_LINE = "Team " + TeamCLasses(I).Team + " ERROR: "
                BYTE1 = TeamCLasses(I).Category
                J = InStr(BYTE1, ",")
                If Len(BYTE1) > J Then
                    BYTE1 = Left(BYTE1, Len(BYTE1) - 1)
                    If BYTE1 = "" Then BYTE1 = "<none>"
                    CURRENT_LINE = CURRENT_LINE + " Multiple Caterories (" + BYTE1 + ")"
                End If
                BYTE1 = TeamCLasses(I).Course
                J = InStr(BYTE1, ",")
                If Len(BYTE1) > J Then
                    BYTE1 = Left(BYTE1, Len(BYTE1) - 1)
                    If BYTE1 = "" Then BYTE1 = "<none>"
                    CURRENT_LINE = CURRENT_LINE + " Multiple Courses (" + BYTE1 + ")"
                End If
                ADD_DISPLAYLINES()
            End If
        Next

        SUBMESSAGE = "Errors.Check4TeamErrors"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub SyntaxCheck()
        'LINE PROCESSING MAIN MODULE
        Static TAGLISTING As String, NAMELISTINGx As String, TAGS As String, NEXTLINENAMESa As String, BYTE7 As String
        Static TFLINE As Integer, TEAMnum As Integer, NUMNAMES As Integer, NUMEXTRATAGS As Integer
        Dim TEAMnumber As Integer
        Dim BYTE4 As String
        Dim BYTE6 As String
        Dim CHAR0 As String
        Dim NAMESx As String, TEMP0 As String
        Dim TEMP8 As String
        Dim DISPINDEX As String
        Dim TEMPNUM As Integer
        Dim TEMPNUM1 As String
        Dim J As Integer
        Dim TEAMCHANGED As Boolean
        Dim CASEMISMATCH As Boolean
        Dim LINEEMPTY As Boolean

        If ERRORTRAP = True Then On Error Resume Next

        Dim SUBMESSAGEx As String = "Errors.SyntaxCheck "

        DISPINDEX = CURRENT_LINE

        LineKilled = False

        ' On the first tag line there is no previous team, so the Static state is reset; TEAMnum
        ' -1 makes the first numbered line take its team number.
        If I = 4 Then
            TFLINE = I
            TAGLISTING = ","
            TEAMnum = -1
            NUMNAMES = 0
            NUMEXTRATAGS = 0
            NAMELISTINGx = ","
            TAGS = ""
            NEXTLINENAMESa = ","
        End If

        LINEEMPTY = False

        'validate tag line
        If Left(CURRENT_LINE, 1) <> " " Then
            ' A valid line begins with a space, which is why the tag field below is five
            ' characters long.
            LINEtoDISPLAY = "ERROR. Line " + I.ToString + " does not start with a space character." : ADD_DISPLAYLINES()
            LineKilled = True
        End If
        StripToTab()

        'validate the Tag number
        If Len(BYTE0) <> 5 Then
            LINEtoDISPLAY = "ERROR. TAG ID code " + BYTE0 + " on line " + I.ToString + " is invalid. It must be four alphabetical characters." : ADD_DISPLAYLINES()
            LineKilled = True
        Else
            TAGID = Right(BYTE0, Len(BYTE0) - 1)
            BYTE0 = TAGID
        End If
        ' A line with a bad tag ID contributes nothing to the team state; it jumps to the end, and
        ' LineKilled is cleared for the next stage.
        If LineKilled = True Then
            LineKilled = False
            GoTo ENDSYNTAX
        End If

        If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage1" + Err.Description : Err.Clear()

        'check that the tag is alphabetical
        BYTE6 = BYTE0
        ' Every character must be a letter, e.g. "AB1D" is rejected.
        Do
            CHAR0 = Left(BYTE6, 1)
            BYTE6 = Right(BYTE6, Len(BYTE6) - 1)
            If IsCharLetter(CHAR0) = False Then LineKilled = True
        Loop While BYTE6 <> ""
        If LineKilled = True Then LINEtoDISPLAY = "Invalid TAG ID code on line " + I.ToString + ". TAG codes must be four alphabetical characters." : ADD_DISPLAYLINES() : LineKilled = False : GoTo ENDSYNTAX

        ' get the tag number
        BYTE8 = BYTE0

        ' A line holding only a tag goes straight to the team setup with LINEEMPTY set; the state
        ' is reset there and the tag is dropped.
        If IsLineEmpty(CURRENT_LINE) = True Then LINEEMPTY = True : GoTo TEAMSETUP

        BYTE9 = CURRENT_LINE

        StripToTab()

        'IF the team number defined is the first of a team then set to blank, otherwise extract the string
        BYTE6 = BYTE0
        ' TEMP0 keeps the team number text, and BYTE7 keeps the rest of the line after it so that
        ' parsing can restart from the categories field.
        TEMP0 = BYTE0
        BYTE7 = CURRENT_LINE
        'MOD62 CHECK FIRST
        TEAMCHANGED = False
        'end MOD62
        StripToTab()
        BYTEA = BYTE0

        StripToTab()
        'MOD62
        BYTEB = BYTE0
        'end MOD62

        'MOD62>>
        If UCase(Left(BYTE0 + "      ", 6)) = "SETTER" Then
            LineKilled = False
            GoTo ENDSYNTAX
        End If
        '<<MOD62

        CURRENT_LINE = BYTE7
        'verify that the line has not had a character in the columns that should have numbers.
        Do

            ' An empty team number passes this loop; any non-digit character, e.g. in "12a", sets
            ' LineKilled.
            If BYTE6 = "" Then Exit Do
            CHAR0 = Left(BYTE6, 1)
            BYTE6 = Right(BYTE6, Len(BYTE6) - 1)
            If IsCharNumber(CHAR0) = False Then LineKilled = True

        Loop

        TEAMnumber = Val(TEMP0)
        ' And binds tighter than Or. The warning fires for a zero or empty team number on a line
        ' with other data and all digits, or for a non-zero number containing non-digits, e.g.
        ' "12a", where Val gives 12.
        If TEAMnumber = 0 And IsLineEmpty(CURRENT_LINE) = False And LineKilled = False Or TEAMnumber <> 0 And LineKilled = True Then LINEtoDISPLAY = "Warning: Invalid TEAM NUMBER in line " + I.ToString + ". Team numbers must be numeric." : ADD_DISPLAYLINES()
        LineKilled = False


        If TEAMnum = -1 Then TEAMnum = TEAMnumber
TEAMSETUP:
        'ok, stop worrying and get on to the nitty gritty
        'logic section V
        'IF team number is zero and the line is empty THEN team data is read
        If CURRENT_LINE = "" And TEAMnum = 0 Then
            TEAMnum = 0
            TFLINE = I ' linenum
            NAMESinLINE = 0
            NAMESLefT = 0
            TAGLISTING = ""
            TAGS = ""

        Else
            If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage2" + Err.Description : Err.Clear()

            'logic section V
            'this line is for the start of a team.

            If TEAMnumber <> TEAMnum And I <> 4 Then

                'get rid of the space after the comma in the names
                CHAR0 = CURRENT_LINE
                ' Names were stored as ", " plus the raw names field. Example: ", Ann, Bob"
                ' becomes ",Ann,Bob" and then ",Ann,Bob,", so each name is enclosed in commas for
                ' the token searches.
                Do
                    TEMPNUM = InStr(NEXTLINENAMESa, ", ", CompareMethod.Text)
                    If TEMPNUM = 0 Then Exit Do
                    NEXTLINENAMESa = Replace(NEXTLINENAMESa, ", ", ",")
                Loop
                NEXTLINENAMESa = NEXTLINENAMESa + ","

                'check that no name is doubled up on another line
                For J = 1 To UBound(ReportLines)
                    TEMP0 = NEXTLINENAMESa
                    TEMP8 = ""
                    TEMPNUM1 = ""
                    CURRENT_LINE = ReportLines(J)
                    ' Unpacks an earlier record in the layout built when a team closes: first line
                    ' into BYTE8; then, after TABCOUNT with TABPOS 2, the tag listing, team
                    ' number, course and names.
                    StripToTab() : BYTE8 = BYTE0
                    TABPOS = 2
                    TABCOUNT()
                    StripToTab() : BYTEB = BYTE0
                    StripToTab() : BYTE9 = BYTE0
                    StripToTab() : BYTEC = BYTE0
                    StripToTab() : BYTEA = BYTE0


                    ' Walks the ",name," tokens. Example: ",Ann,Bob," yields ",Ann," and leaves
                    ' ",Bob,". Tokens found in the earlier team's names collect into TEMP8, and
                    ' tokens repeated later in this team's own list are reported as doubles within
                    ' the team.
                    Do
                        BYTE4 = ""
                        TEMPNUM = InStr(2, TEMP0, ",", CompareMethod.Text)
                        If TEMPNUM = 0 Then Exit Do
                        BYTE4 = Left$(TEMP0, TEMPNUM)
                        TEMP0 = Right$(TEMP0, Len(TEMP0) - TEMPNUM + 1)
                        If InStr(BYTEA, BYTE4) <> 0 And BYTE4 <> "" Then
                            TEMP8 = TEMP8 + Right(BYTE4, Len(BYTE4) - 1)
                        End If
                        If InStr(TEMP0, BYTE4) <> 0 Then
                            BYTE4 = Replace(BYTE4, ",", " ")
                            LINEtoDISPLAY = "Warning:" + BYTE4 + "is duplicated in team " + TEAMnum.ToString + " on line " + I.ToString : ADD_DISPLAYLINES()
                        End If
                    Loop
                    If TEMP8 <> "" And TEMP8 <> "," Then
                        LINEtoDISPLAY = "Warning: " + TEMP8 + " in team " + BYTE9 + " is duplicated in team " + TEAMnum.ToString + " on line " + TFLINE.ToString
                        ' A name shared with an earlier team is only reported when both teams have
                        ' the same course.
                        If TAGS = BYTEC Then
                            ADD_DISPLAYLINES()
                        End If
                    End If
                    If TEAMnum = CInt(Val(BYTE9)) And TEAMnum <> 0 Then
                        LINEtoDISPLAY = "ERROR: Team number " + TEAMnum.ToString + " on line " + TFLINE.ToString + " is duplicated on line " + BYTE8 : ADD_DISPLAYLINES()
                    End If

                    'check that no tags are doubled up on another line within the team.
                    TEMP0 = TAGLISTING
                    Do
                        BYTE4 = ""
                        TEMPNUM = InStr(2, TEMP0, ",", CompareMethod.Text)
                        If TEMPNUM = 0 Then Exit Do
                        BYTE4 = Left$(TEMP0, TEMPNUM)
                        TEMP0 = Right$(TEMP0, Len(TEMP0) - TEMPNUM + 1)
                        If InStr(BYTEB, BYTE4) <> 0 And BYTE4 <> "" Then
                            TEMPNUM1 = TEMPNUM1 + Right(BYTE4, Len(BYTE4) - 1)
                        End If
                    Loop

                    If TEMPNUM1 <> "" And TEMPNUM1 <> "," Then
                        LINEtoDISPLAY = "ERROR: TAG " + TEMPNUM1 + " in team " + TEAMnum.ToString + " on line " + TFLINE.ToString + " is duplicated in team " + BYTE9 + " on line " + BYTE8
                        ADD_DISPLAYLINES()
                    End If
                Next J

                If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage3" + Err.Description : Err.Clear()

                ' Record fields, tab-separated: first line, I - TFLINE + 1, name count, tag
                ' listing, team number, course, names. Check4TeamErrors does not read these; the
                ' ReportLines scan above does.
                BYTE6 = TFLINE.ToString + Chr(9) + (I - TFLINE + 1).ToString + Chr(9) + (NAMESinLINE + NAMESLefT).ToString + Chr(9) + TAGLISTING + Chr(9) + TEAMnum.ToString + Chr(9) + TAGS + Chr(9) + NEXTLINENAMESa
                ReDim Preserve ReportLines(UBound(ReportLines) + 1)
                ReportLines(UBound(ReportLines)) = BYTE6

                'IF the number of tags equals the number of names then the team is listed in OK.
                'IF there are more names than tags then the team is listed in Extra.
                TEMPNUM = Len(TAGLISTING) - 1
                TEMPNUM = TEMPNUM / 5
                ' NAMESinLINE, as left by the names processing, is compared with the tag count;
                ' only counts 1 to 5 are bucketed.
                If NAMESinLINE = TEMPNUM Then
                    If TEMPNUM = 1 Then
                        ReDim Preserve T1Tag(UBound(T1Tag) + 1)
                        T1Tag(UBound(T1Tag)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 2 Then
                        ReDim Preserve T2Tags(UBound(T2Tags) + 1)
                        T2Tags(UBound(T2Tags)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 3 Then
                        ReDim Preserve T3Tags(UBound(T3Tags) + 1)
                        T3Tags(UBound(T3Tags)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 4 Then
                        ReDim Preserve T4Tags(UBound(T4Tags) + 1)
                        T4Tags(UBound(T4Tags)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 5 Then
                        ReDim Preserve T5Tags(UBound(T5Tags) + 1)
                        T5Tags(UBound(T5Tags)) = TEAMnum.ToString
                    End If
                ElseIf NAMESinLINE > TEMPNUM Then
                    If TEMPNUM = 1 Then
                        ReDim Preserve T1TagExtra(UBound(T1TagExtra) + 1)
                        T1TagExtra(UBound(T1TagExtra)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 2 Then
                        ReDim Preserve T2TagsExtra(UBound(T2TagsExtra) + 1)
                        T2TagsExtra(UBound(T2TagsExtra)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 3 Then
                        ReDim Preserve T3TagsExtra(UBound(T3TagsExtra) + 1)
                        T3TagsExtra(UBound(T3TagsExtra)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 4 Then
                        ReDim Preserve T4TagsExtra(UBound(T4TagsExtra) + 1)
                        T4TagsExtra(UBound(T4TagsExtra)) = TEAMnum.ToString
                    ElseIf TEMPNUM = 5 Then
                        ReDim Preserve T5TagsExtra(UBound(T5TagsExtra) + 1)
                        T5TagsExtra(UBound(T5TagsExtra)) = TEAMnum.ToString
                    End If
                Else
                    LINEtoDISPLAY = "Warning - Spare Tags in team " + TEAMnum.ToString + " on line " + TFLINE.ToString : ADD_DISPLAYLINES()
                End If
                ' The line that closed the old team becomes the first line of the new one.
                TFLINE = I
                TAGLISTING = ","
                TEAMnum = TEAMnumber
                NUMNAMES = 0
                NUMEXTRATAGS = 0
                NAMELISTINGx = ","
                TAGS = ""
                NEXTLINENAMESa = ","

                CURRENT_LINE = CHAR0
            End If
            If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage4" + Err.Description : Err.Clear()
            ' The tag is appended before the empty-line test, which then discards it by clearing
            ' TAGLISTING.
            TAGLISTING = TAGLISTING + TAGID + ","
            If LINEEMPTY = True Then
                TEAMnum = 0
                TFLINE = I
                NAMESinLINE = 0
                NAMESLefT = 0
                TAGLISTING = ""
                TAGS = ""
                GoTo ENDSYNTAX
            End If

            'logic section VI
            StripToTab()
            CHAR0 = BYTE0

            ' Categories are checked only on a team's first line and only when Categories.txt
            ' defined any. A missing category makes NAMELISTINGx ",," so that the team's later
            ' lines skip this check.
            If NAMELISTINGx = "," Then
'MOD64>>>
                If CHAR0 = "" And TFLINE = I And UBound(MajorCats) <> 0 Then
                    LINEtoDISPLAY = "Warning: No categories in team " + TEAMnum.ToString + " on line " + I.ToString + ". Categories must be on every line of Tags." : ADD_DISPLAYLINES() : NAMELISTINGx = NAMELISTINGx + ","
                    GoTo CHECKTEAMCOURSES
                End If
'<<<MOD64

                If CHAR0 <> "" And TFLINE = I And UBound(MajorCats) <> 0 Then
                    NAMELISTINGx = NAMELISTINGx + CHAR0 + ","
                    LINEtoDISPLAY = ","
                    TEMP8 = ""
                    Do
                        TEAMCHANGED = False
                        TEMPNUM = InStr(CHAR0, ",", CompareMethod.Text)
                        If TEMPNUM = 0 Then NAMESx = CHAR0 : CHAR0 = "" Else NAMESx = Left(CHAR0, TEMPNUM - 1) : CHAR0 = Right$(CHAR0, Len(CHAR0) - TEMPNUM)

                        For J = 1 To UBound(MajorCats)
                            If MajorCats(J) = NAMESx Then TEAMCHANGED = True : Exit For
                        Next J

                        If TEAMCHANGED = False Then
                            LINEtoDISPLAY = LINEtoDISPLAY + NAMESx + "," : TEMP8 = TEMP8 + "," + NAMESx
                        End If

                    Loop While CHAR0 <> ""

                    LINEtoDISPLAY = Right(LINEtoDISPLAY, Len(LINEtoDISPLAY) - 1)
                    If LINEtoDISPLAY <> "" Then TEMP8 = Right(TEMP8, Len(TEMP8) - 1) : LINEtoDISPLAY = "These categories " + TEMP8 + " in team " + TEAMnum.ToString + " on line " + I.ToString + " do not exist in Categories.txt." : ADD_DISPLAYLINES() : LineKilled = True
                End If
            Else
                BYTE8 = "," + CHAR0 + ","
                If NAMELISTINGx <> "," + CHAR0 + "," Then GoTo CHECKTEAMCOURSES
                'logic section VII
            End If
CHECKTEAMCOURSES:
            If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage5" + Err.Description : Err.Clear()
            StripToTab()
            ' The course is kept in TAGS and becomes the team's course in its ReportLines record.
            TAGS = BYTE0

            ' An exact match is required; a match that differs only in case gets its own message
            ' so that the user knows to correct the capitals.
            If UBound(Courses) <> 0 Then
                TEAMCHANGED = False
                CASEMISMATCH = False
                For J = 1 To UBound(Courses)
                    If Courses(J) = BYTE0 Then TEAMCHANGED = True : Exit For
                    If UCase(Courses(J)) = UCase(BYTE0) Then CASEMISMATCH = True
                Next J
                If TEAMCHANGED = False Then
                    If BYTE0 = "" Then
                        LINEtoDISPLAY = "There is no Course in team " + TEAMnum.ToString + " on line " + I.ToString + ". Every line must have a Course."
                    ElseIf CASEMISMATCH = True Then
                        LINEtoDISPLAY = "Course " + BYTE0 + " in team " + TEAMnum.ToString + " on line " + I.ToString + " has a 'Case' mis-match from Courses in Event Setup."
                    Else
                        LINEtoDISPLAY = "Course " + BYTE0 + " in team " + TEAMnum.ToString + " on line " + I.ToString + " does not exist in Courses in Event Setup."
                    End If
                    ' When the last display line is already a "no Course" message for this team,
                    ' no further course message is added for it, so a team missing its course on
                    ' every line is reported once.
                    BYTE4 = DISPLAYLINES(UBound(DISPLAYLINES))
                    If InStr(BYTE4, "There is no Course in team " + TEAMnum.ToString + " on line") = 0 Then
                        ADD_DISPLAYLINES()
                    End If
                    LineKilled = True
                End If
            End If

            ' Limits set for OnlyMAXnumNAMES, which the inline note says shows five names per
            ' line.
            MAXnumNAMES = 5
            MAXLineLENGTH = 0
            StripToTab()
            If BYTE0 <> "" Then

                CURRENT_LINE = BYTE0
                'shows 5 names per line only
                OnlyMAXnumNAMES()

                ' Names belong on a team's first line. Names on a later line give an error when
                ' the first line had none, a warning when they repeat the first line, and a longer
                ' warning when they differ.
                If I = TFLINE Then
                    NEXTLINENAMESa = ", " + BYTE0
                Else
                    If NEXTLINENAMESa = "," Then
                        LINEtoDISPLAY = "ERROR: NAMES of people must be on the first line only of the Team tags." : ADD_DISPLAYLINES()
                        LINEtoDISPLAY = "Error on line " + I.ToString + " and preceding lines in team " + TEAMnum.ToString : ADD_DISPLAYLINES()
                    ElseIf ", " + BYTE0 = NEXTLINENAMESa Then
                        LINEtoDISPLAY = "WARNING: NAMES of people should be on first team line only, in team " + TEAMnum.ToString + " on line " + I.ToString : ADD_DISPLAYLINES()
                    Else
                        LINEtoDISPLAY = "WARNING: NAMES of people should be on first team line only." : ADD_DISPLAYLINES() : LINEtoDISPLAY = "There are also different names on line " + I.ToString : ADD_DISPLAYLINES()
                    End If
                End If
            End If
            If Err.Number > 0 Then SUBMESSAGEx = SUBMESSAGEx + " Stage6" + Err.Description : Err.Clear()

            ' Any stage errors captured above are logged once, under SyntaxCheck's name plus the
            ' stage labels.
            SUBMESSAGE = SUBMESSAGEx
            If SUBMESSAGEx <> "Errors.SyntaxCheck " Then ADDtoLOG()
        End If

ENDSYNTAX:

    End Sub

End Module
