Partial Module Code


    ''' <summary>
    ''' This rebuilds NEWLINE for SOURCELINETAG from the scored files of each team member listed in
    ''' TEAMLINETAGS. It also updates LINERANK3, LINERANK4 and LINERANK5, TEAMSCORESUNEQUAL and
    ''' TEAMDISCREPANCIES.
    ''' </summary>
    Public Sub RedoScoringLine()
        'Each team member may do a few points worth of tags for other teams. These may simultaneously CONTRIBUTE 
        'to this team's score, and reduce the time allocated to gaining these tag(s). Because this is a zero sum game 
        'some additional requirement must always be met. We give a second priority to the (team member) who happen to arrive 
        'at this tag first. This strategy might encourage members to register their tags at other teams. The 
        'numerous TEAM..... variables are used to restrict any movement up the list, to only those teams where no 
        'scores are equal
        'Code uses earliest finish time for logging final order. Most teams will never have equal earliest finish times
        'but will likely have a situation where some teams have equal first score, and equal last score.
        'Additional variables have been defined to test for equal earliest times, so the program can look
        'further into these anomalies. ie to find the best possible value for this team

        If ERRORTRAP Then
            ' With ERRORTRAP, a failing statement is skipped and the error is logged at the end
            ' under THISMESSAGE. Without it, the error propagates to the caller.
            On Error Resume Next
        End If
        Dim THISMESSAGE As String
        THISMESSAGE = "Code.RedoScoringLine. " & TEAMLINETAGS & ". " & SOURCELINETAG & ". "


        Dim AA As String
        ' The order of these three replaces matters. The first drops a later occurrence together
        ' with its leading comma, the second drops a first occurrence with its trailing comma, and
        ' the third drops a lone tag. For example, "A1,B2,C3" without B2 becomes "A1,C3".
        AA = Replace(TEAMLINETAGS, "," & SOURCELINETAG, "")
        AA = Replace(AA, SOURCELINETAG & ",", "")
        AA = Replace(AA, SOURCELINETAG, "")

        Dim ZM As String
        Dim Z As Integer
        Dim M As Integer

        Dim ADDPOINTS As Long
        Dim EARLIESTFINISHTIME As String
        Dim MAXSCORE As Long
        Dim NEWFINISHTIME As Long
        Dim NEWFINISHSCORE As Long
        Dim DURATIONVARIANCE As Long
        Dim CHANGE As Long
        Dim WITHDRAWN As Boolean
        Dim FINALSTRING As String
        Dim SCORESTRING As String
        Dim MANUALPOINTS As Long
        Dim FINISHUSEDTIME As Long
        Dim COMBOSCORE As Boolean
        Dim KEEPMAXSCORE As Boolean
        Dim SET1 As String
        Dim SET2 As String
        Dim FN As String
        Dim QQ As Integer
        Dim WHOLESTRING As String
        Dim ONESTRING As String
        Dim TAGLIST As String
        Dim SOURCETAGS As String
        Dim ST As Integer
        Dim LL As String
        Dim TEMP As String
        Dim SUBDURATIONVARIANCE As Long
        Dim SUBEND As Long
        Dim SUBFINISHSCORE As Long
        Dim IGNORETAG As Boolean

        ADDPOINTS = 0
        EARLIESTFINISHTIME = ""
        EARLIESTFINISHTIME = DEFAULTFINISHTIME

        'COMMENT these are temporary, used for the end points of tags inside a combination
        ' (normally they don't get much attention here)
        SUBDURATIONVARIANCE = 0
        SUBEND = 0
        MAXSCORE = 0
        MANUALPOINTS = 0
        WITHDRAWN = False
        CHANGE = 0
        COMBOSCORE = False
        IGNORETAG = False
        TEMP = ""
        SET2 = ""

        'This section checks if all team members have scored at least this tag, and as a result,
        'are there two different scores. The next section goes to the scored file (previously scored
        'by CODE). This source file is for the scoring-line tag that we are currently examining.

        WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & " " & SOURCELINETAG & ".txt"
        ' The team number is padded with underscores or cut to 7 characters, for example "42"
        ' becomes "42_____". Two file-name forms are tried, and if both exist the second overrides
        ' SET2.
        SET1 = PARENTPATH & "\ScoredTags\" & WHOLESTRING
        ' Dir returns "" when nothing matches. Comparing to the exact name is what confirms the
        ' file exists.
        FN = Dir(SET1, FileAttribute.Normal)
        If FN = WHOLESTRING Then SET2 = SET1

        WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & SOURCELINETAG & ".txt"
        ' With ComboON, a tag not already ending in ")" gets the course in brackets in its file
        ' name.
        If ComboON And Right(SOURCELINETAG, 1) <> ")" Then
            WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & SOURCELINETAG & "(" & CURRENTCOURSE & ").txt"
        End If
        SET1 = PARENTPATH & "\ScoredTags\" & WHOLESTRING
        FN = Dir(SET1, FileAttribute.Normal)
        If FN = WHOLESTRING Then SET2 = SET1

        If SET2 <> "" Then
            ST = FreeFile()
            FileOpen(ST, SET2, OpenMode.Input, OpenAccess.Default)
            LL = ""

            Do Until EOF(ST)
                LL = LineInput(ST)

                ' Searching from position 2 means a keyword at the very start of a line is not
                ' matched.
                M = InStr(2, LL, "finish time")
                If M <> 0 Then
                    ' "finish time" is 11 characters, and one more character after it is skipped.
                    ' For example, "x finish time 10:32:05" has M = 3 and Len = 22, which keeps
                    ' the last 8 characters, "10:32:05".
                    EARLIESTFINISHTIME = Right(LL, Len(LL) - M - 11)
                    EARLIESTFINISHTIME = Trim(EARLIESTFINISHTIME)
                End If

                M = InStr(2, LL, "Points")
                If M <> 0 Then
                    'this next statement starts a new accumulator. (Separates an individual tag
                    'inside a combination)
                    MAXSCORE = Val(Left(LL, M - 2))
                    If Not EOF(ST) Then
                        LL = LineInput(ST)
                        SUBEND = Val(Left(LL, 10))
                        If SUBEND < 0 Then SUBEND = -SUBEND
                    End If
                End If

                M = InStr(2, LL, "Manual")
                If M <> 0 Then
                    MANUALPOINTS = Val(Left(LL, M - 2))
                    MAXSCORE = MAXSCORE + MANUALPOINTS
                End If
                If InStr(1, LL, "FINAL", CompareMethod.Text) <> 0 Then

                    'this 'FINAL' line is in the first data record (with earliest finish time)
                    'this occurs maybe 2% of time (equal earliest finish time)

                    'put in possibility for only one team member having scored this tag, so there is
                    'no SET2 alternate
                    SUBDURATIONVARIANCE = Val(Right(LL, Len(LL) - 14))

                    ' This is an exact, case-sensitive match on the last 10 characters, including
                    ' the full stop.
                    If Right(LL, 10) = "Withdrawn." Then
                        WITHDRAWN = True
                        SUBDURATIONVARIANCE = 0
                        'This point value is what would be the correct value if the withdrawn flag
                        'was not erroneously inserted
                        CHANGE = MAXSCORE - SUBEND
                    End If

                    'used to detect that this tag was in an error tag (Used for the LAG file, and END-LOG file)

                    If InStr(UCase(LL), "IGNORE", CompareMethod.Text) <> 0 Then
                        COMBOSCORE = True
                        SUBDURATIONVARIANCE = 0
                        SUBEND = 0
                        CHANGE = 0
                        MAXSCORE = 0
                        MANUALPOINTS = 0
                        IGNORETAG = True
                        TEMP = SOURCELINETAG & ","
                    End If

                End If

            Loop
            FileClose(ST)
        End If

        'COMMENT get all values from previously scored file on team-begin-point
        FINALSTRING = EARLIESTFINISHTIME
        'The USEMAXSCORE value on entry is kept, and restored at the end.
        'ALLOWMAXSCORE switches USEMAXSCORE on for this scoring line.

        KEEPMAXSCORE = False
        ' The entry value of USEMAXSCORE is kept here and restored at label 1. The Cancel GoTo
        ' also restores it.
        If USEMAXSCORE Then
            KEEPMAXSCORE = True
        End If

        If ALLOWMAXSCORE Then
            USEMAXSCORE = True
        End If

        ' An empty AA means the source tag was the only tag on the line. In that case NEWLINE and
        ' the LINERANK values are left untouched.
        If AA <> "" Then
            Dim NEWFINISHTIME2 As Date

            Do
                'This next section goes to the scoring data (scored) for time and penalty at the 'other' tag for
                'the team member that scored there (that was selected by CODE). This is done for every line
                'in the output file. ie every team member scoring for this team, that has scored.
                'The next section cycles through the team members scoring for this tag, starts with a line from
                'AA, and then builds to full portion of line as needed.

                CURRENT_LINE = AA

                StripToComma()
                AA = CURRENT_LINE

                'Exit Do statement below leaves this loop in case where tag is not scored by a team member

                If BYTE0 = "" Then Exit Do

                'Code knows which team member scored at this source tag. Code needs the data at this source
                'tag that is for the team member. Each team member may have used different time to get to this tag. Team member
                'may have spent various time going to, and getting a lower score at the 'start-tag'. This is normal.
                'If SOURCELINETAG is a combination, use 'code' calculated best score in combination

                ADDPOINTS = 0
                SET2 = ""
                WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & " " & BYTE0 & ".txt"
                SET1 = PARENTPATH & "\ScoredTags\" & WHOLESTRING
                FN = Dir(SET1, FileAttribute.Normal)
                If FN = WHOLESTRING Then SET2 = SET1

                WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & BYTE0 & ".txt"
                If ComboON And Right(BYTE0, 1) <> ")" Then
                    WHOLESTRING = Left(TAGTEAMNUMBER & "________", 7) & BYTE0 & "(" & CURRENTCOURSE & ").txt"
                End If
                SET1 = PARENTPATH & "\ScoredTags\" & WHOLESTRING
                FN = Dir(SET1, FileAttribute.Normal)
                If FN = WHOLESTRING Then SET2 = SET1

                ' These values are reset for each member, so a member without a scored file brings
                ' zero values and an empty finish time. With an empty time, IsDate fails below.
                ONESTRING = ""
                NEWFINISHTIME = 0
                SUBFINISHSCORE = 0
                NEWFINISHSCORE = 0
                ONESTRING = ""

                SET1 = SET2
                If SET1 <> "" Then
                    ST = FreeFile()
                    FileOpen(ST, SET1, OpenMode.Input, OpenAccess.Default)
                    LL = ""
                    Do Until EOF(ST)
                        LL = LineInput(ST)

                        M = InStr(2, LL, "finish time")
                        If M <> 0 Then
                            ONESTRING = Right(LL, Len(LL) - M - 11)
                            ONESTRING = Trim(ONESTRING)
                        End If

                        M = InStr(2, LL, "Points")
                        If M <> 0 Then
                            NEWFINISHSCORE = Val(Left(LL, M - 2))
                            If Not EOF(ST) Then
                                LL = LineInput(ST)
                                SUBFINISHSCORE = Val(Left(LL, 10))
                                If SUBFINISHSCORE < 0 Then SUBFINISHSCORE = -SUBFINISHSCORE
                            End If
                        End If

                        M = InStr(2, LL, "Manual")
                        If M <> 0 Then
                            MANUALPOINTS = Val(Left(LL, M - 2))
                            NEWFINISHSCORE = NEWFINISHSCORE + MANUALPOINTS
                        End If

                        If InStr(1, LL, "FINAL", CompareMethod.Text) <> 0 Then

                            NEWFINISHTIME = Val(Right(LL, Len(LL) - 14))
                            If Right(LL, 10) = "Withdrawn." Then
                                WITHDRAWN = True
                                NEWFINISHTIME = 0
                                FINISHUSEDTIME = NEWFINISHSCORE - SUBFINISHSCORE
                            End If

                            'used to detect that this tag was in an error tag (Used for the LAG file, and ENDLOG file)

                            If InStr(UCase(LL), "IGNORE", CompareMethod.Text) <> 0 Then
                                ' A member whose FINAL line says IGNORE takes over the current
                                ' selection's values, so the comparison below sees an exact tie
                                ' with zero time difference and the selection stays as it is.
                                SUBFINISHSCORE = SUBEND
                                ONESTRING = EARLIESTFINISHTIME
                                NEWFINISHSCORE = MAXSCORE
                                FINISHUSEDTIME = CHANGE
                                NEWFINISHTIME = SUBDURATIONVARIANCE
                                IGNORETAG = True
                                TEMP = TEMP & BYTE0 & ","
                            End If
                        End If
                    Loop
                    FileClose(ST)

                    'COMMENT (before restoring team-earliest-finish) if COMBOSCORE then set tag value to 0.
                    'and duration to max, to simulate not having done this tag (if there is a substitute)

                    If COMBOSCORE Then
                        SUBEND = SUBFINISHSCORE
                        EARLIESTFINISHTIME = ONESTRING
                        MAXSCORE = NEWFINISHSCORE
                        CHANGE = FINISHUSEDTIME
                        SUBDURATIONVARIANCE = NEWFINISHTIME
                        COMBOSCORE = False
                    End If
                End If

                'COMMENT this allows the error tag to be completely ignored
                If USEMAXSCORE And WITHDRAWN Then SUBDURATIONVARIANCE = 0

                ' A positive DURATIONVARIANCE means ONESTRING is later than the current selection.
                ' FINALSTRING then follows it, and the tie-breaks below use the same sign.
                DURATIONVARIANCE = 0
                If IsDate(EARLIESTFINISHTIME) And IsDate(ONESTRING) Then
                    DURATIONVARIANCE = DateDiff("s", EARLIESTFINISHTIME, ONESTRING)
                    If DURATIONVARIANCE > 0 Then FINALSTRING = ONESTRING
                End If

                ' In max-score mode the highest value and the smallest CHANGE are kept. Otherwise
                ' the lowest value and the largest CHANGE are kept.
                If USEMAXSCORE Then
                    'COMMENT take the earliest finish time in a max-score situation

                    'This next section 'selects' the (best) earliest finish time in case of a tie on the best finish
                    'score. ie It uses the earliest finish time, and it's corresponding best finish score

                    'CHANGE = winner of selected tag between scoring line team members
                    'FINISHUSEDTIME = winner of other tag total between other team members (looks to be lowest for max-score)

                    If CHANGE > FINISHUSEDTIME Then CHANGE = FINISHUSEDTIME

                    If NEWFINISHTIME > SUBDURATIONVARIANCE Then

                        SUBDURATIONVARIANCE = NEWFINISHTIME
                        SUBEND = SUBFINISHSCORE
                        MAXSCORE = NEWFINISHSCORE
                        EARLIESTFINISHTIME = ONESTRING

                    ElseIf NEWFINISHTIME = SUBDURATIONVARIANCE Then

                        If DURATIONVARIANCE > 0 Then
                            SUBDURATIONVARIANCE = NEWFINISHTIME
                            SUBEND = SUBFINISHSCORE
                            MAXSCORE = NEWFINISHSCORE
                            EARLIESTFINISHTIME = ONESTRING
                        End If

                    End If

                Else

                    If CHANGE < FINISHUSEDTIME Then CHANGE = FINISHUSEDTIME

                    If NEWFINISHTIME < SUBDURATIONVARIANCE Then

                        SUBDURATIONVARIANCE = NEWFINISHTIME
                        SUBEND = SUBFINISHSCORE
                        MAXSCORE = NEWFINISHSCORE
                        EARLIESTFINISHTIME = ONESTRING

                    ElseIf NEWFINISHTIME = SUBDURATIONVARIANCE Then

                        If DURATIONVARIANCE > 0 Then
                            SUBDURATIONVARIANCE = NEWFINISHTIME
                            SUBEND = SUBFINISHSCORE
                            MAXSCORE = NEWFINISHSCORE
                            EARLIESTFINISHTIME = ONESTRING
                        End If

                    Else

                        'new finish score is less than team value so far, so is not used
                        'unless there is an equal score where the finish time is earlier

                    End If
                End If

                'special new section to see if this cannot opperate in equal scores
                LASTRANK3 = SUBDURATIONVARIANCE
                ' LINERANK3 holds the value left by the previous call. This routine only ever sets
                ' TEAMSCORESUNEQUAL and never clears it, so once set it stays set for every later
                ' member here.
                If SUBDURATIONVARIANCE < LINERANK3 And USEMAXSCORE = False Then
                    'min score went down, previously OK for max score to go down, but not OK for min score to go down
                    TEAMSCORESUNEQUAL = True
                ElseIf SUBDURATIONVARIANCE > LINERANK3 And USEMAXSCORE Then
                    'max score went up, previously OK for min score to go up, but not OK for max score to go up
                    TEAMSCORESUNEQUAL = True
                End If


                If TEAMSCORESUNEQUAL Then

                    'COMMENT if we get to here, we have got one final score compare left and we have detected
                    'a difference in SCORES, (it shows we are not comparing org scores and equal finish times)

                    'what to do: if this TEAMDISCREPANCIES entry is not already a member already, add it.
                    'if this TEAMDISCREPANCIES entry is already a member, with TEAM NUMBER and in
                    'combination with THIS TAG # or SOURCELINETAG, than a TEAMDISCREPANCY already exists
                    'and it will have been dealt with. WE simply leave it.

                    TEAMSCORESUNEQUAL = True
                    ' Entries start at index 1 and index 0 is unused. A member whose tag already
                    ' appears in an entry overwrites that entry instead of adding another.
                    If UBound(TEAMDISCREPANCIES) > 0 Then
                        Dim MATCH As Boolean
                        MATCH = False

                        For QQ = 1 To UBound(TEAMDISCREPANCIES)
                            If InStr(1, TEAMDISCREPANCIES(QQ), BYTE0, CompareMethod.Text) <> 0 Then
                                TEAMDISCREPANCIES(QQ) = TAGTEAMNUMBER & vbTab & TEAMLINETAGS
                                MATCH = True
                                Exit For
                            End If
                        Next

                        If MATCH = False Then
                            ReDim Preserve TEAMDISCREPANCIES(UBound(TEAMDISCREPANCIES) + 1)
                            TEAMDISCREPANCIES(UBound(TEAMDISCREPANCIES)) = TAGTEAMNUMBER & vbTab & TEAMLINETAGS
                            ' When the For loop runs to completion, QQ ends at UBound + 1. The
                            ' prompt therefore appears once the list already held 100 entries, for
                            ' example QQ = 101. Cancel jumps to label 1 with the new entry already
                            ' stored and NEWLINE not rebuilt.
                            If QQ > 100 Then
                                MESSAGEACTIVE = True
                                reply = MsgBox("TEAMDISCREPANCIES list too large. Click 'YES' to continue, or 'NO' to close the program, or 'CANCEL' to ignore this tag.", MsgBoxStyle.YesNoCancel, "PROBABLE SOFTWARE ERROR.")
                                If reply = MsgBoxResult.No Then ROGAINE_ID.Close()
                                If reply = MsgBoxResult.Cancel Then GoTo 1
                            End If
                        End If
                    Else
                        ReDim TEAMDISCREPANCIES(1)
                        TEAMDISCREPANCIES(1) = TAGTEAMNUMBER & vbTab & TEAMLINETAGS
                    End If

                End If

            Loop

            ' This carries the selected value to the next call, where it is compared at the
            ' LINERANK3 check.
            LINERANK3 = SUBDURATIONVARIANCE

            'for RANK5 we will use the maxscore total when the time for them both if is rank4 time
            'The winning one will have the shortest elapsed time, which is not rank4, and then this 5th rank score will win

            If Val(EARLIESTFINISHTIME) = 0 And EARLIESTFINISHTIME <> "" Then
                LASTRANK4 = 1728000
            End If
            ' An empty finish time becomes the current time, so the CDate below has something to
            ' convert.
            If EARLIESTFINISHTIME = "" Then EARLIESTFINISHTIME = Now()
            If CStr(TAGREFERENCETIME) <> "" Then
                LASTRANK4 = DateDiff("s", TAGREFERENCETIME, CDate(EARLIESTFINISHTIME))
            End If

            ' LINERANK4 and LINERANK5 only ever grow, so they keep the largest value seen across
            ' calls.
            If LASTRANK4 > LINERANK4 Then
                LINERANK4 = LASTRANK4
            End If
            If LASTRANK5 > LINERANK5 Then
                LINERANK5 = LASTRANK5
            End If

            If WITHDRAWN Then
                LINERANK3 = 0
                'for withdrawn team the max score is correct, but the duration is falsified
            End If

            'This section creates a revised score, which comes from the scored tag, and not from the tags
            'tp be scored. It starts with the points obtained at this tag. (The scored values).
            'The new score is then strung together to make a display line that is unique to this team.

            ADDPOINTS = MAXSCORE
            MAXSCORE = MAXSCORE - SUBEND
            If WITHDRAWN Then ADDPOINTS = CHANGE
            SCORESTRING = StripLeadingSpaces(Str(ADDPOINTS))

            NEWFINISHTIME2 = EARLIESTFINISHTIME
            NEWFINISHTIME2 = FINALSTRING
            TAGLIST = NEWFINISHTIME2.ToString
            Twelve2Twentyfour(TAGLIST)
            ' NEWLINE passes through TabDelimitedText four times. The first two results are kept,
            ' SCORESTRING takes the third slot, and the fourth result is not used.
            CURRENT_LINE = NEWLINE
            TabDelimitedText()
            NEWLINE = STRIPPEDSTRING & vbTab
            TabDelimitedText()
            NEWLINE = NEWLINE & STRIPPEDSTRING & vbTab
            TabDelimitedText()
            NEWLINE = NEWLINE & SCORESTRING & vbTab
            TabDelimitedText()

            ' SUBEND was made non-negative above, so Str shows it as a negative number, or " 0".
            SUBEND = 0 - SUBEND

            If WITHDRAWN Then
                ' This removes the trailing tab before the withdrawn text is appended.
                NEWLINE = Left(NEWLINE, Len(NEWLINE) - 1)
                NEWLINE = NEWLINE & "  Withdrawn" & vbTab & "    0 Points." & vbTab
            Else
                DURATIONVARIANCE = LINERANK3 - ADDPOINTS

                'COMMENT again to see + and - (first number) and second (degraded final) score
                NEWLINE = NEWLINE & Str(SUBEND) & vbTab
                ' Right-aligned in five characters. Str adds a leading space, so up to four digits
                ' fit, for example 90 becomes "   90".
                NEWLINE = NEWLINE & (Right("     " & Str(MAXSCORE), 5)) & " Points." & vbTab
            End If

            NEWLINE = NEWLINE & "Finish " & MESSAGE4 & vbTab
            ' Source tags missing from the team list are appended, matched with their comma. For
            ' example, "A1,B2" plus "B2,C3" gives "A1,B2,C3" once the last comma is trimmed.
            TAGLIST = TEAMLINETAGS & ","
            SOURCETAGS = SOURCELINETAG & ","
            Do
                Z = InStr(1, SOURCETAGS, ",")
                ZM = Left(SOURCETAGS, Z)
                If ZM = "," Then Exit Do
                SOURCETAGS = Right(SOURCETAGS, Len(SOURCETAGS) - Z)
                If InStr(1, TAGLIST, ZM, CompareMethod.Text) = 0 Then TAGLIST = TAGLIST & ZM
            Loop Until SOURCETAGS = ""
            TAGLIST = Left(TAGLIST, Len(TAGLIST) - 1)
            If IGNORETAG Then
                Do Until TEMP = ""
                    ' TEMP is consumed one tag at a time, up to and including each comma.
                    ' For example, "AB12,CD34," marks AB12* and CD34*.
                    Z = InStr(1, TEMP, ",")
                    ZM = Left(TEMP, Z - 1)
                    TEMP = Right(TEMP, Len(TEMP) - Z)
                    TAGLIST = Replace(TAGLIST, ZM, ZM & "*")
                Loop
            End If
            NEWLINE = NEWLINE & TAGLIST
        End If

1:
        'COMMENT Set USEMAXSCORE back to its value on entry.
        USEMAXSCORE = False
        If KEEPMAXSCORE Then USEMAXSCORE = True

        SUBMESSAGE = THISMESSAGE
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub ReadFlags()
        GetDelimitedText()
        ' The result is the seed plus FLAGS0 plus FLAGS1, each read as hex, reduced Mod 256 so it
        ' is always 0 to 255. The first and fourth fields are read but not added.
        CheckSum = Hex2Dec("5A")
        GetDelimitedText()
        FLAGS0 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        GetDelimitedText()
        FLAGS1 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        GetDelimitedText()
        CheckSum = CheckSum Mod 256
    End Sub

    Public Sub CreateCheckSum()
        'destination text will be inserted as variables into the string later, this reduces the number of lines
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim LL As Integer
        Dim THISMESSAGE As String
        THISMESSAGE = "Code.CreateCheckSum. " & TAGREFERENCETIME & ". "

        LOCALTAG = "AAAA"
        LINECONTENTS = TAGFILE(1)
        LL = InStr(1, LINECONTENTS, "Tag ID = ", CompareMethod.Text)
        If LL <> 0 Then LOCALTAG = Right(LINECONTENTS, Len(LINECONTENTS) - LL - 8)
        LOCALTAG = Left(LOCALTAG, 4)
        SECURECHECK = Alpha2Dec(LOCALTAG)

        'The original 80 character user name is stored in, and read from the points file
        'The original 4 character extra key was stored in, and read from the points file, where ALPHA ID is stored
        'The original User date and time, becomes known at the data entry stage.
        'The original device header id message is hardcoded, and also known at the data entry stage

        LOCALTIME = NZtoAussie(TAGREFERENCETIME)
        Dim C As Double

        Dim bb As Date
        bb = #12/30/1899#
        Dim XX As Long
        XX = DateDiff(DateInterval.Day, bb, TAGREFERENCETIME)
        Dim aa As Date
        Dim cc As DateTime
        aa = TimeValue(TAGREFERENCETIME.ToString)
        bb = CDate("0:00:00")

        Dim T As Long
        T = DateDiff(DateInterval.Second, bb, aa)
        ' Times at or after noon count toward the next day with negative seconds. For example,
        ' 13:00 gives XX + 1 and T = 46800 - 86400 = -39600. Days and seconds are then added into
        ' one number.
        If T >= 43200 Then
            XX = XX + 1
            T = T - 86400
        End If
        Dim y As Long
        y = XX + T

        SECURECHECK = SECURECHECK + y
        Dim SUBVALUE As Long

        Dim LN As Integer

        For LN = 2 To UBound(TAGFILE) - 1
            CURRENT_LINE = TAGFILE(LN)
            If Left(CURRENT_LINE, 3) = "END" Then Exit For

            GetDelimitedText()

            ' Each data line adds three things: its first field through Alpha2Dec, its second
            ' field's numeric value, and its third field as seconds since midnight.
            SUBVALUE = Alpha2Dec(BYTE0)
            SECURECHECK = SECURECHECK + SUBVALUE

            'COMMENT check sum is made from point value byte 2, timestring byte 2
            GetDelimitedText()
            SUBVALUE = Val(BYTE0)
            SECURECHECK = SECURECHECK + SUBVALUE

            'COMMENT added for factor time variable
            GetDelimitedText()
            C = DateDiff("s", "00:00:00", BYTE0)
            SECURECHECK = SECURECHECK + CLng(C)
            cc = #5/31/1993 12:14:00 PM#
        Next LN

        MakeSum()
        'SECURESUMSTRING is global

        SUBMESSAGE = THISMESSAGE
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub MakeSum()

        SUBMESSAGE = "Code.MakeSum"
        If ERRORTRAP Then
            On Error Resume Next
        End If

        'These are the best values I can come up with
        'final key version (NOTE THESE ARE DECIMAL VALUES) (No (&) sign)
        Dim BITVALUE As Long
        'now make RECORDKEY a zero based decimal remainder mod 2exp24
        BITVALUE = SECURECHECK
        ' The value is reduced to 24 bits before the fixed offset is added.
        If BITVALUE > 16777215 Then BITVALUE = BITVALUE Mod 16777216
        BITVALUE = BITVALUE + 3675055
        Dim ANSWER1 As String
        ANSWER1 = Right("0000" & Hex(BITVALUE Mod 65536), 4)
        'Int is (as)largest integer < decimal number
        Dim ANSWER2 As String
        ANSWER2 = Right("0000" & Hex(Int(BITVALUE / 65536)) & "FF", 4)
        Dim RA As Long
        Dim RB As Long
        ' This runs eight mixing rounds, each kept below 2^24. The largest intermediate stays well
        ' inside Long.
        For X1 As Integer = 1 To 8
            RA = BITVALUE Xor (BITVALUE * 2)
            RB = RA Xor (RA * 4)
            BITVALUE = ((BITVALUE * 2) + RB + 1) Mod 2 ^ 24
        Next X1
        BITVALUE = BITVALUE + 27355
        SECURESUM = BITVALUE Mod 16777216

        'pad exp regressed number
        SECURESUMSTRING = Right("31415926" & SECURESUM, 8)
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub SPLITteam()
        TEAMONLY = ""
        TAGONLY = "AAAA"
        Dim FP As Integer
        ' TEAMONLY is the text before the first "_", and stays empty if there is none or it comes
        ' first. TAGONLY is the text after the last "_", or the whole string when there is no "_".
        ' For example, "42_____AB12" gives "42" and "AB12".
        FP = InStr(1, TEAMANDTAG, "_")
        If FP > 1 Then TEAMONLY = Left(TEAMANDTAG, FP - 1)
        FP = InStrRev(TEAMANDTAG, "_")
        TAGONLY = Right(TEAMANDTAG, Len(TEAMANDTAG) - FP)
    End Sub

    Public Sub DurationText2Seconds()
        Dim THISMESSAGE As String
        THISMESSAGE = "Code.DurationText2Seconds. " & TIMEINTEXT & ". "
        Dim P As Integer
        Dim PP As Integer
        ' This expects H:MM:SS, and the seconds are the two characters after the second colon. For
        ' example, "3:25:07" gives 12307. Text with fewer than two colons counts as 24 hours,
        ' 86400. There is no error handler, so non-numeric parts raise to the caller.
        P = InStr(1, TIMEINTEXT, ":")
        PP = InStr(P + 1, TIMEINTEXT, ":")
        HOURS = 24
        MINUTES = 0
        SECONDS = 0
        If P <> 0 And PP <> 0 Then
            HOURS = Left(TIMEINTEXT, P - 1)
            MINUTES = Right(Left(TIMEINTEXT, PP - 1), PP - P - 1)
            SECONDS = Right(Left(TIMEINTEXT, PP + 2), 2)
        End If
        DURATIONSECONDS = HOURS * 3600 + MINUTES * 60 + SECONDS
        SUBMESSAGE = THISMESSAGE
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub Seconds2DuratonText()

        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim THISMESSAGE As String
        THISMESSAGE = "Code.Seconds2DuratonText. " & DURATIONSECONDS & ". "

        Dim X As Long
        Dim Y As Long
        Dim M As Long
        Dim d As Long
        Dim INT As Long
        Dim FL As Long
        Dim FIELDWIDTH As Integer

        ' For example, 93784 seconds gives " 26:03:04", and LONGTIME "0001 02:03:04". The hours
        ' field is four characters wide below 10 hours and three wide from 10 up, and LONGTIME
        ' holds whole days in four digits.
        X = DURATIONSECONDS Mod 60
        Y = (DURATIONSECONDS - X) / 60
        M = Y Mod 60
        d = (Y - M) / 60
        FIELDWIDTH = 3
        If d < 10 Then FIELDWIDTH = 4
        TIMEINTEXT = Right("   " & StripLeadingSpaces(Str(d)), FIELDWIDTH) & ":" & Right("00" & StripLeadingSpaces(Str(M)), 2) & ":" & Right("00" & StripLeadingSpaces(Str(X)), 2)
        INT = d
        FL = 0
        If d > 23 Then
            INT = d Mod 24
            FL = (d - INT) / 24
        End If

        D_Hours = Right("00" & StripLeadingSpaces(Str(INT)), 2)
        D_Minutes = Right("00" & StripLeadingSpaces(Str(M)), 2)
        LONGTIME = D_Hours & ":" & D_Minutes & ":" & Right("00" & StripLeadingSpaces(Str(X)), 2)
        LONGTIME = Right("0000" & StripLeadingSpaces(Str(FL)), 4) & " " & LONGTIME
        SUBMESSAGE = THISMESSAGE
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Module
