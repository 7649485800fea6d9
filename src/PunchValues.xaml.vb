Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports WpfRogaineSCORE.Code


Class PunchValues
    Dim Reply, KeyCode As Integer, Button As Integer = 0, Shift As Integer = 0
    Dim X, Y As Single
    Dim RogaineThing As Object ' So we can toggle its picture back
    Dim PunchIDcode, OldText5, OldText2, OldText3, OldPunchIDcode, Comment As String
    Dim SortFile(), SortString, CurrentPunch As String
    Public MeChanged, PunchFileNotFound, PunchChangeError, TextLoaded As Boolean
    Dim ThisPunchLine() As Integer
    Dim PunchSortOption, PunchEndLine As Integer
    ''' <summary>
    ''' This array is 1-based: 1 header, 2 blank, 3 START:, punches from 4, and END: last. Element 0
    ''' is unused.
    ''' </summary>
    Dim PunchFile() As String ' Actual file of punch values
    ''' <summary>
    ''' A copy of the list as last loaded or saved, which Check4Changes compares against.
    ''' </summary>
    Dim OrigPunchFile() As String
    ''' <summary>
    ''' The sort rank of each SortFile entry, at the same index.
    ''' </summary>
    Dim PunchIndex1() As Long
    Dim PunchFileOpened, PunchInPlace, MessageShown, CancelSwap As Boolean
    Dim FolderMessage As String ' To be used when we want another foldername
    Dim OtherPunchFile() As String
    Dim Text4Char, Label1Header As String
    Dim IndexInFile As Integer
    Dim MyRatio, TitleHeight, WindowRatio, FirstWidth, FirstHeight As Double
    Dim FormJustLoaded, Scroll2Scrolled, PreviewChange As Boolean

    Private Sub Text1_Entered(sender As Object, e As Input.KeyEventArgs) Handles Text1.KeyUp
    ' Carriage return not working in Change, so do it here

        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then Shift = 1
        If Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl) Then Shift = 2

        KeyCode = e.Key
        MYBRUSH = New SolidColorBrush(Colors.White)
        Dim Flag As Boolean
        ' A white search box means it holds a group master number rather than a search, so Enter
        ' does not search.
        If Text1.Background.ToString = MYBRUSH.ToString Then Flag = True ' If white do not flag error

        If (KeyCode = Key.Enter) And Flag = False Then
            FindaPunch() ' If anything else forget it
        End If
    End Sub

    ''' <summary>
    ''' A box is disabled by turning off hit testing and greying it. Each of these returns the state
    ''' it set.
    ''' </summary>
    Private Function Text2Visible(ByVal YesNo As Boolean) As Boolean
        If YesNo Then
            Text2.IsHitTestVisible = True
            Text2.Background = New SolidColorBrush(Colors.White)
            Return True
        Else
            Text2.IsHitTestVisible = False
            Text2.Background = New SolidColorBrush(Color.FromRgb(230, 230, 230))
            Return False
        End If
    End Function
    Private Function Text3Visible(ByVal YesNo As Boolean) As Boolean
        If YesNo Then
            Text3.IsHitTestVisible = True
            Text3.Background = New SolidColorBrush(Colors.White)
            Return True
        Else
            Text3.IsHitTestVisible = False
            Text3.Background = New SolidColorBrush(Color.FromRgb(230, 230, 230))
            Return False
        End If
    End Function
    Private Function Text4Visible(ByVal YesNo As Boolean) As Boolean
        If YesNo Then
            Text4.IsHitTestVisible = True
            Text4.Background = New SolidColorBrush(Colors.White)
            Return True
        Else
            Text4.IsHitTestVisible = False
            Text4.Background = New SolidColorBrush(Color.FromRgb(230, 230, 230))
            Return False
        End If
    End Function
    Private Function Text5Visible(ByVal YesNo As Boolean) As Boolean
        If YesNo Then
            Text5.IsHitTestVisible = True
            Text5.Background = New SolidColorBrush(Colors.White)
            Return True
        Else
            Text5.IsHitTestVisible = False
            Text5.Background = New SolidColorBrush(Color.FromRgb(230, 230, 230))
            Return False
        End If
    End Function

    Private Sub FindaPunch() ' Read code or number
        If ERRORTRAP Then On Error Resume Next
        Dim Punch, PunchNUM As String, s As Integer
        Dim IsNumber As Boolean = False
        ' A leading digit means a label is wanted, so the second field is compared; otherwise the
        ' code in the first field is compared. The match ignores case.
        Punch = Text1.Text ' Which punch is wanted .. not always zero, confusing ?
        PunchNUM = Strings.Left(Punch, 1)
        If IsCharNumber(PunchNUM) Then IsNumber = True

        If UBound(PunchFile) > 4 Then
            For s = 4 To UBound(PunchFile)
                CURRENT_LINE = PunchFile(s)
                GetTabDelimitedText()
                If IsNumber Then GetTabDelimitedText() ' Move on an extra byte
                If UCase(BYTE0) = UCase(Punch) Then Exit For
            Next
            ' After a loop with no match, s is UBound + 1, so the list does not move. A match on
            ' the last line, normally END:, is ignored too.
            If s < UBound(PunchFile) Then VScroll1.Value = s ' If one found for last one, say
        End If
        Text1.Text = ""
        SUBMESSAGE = "PunchValues.FindaPunch"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    Private Sub Command1_Click()
        If ERRORTRAP Then On Error Resume Next
        UpdateLine()
        If MeChanged Then
            If UBound(DISPLAYLINES) <> 0 Then ' Attract attention to change ??
                SHOWDISPLAY() ' only if we already have a window to us
                DISPLAYOBJECT.Form_Resizing() ' Only if its already there, lah.
            End If
            MESSAGEACTIVE = True
            ' MsgBox returns 6 for Yes, 7 for No and 2 for Cancel. No falls through and closes
            ' without saving.
            Reply = MsgBox("Do you want to save changes?", MsgBoxStyle.YesNoCancel, "CHANGES MADE to Punchnums.txt.")
            If Reply = 2 Then
                If DISPLAYOBJECT IsNot Nothing Then DISPLAYOBJECT.ExternalClose() ' Otherwise we end up with two Display windows open.
                Exit Sub
            End If
            If Reply = 6 Then Command2_Click() ' Save me
        End If

        ' Cleared before closing so later checks of MeChanged do not prompt again.
        MeChanged = False
        Me.Close() ' Easier

        SUBMESSAGE = "Punchvalues.Command1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Private Sub Command2_Click()
        SaveMe()
    End Sub

    Private Sub Command4_ClickHandler() Handles Command4.Click
        Command4_Click()
    End Sub
    Private Sub Command4_Click() ' Strips the comments from the punch definition
        If ERRORTRAP Then On Error Resume Next
        Dim t As Integer
        For t = 4 To UBound(PunchFile) - 2
            CURRENT_LINE = PunchFile(t)
            Strip3Tabs()
            PunchFile(t) = BYTE1
        Next
        ShowPunchFile()
        MeChanged = True

        SUBMESSAGE = "Punchvalues.Command4_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_ActivateHandler() Handles Me.Activated

        Form_Activate()
    End Sub
    Private Sub Form_Activate()
        If ERRORTRAP Then On Error Resume Next
        ' MESSAGEACTIVE is set before each message box. The activation that follows closing the
        ' box is consumed here, which clears the flag.
        If Not FormJustLoaded Then Exit Sub
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Exit Sub
        End If

        SUBMESSAGE = "PunchValues.Form_Activate"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub Form_LoadHandler() Handles MyBase.Loaded
        Form_Load()
    End Sub
    Private Sub Form_Load()

        If ERRORTRAP Then On Error Resume Next
        TitleHeight = 34 : Dim DeltaHeight As Double = 3
        FirstWidth = Me.Width
        Me.Height += DeltaHeight ' Otherwise horiz. scrollbar appears
        ' Example: 330 high plus 3, and 520 wide, gives (333 - 34) / 520, about 0.575.
        ' Me_Sizechanged then keeps Height at 0.575 times Width plus 34, so a SCREENMAG of 1.5
        ' gives 780 by 482.5.
        MyRatio = (Me.Height - TitleHeight) / Me.Width ' To keep shape constant

        RogaineID.OpenForm = Me.Name ' Stop the error message

        CALLINGFORM = Me ' So Display can be called

        PunchFileNotFound = False
        MeChanged = False
        LoadPunchFile()
        If Not PunchFileOpened Then

            '****** FORCE READ IN **************
            PunchFileNotFound = True
            MESSAGEACTIVE = True
            Reply = MsgBox("Create Punchnums.txt from FUNCTION...PUNCH Values... ADD NEW PUNCHES menu. " & vbCrLf _
                        & "Switching to ADD NEW PUNCHES function now." & vbCrLf _
                        & "Insert ALL Punches in Reader." & vbCrLf _
                        & "If you are ready, you can also give a label (CP number) and score to each punch.", MsgBoxStyle.Critical, "NO PUNCH FILE")
            ' This is the minimal layout the rest of the form relies on: 1 header, 2 blank, 3
            ' START:, punches from 4, then END:. WritePunchFile trims at END:, so the reload gives
            ' UBound 4 with PunchEndLine 4.
            ReDim PunchFile(5) : ReDim OrigPunchFile(5)
            PunchFile(1) = "CPID" & vbTab & "CPNUM" & vbTab & "Points" & vbTab & "Status"
            PunchFile(2) = ""
            PunchFile(3) = "START:"
            PunchFile(4) = "END:"
            PunchFile(5) = ""
            WritePunchFile()
            LoadPunchFile()
        End If

        ReDim OtherPunchFile(0)

        HELPFORMUSED = False

        Text1.ToolTip = "Type a number Or code in here, And ENTER to search."
        MnuAddPunch.ToolTip = "Add New punches by reading them." + vbCrLf _
            + "Delete punches by typing Delete in the punch number box, " + vbCrLf _
            + "Or by clicking the next Menu down." + vbCrLf _
            + "You can also type in a New Punch code at the bottom of the list."

        VScroll1.Maximum = PunchEndLine - 1 : VScroll1.Minimum = 4
        If PunchEndLine = 4 Then VScroll1.Minimum = 3 ' Empty file
        If PunchEndLine < 9 Then VScroll1.Value = PunchEndLine - 1 Else VScroll1.Value = 8 ' ?
        IndexInFile = VScroll1.Value
        STATECOUNTER = 0
        PunchInPlace = False
        PunchSortOption = 2
        MessageShown = False

        MnuSTATUSonly_Click()

        If TEXTVISIBLE Then TEXT_WINDOW.LastWindow = Me
        For Each w In Application.Current.Windows
            If w.Name = "WPFRogaineID" Then RogaineThing = w
        Next

        ' The column header. Because the names vary dynamically with program version and type. Sometimes.

        Label1Header = "IDcode      Label       Points           STATUS"
        Label1.Text = Label1Header

        ShowPunchFile()

        Delay(200) ' Motor's sort of slow
        OUTPUT_LINE = "*B" : SendLine()

        If PunchFileNotFound Then ' Force adding punchnums.txt
            PunchFileNotFound = False
            MnuAddPunch_Click()
        End If
        MnuAddPunch.Header = "ADD New PUNCHES, CHANGE PUNCH NAME, " + vbCrLf _
            + "And enable DELETE Function below."

        ' This is set before the width change below so Me_Sizechanged reshapes the height for the
        ' new width. The earlier height change was ignored because this flag was still False.
        FormJustLoaded = True
        Me.Width *= SCREENMAG
        SUBMESSAGE = "PunchValues.Form_Load"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub ShowStatus()
        If ERRORTRAP Then On Error Resume Next
        If Not FormJustLoaded Then Exit Sub


        Text1.Text = ""
        Text1.Background = New SolidColorBrush(Colors.GreenYellow)
        Label3.Text = "SEARCH - - "
        Text1.ToolTip = "Enter punch code Or number And click ENTER."
        Select Case VScroll2.Value
            Case 1
                Text4.Text = ""
            Case 2
                Text4.Text = "BRIEF"
            Case 3
                Text4.Text = "START"
            Case 4
                Text4.Text = "FINISH"
            Case 5
                Text4.Text = "DEPART"
            Case 6
                Text4.Text = "TEST"
            Case 7
                Text1.Background = New SolidColorBrush(Colors.White)
                Label3.Text = "Group Master Punch"
                Text1.ToolTip = "Type the punch number you want this punch To represent. "
                ' Keeps an existing group number: "GROUP-12" puts 12 back in the search box.
                If Strings.Left(Text4.Text, 1) = "G" Then
                    Dim Dash As Integer = InStr(2, Text4.Text, "-")
                    Text1.Text = Right(Text4.Text, Len(Text4.Text) - Dash)
                Else
                    Text1.Text = ""
                    Text4.Text = "GROUP-"
                End If
                Text1.Focus() ' So user can type in the punch number
            Case 8
                Text4.Text = "LAP"
            Case Else

                Text4.Text = ""
        End Select

        SUBMESSAGE = "PunchValues.ShowStatus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub ShowPunchFile()
        If ERRORTRAP Then On Error Resume Next

        If PunchEndLine < 4 Then    ' Empty file
            Exit Sub
        End If
        Label2.Text = "" : Label4.Text = "" ' Clear out Label boxes
        If IndexInFile > PunchEndLine Then IndexInFile = PunchEndLine ' Make sure it isn't out of range. 12/04/2014
        If IndexInFile < 3 Then IndexInFile = 3 ' Make sure it isn't out of range.

        Dim PrevLines, FillLines, LowLine, HighLine, GtgtG, s As Integer
        Select Case IndexInFile
            Case 3 ' Top of file
                PrevLines = 1
            Case 4 ' Top of file
                PrevLines = 2
            Case 5 ' Top of file
                PrevLines = 3
            Case 6 ' Top of file
                PrevLines = 4
            Case 7 ' Top of file
                PrevLines = 4
            Case Else ' Pathologically unlikely
                PrevLines = 4
        End Select
        FillLines = 4 - PrevLines ' If at top of file fill from bottom
        ' Two lines empty, 3 fillled, so label 2 == position 1
        If FillLines > 0 Then
            For GtgtG = 1 To FillLines
                Label2.Text = Label2.Text & vbCrLf
            Next
        End If

        If PrevLines > 0 Then
            LowLine = IndexInFile - PrevLines : HighLine = IndexInFile - 1 ' Lowline-highline zoom
            For s = LowLine To HighLine ' Bring previous lines into main window
                LINEWITHTABS = PunchFile(s) : Space_the_Tabs() ' Line, with punchtime, name replaces both CP, Label
                If InStr(10, TABSPACEDLINE, """", CompareMethod.Text) <> 0 Then TABSPACEDLINE = Strings.Left(TABSPACEDLINE, 40) ' Experimental. Add Garmin comment, max.
                Label2.Text += TABSPACEDLINE & vbCrLf
            Next
        End If

        LINEWITHTABS = PunchFile(IndexInFile) : CURRENT_LINE = LINEWITHTABS ' Get vars from tabs
        ' OldText2 and OldText3 hold the values as shown. UpdateLine compares against them to
        ' detect edits and to undo points changes on status punches.
        Strip1Tab() : Text5.Text = BYTE0 : PunchIDcode = BYTE0 : OldText5 = "" ' Get sequence word from DB
        Strip1Tab() : Text2.Text = BYTE0 : OldText2 = BYTE0 ' Get sequence word from DB
        Strip1Tab() : Text3.Text = BYTE0 : OldText3 = BYTE0 ' Get sequence word from DB
        Strip1Tab() : Text4.Text = BYTE0 ' Status
        Text1.Text = ""
        Text1.Background = New SolidColorBrush(Colors.GreenYellow)
        Label3.Text = "SEARCH - - "
        Text1.ToolTip = "Enter punch code Or number And click ENTER."
        Select Case Text4.Text
            Case ""
                VScroll2.Value = 1
            Case "BRIEF"
                VScroll2.Value = 2
            Case "START"
                VScroll2.Value = 3
            Case "FINISH"
                VScroll2.Value = 4
            Case "DEPART"
                VScroll2.Value = 5
            Case "TEST"
                VScroll2.Value = 6
            ' This is a string range test. "G-12" lies between "G" and "GROUP-9999" because "-"
            ' sorts before "R", so stored group statuses land here. The number is whatever follows
            ' the first dash from position 2 on: "G-12" gives "12", and "GROUP-5" gives "5".
            Case "G" To "GROUP-9999" ' Group special case
                Dim Dash As Integer = InStr(2, Text4.Text, "-")
                Text1.Text = Right(Text4.Text, Len(Text4.Text) - Dash)
                Text1.ToolTip = "Shows the punch number this punch represents. "
                Text1.Background = New SolidColorBrush(Colors.White)
                Label3.Text = "Group Master Punch"
                Text4.Text = "GROUP-" & Text1.Text
                VScroll2.Value = 7
            Case "LAP"
                VScroll2.Value = 8
            Case Else
                VScroll2.Value = 1
        End Select
        ShowStatus()

        ' Overwrite the label status information if entering add punch
        UpdateLine()
        ' The number of lines shown below the current one, at most 4.
        GtgtG = UBound(PunchFile) - IndexInFile
        Select Case GtgtG
            Case 0
            Case 1
            Case 2
            Case 3
            Case 4
            Case Else
                GtgtG = 4
        End Select

        If UBound(PunchFile) = 4 Then ' Empty PunchFile


        ElseIf Strings.Left(UCase(PunchFile(IndexInFile + 1)), 4) = "END:" And MnuAddPunch.IsChecked Then
            Text5Visible(True)
            If Text5.Text <> "" Then ExtendPunchFile()
        Else
            Text5Visible(False)
        End If

        For s = IndexInFile + 1 To IndexInFile + GtgtG ' Bring following lines into main window
            LINEWITHTABS = PunchFile(s) : Space_the_Tabs()
            Label4.Text += TABSPACEDLINE + vbCrLf
        Next

        SUBMESSAGE = "PunchValues.ShowPunchFile"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub Me_MouseMoveHandler(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseMove

        Me_MouseMove()
    End Sub
    Private Sub Me_MouseMove()
        If TEXTVISIBLE Then LoadHelpText()
    End Sub

    Private Sub Form_UnloadHandler(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub
    Private Sub Form_Unload()
        Try
            If TextLoaded Then MESSAGE_WINDOW.Close()
        Catch ex As Exception

        End Try
        OUTPUT_LINE = "B100" : SendLineLF() ' LED out

        Try
            For Each w In Application.Current.Windows
                If w.Name = "WPFEventSetup" Then
                    CALLINGFORM = w : If TEXTVISIBLE Then TEXT_WINDOW.LastWindow = w
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        ' Errors if display window closes first
        Try
            DISPLAYOBJECT.Close() ' Better to be shut by main prog.
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The Display tells its CallingForm of each click here. This window needs nothing from it.
    ''' </summary>
    Public Sub StatusFromDisplay()
    End Sub
    Sub CloseForm()
        RogaineID.QuitButton = True
        Check4Changes()
        If MeChanged Then
            MESSAGEACTIVE = True
            Reply = MsgBox("PUNCH values changed. SAVE CHANGES ?", MsgBoxStyle.YesNoCancel, "* EVENT CHANGED ****")
            If (Reply = 6) Then SaveMe() ' Yes
            If Reply = 2 Then ' Cancel. so stay as window
                RogaineID.QuitButton = False ' No special treatment
                MeChanged = True
                Exit Sub
            End If
        End If

        MeChanged = False ' Turn off event changed flag
        RogaineID.OpenForm = "WPFEventSetup"
        Me.Close()
    End Sub

    Private Sub Label2_MouseDownHandler(sender As Object, e As Input.MouseEventArgs) Handles Label2.MouseDown
        Label2_MouseDown()
    End Sub
    Private Sub Label2_MouseDown()
        If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value = VScroll1.Value - 1
    End Sub
    Private Sub Label4_MouseDownHandler(sender As Object, e As Input.MouseEventArgs) Handles Label4.MouseDown
        Label4_MouseDown()
    End Sub
    Private Sub Label4_MouseDown()
        If VScroll1.Value < VScroll1.Maximum Then VScroll1.Value = VScroll1.Value + 1
    End Sub

    Private Sub MnuCombine_ClickHandler() Handles MnuCombine.Click
        RemoveBlankLines() ' In case this is first time there
        MnuAddPunch.IsChecked = False
        MnuSTATUSonly_Click()
        MnuCombine_Click()
    End Sub
    Private Sub MnuCombine_Click() ' Scan through all punches in file.
        If ERRORTRAP Then On Error Resume Next
        On Error Resume Next
        ' Five or fewer lines means there are no punches, or only the spare entry line.
        If UBound(PunchFile) <= 5 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Your Punchnums.txt Is empty. The New file will be added to it.", MsgBoxStyle.Information, "NO ORIGINAL FILE FOUND.")
        End If
        FolderMessage = "A Windows Explorer box will open." + vbCrLf _
               + "Use this to find the Punchnums.txt file you want to add to yours," + vbCrLf _
               + "And click  OPEN."
        MESSAGEACTIVE = True
        Reply = MsgBox(FolderMessage, MsgBoxStyle.Information, "FIND SOURCE FILE.")

        Dim Dialog As New Microsoft.Win32.OpenFileDialog()
        Dialog.InitialDirectory = PARENTPATH
        Dialog.Multiselect = False
        Dialog.DefaultExt = ".txt"
        Dialog.Filter = "Punchnums.txt |Punchnums.txt"
        Dialog.Title = "Find the Punchnums.txt you want to add And click OPEN..."

        ' Display OpenFileDialog by calling ShowDialog method
        Dialog.DefaultExt = "exe"
        Dialog.FileName = "Punchnums.txt" ' Default file name
        Dialog.ShowReadOnly = False
        Dialog.RestoreDirectory = True
        ' allow to change the directory.
        Dim Result? As Boolean = Dialog.ShowDialog()
        ' Tests result
        If Result = False Then
            ' Handle when cancel so message would not show
            Exit Sub
        End If
        Dim OtherPunchFileName, Punch, PunchID As String
        OtherPunchFileName = Dialog.FileName
        ReDim OtherPunchFile(0)
        Dim FileN, s As Integer
        Dim IsPunch3 As Boolean
        FileN = FreeFile()
        FileOpen(FileN, OtherPunchFileName, OpenMode.Input)
        While Not EOF(FileN)
            Punch = LineInput(FileN)
            ReDim Preserve OtherPunchFile(UBound(OtherPunchFile) + 1)
            OtherPunchFile(UBound(OtherPunchFile)) = Punch
            If Strings.Left(Punch, 4) = "END:" Then Exit While
        End While
        FileClose(FileN)
        ' Start with second line cos the first is the column headers

        s = 0
        ' The header, START:, END: and blank lines fail the three-character code test and are
        ' skipped.
        For I = 1 To UBound(OtherPunchFile)
            CURRENT_LINE = OtherPunchFile(I) : Strip3Tabs() : Punch = BYTE1 : CURRENT_LINE = Punch ' Get just 3 letter code
            StripToTab() : PunchID = BYTE0
            If Len(BYTE0) = 3 Then ' Current punch ID is real
                IsPunch3 = False ' Next track ID of next punch
                For J = 1 To UBound(PunchFile) ' Search for punch in my master file
                    CURRENT_LINE = PunchFile(J) : StripToTab() ' Check for punch
                    If Len(BYTE0) = 3 Then ' If it's a punch
                        If BYTE0 = PunchID Then IsPunch3 = True : Exit For ' Found
                    End If
                Next
                ' This stuff to add records found in other files, but not in this one,
                ' Which also have CP numbers.
                If IsPunch3 = False Then ' Punch not found - add it above END:
                    ' The new line is inserted above the last element, normally END:. A code
                    ' repeated in the other file is added only once, because the second copy is
                    ' then found in the master list.
                    s += 1 ' Count number of new punches to add
                    ReDim Preserve PunchFile(UBound(PunchFile) + 1)
                    PunchFile(UBound(PunchFile)) = PunchFile(UBound(PunchFile) - 1) ' Force END: down
                    PunchFile(UBound(PunchFile) - 1) = Punch
                End If
            End If
        Next
        ' Both bounds move by the count so the new lines can be scrolled to.
        VScroll1.Maximum = VScroll1.Maximum + s : PunchEndLine = PunchEndLine + s
        If s > 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have added " & Str(s) & " Punches. Do you want to save Punchnums.txt now?" & vbCrLf _
                                   & "If you do, click YES. Otherwise, SORT, then save before you exit.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "PUNCHES ADDED.")
            If Reply = 6 Then WritePunchFile() ' Save file
        Else
            MESSAGEACTIVE = True
            Reply = MsgBox("No New punches have been found which are Not already in your file.", MsgBoxStyle.OkOnly, "NO PUNCHES ADDED.")
        End If
        SUBMESSAGE = "PunchValues.MnuCombine_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuDELETE_ClickHandler() Handles MnuDelete.Click
        MnuDELETE_Click()
    End Sub
    Private Sub MnuDELETE_Click() ' No menu item. Type a 3 letter code in the box
        ' The row below will then disappear, but any punches below will move up one
        If ERRORTRAP Then On Error Resume Next

        If Not MnuAddPunch.IsChecked Then Exit Sub
        MESSAGEACTIVE = True
        Reply = MsgBox("Are you sure you want to delete Punch " _
            & Text5.Text & " named " & Text2.Text & " ?" & vbCrLf _
            & "If you do, you can always add it again later as a New punch.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "ABOUT TO DELETE A PUNCH FROM YOUR MASTER LIST.")
        If Reply = 6 Then
            Dim s As Integer = IndexInFile
            Dim t As Integer
            For t = s To UBound(PunchFile) - 1
                PunchFile(t) = PunchFile(t + 1) ' Pull the rest of the punches down
            Next
            ReDim Preserve PunchFile(UBound(PunchFile) - 1) ' Get rid of last one
            CopyPunchFileToOrig() ' The delete is saved straight to disk
            RemoveBlankLines()
            WritePunchFile() ' Save file
            ExtendPunchFile() ' Add one spare line for a new punch entry
            ShowPunchFile()

            ShowPunchFile()
        End If

        MnuAddPunch.IsChecked = True ' Force relapse into add punch mode

        SUBMESSAGE = "PunchValues.MnuDELETE_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuHelp_ClickHandler() Handles MnuHelp.Click
        RemoveBlankLines() ' In case something has been added, but no file change
        MnuSTATUSonly_Click() ' Reset to blank form
        MnuHelp_Click()
    End Sub
    Private Sub MnuHelp_Click()
        If ERRORTRAP Then On Error Resume Next

        On Error Resume Next
        If Not TEXTVISIBLE Then
            Dim TW As New TextWindow
            TEXT_WINDOW = TW
            TW.Show()
            TEXTVISIBLE = True ' keep it on
            TEXTHOT = True
        End If
        TEXT_WINDOW.LastWindow = Me ' So it regains focus on return
        LoadHelpText() ' Puts it into Text1.Text (chatterbox, really). In TextWindow form, Text1.Textbox
        SUBMESSAGE = "PunchValues.MnuHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuSpecific_Click() Handles MnuSpecific.Click
        For Each W As Window In Application.Current.Windows
            If W.Name = "WPFHelpMaster" Then W.Close() ' Don't end up with several forms
        Next
        Dim H As New HelpMaster
        H.HelpCallingName = "PunchValues"
        H.HelpCallingForm = Me
        H.Show()
    End Sub

    Private Sub MnuNumberSort_ClickHandler() Handles MnuNumberSort.Click
        MnuNumberSort_Click()
        Command2.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub MnuNumberSort_Click()
        PunchSortOption = 2
        SORT()
    End Sub

    Private Sub MnuScoreSort_ClickHandler() Handles MnuScoreSort.Click
        MnuScoreSort_Click()
        Command2.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub MnuScoreSort_Click()
        PunchSortOption = 3
        SORT()
    End Sub

    Private Sub MnuStatusSort_ClickHandler() Handles MnuStatusSort.Click
        MnuStatusSort_Click()
        Command2.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub MnuStatusSort_Click()
        PunchSortOption = 4
        SORT()
    End Sub

    Private Sub MnuRemove_ClickHandler() Handles MnuRemove.Click
        RemoveBlankLines() ' In case this is first time there
        MnuSTATUSonly_Click()
        MnuRemove_Click()
    End Sub

    Private Sub MnuRemove_Click()


        If ERRORTRAP Then On Error Resume Next
        On Error Resume Next
        If UBound(PunchFile) = 5 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Your Punchnums.txt Is empty. Nothing can be removed from it.", MsgBoxStyle.Information, "NO ORIGINAL FILE FOUND.")
            Exit Sub
        End If
        FolderMessage = "A Windows Explorer box will open." + vbCrLf _
                + "Use this to find the Punchnums.txt file you want to remove from yours," + vbCrLf _
                + "And click  OPEN."
        MESSAGEACTIVE = True
        Reply = MsgBox(FolderMessage, MsgBoxStyle.Information, "FIND SOURCE FILE.")

        Dim Dialog As New Microsoft.Win32.OpenFileDialog()
        Dialog.InitialDirectory = PARENTPATH
        Dialog.Multiselect = False
        Dialog.DefaultExt = ".txt"
        Dialog.Filter = "Punchnums.txt |Punchnums.txt"
        Dialog.Title = "Find the Punchnums.txt you want to remove And click OPEN..."

        ' Display OpenFileDialog by calling ShowDialog method
        Dialog.DefaultExt = "exe"
        Dialog.FileName = "Punchnums.txt" ' Default file name
        Dialog.ShowReadOnly = False
        Dialog.RestoreDirectory = True
        ' allow to change the directory.
        Dim Result? As Boolean = Dialog.ShowDialog()
        ' Tests result
        If Result = False Then
            ' Handle when cancel so message would not show
            Exit Sub
        End If
        Dim OtherPunchFileName, Punch, PunchID As String
        OtherPunchFileName = Dialog.FileName
        ReDim OtherPunchFile(0)
        Dim FileN, s As Integer
        Dim IsPunch3 As Boolean
        FileN = FreeFile()
        FileOpen(FileN, OtherPunchFileName, OpenMode.Input)
        While Not EOF(FileN)
            Punch = LineInput(FileN)
            ' Each line is stored before the array grows, so index 0 holds the first line, which
            ' the loop from 1 skips, and the last element stays empty.
            OtherPunchFile(UBound(OtherPunchFile)) = Punch
            ReDim Preserve OtherPunchFile(UBound(OtherPunchFile) + 1)
            If Strings.Left(Punch, 4) = "END:" Then Exit While
        End While
        FileClose(FileN)
        ' Start with second line cos the first is the column headers

        s = 0
        For I = 1 To UBound(OtherPunchFile) ' Pretty much like MnuCombine_Click except for deletion
            CURRENT_LINE = OtherPunchFile(I) : Strip3Tabs() : Punch = BYTE1 : CURRENT_LINE = Punch ' Get just 3 letter code
            StripToTab() : PunchID = BYTE0
            If Len(BYTE0) = 3 Then ' Current punch ID is real
                IsPunch3 = False ' Next track ID of next punch
                For J = 1 To UBound(PunchFile) ' Search for punch in my master file
                    CURRENT_LINE = PunchFile(J) : StripToTab() ' Check for punch
                    If Len(BYTE0) = 3 Then ' If it's a punch
                        ' Exit For leaves J on the matching line, which the shift below removes.
                        ' Only the first match in the master list goes.
                        If BYTE0 = PunchID Then IsPunch3 = True : Exit For ' Found
                    End If
                Next
                If IsPunch3 = True Then ' Punch found - remove it from this file
                    s += 1 ' Count number of new punches to remove from file
                    For K = J To UBound(PunchFile) - 1
                        PunchFile(K) = PunchFile(K + 1) ' Pull the rest of the punches down
                    Next
                    ReDim Preserve PunchFile(UBound(PunchFile) - 1) ' Get rid of last one
                End If
            End If
        Next
        VScroll1.Maximum = VScroll1.Maximum - s : PunchEndLine = PunchEndLine - s
        If s > 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have removed " & Str(s) & " Punches. Do you want to save Punchnums.txt now?" & vbCrLf _
                                   & "If you do, click YES. Otherwise, inspect,And save before you exit if you wish.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "PUNCHES REMOVED.")
            If Reply = 6 Then WritePunchFile() ' Save file
        Else
            MESSAGEACTIVE = True
            Reply = MsgBox("No punches have been found which are in your file.", MsgBoxStyle.OkOnly, "NO PUNCHES REMOVED.")
        End If
        SUBMESSAGE = "PunchValues.MnuRemove_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuSTATUSonly_ClickHandler() Handles MnuSTATUSonly.Click
        MnuSTATUSonly_Click()
    End Sub
    Private Sub MnuSTATUSonly_Click()
        MnuSTATUSonly.IsChecked = True : MnuEDITVALUES.IsChecked = False : MnuAddPunch.IsChecked = False
        RemoveBlankLines() ' in case left in alter punch value status
        ShowPunchFile() ' Make sure file is reset

        UpdateLine() ' make sure any stray changes saved
        Text2Visible(False) : Text3Visible(False) : Text4Visible(True) : Text5Visible(False) ' Show only part we want
        Text4.Focus() ' So the strokes get put in here
        VScroll2.Visibility = Windows.Visibility.Visible
        Label1.Text = Label1Header : Label1.Background = New SolidColorBrush(Colors.White)
        Command4.Visibility = Windows.Visibility.Visible
        MnuDelete.IsEnabled = False ' Only has effect when adding punches
    End Sub

    Private Sub MnuEDITVALUES_ClickHandler() Handles MnuEDITVALUES.Click
        MnuEDITVALUES_Click()
    End Sub
    Private Sub MnuEDITVALUES_Click()
        MnuSTATUSonly.IsChecked = False : MnuEDITVALUES.IsChecked = True : MnuAddPunch.IsChecked = False : MnuDelete.IsEnabled = False
        RemoveBlankLines() ' in case left in alter punch value status
        ShowPunchFile() ' Make sure file is reset

        UpdateLine() ' make sure any stray changes saved
        Text2Visible(False) : Text3Visible(True) : Text4Visible(False) : Text5Visible(False) ' Don't accept, stays read in codes alone.
        Text3.Focus() ' So the Points value may be edited
        VScroll2.Visibility = Windows.Visibility.Hidden ' Not used for now.
        Label1.Text = Label1Header : Label1.Background = New SolidColorBrush(Colors.White)
        Command4.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub MnuAddPunch_ClickHandler() Handles MnuAddPunch.Click
        MnuAddPunch_Click()
    End Sub
    Private Sub MnuAddPunch_Click()
        ' On first entering this function, warn user to save original file
        SwapToNew()
        ' SwapToNew leaves CancelSwap True when the user cancels.
        If CancelSwap = True Then Exit Sub
        ' Reloads from disk, so edits declined at the prompt are dropped.
        LoadPunchFile() ' Reload the original anyway in EDIT VALUES mode
        ExtendPunchFile()
        ShowPunchFile()
        MnuSTATUSonly.IsChecked = False : MnuEDITVALUES.IsChecked = False : MnuAddPunch.IsChecked = True ' Only one can be checked
        MnuDelete.IsEnabled = True
        Text2Visible(True) : Text3Visible(True) : Text4Visible(False) : Text5Visible(False) ' Don't accept, stays read in codes alone.
        Text2.Focus() ' So the points may be edited
        VScroll2.Visibility = Windows.Visibility.Hidden ' Not used for now.
        Label1.Text = "   Insert Punch" : Label1.Background = New SolidColorBrush(Colors.LimeGreen)
        Command4.Visibility = Windows.Visibility.Hidden
    End Sub
    Private Sub ExtendPunchFile() ' Add one spare line for a new punch entry
        If ERRORTRAP Then On Error Resume Next

        Dim s As Integer = UBound(PunchFile)
        Dim Dummy As String = PunchFile(s)
        ReDim Preserve PunchFile(UBound(PunchFile) + 1)
        PunchFile(s + 1) = Dummy : PunchFile(s) = ""
        PunchEndLine = UBound(PunchFile) : VScroll1.Maximum = PunchEndLine - 1
        If VScroll1.Minimum = 3 Then VScroll1.Minimum = 4 ' We now have something to scroll through.
        SUBMESSAGE = "PunchValues.ExtendPunchFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuCodeSort_ClickHandler() Handles MnuCodeSort.Click
        MnuCodeSort_Click()
        Command2.Visibility = Windows.Visibility.Visible ' This changes text
    End Sub
    Private Sub MnuCodeSort_Click()
        PunchSortOption = 1
        SORT()
    End Sub

    Private Sub MnuReview_Click() Handles MnuReview.Click ' So user can review any changes made. Check4changes creates Displaylines var
        UpdateLine()
        ShowPunchFile() ' in case line index number changed and new drive not shown
        PreviewChange = True
        Check4Changes()
        CheckMyPunchnums() ' Check for errors in file
        PreviewChange = False
        If UBound(DISPLAYLINES) <> 0 Then
            If DISPLAYOBJECT Is Nothing Then DISPLAYOBJECT = New Display : DISPLAYOBJECT.LineCount = UBound(DISPLAYLINES) : DISPLAYOBJECT.show()
            DISPLAYOBJECT.Title = "PunchNums File changes."
            DISPLAYOBJECT.Form_Resizing()
        End If
    End Sub
    Private Sub CheckMyPunchnums()
        If ERRORTRAP Then On Error Resume Next
        SKIPPUNCHLOAD = True
        ' Check Punchnums.txt file for syntax errors
        ReDim PUNCH_LINES(0)
        For s As Integer = 1 To UBound(PunchFile)
            ' In add mode, blank lines in the last two positions are spare entry lines and are
            ' left out of the check.
            If MnuAddPunch.IsChecked And s > UBound(PunchFile) - 2 And PunchFile(s) = "" Then Continue For ' IGnore extra blank lines.
            ReDim Preserve PUNCH_LINES(UBound(PUNCH_LINES) + 1)
            PUNCH_LINES(UBound(PUNCH_LINES)) = PunchFile(s)
        Next
        Check_Punchnums() ' actually call the errors
        SKIPPUNCHLOAD = False
        SUBMESSAGE = "PunchValues.CheckMyPunchnums"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Text2_Enter(sender As Object, e As Input.KeyEventArgs) Handles Text2.KeyUp
        ' Chance to edit point value.

        If e.Key = Key.Return Then
            UpdateLine()
        End If
    End Sub
    Private Sub Text2_ChangeHandler() Handles Text2.TextChanged
        Text2_Change()
    End Sub
    Private Sub Text2_Change() ' To delete punch in add punch mode
        If ERRORTRAP Then On Error Resume Next
        ' Typing "delete" anywhere in the label, in any case, deletes the current line at once.
        If InStr(1, Text2.Text, "delete", CompareMethod.Text) <> 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Do you really want to DELETE Punch " & Text5.Text & "? " & vbCrLf _
                           & "You cannot undo this Delete. Continue with delete?", MsgBoxStyle.YesNo, "CAUTION !")
            If Reply = 7 Then
                ShowPunchFile() ' Revert to last known file.
                Exit Sub ' Aborts delete
            End If
            Dim s As Integer = IndexInFile
            For t = s To UBound(PunchFile) - 1
                PunchFile(t) = PunchFile(t + 1) ' Pull the rest of the punches down
            Next
            ReDim Preserve PunchFile(UBound(PunchFile) - 1) ' Get rid of last one
            ' The delete is saved straight to disk together with any other unsaved edits, and the
            ' reload resets OrigPunchFile.
            CopyPunchFileToOrig() ' Else the change check in the save reverts the delete
            WritePunchFile() ' Save file
            LoadPunchFile() ' Re-read file from disc in original sequence.
            ExtendPunchFile() ' Add one spare line for a new punch entry
            ShowPunchFile()
            ShowPunchFile()
        End If

        SUBMESSAGE = "PunchValues.Text2_Change"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Text2_LostFocusHandler() Handles Text2.LostFocus
        Text2_LostFocus()
    End Sub
    Private Sub Text2_LostFocus()
        If ERRORTRAP Then On Error Resume Next
        ' Note code 8 deals with Text5 lost focus as well. 

        If Text2.Text <> "" And Text3.Text = "" And Text2.IsHitTestVisible Then ' Don't want when status present
            ' Points are guessed from the label by dropping its last digit and multiplying by ten:
            ' "64" gives 60, and "105" gives 100. Above 110 the value is divided by ten again, so
            ' "125" gives 120 and then 12.
            Dim X As Double = 10 * Val(Strings.Left(Text2.Text, Len(Text2.Text) - 1))
            If X > 110 Then X = X / 10

            ' Str puts a leading space on a non-negative number, and dropping the first character
            ' removes it.
            Dim A As String = Right(Str(X), Len(Str(X)) - 1)
            ' The last digit is then forced to 0: 60 stays "60", and 12 becomes "10". A one-digit
            ' label gives "0".
            A = Strings.Left(A, Len(A) - 1) & "0"
            Text3.Text = A
            UpdateLine()
        End If
        If Text2.Text = "" Then Text3.Text = "" ' clear it
        SUBMESSAGE = "PunchValues.Text2_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Text3_Enter(sender As Object, e As Input.KeyEventArgs) Handles Text3.KeyUp
        If e.Key = Key.Return Then

            UpdateLine()

        End If
    End Sub

    Private Sub Text5_KeyUpHandler(sender As Object, e As Input.KeyEventArgs) Handles Text5.KeyUp
        Shift = 0
        BYTE8 = e.Key.ToString()
        If e.Key = Key.Return Then
            UpdateLine()
        Else
            ' Letter keys have one-character names, so digit and other keys, whose names are
            ' longer, never get here.
            If Len(BYTE8) = 1 Then Text5_KeyUp(BYTE8, Shift)
        End If
    End Sub
    Private Sub Text5_KeyUp(ByVal newKey As String, Shift As Integer)

        If ERRORTRAP Then On Error Resume Next
        ' Code 8, which deals with focus change
        ' DOES 'ENTER' directly in the text5 box coming here to deal with display

        Dim CapsLetter As String = UCase(newKey), NewKeyCode As Integer
        NewKeyCode = Asc(CapsLetter)
        If NewKeyCode = 13 And MessageShown Then
            MessageShown = False ' Unset this flag
        Else
            MessageShown = False
            ' Only A to Z are kept, and Right keeps the last three typed, upper-cased.
            If NewKeyCode < 65 Or NewKeyCode > 90 Then
                Text5.Text = OldText5 ' Cut out not allowed keys
            Else
                Text5.Text = Right(UCase(Text5.Text), 3) ' No more than 3 letters
            End If
            Text5.CaretIndex = Len(Text5.Text) ' Keep cursor at end

            OldText5 = Text5.Text ' Previously tested for punch validity
            If Len(Text5.Text) < 3 Then Exit Sub ' keep plugging away
            If Text2.IsHitTestVisible Then
                Text2.Focus() ' Point cursor to point entry
                ' In add mode, three letters are written into the spare line above END: with empty
                ' label, points and status, and another spare line is added.
                PunchFile(UBound(PunchFile) - 1) = Text5.Text & vbTab & vbTab & vbTab ' Disarm before transfer
                ExtendPunchFile() ' Add one spare line for a new punch entry
            End If
            SUBMESSAGE = "PunchValues.Text5_KeyUp"
            If Err.Number <> 0 Then ADDtoLOG()
        End If

    End Sub
    Private Sub VScroll1_ChangeHandler() Handles VScroll1.ValueChanged
        VScroll1_Change()
    End Sub
    Private Sub VScroll1_Change()
        If ERRORTRAP Then On Error Resume Next
        ' Logic is tangled here.
        If UBound(PunchFile) = 0 Then Exit Sub
        ' In add mode, the points are filled from the label before leaving the line.
        If MnuAddPunch.IsChecked Then Text2_LostFocus() ' so the point value may update

        ' This must run before IndexInFile is read from the scroll bar. Otherwise the edits in the
        ' boxes would be written onto the newly selected line.
        UpdateLine()
        IndexInFile = CInt(VScroll1.Value)

        Label5.Text = "Line " & Trim(IndexInFile)
        ShowPunchFile() ' Need to do this from here

        If Text1.IsFocused Then Text4.Focus() ' stays in centre of attention when punches changed.
        SUBMESSAGE = "PunchValues.Vscroll1_Change"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Value changes made while the form is loading are ignored, so they do not run UpdateLine on a
    ''' half-built form.
    ''' </summary>
    Private Sub VScroll2_ChangeHandler() Handles VScroll2.ValueChanged
        ' Quick fix to protect against Vscroll1 problem
        If FormJustLoaded Then VScroll2_Change()

    End Sub
    Private Sub VScroll2_Change()
        Scroll2Scrolled = True
        ShowStatus() : UpdateLine() : Scroll2Scrolled = False
    End Sub

    Private Sub UpdateLine()
        If ERRORTRAP Then On Error Resume Next
        ' Vscroll2 also switches states in the field name select box.
        ' And Vscroll1 selects the new pointer in the file.

        On Error Resume Next

        If Text2.Text = "DUMMY" Then Text2.Text = ""
        ' A punch with a status keeps its points, and an edit to them is undone.
        If Text4.Text <> "" Then ' Not for a punch with a status
            If Text3.Text <> OldText3 Then
                Text3.Text = OldText3 : Text2.Text = OldText2 ' blocked at default value
                MESSAGEACTIVE = True
                MsgBox("Do Not alter the points value of a Punch with a STATUS." _
                     + vbCrLf + "It will automatically have a zero score when Tags are read.")
            End If
        End If

        If Text2.Text <> OldText2 Then MeChanged = True
        If Text3.Text <> OldText3 Then MeChanged = True
        Dim Status As String = Text4.Text() ' save status flag

        ' Looks for a line whose label, the second field, equals the number in the search box.
        If Strings.Left(Text4.Text, 1) = "G" Then
            For t = 4 To UBound(PunchFile)
                CURRENT_LINE = PunchFile(t)
                StripToTab() : StripToTab() ' Pull out the punch ID, Label
                If BYTE0 = Text1.Text Then Exit For
            Next
            If BYTE0 <> Text1.Text Then
                Status = ""
                MESSAGEACTIVE = True
                MsgBox("Groups cannot be assigned to the non-existent Punch " & Text1.Text & ".")
            ElseIf BYTE0 = Text2.Text Then
                Status = "G-" & Text1.Text
            ElseIf Text1.Text = "" And Not Scroll2Scrolled Then
                Status = ""
                MESSAGEACTIVE = True
                MsgBox("Groups cannot be assigned to a Punch with no number.")
            Else ' Group Master points are shown here in text3
                Status = "G-" & Text1.Text
            End If

        End If

        ' Points must survive a round trip through Val. "60" passes, but "60.0", "05" or text fail
        ' and are replaced by ten times the label without its last digit. This replacement has no
        ' divide by ten.
        If CStr(Val(Text3.Text)) <> Text3.Text And Text3.Text <> "" Then
            Dim X As Double = 10 * Val(Strings.Left(Text2.Text, Len(Text2.Text) - 1))
            Text3.Text = Right(Str(X), Len(Str(X)) - 1)
            MESSAGEACTIVE = True
            MsgBox("Punch values must be numeric values. Changing value to default value.")
        End If

        ' The line is rebuilt from the four boxes, with the code trimmed, so any text past the
        ' status field is not carried over. A group status is stored as "G-" plus the number,
        ' while the box shows "GROUP-" plus the number.
        PunchFile(IndexInFile) = Trim(Text5.Text) & vbTab & Text2.Text & vbTab & Text3.Text & vbTab & Status
        ' Bug fix in case is typed in when there's no change there.
        Check4Changes() ' Check status of Punch data - do we show the save screen box

        If MeChanged Then
            Command2.Visibility = Windows.Visibility.Visible : MnuReview.Visibility = Windows.Visibility.Visible
        Else : Command2.Visibility = Windows.Visibility.Hidden : MnuReview.Visibility = Windows.Visibility.Hidden
        End If
        SUBMESSAGE = "PunchValues.UpDateLine"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub SaveMe()
        If ERRORTRAP Then On Error Resume Next

        UpdateLine() : IndexInFile = CInt(VScroll1.Value) : ShowPunchFile() ' Note doing this twice !!
        Check4Changes()

        If Not PunchChangeError Then
            ' Skipped after a revert in Check4Changes. WritePunchFile refreshes OrigPunchFile
            ' either way.
            CopyPunchFileToOrig()
        End If
        WritePunchFile() ' Save file
        Display.CallingForm = Me
        MeChanged = False
        Command2.Visibility = Windows.Visibility.Hidden ' Only happens once per setup file.
        MnuReview.Visibility = Windows.Visibility.Hidden
        ' Restores the spare entry line that WritePunchFile removed.
        If MnuAddPunch.IsChecked Then ExtendPunchFile() : ShowPunchFile() ' Add an extra blank line
        SUBMESSAGE = "PunchValues.SaveMe"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub FindAndDisplay() ' Double click handler
        If ERRORTRAP Then On Error Resume Next
        Dim x As String

        For s = 4 To UBound(PunchFile) - 1
            x = Strings.Left(PunchFile(s), 3)
            If x = OldText5 Then
                IndexInFile = s
                ShowPunchFile()

                Exit Sub
            End If
        Next
        If Not MnuAddPunch.IsChecked Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Re-enter an existing Punch ID CODE" & vbCrLf _
                           & "Or add Punch from FUNCTION menu.", MsgBoxStyle.OkOnly, "PUNCH " & OldText5 & " Not IN CATALOUE.")
            OldText5 = "" : Text5.Text = PunchIDcode : MessageShown = True

        Else
            ' In add mode, an unknown code fills the spare line above END: and selects it.
            PunchFile(UBound(PunchFile) - 1) = OldText5 & vbTab & vbTab & vbTab ' Disarm before transfer
            IndexInFile = UBound(PunchFile) - 1
            ShowPunchFile() ' Puts new punch into text5 etc., and sets up a new pointer.

            SUBMESSAGE = "PunchValues.FindAndDisplay"
            If Err.Number <> 0 Then ADDtoLOG()
        End If

    End Sub

    Private Sub AddString2SortFile()
        If ERRORTRAP Then On Error Resume Next

        CURRENT_LINE = SortString : Strip1Tab() ' First field is the ID.
        Dim k, l, s As Integer
        If PunchSortOption = 1 Then ' Alpha sort codes
            FIRSTRANK = Alpha2Dec(BYTE0) ' Easy as cutting up cheese
        ElseIf PunchSortOption = 2 Then ' Construct punchlabel index and add in numbers
            Strip1Tab() : FIRSTRANK = 0
            If BYTE0 <> "" Then FIRSTRANK = Val(BYTE0)
        ElseIf PunchSortOption = 3 Then ' Construct punchlabel index and add in numbers
            Strip1Tab() : Strip1Tab() : FIRSTRANK = 0
            If BYTE0 <> "" Then FIRSTRANK = Val(BYTE0)
        ElseIf PunchSortOption = 4 Then ' Construct punchlabel index and add in numbers
            Strip1Tab() : Strip1Tab() : Strip1Tab()
            If Strings.Left(BYTE0, 2) = "G-" Then BYTE0 = "GROUP"
            ' DEPART has no case of its own, so it ranks 8 together with any unknown status. Lower
            ' ranks sort first.
            Select Case BYTE0
                Case "TEST"
                    FIRSTRANK = 1
                Case "BRIEF"
                    FIRSTRANK = 2
                Case "START"
                    FIRSTRANK = 3
                Case "FINISH"
                    FIRSTRANK = 4
                Case "LAP"
                    FIRSTRANK = 5
                Case "GROUP"
                    FIRSTRANK = 6
                Case ""
                    FIRSTRANK = 7
                Case Else
                    FIRSTRANK = 8
            End Select

        End If
        ' So sort order is approximately key competitor punches least significant. Nuts in the center, 
        ' Keys at the bottom of the list, Status punches at the top.

        If UBound(SortFile) = 1 Then ' No previous punches added to file
            SortFile(1) = SortString
            PunchIndex1(1) = FIRSTRANK
            ReDim Preserve SortFile(2)
            ReDim Preserve PunchIndex1(2)
        Else
            ' This is an insertion sort. The new entry goes before the first entry with a strictly
            ' larger rank, so entries of equal rank keep their file order. Entries live in 1 to
            ' UBound-1, and the top slot is always the spare one.
            For k = 1 To UBound(SortFile) - 1 ' Search for first word E.G., "Walsh" = small number
                If FIRSTRANK < PunchIndex1(k) Then Exit For ' Have the spot
            Next ' K = Place in list to put this entry
            ReDim Preserve SortFile(UBound(SortFile) + 1) ' REDIM and Preserve. Get a free spot
            ReDim Preserve PunchIndex1(UBound(PunchIndex1) + 1)
            ' Example: ranks 3 and 5 sit in slots 1 and 2, and a 4 arrives. k is 2, the array
            ' grows to 4, s is 3, slot 3 takes the 5, and the 4 goes into slot 2.
            s = UBound(SortFile) - 1
            If k < s Then ' push them out.
                For l = k To s
                    ' Entries are moved up from the top down so none is overwritten before it is
                    ' copied. The last pass writes slot k, which the new entry then replaces.
                    SortFile(s + k - l) = SortFile(s + k - l - 1)
                    PunchIndex1(s + k - l) = PunchIndex1(s + k - l - 1)
                Next
            End If
            SortFile(k) = SortString
            PunchIndex1(k) = FIRSTRANK ' OR LEN(Sortstring) = alph or numeric sort
            SUBMESSAGE = "PunchValues.AddString2SortFile"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    Sub RXInterrupt()
        ' A line is only handled once the buffer ends in CR LF, and those two characters are
        ' dropped before parsing.
        If Right(SerialPortCode.BUFFER, 2) = vbCrLf Then
            CURRENT_LINE = Strings.Left(SerialPortCode.BUFFER, Len(SerialPortCode.BUFFER) - 2)
            BUFFER = "" : ProcessBuffer()
        Else
            If SerialPortCode.COMCONNECTED Then
                ' While connected, a "^" in a partial buffer hides the label on RogaineThing.
                If InStr(1, SerialPortCode.BUFFER, "^", CompareMethod.Text) <> 0 Then RogaineThing.HideLabel1()
            End If
        End If
    End Sub
    Private Sub ProcessBuffer() ' ,with a stateswitch

        DONEXTINLOOP = False
        CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE) ' Lifted straight from rogaineID form

        If CURRENT_LINE <> "" Then
            If InStr(1, CURRENT_LINE, "FOUND", CompareMethod.Text) <> 0 Then
                PunchInPlace = True : STATECOUNTER = 10
                PunchConnected() : Exit Sub
            End If
            If InStr(1, CURRENT_LINE, "LOST", CompareMethod.Text) <> 0 Then
                PunchInPlace = False
                If STATECOUNTER <> 160 Then STATECOUNTER = 200 Else STATECOUNTER = 180 ' Easy ?  
                DONEXTINLOOP = True
                PunchConnected() : Exit Sub
            End If

            ' If a special line comes through, process and exit
            If InStr(1, CURRENT_LINE, "Connected", CompareMethod.Text) <> 0 Then
                RogaineThing.Label1.Visibility = Windows.Visibility.Hidden ' Force hide if punch found first
                If Not INTERFACEFOUND Then
                    SPEAK("Foundinterface")
                End If
                INTERFACEFOUND = True
                Code.Delay(20) ' EXPERIMENTAL MAY NEED CHANGING

                DONEXTINLOOP = False : OUTPUT_LINE = "*B" : SendLine()
                Exit Sub
            End If
            If PunchInPlace Then
                DONEXTINLOOP = False
                If STATECOUNTER <> 0 Then
                    PunchConnected()
                    ' The loop only repeats while a step sets DONEXTINLOOP, as the rejected-code
                    ' branch does. The 180 step then clears it.
                    While DONEXTINLOOP ' Wait for change in state and process it
                        PunchConnected()
                    End While
                End If
            End If
        End If
    End Sub
    Private Sub PunchConnected()
        If ERRORTRAP Then On Error Resume Next

        ' The read cycle is driven by reader lines. FOUND sets 10, the next line moves 10 to 30,
        ' and the one after reads the code and sets 160. A further line moves 160 to 190. LOST at
        ' 160 gives 180; LOST at any other state gives 200. Both of those reset the state to 0.
        Select Case STATECOUNTER
            Case 10
                If MnuAddPunch.IsChecked Then
                    Label1.Text = "  Reading Punch" : Label1.Background = New SolidColorBrush(Colors.Blue)
                    Label1.Foreground = New SolidColorBrush(Colors.White)
                End If
                STATECOUNTER = 30 : Text2_LostFocus() ' In case point value has been changed, comment should save new value n
                OUTPUT_LINE = "B9" : SendLineLF()

            Case 30 ' Punch read, get ID code, show name and CP on screen, save point value to logfile.
                STATECOUNTER = 160 : ReadBaseID()
                ' If the state was changed to 200 while the code was being read, the read is
                ' abandoned without the LED lines or a beep.
                If STATECOUNTER = 200 Then Exit Sub ' Punch taken out too fast. Trap error return
                ' Only the last three characters of the read ID are used as the punch code.
                CurrentPunch = Right(BASEIDALPHA, 3) ' To put away compass swings every read
                If MnuAddPunch.IsChecked Then
                    Label1.Text = "Remove Punch" : Label1.Background = New SolidColorBrush(Colors.Yellow)
                    Label1.Foreground = New SolidColorBrush(Colors.Black)
                    ' In add mode, FindAndDisplay either selects the existing line or puts the new
                    ' code into the spare line.
                    OldText5 = CurrentPunch : FindAndDisplay() : VScroll1.Value = IndexInFile : VScroll1_Change()
                Else

                    UpdateLine() ' update status and points if any change and save. Not involved with interrupt flow
                    OldText5 = CurrentPunch : MessageShown = False : FindAndDisplay()
                    ' number read into punch code. If Findanddisplay decides the Punch ID is invalid, give error and exit
                    If MessageShown Then STATECOUNTER = 180 : DONEXTINLOOP = True : MessageShown = False : Exit Sub
                End If

                OUTPUT_LINE = "B104" : SendLineLF() ' Reset LED
                System.Threading.Thread.Sleep(50)
                OUTPUT_LINE = "B106" : SendLineLF() ' GIVE IT 3 MS DELAY SO SPEAKER CONTROL CAN WORK.
                SPEAK("ding")
                If Not SPOKEN Then Beep()
                If Text2.IsHitTestVisible And Text2.Text = "" Then
                    Text2.Focus() ' Point cursor to point entry if adding punches
                End If

            Case 160 ' Punch still in place? Otherwise practice compass sets punches in and out of window
                DONEXTINLOOP = False
                STATECOUNTER = 190
            Case 180 ' We're in CHANGE Punch name mode and the read punch is already known to us
                DONEXTINLOOP = False : STATECOUNTER = 0
                If MnuAddPunch.IsChecked Then
                    Label1.Text = "   Insert Punch" : Label1.Background = New SolidColorBrush(Colors.Green)
                    Label1.Foreground = New SolidColorBrush(Colors.Black)
                End If
            Case 190
            Case 200
                DONEXTINLOOP = False : STATECOUNTER = 0
                If MnuAddPunch.IsChecked Then
                    Label1.Text = "Error. Try again" : Label1.Background = New SolidColorBrush(Colors.Red)
                    Label1.Foreground = New SolidColorBrush(Colors.Black)
                End If
            Case Else
                Exit Sub
        End Select

        SUBMESSAGE = "PunchValues.PunchConnected " & STATECOUNTER.ToString()
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Reads PunchNums.txt from PARENTPATH into PunchFile and OrigPunchFile, both 1-based with
    ''' index 0 unused. Reading stops after the first line starting with END:, so anything below it
    ''' is never loaded and END: is the last element.
    ''' </summary>
    Private Sub LoadPunchFile()
        If ERRORTRAP Then On Error Resume Next
        Dim FName As String = PARENTPATH & "\PunchNums.txt"
        FName = Dir(FName)
        ' If Dir does not return this name, nothing is read, and PunchFile, PunchFileOpened and
        ' PunchEndLine stay as they were.
        If UCase(FName) <> "PUNCHNUMS.TXT" Then Exit Sub ' Not in this folder

        Dim Punch As String, s, FN As Integer
        FN = FreeFile()
        FileOpen(FN, PARENTPATH & "\PunchNums.txt", OpenMode.Input)
        ReDim PunchFile(0) : ReDim OrigPunchFile(0)
        PunchFileOpened = True : s = 1
        While Not EOF(FN)
            Punch = LineInput(FN)
            ' s tracks the index the line is about to take, so PunchEndLine ends as the index of
            ' END:. A file with no END: leaves PunchEndLine unchanged.
            If UCase(Strings.Left(Punch, 4)) = "END:" Then PunchEndLine = s
            ReDim Preserve PunchFile(UBound(PunchFile) + 1) : PunchFile(UBound(PunchFile)) = Punch
            ReDim Preserve OrigPunchFile(UBound(OrigPunchFile) + 1)
            OrigPunchFile(UBound(OrigPunchFile)) = Punch
            s += 1
            If UCase(Strings.Left(Punch, 4)) = "END:" Then Exit While
        End While
        FileClose(FN)
        ' Fewer than four lines cannot hold the header, the blank line, START: and END:, so this
        ' counts as no file and Form_Load builds one.
        If UBound(PunchFile) < 4 Then
            PunchFileOpened = False
        Else
            ReDim DISPLAYLINES(0) ' For Punches that are checking
            Display.CallingForm = Me
            Check_Punchnums() ' Set sorted file, set Status and create displaylines in Errors Module
        End If

        SUBMESSAGE = "PunchValues.LoadPunchFile"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    Private Sub CopyPunchFileToOrig()
        ReDim OrigPunchFile(UBound(PunchFile))
        For s As Integer = 1 To UBound(PunchFile)
            OrigPunchFile(s) = PunchFile(s)
        Next
    End Sub
    Private Sub WritePunchFile()
        If ERRORTRAP Then On Error Resume Next
        ' ReDim without Preserve empties OrigPunchFile, and the loop refills it to match what goes
        ' to disk.
        RemoveBlankLines() : ReDim OrigPunchFile(UBound(PunchFile))
        Dim FN, s As Integer
        FN = FreeFile()
        FileOpen(FN, PARENTPATH & "\PunchNums.txt", OpenMode.Output)
        For s = 1 To UBound(PunchFile)
            If s > 2 And PunchFile(s) = "" Then Continue For
            OrigPunchFile(s) = PunchFile(s) : Print(FN, PunchFile(s) & vbCrLf)
        Next
        FileClose(FN)
        SUBMESSAGE = "PunchValues.WritePunchFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Removes lines from 4 onward whose BYTE0 from GetTabDelimitedText is empty, by shifting later
    ''' lines down, and cuts the array after END:. This also removes the blank spare entry line that
    ''' ExtendPunchFile adds.
    ''' </summary>
    Private Sub RemoveBlankLines()
        If ERRORTRAP Then On Error Resume Next
        ' Watch this. It's getting complicated if there's an empty file. Happens sometimes
        Dim I, J As Integer

        ' In case junk left there, take out END: files, EMPTY LINES AND OTHER SUCH CRUFT
        I = 4
        While I <= UBound(PunchFile)
            CURRENT_LINE = PunchFile(I) : GetTabDelimitedText() ' Punch number
            If BYTE0 = "" Then ' No punchID = no Tagtime
                For J = I To UBound(PunchFile) - 1
                    PunchFile(J) = PunchFile(J + 1)
                    ' Only a line that is exactly END:, in any case, stops the shift and truncates
                    ' the array there.
                    If UCase(PunchFile(J)) = "END:" Then
                        PunchEndLine = J ' Set it up directly
                        ReDim Preserve PunchFile(J)
                        GoTo Endmark
                    End If
                Next
                I -= 1 : ReDim Preserve PunchFile(UBound(PunchFile) - 1)
            ElseIf UCase(BYTE0) = "END:" Then ' Found the end of it
                PunchEndLine = I : ReDim Preserve PunchFile(I) : GoTo Endmark
            End If
            I += 1
        End While
Endmark:
        ' Garbage debris in original file brought in END: from end, so tighten up the check
        ' If a new file has been added, do not redo the original punch file where the code is the same. 10/01/2014

        If Not FormJustLoaded Then ' Don't do it if adding to a punch file
            ' but REMOVE ALL THE BLANK LINES AT NEW ENTRY FILE
        Else ' *** LEAVE BLANK LINES IN IF ADDING OR REMOVING
            I = 4
            While I <= UBound(OrigPunchFile)
                ' When PunchFile is longer than OrigPunchFile, the original copy is left as it is.
                If UBound(PunchFile) > UBound(OrigPunchFile) Then Exit While
                CURRENT_LINE = OrigPunchFile(I) : GetTabDelimitedText() ' Punch number
                If BYTE0 = "" Then ' No punchID = no Tagtime
                    For J = I To UBound(OrigPunchFile) - 1
                        OrigPunchFile(J) = OrigPunchFile(J + 1)
                        If UCase(OrigPunchFile(J)) = "END:" Then
                            ReDim Preserve OrigPunchFile(J) : GoTo Endmark2
                        End If
                    Next
                    I -= 1 : ReDim Preserve OrigPunchFile(UBound(OrigPunchFile) - 1)
                ElseIf UCase(BYTE0) = "END:" Then ' Found the end of it
                    ReDim Preserve OrigPunchFile(I) : Exit While
                End If
                I += 1
            End While
Endmark2:
        End If

        ' Clamps the values so IndexInFile is always a line above END: and the scroll bar cannot
        ' reach END:.
        If PunchEndLine > UBound(PunchFile) Then PunchEndLine = UBound(PunchFile)
        If IndexInFile >= PunchEndLine Then IndexInFile = PunchEndLine - 1
        ShowPunchFile()
        VScroll1.Maximum = PunchEndLine - 1
        SUBMESSAGE = "PunchValues.RemoveBlankLines"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub SORT()

        If ERRORTRAP Then On Error Resume Next
        UpdateLine() ' Need UPDATE AS COMMENT IS UNSORTED AT THIS STAGE
        OldPunchIDcode = PunchIDcode
        ReDim SortFile(1) : ReDim PunchIndex1(1)
        Dim LastLine As Integer = UBound(PunchFile) - 1
        CURRENT_LINE = PunchFile(LastLine) : GetTabDelimitedText()
        If MnuAddPunch.IsChecked And BYTE0 = "" Then LastLine -= 1 ' Leave the spare entry line in place
        For s = 4 To LastLine
            SortString = PunchFile(s)
            AddString2SortFile()
        Next
        For s = 4 To LastLine
            PunchFile(s) = SortFile(s - 3)
        Next
        ' The punch that was on show is reselected by its code, since its line number has likely
        ' changed.
        OldText5 = OldPunchIDcode : FindAndDisplay() : VScroll1.Value = IndexInFile : ShowPunchFile()
        SUBMESSAGE = "PunchValues.SORT"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub SwapToNew()
        If ERRORTRAP Then On Error Resume Next
        ' Starts True so that a cancel, or a step skipped by an error, still stops the caller.
        CancelSwap = True ' Default
        UpdateLine() ' Save in memory any changes, if any
        If MeChanged Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Do you want to save changes?", MsgBoxStyle.YesNoCancel, "CHANGES MADE.")
            If Reply = 2 Then Exit Sub
            If Reply = 6 Then Command2_Click() ' save me
        End If
        CancelSwap = False : MeChanged = False
        SUBMESSAGE = "PunchValues.SwapToNew"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    Private Sub LoadHelpText()

        '                              HERE'S WHERE WE CHANGE THE WORDING.

        'Page 1 of context sensitve help goes here.

        HELPTEXT = vbCrLf + "You can add punches from another punch set to your event." + vbCrLf _
            + "This Is particularly useful for major events " + vbCrLf _
            + "where you should have two punches at each checkpoint for redundancy." + vbCrLf + vbCrLf _
            + "Place the Punchnums.txt file from the other set into a convenient folder," + vbCrLf _
            + "perhaps under 'TeamData or 'Temp'. You cannot use your event folder because you will over-write your own one.'" + vbCrLf + vbCrLf _
            + "You can choose to ADD to your Punchnums.txt file, or remove the ones you may have already added." + vbCrLf _
            + "You will be asked to find the other punchnums.txt file from an Explorer window." + vbCrLf _
            + "The rest is automatic." + vbCrLf + vbCrLf _
            + "There is no problem with combining Punch sets. You can have as many Punches labelled 64, for example," + vbCrLf _
            + "as you like. Users can only benefit from one of them, but it can be any one." + vbCrLf + vbCrLf _
            + "You can also safely assign one or more of these multiple punches to 'GROUP_' or other status punches." + vbCrLf _
            + "This will not  stop the remaining puches from scoring normally." + vbCrLf + vbCrLf + vbCrLf

        Try
            TEXT_WINDOW.Text1.Text = HELPTEXT
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Mouse_scroll(sender As Object, e As MouseWheelEventArgs) Handles Me.MouseWheel
        If ERRORTRAP Then On Error Resume Next
        ' The canvas is restrictive in designer mode. But here we can make the whole window clickable for whatever reason
        Dim D As Double = e.Delta ' +ive if up, -ive if down
        Dim P As Point = e.GetPosition(VScroll2) ' May as well send them all the same way
        ' The wheel over VScroll2 changes the status. Anywhere else it moves through the list,
        ' with up going to earlier lines.
        If P.X >= 0 And P.X < VScroll2.Width Then
            If P.Y >= 0 And P.Y < VScroll2.Height Then
                If D > 0 Then
                    If VScroll2.Value > VScroll2.Minimum Then VScroll2.Value -= 1
                Else
                    If VScroll2.Value < VScroll2.Maximum Then VScroll2.Value += 1
                End If
                Exit Sub
            End If
        End If
        If D > 0 Then
            If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value -= 1
        Else
            If VScroll1.Value < VScroll1.Maximum Then VScroll1.Value += 1
        End If
        SUBMESSAGE = "PunchValues.Mouse-scroll"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Text4_KeyPress(sender As Object, e As Input.KeyEventArgs) Handles Text4.PreviewKeyDown
        Text4Char = e.Key.ToString() ' Do some processing in the KeyUp sub
        If (e.Key >= Key.D0 And e.Key <= Key.D9) Or (e.Key >= Key.NumPad0 And e.Key <= Key.NumPad9) Then Text4Char = Right(Text4Char, 1)
    End Sub

    Private Sub Text4_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Text4.PreviewKeyUp
        Text4Key()
        ' Keeps UpdateLine from showing the no-number message while the group number is still
        ' being typed.
        Scroll2Scrolled = True ' Trap and kill block to change ID, Label, Points
        UpdateLine() : Scroll2Scrolled = False
    End Sub
    Private Sub Text4Key()
        If ERRORTRAP Then On Error Resume Next
        ' Special Text4 procedure to trap key pressed and assign a status
        Dim Text4Upper As String
        ' MyString is Static, so digits build up across key presses until G starts a new group.
        Static MyString As String
        If IsCharNumber(Text4Char) Then
            Text4Upper = Text4.Text
            If InStr(Text4Upper, "GROUP-", CompareMethod.Binary) <> 0 Then
                MyString += Strings.Left(Text4Char, 1) : Text1.Text = MyString : Text4.Text = "GROUP-"
            Else
                Text4.Text = "" : VScroll2.Value = 1
            End If
        Else
            ' Text4 is cleared first, so any key that matches no case, such as Back, leaves the
            ' status blank.
            Text4Upper = UCase(Text4Char) : Text4.Text = ""
            ' Now get selection. CAPS Finish gets through.
            ' UP CASE G and Goup or group
            Select Case Text4Upper
                Case "B"
                    Text4.Text = "BRIEF" : VScroll2.Value = 2
                Case "S"
                    Text4.Text = "START" : VScroll2.Value = 3
                Case "F"
                    Text4.Text = "FINISH" : VScroll2.Value = 4
                Case "D"
                    Text4.Text = "DEPART" : VScroll2.Value = 5
                Case "T"
                    Text4.Text = "TEST" : VScroll2.Value = 6
                Case "G"
                    Text4.Text = "GROUP-" : MyString = ""
                    Text1.Text = "" : Text1.Focus() : VScroll2.Value = 7
                Case "L"
                    Text4.Text = "LAP" : VScroll2.Value = 8
            End Select

        End If
        SUBMESSAGE = "PunchValues.Text4Key"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Compares PunchFile with OrigPunchFile and rebuilds DISPLAYLINES. Punches are matched only by
    ''' the first three characters of each line, so the code must be the leading three characters.
    ''' </summary>
    Private Sub Check4Changes()
        If ERRORTRAP Then On Error Resume Next
        If Not FormJustLoaded Then Exit Sub
        If ERRORTRAP Then On Error Resume Next
        ' Compare lines in Punchfile with original file
        ' Find line that's not in the original
        PunchChangeError = False
        MeChanged = False ' This is the "there's been a change" flag.
        ReDim DISPLAYLINES(0) ' For Punches that are checking
        If UBound(PunchFile) < 4 Or UBound(OrigPunchFile) < 4 Then Exit Sub

        Dim PunchCount, OrigPunchCount, CheckCount As Integer
        Dim FindLine, ReplaceLine, OrigLine, NewLine, Errstring, PunchID, LineMessage As String
        Dim s, DRPCNT, t As Integer
        Dim ErrorMessage As String = ""

        ' Check overall number of lines In punchfile
        If UBound(PunchFile) <> UBound(OrigPunchFile) Then
            MeChanged = True
            If MnuAddPunch.IsChecked Then ' else punches have been added or deleted
                ' In add mode, one extra line is the spare entry line from ExtendPunchFile and
                ' does not count as a change.
                If UBound(PunchFile) = UBound(OrigPunchFile) + 1 Then MeChanged = False
            Else
                MeChanged = True
                ' Outside a review, a length difference marks the list changed and skips the
                ' line-by-line compare.
                If PreviewChange = False Then ErrorMessage = "Extra lines added." + vbCrLf : Exit Sub
            End If
        End If

        DRPCNT = UBound(OrigPunchFile) - 1
        ' The loop stops before the last line of the shorter array, which normally holds END:.
        If UBound(PunchFile) < UBound(OrigPunchFile) Then DRPCNT = UBound(PunchFile) - 1 ' Don't fall over
        For OrigPunchCount = 4 To DRPCNT
            OrigLine = OrigPunchFile(OrigPunchCount)
            PunchID = Strings.Left(OrigLine, 3) : CheckCount = 0 ' Count to see if it's been duplicated in punchfile or lost
            For PunchCount = 4 To UBound(OrigPunchFile) - 1
                If PunchCount > UBound(PunchFile) Then
                    CheckCount = 1
                    Exit For
                End If
                NewLine = PunchFile(PunchCount)
                ReplaceLine = Strings.Left(NewLine, 3)

                If PunchID = ReplaceLine Then
                    CheckCount += 1
                    ' Punch ID of punch in original matches that in the punchfile
                    If (CheckCount > 1) And (PunchCount > OrigPunchCount) Then
                        If StripTrailingTabs(OrigLine) <> StripTrailingTabs(NewLine) Then
                            FindLine = Strings.Left(OrigLine, 3)
                            LineMessage = " One Punch " & FindLine & " is on two lines which have different information." & vbCrLf _
                                 & " Line " & OrigPunchCount & " = " & OrigLine & vbCrLf _
                                 & " Line " & PunchCount & " = " & NewLine & vbCrLf
                            Errstring = " Click YES to remove line " & OrigPunchCount & ", NO to remove line " & PunchCount & ", or CANCEL to leave as is."
                            MESSAGEACTIVE = True
                            Reply = MsgBox(LineMessage & Errstring, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.DefaultButton2 Or _
                                         MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel, "FATAL ERROR IN PUNCH FILE")
                            ' Yes clears the earlier line and No clears the later one, in both
                            ' arrays. The emptied line is dropped later by RemoveBlankLines.
                            If Reply = 6 Then ' Yes
                                PunchFile(OrigPunchCount) = "" : OrigPunchFile(OrigPunchCount) = ""
                                OrigLine = NewLine : CheckCount -= 1 : MeChanged = True
                            ElseIf Reply = 7 Then ' No
                                PunchFile(PunchCount) = "" : OrigPunchFile(PunchCount) = ""
                                NewLine = OrigLine : CheckCount -= 1 : MeChanged = True
                            Else ' 2 = Cancel
                                ErrorMessage += LineMessage ' To add this to following
                                If PunchFile(OrigPunchCount) <> OrigPunchFile(OrigPunchCount) Then _
                                    ErrorMessage += "Fatal error on line " & OrigPunchCount & vbCrLf
                                If PunchFile(PunchCount) <> OrigPunchFile(PunchCount) Then _
                                    ErrorMessage += "Fatal error on line " & PunchCount & vbCrLf
                            End If
                        Else
                            FindLine = Strings.Left(OrigLine, 3)
                            LineMessage = " One Punch " & FindLine & " is duplicated on two lines " & OrigPunchCount & ", " & PunchCount & vbCrLf
                            Errstring = " Click OK to remove line " & OrigPunchCount & ", or CANCEL to leave as is."
                            MESSAGEACTIVE = True
                            Reply = MsgBox(LineMessage & Errstring, MsgBoxStyle.OkCancel _
                                        Or MsgBoxStyle.Critical, "ERROR IN PUNCH FILE")
                            If Reply = 1 Then
                                PunchFile(OrigPunchCount) = "" : OrigPunchFile(OrigPunchCount) = ""
                            Else
                                ErrorMessage += "Warning - " & LineMessage & vbCrLf
                            End If
                        End If
                    End If
                    ' OrigLine is the old line last saved, NewLine is the same line as changed by user.
                    If OrigLine <> NewLine And OrigPunchCount = PunchCount Then ' Same Punches and a change was made

                        ReplaceLine = Trim(StripTrailingTabs(OrigLine)) : FindLine = Trim(StripTrailingTabs(NewLine))
                        If ReplaceLine <> FindLine Then ' Real change, not just a space
                            LINEWITHTABS = ReplaceLine : Space_the_Tabs()
                            CURRENT_LINE = "Original= " & TABSPACEDLINE : ADD_DISPLAYLINES()
                            LINEWITHTABS = FindLine : Space_the_Tabs()
                            CURRENT_LINE = "New line= " & TABSPACEDLINE : ADD_DISPLAYLINES() : CURRENT_LINE = "" : ADD_DISPLAYLINES() : MeChanged = True
                        End If
                    End If
                End If
            Next ' Add changed line
            ' A code that is present in the original but absent from PunchFile is fatal and
            ' triggers the full revert below.
            If CheckCount = 0 Then ErrorMessage += "Fatal. Punch " & PunchID & " on line " & OrigPunchCount & " has been incorrectly removed." + vbCrLf
        Next
        ' ADD IN ANY FURTHER PUNCHES IN ORIG NOT INCLUDED IN NEW ONE
        ' And, if adding new files, IN ANY NEW ONES IN NEW, NOT IN ORIG
        s = UBound(PunchFile) - UBound(OrigPunchFile) ' Difference between old and new
        If s > 0 Then
            ' Lines past the original length, up to the one before the last, are listed as added.
            For t = UBound(OrigPunchFile) To UBound(PunchFile) - 1
                CURRENT_LINE = PunchFile(t) : GetTabDelimitedText()
                If BYTE0 <> "" Then CURRENT_LINE = "Added line " & PunchFile(t) : ADD_DISPLAYLINES()
            Next
        ElseIf s < 0 Then ' See if line added or removed here
            ErrorMessage &= "The un-saved Punchfile has " & UBound(PunchFile).ToString & _
                " lines, the original has " & UBound(OrigPunchFile).ToString & " lines." + vbCrLf
            CURRENT_LINE = "The un-saved Punchfile has " & UBound(PunchFile).ToString & _
                ", the original has " & UBound(OrigPunchFile).ToString & " lines." + vbCrLf
            ADD_DISPLAYLINES() ' Also summary
        End If

        If InStr(1, ErrorMessage, "Fatal", CompareMethod.Text) <> 0 Then
            ErrorMessage &= "Reverting to original file." & vbCrLf & "Re-do any alterations."
            MESSAGEACTIVE = True
            Reply = MsgBox(ErrorMessage, MsgBoxStyle.Critical, "CORRUPTED DATA.")
            ' PunchFile is replaced by the original, and PunchChangeError tells SaveMe not to copy
            ' it back over OrigPunchFile.
            PunchChangeError = True : ReDim PunchFile(UBound(OrigPunchFile))
            For I = 1 To UBound(OrigPunchFile)
                PunchFile(I) = OrigPunchFile(I)
            Next
            MeChanged = False ' Pretend there's no change to save... awkward
        ElseIf ErrorMessage <> "" Then
            MESSAGEACTIVE = True
            Reply = MsgBox(ErrorMessage, MsgBoxStyle.Information, "WARNING -") ' No error message if numbers vary, if all saving and none shuffling
        End If

        SUBMESSAGE = "PunchValues.Check4Changes"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Sub StartReader()
        OUTPUT_LINE = "*B" : SendLine() ' activate reader
    End Sub

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If ERRORTRAP Then On Error Resume Next
        If Not FormJustLoaded Then Exit Sub
        ' The height follows the width, so the window keeps its shape.
        Me.Height = MyRatio * Me.Width + TitleHeight ' Stop user mucking about with dimensions
        SUBMESSAGE = "PunchValues.Sizecganged"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
