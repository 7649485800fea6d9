' Edits and stores the course list for an event and reads and writes it in TagReader_Options.txt.
' LoadTagReaderOptions fills the shared CourseInfo array and List3, where List3 item k matches
' CourseInfo(k + 1) and "New" is always the last item. Typing in Text4 re-centres the caption and
' switches between chain/total mode and ordinary-course mode. ReadDisplay2Store writes the edited
' display line back into CourseInfo(CourseIndex), and for chain or total courses it first works
' out the time span of the member courses. SaveTagReaderOptions writes the file again and makes
' CourseInfoOld a copy of what it wrote.
Imports System.IO
Imports System.Windows.Controls
Imports WpfRogaineSCORE.Code

Partial Public Class EventSetup
    Inherits System.Windows.Window

#Region "Globals"

#End Region
#Region "Edit Course"
    ''' <summary>
    ''' Centres the trimmed name in a 30-character caption. For "Course A" (8 chars), Start =
    ''' Fix((30 - 8) / 2) = 11, so 11 spaces go on each side, giving 30 chars. A name of 30 or more
    ''' chars gets no padding.
    ''' </summary>
    Private Sub Text4_KeyUp(ByVal KeyCode As Integer, ByVal Shift As Integer)
        ' When ERRORTRAP is set, runtime errors do not stop this routine, and the Err check below
        ' logs them. That check only runs on the branch where the name is not "New" or empty.
        If ERRORTRAP = True Then On Error Resume Next
        Const STARTINGPOSITION = 30
        Dim Temp1 As String
        Dim Temp2 As String
        Dim Start As Integer
        Dim Charnum As Integer

        ' The old caption is put into the shared CURRENT_LINE before GetDelimitedText runs, and
        ' then the caption is overwritten.
        CURRENT_LINE = Me.Frame3Text.Content.ToString
        GetDelimitedText()
        Temp1 = Trim(Text4.Text)
        Charnum = Len(Temp1)
        Start = 0
        If Charnum < STARTINGPOSITION Then Start = Fix((STARTINGPOSITION - Charnum) / 2)
        Temp2 = Strings.Left("                              ", Start)
        Me.Frame3Text.Content = Temp2 & Temp1 & Temp2


        ' "New" in any case, or an empty name, hides Command6 and skips the mode switch.
        If UCase(Text4.Text) = "NEW" Or Text4.Text = "" Then
            Me.Command6.Visibility = System.Windows.Visibility.Hidden
        Else
            ' Names whose first five characters are CHAIN or TOTAL, in any case, enter chain mode.
            ' ShowChains runs only on the change from False to True, so more key presses do not
            ' run it again.
            If Strings.Left(UCase(Text4.Text), 5) = "CHAIN" Or Strings.Left(UCase(Text4.Text), 5) = "TOTAL" Then
                If TotalChain = False Then
                    TotalChain = True
                    ShowChains()
                End If


            Else
                ' An ordinary name leaves chain mode, empties both lists, cuts List2Shadow down to
                ' one element and shows Frame3 in place of Frame8. OldText4 keeps the upper-cased
                ' first five characters.
                TotalChain = False
                List1.Items.Clear()
                List2.Items.Clear()
                ReDim List2Shadow(0)
                Me.Frame8.Visibility = System.Windows.Visibility.Hidden
                Me.Frame3.Visibility = System.Windows.Visibility.Visible
                HasCourseChanged()
                OldText4 = Strings.Left(UCase(Text4.Text), 5)

            End If

            SUBMESSAGE = "EventSetup.Text4_KeyUp"
            If Err.Number <> 0 Then
                ADDtoLOG()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The key event arguments are not used. Shift is set to 0 and the shared KeyCode is passed on,
    ''' so all that happens is HasCourseChanged.
    ''' </summary>
    Private Sub Text7_KeyUpHandler(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Text7.KeyUp
        Shift = 0
        Call Text7_KeyUp(KeyCode, Shift)
    End Sub
    Private Sub Text7_KeyUp(ByVal KeyCode As Integer, ByVal Shift As Integer)
        'Here if box 30 second text
        HasCourseChanged()
    End Sub
    ''' <summary>
    ''' Commits the display into CourseInfo(CourseIndex). HoldLine keeps the whole line while the
    ''' shared parse state is used again several times below.
    ''' </summary>
    Private Sub ReadDisplay2Store()
        If ERRORTRAP = True Then On Error Resume Next

        ReadDisplay2Current()
        HoldLine = CURRENT_LINE
        StripToTab()
        GetTabDelimitedText()
        ' A line whose parsed field reads "New" is not stored.
        If BYTE0 = "New" Then Exit Sub

        Dim HoldString As String
        Dim HoldName As String
        Dim StartName As String
        Dim ChainLine As String
        Dim StartPos As Integer
        Dim EndPos As Integer
        Dim HoldStart As Date
        Dim HoldFinish As Date
        Dim AllLines As Long
        Dim OldString As String
        Dim NewString As String

        HoldName = BYTE0
        ' When the index is past the end, or chain mode is on, one empty slot is added to
        ' CourseInfo and one more "New" item to List3. Chain mode is then turned off.
        If CourseIndex > UBound(CourseInfo) Or TotalChain = True Then
            ReDim Preserve CourseInfo(UBound(CourseInfo) + 1)
            CourseInfo(UBound(CourseInfo)) = ""
            Me.List3.Items.Add("New")
            TotalChain = False
        End If
        Me.Command1.Visibility = System.Windows.Visibility.Hidden
        ' The line is stored only if it changed. The List3 item at LastListIndex is removed and
        ' added back with the Text4 name, so it keeps its position.
        If HoldLine <> CourseInfo(CourseIndex) Then
            'THE DATA HAS CHANGED
            CourseInfo(CourseIndex) = HoldLine
            CheckForStoreChanges()
            Me.Information.Visibility = System.Windows.Visibility.Hidden
            Me.List3.Items.RemoveAt(LastListIndex)
            Me.List3.Items.Insert(LastListIndex, Text4.Text)
            Me.List3.UpdateLayout()
        End If
        StartName = HoldName
        CURRENT_LINE = HoldLine
        StripToTab() 'REMOVE INDEX
        StripToTab() 'REMOVE NAME
        StripToTab() 'REMOVE SOURCE
        StripToTab() 'REMOVE WINDOW
        ' For chain/total names, HoldString gathers the member course names as ",A,B,". A leading
        ' comma lets InStr match whole names only. Fields with a backslash are skipped. Gathering
        ' stops at a field starting with "=" or at the end of the line.
        If UCase(Strings.Left(StartName, 5)) = "CHAIN" Or UCase(Strings.Left(StartName, 5)) = "TOTAL" Then
            HoldString = ","
            StripToTab() 'REMOVE NAME
            StripToTab() 'REMOVE COURSESELECTED 0,1
            StripToTab() 'REMOVE INDEX
            StripToTab() 'REMOVE SOURCE
            StripToTab() 'REMOVE START
            StripToTab() 'REMOVE FINISH
            Do
                If CURRENT_LINE = "" Then Exit Do
                StripToTab()
                If Strings.Left(BYTE0, 1) = "=" Then Exit Do
                If InStr(BYTE0, "\") = 0 Then HoldString = HoldString & BYTE0 & ","
            Loop
            OldString = ""
            NewString = ""
            HoldStart = Nothing 'FIRST COURSE START TIME
            'GET STARTING TIME FOR FIRST TOTAL CHECKPOINT

            For StartPos = 0 To List3.Items.Count - 1
                'STARTPOS IS COURSE NUMBER = INDEX
                'GET NAME OF COURSE
                CURRENT_LINE = List3.Items(StartPos).ToString()
                StripToTab() 'REMOVE INDEX
                BYTE3 = BYTE0 'NAME OF COURSE
                If InStr(HoldString, "," & BYTE0 & ",") <> 0 Then
                    'GET DATA FROM COURSEINFO
                    'GET STARTING TIME FOR FIRST COURSE
                    'GET FINISH TIME FOR LAST COURSE
                    CURRENT_LINE = CourseInfo(StartPos + 1)
                    ' The next lines read CourseLineStart and CourseLineFinish as the times of
                    ' this member course.
                    CourseTimes(CURRENT_LINE)
                    'SORT FOR LOWER START TIME OF FIRST COURSE IN CHAIN SET
                    If HoldStart <> Nothing Then
                        AllLines = DateDiff(DateInterval.Second, HoldStart, CourseLineStart)
                        If AllLines < 0 Then
                            OldString = OldString & "ERROR. Course " & BYTE3 & " starts earlier than previous course " & NewString & " in " & StartName & vbCrLf
                            HoldStart = CourseLineStart
                        End If
                        'SORT FOR HIGHEST FINISH FOR LAST COURSE IN CHAIN SET
                        AllLines = DateDiff(DateInterval.Second, HoldFinish, CourseLineFinish)
                        If AllLines > 0 Then HoldFinish = CourseLineFinish
                        NewString = BYTE3
                    Else
                        HoldStart = CourseLineStart
                        HoldFinish = CourseLineFinish
                        NewString = BYTE3
                    End If
                    ' The running span is written back after each member, so after the loop
                    ' CourseLineStart and CourseLineFinish hold the span of the whole chain.
                    CourseLineStart = HoldStart
                    CourseLineFinish = HoldFinish
                End If
            Next StartPos
            ' Builds the chain line again from HoldLine. Name and source are kept, start and
            ' finish become the computed span, and the fields stripped at 171, 173 and 175 are
            ' copied. The field stripped at 177 is not copied; the computed duration text is put
            ' in its place.
            CURRENT_LINE = HoldLine
            StripToTab() 'REMOVE INDEX
            ChainLine = BYTE0 'NAME
            StripToTab() 'REMOVE SOURCE
            ChainLine = ChainLine + vbTab + BYTE0
            StripToTab() 'REMOVE COURSESTART
            ChainLine = ChainLine & vbTab & CourseLineStart.ToString
            StripToTab() 'REMOVE COURSEEND
            ChainLine = ChainLine & vbTab & CourseLineFinish.ToString
            StripToTab() 'REMOVE DURATION
            ChainLine = ChainLine & vbTab & BYTE0
            StripToTab() 'REMOVE MEDIUM
            ChainLine = ChainLine & vbTab & BYTE0
            StripToTab() 'REMOVE LENGTH
            ChainLine = ChainLine & vbTab & BYTE0
            StripToTab() 'REMOVE STARTTYPE
            ' For 08:30 to 13:00 this gives 16200 seconds. Seconds2DuratonText turns it into
            ' TIMEINTEXT, which is also shown in Label6.
            DURATIONSECONDS = DateDiff(DateInterval.Second, CourseLineStart, CourseLineFinish)
            Seconds2DuratonText()
            ChainLine = ChainLine & vbTab & Trim(TIMEINTEXT) 'DURATION
            Me.Label6.Text = Trim(TIMEINTEXT)
            StripToTab() 'REMOVE POSSIPUNCHES
            ChainLine = ChainLine & vbTab & BYTE0
            StripToTab() 'REMOVE POSSITIMES
            ChainLine = ChainLine & vbTab & BYTE0
            'BUILD THE TAB DELIMITED LIST OF COURSES
            HoldString = Right(HoldString, Len(HoldString) - 1)
            HoldName = vbTab
            Do
                If HoldString = "" Then Exit Do
                EndPos = InStr(HoldString, ",")
                HoldName = HoldName & Strings.Left(HoldString, EndPos - 1) & vbTab
                HoldString = Right(HoldString, Len(HoldString) - EndPos)
            Loop
            ChainLine = ChainLine + HoldName
            'STRIP TO = SIGN
            'WRITE THE REST OF CURRENTLINE
            Do
                If Strings.Left(CURRENT_LINE, 1) = "=" Then Exit Do
                If CURRENT_LINE = "" Then Exit Do
                StripToTab()
            Loop
            ChainLine = ChainLine & CURRENT_LINE
            ' MESSAGEACTIVE makes Form_Activate ignore the activation that follows the message
            ' box. Cancel (2) leaves CourseInfo holding HoldLine, not the recomputed chain line.
            If OldString <> "" Then
                MESSAGEACTIVE = True
                Reply = MsgBox(OldString, vbInformation + vbOKCancel + vbDefaultButton2, "COURSE NEEDS UPDATING.")
                If Reply = 2 Then Exit Sub
            End If
            CourseInfo(CourseIndex) = ChainLine
        End If
        SUBMESSAGE = "EventSetup.ReadDisplay2Store"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
#End Region
#Region "Set Defaults"

    ''' <summary>
    ''' Both arrays are reset to index 0 and index 1. Index 0 is never written to the file, and
    ''' index 1 holds the default course.
    ''' </summary>
    Private Sub LoadTagReaderOptions()
        If ERRORTRAP = True Then On Error Resume Next
        ReDim CourseInfo(1)
        ReDim CourseInfoOld(1)

        TagReader_Options_Exists = False

        FILEOPENED = False

        Dim InText As String
        Dim OHDEAR As String
        Dim HoldDate As Date

        Dim ClassFileNameTXT As String = "TagReader_Options.txt"

        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & ClassFileNameTXT) Then
            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, PARENTPATH & "\" & "TagReader_Options.txt", OpenMode.Input)
            FILEOPENED = True
        Else
            MESSAGEACTIVE = True
            MsgBox("Can't find TagReader_Options.txt. Loading defaults.")
        End If

        'Must load defaults b4 checking if file open
        'Defaults
        PaperSize = "A4"
        Orientation = "Portrait"
        LinesPerPage = "74"
        MyDefaultFont = "Lucida Console"
        LocalFontSize = "8"
        LineMaxLength = 100

        'Must reinitialise EventSetup List3 also
        List3.Items.Clear()
        ' With no file, the default course is taken from the display controls, and Label17 is set
        ' one day after WINDOWPICKER.
        If FILEOPENED = False Then
            Text2.Text = "10"
            Text7.Text = "30"
            Text4.Text = "Default Course 0"
            List3.Items.Add("Default Course 0")
            List3.Items.Add("New")

            Label16.Content = WINDOWPICKER.ToString
            HoldDate = DateAdd(DateInterval.Day, 1, WINDOWPICKER)
            Label17.Content = HoldDate.ToString

            ReadDisplay2Current()
            CourseInfo(1) = CURRENT_LINE
        Else
            TagReader_Options_Exists = True

            CURRENT_LINE = ""
            ' An empty file is closed and the routine exits. List3 stays empty because it was
            ' cleared above.
            If EOF(READFILENUMBER) = False Then
                CURRENT_LINE = LineInput(READFILENUMBER)
                InText = CURRENT_LINE
            Else
                FileClose(READFILENUMBER)
                MESSAGEACTIVE = True
                MsgBox("Tagreader_Options file is empty. Run Event Setup.")
                Exit Sub
            End If

            ' Each of the six tab fields on the first line replaces its default only when it is
            ' not empty. LineMaxLength goes through Val, so text that is not a number gives 0.
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then PaperSize = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then Orientation = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LinesPerPage = STRIPPEDSTRING 'Contains LINESPERPAGE
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then MyDefaultFont = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LocalFontSize = STRIPPEDSTRING
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LineMaxLength = Val(STRIPPEDSTRING)

            ' The second line is the default course. Its first field is kept and its second field
            ' is replaced by the fixed name "Default Course 0" before it goes into both arrays.
            CURRENT_LINE = ""
            If EOF(READFILENUMBER) = False Then CURRENT_LINE = LineInput(READFILENUMBER)
            OHDEAR = CURRENT_LINE ''Name & Options(b4 the equals sign)
            ShowCourseInfo() 'ExtractXXX on CURRENT_LINE

            CURRENT_LINE = OHDEAR
            StripToTab() 'Strip out Name, b4 =
            BYTE2 = BYTE0 'Contains Name b4 =

            StripToTab() 'Strips the = , returns Default b4 =
            CURRENT_LINE = BYTE2 & vbTab & "Default Course 0" & vbTab & CURRENT_LINE
            CURRENT_LINE_TRIM()
            CourseInfo(1) = CURRENT_LINE
            CourseInfoOld(1) = CURRENT_LINE
            CourseIndex = 1
            Strip1Tab()
            Strip1Tab()
            GetTabDelimitedText()
            BYTE0 = NZtoAussie(BYTE0)

            CURRENT_LINE = CourseInfo(1)

            ' The List3 label is the stored name, or "Default Course 0" when that field is empty.
            ' The display line is then built again with that name.
            StripToTab() 'Strips the 0
            BYTE2 = BYTE0 & vbTab 'Contains 0 or 1 as text
            StripToTab() 'Strips the Default Course 0 Name
            If BYTE0 = "" Then
                List3.Items.Add("Default Course 0")
            Else
                List3.Items.Add(BYTE0)
            End If
            BYTE0 = BYTE0 & vbTab
            If BYTE0 = vbTab Then BYTE0 = "Default Course 0" & vbTab
            CURRENT_LINE = BYTE2 & BYTE0 & CURRENT_LINE
            ShowCourseInfo() 'Extract for Default Course Display

            ' Each further non-empty line goes into both arrays and adds its second field to
            ' List3. Blank lines are skipped so the List3 and CourseInfo positions stay matched.
            Do While EOF(READFILENUMBER) = False
                CURRENT_LINE = LineInput(READFILENUMBER)
                CURRENT_LINE_TRIM()
                If CURRENT_LINE <> "" Then
                    ReDim Preserve CourseInfo(UBound(CourseInfo) + 1)
                    CourseInfo(UBound(CourseInfo)) = CURRENT_LINE
                    ReDim Preserve CourseInfoOld(UBound(CourseInfoOld) + 1)
                    CourseInfoOld(UBound(CourseInfoOld)) = CURRENT_LINE
                    StripToTab() 'Strips the 0 or 1
                    StripToTab() 'Strips the Name
                    List3.Items.Add(BYTE0)
                End If
            Loop
            FileClose(READFILENUMBER)
            List3.Items.Add("New")
            'reformat the text string to a tabdelimited string
            OHDEAR = MyPaperSize & vbTab & MyOrientation & vbTab & LinesPerPage & vbTab & MyDefaultFont & vbTab & LocalFontSize
            ' The file is written again straight away when the first line read does not contain
            ' this joined settings text.
            If InStr(InText, OHDEAR) = 0 Then
                'If not the same then save
                SaveTagReaderOptions()
            End If
            CourseIndex = 1
            ReadDisplay2Current()
            HoldLine = CURRENT_LINE
        End If
        SUBMESSAGE = "EventSetup.LoadTagReaderOptions"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Overwrites the file. The first line holds the six settings, and then comes each CourseInfo
    ''' entry from index 1. CourseInfoOld is rebuilt to hold exactly the lines written.
    ''' </summary>
    Public Sub SaveTagReaderOptions()
        If ERRORTRAP = True Then On Error Resume Next
        Me.Message = "Saving - -"
        Me.MessageFast = True
        Me.Timer1.IsEnabled = True
        Me.MessageBack = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Green)
        Me.MessageFore = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)

        ReDim CourseInfoOld(0)
        Dim WRITENUMBER As Integer
        Dim LastI As Integer
        WRITENUMBER = FreeFile()
        FileOpen(WRITENUMBER, PARENTPATH & "\" & "TagReader_Options.txt", OpenMode.Output)
        WRITE_LINE = PaperSize & vbTab & Orientation & vbTab & LinesPerPage & vbTab & MyDefaultFont & vbTab & LocalFontSize & vbTab & LineMaxLength
        Print(WRITENUMBER, WRITE_LINE & vbCrLf)
        LastI = UBound(CourseInfo)
        For I = 1 To LastI
            WRITE_LINE = CourseInfo(I)
            ' A line whose name field is "New", in any case, is left out of the file.
            If StrComp(Split(WRITE_LINE & vbTab & vbTab, vbTab)(1), "New", CompareMethod.Text) <> 0 Then
                Print(WRITENUMBER, WRITE_LINE & vbCrLf)
                ReDim Preserve CourseInfoOld(UBound(CourseInfoOld) + 1)
                CourseInfoOld(UBound(CourseInfoOld)) = WRITE_LINE
            End If
        Next I
        FileClose(WRITENUMBER)

        SUBMESSAGE = "EventSetup.SaveTagReaderOptions"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
#End Region

    Private Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub

    ''' <summary>
    ''' An activation caused by closing one of this window's message boxes only clears
    ''' MESSAGEACTIVE. Otherwise the window records itself as CALLINGWINDOW and, when TEXTVISIBLE is
    ''' set, closes any WPFTextWindow with the punch-settings title.
    ''' </summary>
    Private Sub Form_Activate()
        If ERRORTRAP = True Then On Error Resume Next

        If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False
            Exit Sub
        End If
        CALLINGWINDOW = Me

        ' Cycle thru the modeless forms in the  Windows collection.
        Dim Win As Object
        If TEXTVISIBLE = True Then
            ' Win is declared As Object, so Name, Title and Close are resolved at run time.
            For Each Win In System.Windows.Application.Current.Windows
                If (Win.Name = "WPFTextWindow") Then
                    Dim WinTitle As String = Win.Title.ToString
                    If WinTitle = "Set Values and Functions of Punches" Then
                        Win.Close()
                    End If
                End If
            Next Win
        End If

    End Sub
End Class
