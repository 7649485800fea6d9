Partial Module Code

    Public Sub HexToColor(thisColor As String)
        ' Any channel not supplied stays at 255.
        COLORA = 255 : COLORR = 255 : COLORG = 255 : COLORB = 255

        If Len(thisColor) < 2 Then Exit Sub
        ' Pairs are read from the right as blue, green, red, then alpha. "#FF8000" gives R=FF,
        ' G=80, B=00, and the leftover "#" leaves alpha at 255.
        COLORB = "&H" & Microsoft.VisualBasic.Right(thisColor, 2)
        thisColor = Left(thisColor, Len(thisColor) - 2)

        If Len(thisColor) < 2 Then Exit Sub
        COLORG = "&H" & Microsoft.VisualBasic.Right(thisColor, 2)
        thisColor = Left(thisColor, Len(thisColor) - 2)

        If Len(thisColor) < 2 Then Exit Sub
        COLORR = "&H" & Microsoft.VisualBasic.Right(thisColor, 2)
        thisColor = Left(thisColor, Len(thisColor) - 2)

        If Len(thisColor) < 2 Then Exit Sub
        COLORA = "&H" & Microsoft.VisualBasic.Right(thisColor, 2)
        thisColor = Left(thisColor, Len(thisColor) - 2)
    End Sub
    Public Function IsLineEmpty(source As String) As Boolean
        Dim IISLINEEMPTYx1 As String = source
        IsLineEmpty = False
        ' Only tabs, CR and LF are removed, so a line of spaces is not empty.
        If Replace(Replace(Replace(IISLINEEMPTYx1, vbTab, ""), vbCr, ""), vbLf, "") = "" Then IsLineEmpty = True
    End Function

    ''' <summary>
    ''' Appends one PUNCHHISTORY line per punch of PUNCHTOFIND across all tag files: padded seconds,
    ''' remaining record text, clock time, and a name when one is found.
    ''' </summary>
    Public Sub SearchDataBase()
        '   PREREQUISITE DATA HAS BEEN LOADED INTO ARRAY TAGDATA()
        '   MAKE SURE ANY ERRORS DON'T CAUSE A CRASH
        If ERRORTRAP Then On Error Resume Next

        If PUNCHTOFIND = "" Then Exit Sub
        For I = 1 To UBound(TAGDATA)
            If Left(TAGDATA(I), 2) <> "@@" Then Continue For

            localFile = Microsoft.VisualBasic.Right(TAGDATA(I), Len(TAGDATA(I)) - 3)    ' remove the "@@\t"
            I += 1      ' set I to 1st punchline
            If I > UBound(TAGDATA) Then Continue For
            If Left(TAGDATA(I), 2) = "@@" Then I -= 1 : Continue For      ' tag file with no lines
            ' Each tag file starts from the global reference. A ReferenceTime= on its first line
            ' overrides it, so one file's reference never carries into the next.
            TAGREFERENCETIME = PUNCHREFERENCETIME

            CURRENT_LINE = TAGDATA(I)
            ' The search starts at character 20, so a "ReferenceTime=" earlier in the line is not
            ' found.
            Dim P As Integer = InStr(20, CURRENT_LINE, "ReferenceTime=", CompareMethod.Text) ' is gets reference date
            If P Then
                ' Drops everything through the 14-character "ReferenceTime=" (P - 1 + 14 = P +
                ' 13). With P = 25, the first 38 characters go.
                CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - P - 13)
                GetTabDelimitedText()
                If BYTE0 <> "" Then TAGREFERENCETIME = BYTE0        'var 1 is a DATE
            End If
L0:                                                                  ' gets raw punches
            I += 1
            ' Running past the end hands control back to the For loop, whose increment then ends
            ' the loop.
            If I > UBound(TAGDATA) Then Continue For
            ' Stepping back one lets the For loop's own increment land on this "@@" header, so the
            ' next tag file is not skipped.
            If Left(TAGDATA(I), 2) = "@@" Then I -= 1 : Continue For      ' start of new tag file
            CURRENT_LINE = TAGDATA(I)
            ' Only lines where the tag begins at the second character count, with case ignored.
            ' The tag found anywhere else in the line is skipped.
            If InStr(1, CURRENT_LINE, PUNCHTOFIND, CompareMethod.Text) <> 2 Then GoTo L0
            '   WE HAVE TO START WORKING THROUGH THE DATA
            ReDim Preserve PUNCHHISTORY(UBound(PUNCHHISTORY) + 1)
            PUNCHHISTORY(UBound(PUNCHHISTORY)) = CURRENT_LINE & vbTab & localFile
            CURRENT_LINE = PUNCHHISTORY(UBound(PUNCHHISTORY))
            GetDelimitedText() : GetDelimitedText()
            PunchDay = BYTE0
            BYTE4 = PunchDay
            GetDelimitedText() : PunchTime = BYTE0
            BYTE2 = PunchTime
            ' Only the first character is tested. A time field that fails it is treated as
            ' 00:00:00, i.e. the reference time plus the day count.
            If IsCharNumber(UCase(Left(PunchTime, 1))) = False Then PunchTime = "00:00:00"
            StripToTab()
            BYTE3 = CURRENT_LINE

            FindPunchTime()
            ' Seconds are zero-padded to 7 digits so history lines sort as text in elapsed order,
            ' e.g. 3725 becomes "0003725". Longer values keep only their last 7 digits.
            PUNCHHISTORY(UBound(PUNCHHISTORY)) = Microsoft.VisualBasic.Right("0000000" & CStr(SecondsFromStart), 7) & vbTab & BYTE3 & vbTab & PunchedTime

            ' A name is only looked up when there is a non-empty prefix before the first "_".
            P = InStr(BYTE3, "_")
            If P > 1 Then
                BYTE4 = Left(BYTE3, P - 1)
                For J As Integer = 1 To UBound(TAGRAMFILE)
                    CURRENT_LINE = TAGRAMFILE(J)
                    GetTabDelimitedText()
                    GetTabDelimitedText()
                    If BYTE0 = BYTE4 Then
                        ' Reloads the line so the three calls below count fields from its start
                        ' again.
                        CURRENT_LINE = TAGRAMFILE(J)
                        GetTabDelimitedText() : GetTabDelimitedText() : GetTabDelimitedText()
                        ' Pads or cuts to exactly 32 characters so appended names line up in
                        ' columns.
                        BYTE0 = Left(BYTE0 & Space(32), 32)
                        PUNCHHISTORY(UBound(PUNCHHISTORY)) = PUNCHHISTORY(UBound(PUNCHHISTORY)) & "  " & BYTE0
                        ' The first matching TAGRAMFILE entry wins and later ones are not checked.
                        GoTo L1
                    End If
                Next
            End If
L1:
            GoTo L0
        Next

        SUBMESSAGE = "Code.SearchDataBase"
        ' Logs the last trapped error once, after the whole scan.
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub FindPunchTime()
        'Any errors caused by missing data is trapped
        If ERRORTRAP Then On Error Resume Next

        Dim Message As String = ""
        ' A zero or non-numeric day skips the adjustment and leaves DaysOver at 0. Days below 388
        ' are used as they stand.
        If Val(PunchDay) Then
            If Val(PunchDay) < 388 Then
                If Message = "" Then Message = PunchDay & "days after start."
            Else
                Dim SECONDSover As Long = DateDiff("s", (CDate("00:00:00")), (CDate(PunchTime)))
                Dim DAYSTARTS As Long = DateDiff("s", (CDate("00:00:00")), (CDate("06:38:57")))

                ' Example: PunchDay 778 and PunchTime 20:00:00 give 72000 + 23937 = 95937 s, so
                ' WHOLEDAYS is 1 and 9537 s remain, written 02:38:57. PunchDay becomes 778 - 777 +
                ' 1 = 2.
                Dim DAYSecond As Long = SECONDSover + DAYSTARTS
                Dim WHOLEDAYS As Long = Math.Floor(DAYSecond / 86400)
                Dim REMAINING As Long = DAYSecond Mod 86400
                Dim HOURS As Long = Math.Floor(REMAINING / 3600)
                REMAINING -= HOURS * 3600
                Dim MINUTES As Long = Math.Floor(REMAINING / 60)
                REMAINING -= MINUTES * 60
                PunchTime = Microsoft.VisualBasic.Right("00" & CStr(HOURS), 2) & ":" & Microsoft.VisualBasic.Right("00" & CStr(MINUTES), 2) & ":" & Microsoft.VisualBasic.Right("00" & CStr(REMAINING), 2)
                ' Str puts a leading space before positive numbers, and Val reads past it later.
                PunchDay = Str(Val(PunchDay) - 777 + WHOLEDAYS)
                If InStr(PunchTime, "-", CompareMethod.Text) Then Replace(PunchDay, "-", "0")
            End If
        End If

        DaysOver = Val(PunchDay)
        AddPunchTimes()
        PunchedTime = CStr(AddedTimes)
        ' Seconds are measured from TAGREFERENCETIME, which may be the file's own ReferenceTime
        ' rather than the global one.
        SecondsFromStart = DateDiff("s", (TAGREFERENCETIME), (AddedTimes))

        If STARTTIMEKNOWN Then
            AddPunchTimes()
            TIMEFROMPUNCH = AddedTimes
            PunchTime = CStr(TIMEFROMPUNCH)
            PunchTime = NZtoAussie(PunchTime)
        End If

        SUBMESSAGE = "Code.FindPunchTime"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub AddPunchTimes()        'LOCAL SUBROUTINE
        If ERRORTRAP Then On Error Resume Next
        ' On an early exit AddedTimes keeps whatever value it already had.
        If InStr(PunchTime, "-") Then Exit Sub      'punch time is out of range
        If IsDate(PunchTime) Then
            TimeValue(PunchTime)
            Dim HOURS As Integer = Microsoft.VisualBasic.DateAndTime.Hour(CDate(PunchTime))
            Dim MINUTES As Integer = Microsoft.VisualBasic.DateAndTime.Minute(CDate(PunchTime))
            Dim SECONDS As Integer = Microsoft.VisualBasic.DateAndTime.Second(CDate(PunchTime))
            ' Only the time-of-day part of PunchTime is used, and days come from DaysOver.
            ' Example: reference 09:00, time 02:38:57 and DaysOver 2 give the reference plus 2
            ' days 2 h 38 min 57 s.
            AddedTimes = DateAdd(DateInterval.Second, 3600 * HOURS + 60 * MINUTES + SECONDS, TAGREFERENCETIME)
            AddedTimes = DateAdd(DateInterval.Day, DaysOver, AddedTimes)
        End If
        SUBMESSAGE = "Code.AddPunchTimes"
        If Err.Number Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Rebuilds TAGDATA from every RawTags folder under PARENTPATH. Each file gives an "@@" header,
    ''' its first line, then its punch lines.
    ''' </summary>
    Public Sub TagDataBase()
        'READS NEW DATA FILES FROM PARENTPATH
        If ERRORTRAP Then On Error Resume Next

        Dir(PARENTPATH & "\", Microsoft.VisualBasic.FileAttribute.Directory)

        '   THIS GETS AN ARRAY OF TAG FILES FROM THE DATABASE
        ReDim TAGDATA(0)
        Dim datacode As String = ""
        Dim P As Integer

        For Each Folder As String In My.Computer.FileSystem.GetDirectories(PARENTPATH)
            'TAG
            Dim fileName As String
            P = InStrRev(Folder, "\")
            fileName = Microsoft.VisualBasic.Right(Folder, Len(Folder) - P)
            ' Only subfolders whose name starts with "RawTags", in any case, are read.
            If UCase$(Left(fileName, 7)) = "RAWTAGS" Then
                Dim rawtags As System.Array
                rawtags = System.IO.Directory.GetFiles(Folder)
                For Each tagName As String In rawtags
                    P = InStrRev(tagName, "\")
                    tagName = Microsoft.VisualBasic.Right(tagName, Len(tagName) - P)
                    ' Any file name containing ".raw" is taken, not only names ending in it.
                    If InStr(1, tagName, ".raw") Then
                        Dim TagNamehold As String = tagName
                        '        read the file and save database tag data
                        READFILENUMBER = FreeFile()
                        datacode = tagName
                        Dim X As Long = InStr(1, tagName, "\RawTags", vbTextCompare)
                        '        It is assumed that raw.tag files are named
                        '        C:\AllBackgroundData\RAW_DATABASE\2017\CLASS\Rawtags\HODL_00000223.raw
                        '        otherwise this code will fail
                        '        THE NOMINAL TAG NAME SHOULD BE
                        '          HODL_00000223.raw
                        '        AND THIS WOULD BE ADDED TO THE LIST AS:
                        '         	C:\AllBackgroundData\RAW_DATABASE\2017\CLASS
                        '             \RAWTAGS\HODL_00000223.raw
                        If X Then datacode = Microsoft.VisualBasic.Right(tagName, Len(tagName) - X - 8)
                        datacode = Microsoft.VisualBasic.Left(datacode, Len(datacode) - 4)
                        ReDim Preserve TAGDATA(UBound(TAGDATA) + 1)
                        ' SearchDataBase strips exactly three characters, "@@" and the tab, to
                        ' recover datacode.
                        TAGDATA(UBound(TAGDATA)) = "@@" & vbTab & datacode
                        '  Micro Fishing Rod 475 reader writes CR LF. No databit.
                        'Micro Fishing Rod 475 reader writes 28 databytes ending CR LF
                        Dim PunchTagData() As String = {""}
                        FileOpen(READFILENUMBER, PARENTPATH & "\" & fileName & "\" & TagNamehold, OpenMode.Input)
                        Do Until EOF(READFILENUMBER)
                            CURRENT_LINE = Microsoft.VisualBasic.LineInput(READFILENUMBER)
                            ReDim Preserve PunchTagData(UBound(PunchTagData) + 1)
                            PunchTagData(UBound(PunchTagData)) = CURRENT_LINE
                        Loop
                        FileClose(READFILENUMBER)
                        If UBound(PunchTagData) > 0 Then
                            '       PunchTagData(0) is reference time
                            '       PunchTagData(1) may be actually reference time
                            '       PunchTagData(2 - n - 1) contain the punch data n = UBOUND
                            '       PunchTagData(n) should be shorter than 18 bytes
                            ReDim Preserve TAGDATA(UBound(TAGDATA) + 1)
                            ' SearchDataBase looks for ReferenceTime= on exactly this line, the
                            ' one right after the header.
                            TAGDATA(UBound(TAGDATA)) = PunchTagData(1)
                            ' The file's last line is never copied, and each punch line is cut to
                            ' 18 characters. A file of one or two lines contributes only its first
                            ' line.
                            For I As Integer = 2 To UBound(PunchTagData) - 1
                                CURRENT_LINE = Microsoft.VisualBasic.Left(PunchTagData(I), 18)
                                ReDim Preserve TAGDATA(UBound(TAGDATA) + 1)
                                TAGDATA(UBound(TAGDATA)) = CURRENT_LINE
                            Next
                        End If
                    End If
                    PUNCHLABEL6TEXT = datacode
                Next
            End If
        Next

        Dir(PARENTPATH & "\", Microsoft.VisualBasic.FileAttribute.Directory)
        PUNCHLABEL6TEXT = ""                            ' done reading punch files
        SUBMESSAGE = "Code.ReadPunches TagDataBase"
        If Err.Number Then ADDtoLOG()
    End Sub

    ' Make sure the only time the begin date is examined is if no change date is used.

    Public Sub DAYLIGHTDATA()       'validates the reference time and daylight saving rules
        If ERRORTRAP Then On Error Resume Next

        Dim EARLIESTPUNCHdate As Date = Nothing
        FINALFINISHTIME = ""
        Dim BEGINLINE As Boolean = False

        Dim TimeshiftHours As Single
        Dim YearIs As Integer
        Dim LocalDate As Date
        Dim BeginDayLight As Date
        Dim DayValue As Integer
        Dim ScanDate As Integer
        Dim DayLightChangeDate As Integer
        Dim PreviousSunday As Date
        Dim DaylightIsAtStart As Boolean

        ReadEventReference()
        If CURRENT_LINE = "" Then Exit Sub
        Dim startdate() As String = {""}
        ' The field helpers below consume CURRENT_LINE, so the reference is kept here and put back
        ' at the end for callers.
        Dim REFERENCE As String = CURRENT_LINE

        Dim TIMENOW As Date = Now
        EARLIESTPUNCH = ""
        Dim FILENUMBERDAYLIGHTDATA As Integer = FreeFile()

        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Punch_log.txt") Then
            FileOpen(FILENUMBERDAYLIGHTDATA, PARENTPATH & "\Punch_log.txt", OpenMode.Input)
            Do Until EOF(FILENUMBERDAYLIGHTDATA)
                CURRENT_LINE = Microsoft.VisualBasic.LineInput(FILENUMBERDAYLIGHTDATA)
                ReDim Preserve startdate(UBound(startdate) + 1)
                startdate(UBound(startdate)) = CURRENT_LINE
            Loop
            FileClose(FILENUMBERDAYLIGHTDATA)

            ' Scans from the newest log line back. The last "NEW" entry with a readable date sets
            ' TIMENOW, otherwise the current clock time stays.
            For I As Integer = UBound(startdate) To 1 Step -1
                CURRENT_LINE = startdate(I)
                StripToTab()        'type
                StripToTab()        'name
                StripToTab()        'wait time

                If UCase(BYTE0) = "NEW" Then        'only select the start entries with a tokenid
                    StripToTab()
                    StripToTab()
                    StripToTab()
                    BYTE0 = Replace(BYTE0, "Now=", "", , , CompareMethod.Text)

                    If IsDate(BYTE0) Then
                        TIMENOW = CDate(BYTE0)
                        EARLIESTPUNCH = BYTE0
                        Exit For
                    End If
                End If
            Next

        End If

        DAYLIGHTHOURSMESSAGE = ""
        If TIMESHIFT = 0 Then DAYLIGHTHOURSMESSAGE = "No change scheduled."
        SUGGESTEDSHIFT = ""     '   this is suggestedshift used for time value
        DAYSAVINGWARNING = False
        YearIs = DatePart(DateInterval.Year, CDate(REFERENCE))           'this is the event year as defined
        ' These dates are day/month/year strings, so CDate needs a day-first culture to read them.
        BeginDayLight = CDate("30/9/" & CStr(YearIs) & " 2:00:00")
        ' Walks back to the last Sunday on or before 30 September.
        For DayValue = 30 To 1 Step -1
            DayLightChangeDate = DatePart(DateInterval.Weekday, BeginDayLight)
            If DayLightChangeDate = vbSunday Then Exit For
            BeginDayLight = DateAdd(DateInterval.Day, -1, BeginDayLight)
        Next
        If ENGLISH = "AUS" Then     'there is a one week leeway for Australian Daylight saving
            ' Moves forward to the first Sunday on or after 1 October.
            BeginDayLight = CDate("1/10/" & CStr(YearIs) & " 2:00:00")
            For DayValue = 1 To 7
                DayLightChangeDate = DatePart(DateInterval.Weekday, BeginDayLight)
                If DayLightChangeDate = vbSunday Then Exit For
                BeginDayLight = DateAdd(DateInterval.Day, 1, BeginDayLight)
            Next
        End If
        ' this is BeginDayLight data for the Year
        DaylightIsAtStart = False                                   'setup error trap
        Dim DayLightChangeDay As Date = BeginDayLight
        Dim PreviousSundayDiff As Long
        ScanDate = YearIs
        PreviousSundayDiff = DateDiff(DateInterval.Minute, DayLightChangeDay, TIMENOW)
        ' Once TIMENOW is past this year's change date, the April date is taken from the following
        ' year.
        If PreviousSundayDiff > 0 Then ScanDate = YearIs + 1       'the next daylight change date
        BeginDayLight = CDate("1/4/" & CStr(ScanDate) & " 3:00:00")      'first sunday with a 3-deep algorithm
        ' Moves forward to the first Sunday on or after 1 April, at 3:00.
        For DayValue = 1 To 7
            DayLightChangeDate = DatePart(DateInterval.Weekday, BeginDayLight)
            If DayLightChangeDate = vbSunday Then Exit For
            BeginDayLight = DateAdd(DateInterval.Day, 1, BeginDayLight)
        Next
        PreviousSunday = BeginDayLight

        PreviousSundayDiff = DateDiff(DateInterval.Minute, PreviousSunday, TIMENOW)
        Dim NowToDayLightDiff As Long = DateDiff(DateInterval.Minute, TIMENOW, DayLightChangeDay)
        ' TIMENOW between the April Sunday and the spring change means a move to summer time lies
        ' ahead.
        If PreviousSundayDiff >= 0 And NowToDayLightDiff >= 0 Then
            DaylightIsAtStart = True
            SUGGESTEDSHIFT = "+ 1 hour (To Summer time)"
            SUGGESTEDDATE = DayLightChangeDay.ToString()
            LocalDate = DayLightChangeDay
        Else
            DaylightIsAtStart = False
            SUGGESTEDSHIFT = "Back 1 hour (To Standard time)"
            SUGGESTEDDATE = PreviousSunday.ToString()
            LocalDate = PreviousSunday
        End If

        If CHANGEDATE = "" Then  'no date entered as parameter, so set in correct time
            If DaylightIsAtStart Then
                ' A reference before the change date clears the suggestion.
                NowToDayLightDiff = DateDiff(DateInterval.Minute, CDate(REFERENCE), DayLightChangeDay)      'if last punch is before daylight then shoudl change
                If NowToDayLightDiff > 0 Then     'if started before this date, then probably time should be changed for last run
                    SUGGESTEDSHIFT = "0"        'to clear vlaue
                    SUGGESTEDDATE = "No date suggested."
                End If
            Else
                Dim intohour As Long = DateDiff(DateInterval.Minute, CDate(REFERENCE), PreviousSunday)
                If intohour > 0 Then     'if started before this date, then probably time should be changed for last run
                    SUGGESTEDSHIFT = "0"        'to clear vlaue
                    SUGGESTEDDATE = "No date suggested."
                End If
            End If
        Else
            '    SUGGESTEDSHIFT is read into TIMESHIFT
            TimeshiftHours = TIMESHIFT / 3600
            If TimeshiftHours = 0 Then
                DAYLIGHTHOURSMESSAGE = "No change scheduled."
            ElseIf TimeshiftHours > 0 Then
                DAYLIGHTHOURSMESSAGE = "+ " & TimeshiftHours.ToString() & " hour to Summer time."
            Else
                DAYLIGHTHOURSMESSAGE = "Back " & Math.Abs(TimeshiftHours).ToString() & " hour to Standard time."
            End If
            '      no message is required as error reported in CheckenglishDates
        End If

        '    FIND LAST FINISH TIME

        Dim LASTFINISH As Long = 0
        Dim LASTFINISHDATE As Date = Nothing
        Dim FILENUMBERDAYLIGHTDATA1 As Integer = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagReader_Options.txt") Then
            FileOpen(FILENUMBERDAYLIGHTDATA1, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
            Do Until EOF(FILENUMBERDAYLIGHTDATA1)
                CURRENT_LINE = Microsoft.VisualBasic.LineInput(FILENUMBERDAYLIGHTDATA1)
                '        YYCoursecourseNumber YY 0  0.000    11/9/2017 11:14:37 PM   CourseID=47
                If Left(CURRENT_LINE, 6) = "Course" Then        'get course status
                    '        Course   EventCourseName      court wait time Course FINISHtime
                    StripToTab()        'type
                    StripToTab()        'name
                    StripToTab()        'wait time
                    StripToTab()        'CourseFINISH date-time
                    BYTE1 = BYTE0       'save the next level
                    ' Only finishes later than TIMENOW can beat the starting value 0, so
                    ' LASTFINISHDATE stays unset when every finish is earlier.
                    Dim fin As Long = DateDiff(DateInterval.Minute, TIMENOW, CDate(BYTE0))      'does this FINISH time occur later than start or all  LASTFINISH
                    If fin > LASTFINISH Then
                        LASTFINISH = fin
                        LASTFINISHDATE = BYTE0
                    End If
                End If
            Loop
            FileClose(FILENUMBERDAYLIGHTDATA1)
            '    BEGINLINE IS IF START LINE SELECTED IS IN SUMMER
            '  3.    Assume summer.  But if a changeover date is known, problem solved.  Skip this to 4 if known.
            '    GET DAYLIGHT DATE IF IT OCCURS BEFORE THE FINISH TIME -- SELECTED IF CHANGE DATE IS KNOWN.
            If CHANGEDATE <> "" Then LocalDate = CDate(CHANGEDATE)

            Dim tempDateonly As Long = DateDiff(DateInterval.Minute, TIMENOW, LocalDate)        'assuming started in winter !!
            Dim tempDateonly1 As Long = DateDiff(DateInterval.Minute, TIMENOW, LASTFINISHDATE)       'assuming started in winter !!

            ' The warning only fires when CHANGEDATE is empty, so LocalDate here is always the
            ' date suggested above.
            If tempDateonly1 > tempDateonly And DAYSAVEDONE = False And CHANGEDATE = "" Then DAYSAVINGWARNING = True

        End If
        If LASTFINISHDATE <> Date.MinValue Then FINALFINISHTIME = LASTFINISHDATE.ToString()
        CURRENT_LINE = REFERENCE
        SUBMESSAGE = "Code.DAYLIGHTDATA"
        If Err.Number Then ADDtoLOG()
    End Sub

End Module                     'Code
