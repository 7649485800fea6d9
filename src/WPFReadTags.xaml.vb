' Handles the closing of the tag-reading window and several of its click actions, all working
' through shared global state such as ERRORTRAP, SUBMESSAGE, EXPANDED and the window globals. Most
' procedures follow one error pattern: they continue past errors when ERRORTRAP is set, then
' record their own name in SUBMESSAGE and call ADDtoLOG if Err is non-zero. On close, the window
' resets the cursor, closes auxiliary windows, tells a connected device "T100", saves settings,
' picks a printer and detaches itself from the display object. The click actions check for score
' discrepancies, time the start of Timer1, and resolve partially scored punches before opening the
' results window.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits Window

    ''' <summary>
    ''' Closes every open window except the main, reader, help and display windows and any window
    ''' with no Name, so windows without a Name set survive.
    ''' </summary>
    Private Sub CloseDisplay()

        If ERRORTRAP Then On Error Resume Next

        For Each openWindow As Window In Application.Current.Windows
            If openWindow.Name = "WPFRogaineID" Or openWindow.Name = "WPFBasicReader" Or openWindow.Name = "WPFReadTags" Or openWindow.Name = "WPFHelpDialog" Or openWindow.Name = "WPFDisplay" Or openWindow.Name = "" Then
            Else
                openWindow.Close()
            End If
        Next

        SUBMESSAGE = "ReadTags.CloseDisplay"
        ' Err is only checked once at the end, so with ERRORTRAP on, a failed Close on one window
        ' does not stop the others being closed.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Runs after the window has closed: the cursor is reset first, then auxiliary windows are
    ''' closed, then Form_Unload does the rest of the shutdown.
    ''' </summary>
    Private Sub Form_UnloadHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Me.Cursor = System.Windows.Input.Cursors.Arrow
        CloseDisplay()
        Form_Unload()
    End Sub

    Private Sub Form_Unload()
        If ERRORTRAP Then On Error Resume Next

        ' When the serial link is up, "T100" is sent through the shared OUTPUT_LINE buffer before
        ' the reader and tag settings are saved.
        If COMCONNECTED Then
            OUTPUT_LINE = "T100"
            Call SendLineLF()
        End If
        SaveReaderSettings()
        SaveTagReaderOptions()
        ' In the basic-reader mode, the discrepancy, network and results windows are only hidden
        ' so they can be shown again; in the other mode every listed window is closed.
        If BASICFORM Then
            Me.Hide()
            Call BASIC_READER.MnuHideAdvanced_click()

            For Each openWindow As Window In Application.Current.Windows
                If openWindow.Name = "WPFDiscrepancy" Then openWindow.Hide()
                If openWindow.Name = "WPFLostPunch" Then openWindow.Close()
                If openWindow.Name = "WPFPrinterChoices" Then openWindow.Close()
                If openWindow.Name = "WPFNetwork" Then openWindow.Hide()
                If openWindow.Name = "WPFTextWindow" Then openWindow.Close()
                If openWindow.Name = "WPFScrollSetup" Then openWindow.Close()
                If openWindow.Name = "WPFField" Then openWindow.Close()
                If openWindow.Name = "WPFResults" Then openWindow.Hide()
            Next
        Else
            For Each openWindow As Window In Application.Current.Windows
                If openWindow.Name = "WPFDiscrepancy" Then openWindow.Close()
                If openWindow.Name = "WPFLostPunch" Then openWindow.Close()
                If openWindow.Name = "WPFPrinterChoices" Then openWindow.Close()
                If openWindow.Name = "WPFNetwork" Then openWindow.Close()
                If openWindow.Name = "WPFTextWindow" Then openWindow.Close()
                If openWindow.Name = "WPFScrollSetup" Then openWindow.Close()
                If openWindow.Name = "WPFField" Then openWindow.Close()
                If openWindow.Name = "WPFResults" Then openWindow.Close()
            Next
        End If

        ' The display object keeps running after this window goes, so its link back to this form
        ' is cleared and mouse input is turned off.
        If DISPLAYOBJECT IsNot Nothing Then
            DISPLAYOBJECT.ReadTagsObject = Nothing
            DISPLAYOBJECT.MouseEnabled = False
        End If

        Dim I As Integer
        Timer1.IsEnabled = False

        ' Case-insensitive match (compare mode 1): the first installed printer whose name contains
        ' DEFAULTPRINTER becomes RogaineID.MyPrinter; if none matches, MyPrinter is left
        ' unchanged.
        For Each prn As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            Dim PrinterName As String
            PrinterName = prn
            I = InStr(1, PrinterName, DEFAULTPRINTER, 1)
            If I <> 0 Then
                RogaineID.MyPrinter = PrinterName
                Exit For
            End If
        Next

        ' Command6_Click is called while EXPANDED is still true, so the expanded state is
        ' collapsed before the display windows are closed again.
        If EXPANDED Then
            Call Command6_Click()
        End If
        'DANGER

        Call CloseDisplay()

        ALLOWDISPLAYEDIT = False
        SUBMESSAGE = "ReadTags.Form_Unload"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Busy-waits until just after a whole-second boundary of the system clock, then starts Timer1
    ''' with EIGHTHSOFSECONDS at zero, so the timer's count lines up with clock seconds.
    ''' </summary>
    Private Sub Synchronise()

        If ERRORTRAP Then On Error Resume Next
        Timer1.IsEnabled = False
        Dim LASTTICKCOUNT As DateTime
        Dim NOWTICKCOUNT As Long
        Dim DisplayCount As Integer
        NOWTICKCOUNT = Now.Ticks
        ' Ticks are 100 ns units, so the remainder within a second divided by 100000 gives
        ' hundredths of a second; for example 3,456,789 gives 34.57, which is rounded to 35 when
        ' stored in the Integer.
        DisplayCount = NOWTICKCOUNT Mod 10000000
        DisplayCount = DisplayCount / 100000
        ' Waiting first for the second half of the current second means the next loop can only
        ' finish after the clock rolls over, even if the call came at 0.02 s.
        While DisplayCount < 50
            NOWTICKCOUNT = Now.Ticks
            DisplayCount = NOWTICKCOUNT Mod 10000000
            DisplayCount = DisplayCount / 100000
        End While

        While DisplayCount <> 2
            NOWTICKCOUNT = Now.Ticks
            DisplayCount = NOWTICKCOUNT Mod 10000000
            DisplayCount = DisplayCount / 100000
            ' If the thread misses the exact value 2, any reading from 3 to 9 still counts as the
            ' boundary; a reading of 10 or more waits for the next second.
            If DisplayCount > 2 And DisplayCount < 10 Then
                DisplayCount = 2
            End If
        End While
        Timer1.IsEnabled = True
        EIGHTHSOFSECONDS = 0

        SUBMESSAGE = "ReadTags.Synchronise"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub KillPrint_ClickHandler() Handles KillPrint.PreviewMouseDown
        KillPrint_Click()
    End Sub
    ''' <summary>
    ''' Acts only while the button is visible, so a second click does nothing; it turns off dummy
    ''' printing and stops Timer7.
    ''' </summary>
    Public Sub KillPrint_Click()

        If ERRORTRAP Then On Error Resume Next
        If KillPrint.Visibility = Visibility.Visible Then
            KillPrint.Visibility = Visibility.Hidden
            PRINTDEBUG = False
            MnuDummyPrint.IsChecked = False
            Timer7.Stop()
            KillPrint.Foreground = New SolidColorBrush(Colors.White)
        End If

        SUBMESSAGE = "ReadTags.KillPrint_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label13_ClickHandler() Handles Label13.PreviewMouseDown
        Label13_Click()
    End Sub

    ''' <summary>
    ''' The ManualBriefWarning flag is set only after InsertManualBrief has returned.
    ''' </summary>
    Private Sub Label13_Click()
        Call InsertManualBrief()
        ManualBriefWarning = True
    End Sub

    Private Sub Label4_ClickHandler() Handles Label4.PreviewMouseDown
        Label4_Click()
    End Sub

    ''' <summary>
    ''' Runs the discrepancy search and reports teams with unequal scores, then refreshes the
    ''' display from Text9.
    ''' </summary>
    Private Sub Label4_Click()
        If ERRORTRAP Then On Error Resume Next
        If Command18.Visibility = Visibility.Visible Then
            Call Command18_Click()
        End If
        Call SearchForDiscrepancies()
        ' PointerA is used from index 1, so an upper bound of 0 means no discrepancies; for
        ' example entries "12" and "47" give the list "12,47," with a trailing comma.
        If UBound(PointerA) > 0 Then
            Dim BADTEAMS As String
            BADTEAMS = ""
            For I = 1 To UBound(PointerA)
                BADTEAMS = BADTEAMS & PointerA(I) & ","
            Next
            LastMessage = "These teams have unequal scores" & vbCrLf & BADTEAMS

            ' Any earlier discrepancy window is closed first, so only one window shows the current
            ' list.
            For Each openWindow As Window In Application.Current.Windows
                If openWindow.Name = "WPFDiscrepancy" Then openWindow.Close()
            Next

            Dim discrepancyForm = New Discrepancy()
            discrepancyForm.Label2.Content = BADTEAMS
            discrepancyForm.DiscrepancyList = BADTEAMS
            discrepancyForm.Show()

            SPEAK("ding")
            Label4.Visibility = Visibility.Visible
            Text9.Text = PointerA(1)
        Else
            Label4.Visibility = Visibility.Hidden
        End If

        Call Text9_Change()
        ReDim DISPLAYLINES(0)
        ' With Check5 off, the display window is reopened and told that this form called it.
        If Check5 = False Then
            Call OpenDisplay()
            DISPLAYOBJECT.CallingForm = Me
        End If
        Call HideSaveButton()
        Command8.Visibility = Visibility.Hidden

        SUBMESSAGE = "ReadTags.Label4_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label7_ClickHandler() Handles Label7.PreviewMouseUp
        ' DoEvents lets the wait cursor appear before the long scoring work in Label7_Click
        ' begins.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        RogaineID.DoEvents()
        Call Label7_Click()
    End Sub

    ''' <summary>
    ''' Checks for partially scored punches, optionally runs lost-punch processing for each affected
    ''' team, then shows the results window.
    ''' </summary>
    Private Sub Label7_Click()
        If ERRORTRAP Then On Error Resume Next

        ReDim SCORECOLOURS(0)
        STORERESULTS = True
        If BackGroundResults Then
            Call UpdateScoredFile()
            ScrollRescoring = False
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If

        If Command18.Visibility = Visibility.Visible Then
            Call Command18_Click()
        End If

        Dim I As Integer
        Dim J As Integer
        Dim ONEPUNCH As String
        Dim TWOPUNCHES As String
        Dim SAVEPUNCHES As String
        Dim ALLPUNCHES As String

        ' LookForPartScoredPunches leaves its findings in TeamsWithDiffs; an empty string skips
        ' the prompt and goes straight to results.
        If Not CancelPunchSearch Then Call LookForPartScoredPunches()
        If TeamsWithDiffs <> "" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Partially failed punches have probably caused errors in some teams." & Chr(13) & Chr(10) & "The teams shown should probably be processed for a failed punch." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "This can be done automatically, or you can do them yourself, or you can proceed to RESULTS without changes." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Click YES for automatic processing, NO to proceed to results, or CANCEL to  exit and do them yourself.", vbYesNoCancel, "WARNING -UNPROCCESSED FAIED PUNCH")
            Me.Cursor = System.Windows.Input.Cursors.Arrow
            If Reply = vbYes Then

                For Each openWindow As Window In Application.Current.Windows
                    If openWindow.Name = "WPFLostPunch" Then openWindow.Close()
                Next

                Dim parentdocument As New LostPunch
                Lost_Punch = parentdocument
                parentdocument.Show()

                ' TeamsWithDiffs is read as repeated "%punch%,team,team,...," groups; for example
                ' "%31%,5,7,%42%,7," gives punch 31 for teams 5 and 7, then punch 42 for team 7.
                ALLPUNCHES = TeamsWithDiffs
                SAVEPUNCHES = TeamsWithDiffs
                I = InStr(SAVEPUNCHES, "%,")
                ONEPUNCH = ""
                While ALLPUNCHES <> ","
                    ' Taking away the leading "%", the punch and the "%," leaves the team list;
                    ' for "%31%,5,7,%42%,7," this gives TWOPUNCHES "31", then "5,7,%42%,7,".
                    If Strings.Left(ALLPUNCHES, 1) = "%" Then
                        ALLPUNCHES = Right(ALLPUNCHES, Len(ALLPUNCHES) - 1)
                        I = InStr(ALLPUNCHES, "%", CompareMethod.Text)
                        TWOPUNCHES = Strings.Left(ALLPUNCHES, I - 1)
                        ALLPUNCHES = Right(ALLPUNCHES, Len(ALLPUNCHES) - I - 1)
                        CURRENT_LINE = ""
                        CURRENT_LINE = "Punch " & TWOPUNCHES & " is partially scored in these teams - "

                        I = InStr(ALLPUNCHES, "%", CompareMethod.Text)
                        BYTE0 = ""
                        If I = 0 Then
                            CURRENT_LINE = ALLPUNCHES
                            If Right(CURRENT_LINE, 1) = "," Then
                                CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                            End If
                            ALLPUNCHES = ","
                        Else
                            ' A later group exists, so the team list ends two characters before
                            ' its "%" (skipping the comma), and ALLPUNCHES restarts at that "%".
                            CURRENT_LINE = Strings.Left(ALLPUNCHES, I - 2)
                            ALLPUNCHES = Right(ALLPUNCHES, Len(ALLPUNCHES) - I + 1)
                        End If
                        While CURRENT_LINE <> ""

                            I = InStr(CURRENT_LINE, ",", CompareMethod.Text)
                            If I <> 0 Then
                                BYTE0 = Strings.Left(CURRENT_LINE, I - 1)
                                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - I)
                            Else
                                BYTE0 = CURRENT_LINE
                                CURRENT_LINE = ""
                            End If
                            ' ONEPUNCH is rebuilt with one record per team in the form
                            ' "%punch,punch%,team,"; a team not seen yet gets a new record.
                            I = InStr(ONEPUNCH, "," & BYTE0 & ",", CompareMethod.Text)

                            If I = 0 Then
                                J = InStr(ONEPUNCH, "%" & TWOPUNCHES & "%", CompareMethod.Text)
                                If I = 0 Then
                                    ONEPUNCH = ONEPUNCH & "%" & TWOPUNCHES & "%" & "," & BYTE0 & ","
                                Else
                                    BYTE1 = Strings.Left(ONEPUNCH, J - 1)
                                    BYTE2 = Right(ONEPUNCH, Len(ONEPUNCH) - J - 3 - Len(TWOPUNCHES))
                                    ONEPUNCH = BYTE1 & "%" & TWOPUNCHES & "%" & "," & BYTE0 & BYTE2
                                End If
                            Else
                                ' For a team already recorded, the "%," just before the team is
                                ' found, and the punch is inserted before that "%" unless it is
                                ' already listed; in the example "%31%,5,%31%,7," becomes
                                ' "%31%,5,%31,42%,7,".
                                J = InStrRev(ONEPUNCH, "%" & ",", I, CompareMethod.Text)
                                BYTE1 = Strings.Left(ONEPUNCH, J - 1)
                                BYTE2 = Right(ONEPUNCH, Len(ONEPUNCH) - J)

                                I = InStrRev(BYTE1, "%", -1, CompareMethod.Text)
                                BYTE3 = "," & Right(BYTE1, Len(BYTE1) - I) & ","
                                If InStr(BYTE3, "," & TWOPUNCHES & ",") = 0 Then
                                    ONEPUNCH = BYTE1 & "," & TWOPUNCHES & "%" & BYTE2
                                End If
                            End If
                        End While
                    End If
                End While

                ' EXPANDED is forced on during the automatic processing and restored afterwards
                ' from the saved value.
                Dim Expand As Boolean
                Expand = EXPANDED
                ' some teams secondary indicators may be wrong
                EXPANDED = True
                Do
                    ' Each pass takes one record: for "%31,42%,7," the punch list "31,42" goes to
                    ' Text1 and team "7" to Text2, then LostPunch's Command1_Click processes that
                    ' team; the loop ends when no "%" remains.
                    I = InStr(2, ONEPUNCH, "%", CompareMethod.Text)
                    If I = 0 Then Exit Do
                    BYTE1 = Strings.Left(ONEPUNCH, I - 1)
                    BYTE1 = Right(BYTE1, Len(BYTE1) - 1)
                    ONEPUNCH = Right(ONEPUNCH, Len(ONEPUNCH) - I)
                    I = InStr(2, ONEPUNCH, ",", CompareMethod.Text)
                    BYTE2 = Strings.Left(ONEPUNCH, I - 1)
                    BYTE2 = Right(BYTE2, Len(BYTE2) - 1)
                    ONEPUNCH = Right(ONEPUNCH, Len(ONEPUNCH) - I)
                    Lost_Punch.Text1.Text = BYTE1
                    Lost_Punch.Text2.Text = BYTE2
                    Call Lost_Punch.Command1_Click()
                    Lost_Punch.Close()
                Loop

                EXPANDED = Expand
                If MESSAGE_FLASH IsNot Nothing Then
                    MESSAGE_FLASH.Close()
                End If
            ElseIf Reply = vbCancel Then
                ' Cancel leaves without opening results, so the user can process the teams by
                ' hand.
                Exit Sub
            End If
        Else
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
        Label3.Content = ""
        RogaineID.DoEvents()

        Dim ARESULTSEXIST As Boolean
        ARESULTSEXIST = False
        ' An existing results window is reused through RESULT_S, for example one hidden when this
        ' window closed in basic-reader mode; otherwise a new one is created and stored there.
        For Each openWindow As Window In Application.Current.Windows
            If openWindow.Name = "WPFResults" Then
                ARESULTSEXIST = True
            End If
        Next

        If Not ARESULTSEXIST Then
            Dim parentform = New Results()
            RESULT_S = parentform
            parentform.Show()
        Else
            RESULT_S.Show()
        End If

        SUBMESSAGE = "ReadTags.Label7_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
