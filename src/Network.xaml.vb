' Edits the network setup for event scoring: Text1 holds the folders of the scoring computers, one
' per line, and Text2 holds the event source computer. The list lives in the shared NETWORKPATHS
' array, filled from index 1, and in Network_Options.txt under PARENTPATH. Loading fills both
' boxes from that file, and the browse button adds folders through a folder dialog. Save rebuilds
' NETWORKPATHS from the boxes and writes it back, while Exit or closing the window compares Text1
' with NETWORKPATHS and offers to save. Box text is parsed through the shared CURRENT_LINE,
' GetLine and BYTE0, so each loop loads CURRENT_LINE first.
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Windows.Input
Imports System.Windows.Xps.Serialization
Class Network
    ''' <summary>
    ''' Holds the last MsgBox answer, which is tested against vbYes and vbCancel.
    ''' </summary>
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    ''' <summary>
    ''' Either "Text1" or "Text2"; it is set by clicking a box or its label and decides which prompt
    ''' Command3 shows and which box the chosen folder goes into.
    ''' </summary>
    Dim WhichTextBox As String
    Dim HelpMessage As String
    ''' <summary>
    ''' Set True only by Command4 just before it closes the window, so Form_Unload skips asking a
    ''' second time about an unsaved list.
    ''' </summary>
    Dim ExitClicked As Boolean
    ''' <summary>
    ''' The ratio of client height (window height less TitleHeight) to width, fixed in Form_Load, so
    ''' that resizing keeps the window's proportions.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim FirstHeight As Double
    Dim FirstWidth As Double
    ''' <summary>
    ''' Stays False until Form_Load has measured MyRatio, so SizeChanged events raised before that
    ''' leave the height alone.
    ''' </summary>
    Dim FormJustLoaded As Boolean
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Example: a 400 by 600 window becomes 403 high, so MyRatio = 370 / 600; a SCREENMAG
            ' of 1.5 widens it to 900, and the height becomes 370 / 600 * 900 + 33 = 588 (before
            ' the extra 0.99 scaling).
            Dim NewHeight As Double = MyRatio * Me.Width + TitleHeight
            Me.Height = NewHeight
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        TitleHeight = 33.0#
        Dim HeightOffset = 3.0#
        FirstHeight = Me.Height + HeightOffset
        FirstWidth = Me.Width
        Me.Height = Me.Height + HeightOffset
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        Label1.Text = "Click here and browse to find the source of Event files." & vbNewLine & "This is the computer you read from."
        Label2.Text = "Click here And browse to add all scoring computers." & vbNewLine & "These are the computers you write to."
        Label1.ToolTip = "Activates the textbox below, to allow BROWSE to find your Event Ssource computer." & vbNewLine &
                          "This is where Tagnums.txt, course data, and Punchnums.txt is maintained."

        Label2.ToolTip = "Activates the textbox below, to allow BROWSE to find all the scoring computers" & vbNewLine &
                          "which you will use To read Tags. These will be updated from you As you score," & vbNewLine &
                          "but you should use the SYNCHRONISE menu from ReadTags if you have just started." & vbNewLine &
                          "This will download existing scored records from all the networked computers."
        Text1.ToolTip = "CLick here And use BROWSE to find all the scoring computers which you will use to read Tags." & vbNewLine &
                          "These will be updated from you As you score. When VALIDATED  And SAVED," & vbNewLine &
                          "use the SYNCHRONISE menu from ReadTags if you have just started." & vbNewLine &
                          "This will download existing scored records from all the networked computers."
        Text2.ToolTip = "CLick here And use BROWSE to find your Event Ssource computer." & vbNewLine &
                          "This Is where Tagnums.txt, course data, And Punchnums.txt Is maintained." & vbNewLine &
                          "If theseThenThen are On your computer, leave blank Or enter Me."

        ' With ERRORTRAP set, errors are skipped and the routine passes any remaining Err.Number
        ' to ADDtoLOG at the end, with SUBMESSAGE naming the routine; the early Return below skips
        ' that check.
        If ERRORTRAP Then On Error Resume Next
        Text1.Focus()
        WhichTextBox = "Text1"
        ' An empty NETWORKPATHS (only the unused slot 0) leaves both boxes as designed and skips
        ' reading Network_Options.txt; only the window is scaled.
        If UBound(NETWORKPATHS) = 0 Then
            FormJustLoaded = True
            Me.Width *= SCREENMAG
            Me.Width *= 0.99
            Return
        Else
            Text1.Text = ""
            Text2.Text = "Me"
            If My.Computer.FileSystem.FileExists(PARENTPATH & "\Network_Options.txt") Then
                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, PARENTPATH & "\Network_Options.txt", OpenMode.Input)
                ' A line holding "=" is the saved event source and replaces Text2; every other
                ' line is a scoring folder and is appended to Text1.
                Do Until EOF(READFILENUMBER)
                    Dim A As String = LineInput(READFILENUMBER)
                    A = Trim(A)
                    Dim X = InStr(A, "=")
                    ' InStr returns 0 when there is no "=", and Nothing compares equal to 0, so
                    ' this branch runs only when an "=" was found.
                    If Not X = Nothing Then
                        ' Drops everything up to the "=" and the one character after it; for
                        ' "Event SOURCE = \\PC" the "=" is at 14, so Right keeps 19 - 14 - 1 = 4
                        ' characters, "\\PC".
                        A = Right(A, Len(A) - X - 1)
                        Text2.Text = A
                    Else
                        Text1.Text &= A & vbNewLine
                    End If
                Loop
                FileClose(READFILENUMBER)
            End If
            Text1_Click()
            Text1.Focus()
            ExitClicked = False
            If TEXTVISIBLE Then
                TEXT_WINDOW.LastWindow = Me
            End If
            SUBMESSAGE = "Network.Form_Load"
            If Err.Number Then
                ADDtoLOG()
            End If
            FormJustLoaded = True
            Me.Width *= SCREENMAG
            Me.Width *= 0.99
        End If
    End Sub 'Form_Load
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Rebuilds NETWORKPATHS from the boxes, writes it to Network_Options.txt, reloads the paths in
    ''' READ_TAGS and closes the window; Command4 and Form_Unload call it when the user answers Yes.
    ''' </summary>
    Private Sub Command1_Click()
        '              Saves the network paths list in file Network_Options.txt

        If ERRORTRAP Then On Error Resume Next
        CURRENT_LINE = Text1.Text
        ' Slot 0 is never filled, so UBound(NETWORKPATHS) equals the number of stored paths.
        ReDim NETWORKPATHS(0)
        Do
            GetLine()
            ' The loop ends only when GetLine yields an empty item and CURRENT_LINE is empty, so
            ' blank lines in the middle are skipped rather than ending the list.
            If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do
            If Not BYTE0 = "" Then
                ReDim Preserve NETWORKPATHS(UBound(NETWORKPATHS) + 1)
                NETWORKPATHS(UBound(NETWORKPATHS)) = BYTE0
            End If
        Loop
        CURRENT_LINE = Text2.Text
        GetLine()
        ' A blank source, or one starting with "ME" in any case, means the event files are on this
        ' computer, so no source entry is written.
        If Not BYTE0 = "" And Not Strings.Left(UCase(BYTE0), 2) = "ME" Then
            ReDim Preserve NETWORKPATHS(UBound(NETWORKPATHS) + 1)
            ' The "Event SOURCE = " prefix is what Form_Load looks for (the "=") to put this path
            ' back into Text2.
            NETWORKPATHS(UBound(NETWORKPATHS)) = "Event SOURCE = " & BYTE0
        End If
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\Network_Options.txt", OpenMode.Output)
        ' Starts at 1 so the empty slot 0 is not written; one line per entry.
        For J = 1 To UBound(NETWORKPATHS)
            Print(WRITEFILENUMBER, (NETWORKPATHS(J) & vbNewLine))
        Next J
        FileClose(WRITEFILENUMBER)
        SPLASH(2000, "Ding", "Paths saved To Network_Options.txt.")
        READ_TAGS.LoadNetworkpaths()
        Me.Close()
        SUBMESSAGE = "Network.Command1_Click"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub 'Command1_click
    Public Sub Command2_ClickHandler() Handles Command2.Click
        Me.Cursor = Cursors.Wait
        RogaineID.DoEvents()
        Command2_Click()
        Me.Cursor = Cursors.Arrow
        RogaineID.DoEvents()
    End Sub
    Sub Command2_Click()
        Dim FormWasClosed As Boolean
        ' With no saved list, Text1 is copied into NETWORKPATHS just for ValidateNet, and
        ' NETWORKPATHS is emptied again afterwards, so validating does not change the saved state.
        If UBound(NETWORKPATHS) = 0 Then
            FormWasClosed = True
            CURRENT_LINE = Text1.Text
            Do
                If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do
                GetLine()
                ReDim Preserve NETWORKPATHS(UBound(NETWORKPATHS) + 1)
                NETWORKPATHS(UBound(NETWORKPATHS)) = BYTE0
                BYTE0 = ""
            Loop
        End If
        ValidateNet()
        If FormWasClosed Then
            ReDim NETWORKPATHS(0)
            Return
        End If
    End Sub

    '______________________________________________________________________________________________
    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub
    Private Sub Command3_Click()
        Dim FindPath As String

        If ERRORTRAP Then On Error Resume Next
        Dim EXEDIR As String = EXECURDIR
        Dim PARENTDIR As String = PARENTPATH
        Dim MyDocs As String = MYDOCSPATH
        Dim PROMPT As String

        If WhichTextBox = "Text1" Then
            Text1.Focus()
            PROMPT = "A Windows Explorer box will open." & vbNewLine &
                             "Use this to select a network folder to include in event scoring, " & vbNewLine &
                             " and Click SAVE. Repeat for other network folders. When finshed, click CANCEL."
        Else
            WhichTextBox = "Text2"
            Text2.Focus()
            PROMPT = "A Windows Explorer box will open." & vbNewLine &
                             "Use this to select the computer to download Tagnums, PunchNums, and Tagreader_Options.txt from, " & vbNewLine &
                             " And Click  SAVE."
        End If

        MESSAGEACTIVE = True
        MsgBox(PROMPT, MsgBoxStyle.Information)
        ' Starts the source search from PARENTPATH, or from the documents folder when PARENTPATH
        ' is empty; scoring folders start from the public documents folder instead.
        FindPath = PARENTDIR
        If FindPath = "" Then FindPath = MyDocs
        Dim FBD As New System.Windows.Forms.FolderBrowserDialog
        With FBD
            .RootFolder = Environment.SpecialFolder.Desktop
            .SelectedPath = "C:\Users\Public\Documents"
            If WhichTextBox = "Text2" Then .SelectedPath = FindPath
            .Description = "Find Or create another Event folder To share With yours, And Click OK."
            .ShowNewFolderButton = True
            Do
                ' Cancel jumps past the code after the loop, so for Text1 the browser keeps
                ' reopening and appending folders until the user cancels.
                If .ShowDialog().ToString = "Cancel" Then GoTo ExitLoop
                FindPath = .SelectedPath
                PROMPT = .SelectedPath.ToString
                If WhichTextBox = "Text1" And Not FindPath = "" Then
                    Text1.Text &= FindPath & vbNewLine
                Else
                    ' For the source, the loop ends only on a folder not already in Text1;
                    ' choosing one that is listed reopens the dialog.
                    If Not FindPath = "" Then
                        Text2.Text = FindPath & vbNewLine
                        If InStr(Text1.Text, FindPath) = 0 Then Exit Do
                    End If
                End If
            Loop
        End With
        ' Reached only after a source was picked: the source folder is also added to the scoring
        ' list, and the browse button goes back to filling Text1.
        Text1.Text &= FindPath & vbNewLine
        WhichTextBox = "Text1"
ExitLoop:
        SUBMESSAGE = "Network.Command3_Click"
        If Err.Number Then
            ADDtoLOG()
        End If

    End Sub 'COMMAND3.CLICK

    '______________________________________________________________________________________________
    Private Sub Command4_ClickHandler() Handles Command4.Click
        Command4_Click()
    End Sub
    Private Sub Command4_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Counter As Integer = 0
        Dim Result As Boolean = False
        ExitClicked = False
        CURRENT_LINE = Text1.Text
        ' Walks Text1 item by item against NETWORKPATHS(1), NETWORKPATHS(2) and so on; a different
        ' item, or more items than stored, marks the list as changed.
        Do
            GetLine()
            If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do
            If Not BYTE0 = "" Then
                Counter += 1
                If Counter > UBound(NETWORKPATHS) Then
                    Result = True
                ElseIf Not (BYTE0 = NETWORKPATHS(Counter)) Then
                    Result = True
                End If
            End If
        Loop
        ' The count test also catches a Text1 shorter than the stored list, which the item loop
        ' alone would not notice.
        If Result = True Or Not Counter = UBound(NETWORKPATHS) Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Your Network list has changed. " & vbNewLine &
                                         "Do you want To save the changes?" & vbNewLine &
                                         "Click YES To save, NO To ignore changes, or CANCEL To continue.",
            vbYesNoCancel, "NETWORK PATHS CHANGED.")
            ' Yes saves, and Command1_Click closes the window; Cancel leaves the window open; No
            ' falls through and closes without saving.
            If Reply = vbYes Then
                Command1_Click()
            ElseIf Reply = vbCancel Then
                Exit Sub
            End If
        End If
        ' Must be set before Me.Close, because the Closed event runs Form_Unload, which reads
        ' ExitClicked.
        ExitClicked = True
        Me.Close()
        SUBMESSAGE = "Network.Command4_Click"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub 'COMMAND4.CLICK
    Public Sub StartReader()

    End Sub

    '______________________________________________________________________________________________
    Private Sub Form_UnloadHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub
    Private Sub Form_Unload()
        If ERRORTRAP Then On Error Resume Next
        Dim Counter As Integer = 0
        Dim Result As Boolean = False
        ' After Exit the list was already checked, so only the text window is closed; any other
        ' close, such as the title-bar button or Save, runs the same changed-list check with only
        ' Yes or No.
        If ExitClicked Then
            CLoseTextWindow()
        Else
            CURRENT_LINE = Text1.Text
            Do
                GetLine()
                If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do
                If Not BYTE0 = "" Then
                    Counter += 1
                    If Counter > UBound(NETWORKPATHS) Then
                        Result = True
                    ElseIf Not (BYTE0 = NETWORKPATHS(Counter)) Then
                        Result = True
                    End If
                End If
            Loop
            If Result = True Or Not Counter = UBound(NETWORKPATHS) Then
                MESSAGEACTIVE = True
                Reply = MsgBox("Your Network list has changed. " & vbNewLine &
                                                 "Do you want To save the changes?" & vbNewLine &
                                                 "Click YES To save, Or NO to ignore changes.",
                                                 MsgBoxStyle.YesNo, "NETWORK PATHS CHANGED.")
                If Reply = vbYes Then
                    Command1_Click()
                End If
            End If
            ' The text window is closed whichever answer is given.
            CLoseTextWindow()
            SUBMESSAGE = "Network.Form_Unload"
            If Err.Number Then
                ADDtoLOG()
            End If
        End If
    End Sub 'FORM_UNLOAD
    Private Sub CLoseTextWindow()
        ' Closes every open window named "WPFTextWindow", so no text window outlives this form.
        For Each Win As System.Windows.Window In System.Windows.Application.Current.Windows
            If Win.Name = "WPFTextWindow" Then
                Win.Close()
            End If
        Next
    End Sub
    Private Sub Text1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text1.PreviewMouseUp
        Text1_Click()
    End Sub
    Private Sub Text1_Click()
        WhichTextBox = "Text1"
        Text1.Focus()
    End Sub
    '		SELECT A TEXT BOX Called Text1. Receive whatever you type.		
    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.PreviewMouseUp
        ' Label2 describes the scoring computers, so it selects Text1; Label1 describes the event
        ' source and selects Text2.
        Text1_Click()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.PreviewMouseUp
        Text2_Click()
    End Sub

    Private Sub MnuHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuHELP.Click
        MnuAllocationHelp_Click()
    End Sub
    Private Sub MnuAllocationHelp_Click()
        If ERRORTRAP Then On Error Resume Next
        HelpMessage = ""
        ' Any open help window is closed first, so only one help window, opened for "Network", is
        ' shown.
        For Each Win As System.Windows.Window In System.Windows.Application.Current.Windows
            If Win.Name = "WPFHelpMaster" Then Win.Close()
        Next
        Dim HelpMaster As New HelpMaster
        With HelpMaster
            .HelpCallingName = "Network"
            .HelpCallingForm = Me
            .Show()
        End With
        SUBMESSAGE = "Network.mnuAllocationHelp_Click"
        If Err.Number Then
            ADDtoLOG()
        End If
    End Sub 'MNUALLOCATIONHELP.CLICK

    Private Sub Text2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text2.PreviewMouseUp
        Text2_Click()
    End Sub
    Private Sub Text2_Click()
        WhichTextBox = "Text2"
        Text2.Focus()
    End Sub

End Class
