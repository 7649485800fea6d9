' Runs the tag reader session for the team tag numbers window, keeps the in-memory tag list
' TAGGFILE in step with it, and saves raw tag files. TagConnected is a state machine keyed on
' STATECOUNTER that moves one step per call. It sends reader commands through OUTPUT_LINE and
' SendLineLF, looks the tag up in TAGGFILE, may insert it, and then refreshes the display. The
' methods share module-level globals rather than parameters: CURRENT_LINE feeds GetDelimitedText,
' which fills BYTE0, BYTE1 and BYTE2, and THISFILENAME and the file numbers are reused for each
' file opened. When ERRORTRAP is set, errors are skipped by On Error Resume Next and logged at the
' end of a method through SUBMESSAGE and ADDtoLOG.
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Windows.Xps

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    ''' <summary>
    ''' States that set DONEXTINLOOP to True send no reader command in that step, while states that
    ''' send a command leave it False or unchanged.
    ''' </summary>
    Private Sub TagConnected()
        If ERRORTRAP Then On Error Resume Next
        Dim D As Integer
        Dim Tagfound As Boolean
        Dim Answer As String

        Select Case STATECOUNTER
            Case 10
                STATECOUNTER = 12
                OUTPUT_LINE = "T9"
                SendLineLF()

            Case 12
                ReadTagID()
                ' ReadTagID may move STATECOUNTER to 200, and this check stops that value being
                ' overwritten by 14.
                If STATECOUNTER = 200 Then Exit Sub
                STATECOUNTER = 14
                OUTPUT_LINE = "TF"    'look for entry point
                SendLineLF()

            Case 14
                STATECOUNTER = 20
                DONEXTINLOOP = True
                ReadTagRecordCount()
                If STATECOUNTER = 200 Then Exit Sub
                ' BYTE1 and BYTE2 are joined before conversion, so the record count is read from
                ' both fields as one value.
                RECORDTEXT = (Hex2Dec(BYTE1 & BYTE2)).ToString
                RecordSize = Hex2Dec(BYTE1 & BYTE2)

            Case 20
                Tagfound = False
                ' Data lines start at index 3. The scan stops at the first line whose first field
                ' equals TAGIDALPHA, so CURRENT_LINE is left holding the matched line.
                For D = 3 To UBound(TAGGFILE)
                    CURRENT_LINE = TAGGFILE(D)
                    GetDelimitedText()
                    If BYTE0 = TAGIDALPHA Then
                        Tagfound = True
                        Exit For
                    End If
                Next D
                STATECOUNTER = 140
                DONEXTINLOOP = True
                If LiveRegistration Or ManualMode Then
                    If Not Tagfound Then
                        If UBound(TAGGFILE) >= (IndexInFile + 1) Then
                            For D = UBound(TAGGFILE) To IndexInFile + 2 Step -1
                                TAGGFILE(D) = TAGGFILE(D - 1)
                            Next D
                            TAGGFILE(IndexInFile + 1) = " " & TAGIDALPHA
                        Else
                            ' When IndexInFile is at or past the last index, the tag overwrites
                            ' that line instead of being inserted.
                            TAGGFILE(IndexInFile) = " " & TAGIDALPHA
                        End If
                        ReDim Preserve TAGGFILE(0 To UBound(TAGGFILE) + 1)
                        TAGGFILE(UBound(TAGGFILE)) = "END:"
                        ' The scroll range and TagEndLine each grow by one to cover the added
                        ' line.
                        VScroll1.Maximum = VScroll1.Maximum + 1
                        TagEndLine = TagEndLine + 1
                        ShowTagFile()
                        ' Only live registration goes on to state 30 to write the tag. Manual mode
                        ' stays at state 140.
                        If LiveRegistration Then
                            STATECOUNTER = 30
                            DONEXTINLOOP = True
                        End If
                    Else
                        ' CURRENT_LINE still holds the matched line, so this re-reads its first
                        ' field. STATECOUNTER is 140 whichever way the test goes.
                        GetDelimitedText()
                        If Val(BYTE0) <> 0 Then 'flash card correct. Can add race no. or name etc
                            STATECOUNTER = 140
                            DONEXTINLOOP = True
                        End If
                    End If

                Else
                    ' Outside live registration and manual mode, an unknown tag only shows this
                    ' message. STATECOUNTER stays at 140 and no error is logged.
                    If Not Tagfound Then
                        Answer = "This Tag Is Not in Tagnums.txt." & vbCrLf &
                                "If you have a spreadsheet link, click menu AUTO... By reading TAGS.." & vbCrLf &
                                "And re-insert the Tag." & vbCrLf & vbCrLf &
                                "If you want to add Tags manually without a spreadsheet," & vbCrLf &
                                "click menu MANUAL... Click to enable-- to gain full control." & vbCrLf &
                                "You can enter team numbers, courses, names etc." & vbCrLf & vbCrLf &
                                "Don't forget to SAVE any alterations." & vbCrLf
                        ' Style 0 gives a message box with only an OK button.
                        D = 0
                        MESSAGEACTIVE = True
                        Reply = MsgBox(Answer, D, "TAG NOT IN TAGNUMS.TXT")
                        Exit Sub
                    End If
                End If
                Exit Sub

            Case 30
                OUTPUT_LINE = "T8" 'turn off reader
                STATECOUNTER = 35
                SendLineLF()
                DONEXTINLOOP = False

            Case 35
                Check5A_and_SUM()
                STATECOUNTER = 40
                OUTPUT_LINE = "T607B0FFFFFFFF"
                SendLineLF()

            Case 40
                ' The reply to the previous command must start with "5A" once trimmed. Anything
                ' else ends the sequence at state 200.
                If Strings.Left(Trim(CURRENT_LINE), 2) <> "5A" Then STATECOUNTER = 200
                If STATECOUNTER = 200 Then Exit Sub
                STATECOUNTER = 140
                DONEXTINLOOP = True
                Exit Sub

            Case 140
                DONEXTINLOOP = False
                ' A nonzero record count read in state 14 means the tag still holds records, so
                ' manual mode warns about it.
                If ManualMode And RecordSize <> 0 Then
                    SPLASH(1000, "Defsound", "TAG NOT ERASED")
                End If

                ' While Frame3 is visible, the display update is skipped and the reader is only
                ' sent T104 and T106.
                If Frame3.Visibility = Visibility.Visible Then
                    STATECOUNTER = 160
                    OUTPUT_LINE = "T104"
                    SendLineLF()
                    System.Threading.Thread.Sleep(50)
                    OUTPUT_LINE = "T106"
                    SendLineLF()
                    Exit Sub
                Else
                    UpdateLine()
                    OldText5 = Dec2Alpha(Hex2Dec(TAGID))
                    TagFromReader = True
                    LoadTagLine = True
                    FitNamesCaseControl = 0
                    If LiveRegistration Then StaticFindAndDisplay = True
                    FindAndDisplay()
                    FirstTagInTeam = False
                    ' FirstTagInTeam is True only when FindAndDisplay leaves TagsCount at 1. State
                    ' 200 uses it to start a new team.
                    If TagsCount = 1 Then FirstTagInTeam = True Else FirstTagInTeam = False
                    StaticFindAndDisplay = False
                    VScroll1.Value = IndexInFile
                    If LiveRegistration Then
                        ' CancelSort suppresses just one sort and is then cleared, so the next tag
                        ' is sorted again.
                        If Not CancelSort Then
                            TAGSORTOPTION = 2 'by team no.
                            SORT()
                        Else
                            CancelSort = False
                        End If
                    Else
                        ShowTagFile()
                    End If
                    STATECOUNTER = 160
                    OUTPUT_LINE = "T104"
                    SendLineLF()
                    ' This 50 ms pause blocks the calling thread between the two reader commands.
                    System.Threading.Thread.Sleep(50)
                    OUTPUT_LINE = "T106"
                    SendLineLF()
                    SPEAK("Insert")
                    If Text1.IsEnabled Then
                        Text1.Focus()
                    End If
                End If
            Case 160
                DONEXTINLOOP = False
                STATECOUNTER = 190
            Case 180
                DONEXTINLOOP = False
                STATECOUNTER = 0
                ShowSave()
            ' State 190 is the resting state and does nothing.
            Case 190
            Case 200
                DONEXTINLOOP = False
                STATECOUNTER = 190

                ' A new team is created only for the first tag of a team during live registration,
                ' and the flag is cleared so it happens once.
                If LiveRegistration And FirstTagInTeam Then
                    NewTeamForLiveRegistration()
                    FirstTagInTeam = False
                End If

                ' The pending name in NewText6 is applied only when Label8 is visible and
                ' ShowText6 is set. Text6New stays True afterwards only if Frame3 is not hidden.
                If Label8.Visibility = Visibility.Visible And ShowText6 Then
                    Text6.Text = NewText6
                    Text4.Text = ""
                    ShowText6 = False
                    Text6New = True
                    FitNamesToTeam()
                    If Frame3.Visibility = Visibility.Hidden Then Text6New = False
                    If MnuTWOTagsPerTeam.IsChecked Then
                        Label8.Content = ""
                    End If
                End If
                ShowSave()
            Case Else
                Exit Sub
        End Select

        ' States that exit early skip this logging. The rest log the state number they ended on.
        SUBMESSAGE = "TeamTagNumbers.TagConnected " & STATECOUNTER.ToString
        If Err.Number Then ADDtoLOG()
    End Sub


    Private Sub FindThisTeam()
        If ERRORTRAP Then On Error Resume Next
        Dim D As Integer

        ' Index 0 is a placeholder and matches start at index 1, so UBound(ThisTeamLine) = 0 means
        ' no team line was found.
        ReDim ThisTeamLine(0)
        For D = 3 To UBound(TAGGFILE)
            CURRENT_LINE = TAGGFILE(D)
            GetDelimitedText()
            Strip1Tab()
            ' BYTE0 is upper-cased and trimmed before the comparison, so SearchText must already
            ' be upper case to match.
            BYTE0 = UCase(Trim(BYTE0))
            If BYTE0 = SearchText Then
                ReDim Preserve ThisTeamLine(0 To UBound(ThisTeamLine) + 1)
                ThisTeamLine(UBound(ThisTeamLine)) = D
            End If
        Next D

        SUBMESSAGE = "TeamTagNumbers.FindThisTeam"
        If Err.Number Then ADDtoLOG()
    End Sub

    Private Sub LoadListBoxes()
        If ERRORTRAP Then On Error Resume Next
        Dim NoOfLines As Integer
        Dim NewHeight As Double 'the optimum level from the top
        Dim NewMargin As Double 'actual margin

        ReDim CategoryFile(0)
        ReDim CourseFile(0)

        THISFILENAME = "Categories.txt"
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then _
            FILEOPENED = True
        If FILEOPENED Then
            FileOpen(READFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Input)
        End If

        ' Reading stops at end of file or at the first empty line. That empty line is still added
        ' to List1 and counted, but it is not stored in CategoryFile.
        NoOfLines = 0
        If FILEOPENED Then
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                List1.Items.Add(CURRENT_LINE)
                NoOfLines = NoOfLines + 1
                If CURRENT_LINE = "" Then Exit Do
                ReDim Preserve CategoryFile(0 To UBound(CategoryFile) + 1)
                CategoryFile(UBound(CategoryFile)) = CURRENT_LINE
            Loop
            FileClose(READFILENUMBER)
            ' Height is 22 per line, capped at 12 lines, and the top margin is 176 minus height
            ' minus 24, never below 0. For 5 lines that gives height 110 and margin 42. For 12
            ' lines it gives height 264, and the margin is clamped to 0.
            If NoOfLines > 12 Then NoOfLines = 12
            List1.Height = NoOfLines * 22
            NewHeight = 176 - List1.Height
            NewMargin = NewHeight - 24
            If NewMargin < 0 Then NewMargin = 0
            List1.Margin = New Thickness(0, NewMargin, 0, 0)
        Else
            List1.Items.Add("(none)")
        End If

        List2.Items.Add("(none)")
        List2.Items.Add("Setter")
        THISFILENAME = "TagReader_Options.txt"
        FILEOPENED = False
        READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) Then FILEOPENED = True
        If FILEOPENED Then
            FileOpen(READFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Input)
        End If

        NoOfLines = 0
        If FILEOPENED Then
            Do Until EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                GetTabDelimitedText()
                Strip1Tab()
                If BYTE0 = "" Then BYTE0 = "(none)"
                ' The first line is treated as a header and skipped. Lines whose first field
                ' starts with "TOTAL" in any case are skipped too, and a blank first field is
                ' shown as "(none)".
                If NoOfLines > 0 Then
                    If UCase(Strings.Left(BYTE0, 5)) <> "TOTAL" Then
                        List2.Items.Add(BYTE0)
                        ReDim Preserve CourseFile(0 To UBound(CourseFile) + 1)
                        CourseFile(UBound(CourseFile)) = BYTE0
                    End If
                End If
                NoOfLines = NoOfLines + 1
                If CURRENT_LINE = "" Then Exit Do

            Loop
            FileClose(READFILENUMBER)
            ' Adding one makes the count match List2's items: the header is not listed, but the
            ' two fixed items are. A header plus 4 courses gives 5, then 6, which is 2 fixed items
            ' plus 4 courses. Without the file, List2 keeps its default size.
            NoOfLines = NoOfLines + 1
            If NoOfLines > 12 Then NoOfLines = 12
            List2.Height = NoOfLines * 22
            NewHeight = 176 - List2.Height
            NewMargin = NewHeight - 24
            If NewMargin < 0 Then NewMargin = 0
            List2.Margin = New Thickness(0, NewMargin, 0, 0)
        End If

        SUBMESSAGE = "TeamTagNumbers.LoadListBoxes"
        If Err.Number Then ADDtoLOG()
    End Sub

    Public Sub CloseForm()
        If ERRORTRAP Then On Error Resume Next
        Dim Answer As String
        Dim DefAns As Integer

        Check4Changes()
        If TeamTagNumsChanged Then
            Answer = "TEAM NUMBERS changed. SAVE CHANGES ?"
            ' Style 3 gives Yes, No and Cancel buttons. Yes saves and No discards. Cancel keeps
            ' the changed flag, clears RogaineID.QuitButton and leaves the window open.
            DefAns = 3
            MESSAGEACTIVE = True
            Reply = MsgBox(Answer, DefAns, "* Event CHANGED ****")
            If Reply = vbYes Then
                SaveTeamTagFile()
            ElseIf Reply = vbCancel Then
                RogaineID.QuitButton = False
                TeamTagNumsChanged = True
                Exit Sub
            End If
        End If
        TeamTagNumsChanged = False
        RogaineID.OpenForm = "WPFRogaineID"
        Me.Close()

        SUBMESSAGE = "TeamTagNumbers.CloseForm"
        If Err.Number Then ADDtoLOG()
    End Sub


    Private Sub MakeRawFile()
        If ERRORTRAP Then On Error Resume Next
        Dim C As String
        Dim D As String
        Dim Line1, Line2 As String 'the raw file's lines, not the window's NamesOptions.txt lines

        ' The reference time defaults to now. When ReadEventReference opens a file, its text in
        ' CURRENT_LINE replaces that default, and then TIMESHIFT seconds are added.
        TAGREFERENCETIME = Now
        ReadEventReference()
        If FILEOPENED Then
            ' The "a.m." and "p.m." suffixes are rewritten as AM and PM before the text is
            ' assigned to the Date.
            If Right(CURRENT_LINE, 4) = "a.m." Then CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "AM"
            If Right(CURRENT_LINE, 4) = "p.m." Then CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 4) & "PM"
            If CURRENT_LINE <> "" Then TAGREFERENCETIME = CURRENT_LINE
            If TIMESHIFT <> 0 Then
                TAGREFERENCETIME = DateAdd(DateInterval.Second, TIMESHIFT, TAGREFERENCETIME)
            End If
        End If
        ' The tag ID is left-padded with "A" to four characters and cut to its last four, so "BC"
        ' becomes "AABC".
        SECURECHECK = Alpha2Dec(Right(("AAAA" & Text5.Text), 4))  'pad out left to 4 characters
        LOCALTIME = NZtoAussie(CStr(TAGREFERENCETIME))
        ' Days are counted from 30 December 1899. A time at or after noon counts as the next day
        ' with negative seconds, so 14:00 gives 50400 seconds, which becomes DAYCOUNT + 1 and
        ' TIMECOUNT = -36000.
        Dim day1 As Date = #12/30/1899#
        Dim DAYCOUNT As Long = DateDiff(DateInterval.Day, day1, TAGREFERENCETIME)
        Dim StartTime As Date = TimeValue(TAGREFERENCETIME.ToString)
        Dim SubTime As Date = "0:00:00"
        Dim TIMECOUNT As Long = DateDiff(DateInterval.Second, SubTime, StartTime)
        If TIMECOUNT >= 43200 Then
            DAYCOUNT = DAYCOUNT + 1
            TIMECOUNT = TIMECOUNT - 86400
        End If
        Dim SumCount As Long
        SumCount = DAYCOUNT + TIMECOUNT
        SECURECHECK = SECURECHECK + SumCount
        MakeSum()
        Line1 = "Team No. " & Text1.Text & vbTab & "Tag ID = " & Text5.Text & "   Tags=0000" & vbTab & vbTab & "ReferenceTime=" & LOCALTIME & vbTab & "Check" & CStr(SECURESUM)
        Line2 = "END"
        C = Right(("AAAA" & Text5.Text), 4)
        TAGTEAMNUMBER = Text1.Text
        DIRNAME = "RawTags"

        'make "RawTags" folder if it doesn't exist.
        DoesDirectoryExist()
        If DIREXISTS = False Then
            DUMMYLINE = PARENTPATH & "\RawTags"
            My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If

        WRITEFILENUMBER = FreeFile()
        ' The team number is padded with underscores to 7 characters, followed by a space and the
        ' 4-character tag. Team "12" with tag "AABC" gives "12_____ AABC.raw", and an empty team
        ' gives "_______ AABC.raw".
        If TAGTEAMNUMBER = "" Then
            D = Right("_______ ", 8) & C
        Else
            Dim NewNumber As String
            NewNumber = Strings.Left((TAGTEAMNUMBER & "_______"), 7)
            D = Right((NewNumber & " "), 8) & C
        End If
        THISFILENAME = PARENTPATH & "\RawTags\" & D & ".raw"
        ' Output mode replaces any existing file with the same name.
        FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)
        Print(WRITEFILENUMBER, Line1 & vbCrLf)
        Print(WRITEFILENUMBER, Line2 & vbCrLf)

        FileClose(WRITEFILENUMBER)

        Label3.Content = " " & Text5.Text & ".RAW       MADE."
        ShowFlash()

        SUBMESSAGE = "TeamTagNumbers.MakeRawFile"
        If Err.Number Then ADDtoLOG()
    End Sub

End Class
