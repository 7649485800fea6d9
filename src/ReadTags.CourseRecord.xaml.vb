' Configures the ReadTags window for the course of the tag being read: it finds that course's
' record in CourseInfo and loads its start and finish times, penalties, duration limit and scoring
' mode into shared variables and on-screen controls. Each record is parsed through the shared
' CURRENT_LINE and BYTE0 variables by calls such as Strip1Tab, so the order of those calls fixes
' which field is read. When a course name is missing from the setup, the user picks a substitute,
' and the tag source lines are rewritten and reloaded. Names starting with "CHAIN" go through
' GetComboData, which collects the chained courses and their time windows and picks one; it relies
' on SetCourse2Record clearing ComboCourses and ComboExclusive first.
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Media
Imports Microsoft.Win32
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Documents
Partial Public Class ReadTags
    Inherits System.Windows.Window

    Public Sub SetCourse2Record()
        ' When ERRORTRAP is set, errors are skipped rather than thrown, and any error still
        ' pending at the end is logged through ADDtoLOG.
        If ERRORTRAP Then On Error Resume Next
        ' Static, so the user's answer persists across calls: 1 means substitute for all tags of
        ' the course, 2 means substitute for one tag, and 0 means ask again.
        Static SkipCheck As Integer = 0
        Dim message As String
        Dim jj As Boolean
        Dim NoMatch As Boolean
        Dim ThisDate As Date
        Dim COURSETEXT As String
        If ThisCourse Is Nothing Then Exit Sub
        ' The Setter pseudo-course gets a window from 100 days before to 100 days after now, with
        ' no limit applied, and skips the record lookup entirely.
        If UCase(ThisCourse) = "SETTER" Then
            CURRENTCOURSE = "Setter"
            CourseStartTime = DateAdd(DateInterval.Day, -100, Now)
            CourseFinishTime = DateAdd(DateInterval.Day, +100, Now)
            DTPicker2 = Now
            DTPicker2text.Text = DTPicker2.ToString
            ApplyLimit = False
            Exit Sub
        End If
        ' Defaults assume no match: course "0" at index 1 with pink and red frames. The red
        ' Frame11 is tested again near the end to decide whether to warn.
        DisqualMinutes = "30"
        CURRENTCOURSE = "0"
        CourseIndex = 1
        Frame3.Background = New SolidColorBrush(Color.FromRgb(255, 192, 224))
        Frame11.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
        OverlapActive = False
        TagOverlapMessage = ""
        WithDrawn = False
        LastTagEndLine = 0
        ' Index 0 is a placeholder, so GetComboData appends chained course names starting at index
        ' 1.
        ReDim ComboCourses(0)
        ComboExclusive = True
        If UCase(Strings.Left(ThisCourse, 5)) = "CHAIN" Then
            'if chainX then not found in Coursesetup then it is tagging a combo subset task. Need to find the parent course name and read the data
            GetComboData()
        Else
            ComboON = False
            ' After two Strip1Tab calls BYTE0 is compared against ThisCourse as the course name.
            ' There is no Exit For, so if the name occurs more than once, the last matching record
            ' sets CourseIndex.
            For I = 1 To UBound(CourseInfo)
                CURRENT_LINE = CourseInfo(I)
                Strip1Tab()
                Strip1Tab()
                If ThisCourse = BYTE0 Then
                    CURRENTCOURSE = ThisCourse
                    ' A match on an empty name is treated as course "0".
                    If CURRENTCOURSE = "" Then
                        CURRENTCOURSE = "0"
                        ThisCourse = "0"
                    End If
                    CourseIndex = I
                    Frame3.Background = New SolidColorBrush(Color.FromRgb(192, 192, 192))
                    Frame11.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
                End If
            Next
            ' Reached only when no record matched; message collects the known course names for the
            ' prompt, e.g. "Course 0, A, B, ".
            If CURRENTCOURSE <> ThisCourse And Not ThisCourse Is Nothing Then
                NoMatch = False
                message = "Course 0, "
                For ii = 1 To UBound(CoursesList)
                    message = message & CoursesList(ii) & ", "
                Next
                ' A pointer already chosen in the Substitute window is applied through
                ' CourseSubstitute without asking again, unless the user asked to substitute for
                ' all tags.
                If CURRENTCOURSE = "0" And SUBSTITUTELISTPOINTER <> Nothing And SkipCheck <> 1 Then
                    CURRENTCOURSE = CourseSubstitute(SUBSTITUTELISTPOINTER)
                Else
                    If Check2.IsChecked Then
                        Check2_MouseUp()
                    End If
                    If SkipCheck <> 1 Then
                        MESSAGEACTIVE = True
                        ' MsgBox style 3 is Yes/No/Cancel: Cancel (2) closes the program, Yes (6)
                        ' substitutes for all tags, and No (7) substitutes for the current tag
                        ' only.
                        Reply = MsgBox("Course " & ThisCourse & " is not in the Event Setup. " & _
                                       "Courses in Event setup are " & message & " " & vbCrLf _
                                       & vbCrLf & "This error should have been found from the Tags to Teams Window," & _
                                        " using AUTO... From Spreadsheet File," & vbCrLf & _
                        "and clicking on any RED coloured buttons." & vbCrLf & vbCrLf & _
                        "To fix the problem now, you can choose a substitute Course from a list." & vbCrLf & _
                        "Click YES to choose a substitute for all " & ThisCourse & " Tags, " & vbCrLf & _
                        "Click NO to choose a substitute for just this Tag, " & vbCrLf & _
                        "or Click CANCEL to CLOSE this program." & vbCrLf & vbCrLf _
                        , 3, "ERROR IN SPREADSHEET LINKAGE.")
                        If Reply = 2 Then
                            SkipCheck = 0
                            NoMatch = True
                        ElseIf Reply = 6 Then
                            SkipCheck = 1
                        ElseIf Reply = 7 Then
                            SkipCheck = 2
                        End If
                    End If
                End If
                ' With no pointer chosen yet, any open Substitute window is closed and a new one
                ' is shown listing CoursesList. Show is non-modal, so this call carries on with
                ' course "0" until the choice is made.
                If NoMatch = False And SUBSTITUTELISTPOINTER = Nothing Then
                    For Each wnd As Window In Application.Current.Windows
                        If wnd.Name = "WPFSubstitute" Then wnd.Close()
                    Next
                    Dim Dialog7 As New Substitute
                    Dialog7.List1.Items.Clear()
                    Dialog7.Label1.Content = "Course " & ThisCourse & " not found in Event Course setup. Choose an alternative course."
                    For ii = 1 To UBound(CoursesList)
                        Dialog7.List1.Items.Add(CoursesList(ii))
                    Next
                    Dialog7.Show()
                ElseIf NoMatch = False And SUBSTITUTELISTPOINTER > Nothing Then
                    CURRENTCOURSE = CoursesList(SUBSTITUTELISTPOINTER)
                    TABPOS = 3
                    ' Builds a five-character line prefix from CONDENSED padded with "A": for
                    ' CONDENSED "12", "AAAA12" gives "AA12" and COURSETEXT " AA12".
                    COURSETEXT = " " & Right("AAAA" & CONDENSED, 4)
                    For J = 4 To UBound(SOURCETAGLINES) - 1
                        CURRENT_LINE = SOURCETAGLINES(J)
                        BYTE8 = CONDENSED
                        ' One-tag mode rewrites only the first line starting with COURSETEXT and
                        ' then stops.
                        If SkipCheck = 2 Then
                            If Strings.Left(CURRENT_LINE, 5) = COURSETEXT Then
                                'message applies to one tag
                                TABCOUNT()
                                ' The text before the course field is kept in BYTE2 so the line
                                ' can be rebuilt with only the course name changed.
                                BYTE2 = BYTE0
                                StripToTab()
                                If BYTE0 = ThisCourse Then BYTE0 = CURRENTCOURSE
                                message = BYTE2 & BYTE0 & vbTab & CURRENT_LINE
                                TAGRAMFILE(J) = BYTE2 & BYTE0 & vbTab & CURRENT_LINE
                                Exit For
                            Else
                                Continue For
                            End If
                        ElseIf SkipCheck = 1 Then
                            'select substitute course for all tags of that name
                            TABCOUNT()
                            BYTE2 = BYTE0
                            StripToTab()
                            'override just the coursename by testing for a match, otherwise get it anyway
                            If BYTE0 = ThisCourse Then BYTE0 = CURRENTCOURSE
                            message = BYTE2 & BYTE0 & vbTab & CURRENT_LINE
                            TAGRAMFILE(J) = BYTE2 & BYTE0 & vbTab & CURRENT_LINE
                            'this allows the insertion of additional data line held in SOURCETAGLINES
                            If SOURCETAGLINES(J) = "END:" Then TAGRAMFILE(J) = SOURCETAGLINES(J)
                        End If
                    Next
                    ' The rewritten lines are saved and reloaded before the user is told to
                    ' re-score.
                    NEWFILE = False
                    WriteTagSourceFile()
                    ReloadTags()
                    ' One-tag mode clears the pointer and SkipCheck, so the next unknown course
                    ' prompts again. All-tags mode keeps both, so later calls skip the prompt and
                    ' reuse the same substitute.
                    If SkipCheck = 2 Then
                        SUBSTITUTELISTPOINTER = 0
                        SkipCheck = 0
                        MESSAGEACTIVE = True
                        Reply = MsgBox("You will need to re-score this Tag.")
                    ElseIf SkipCheck = 1 Then
                        MESSAGEACTIVE = True
                        Reply = MsgBox("You will need to re-score ALL tags")
                    End If
                ElseIf NoMatch Then
                    ' Cancel was chosen, and this method stops without reading any course fields.
                    Call Command16_Click()
                    Exit Sub
                End If
            End If
        End If
        ' Text8 is editable only when a real course record (not index 1) was selected.
        If CourseIndex = 1 Then
            Text8.IsEnabled = False
        Else
            Text8.IsEnabled = True
        End If
        If BASICFORM Then
            BASIC_READER.CourseFromReadTags = CURRENTCOURSE
            BASIC_READER.HighLightCourse()
        End If
        ' Guards against an index beyond the loaded records by falling back to record 1.
        If CourseIndex > UBound(CourseInfo) Then
            SPLASH(2000, "Ringin", "No data for Course" & Str(CourseIndex) & "." & vbCrLf & "Create this course.")
            CourseIndex = 1
            Text8.IsEnabled = False
        End If
        ' Fallback times used when the record's start or finish field is empty.
        CourseStartTime = PUNCHREFERENCETIME
        CourseFinishTime = Now
        DisqualMinutes = "60"
        CURRENT_LINE = CourseInfo(CourseIndex)

        ' Fields are read in fixed order from the selected record: name, start, finish, penalty,
        ' disqualify minutes, limit flag, maximum duration, duration penalty, then scoring mode.
        Strip1Tab()
        Strip1Tab()
        Text8.Text = BYTE0
        GetTabDelimitedText()
        ' Rewrites "a.m."/"p.m." suffixes as "AM"/"PM" before the Date assignment, e.g. "9:00:00
        ' a.m." becomes "9:00:00 AM".
        If Right(BYTE0, 4) = "a.m." Then
            BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 4) & "AM"
        End If
        If Right(BYTE0, 4) = "p.m." Then
            BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 4) & "PM"
        End If
        If BYTE0 <> "" Then CourseStartTime = BYTE0
        GetTabDelimitedText()
        If Right(BYTE0, 4) = "a.m." Then
            BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 4) & "AM"
        End If
        If Right(BYTE0, 4) = "p.m." Then
            BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 4) & "PM"
        End If
        If BYTE0 <> "" Then CourseFinishTime = BYTE0
        DTPicker2 = CourseFinishTime
        ' A recognised finish is used once in place of the course finish, then reset to "0:00:00"
        ' so later calls go back to the course finish.
        If Label8Clicked Then
            If RecognisedFinish = "0:00:00" Then
                DTPicker2 = CourseFinishTime
            Else
                DTPicker2 = RecognisedFinish
                RecognisedFinish = "0:00:00"
            End If
        End If
        DTPicker2text.Text = DTPicker2.ToString
        EVENTSTARTTIME = CourseStartTime
        DEPARTTIME = CourseStartTime
        LastScoredTime = CourseStartTime
        TimeAfterStart = CourseStartTime
        StartTimeOfDirname = CourseStartTime.ToString
        Strip1Tab()
        NormalPenalty = BYTE0
        Strip1Tab()
        DisqualMinutes = BYTE0
        Strip1Tab()
        jj = (BYTE0 = "True")
        ' An empty duration field keeps 24 hours, and an empty duration penalty falls back to the
        ' normal penalty.
        DurationMax = "24:00:00"
        Strip1Tab()
        If BYTE0 <> "" Then DurationMax = BYTE0
        DurationPenalty = NormalPenalty
        Strip1Tab()
        If BYTE0 <> "" Then DurationPenalty = BYTE0
        Strip1Tab()
        ' "Fastest Tag" courses always allow maximum score; other courses allow it only when
        ' MnuMaxScore is checked.
        If BYTE0 = "Fastest Tag" Then
            ALLOWMAXSCORE = True
            Text1.Visibility = Windows.Visibility.Visible
        Else
            ALLOWMAXSCORE = False
            Text1.Visibility = Windows.Visibility.Hidden
            If MnuMaxScore.IsChecked = True Then
                ALLOWMAXSCORE = True
                Text1.Visibility = Windows.Visibility.Visible
            End If
        End If
        ApplyLimit = False
        If jj Then ApplyLimit = True
        ' The latest accepted finish is the course finish plus the disqualify minutes plus one
        ' minute: finish 12:00 with "30" gives 12:31. An empty field gives Val 0, so 12:01.
        ThisDate = DateAdd(DateInterval.Minute, Val(DisqualMinutes) + 1, CourseFinishTime)
        LASTFINISH = ThisDate
        Label2.Content = CStr(CourseFinishTime)
        Label6.Content = NormalPenalty
        Label9.Content = DisqualMinutes
        DEFAULTFINISHTIME = Label2.Content.ToString
        If UBound(CourseInfo) <= 1 Then Frame11.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
        MYBRUSH = New SolidColorBrush(Color.FromRgb(255, 0, 0))
        ' Frame11 is still red only if no record matched, and the fallback warning is suppressed
        ' when Check2 is checked.
        If Not Check2.IsChecked And Frame11.Background.ToString = MYBRUSH.ToString Then
            SPLASH(2000, "Defsound", "Course " & CURRENTCOURSE & " not found." & vbCrLf & "Using default Course 0.")
        End If

        SUBMESSAGE = "ReadTags.SetCourse2Record"
        If Err.Number Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Handles CHAIN courses: it reads the chained course names from the chain's record (from the
    ''' field located via TABPOS 9) up to an empty field or one starting with "=". It then stores
    ''' each chained course's start and finish as seconds after TAGREFERENCETIME in
    ''' ComboCourseTimes, for example "3600,7200," for one and two hours. ChooseComboCourse then
    ''' sets ComboCount, which selects the current course and its CourseIndex. A terminating "=True"
    ''' clears ComboExclusive, and a chain with no listed courses falls back to course "0".
    ''' </summary>
    Private Sub GetComboData()
        If ERRORTRAP Then On Error Resume Next
        Dim ExpectedTagDate As Date
        Dim LineTime As Long

        If UCase(Strings.Left(ThisCourse, 5)) <> "CHAIN" Then Exit Sub
        COMBOCOURSENAME = ThisCourse & "SavedFiles"
        For I = 1 To UBound(CourseInfo)
            CURRENT_LINE = CourseInfo(I)
            Strip1Tab()
            Strip1Tab()
            If ThisCourse = BYTE0 Then
                TABPOS = 9
                TABCOUNT()
                Do
                    Strip1Tab()
                    If BYTE0 = "" Or Strings.Left(BYTE0, 1) = "=" Then Exit Do
                    ReDim Preserve ComboCourses(UBound(ComboCourses) + 1)
                    ComboCourses(UBound(ComboCourses)) = BYTE0
                Loop
                If BYTE0 = "=True" Then
                    ComboExclusive = False
                End If
                Exit For
            End If
        Next
        If UBound(ComboCourses) < 1 Then
            CURRENTCOURSE = "0"
        Else
            ReDim ComboCourseTimes(UBound(ComboCourses))
            '2. starttime to endtime gives ReadTags data for each FromREADTAG
            For J As Integer = 1 To UBound(ComboCourses)
                '3. for each chained course eg('Chain 1' From READTAG this course ) find all finishtimes for 'Chain 1' active in the Coursesetup import array in ReadTags
                For I = 1 To UBound(CourseInfo)
                    CURRENT_LINE = CourseInfo(I)
                    Strip1Tab()
                    Strip1Tab()
                    If ComboCourses(J) = BYTE0 Then
                        ComboCourseTimes(J) = ""
                        'get the starttime for each chained course
                        GetTabDelimitedText()
                        BYTE2 = BYTE0
                        If InStr(1, BYTE0, ":") = Nothing Then BYTE0 = BYTE0 & " 0:00:00 AM"
                        ExpectedTagDate = CDate(BYTE0)
                        LineTime = DateDiff("s", TAGREFERENCETIME, ExpectedTagDate)
                        ComboCourseTimes(J) = ComboCourseTimes(J) & LineTime & ","
                        GetDelimitedText()
                        BYTE2 = BYTE0
                        GetTabDelimitedText()
                        If InStr(1, BYTE0, ":") = Nothing Then BYTE0 = "0:00:00 AM"
                        ExpectedTagDate = CDate(BYTE2 & " " & BYTE0)
                        LineTime = DateDiff("s", TAGREFERENCETIME, ExpectedTagDate)
                        ComboCourseTimes(J) = ComboCourseTimes(J) & LineTime & ","
                    End If
                Next
            Next
            If ComboCount <= 1 Then ComboCount = 1
            If Not ComboON Then
                ComboCount = UBound(ComboCourses)
                ComboON = True
                LastTagStartLine = 1000
                If Not Check2.IsChecked And EXPANDED Then Command10.Visibility = Windows.Visibility.Visible
            End If
            '4. From the Itemindex of the ReadTags ComboCount we can link to  each of the finishtimes for each chained course
            'set the CombCount index and then retrieve the timing from the READTAGS chainX array
            ChooseComboCourse()
            CURRENTCOURSE = ComboCourses(ComboCount)
            If ComboCount = 1 Then
                Command10.Visibility = Windows.Visibility.Hidden
            End If
            For I = 1 To UBound(CourseInfo)
                CURRENT_LINE = CourseInfo(I)
                Strip1Tab()
                Strip1Tab()
                If CURRENTCOURSE = BYTE0 Then
                    CourseIndex = I
                    Frame3.Background = New SolidColorBrush(Color.FromRgb(192, 192, 192))
                    Frame11.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
                    Exit For
                End If
            Next
            BYTE8 = TAGLINES(1)
            If InStr(BYTE8, CURRENTCOURSE) = Nothing Then TAGLINES(1) = TAGLINES(1) & " " & CURRENTCOURSE
        End If
        SUBMESSAGE = "ReadTags.GetComboData"
        If Err.Number Then ADDtoLOG()

    End Sub

End Class
