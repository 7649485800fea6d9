Imports System.IO
Imports System.IO.Ports
Imports System.Windows
Imports System.Drawing.Printing

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Public Sub MnuFindTeams_Click()

        ' Errors are trapped only when ERRORTRAP is set; otherwise they go up to the caller.
        If ERRORTRAP = True Then On Error Resume Next

        ' Slot 0 is never filled, so a UBound of 0 means the list is empty; all loops start at 1.
        ReDim PartScored(0)
        ReDim NotScored(0)
        WithNoScore = ""
        WithSomeScore = ""
        ReadSummary2RAM()
        ' ReadSummary2RAM sets NEWFILE when the summary files are missing, so there is nothing to
        ' compare against.
        If NEWFILE = True Then                                                                      'means can't find Summary files
            LastMessage = "Can't find ScoreSummary files. Re-score ALL tags.."
            MESSAGEACTIVE = True
            MsgBox("Can't find ScoreSummary files. Re-score ALL tags..")
            Exit Sub
        End If

        'courses can be completed with the same tags as in the files
        ' search the current Team. get the ScoredTagString from Splits file
        'compare this to the TEAMTAGSTRING
        '(if the teamnames are the same)
        'trap "Default Course" not CalledTAGS
        Dim J As Integer
        Dim courselistcombined As String = ""
        For J = 1 To UBound(CourseInfo)
            CURRENT_LINE = CourseInfo(J)
            Strip1Tab()                                                     'Get Long name in BYTE0
            Strip1Tab()                                                     'Get tabtagstring in BYTE0
            'if there is no "Called" string, it returns BYTE0 EMPTY
            'change this to 0 
            If BYTE0 = "" Then BYTE0 = "0" 'Byte0 can also be a chain course name
            ' Only the first "Default Course" is removed.
            BYTE0 = Replace(BYTE0, "Default Course", "", 1, 1)
            BYTE0 = Trim(BYTE0)
            ' Chain entries are skipped; only CURRENTCOURSE below can put a chain into the list.
            If UCase(Strings.Left(BYTE0, 5)) = "CHAIN" Then Continue For
            courselistcombined = courselistcombined & BYTE0 & ","
        Next J
        'the CURRENTCOURSE also could be its own CHAIN (chain loops etc)
        If CURRENTCOURSE <> "" Then
            BYTE1 = CURRENTCOURSE & ","                      'avoids chain names like CHAIN1 and CHAIN12
            ' The current course is taken out wherever it stood and put first, so it is reported
            ' once and ahead of the others.
            courselistcombined = Replace(courselistcombined, BYTE1, "")
            courselistcombined = BYTE1 & courselistcombined
        End If

        Dim K As Integer
        Dim TAGORTEAM As String
        Dim TAGSOledit As String
        Dim TAGSeditStart As Integer
        Dim findstring As String
        Dim TABTHISFROM As Integer
        Dim REPLACETHIS As String
        Dim EDITRIGHT As String
        Dim SCOREDATLINE As String
        For J = 1 To UBound(TeamTagString)
            TAGORTEAM = TeamTagString(J)
            CURRENT_LINE = TAGORTEAM
            StripToTab()
            LocalTeam = BYTE0                                       'this is the team's number
            ' The rest of the line after the team number is kept for the "unscored from" text of a
            ' partly scored team.
            SCOREDATLINE = CURRENT_LINE
            '>>>>>>>>>>Scan Splits File  ********************************************
            Call HuntScoredTeams()
            'sets string TagsScored()
            'can be "", and contains tags to TAGORTEAM
            'If so set NOT SCORED
            'If no tags found = blank, strip all tags and score line

            For K = 1 To UBound(TagsScored)
                ' Only the first four characters of a scored tag are used as the key to find it in
                ' the team's list.
                findstring = Strings.Left(TagsScored(K), 4)


                TABTHISFROM = InStr(1, TAGORTEAM, vbTab)        'take off the tags
                ' The search starts at the first tab so the team number is never matched as a tag.
                ' CompareMethod.Text makes the match case-insensitive.
                TAGSeditStart = InStr(TABTHISFROM, TAGORTEAM, findstring, CompareMethod.Text)
                If TAGSeditStart <> 0 Then                      'the tag must already be in team's TeamTagString
                    REPLACETHIS = Strings.Left(TAGORTEAM, TAGSeditStart - 1)        'left part (also nulls out the tab) is "REPLACETHIS"
                    ' The arithmetic drops the 4 tag characters. For "7<tab>1234,5678" (length
                    ' 11), "1234" is found at 3, giving "7<tab>" plus ",5678"; the leading comma
                    ' then goes, leaving "7<tab>5678".
                    EDITRIGHT = Right(TAGORTEAM, Len(TAGORTEAM) - TAGSeditStart - 3)      'edit right must delete 4 digits and the comma left behind, this may also be null string
                    If Strings.Left(EDITRIGHT, 1) = "," Then EDITRIGHT = Right(EDITRIGHT, Len(EDITRIGHT) - 1)      'the commas also go
                    If EDITRIGHT = "" Then                                          'its the last (or only) tag, so remove the trailing comma left behind
                        ' For the last tag, "5678" is found at 8, giving "7<tab>1234," plus "";
                        ' this trims the comma so the result is "7<tab>1234".
                        If Right(REPLACETHIS, 1) = "," Then REPLACETHIS = Strings.Left(REPLACETHIS, Len(REPLACETHIS) - 1)
                    End If
                    TAGORTEAM = REPLACETHIS & EDITRIGHT           'Only the final Tag's data is printed in the report...
                End If
            Next
            'end of tags lookup loop
            '*************************support for NOT SCORED/Partially scored*****************
            If TeamTagString(J) = TAGORTEAM Then                                            'no new tags added
                ReDim Preserve NotScored(UBound(NotScored) + 1)
                NotScored(UBound(NotScored)) = TAGORTEAM & vbTab & "not scored."
                TAGSeditStart = InStr(1, TAGORTEAM, "(")                            'TAGSeditStart is start of name
                K = InStr(TAGSeditStart + 1, TAGORTEAM, vbTab)                      'K is end of name
                ' Drops the text from "(" up to the next tab but keeps that tab. Nothing changes
                ' if there is no "(" or no tab after it.
                If TAGSeditStart > 0 And K > TAGSeditStart Then TAGORTEAM = Strings.Left(TAGORTEAM, TAGSeditStart - 1) & Right(TAGORTEAM, Len(TAGORTEAM) - K + 1)     'Removes name leaving 1 tab.
                ' Chr(92) is a backslash, used as the separator between team entries in
                ' WithNoScore.
                WithNoScore = WithNoScore & TAGORTEAM & Chr(92)
            Else                                                                'new tags were identified and added
                ' Once every tag has been cut out, only the tab before the tags remains. Such a
                ' team is fully scored and goes in neither list.
                If Right(TAGORTEAM, 1) <> vbTab Then                               'team did score but maybe not all tags
                    ReDim Preserve PartScored(UBound(PartScored) + 1)
                    PartScored(UBound(PartScored)) = TAGORTEAM & vbTab & "unscored from" & vbTab & SCOREDATLINE
                    TAGSeditStart = InStr(1, TAGORTEAM, "(")                            'TAGSeditStart is start of name
                    K = InStr(TAGSeditStart + 1, TAGORTEAM, vbTab)                      'K is end of name
                    If TAGSeditStart > 0 And K > TAGSeditStart Then TAGORTEAM = Strings.Left(TAGORTEAM, TAGSeditStart - 1) & Right(TAGORTEAM, Len(TAGORTEAM) - K + 1)     'Removes name leaving 1 tab.
                    WithSomeScore = WithSomeScore & TAGORTEAM & Chr(92)
                End If
            End If
        Next J
        'so WithNoScore and WithSomeScore are token-delimited strings. a=team with no score b=team missing tags/points
        If Check5 = False Then
            OpenDisplay()
            DISPLAYOBJECT.CallingForm = Me
            DisplayCalled = True
            Me.Focus()
        End If
        'look for tags in order of course
        'look for complete tags in each team's list
        ReDim DISPLAYLINES(0)
        Do
            TAGSeditStart = InStr(1, courselistcombined, ",")           'courselistcombined is a comma delimited list of tagstrings, in course order plus chainloop strings
            ' Stops when no comma is left. An empty entry (comma at position 1) is skipped and the
            ' courses after it are still reported.
            If TAGSeditStart = 0 Then Exit Do
            If TAGSeditStart = 1 Then courselistcombined = Right(courselistcombined, Len(courselistcombined) - 1) : Continue Do
            TAGSOledit = Strings.Left(courselistcombined, TAGSeditStart - 1)                        'courselistcombined can have null entries
            TAGORTEAM = "(" & TAGSOledit & ")"
            ' Removes the entry just read together with its comma.
            courselistcombined = Right(courselistcombined, Len(courselistcombined) - TAGSeditStart)       'removes 1 comma last cycle
            ' These are cleared for each course, so each heading lists only that course's teams.
            ReDim TeamPartScored(0)                                                          'may collect more than one TEAM in multiday events
            ReDim TeamNotScored(0)

            If UBound(PartScored) > 0 Then                                                     'only use team's string from SCOREDTAGS
                For K = 1 To UBound(PartScored)
                    CURRENT_LINE = PartScored(K)
                    Strip1Tab()
                    ' Wrapping the tag string in parentheses makes the match whole, so one
                    ' course's tags inside another's do not count.
                    If InStr(1, BYTE0, TAGORTEAM, CompareMethod.Text) <> 0 Then
                        CURRENT_LINE = PartScored(K)                                     'so adds TEAMTAGSTRING line to Display only if tags not scored
                        Strip1Tab()
                        TAGSeditStart = InStr(1, BYTE0, "(", CompareMethod.Text)
                        BYTE2 = Strings.Left(BYTE0, TAGSeditStart - 1)               'get teamname string
                        Strip1Tab()                                                         'get Hash name
                        ' The team number is padded or cut to exactly 5 characters, e.g. "12"
                        ' gives "Team 12   " followed by the hash name.
                        BYTE3 = "Team " & Strings.Left(Strings.Left(BYTE2, 6) & "     ", 5) & BYTE0
                        ' Relies on BYTE2 (team number), BYTE3 (prefix) and the remaining
                        ' CURRENT_LINE set just above; the result comes back in TABSPACEDLINE.
                        Call AddNamesToMissing()
                        ReDim Preserve TeamPartScored(UBound(TeamPartScored) + 1)
                        TeamPartScored(UBound(TeamPartScored)) = "    " & TABSPACEDLINE
                    End If
                Next K
            End If
            'now the UNSCORED teamstring, with team number to compare 
            If UBound(NotScored) > 0 Then                                                     'only use team's string from SCOREDTAGS
                For K = 1 To UBound(NotScored)
                    CURRENT_LINE = NotScored(K)
                    Strip1Tab()
                    If InStr(1, BYTE0, TAGORTEAM, CompareMethod.Text) <> 0 Then
                        CURRENT_LINE = NotScored(K)                                     'so adds TEAMTAGSTRING line to Display only if tags not scored
                        Strip1Tab()
                        TAGSeditStart = InStr(1, BYTE0, "(", CompareMethod.Text)
                        BYTE2 = Strings.Left(BYTE0, TAGSeditStart - 1)               'get teamname string
                        Strip1Tab()                                                         'get Hash name
                        BYTE3 = "Team " & Strings.Left(Strings.Left(BYTE2, 6) & "     ", 5) & BYTE0
                        Call AddNamesToMissing()
                        ReDim Preserve TeamNotScored(UBound(TeamNotScored) + 1)
                        TeamNotScored(UBound(TeamNotScored)) = "    " & TABSPACEDLINE
                    End If
                Next K
            End If

            ' A course gets a heading only if at least one team was found for it.
            If UBound(TeamNotScored) > 0 Or UBound(TeamPartScored) > 0 Then
                CURRENT_LINE = ""
                ADD_DISPLAYLINES()
                If UBound(TeamPartScored) > 0 Then
                    CURRENT_LINE = " PARTIALLY SCORED TEAMS from " & EVENTNAME & ": " & TAGSOledit & "..."
                    ADD_DISPLAYLINES()
                    CURRENT_LINE = ""
                    ADD_DISPLAYLINES()

                    For K = 1 To UBound(TeamPartScored)
                        CURRENT_LINE = TeamPartScored(K)
                        ADD_DISPLAYLINES()
                    Next K
                    CURRENT_LINE = ""
                    ADD_DISPLAYLINES()
                End If
                If UBound(TeamNotScored) > 0 Then
                    CURRENT_LINE = " UNSCORED TEAMS from " & EVENTNAME & ": " & TAGSOledit & "..."
                    ADD_DISPLAYLINES()
                    CURRENT_LINE = ""
                    ADD_DISPLAYLINES()

                    For K = 1 To UBound(TeamNotScored)
                        'Display the absent teams...
                        CURRENT_LINE = TeamNotScored(K)
                        ADD_DISPLAYLINES()

                        TABTHISFROM = InStr(1, CURRENT_LINE, "Team", CompareMethod.Text)
                        ' Removes everything up to and including "Team " so the team number and
                        ' name can be read off the line.
                        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - TABTHISFROM - 4)     'remove team
                        GetDelimitedText()                                                      'gets team#
                        GetDelimitedText()                                                      'gets NAME
                        CURRENT_LINE = BYTE0
                        '**************************** Look for deliberate DNS etc options ***********************************************
                        Do
                            Dim ABORTIT As Boolean = False
                            ' Each comma-separated item is tried in turn. The rest of the list is
                            ' kept in LEFTOVER so it can be restored when an item has no match.
                            StripToComma()                                                      'after the first, have to put it back onto current_line
                            Dim LEFTOVER As String = CURRENT_LINE
                            If BYTE0 = "" Then Exit Do
                            BYTE2 = BYTE0
                            'Now, get tagramfile data for this team. Look for the options ABSENT, DNS, WITHDRAWN, NOSHOW in team's last score... 
                            For I = 4 To UBound(TAGRAMFILE) - 1
                                CURRENT_LINE = TAGRAMFILE(I)
                                If Strings.Left(CURRENT_LINE, 4) = BYTE2 Then
                                    TABPOS = 4
                                    TABCOUNT()
                                    If CURRENT_LINE <> "" Then                          'found a line. Must strip from first tab.
                                        ' The full row is saved before stripping, because the
                                        ' display line at 270 needs it whole.
                                        LEFTOVER = CURRENT_LINE
                                        StripToTab()
                                        StripToTab()
                                        CURRENT_LINE = Replace(CURRENT_LINE, " ", "", , , CompareMethod.Text)              'remove all spaces, since Disqualified may be typed with space
                                        CURRENT_LINE = UCase(CURRENT_LINE)
                                        'CHECK next if is there an "Absent" string in the last score. Should online tags make sense anyway)
                                        TABTHISFROM = InStr(1, CURRENT_LINE, "ABSENT", CompareMethod.Text)
                                        ' Spaces are gone and the text is upper case. ABSENT and
                                        ' DNS count only with at most one extra character, so
                                        ' "DNS." aborts but "DNSLATE" does not. WITHDRAWN and
                                        ' NOSHOW must stand alone.
                                        If TABTHISFROM > 0 And Len(CURRENT_LINE) < 8 Then ABORTIT = True
                                        TABTHISFROM = InStr(1, CURRENT_LINE, "DNS", CompareMethod.Text)
                                        If TABTHISFROM > 0 And Len(CURRENT_LINE) < 5 Then ABORTIT = True
                                        TABTHISFROM = InStr(1, CURRENT_LINE, "WITHDRAWN", CompareMethod.Text)
                                        If TABTHISFROM > 0 And Len(CURRENT_LINE) < 10 Then ABORTIT = True
                                        TABTHISFROM = InStr(1, CURRENT_LINE, "NOSHOW", CompareMethod.Text)
                                        If TABTHISFROM > 0 And Len(CURRENT_LINE) < 7 Then ABORTIT = True
                                        If ABORTIT = True Then
                                            ' Only one row can match before Exit Do, so the last
                                            ' display line is the team line added just above.
                                            ' Dropping it leaves absent, DNS, withdrawn and
                                            ' no-show teams out of the report.
                                            ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) - 1)
                                            Exit Do
                                        End If
                                        CURRENT_LINE = LEFTOVER                         'so get the missing team's tag
                                        ADD_DISPLAYLINES()
                                        CURRENT_LINE = ""
                                        ADD_DISPLAYLINES()
                                        Exit Do
                                    End If
                                End If
                            Next I
                            ' No row matched this item, so the remaining list goes back into
                            ' CURRENT_LINE for the next pass.
                            CURRENT_LINE = LEFTOVER
                        Loop                                                                    'go look for more missing tags in this team
                    Next K
                    CURRENT_LINE = ""
                    ADD_DISPLAYLINES()
                End If
                ' Marks the end of each reported course.
                CURRENT_LINE = ">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>"
                ADD_DISPLAYLINES()
            End If
        Loop                                                                            'end of courselistcombined lookup
        ' need at least something in displaylines - print no unscored teams
        If UBound(DISPLAYLINES) = 0 Then
            CURRENT_LINE = " There are no unscored teams."
            ADD_DISPLAYLINES()
        End If
        DisplayCalled = True
        SHOWDISPLAY()
' Reached by falling through; it logs any error that Resume Next let pass.
errorexit:
        SUBMESSAGE = "ReadTags.MnuFindTeams_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Builds one report line for the team in BYTE2 from TAGRAMFILE, with BYTE3 as the prefix. It
    ''' leaves the result in TABSPACEDLINE and CURRENT_LINE.
    ''' </summary>
    Private Sub AddNamesToMissing()
        If ERRORTRAP = True Then On Error Resume Next
        Dim NOT_SCORED As Boolean = False
        Dim teamnotscoredline As String
        Dim TABTAGREAD As Integer
        Dim BYTE30 As String
        Dim BYTE31 As String
        Dim BYTE32 As String
        Dim TEAMNAME As String
        Dim TeamNum As String
        teamnotscoredline = CURRENT_LINE
        ' Only PartScored rows carry "unscored from"; NotScored rows end in "not scored.", so this
        ' check tells the two apart.
        If InStr(CURRENT_LINE, "from", CompareMethod.Text) <> 0 Then NOT_SCORED = True
        BYTE32 = ""
        For TABTAGREAD = 4 To UBound(TAGRAMFILE)
            BYTE31 = TAGRAMFILE(TABTAGREAD)
            CURRENT_LINE = BYTE31
            GetTabDelimitedText()
            BYTE30 = BYTE0
            GetTabDelimitedText()
            TeamNum = BYTE0

            If BYTE2 = TeamNum Then                                         'BYTE3 is "Team " & Left(BYTE2, 5) & BYTE0
                GetTabDelimitedText()                                                           'name
                TEAMNAME = BYTE0
                GetTabDelimitedText()
                If NOT_SCORED = True Then
                    BYTE32 = BYTE3 & " unscored." & StripTrailingTabs(CURRENT_LINE) & " (" & TEAMNAME & ")"
                Else
                    BYTE32 = BYTE3 & StripTrailingTabs(CURRENT_LINE) & " (" & TEAMNAME & ")"
                End If
                Exit For
            ElseIf Strings.Left(BYTE0, 4) = "END:" Then
                Exit For
            End If
        Next
        If BYTE32 <> "" Then                                                            'give the missing tag's tabbed string
            LINEWITHTABS = BYTE32
        Else
            ' If the team has no row in TAGRAMFILE, the caller's own text is used after the
            ' prefix.
            LINEWITHTABS = BYTE3 & teamnotscoredline
        End If
        Space_the_Tabs()                                                                'gives TABSPACEDLINE
        CURRENT_LINE = TABSPACEDLINE
ErrorExit:
        SUBMESSAGE = "ReadTags.AddNamesToMissing"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuHelp_ClickHandler() Handles MnuHelp.Click
        MnuHelp_Click()
    End Sub

    Private Sub MnuHelp_Click()
        If ERRORTRAP = True Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "TAG READING PROBLEMS." & vbCrLf &
                       "Earlier Readers with USB-Serial cables were somewhat sensitive to very high temperatures. " & vbCrLf &
                       "If the weather is very hot, and you have trouble, try cooling the reader in a fridge for a while." & vbCrLf & vbCrLf &
                       "TESTING YOUR PRINTED OUTPUT." & vbCrLf &
                       "If you want to experiment with printouts but without using a Printer, click Dummy Printer ON. Printed output will appear in a file DEBUGPrint.txt,under your parent RogaineSCORE Directory." & vbCrLf &
                       "Note that you must have checked the PRINT TAGS box for Tags, and/or the - to PRINTER box for Results." & vbCrLf & vbCrLf &
                       "Even though you have chosen to Print, nothing will be sent to your Printer. " & vbCrLf & vbCrLf &
                       "The DEBUGPrint.txt file shows ONLY the last printout, not an accumulated one." & vbCrLf & vbCrLf &
                       "A flashing red label saying Debug... Print to File will show." & vbCrLf &
                       "Clicking this label cancels the Debug Print process and returns to normal printing." & vbCrLf, MsgBoxStyle.Information, "DEBUG INFORMATION.")
ErrorExit:
        SUBMESSAGE = "ReadTags.MnuHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuHelpMaster_ClickHandler() Handles MnuHelpMaster.Click
        MnuHelpMaster_Click()
    End Sub

    Private Sub MnuHelpMaster_Click()
        ' Any help window already open is closed first, so only one is showing.
        For Each w As Window In System.Windows.Application.Current.Windows
            If w.Name = "WPFHelpMaster" Then w.Close()
        Next
        Dim TopHelp As New HelpMaster With {.HelpCallingName = "ReadTags", .HelpCallingForm = Me}
        TopHelp.Show()
    End Sub

    Private Sub MnuInsertBrief_ClickHandler() Handles MnuInsertBrief.Click
        MnuInsertBrief_Click()
    End Sub

    Private Sub MnuInsertBrief_Click()
        If ERRORTRAP = True Then On Error Resume Next
        ' Check5 stays true only until the next score, when it is reset to false.
        Label13.Visibility = Visibility.Visible             'purpose is to insert a temp Check5 = true for the display.
        Vscroll1.Visibility = Visibility.Visible            'resets Chee5 to false on the next score.
        Check5 = True
        Dim FromLine As Integer = LastBriefLine - 3
        If ComboON = True Then If ComboCount > 1 Then FromLine = FromLine + 3
        Label13.Text = "Click to BRIEF from line " & FromLine          'does next for each display line
ErrorExit:
        SUBMESSAGE = "ReadTags.MnuInsertBrief_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuLastMessage_ClickHandler() Handles MnuLastMessage.Click
        MnuLastMessage_Click()
    End Sub

    Private Sub MnuLastMessage_Click()
        MESSAGEACTIVE = True
        Reply = MsgBox(LastMessage, MsgBoxStyle.OkOnly, "Last MESSAGEBOX message.")
    End Sub

    Private Sub MnuLastSplash_ClickHandler() Handles MnuLastSplash.Click
        MnuLastSplash_Click()
    End Sub

    Private Sub MnuLastSplash_Click()
        MESSAGEACTIVE = True
        Reply = MsgBox(LASTSPLASHMESSAGE, MsgBoxStyle.OkOnly, "Last FLASHED message.")
    End Sub

    Private Sub MnuManualHelp_ClickHandler() Handles MnuManualHelp.Click
        MnuManualHelp_Click()
    End Sub

    Private Sub MnuManualHelp_Click()
        If ERRORTRAP = True Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "If all else fails, you can adjust scores with a Manual alteration." & vbCrLf & vbCrLf &
        "This adds to the gross points scored, so any penaly points still appear." & vbCrLf & vbCrLf &
        "Enter the points you want to add in the Nil box. A Minus sign subtracts." & vbCrLf &
        "Don't forget to SAVE." & vbCrLf & vbCrLf &
        "You can also enter text - Withdrawn for a team which is assisted off the course, or Ignore if you wish to remove a tag from the team's scored results." & vbCrLf &
        "Don't forget to SAVE." & vbCrLf & vbCrLf, MsgBoxStyle.Information,
        "ABSOLUTE CONTROL OF FINAL SCORE.")
ErrorExit:
        SUBMESSAGE = "ReadTags.MnuManualHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    '***************** Unstick a Port
    Private Sub MnuPortUnstick_ClickHandler() Handles MnuPortUnstick.Click
        MnuPortUnstick_Click()
    End Sub

    Private Sub MnuPortUnstick_Click()
        RESTARTFORM = "ReadTags"
        STATECOUNTER = 0
        ROGAINE_ID.Label1_Click()
    End Sub

    ''' <summary>
    ''' This is the way back after the port reset; it restarts Timer2 only, so selections are not
    ''' changed.
    ''' </summary>
    Public Sub ReturnFromUnstick()                          'RESTARTFORM is read tags... don't Select/Unselect
        Timer2.Start()
    End Sub

    Private Sub MnuPunchHelp_ClickHandler() Handles MnuPunchHelp.Click
        MnuPunchHelp_Click()
    End Sub

    Private Sub MnuPunchHelp_Click()
        If ERRORTRAP = True Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "If you want to award a Punch to a team, use the PUNCH Failure Button." & vbCrLf & vbCrLf &
        "Enter the Punch number and Team number in the appropriate boxes and click OK." & vbCrLf & vbCrLf &
        "Don't forget to SAVE." & vbCrLf, MsgBoxStyle.Information,
        "ADDING missed Punches.")
ErrorExit:
        SUBMESSAGE = "ReadTags.MnuPunchHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuRescoring_ClickHandler() Handles MnuRescoring.Click
        MnuRescoring_Click()
    End Sub

    Private Sub MnuRescoring_Click()
        If ERRORTRAP = True Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "Double-click the Tag you want to examine. Its scoring will show in the Display Window." & vbCrLf & vbCrLf &
        "As you make changes, the altered score will show immediately in the Display Window." & vbCrLf &
        "You can experiment with different scoring options." & vbCrLf &
        "The changes are not recorded until you click the SAVE button." & vbCrLf & vbCrLf &
        "If the SAVE button does not show, click in the Nil box." & vbCrLf & vbCrLf &
        "After clicking the SAVE button, it changes to PRINT." & vbCrLf &
        "Click this if you want a printout of the Team score." & vbCrLf & vbCrLf & vbCrLf &
        "If there is more than one Tag for a team you may need to re-score and SAVE them all, and PRINT after the last SAVE." & vbCrLf, MsgBoxStyle.Information,
        "RE-SCORING INFORMATION.")
ErrorExit:
        SUBMESSAGE = "ReadTags.MnuRescoring_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuRestoreDefaults_ClickHandler() Handles MnuRestoreDefaults.Click
        MnuRestoreDefaults_Click()
    End Sub

    Private Sub MnuRestoreDefaults_Click()
        If ERRORTRAP = True Then On Error Resume Next
        DISPLAYCHOICE = "SCORED FILE" : MnuTeamPrintout.IsChecked = True : Check1.IsChecked = True :
        PrintChecked = False : DisplayChecked = False : Check5 = True : CheckFiveValue = "1" : DISPLAYOBJECT.CallingForm = Me
        ' CallingForm is set before CloseDisplay is called.
        CloseDisplay()

        ' These print settings are held as strings, with mixed case as written.
        PRINT_DISPLAY_all = "True" : PRINT_DISPLAY_Sect = "false" : PRINT_InclGr = "true" :
            PRINT_InclFin = "true" : PRINT_InclName = "true" : PRINT_OptRank = "False" :
            PRINT_OptHide = "True" : PRINT_2_PRINT = "1"
        KillPrint.Foreground = New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.White)
        KillPrint.Visibility = Visibility.Hidden : PRINTDEBUG = False       'restores button appearance
        ' Timer7 drives the flicker of the debug label, so stopping it leaves the label hidden and
        ' white.
        Timer7.Stop()
        MnuDummyPrint.IsChecked = False : MnuAllBrief.IsChecked = False
        DISPLAYCHOICE = "SCORED FILE" : MnuTeamPrintout.IsChecked = True : Check1.IsChecked = True :
         CheckFiveValue = "1" : Check5 = True
        MnuErase.IsChecked = False
        ' Empties the printer list and resets the index to 0.
        ReDim PRINTERLIST(0) : PRINTERINDEX = 0

ErrorExit:
        SUBMESSAGE = "ReadTags.MnuRestoreDefaults_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuScoredHelp_ClickHandler() Handles MnuScoredHelp.Click
        MnuScoredHelp_Click()
    End Sub

End Class
