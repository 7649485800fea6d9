' Drives the window that links tags to teams: FirstLoad warns about using the spreadsheet instead,
' loads or re-sorts the tag lines in TAGGFILE and picks a starting line. The button handlers then
' clear, de-allocate, sort, save or close. TAGGFILE is the shared working array, and its data
' lines run from index 4 up to UBound minus 1. ShowTagFile draws the line at IndexInFile with up
' to four neighbours on each side and refills the edit boxes. Most edits end in ShowSave, which
' reruns Check4Changes to show or hide the save controls, and errors may be skipped and logged
' through ADDtoLOG under the routine named in SUBMESSAGE.
Option Strict Off
Option Explicit On

Imports System.Windows.Media
Imports VB = Microsoft.VisualBasic
Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window


    ''' <summary>
    ''' Can close the window and return early in three cases: the user declines either spreadsheet
    ''' prompt, or no tag file opened when PermFile is off.
    ''' </summary>
    Public Sub FirstLoad()
        ' With ERRORTRAP set, runtime errors do not stop the load; the last error is logged at the
        ' end instead.
        If ERRORTRAP Then On Error Resume Next
        Dim OLDPOINT, INDEX, F As Integer
        Dim FF As Integer
        ' In read-to-assign mode the user either keeps that mode through MnuTagsDirect_Click, or
        ' reverts, in which case AutoFile1 and AutoFile2 are written one per line to
        ' AutoTag_Options.txt.
        If LiveRegistration Then
            LoadTagFile()
            ' Form_Activate sees this flag and refocuses the window after the message box closes.
            MESSAGEACTIVE = True
            Reply = MsgBox("You are in 'Assign Tags by reading' mode. CLick 'YES' to continue, or 'NO' to revert to standard mode.", 4, "ALLOCATION BY READING TAGS.")
            LiveRegistration = False
            If Reply = vbYes Then
                LiveRegistration = False
                MnuTagsDirect_Click()
                Text6.Focus()
            Else
                MnuTagsDirect.IsChecked = False
                FF = FreeFile()
                FileOpen(FF, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)
                Print(FF, AutoFile1 & vbCrLf)
                Print(FF, AutoFile2 & vbCrLf)
                FileClose(FF)
            End If
        End If
        Dim Harry As String = ""
        FindSpreadSheet()
        ' A comma in LOGREAD that is not its last character selects the plural message:
        ' "a.xls,b.xls" has its comma at 6 of 11 and so reads as several files, while "a.xls," has
        ' its comma at 6 of 6 and gives the singular text.
        OLDPOINT = InStr(1, LOGREAD, ",")
        If OLDPOINT <> 0 And OLDPOINT < Len(LOGREAD) Then
            Harry = "There are some speadsheet files, " & LOGREAD & " in your event folder." & vbCrLf _
            & "You should use one of these to assign Tags instead of this button."
        ElseIf OLDPOINT <> 0 Then
            Harry = "There is a speadsheet file " & LOGREAD & " in your event folder." & vbCrLf _
            & "You should use this to assign Tags instead of using this button."
        End If

        ' vbDefaultButton2 makes No the default, so pressing Enter closes the window.
        If LOGREAD <> "" And Not NAMESOPTIONSEXISTS And Not LiveRegistration Then
            MESSAGEACTIVE = True
            Reply = MsgBox(Harry & vbCrLf & vbCrLf & _
                           "The 'TAGS to TEAMS' window should only be used if you are assigning tags by reading them." & vbCrLf & vbCrLf & _
                           "Do you still wish to open Tags to Teams?", vbYesNo + vbDefaultButton2, "USE EVENTENTRIES.XLS")
            If Reply = vbNo Then
                Me.Close()
                Exit Sub
            End If
        ElseIf LOGREAD = "" And Not NAMESOPTIONSEXISTS And Not LiveRegistration Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You should place the spreadsheet EventEntries.xls in your event folder." & vbCrLf & _
                           "Use it to assign Tags to teams instead of this button." & vbCrLf & vbCrLf & _
                           "The 'TAGS to TEAMS' window should only be used if you are assigning tags by reading them." & vbCrLf & vbCrLf & _
                           "Do you still wish to open TAGS to TEAMS?", vbYesNo + vbDefaultButton2, "USE EVENTENTRIES.XLS")
            If Reply = vbNo Then
                Me.Close()
                Exit Sub
            End If
        End If

        ' A false AutoTagsUsed means a fresh load from disk; the Else branch re-sorts the lines
        ' already in TAGGFILE without reading a file.
        If AutoTagsUsed = False Then
            TagFileNotFound = False
            FileSource = "TagNums.txt"
            ' Only a missing TagNums.txt aborts; when PermFile is set, a failed open of
            ' TagTeams.txt carries on.
            If PermFile Then FileSource = "TagTeams.txt"
            LoadTagFile()
            If TagFileOpened = False And PermFile = False Then
                TagFileNotFound = True
                MESSAGEACTIVE = True
                Reply = MsgBox("TAGNUMS.TXT file not found." & vbCrLf & "Run ERASE TAGS .. New Event, and " & vbCrLf & "erase ALL Tags to create this file.", vbExclamation, "MISSING FILE")
                ExitUsed = True
                Me.Close()
                Exit Sub
            End If

            ' With an upper bound of exactly 5, index 4 is the only data line; the first non-zero
            ' STACKCOLUMN1 number is then proposed and positioning is skipped.
            If LiveRegistration Then
                F = UBound(TAGGFILE)
                CURRENT_LINE = TAGGFILE(F - 1)
                StripToTab()
                StripToTab()
                If F = 5 Then
                    For INDEX = 1 To UBound(STACKCOLUMN1)
                        Dim NUMB As String = STACKCOLUMN1(INDEX)
                        If Val(NUMB) <> 0 Then
                            Text6.Text = NUMB
                            GoTo cont
                        End If
                    Next
                End If
                F = 0
                BYTE0 = ""
                BYTE2 = ""
                OLDPOINT = UBound(TAGGFILE)
                ' F follows the last line of 6 or more characters. The first shorter line after
                ' that ends the scan, and the line at F is split: the first GetTabDelimitedText
                ' result goes to BYTE2, and BYTE0 holds the second. A short line at index 4 still
                ' sets F, because F is 0 there.
                For INDEX = 4 To OLDPOINT
                    CURRENT_LINE = Trim(StripTrailingTabs(CStr(TAGGFILE(INDEX))))
                    If Len(CURRENT_LINE) < 6 And F > 0 Then
                        CURRENT_LINE = CStr(TAGGFILE(F))
                        GetTabDelimitedText()
                        BYTE2 = Trim(BYTE0)
                        GetTabDelimitedText()
                        Exit For
                    Else
                        F = INDEX
                    End If
                Next

                Text6.Text = ""
                OldText5 = BYTE2
                ' Proposes the first STACKCOLUMN1 number above BYTE0. With BYTE0 "12" and entries
                ' 5, 12, 17, it picks 17. If no number is greater, Text6 stays empty.
                If BYTE0 <> "" Then
                    For INDEX = 1 To UBound(STACKCOLUMN1)
                        Dim NUMB As String = STACKCOLUMN1(INDEX)
                        If Val(NUMB) > Val(BYTE0) Then
                            Text6.Text = NUMB
                            Exit For
                        End If
                    Next
                End If

                ' Moves one past the last filled line. If that would reach the final entry, or no
                ' line was found, it falls back to TagEndLine - 1. F = 4 is kept.
                If F <> 4 Then
                    If F + 1 < UBound(TAGGFILE) And F <> 0 Then
                        F = F + 1
                    Else
                        F = TagEndLine - 1
                    End If
                End If

                IndexInFile = F
                VScroll1.Value = IndexInFile
                ' StaticFindAndDisplay is raised only around this FindAndDisplay call.
                StaticFindAndDisplay = True
                FindAndDisplay()
                StaticFindAndDisplay = False
                Text6.Focus()
            End If

' Reached both by falling through and by the jump taken once a STACKCOLUMN1 number has been
' proposed.
cont:
            TeamTagNumsChanged = False
            Label1.Text = "TagID   TEAM    CLASS   COURSE"
            ShowTagFile()

            Delay(200)
            OUTPUT_LINE = "*T"
            SendLine()
        Else
            ' Re-entry path. Text6 is emptied during SORT and restored afterwards, so the typed
            ' value survives the sort.
            If MakingPermanent Then
                MakingPermanent = False
                MESSAGEACTIVE = True
                Reply = MsgBox("Permanent numbers generated but not saved.", vbInformation, "TagTeams.txt")
            End If
            VScroll1.Maximum = TagEndLine
            AutoTagsUsed = False
            Dim TX5 As String = Text6.Text
            Text6.Text = ""
            TAGSORTOPTION = 2
            SORT()
            Text6.Text = TX5
        End If

        ReDim Differences(0)
        SUBMESSAGE = "TeamTagNumbers.FirstLoad"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub
    Public Sub Form_Activate()
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Me.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Shift becomes 1 for Shift and 2 for Ctrl, so Ctrl wins when both are held; it is stored with
    ''' the key in KeyUpValue, and only Enter starts a search.
    ''' </summary>
    Private Sub Text1_Entered(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox1.KeyUp

        Shift = 0
        If System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftShift) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightShift) Then Shift = 1
        If System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftCtrl) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightCtrl) Then Shift = 2
        KeyUpValue = e.Key
        If KeyUpValue = Windows.Input.Key.Enter Then
            FindaTag()
        End If
    End Sub

    Private Sub FindaTag()
        If ERRORTRAP Then On Error Resume Next
        Dim ILINE As Integer
        Dim NUMERICAL As Boolean
        Dim FIRSTVALUE As String
        Dim TextBoxText As String
        TextBoxText = TextBox1.Text
        If UCase(Strings.Left(TextBoxText, 4)) = "LINE" Then
            TextBoxText = VB.Right(TextBoxText, Len(TextBoxText) - 4)
            ILINE = CInt(Val(TextBoxText))
            ' A zero or non-numeric line number does nothing except clear the box.
            If ILINE = 0 Then GoTo END1 'QUIT
            If ILINE < 4 Then ILINE = 4
            If ILINE > UBound(TAGGFILE) - 1 Then ILINE = UBound(TAGGFILE) - 1
            IndexInFile = ILINE
            ShowTagFile()
            VScroll1.Value = IndexInFile
            GoTo END1
        End If

        FIRSTVALUE = VB.Left(TextBoxText, 1)
        NUMERICAL = False
        ' A leading digit makes each line parse one field further before comparing.
        If IsCharNumber(FIRSTVALUE) Then NUMERICAL = True
        If UBound(TAGGFILE) <= 4 Then GoTo END1
        For ILINE = 4 To UBound(TAGGFILE)
            CURRENT_LINE = CStr(TAGGFILE(ILINE))
            GetTabDelimitedText()
            If NUMERICAL Then GetTabDelimitedText()
            If UCase(BYTE0) = UCase(TextBoxText) Then Exit For
        Next
        ' If the loop ran to the upper bound, nothing matched and the display stays as it was; a
        ' match on the final entry is ignored the same way.
        If ILINE >= UBound(TAGGFILE) Then GoTo END1
        VScroll1.Value = ILINE
        ShowTagFile()

END1:   TextBox1.Text = ""
        SUBMESSAGE = "TeamTagNumbers.FindaTag. "
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Rebuilds PermTags from TagTeams.txt with slot 0 left empty, appending lines from 1 up to and
    ''' including an "END" line. If the file is absent, PermTags keeps its single slot and
    ''' MnuPermSort is left untouched.
    ''' </summary>
    Private Sub ReadPermanentFile()
        If ERRORTRAP Then On Error Resume Next
        Dim FINDSPEC As String = PARENTPATH & "\TagTeams.txt"
        FINDSPEC = UCase(Dir(FINDSPEC, 0))
        ReDim PermTags(0)
        If FINDSPEC <> UCase("TagTeams.txt") Then Exit Sub

        MnuPermSort.Visibility = Windows.Visibility.Visible
        Dim FF As Integer
        Dim InLine As String
        FF = FreeFile()
        FileOpen(FF, PARENTPATH & "\TagTeams.txt", OpenMode.Input)
        Do While Not EOF(FF)
            InLine = LineInput(FF)
            ReDim Preserve PermTags(UBound(PermTags) + 1)
            PermTags(UBound(PermTags)) = InLine
            If InLine = "END" Then Exit Do
        Loop
        FileClose(FF)

        SUBMESSAGE = "TeamTagNumbers.ReadPermanentFile. "
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Commits the current line, then looks for changes. If there are any, Cancel keeps the window
    ''' open, Yes saves through Command2_Click and No discards. The arrays are then shrunk to one
    ''' slot before the window closes.
    ''' </summary>
    Public Sub Command1_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim MSGTEXT As String
        Dim MSGSTYLE As Integer
        UpdateLine()
        SuppressErrors = True
        Check4Changes()
        SuppressErrors = False
        ShowSave()
        ' A different line count, or a difference in the first five characters of any data line
        ' (for example " 123" against " 124"), also counts as a change.
        If Not TeamTagNumsChanged Then 'MIGHT HAVE BEEN A DELETION
            If UBound(TAGGFILE) <> UBound(ORIGTAGFILE) Then
                TeamTagNumsChanged = True
            Else
                For I = 4 To UBound(TAGGFILE) - 1
                    If VB.Left(TAGGFILE(I), 5) <> VB.Left(ORIGTAGFILE(I), 5) Then
                        TeamTagNumsChanged = True
                        Exit For
                    End If
                Next
            End If
        End If
        If TeamTagNumsChanged Then
            MESSAGEACTIVE = True
            MSGTEXT = "Do you want to save changes?"
            MSGSTYLE = vbYesNoCancel
            Reply = MsgBox(MSGTEXT, MSGSTYLE, "CHANGES MADE.")
            If Reply = vbCancel Then Exit Sub
            If Reply = vbYes Then Command2_Click()
        End If

        SaveTagReaderOptions()

        TeamTagNumsChanged = False
        ReDim TAGGFILE(1)
        ReDim ORIGTAGFILE(1)
        ExitUsed = True
        Me.Close()
        SUBMESSAGE = "TeamTagNumbers.Command1_Click"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Check4Changes runs with LiveRegistration forced off and errors suppressed, and the mode is
    ''' restored afterwards. With no changes, the save button and review menu hide and any open
    ''' DISPLAYOBJECT is closed.
    ''' </summary>
    Private Sub ShowSave()
        If ERRORTRAP Then On Error Resume Next
        Dim FF As Boolean = LiveRegistration
        LiveRegistration = False
        SuppressErrors = True
        Check4Changes()
        SuppressErrors = False
        LiveRegistration = FF
        If TeamTagNumsChanged = True Then
            Command2.Visibility = Windows.Visibility.Visible
            MnuReview.Visibility = Windows.Visibility.Visible
        Else
            Command2.Visibility = Windows.Visibility.Hidden
            MnuReview.Visibility = Windows.Visibility.Hidden
            If DISPLAYOBJECT IsNot Nothing Then DISPLAYOBJECT.close
        End If
        SUBMESSAGE = "TeamTagNumbers.ShowSave"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Public Sub Command2_Click()
        SaveTeamTagFile()
    End Sub

    Private Sub SORT()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        OldTextIDcode = TextIDcode
        ReDim TagSortFile(1)
        ReDim TagIndex1(1)
        ReDim TagIndex2(1)
        ReadPermanentFile()
        For IndexInList = 4 To UBound(TAGGFILE) - 1
            SortString = TAGGFILE(IndexInList)
            AddTeam2RamFile()
        Next
        For I = 4 To UBound(TAGGFILE) - 1
            TAGGFILE(I) = TagSortFile(I - 3)
        Next
        OldText5 = OldTextIDcode
        FindAndDisplay()
        VScroll1.Value = IndexInFile
        ShowTagFile()
        TeamTagNumsChanged = True

        SUBMESSAGE = "TeamTagNumbers.SORT"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub Command4_ClickHandler() Handles Command4.Click
        Command4_Click()
    End Sub
    ''' <summary>
    ''' A magenta button, set by ShowTagFile in reading mode when the line has a team, means
    ''' de-allocate that one tag. Otherwise every line is cleared, except in reading mode or for the
    ''' permanent file, and with a confirmation unless KillQuestion is set.
    ''' </summary>
    Public Sub Command4_Click()
        If ERRORTRAP Then On Error Resume Next
        MYBRUSH = New SolidColorBrush(Colors.Magenta)
        ' Both brushes are solid colours, so equal ToString text means the button is magenta.
        If Command4.Background.ToString = MYBRUSH.ToString Then
            VScroll1.Value = IndexInFile
            CURRENT_LINE = TAGGFILE(IndexInFile)
            StripToTab()
            BYTE2 = BYTE0
            ' The line is cut back to its first StripToTab result plus a tab. BYTE3 keeps the
            ' second result, and BYTE4 keeps what remains after two more.
            TAGGFILE(IndexInFile) = BYTE2 & vbTab
            StripToTab()
            BYTE3 = BYTE0
            StripToTab()
            StripToTab()
            BYTE4 = CURRENT_LINE

            Dim INDEX As Integer
            Dim HARRY As String = StripTrailingTabs(CURRENT_LINE)
            ' If anything remained, and the next line (still a data line) gives BYTE3 after two
            ' StripToTab calls, the remainder is appended to that next line.
            If HARRY <> "" And IndexInFile < UBound(TAGGFILE) - 1 Then
                CURRENT_LINE = CStr(TAGGFILE(IndexInFile + 1))
                StripToTab()
                StripToTab()
                If BYTE0 = BYTE3 Then TAGGFILE(IndexInFile + 1) = TAGGFILE(IndexInFile + 1) & vbTab & _
                BYTE4
            End If
            ' The line index and Text6 are saved around SORT and restored, so the view returns to
            ' the same index.
            INDEX = IndexInFile
            HARRY = Text6.Text
            Text6.Text = ""
            TAGSORTOPTION = 2
            SORT()
            Text6.Text = HARRY
            IndexInFile = INDEX
            ShowTagFile()
            VScroll1.Value = INDEX
            ShowSave()
            Exit Sub
        End If


        If LiveRegistration Then
            ShowSave()
            Exit Sub
        End If

        If PermFile Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You cannot remove team numbers from the Permanent file." & _
                           vbCrLf & "Do File... Save... Tagnums.txt first, then File... Load.. Tagnums.txt.", vbInformation, " PERMANENT FILE ")
            ShowSave()
            Exit Sub
        End If

        If Not KillQuestion Then
            MESSAGEACTIVE = True
            Reply = MsgBox("This will remove ALL team numbers and courses. Proceed?", vbYesNo, " - - CAUTION - - ")
            If Reply = vbNo Then ShowSave() : Exit Sub
        End If

        Dim LINENUM As Integer
        For LINENUM = 4 To UBound(TAGGFILE) - 1
            CURRENT_LINE = TAGGFILE(LINENUM)
            GetDelimitedText()
            TextIDcode = BYTE0
            ' Each line becomes a space, the ID from GetDelimitedText and three empty tab fields,
            ' so the tag remains with no team, class or course.
            TAGGFILE(LINENUM) = " " & TextIDcode & vbTab & vbTab & vbTab
        Next
        ShowTagFile()
        NamesCreated = False
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.Command4_Click"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub Command5_ClickHandler() Handles Command5.Click
        Command5_Click()
    End Sub
    Private Sub Command5_Click()
        Dim DIRNAME As String
        ' Pads the team name to 7 characters with underscores and adds a space, then the last four
        ' characters of "AAAA" plus the tag ID. Team "Red" with tag "12" gives "Red____ AA12".
        ' Reply 6 is Yes.
        Dim NUMB As String = Right("AAAA" & Text5.Text, 4)
        Dim TEAMNAME As String = Text1.Text
        If TEAMNAME = "" Then
            DIRNAME = Right("_______ ", 8) & NUMB
        Else
            DIRNAME = Right(VB.Left(TEAMNAME & "_______", 7) & " ", 8) & NUMB
        End If
        MESSAGEACTIVE = True
        Reply = MsgBox("Proceed only if the Tag cannot be read." & _
                       vbCrLf & "Do you want to create File " & DIRNAME & ".raw",
                       4, "MALFUNCTIONING TAG PROCEDURE")
        If Reply = 6 Then MakeRawFile()
    End Sub

    Private Sub Form_Deactivate()
        ' When set, the next FirstLoad takes the re-sort branch instead of reloading.
        AutoTagsUsed = True
    End Sub

    Public Sub ShowTagFile()
        If ERRORTRAP Then On Error Resume Next
        Dim TRIM1, X, OPT2, INDEX, ITEM As Integer
        Dim TIMEVALUE As String
        Label2.Text = ""
        Label4.Text = ""
        If IndexInFile > TagEndLine Then IndexInFile = TagEndLine
        If IndexInFile < 3 Then IndexInFile = 3
        Select Case IndexInFile
            Case Is = 3
                OPT2 = 1
            Case Is = 4
                OPT2 = 2
            Case Is = 5
                OPT2 = 3
            Case Is = 6
                OPT2 = 4
            Case Is = 7
                OPT2 = 4
            Case Else
                OPT2 = 4
        End Select
        TRIM1 = 4 - OPT2
        If TRIM1 > 0 Then
            For X = 1 To TRIM1
                Label2.Text = Label2.Text & vbCrLf
            Next
        End If
        If OPT2 > 0 Then
            For X = IndexInFile - OPT2 To IndexInFile - 1
                If X > UBound(TAGGFILE) Then GoTo FELICITY1
                LINEWITHTABS = TAGGFILE(X)
                Space_the_Tabs()
                TABSPACEDLINE = VB.Left(TABSPACEDLINE, 30)
                Label2.Text = Label2.Text & TABSPACEDLINE & vbCrLf
            Next
        End If
        ' Splits the current line into the edit boxes. A field starting with a tab counts as
        ' empty, and the Old* copies record what is shown.
        LINEWITHTABS = TAGGFILE(IndexInFile)
        CURRENT_LINE = TAGGFILE(IndexInFile)
        GetDelimitedText()
        Text5.Text = BYTE0
        TextIDcode = BYTE0
        OldText5 = ""
        Strip1Tab()
        TIMEVALUE = BYTE0
        OldText1 = ""
        OldText2 = ""
        OldText3 = ""
        If VB.Left(BYTE0, 1) <> vbTab Then OldText1 = BYTE0
        Text1.Text = OldText1
        Strip1Tab()
        If VB.Left(BYTE0, 1) <> vbTab Then OldText2 = BYTE0
        Text2.Text = OldText2
        Strip1Tab()
        If VB.Left(BYTE0, 1) <> vbTab Then OldText3 = BYTE0
        Text3.Text = OldText3

        ' In reading mode, a tag that already has a team turns Command4 into the magenta
        ' de-allocate button and locks the team box.
        If LiveRegistration Then
            If Text1.Text <> "" Then
                Command4.Background = New SolidColorBrush(Colors.Magenta)
                Command4.Visibility = Windows.Visibility.Visible
                Command4.Content = "DE_ALLOCATE TAG " & Text5.Text
                Text1.IsEnabled = False
            Else
                Command4.Visibility = Windows.Visibility.Hidden
                Text1.IsEnabled = True
            End If
        End If


        If MnuShowNames.IsChecked Then
            Command3.Content = ""
            Strip1Tab()
            Text4.Text = BYTE0
            ' Walks upward while each line's value after two StripToTab calls equals TIMEVALUE.
            ' Text4 ends with the value read from the topmost line of that run, and stays empty if
            ' the line above differs or index 4 is passed.
            If BYTE0 = "" Then 'VSCROLL DRAGGING, FINDS ENTRIES NOT NAMED YET
                ITEM = IndexInFile 'FIRST VALUE
                BYTE2 = BYTE0
                Do
                    ITEM = ITEM - 1
                    If ITEM < 4 Then Exit Do
                    CURRENT_LINE = CStr(TAGGFILE(ITEM))
                    StripToTab()
                    StripToTab()
                    If BYTE0 <> TIMEVALUE Then Exit Do
                    StripToTab()
                    StripToTab()
                    StripToTab()
                    BYTE2 = BYTE0
                Loop
                Text4.Text = BYTE2
            End If

            ' Command3 shows the rest of the PermTagList entry whose first five characters equal a
            ' space plus the ID.
            For INDEX = 4 To UBound(PermTagList) - 1
                If VB.Left(PermTagList(INDEX), 5) = " " & Text5.Text Then
                    CURRENT_LINE = PermTagList(INDEX)
                    StripToTab()
                    Command3.Content = CURRENT_LINE
                    Exit For
                End If
            Next
            If IndexInFile >= 4 Then
                CURRENT_LINE = TAGGFILE(IndexInFile - 1)
                StripToTab()
                StripToTab()
                ' When the line above has the same team, the background shows white if Text4 is
                ' disabled and grey if enabled. Otherwise grey marks a box that is not
                ' hit-testable, and white everything else.
                If BYTE0 = Text1.Text And Text1.Text <> "" And Text4.IsHitTestVisible Then
                    If Text4.IsEnabled = False Then
                        Text4.Background = New SolidColorBrush(Colors.White)
                    Else
                        Text4.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
                    End If
                ElseIf Text4.IsHitTestVisible = False Then
                    Text4.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
                Else
                    Text4.Background = New SolidColorBrush(Colors.White)
                End If

            End If
        End If

        ' Shows as many following lines as remain, at most four. At UBound - 2 only two are added,
        ' and the last reaches the final entry.
        OPT2 = UBound(TAGGFILE) - IndexInFile
        Select Case OPT2
            Case Is = 0
            Case Is = 1
            Case Is = 2
            Case Is = 3
            Case Is = 4
            Case Else
                OPT2 = 4
        End Select

        For X = IndexInFile + 1 To IndexInFile + OPT2
            LINEWITHTABS = TAGGFILE(X)
            Space_the_Tabs()
            TABSPACEDLINE = VB.Left(TABSPACEDLINE, 30)
            Label4.Text = Label4.Text & TABSPACEDLINE & vbCrLf
        Next
        LineLabel.Content = IndexInFile.ToString

        SUBMESSAGE = "TeamTagNumbers.ShowTagFile"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

' Reached when an earlier index passes the array. The labels are then part-filled, the edit boxes
' are not refreshed and no error is logged.
FELICITY1:
        Exit Sub

    End Sub


    Private Sub Form_UnloadHandler(sender As Object, e As System.EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub

End Class
