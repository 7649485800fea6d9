' A window for marking lost punches as added to scored team files, and for taking those added
' punches out again. Command1_Click walks the comma-separated punch and team lists from Text1 and
' Text2. For each matching file in the ScoredTags directory it calls HuntForPunch, which inserts
' an AddedPunch line after the END line. Command4_Click matches files the same way and calls
' DeleteAddedPunch, which removes every line containing "Added". Both handlers rewrite the course
' and ScoredTags copies, collect the touched names in RescoreList, and hand that list to
' ReadTags.FilesToRescore before calling ReturnFromAddTags.
Imports System.Windows
Imports System.Windows.Forms

Public Class LostPunch
    Private Reply As Integer
    Private KeyCode As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X As Single, Y As Single
    Private ScoredFileList() As String
    Private LostFilename As String
    ''' <summary>
    ''' Holds the whole course file being edited, one line per element starting at index 1; index 0
    ''' stays empty and is never written back.
    ''' </summary>
    Private ReplacementFile() As String
    ''' <summary>
    ''' Comma-terminated list of team file names touched in one button press, passed on for
    ''' rescoring.
    ''' </summary>
    Private RescoreList As String
    ''' <summary>
    ''' Team file name without ".txt" and without a course suffix in parentheses; the shared input
    ''' of HuntForPunch and DeleteAddedPunch.
    ''' </summary>
    Private ShortTeam As String, LongTeam As String
    ''' <summary>
    ''' Names of the .txt files in ScoredTags, from index 1; element 0 is empty, has no "_" and so
    ''' never matches.
    ''' </summary>
    Private ScoredTagFiles() As String
    ''' <summary>
    ''' Height-to-width ratio of the client area, fixed at load so later width changes keep the
    ''' window's proportions.
    ''' </summary>
    Private MyRatio As Double ' New for WPF
    Private TitleHeight As Double ' New for WPF
    ''' <summary>
    ''' Stays False until Form_Load has measured the window, so size and option events raised
    ''' earlier do nothing.
    ''' </summary>
    Private FormJustLoaded As Boolean

    ''' <summary>
    ''' Recomputes the height from the width. For example, with MyRatio 0.75 and a width of 600, the
    ''' height becomes 0.75*600+41 = 491.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded = True Then
            Dim ScaledHeight As Double = MyRatio * Me.Width + TitleHeight
            Me.Height = ScaledHeight
        End If
    End Sub

    Private Sub Form_Load() Handles MyBase.Loaded

        TitleHeight = 41.0
        Dim BorderHeight As Double = 5.0 ' any border contibution? 
        Me.Height = Me.Height + BorderHeight

        ' For example, a window 400 wide and 341 high after the border is added gives (341-41)/400
        ' = 0.75.
        MyRatio = (Me.Height - TitleHeight) / Me.Width

        ' When ERRORTRAP is set, errors are skipped over and reported once at the end through
        ' ADDtoLOG with SUBMESSAGE.
        If ERRORTRAP Then On Error Resume Next

        ' Net effect: Text2 gets FirstTeamNum's text unless BASICFORM is set, in which case it is
        ' left blank.
        If ReadTags.FirstTeamNum.ToString <> "" Or BASICFORM = True Then
            Text2.Text = ReadTags.FirstTeamNum.ToString
            If BASICFORM = True Then Text2.Text = ""
        Else
            Text2.Text = ""
        End If
        ReDim ScoredTagFiles(0)

        SUBMESSAGE = "LostPunch.Form_Load"
        If Err.Number Then ADDtoLOG()

        ' Must be set before the width is magnified, so that the SizeChanged caused by the next
        ' line rescales the height.
        FormJustLoaded = True

        Me.Width = Me.Width * SCREENMAG 'magnifies frames

    End Sub ' LostPunch:Form_Load
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Adds each listed punch to each listed team's file, skipping any punch with no score. It then
    ''' asks ReadTags to rescore the touched files.
    ''' </summary>
    Public Sub Command1_Click()

        If ERRORTRAP Then On Error Resume Next

        Text1.ToolTip = "Enter the Number of the lost Punch or Punches. Separate with a comma."
        Command1.ToolTip = "Opens a small box for each lost Punch number."

        ' Val reads only the leading number. "31,32" passes as 31, while "abc" or "0" is rejected.
        If Val(Text1.Text) = 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Punch " & Text1.Text & " is not a number.", MsgBoxStyle.Exclamation, "ENTER A PUNCH NUMBER")
            Exit Sub
        End If

        DIRNAME = "ScoredTags"
        DoesDirectoryExist()
        If DIREXISTS = False Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Tags not scored. Re-score ALL tags.", MsgBoxStyle.Exclamation, "ScoredTags Directory not there.")
            Exit Sub
        End If
        ReadPunchFile2RAM()

        Dim A As Integer, I9 As Integer
        Dim NewPunch As String
        Dim ShortName As String
        Dim BYTE2 As String
        Dim PunchList As String
        Dim NewTeamList As String

        PunchList = Text1.Text
        NEWMISSINGPUNCH = ""
        RescoreList = ""
        ReDim ScoredTagFiles(0)

        Dim filePath As String
        For Each filePath In System.IO.Directory.GetFiles(PARENTPATH & "\" & DIRNAME)
            I9 = InStrRev(filePath, "\")
            ShortName = Microsoft.VisualBasic.Right(filePath, Len(filePath) - I9)
            If Microsoft.VisualBasic.Right(ShortName, 4) = ".txt" Then
                ReDim Preserve ScoredTagFiles(UBound(ScoredTagFiles) + 1)
                ScoredTagFiles(UBound(ScoredTagFiles)) = ShortName
            End If
        Next

' Takes one punch off the front of PunchList per pass; the loop ends when StripFirstNumber yields
' an empty BYTE0.
NextPtr:
        CURRENT_LINE = PunchList
        StripFirstNumber()
        ' Shows the punch being worked on, so the box ends up empty when the list runs out.
        Text1.Text = BYTE0
        PunchList = CURRENT_LINE
        PUNCHTOADD = Val(BYTE0)

        If BYTE0 = "" Then
        Else
            NewPunch = BYTE0
            FindPunchValue()
            ' Punches that FindPunchValue scores as zero are skipped entirely and are not recorded
            ' as missing.
            If PUNCHSCORE = 0 Then
                GoTo NextPtr
            End If
            ' Wrapping both sides in commas stops partial matches. For example, ",1," is not found
            ' in ",21,5,", so punch 1 is still added.
            If InStr(1, "," & MISSINGPUNCHLIST, "," & NewPunch & ",", vbTextCompare) = 0 Then
                MISSINGPUNCHLIST = MISSINGPUNCHLIST & NewPunch & ","
                NEWMISSINGPUNCH = NEWMISSINGPUNCH & NewPunch & ","
            End If
            NewTeamList = Text2.Text
            ' This line runs again on each new punch, so the team dedup list is reset per punch
            ' but shared across that punch's teams.
            Dim Team0Card1 As String = ""

' Takes one team number off NewTeamList per pass. When the list is empty, control returns to
' NextPtr for the next punch.
NextCard:   'loop here for each team entered
            CURRENT_LINE = NewTeamList
            StripFirstNumber()
            NewTeamList = CURRENT_LINE
            BYTE2 = BYTE0

            If BYTE0 = "" Then
                GoTo NextPtr
            End If

            For A = 0 To UBound(ScoredTagFiles)
                LostFilename = ScoredTagFiles(A)
                I9 = InStr(1, LostFilename, "_", vbTextCompare)
                If I9 > 1 Then
                    ' Compares numerically, so a file prefix "012" matches team 12.
                    ShortTeam = Val(Microsoft.VisualBasic.Left(LostFilename, I9 - 1)).ToString
                    If ShortTeam = Val(BYTE2).ToString Then
                        ShortTeam = Microsoft.VisualBasic.Left(LostFilename, Len(LostFilename) - 4)
                        ' Only a "(" at position 10 or later is treated as a course suffix and cut
                        ' off. For example, "12_ABCDEFG(Blue)" becomes "12_ABCDEFG".
                        I9 = InStr(10, ShortTeam, "(", vbTextCompare)
                        If I9 <> 0 Then ShortTeam = Microsoft.VisualBasic.Left(ShortTeam, I9 - 1)
                        ' A team file reached through several files, such as one per course, is
                        ' processed only once for this punch.
                        If InStr(1, Team0Card1, ShortTeam & ",", vbTextCompare) = 0 Then
                            Team0Card1 = Team0Card1 & ShortTeam & ","

                            If InStr(1, RescoreList, ShortTeam & ",", vbTextCompare) = 0 Then RescoreList = RescoreList & ShortTeam & ","

                            HuntForPunch()
                        End If  'Team0Card1
                    End If 'team number matches
                End If
            Next A
            GoTo NextCard
        End If 'BYTE0 <> ""

        ' DeletingAddedTags = False tells ReadTags this rescoring follows an addition rather than
        ' a removal.
        ReadTags.FilesToRescore = RescoreList
        ReadTags.DeletingAddedTags = False
        READ_TAGS.ReturnFromAddTags()

        SUBMESSAGE = "LostPunch.Command1_Click"
        If Err.Number Then ADDtoLOG()

    End Sub ' LostPunch:Command1_Click

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Private Sub Command2_Click()

        Me.Close()

    End Sub ' LostPunch:Command2_Click
    Private Sub Command4_ClickHandler() Handles Command4.Click
        Command4_Click()
    End Sub
    ''' <summary>
    ''' Removes added punches, either from the teams listed in Text2 (Option1) or from every scored
    ''' file (Option2), then requests a rescore.
    ''' </summary>
    Private Sub Command4_Click()

        If ERRORTRAP Then On Error Resume Next

        Dim A As Integer, TEAM As String, BYTE2 As String

        ' Forgets all recorded missing punches, since their added lines are about to be removed.
        MISSINGPUNCHLIST = ""

        ReDim ScoredFileList(0)

        DIRNAME = "ScoredTags"
        DoesDirectoryExist()
        If DIREXISTS = False Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Tags not scored. Re-score ALL tags.", MsgBoxStyle.Exclamation, "ScoredTags Directory not there.")
            Exit Sub
        End If

        ReDim ScoredTagFiles(0)
        Dim ShortName As String
        Dim filePath As String
        Dim I4 As Integer, A1 As String, C As String
        For Each filePath In System.IO.Directory.GetFiles(PARENTPATH & "\" & DIRNAME)
            I4 = InStrRev(filePath, "\")
            ShortName = Microsoft.VisualBasic.Right(filePath, Len(filePath) - I4)
            If Microsoft.VisualBasic.Right(ShortName, 4) = ".txt" Then
                ReDim Preserve ScoredTagFiles(UBound(ScoredTagFiles) + 1)
                ScoredTagFiles(UBound(ScoredTagFiles)) = ShortName
            End If
        Next

        A1 = Text2.Text
        C = ""
        RescoreList = ""

        Dim COURSE1 As String

        ' Copied before the loop, so every file is filtered against the course current when the
        ' button was pressed, whatever later calls leave in CURRENTCOURSE.
        COURSE1 = CURRENTCOURSE

        ' With Option1 the loop takes one team per pass until Text2 is used up. Otherwise the Loop
        ' Until condition allows a single pass.
        Do 'loop here for each team entered
            CURRENT_LINE = A1
            StripFirstNumber()
            A1 = CURRENT_LINE
            BYTE2 = BYTE0

            If BYTE0 = "" And Option1.IsChecked = True Then Exit Do

            For A = 0 To UBound(ScoredTagFiles)
                LostFilename = ScoredTagFiles(A)
                LongTeam = LostFilename
                I4 = InStr(1, LostFilename, "_", vbTextCompare)
                If I4 > 1 Then
                    ShortTeam = Val(Microsoft.VisualBasic.Left(LostFilename, I4 - 1)).ToString
                    ' With Option2 checked, the team number is ignored and every file with a "_"
                    ' after its first character qualifies.
                    If ShortTeam = Val(BYTE2).ToString Or Option2.IsChecked = True Then
                        ShortTeam = Microsoft.VisualBasic.Left(LostFilename, Len(LostFilename) - 4)
                        'strip to text inside ()
                        I4 = InStr(10, ShortTeam, "(", vbTextCompare)
                        If I4 <> 0 Then
                            TEAM = Microsoft.VisualBasic.Right(ShortTeam, Len(ShortTeam) - I4 + 1)
                            ' A file whose course suffix differs from COURSE1 is blanked out and
                            ' so skipped below.
                            If "(" & COURSE1 & ")" <> TEAM Then
                                ShortTeam = ""
                            Else
                                ShortTeam = Microsoft.VisualBasic.Left(ShortTeam, I4 - 1)
                            End If
                        End If
                        ' C keeps the same team file from being cleaned twice in one press.
                        If InStr(1, C, ShortTeam & ",", vbTextCompare) = 0 And ShortTeam <> "" Then
                            C = C & ShortTeam & ","
                            'this avoids infinite loop when there are 2 different team number in the same file
                            If InStr(1, RescoreList, ShortTeam & ",", vbTextCompare) = 0 Then RescoreList = RescoreList & ShortTeam & ","

                            DeleteAddedPunch()
                        End If
                    End If 'team number matches or ALL teams
                End If 'if instr(1,lostfile) >1
            Next A

        Loop Until Option1.IsChecked = False 'only one pass when ALL teams is selected

        ReadTags.FilesToRescore = RescoreList
        ' True tells ReadTags this rescoring follows a removal of added punches.
        ReadTags.DeletingAddedTags = True
        READ_TAGS.ReturnFromAddTags()

        SUBMESSAGE = "LostPunch.Command4_Click"
        If Err.Number Then ADDtoLOG()

    End Sub ' LostPunch:Command4_Click

    ''' <summary>
    ''' Inserts PUNCHTOADD into ShortTeam's course file unless a data line already has it as its
    ''' third field. The edited lines are then written to both the course file and the ScoredTags
    ''' copy.
    ''' </summary>
    Private Sub HuntForPunch()

        If ERRORTRAP Then On Error Resume Next

        Dim PUNCH_ADDED As Boolean = False
        Dim LastLine As Boolean = False
        Dim ENDlineENCOUNTERED As Boolean = False
        Dim NOADDED__PUNCH_LINE_TO_REPLACE As Integer
        Dim F2 As Integer, A As Integer, A4 As String
        Dim AddedPos As Integer

        ReDim ReplacementFile(0)
        NOADDED__PUNCH_LINE_TO_REPLACE = 0
        ' CONDENSED is the input READ_TAGS.CourseFromTagID reads to choose the course, and
        ' CURRENTCOURSE is cleared first.
        CONDENSED = ShortTeam
        CURRENTCOURSE = ""
        READ_TAGS.CourseFromTagID()
        ComboON = False
        READ_TAGS.SetCourse2Record()

        BYTE9 = ReadTags.FailedPunchThisCourse.ToString

        BYTEA = ShortTeam

        ' For chained courses the ScoredTags copy carries the course in parentheses, matching the
        ' names stripped in Command1_Click.
        If InStr(UCase(BYTE9), "CHAIN", vbTextCompare) <> 0 Then BYTEA = ShortTeam & "(" & CURRENTCOURSE & ")"

        'check if file exists
        OUTPUT_LINE = Microsoft.VisualBasic.Dir(PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt")
        ' Dir returns an empty string when the course file does not exist; the team is then left
        ' untouched.
        If OUTPUT_LINE = "" Then Exit Sub

        A = FreeFile()
        FileOpen(A, PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt", OpenMode.Input)
        If EOF(A) = False Then  'an empty file is skipped
            F2 = 0 'first lines contain column titles so are skipped

NextEntry:
            If EOF(A) = False Then
                CURRENT_LINE = LineInput(A)

                'copy entire file into an array
                ReDim Preserve ReplacementFile(UBound(ReplacementFile) + 1)
                ReplacementFile(UBound(ReplacementFile)) = CURRENT_LINE

                F2 = F2 + 1
                A4 = CURRENT_LINE

                If F2 > 3 And ENDlineENCOUNTERED = False Then
                    'REACHED 'END' line; this aborts the search
                    If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "END" Then
                        ENDlineENCOUNTERED = True
                        NOADDED__PUNCH_LINE_TO_REPLACE = F2
                    End If

                    StripToTab()
                    StripToTab()
                    If Val(BYTE0) = PUNCHTOADD Then
                        PUNCH_ADDED = True
                    End If
                End If ' F2 > 3

                ' Only after END, and only if the punch was not found, is the spot for a new line
                ' searched.
                If ENDlineENCOUNTERED And Not PUNCH_ADDED Then
                    ' NOADDED__PUNCH_LINE_TO_REPLACE tracks the line to examine next. It starts
                    ' just after END and advances past each existing AddedPunch line.
                    If NOADDED__PUNCH_LINE_TO_REPLACE = F2 - 1 And NOADDED__PUNCH_LINE_TO_REPLACE <> 0 And Not LastLine Then 'line right after the END line
                        ' The empty line moves to the end of the array, and its slot takes the new
                        ' line. For example, END, "" becomes END, TAB "AddedPunch31" TAB "20", "".
                        If A4 = "" Then 'check if last field is empty
                            'Here when the line is Empty and no added punch has yet been added
                            'Replace it with AddedPunch fields; then add a blank line to bottom of file.
                            ReDim Preserve ReplacementFile(UBound(ReplacementFile) + 1)
                            ReplacementFile(UBound(ReplacementFile)) = ReplacementFile(UBound(ReplacementFile) - 1)
                            Dim PUNCHTOADD1 As String = StripLeadingSpaces(Str(PUNCHTOADD))
                            Dim PUNCHSCORE1 As String = StripLeadingSpaces(Str(PUNCHSCORE))
                            ReplacementFile(UBound(ReplacementFile) - 1) = Chr(9) & "AddedPunch" & PUNCHTOADD1 & Chr(9) & PUNCHSCORE1
                            LastLine = True
                        Else
                            'Here when the line is NOT Empty; this happens after reading a file that has been updated.
                            'See if Punch number is a match
                            NOADDED__PUNCH_LINE_TO_REPLACE = F2
                            CURRENT_LINE = A4
                            AddedPos = InStr(2, A4, "Added", vbTextCompare)
                            ' Keeps the text after the 10 characters of "AddedPunch". For example,
                            ' TAB "AddedPunch31" TAB "20" has AddedPos 2 and length 16, leaving
                            ' "31" TAB "20".
                            CURRENT_LINE = Microsoft.VisualBasic.Right(A4, Len(A4) - 9 - AddedPos) 'could also strip to TAB
                            StripToTab()
                            ' A matching earlier AddedPunch line stops the search, so no duplicate
                            ' is inserted.
                            If Val(BYTE0) = PUNCHTOADD Then
                                LastLine = True
                            End If
                        End If 'A4 = ""
                    End If
                End If
                GoTo NextEntry
            End If 'EOF(A) = False

        End If
        FileClose(A)

        ' Rewrites whenever the punch was not found in the data lines, even if no line was
        ' inserted; the lines are written back with CRLF endings.
        If PUNCH_ADDED = False And UBound(ReplacementFile) > 0 Then
            A = FreeFile()
            FileOpen(A, PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt", OpenMode.Output)
            For F2 = 1 To UBound(ReplacementFile)
                Print(A, ReplacementFile(F2) & Chr(13) & Chr(10))
            Next
            FileClose(A)

            'Must FIX SCorebyTag
            A = FreeFile()
            FileOpen(A, PARENTPATH & "\ScoredTags\" & BYTEA & ".txt", OpenMode.Output)
            For F2 = 1 To UBound(ReplacementFile)
                Print(A, ReplacementFile(F2) & Chr(13) & Chr(10))
            Next
            FileClose(A)
        End If   'PUNCH_ADDED = False

        SUBMESSAGE = "LostPunch.HuntForPunch"
        If Err.Number Then ADDtoLOG()

    End Sub ' LostPunch:HuntForPunch

    ''' <summary>
    ''' Drops every line with "Added" at position 2 or later, case-insensitively and on any line
    ''' including headers. If any line was dropped, both copies are rewritten.
    ''' </summary>
    Private Sub DeleteAddedPunch()

        If ERRORTRAP Then On Error Resume Next

        Dim A As Integer, F2 As Integer, First As Integer
        Dim LastLine As Boolean = True
        Dim ENDlineENCOUNTERED As Boolean = False
        Dim A4 As String
        Dim F As Integer
        Dim TagFilename As String

        ReDim ReplacementFile(0)
        CONDENSED = ShortTeam
        READ_TAGS.CourseFromTagID()
        READ_TAGS.SetCourse2Record()

        'check if file exists
        OUTPUT_LINE = Microsoft.VisualBasic.Dir(PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt")
        If OUTPUT_LINE = "" Then Exit Sub

        F = FreeFile()
        FileOpen(F, PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt", OpenMode.Input)
        If EOF(F) = False Then
            First = 0
NextEntry:
            If EOF(F) = False Then
                CURRENT_LINE = LineInput(F)
                'copy entire file into an array
                ReDim Preserve ReplacementFile(UBound(ReplacementFile) + 1)
                ReplacementFile(UBound(ReplacementFile)) = CURRENT_LINE

                First = First + 1
                A4 = CURRENT_LINE

                If First > 3 And ENDlineENCOUNTERED = False Then
                    'REACHED 'END' line; this aborts the search
                    If Microsoft.VisualBasic.Left(CURRENT_LINE, 3) = "END" Then
                        ENDlineENCOUNTERED = True
                    End If
                End If

                ' The line was just appended, so shrinking the array by one discards it.
                A = InStr(2, A4, "Added", vbTextCompare) 'can also find value by stripping to last TAB.
                If A <> 0 Then
                    LastLine = False
                    'drop the added punch line
                    ReDim Preserve ReplacementFile(UBound(ReplacementFile) - 1)
                End If

                GoTo NextEntry
            End If 'EOF
        End If   'EOF
        FileClose(F)

        ' LastLine is False only when at least one line was dropped; otherwise neither file is
        ' written.
        If LastLine = False Then
            'Here when an added punch was removed; rewrite both files.

            F = FreeFile()
            FileOpen(F, PARENTPATH & "\Course " & CURRENTCOURSE & "\" & ShortTeam & ".txt", OpenMode.Output)
            For F2 = 1 To UBound(ReplacementFile)
                Print(F, ReplacementFile(F2) & Chr(13) & Chr(10))
            Next
            FileClose(F)

            TagFilename = ShortTeam & ".txt"
            ' ComboON, as the calls above leave it, decides whether the ScoredTags copy carries
            ' the course in parentheses.
            If ComboON = True Then TagFilename = ShortTeam & "(" & CURRENTCOURSE & ").txt"
            F = FreeFile()
            FileOpen(F, PARENTPATH & "\ScoredTags\" & TagFilename, OpenMode.Output)
            For F2 = 1 To UBound(ReplacementFile)
                Print(F, ReplacementFile(F2) & Chr(13) & Chr(10))
            Next
            FileClose(F)
        End If

        SUBMESSAGE = "LostPunch.DeleteAddedPunch"
        If Err.Number Then ADDtoLOG()

    End Sub ' LostPunch:DeleteAddedPunch
    Public Sub StartReader()

    End Sub
    ''' <summary>
    ''' Checked events raised before Form_Load sets FormJustLoaded are ignored.
    ''' </summary>
    Private Sub Option1_CheckedChanged() Handles Option1.Checked

        If FormJustLoaded = True Then
            Command4.ToolTip = "This will remove all added punches from the teams entered below."
        End If
    End Sub
    ''' <summary>
    ''' Selects the all-teams mode that Command4_Click checks through Option2.
    ''' </summary>
    Private Sub Option2_CheckedChanged() Handles Option2.Checked
        If FormJustLoaded = True Then
            Command4.ToolTip = "This will remove all added punches from ALL teams."
        End If
    End Sub

End Class
