' Handles the ReadTags window's option menus, search boxes, manual-score box and tick timer,
' mostly by setting shared flags such as DelayedRead, KillBeforeBrief and TagDumpOn that other
' code reads. Most event handlers are thin wrappers that call a same-named worker sub, so a worker
' can also be run directly, as Text9_DblClick does with Text9_Change. Many workers run under On
' Error Resume Next when ERRORTRAP is set, then store their name in SUBMESSAGE and call ADDtoLOG
' if Err.Number is nonzero. Timer1_Timer counts ticks in TAGTIMER and shows a temporary Label3
' message through the MessageFlash and MessageFlashOn flags. SaveTagReaderOptions writes print and
' course settings to text files under PARENTPATH.
Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Win32

Partial Public Class ReadTags
    Inherits Window

    ''' <summary>
    ''' Shows the re-scoring help text in the shared TextWindow and also in a modal message box.
    ''' </summary>
    Private Sub MnuScoredHelp_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Message As String = "If you make changes to your event after some Tags are scored, you may have to re-score." &
        vbCrLf & "For name or category changes within a team, no re-scoring is needed." &
        vbCrLf & "Just re-print the RESULTS after the changes." & vbCrLf &
        " " & vbCrLf &
        "DELETING SUMMARY FILES...." & vbCrLf &
        "If you have changed Course Scoring from MINIMUM Tag to MAXIMUM Tag, (or vice-versa), " &
        "or if you have changed the Course Start, Duration, or Finish times, or Penalty rates, " &
        "or if any Team has changed their Course, Team Number, or TAGS, you must delete Summary Files " &
        "only, then re-score all." & vbCrLf &
        "You will keep any manual changes and added Punches, except for teams with changed team numbers " &
        "or TAGS which must be re-done." & vbCrLf &
        " " & vbCrLf &
        "DELETING ALL SCORED RECORDS..." & vbCrLf &
        "If you have mixed up many Tag ID codes into different teams, or made a botch-up of everything, " &
        "then you must give the right team-numbers to the right Tag codes (either in TAGS to TEAMS, or from the spreadsheet)." & vbCrLf &
        " " & vbCrLf &
        "Then you must Delete All Scored Results and re-score ALL." & vbCrLf &
        "You will lose any manual changes you have made to individual Tags, including Added Punches." & vbCrLf &
        " " & vbCrLf

        ' This is unconditional, so errors past this point are skipped even when ERRORTRAP is off,
        ' and the Err check at the end still sees them.
        On Error Resume Next
        ' TEXTVISIBLE stops a second TextWindow from opening; the new window keeps a reference
        ' back to this form in LastWindow.
        If Not TEXTVISIBLE Then
            Text_Window = New TextWindow
            Text_Window.LastWindow = Me
            Text_Window.Show()
            TEXTVISIBLE = True
        End If
        Text_Window.Text1.Text = Message
        ' The flag is raised before the modal box and is not cleared in this sub.
        MESSAGEACTIVE = True
        MsgBox(Message)

        SUBMESSAGE = "ReadTags.MnuScoredHelp_Click"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub MnuSlowHandShake_ClickHandler() Handles MnuSlowHandshake.Click
        MnuSlowHandShake_Click()
    End Sub

    Private Sub MnuSlowHandShake_Click()
        If ERRORTRAP Then On Error Resume Next
        ' Turning slow handshake on also forces handshake on and tag dump off; turning it off
        ' clears only DelayedRead and leaves the other menu items as they are.
        If MnuSlowHandshake.IsChecked = True Then
            DelayedRead = True : MnuDump.IsChecked = False
            MnuHandshake.IsChecked = True : TagDumpOn = False
        Else
            DelayedRead = False
        End If
        SUBMESSAGE = "ReadTags.MnuSlowHandShake_Click"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub MnuSuppress_ClickHandler() Handles MnuSuppress.Click
        MnuSuppress_Click()
    End Sub

    Private Sub MnuSuppress_Click()
        If MnuSuppress.IsChecked = True Then
            KillBeforeBrief = True
        Else
            KillBeforeBrief = False
        End If
    End Sub

    Private Sub MnuTeamPrintout_ClickHandler() Handles MnuTeamPrintout.Click
        MnuTeamPrintout_Click()
    End Sub

    ''' <summary>
    ''' Flips the check state by hand rather than copying it into a flag.
    ''' </summary>
    Private Sub MnuTeamPrintout_Click()
        If MnuTeamPrintout.IsChecked = False Then
            MnuTeamPrintout.IsChecked = True
        Else
            MnuTeamPrintout.IsChecked = False
        End If
    End Sub


    Private Sub MnuErase_ClickHandler() Handles MnuErase.Click
        ' Turning auto-erase on needs a Yes answer; vbDefaultButton2 makes No the default, and No
        ' unchecks the item again. Turning it off asks nothing.
        If MnuErase.IsChecked = True Then
            MESSAGEACTIVE = True
            Reply = MsgBox("CAUTION - This will erase each Tag as it is read." & vbCrLf &
            "There are inherent risks in this." & vbCrLf &
            "Read the HELP... 'Erasing Tags as they are read' article before deciding." & vbCrLf &
            "Click YES to continue, or NO to leave Auto-Erase off.",
            vbYesNo + vbDefaultButton2, "READ HELP BEFORE USING THIS.")
            If Reply = vbNo Then MnuErase.IsChecked = False
        End If
    End Sub

    Private Sub ProgressBar1_MouseDownHandler() Handles ProgressBar1.PreviewMouseDown
        ProgressBar1_MouseDown()
    End Sub

    ''' <summary>
    ''' Clicking the progress bar reveals Frame5 and fills Text4 with the UnScoredTagList text.
    ''' </summary>
    Private Sub ProgressBar1_MouseDown()
        Frame5.Visibility = Visibility.Visible
        Text4.Text = UnScoredTagList
    End Sub

    Private Sub Text2_ChangeHandler() Handles Text2.TextChanged
        Text2_Change()
    End Sub

    ''' <summary>
    ''' Selects each List2 entry that matches the typed text in either of two ways: the upper-cased
    ''' text appears anywhere from character 9 on, ignoring case, or it equals the whole part before
    ''' the first underscore. Example: typing "12" matches "12_..." by prefix.
    ''' </summary>
    Private Sub Text2_Change()
        Dim Index1 As Integer, NewString As String, StartPos As Integer
        Dim ItemToShow As Object = Nothing

        If ERRORTRAP Then On Error Resume Next
        List2.SelectedItems.Clear()
        For Index1 = 0 To List2.Items.Count - 1
            NewString = List2.Items(Index1).ToString
            ' An empty box leaves the selection cleared and ItemToShow as Nothing.
            If Text2.Text <> "" Then
                If InStr(9, NewString, UCase(Text2.Text), CompareMethod.Text) <> 0 Then
                    List2.SelectedItems.Add(List2.Items(Index1))
                    ItemToShow = List2.Items(Index1)
                End If
                StartPos = InStr(1, NewString, "_", CompareMethod.Text)
                ' StartPos is 0 when there is no underscore and 1 when it comes first; both cases
                ' have no prefix to compare.
                If StartPos > 1 Then
                    ' This test is case-sensitive against the upper-cased text, unlike the InStr
                    ' search above.
                    If Strings.Left(NewString, StartPos - 1) = UCase(Text2.Text) Then
                        List2.SelectedItems.Add(List2.Items(Index1))
                        ItemToShow = List2.Items(Index1)
                    End If
                End If
            End If
        Next Index1
        ' Scrolls to the last match, since ItemToShow is overwritten on each hit.
        List2.ScrollIntoView(ItemToShow)

        SUBMESSAGE = "ReadTags.Text2_Change"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Text6_KeyupHandler(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Text6.KeyUp
        Shift = 0
        Text6_Keyup(KeyCode, Shift)
    End Sub

    Private Sub Text6_Keyup(ByVal KeyCode As Integer, ByVal Shift As Integer)
        Dim NewString As String
        Dim IsManualScore As Boolean

        If ERRORTRAP Then On Error Resume Next
        ' TAGLINES needs an upper bound of at least 4 before its trailing lines can be rebuilt.
        If UBound(TAGLINES) < 4 Then Exit Sub

        ' Trims the three trailing lines so the two calls below can rebuild them without
        ' duplicates; an upper bound of 7 becomes 4.
        ReDim Preserve TAGLINES(UBound(TAGLINES) - 3)
        IsManualScore = False       'for a manual adjustment of +-100 points
        NewString = Text6.Text      'The point value entered to adjust the Manual Score.
        ManualScoreWarning = False
        ' Val reads only a leading number, so "", "-" or "abc" give 0 and no manual score.
        If Val(NewString) <> 0 Then IsManualScore = True
        ' The warning is raised for single-digit entries: one character other than "-" (such as
        ' "5") or a minus plus one character (such as "-5"); "50" and "-50" leave it clear.
        If IsManualScore Then
            If Strings.Left(NewString, 1) = "-" And Len(NewString) = 2 Then
                ManualScoreWarning = True
            ElseIf Len(NewString) = 1 And NewString <> "-" Then
                ManualScoreWarning = True
            End If
        End If
        IncludeAndShowManualScore() ' NB this mod "Text6New". Sets up line 3&4 of TAGLINES.
        ProcessQueryPunch() ' Note: this mod Sets up the 5th line of TAGLINES.
        ShowSaveButton()

        ' Focus returns to the box so typing can go on.
        Text6.Focus()

        SUBMESSAGE = "ReadTags.Text6_Keyup"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Text6_MouseDownHandler() Handles Text6.PreviewMouseDown
        Text6_MouseDown()
    End Sub

    ''' <summary>
    ''' Clears a "Nil" placeholder, in any case, when the box is clicked, so a fresh value can be
    ''' typed.
    ''' </summary>
    Private Sub Text6_MouseDown()
        If InStr(1, Text6.Text, "Nil", CompareMethod.Text) <> 0 Then Text6.Text = ""
        ShowSaveButton()
    End Sub

    Private Sub Text9_ChangeHandler() Handles Text9.TextChanged
        Text9_Change()
    End Sub

    ''' <summary>
    ''' Same matching as Text2_Change, but on List1 with Text9; it first runs Command18_Click if
    ''' Command18 is showing.
    ''' </summary>
    Private Sub Text9_Change()
        Dim NewString As String, ItemToShow As Object = Nothing
        Dim Index1 As Integer
        Dim StartPos As Integer

        If ERRORTRAP Then On Error Resume Next
        If Command18.Visibility = Visibility.Visible Then Command18_Click()

        List1.SelectedItems.Clear()
        For Index1 = 0 To List1.Items.Count - 1
            NewString = List1.Items(Index1).ToString
            If Text9.Text <> "" Then
                If InStr(9, NewString, UCase(Text9.Text), CompareMethod.Text) <> 0 Then
                    List1.SelectedItems.Add(List1.Items(Index1))
                    ItemToShow = List1.Items(Index1)
                End If
                StartPos = InStr(1, NewString, "_", CompareMethod.Text)
                If StartPos > 1 Then
                    If Strings.Left(NewString, StartPos - 1) = UCase(Text9.Text) Then
                        List1.SelectedItems.Add(List1.Items(Index1))
                        ItemToShow = List1.Items(Index1)
                    End If
                End If
            End If
        Next Index1
        List1.ScrollIntoView(ItemToShow)

        SUBMESSAGE = "ReadTags.Text9_Change"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub Text9_DblClickHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text9.PreviewMouseDoubleClick
        Text9_DblClick()
    End Sub

    ''' <summary>
    ''' Double-clicking reruns the search without changing the text.
    ''' </summary>
    Private Sub Text9_DblClick()
        Call Text9_Change()
    End Sub

    Private Sub Timer1_Timer()
        If ERRORTRAP Then On Error Resume Next
        EIGHTHSOFSECONDS = EIGHTHSOFSECONDS + 1
        TAGTIMER = TAGTIMER + 1
        ' A flashed message is undone four ticks after it appeared: old content and colours come
        ' back, Label3 is hidden and the timer stops, so the counters stop too.
        If MessageFlashOn Then
            If TAGTIMER >= MessageStartTime + 4 Then
                Label3.Content = OldMessage
                Label3.Background = OldMessageBack
                Label3.Foreground = OldMessageFore
                MessageFlashOn = False
                Label3.Visibility = Visibility.Hidden
                Timer1.IsEnabled = False
            End If
        End If

        ' MessageFlash is a request set elsewhere; this tick saves the current label, shows
        ' Message in its colours and turns the request into MessageFlashOn. Example: a start at
        ' TAGTIMER 10 is undone once TAGTIMER reaches 14.
        If MessageFlash Then
            OldMessage = Label3.Content.ToString
            OldMessageBack = Label3.Background
            OldMessageFore = Label3.Foreground
            Label3.Content = Message
            Label3.Background = MessageBack
            Label3.Foreground = MessageFore
            MessageFlashOn = True : MessageFlash = False
            Label3.Visibility = Visibility.Visible
            MessageStartTime = TAGTIMER
        End If

        ' While Text6 is visible its background switches between green and white on each tick.
        If Text6.Visibility = Visibility.Visible Then
            ' when dealing with manual scores, flash a green background.
            If TAGTIMER Mod 2 = 0 Then
                Text6.Background = New SolidColorBrush(Color.FromRgb(192, 255, 192))
            Else
                Text6.Background = New SolidColorBrush(Color.FromRgb(255, 255, 255))
            End If
        End If

        SUBMESSAGE = "ReadTags.Timer1_Timer"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Writes TagReader_Options.txt as one tab-separated settings line followed by course lines,
    ''' makes the Form settings live, then writes FailedPunch_Options.txt.
    ''' </summary>
    Sub SaveTagReaderOptions()
        Dim FileNum As Integer, NetworkEnable As String

        If ERRORTRAP Then On Error Resume Next
        NetworkEnable = "Network_On"
        If MnuNetworkEnable.IsChecked = False Then NetworkEnable = "Network_Off"
        WRITE_LINE = FormPaperSize & vbTab & FormOrientation & vbTab & FormLinesPerPage &
        vbTab & FormDefaultFont & vbTab & FormFontSize & vbTab
        ' With network off and LineMaxLength 0, the line ends after the font size's tab. With
        ' network on, LineMaxLength is written even when it is 0, so the network flag stays in the
        ' seventh field.
        If LineMaxLength <> 0 Or NetworkEnable = "Network_On" Then
            If NetworkEnable = "Network_Off" Then
                WRITE_LINE = WRITE_LINE & LineMaxLength
            Else
                WRITE_LINE = WRITE_LINE & LineMaxLength & vbTab & NetworkEnable
            End If
        End If
        ' FreeFile supplies an unused file number; Output mode replaces any existing file.
        FileNum = FreeFile()
        FileOpen(FileNum, PARENTPATH & "\TagReader_Options.txt", OpenMode.Output)
        Print(FileNum, WRITE_LINE & vbCrLf)
        ' Index 0 of CourseInfo is not written, nor is any entry that starts with "New" in any
        ' case.
        For I = 1 To UBound(CourseInfo)
            WRITE_LINE = CourseInfo(I)
            If InStr(1, WRITE_LINE, "New", CompareMethod.Text) <> 1 Then
                Print(FileNum, WRITE_LINE & vbCrLf)
            End If
        Next I
        FileClose(FileNum)

        ' The Form values become the active print settings only after the file has been written.
        MyPaperSize = FormPaperSize
        MyOrientation = FormOrientation
        MyDefaultFont = FormDefaultFont
        LocalFontSize = FormFontSize
        LinesPerPage = FormLinesPerPage

        FileNum = FreeFile()
        ' This file is replaced with a single line holding the UnusualPunches value.
        FileOpen(FileNum, PARENTPATH & "\FailedPunch_Options.txt", OpenMode.Output)
        WRITE_LINE = "UnusualPunches" & vbTab & UnusualPunches
        Print(FileNum, WRITE_LINE & vbCrLf)
        FileClose(FileNum)

        SUBMESSAGE = "ReadTags.SaveTagReaderOptions"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub
End Class
