' Rebuilds the tab-separated description line for the selected course from the event setup
' window's controls. For course names starting with TOTAL or CHAIN, it also merges in the names,
' starts and finishes of the component courses listed in List2. ReadDisplay2Current calls
' CourseTimes first to get the selected course's own start and finish, then parses stored lines
' through the shared CURRENT_LINE and BYTE fields. CourseTimes saves and restores CURRENT_LINE and
' BYTE0. The finished line is left in CURRENT_LINE and written back into CourseInfo only when the
' change checks at the end pass.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class EventSetup
    Inherits Window

    Private Sub ReadDisplay2Current()
        Dim STD_TAG, [OPTIONAL], COURSELINE, FINISHWARN, STARTWARN As String
        Dim index, LOOPER, POINTER1, POINTER2, ENDED As Integer
        Dim BLANKWARNI As Boolean
        Dim DESCRIPTIO, SHORTWARNI As Object
        Dim DIFFSECONDS As Long
        Dim DURATION As Double

        ' With ERRORTRAP set, a failing step, such as CDate on a non-date string, is skipped
        ' instead of stopping the method; the error is logged only at the end, and the Exit Sub
        ' paths below skip that log.
        If ERRORTRAP Then On Error Resume Next

        ' An invalid start or finish label is replaced with WINDOWPICKER's text so the CDate calls
        ' below have a date to convert; a valid entry is left as it is.
        If Not IsDate(Label16.Content) Then
            Label16.Content = CStr(WINDOWPICKER) ' So Do not trash good entry...
        End If
        If Not IsDate(Label17.Content) Then
            Label17.Content = CStr(WINDOWPICKER) ' So Do not trash good entry...
            ' Frame2Color runs only after the finish label was repaired and both labels now hold
            ' dates.
            If IsDate(Label17.Content) And IsDate(Label16.Content) Then
                Frame2Color() ' Re-Color text
            End If
        End If

        ' These Object variables hold the start and finish dates, which feed both the duration and
        ' the third and fourth fields of the course line.
        DESCRIPTIO = CDate(Label16.Content) ' EVENT_STARTDATE_LOCAL
        SHORTWARNI = CDate(Label17.Content) ' EVENT_FINISHDATE_LOCAL

        ' TRIM and set TIMEINTEXT (trimmed)
        TIMEINTEXT = Trim(Label6.Text)

        ' TimeLimit is taken from Check3 here, so this duration recalculation follows the current
        ' state.
        TimeLimit = "False"
        If Check3.IsChecked Then TimeLimit = "True"
        ' With no time limit ticked, the duration comes from the dates: start 09:00 and finish
        ' 11:30 on one day give 9000 seconds, which Seconds2DuratonText turns into TIMEINTEXT for
        ' Label6.
        If TimeLimit = "False" Then
            DURATION = DateDiff(DateInterval.Second, CDate(DESCRIPTIO), CDate(SHORTWARNI))
            DURATIONSECONDS = DURATION
            Seconds2DuratonText() ' TIMEINTEXT now holds the text of the duration
            If Not Check3.IsChecked Then
                Label6.Text = TIMEINTEXT ' Change only if Manually Selected i.e. Not Automatic
            End If
        End If

        COURSELINE = ""
        ' COURSELINE stays empty when List3 has no selection or CourseIndex is past the end of
        ' CourseInfo; an empty value leaves BYTE3 and BYTE4 unseeded and blocks the write-back
        ' below.
        If List3.SelectedItem IsNot Nothing And CourseIndex <= UBound(CourseInfo) Then
            COURSELINE = CourseInfo(CourseIndex)
            CourseTimes(COURSELINE)
        End If

        STD_TAG = "Fastest Tag"
        [OPTIONAL] = ""

        BLANKWARNI = Option6.IsChecked

        FINISHWARN = ""
        STARTWARN = ""

        ' Option3 switches the tag from fastest to slowest; the tag is always the tenth field of
        ' the course line.
        If Option3.IsChecked = True Then STD_TAG = "Slowest Tag"

        ' The case-insensitive test on the first five characters means a name like 'Chain 1' gets
        ' component processing and extra trailing fields, while 'Main' does not.
        If UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Or UCase(Strings.Left(Text4.Text, 5)) = "CHAIN" Then

            If List2.Items.Count > 0 Then
                BYTE3 = ""
                BYTE4 = ""
                If COURSELINE <> "" Then
                    ' The selected course's own start and finish from CourseTimes are the initial
                    ' values that component courses are compared against.
                    BYTE3 = CourseLineStart.ToString ' Should be Course Details Page START and close enough...
                    BYTE4 = CourseLineFinish.ToString
                End If
                POINTER1 = 0
                POINTER2 = 0
                ' POINTER1 is the number of List2 entries and POINTER2 counts matched component
                ' lines, so finish differences are reported only on the match that makes the
                ' counts equal.
                POINTER1 = List2.Items.Count
                BYTE7 = ""
                For LOOPER = 0 To List2.Items.Count - 1
                    BYTE5 = "" 'Finisher
                    BYTE2 = List2.Items(LOOPER).ToString
                    ' A backslash marks a path entry: the first one seeds TotalPath from
                    ' List2Shadow, offset by one from the list index. BYTE5 keeps the text after
                    ' the last '- \' minus the dash and space, so 'A - \B' gives ENDED=3 and
                    ' BYTE5='\B'. BYTE2 is cleared so the path is not added as a name.
                    If InStr(BYTE2, "\", CompareMethod.Text) Then
                        If TotalPath = "" Then
                            TotalPath = List2Shadow(LOOPER + 1)
                        End If
                        ENDED = InStrRev(BYTE2, "- \", , CompareMethod.Text)
                        BYTE5 = Right(BYTE2, Len(BYTE2) - ENDED - 1) ' This leaves the FINISHER in BYTE5
                        BYTE2 = ""
                    End If

                    ' Every stored course line from index 1 is scanned, so a name stored more than
                    ' once is compared more than once.
                    For index = 1 To UBound(CourseInfo)
                        CURRENT_LINE = CourseInfo(index)
                        Strip1Tab()
                        Strip1Tab()
                        If BYTE0 = BYTE2 Then                   ' We found the course in Current_line
                            POINTER2 = POINTER2 + 1
                            Strip1Tab()
                            If BYTE3 = "" Then          'Does not yet exist
                                BYTE3 = BYTE0     'Take it
                            ElseIf DateDiff("s", CDate(BYTE0), CDate(BYTE3)) > 0 Then
                                DIFFSECONDS = DateDiff("s", CDate(BYTE0), CDate(BYTE3))
                                STARTWARN = STARTWARN & BYTE2 & " has earlier start than " & Text4.Text & vbCrLf
                                BYTE3 = BYTE0
                            End If
                            Strip1Tab()
                            If BYTE4 = "" Then          'Does not yet exist
                                BYTE4 = BYTE0 'Take it
                            Else
                                ' The difference is kept finish minus component finish: negative
                                ' means the component finishes later, positive earlier. Either
                                ' case adds a warning and replaces BYTE4.
                                DIFFSECONDS = DateDiff("s", CDate(BYTE0), CDate(BYTE4))
                                If DIFFSECONDS <> 0 And POINTER2 = POINTER1 Then
                                    If DIFFSECONDS < 0 Then
                                        FINISHWARN = FINISHWARN & BYTE2 & " has later finish than " & Text4.Text & " at " & BYTE0 & vbCrLf
                                    Else
                                        FINISHWARN = FINISHWARN & BYTE2 & " has earlier finish than " & Text4.Text & " at " & BYTE0 & vbCrLf
                                    End If
                                    BYTE4 = BYTE0
                                End If
                            End If
                        End If
                    Next

                    ' Non-path entries build [OPTIONAL] as tab-led names, e.g. entries A and B
                    ' give tab A tab B.
                    If BYTE2 <> "" Then
                        [OPTIONAL] = [OPTIONAL] & vbTab & BYTE2
                    End If
                    ' For a path entry, BYTE5 is searched for in the selected course's line; when
                    ' found, the field that starts after the preceding tab is taken with
                    ' StripToTab and added to BYTE7 with a trailing tab.
                    If BYTE5 <> "" Then
                        If CourseIndex > UBound(CourseInfo) Then
                            BYTE6 = ""
                        Else
                            BYTE6 = CourseInfo(CourseIndex)
                        End If
                        ENDED = InStr(BYTE6, BYTE5, CompareMethod.Text)
                        If ENDED Then                           ' We found it
                            ENDED = InStrRev(BYTE6, vbTab, ENDED)
                            CURRENT_LINE = Right(BYTE6, Len(BYTE6) - ENDED)
                            StripToTab() ' Just want the Date and Hour
                            BYTE7 = BYTE7 & BYTE0 & vbTab
                        Else
                            ' When BYTE5 is not in the line, BYTE7 loses its trailing tab, that
                            ' text is removed from TotalPath, and the remaining TotalPath is added
                            ' instead.
                            If Right(BYTE7, 1) = vbTab Then
                                BYTE7 = Strings.Left(BYTE7, Len(BYTE7) - 1)
                            End If
                            TotalPath = Replace(TotalPath, BYTE7, "", , , CompareMethod.Text)
                            BYTE7 = BYTE7 & TotalPath & vbTab
                        End If
                    End If
                Next LOOPER
            End If

            ' The printing routine uses =True as indicator
            If [OPTIONAL] <> "" Then
                ' A TOTAL name always gets =True; a CHAIN name gets =False when Option6 is ticked
                ' and =True otherwise.
                If BLANKWARNI Or UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Then
                    If UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Then
                        [OPTIONAL] = [OPTIONAL] & vbTab & "=True"
                        ' BYTE7 is added after the flag with one leading and one trailing tab
                        ' trimmed; without it, TotalPath is used if set.
                        If BYTE7 <> "" Then
                            If Right(BYTE7, 1) = vbTab Then
                                BYTE7 = Strings.Left(BYTE7, Len(BYTE7) - 1)
                            End If
                            If Strings.Left(BYTE7, 1) = vbTab Then
                                BYTE7 = Right(BYTE7, Len(BYTE7) - 1)
                            End If
                            [OPTIONAL] = [OPTIONAL] & vbTab & BYTE7
                        Else
                            If TotalPath <> "" Then
                                [OPTIONAL] = [OPTIONAL] & vbTab & TotalPath
                            End If
                        End If
                    ElseIf UCase(Strings.Left(Text4.Text, 5)) = "CHAIN" Then
                        [OPTIONAL] = [OPTIONAL] & vbTab & "=False"
                    End If
                Else
                    If UCase(Strings.Left(Text4.Text, 5)) = "CHAIN" Then
                        [OPTIONAL] = [OPTIONAL] & vbTab & "=True"
                    Else
                        [OPTIONAL] = [OPTIONAL] & vbTab & "=False"
                    End If
                End If
                ' CombineNames is added last, and only for TOTAL courses with Check5 ticked.
                If Check5.IsChecked = True And UCase(Strings.Left(Text4.Text, 5)) = "TOTAL" Then
                    [OPTIONAL] = [OPTIONAL] & vbTab & "CombineNames"
                End If
            End If
            ' Field order is Course #, name, start, finish, Text2, Text7, TimeLimit, duration
            ' text, Text1, tag, then the optional fields; CourseTimes reads start and finish back
            ' from this layout.
            CURRENT_LINE = "Course #" & vbTab & Text4.Text & vbTab & NZtoAussie(DESCRIPTIO) & vbTab & NZtoAussie(SHORTWARNI) & vbTab & Text2.Text & vbTab & Text7.Text & vbTab & TimeLimit & vbTab & Trim(Label6.Text) & vbTab & Text1.Text & vbTab & STD_TAG & [OPTIONAL]
            ' Leaving when CourseIndex is outside CourseInfo or CourseInfoOld keeps CURRENT_LINE
            ' built, but skips the write-back, the Command6 update and the error log.
            If CourseIndex > UBound(CourseInfo) Then Exit Sub
            BYTE2 = CourseInfo(CourseIndex)

            If CourseIndex > UBound(CourseInfoOld) Then Exit Sub
            BYTE1 = CourseInfoOld(CourseIndex)

            ' The line is stored only if it differs from the loaded line, a loaded line exists,
            ' the current and old copies differ, and List3's selection differs from LastListIndex;
            ' the box shows the collected finish warnings before CourseInfo is overwritten and
            ' redisplayed.
            If CURRENT_LINE <> COURSELINE And COURSELINE <> "" And BYTE1 <> BYTE2 And List3.SelectedIndex <> LastListIndex Then ' if just swapped courses, do not ask OK Question

                MESSAGEACTIVE = True
                Reply = MsgBox(FINISHWARN & Text4.Text & " will be updated. You should SAVE " & Text4.Text & vbCrLf & "  ", vbInformation, "WARNING - ")
                CourseInfo(CourseIndex) = CURRENT_LINE
                Call ShowCourseInfo()

            ElseIf CURRENT_LINE <> COURSELINE And COURSELINE <> "" And BYTE1 <> BYTE2 Then ' We are doing a COURSE SWAP

                ' When the same checks pass but the selection equals LastListIndex, nothing is
                ' stored and Command6 is shown instead.
                Command6.Visibility = System.Windows.Visibility.Visible

            Else

                Command6.Visibility = System.Windows.Visibility.Hidden ' NOT VISIBLE IF NO Change Made....

            End If
        Else
            ' Other names get the same ten fields without optional ones, and neither CourseInfo
            ' nor Command6 is changed.
            CURRENT_LINE = "Course #" & vbTab & Text4.Text & vbTab & NZtoAussie(DESCRIPTIO) & vbTab & NZtoAussie(SHORTWARNI) & vbTab & Text2.Text & vbTab & Text7.Text & vbTab & TimeLimit & vbTab & Trim(Label6.Text) & vbTab & Text1.Text & vbTab & STD_TAG
        End If

        SUBMESSAGE = "EventSetup.ReadDisplay2Current"
        If Err.Number Then Call ADDtoLOG()

    End Sub ' 1-3-16
    ''' <summary>
    ''' Reads the third and fourth StripToTab fields of a course line into CourseLineStart and
    ''' CourseLineFinish through MyDate; CURRENT_LINE and BYTE0 are saved and restored so the
    ''' caller's values in these shared fields survive the call.
    ''' </summary>
    Private Sub CourseTimes(textIn As String)
        Dim PRESERVE0, PRESERVE_LINE As String

        If ERRORTRAP Then On Error Resume Next

        PRESERVE_LINE = CURRENT_LINE
        PRESERVE0 = BYTE0
        CURRENT_LINE = textIn
        Call StripToTab()
        Call StripToTab()
        Call StripToTab()
        CourseLineStart = MyDate(BYTE0)
        Call StripToTab()
        CourseLineFinish = MyDate(BYTE0)
        CURRENT_LINE = PRESERVE_LINE
        BYTE0 = PRESERVE0

        SUBMESSAGE = "EventSetup.CourseTimes"
        If Err.Number Then Call ADDtoLOG()

    End Sub


End Class
