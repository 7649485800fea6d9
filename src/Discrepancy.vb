' Compares the saved scoring results of one team across up to five tag files in the ScoredTags
' folder and lists them one after another. Form_Load fills List1 from the comma-separated
' DiscrepancyList. Picking an entry with Command1 or a double-click puts it in BYTE0 and runs
' FindTheDifference. That calls FindScoredTeams, which reads each matching file, condenses it
' through CompressToShrink and stores the result in ShrinkListA to ShrinkListE; FindTheDifference
' then writes a heading and one AddThisTag section per stored list through LineOut, and Command3
' prints the collected WRITEFILE lines. State passes through shared variables such as BYTE0,
' CURRENT_LINE and the counter I, which no method here declares, so these calls depend on running
' in this order.
Imports System.Windows

Public Class Discrepancy
    ''' <summary>
    ''' Height-to-width ratio captured at load, before SCREENMAG rescales the width; Me_Sizechanged
    ''' reapplies it on every later resize.
    ''' </summary>
    Dim MyRatio As Double
    ''' <summary>
    ''' Width at load before scaling, used as the base of the size ratio in Me_Sizechanged.
    ''' </summary>
    Dim FirstWidth As Double
    ''' <summary>
    ''' Comma-separated team entries set before the form loads; only text followed by a comma
    ''' becomes a List1 item.
    ''' </summary>
    Public DiscrepancyList As String
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    Dim RemainingList As String
    ''' <summary>
    ''' Part of the selected entry before its first "(", matched against the part of each ScoredTags
    ''' file name before its first "_".
    ''' </summary>
    Dim LocalTeam As String
    ''' <summary>
    ''' Lines of the current tag file stored from index 1, with index 0 left empty, so UBound equals
    ''' the line count.
    ''' </summary>
    Dim TagsScored As String()
    Dim TagA1 As String()
    Dim TagA2 As String()
    Dim TagA3 As String()
    Dim TagA4 As String()
    Dim TagA5 As String()
    Dim AfterFinishError As String
    Dim CompareTag As String()
    ''' <summary>
    ''' One-based copy of TagsScored that CompressToShrink reads.
    ''' </summary>
    Dim SwapList As String()
    Dim FinalScoreA As String
    Dim FinalScoreB As String
    ''' <summary>
    ''' Working list built by CompressToShrink from SwapList, then reused by FindTheDifference as
    ''' the only input AddThisTag reads.
    ''' </summary>
    Dim ShrinkList As String()
    ''' <summary>
    ''' Condensed results of up to five matching tag files, filled in the order the files are found;
    ''' an upper bound of 0 marks a slot as free.
    ''' </summary>
    Dim ShrinkListA As String()
    Dim ShrinkListB As String()
    Dim ShrinkListC As String()
    Dim ShrinkListD As String()
    Dim ShrinkListE As String()
    Dim DifferenceFound As Boolean
    Dim FirstTime As Boolean
    ''' <summary>
    ''' Stays False until the end of Form_Load, so size changes before then leave the height alone.
    ''' </summary>
    Dim FormJustLoaded As Boolean
    ''' <summary>
    ''' Text from the first "(" of the selected entry onward; empty when the entry has no "(", in
    ''' which case files are matched by team alone.
    ''' </summary>
    Dim CourseString As String

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Example: at the load width the ratio is 1 and the factor is 1.02 - 0.0196 - 0.004 =
            ' 0.9964; at double width it is 1.02 - 0.0392 - 0.016 = 0.9648, so height grows a
            ' little slower than width.
            Dim SizeRatio = Me.Width / FirstWidth
            Dim SizeCoord = SizeRatio
            Me.Height = Me.Width * MyRatio * (1.02 - 0.0196 * SizeCoord - 0.004 * SizeCoord ^ 2)
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        Dim B As String
        Dim Length As Integer
        Dim Position As Integer
        Dim STRG1 As String
        ' Both values are taken before the width is scaled below, so they reflect the designed
        ' size.
        MyRatio = Me.Height / Me.Width
        FirstWidth = Me.Width
        ' Starts the print buffer empty, so Command3 has nothing to send until a comparison runs.
        ReDim WRITEFILE(0)
        STRG1 = DiscrepancyList
StartReader:
        Length = Len(STRG1)
        ' Each pass takes the text before the next comma as an item and keeps the rest; for
        ' example "12(A),14(B)," gives "12(A)" and "14(B)", while any text after the last comma is
        ' dropped.
        Position = InStr(1, STRG1, ",", CompareMethod.Text)
        If Position = 0 Then
            GoTo Endreader
        End If
        B = Microsoft.VisualBasic.Left(STRG1, Position - 1)
        STRG1 = Microsoft.VisualBasic.Right(STRG1, Length - Position)
        List1.Items.Add(B)
        GoTo StartReader
Endreader:
        ' Selecting the first item lets Command1 run without the user picking a row.
        If List1.Items.Count > 0 Then List1.SelectedIndex = 0
        ' Set before the width change, so the SizeChanged handler fits the height to the scaled
        ' width.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
    End Sub

    Private Sub List1_DblClickHandler(sender As Object, e As EventArgs) Handles List1.PreviewMouseDoubleClick
        List1_DblClick()
    End Sub

    Private Sub List1_DblClick()
        ' With ERRORTRAP set, errors don't stop the routine; Err is checked at the end and logged
        ' through ADDtoLOG under the SUBMESSAGE name, as in the other routines here.
        If ERRORTRAP Then On Error Resume Next
        Dim Place As Integer = List1.SelectedIndex
        Command1_Click()
        ' Running the comparison may leave a different row selected, so the clicked row is
        ' selected again.
        If Place <> List1.SelectedIndex Then List1.SelectedIndex = Place
        SUBMESSAGE = "Discrepancy_List1_DblClick"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub

    Private Sub Command1_Click()
        Dim Place As Integer
        If ERRORTRAP Then On Error Resume Next
        ' Nothing to compare when the list is empty.
        If List1.Items.Count < 1 Then Exit Sub
        BYTE0 = ""
        ' BYTE0 carries the chosen entry into FindScoredTeams, which reads it instead of taking a
        ' parameter.
        BYTE0 = List1.SelectedItem.ToString
        Place = List1.SelectedIndex
        AfterFinishError = ""
        ' Cleared here, so FindTheDifference shows the result window and the print button.
        HIDE_DISCREPANCIES = False
        If BYTE0 <> "" Then
            FindTheDifference()
            ' The selection is set back only when the chosen row is not the last one.
            If Place < List1.Items.Count - 1 Then List1.SelectedIndex = Place
        End If
        SUBMESSAGE = "Discrepancy_Command1_Click"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub

    Private Sub Command2_Click()
        Close()
    End Sub

    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub

    Private Sub Command3_Click()
        Dim B As Integer
        If ERRORTRAP Then On Error Resume Next
        ' Lines are sent from index 1 to the upper bound, skipping slot 0, with STORERESULTS set
        ' first.
        ReDim DEBUGPRINTLINES(0)
        STORERESULTS = True
        B = UBound(WRITEFILE)
        I = 1
PrintLines1:
        If I > B Then GoTo LastPrintLine1
        SENDPRINT(WRITEFILE(I))
        I = I + 1
        GoTo PrintLines1
LastPrintLine1:
        ENDPRINT()
        DoDummyPrint()
        ReDim DEBUGPRINTLINES(0)
        ' Hidden after printing; FindTheDifference shows it again on the next comparison.
        Command3.Visibility = Visibility.Hidden
        SUBMESSAGE = "Discrepancy_Command3_Click"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Form_ActivateHandler() Handles MyBase.Activated
        Form_Activate()
    End Sub

    Private Sub Form_Activate()
        ' Clears the flag that the message boxes in this form set before they are shown.
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
        End If
    End Sub

    Private Sub FindTheDifference()
        Dim B As Integer
        Dim STRG1 As String
        If ERRORTRAP Then On Error Resume Next
        ' Must run first, since it fills the ShrinkList arrays read below.
        FindScoredTeams()
        ReDim WRITEFILE(0)
        ReDim DISPLAYLINES(0)
        'Reconstruct a simple list with less information and
        'allowing it to be deductable by comparing.
        If UBound(ShrinkListA) < 7 Then
            Exit Sub
        End If
        ' The heading keeps the first and third tab fields of the first line and drops the second,
        ' so "A", "B", "C" becomes "A", two tabs, then "C"; this relies on each StripToTab call
        ' leaving the next field of CURRENT_LINE in BYTE0.
        CURRENT_LINE = ShrinkListA(1)
        StripToTab()
        STRG1 = BYTE0 & vbTab
        StripToTab()
        BYTE2 = BYTE0
        StripToTab()
        CURRENT_LINE = STRG1 + vbTab + BYTE0
        LINEOUT()
        ' The second line of the first file is copied unchanged.
        CURRENT_LINE = ShrinkListA(2)
        LINEOUT()
        CURRENT_LINE = "________________________________________________________"
        LINEOUT()
        ' Each filled list is copied into ShrinkList because AddThisTag reads only that array; a
        ' list with six or fewer entries is skipped.
        If UBound(ShrinkListA) > 6 Then
            ReDim ShrinkList(UBound(ShrinkListA))
            B = UBound(ShrinkList)
            For I = 1 To B
                ShrinkList(I) = ShrinkListA(I)
            Next I
            AddThisTag()
        End If
        If UBound(ShrinkListB) > 6 Then
            ReDim ShrinkList(UBound(ShrinkListB))
            B = UBound(ShrinkList)
            For I = 1 To B
                ShrinkList(I) = ShrinkListB(I)
            Next I
            AddThisTag()
        End If
        If UBound(ShrinkListC) > 6 Then
            ReDim ShrinkList(UBound(ShrinkListC))
            B = UBound(ShrinkList)
            For I = 1 To B
                ShrinkList(I) = ShrinkListC(I)
            Next I
            AddThisTag()
        End If
        If UBound(ShrinkListD) > 6 Then
            ReDim ShrinkList(UBound(ShrinkListD))
            B = UBound(ShrinkList)
            For I = 1 To B
                ShrinkList(I) = ShrinkListD(I)
            Next I
            AddThisTag()
        End If
        If UBound(ShrinkListE) > 6 Then
            ReDim ShrinkList(UBound(ShrinkListE))
            B = UBound(ShrinkList)
            For I = 1 To B
                ShrinkList(I) = ShrinkListE(I)
            Next I
            AddThisTag()
        End If
        ' Command1 clears HIDE_DISCREPANCIES before calling, so this branch runs from the button
        ' and double-click; the display gets this form as its caller and printing becomes
        ' available.
        If HIDE_DISCREPANCIES = False Then
            SHOWDISPLAY()
            DISPLAYOBJECT.Callingform = Me
            Command3.Visibility = Visibility.Visible
        End If
        SUBMESSAGE = "Discrepancy_FindTheDifference"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub


    Private Sub FindScoredTeams()
        Dim B As Integer
        Dim Place As Integer
        Dim CurrentFile As String
        Dim CurrentFilePath As String
        Dim CurrentTeam As String
        Dim ReadList As String
        If ERRORTRAP Then On Error Resume Next
        ' All lists are reset first, so after any early exit FindTheDifference finds ShrinkListA
        ' too short and writes nothing.
        ReDim TagsScored(0)
        ReDim ShrinkListA(0)
        ReDim ShrinkListB(0)
        ReDim ShrinkListC(0)
        ReDim ShrinkListD(0)
        ReDim ShrinkListE(0)
        If BYTE0 = "" Then
            Exit Sub
        End If
        DIRNAME = "ScoredTags"
        DoesDirectoryExist()
        If DIREXISTS = False Then
            Exit Sub
        End If
        LocalTeam = BYTE0 'Get the team selected from the list box, a number and [abbreviation etc].
        CourseString = ""
        ' Dir on the folder with the Directory attribute returns its name only when it exists, a
        ' second check before listing files.
        CurrentFile = FileSystem.Dir(PARENTPATH & "\ScoredTags", FileAttribute.Directory)
        If CurrentFile <> "ScoredTags" Then Exit Sub
        'Separate the team index number from the abreviation, etc.
        Place = InStr(1, BYTE0, "(")
        ' Example: "12(Blue)" gives LocalTeam "12" and CourseString "(Blue)".
        If Place <> 0 Then
            CourseString = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - Place + 1)
            LocalTeam = Microsoft.VisualBasic.Left(BYTE0, Place - 1)
        End If

        For Each CurrentFilePath In System.IO.Directory.GetFiles(PARENTPATH & "\ScoredTags")
            CurrentFile = CurrentFilePath
            Place = InStrRev(CurrentFilePath, "\")
            CurrentTeam = Microsoft.VisualBasic.Right(CurrentFilePath, Len(CurrentFilePath) - Place)
            ' The team part of a file name is everything before its first "_", or the whole name
            ' if it has none, so "12_x" gives "12".
            Place = InStr(CurrentTeam, "_", CompareMethod.Text)
            BYTE2 = CurrentTeam
            If Place <> 0 Then
                BYTE2 = Microsoft.VisualBasic.Left(CurrentTeam, Place - 1)
            End If
            If BYTE2 = LocalTeam Then
                If CourseString = "" Then
                Else
                    ' With a course given, the file name must contain it from character 10 on;
                    ' files that don't are skipped, and a message appears only when the name has
                    ' no "(" at all.
                    Place = InStr(10, CurrentTeam, CourseString, CompareMethod.Text)
                    If Place = 0 Then
                        Place = InStr(1, CurrentTeam, "(", CompareMethod.Text)
                        If Place = 0 Then
                            MESSAGEACTIVE = True
                            MsgBox("File " & "ScoredTags\" & CurrentTeam & " can't be found.")
                        End If
                        Continue For
                    End If
                End If
                ReadList = PARENTPATH & "\ScoredTags\" & CurrentTeam
                'Read all the lines into an array, dim of the array not required yet.
                ReDim TagsScored(0)
                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, ReadList, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                Do While Not EOF(READFILENUMBER)
                    CURRENT_LINE = LineInput(READFILENUMBER)
                    ReDim Preserve TagsScored(UBound(TagsScored) + 1)
                    TagsScored(UBound(TagsScored)) = CURRENT_LINE
                Loop
                FileClose(READFILENUMBER)
                ' The copy keeps slot 0 empty, matching the one-based reads in CompressToShrink.
                ReDim SwapList(UBound(TagsScored))
                B = UBound(TagsScored)
                For I = 1 To B
                    SwapList(I) = TagsScored(I)
                Next I
                'The next command compresses to ShrinkList.  and ShrinkList is a first trim to relavent scores
                'for all teams on that course.
                CompressToShrink()
                ' A file with no lines leaves TagsScored at upper bound 0 and is not stored.
                If UBound(TagsScored) <> 0 Then
                    ' The condensed list goes to the first free slot from A to E, in the order
                    ' GetFiles returns the files; a sixth match shows a message and stops without
                    ' reading further files.
                    If UBound(ShrinkListA) = 0 Then
                        ReDim ShrinkListA(UBound(ShrinkList))
                        B = UBound(ShrinkList)
                        For I = 1 To B
                            ShrinkListA(I) = ShrinkList(I)
                        Next I
                    ElseIf UBound(ShrinkListB) = 0 Then
                        ReDim ShrinkListB(UBound(ShrinkList))
                        B = UBound(ShrinkList)
                        For I = 1 To B
                            ShrinkListB(I) = ShrinkList(I)
                        Next I
                    ElseIf UBound(ShrinkListC) = 0 Then
                        ReDim ShrinkListC(UBound(ShrinkList))
                        B = UBound(ShrinkList)
                        For I = 1 To B
                            ShrinkListC(I) = ShrinkList(I)
                        Next I
                    ElseIf UBound(ShrinkListD) = 0 Then
                        ReDim ShrinkListD(UBound(ShrinkList))
                        B = UBound(ShrinkList)
                        For I = 1 To B
                            ShrinkListD(I) = ShrinkList(I)
                        Next I
                    ElseIf UBound(ShrinkListE) = 0 Then
                        ReDim ShrinkListE(UBound(ShrinkList))
                        B = UBound(ShrinkList)
                        For I = 1 To B
                            ShrinkListE(I) = ShrinkList(I)
                        Next I
                    Else
                        MESSAGEACTIVE = True
                        MsgBox("Only five Tags per team can be compared.")
                        Exit Sub
                    End If
                End If
            End If
        Next
        ' No stored list means no file matched the team and course, or none had any lines.
        If UBound(ShrinkListA) = 0 Then
            MESSAGEACTIVE = True
            MsgBox("Team number " & LocalTeam & " doesn't exist, or not scored.")
        End If
        CurrentFile = FileSystem.Dir(PARENTPATH & "\", FileAttribute.Directory)
        SUBMESSAGE = "Discrepancy_FindScoredTeams"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Sub StatusFromDisplay()
    End Sub


    Private Sub CompressToShrink()
        Dim Place As Integer
        Dim STRG4 As String
        Dim C As Integer
        If ERRORTRAP Then On Error Resume Next
        'This first section will remove tag line, and drop removes X number of lines, legs, overs, unders.
        ReDim ShrinkList(2)
        ShrinkList(1) = SwapList(1)
        ShrinkList(2) = SwapList(2)
        C = UBound(SwapList)
        For I = 5 To C
            'Set loop for scanning lines.
            CURRENT_LINE = SwapList(I)
            ' The punch table ends at a blank line or at an "END" row, which is kept as the marker
            ' AddThisTag searches for.
            If CURRENT_LINE = "" Then Exit For
            StripToTab()
            If BYTE0 = "END" Then
                ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
                ShrinkList(UBound(ShrinkList)) = BYTE0
                Exit For
            End If
            BYTE4 = BYTE0
            StripToTab()
            BYTE5 = BYTE0
            StripToTab()
            BYTE6 = BYTE0
            ' Rows with an empty third field are dropped, as are rows whose CURRENT_LINE still
            ' holds "closure" from character 10 on after three fields are taken; kept rows are
            ' rebuilt from those three fields.
            If BYTE6 <> "" Then
                Place = InStr(10, CURRENT_LINE, "closure", CompareMethod.Text)
                If Place = 0 Then
                    ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
                    ShrinkList(UBound(ShrinkList)) = BYTE4 & vbTab & BYTE5 & vbTab & BYTE6
                End If
            End If
        Next I
ReadInteger:
        I = I + 1
        If I > UBound(SwapList) Then GoTo EndCompress
        CURRENT_LINE = SwapList(I)
        StripToTab()
        'Pick up the bonus as being separate and before any comments that involve punches.
        '"Punches not scored" must appear first.
        Place = InStr(1, CURRENT_LINE, "AddedPunch", CompareMethod.Text)
        If Place <> 0 Then
            StripToTab()
            STRG4 = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 10)
            StripToTab()
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = "Added" & vbTab & STRG4 & vbTab & BYTE0
        End If
        ' The same pattern for bonus: 5 characters, the length of "bonus", are cut from the field
        ' and the rest of the line follows as the third column.
        Place = InStr(1, CURRENT_LINE, "bonus", CompareMethod.Text)
        If Place <> 0 Then
            StripToTab()
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = "Bonus" & vbTab & Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 5) & vbTab & CURRENT_LINE
        End If
        ' StripToTab has consumed CURRENT_LINE, so the raw line is reloaded before the next test.
        CURRENT_LINE = SwapList(I)
        If Microsoft.VisualBasic.Left(CURRENT_LINE, 4) = "Some" Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = "Punches not scored by other Tags"
            'The next two lines are the punch list to follow.
            I = I + 1
            If I > UBound(SwapList) Then GoTo EndCompress
            CURRENT_LINE = SwapList(I)
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
            I = I + 1
            If I > UBound(SwapList) Then GoTo EndCompress
            CURRENT_LINE = SwapList(I)
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
        End If
        CURRENT_LINE = SwapList(I)
        Place = InStr(1, CURRENT_LINE, "Points Scored.", CompareMethod.Text)
        If Place <> 0 Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
            I = I + 1
            If I > UBound(SwapList) Then GoTo EndCompress
            CURRENT_LINE = SwapList(I)
            ' Lines holding "No" or "Nil" are stored as empty strings, so each group keeps its
            ' three entries in fixed positions.
            If InStr(1, CURRENT_LINE, "No", CompareMethod.Text) <> 0 Then
                CURRENT_LINE = ""
            End If
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
            I = I + 1
            If I > UBound(SwapList) Then GoTo EndCompress
            CURRENT_LINE = SwapList(I)
            If InStr(1, CURRENT_LINE, "Nil", CompareMethod.Text) <> 0 Then
                CURRENT_LINE = ""
            End If
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
            I = I + 1
            If I > UBound(SwapList) Then GoTo EndCompress
            CURRENT_LINE = SwapList(I)
        End If
        ' After a Points Scored group this test runs on the line following its three lines, and
        ' the loop then moves past that line.
        Place = InStr(1, CURRENT_LINE, "FINAL SCORE", CompareMethod.Text)
        If Place <> 0 Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
        End If
        GoTo ReadInteger
        'Collect the start and end times.
ReadTime:
        I = I + 1
        If I > UBound(SwapList) Then GoTo EndCompress
        CURRENT_LINE = SwapList(I)
        Place = InStr(1, CURRENT_LINE, "Time on", CompareMethod.Text)
        If Place <> 0 Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
        End If
        Place = InStr(1, CURRENT_LINE, "Points Scored", CompareMethod.Text)
        If Place = 0 Then GoTo ReadTime
        Place = InStr(1, CURRENT_LINE, "(Ignores", CompareMethod.Text)
        If Place <> 0 Then
            AfterFinishError = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - Place + 1)
        End If
        I = I + 1
        CURRENT_LINE = SwapList(I)
        If InStr(1, CURRENT_LINE, "no time penalty", CompareMethod.Text) = 0 Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = CURRENT_LINE
        End If
        I = I + 1
        CURRENT_LINE = SwapList(I)
        StripToTab()
        If Val(BYTE0) <> 0 Then
            ReDim Preserve ShrinkList(UBound(ShrinkList) + 1)
            ShrinkList(UBound(ShrinkList)) = "Manual" & vbTab & "Adjust" & vbTab & BYTE0
        End If
EndCompress:
        SUBMESSAGE = "Discrepancy.CompressToShrink"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Public Sub StartReader()

    End Sub

    ''' <summary>
    ''' Writes one tag's section from ShrinkList through LineOut: a blank line, a heading, another
    ''' blank line, then every entry after the "END" marker, closed by a rule line.
    ''' </summary>
    Private Sub AddThisTag()
        Dim Reduction As String
        Dim B As Integer
        Dim BB As Integer
        If ERRORTRAP Then On Error Resume Next
        CURRENT_LINE = ""
        LINEOUT()
        ' The heading is two tabs, the first field and a tab, then at most 13 characters of the
        ' second field.
        CURRENT_LINE = ShrinkList(1)
        StripToTab()
        Reduction = BYTE0 & vbTab
        StripToTab()
        BYTE0 = Microsoft.VisualBasic.Left(BYTE0, 13)
        CURRENT_LINE = vbTab & vbTab & Reduction & BYTE0
        LINEOUT()
        CURRENT_LINE = ""
        LINEOUT()
        ' Scanning starts at entry 3 and leaves B one past the first entry starting with "END";
        ' with no such entry B ends at UBound + 1 and the loop below writes nothing.
        B = 3
BeginScan:
        If B > UBound(ShrinkList) Then GoTo FindNumber
        B = B + 1
        If Microsoft.VisualBasic.Left(ShrinkList(B - 1), 3) <> "END" Then GoTo BeginScan
FindNumber:
        For BB = B To UBound(ShrinkList)
            CURRENT_LINE = ShrinkList(BB)
            ' A line starting "Your" holds the reduction after its first 31 characters and the
            ' next entry holds the net score; the original is their sum, so 20 and 150 give "Net
            ' score reduced by 20 points, from 170 to 150".
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 4) = "Your" Then
                CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 31)
                GetDelimitedText()
                BYTE2 = BYTE0
                CURRENT_LINE = ShrinkList(BB + 1)
                GetDelimitedText()
                BYTE3 = CStr(Val(BYTE0) + Val(BYTE2))
                CURRENT_LINE = "    Net score reduced by " & BYTE2 & " points, from " & BYTE3 & " to " & BYTE0
            End If
            ' Every entry is written, the rebuilt text in place of its "Your" line; the entry
            ' after it is still written unchanged on the next pass.
            LINEOUT()
        Next BB
        CURRENT_LINE = "________________________________________________________"
        LINEOUT()
        SUBMESSAGE = "Discrepancy.AddThisTag"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' LineOut takes its text from CURRENT_LINE, so callers set that first; each line goes both to
    ''' the write-file buffer and to the display lines.
    ''' </summary>
    Private Sub LineOut()
        LINECONTENTS = CURRENT_LINE
        Print2WriteFile()
        ADD_DISPLAYLINES()
    End Sub
End Class
