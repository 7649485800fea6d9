' Handles the ReadTags window's timer ticks, its network menu items, the check for courses scored
' on "Fastest Tag", and the list of punches added to scored tags. The routines pass values through
' shared globals. A caller puts text in CURRENT_LINE, and parsing helpers such as
' GetTabDelimitedText, GetDelimitedText and StripToComma return the next field in BYTE0. Several
' routines switch on On Error Resume Next when ERRORTRAP is set. At their end they set SUBMESSAGE
' and call ADDtoLOG if Err holds an error. Click handlers wrap parameterless routines, so the same
' work can also be started from code, as MnuSynchronise does with the network-enable routine.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.ContextMenu
Imports MenuItem = System.Windows.Controls.MenuItem
Imports System.Windows.Shapes
Imports WpfRogaineSCORE.ComPort
Imports Button = System.Windows.Controls.Button
Imports System.Printing
Imports System.Windows.Markup
Imports Image = System.Windows.Controls.Image


Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region "Globals"



#End Region


#Region "Form Load-unload-activate"
    ''' <summary>
    ''' Sends "*T" by placing it in OUTPUT_LINE for SendLine, then disables Timer2, so each enabling
    ''' of the timer produces a single send.
    ''' </summary>
    Private Sub Timer2_Tick()
        OUTPUT_LINE = "*T"
        SendLine()
        Timer2.IsEnabled = False
    End Sub

    ''' <summary>
    ''' While ScrollRescoring is true the tick does nothing and the timer stays enabled, so the
    ''' check repeats on later ticks. Once rescoring is over, the timer stops itself and calls
    ''' TagConnected only if STATECOUNTER is 10.
    ''' </summary>
    Private Sub Timer3_Tick()
        If Not ScrollRescoring Then
            Timer3.IsEnabled = False

            If STATECOUNTER <> 10 Then Exit Sub

            TagConnected()
        End If
    End Sub

#End Region


#Region "PORT, NETWORK and menuING"

    ''' <summary>
    ''' Walks CourseInfo from index 1 and collects, for each course whose field read after TABCOUNT
    ''' equals "Fastest Tag", the field kept in BYTE8. A message appears only when at least one
    ''' course matched.
    ''' </summary>
    Private Sub LookForMAXscoreCourses()
        'MAXScore Workaround
        'I need to alert the event organiser that there could be a problem here.

        If ERRORTRAP Then On Error Resume Next

        Dim J As Integer
        Dim MAXScorers As String = ""
        Dim M As String
        For J = 1 To UBound(CourseInfo)
            ' BYTEA and CURRENT_LINE both get the course line; the parsing helpers consume
            ' CURRENT_LINE and leave each field in BYTE0.
            BYTEA = CourseInfo(J)
            CURRENT_LINE = CourseInfo(J)

            GetTabDelimitedText() ' get rid of the course name and number
            GetTabDelimitedText() ' get rid of the original 3 numbers
            ' BYTE0 is overwritten by the next read, so the field from the second read is saved in
            ' BYTE8; this is the text later listed for a matching course.
            BYTE8 = BYTE0
            ' TABCOUNT is called with TABPOS set to 8, and the field read straight after it is the
            ' one tested against "Fastest Tag".
            TABPOS = 8
            TABCOUNT()
            GetTabDelimitedText()

            BYTE9 = BYTE0

            ' Each matching course adds one line ending in CRLF, so the message body lists one
            ' course per line.
            If BYTE0 = "Fastest Tag" Then MAXScorers = MAXScorers & BYTE8 & vbCrLf

        Next J

        If MAXScorers <> "" Then
            M = "Note:" & vbCrLf
            M = M & "The Courses listed below use MAXIMUM score." & vbCrLf
            M = M & "You can not force everyone to score every punch for these courses." & vbCrLf
            M = M & "The highest scoring Tag will be accepted." & vbCrLf

            M = M & "If you need to change this, go back to Course Setup and choose 'Minimum Score'" & vbCrLf
            M = M & "for these courses. Then Delete Scored Records and re-score all." & vbCrLf
            M = M & "Otherwise, continue." & vbCrLf
            M = M & vbCrLf
            M = M & MAXScorers
            MESSAGEACTIVE = True
            Reply = MsgBox(M, , "MAX score predominates.")
        End If
        ' SUBMESSAGE is set before ADDtoLOG so the log entry names this routine; under On Error
        ' Resume Next, Err still holds the last error raised in the loop.
        SUBMESSAGE = "ReadTags.LookForMAXscoreCourses"
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' ShowFailedList is set so FailedPunchList shows its results; neither routine resets it
    ''' afterwards.
    ''' </summary>
    Private Sub ShowFailedPunchList_Click() Handles ShowFailedPunchList.Click
        ShowFailedList = True
        FailedPunchList()
    End Sub

    ''' <summary>
    ''' Reads every file in the ScoredTags folder and gathers the values that follow "AddedPunch"
    ''' into FailedPunches, unique across files and in ascending numeric order. It can then show
    ''' them in the display window and sets the visibility of the ShowFailedPunchList button.
    ''' </summary>
    Private Sub FailedPunchList()

        If ERRORTRAP Then On Error Resume Next

        Dim M = SUBMESSAGE
        ' Index 0 is kept as an empty entry and punches are stored from index 1, so UBound greater
        ' than 0 means at least one punch was found.
        ReDim FailedPunches(0)

        Dim SPLIT1() As String, S1 As String, S2 As String
        Dim ScoredTagfolder As String = PARENTPATH & "\ScoredTags"
        Dim FileName As String
        Dim X As Integer, N1 As Integer, N2 As Integer, DUPLICATE As Boolean

        ' DUPLICATE first holds whether the ScoredTags folder exists; it is reused below as the
        ' duplicate flag.
        DUPLICATE = My.Computer.FileSystem.DirectoryExists(ScoredTagfolder)
        ' With no folder, the routine exits silently unless FormJustLoaded is set; in that case it
        ' shows the message and hides the button.
        If Not DUPLICATE And Not FormJustLoaded Then Exit Sub
        If Not DUPLICATE Then
            MESSAGEACTIVE = True
            Reply = MsgBox("No Tags have been scored. Cannot search for added punches.", MsgBoxStyle.Information, "No Failed Punches recorded.")
            ShowFailedPunchList.Visibility = System.Windows.Visibility.Collapsed
            Exit Sub
        End If


        Dim FI() As String = System.IO.Directory.GetFiles(ScoredTagfolder)
        For Each foundFilename As String In FI

            ''remove path stuff.
            ' Find the rightmost occurrence of Backslash.
            X = InStrRev(foundFilename, "\")

            ' Get the necessary substring.
            FileName = Right(foundFilename, Len(foundFilename) - X)


            ' BYTE7 passes the bare file name to LoadScoredTag2RAM, whose lines are then read from
            ' ScoredRamLines starting at index 1.
            BYTE7 = FileName
            LoadScoredTag2RAM()

            S2 = ""
            For X = 1 To UBound(ScoredRamLines)
                S1 = ScoredRamLines(X)
                ' vbTextCompare makes the search ignore case, so "addedpunch" also matches.
                N1 = InStr(S1, "AddedPunch", vbTextCompare)
                If N1 = 0 Then GoTo NEXTLINE
                ' Keeps the text after the 10-character marker: for "xAddedPunch,45", N1 is 2 and
                ' the length is 14, so Right takes 14-2-9 = 3 characters, ",45".
                CURRENT_LINE = Right(S1, Len(S1) - N1 - 9)
                GetDelimitedText()
                ' S2 builds a comma-terminated list such as "45,31," holding the first delimited
                ' field after each marker.
                If BYTE0 <> "" Then S2 = S2 & BYTE0 & ","
NEXTLINE:
            Next

            S1 = ""
            If S2 = "" Then GoTo BLANKS
            FailedPunches(0) = ""
            CURRENT_LINE = S2
RETRY:
            DUPLICATE = False
            ' StripToComma removes the next item from CURRENT_LINE into BYTE0; a blank result ends
            ' this pass.
            StripToComma()
            If BYTE0 = "" Then GoTo BLANKS
            ' The item is compared with every stored punch, including the empty index 0. The
            ' comparison covers only punches kept from earlier files, not items already added to
            ' S1 for this file.
            For X = 0 To UBound(FailedPunches)
                If BYTE0 = FailedPunches(X) Then DUPLICATE = True
            Next

            If Not DUPLICATE Then S1 = S1 & BYTE0 & ","
            GoTo RETRY

BLANKS:
            If S1 = "" Then GoTo NEXTFILE

            ' The second pass inserts each new item from S1 into FailedPunches, in ascending order
            ' by Val.
            CURRENT_LINE = S1
TRYAGAIN:
            StripToComma()
            If BYTE0 = "" Then GoTo CROSSCHECK

            N1 = Val(BYTE0)
NEXTONE:
            For X = 1 To UBound(FailedPunches)
                N2 = Val(FailedPunches(X))
                ' The item goes before the first stored value that is larger. With stored
                ' "31","45" and new "40", X=2 gives 45 > 40, so "45" moves to index 3 and "40"
                ' takes index 2.
                If N2 > N1 Then 'insert here
                    ReDim Preserve FailedPunches(UBound(FailedPunches) + 1)
                    ' The shift runs from the top down so no entry is overwritten before it has
                    ' moved. N1 is reused as the counter, which is harmless because TRYAGAIN
                    ' reloads it from the next item.
                    For N1 = UBound(FailedPunches) To X + 1 Step -1
                        BYTE2 = FailedPunches(N1)
                        BYTE1 = FailedPunches(N1 - 1)
                        FailedPunches(N1) = FailedPunches(N1 - 1)
                    Next
                    FailedPunches(X) = BYTE0
                    BYTE0 = ""
                    GoTo TRYAGAIN
                End If
            Next

CROSSCHECK:
            ' A non-blank BYTE0 here means no stored value was larger, so the item is appended at
            ' the end. A blank one means S1 is used up.
            If BYTE0 = "" Then GoTo NEXTFILE
            ReDim Preserve FailedPunches(UBound(FailedPunches) + 1)
            FailedPunches(UBound(FailedPunches)) = BYTE0
            GoTo TRYAGAIN

NEXTFILE:
        Next


        ' DISPLAYLINES is rebuilt from index 0 through ADD_DISPLAYLINES, which takes each line
        ' from CURRENT_LINE; CallingForm is set to this window before SHOWDISPLAY.
        If ShowFailedList Then
            DISPLAYOBJECT.CallingForm = Me
            ReDim DISPLAYLINES(0)
            If UBound(FailedPunches) > 0 Then
                CURRENT_LINE = ""       '   0
                ADD_DISPLAYLINES()
                CURRENT_LINE = " Punches which have been added -"       '   0
                ADD_DISPLAYLINES()
                CURRENT_LINE = ""       '   0
                ADD_DISPLAYLINES()
                For X = 1 To UBound(FailedPunches)
                    CURRENT_LINE = FailedPunches(X)
                    ADD_DISPLAYLINES()
                Next
            Else
                CURRENT_LINE = ""       '   0
                ADD_DISPLAYLINES()
                CURRENT_LINE = " No failed Punches"       '   0
                ADD_DISPLAYLINES()
                CURRENT_LINE = " have been added to any team. "       '   0
                ADD_DISPLAYLINES()
            End If
            SHOWDISPLAY()
        End If

        ' The button is left visible only when at least one added punch was found in any scored
        ' file.
        If UBound(FailedPunches) > 0 Then
            ShowFailedPunchList.Visibility = System.Windows.Visibility.Visible
        Else
            ShowFailedPunchList.Visibility = System.Windows.Visibility.Collapsed
        End If
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If
        SUBMESSAGE = "ReadTags.FailedPunchList"
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' The wrapper lets the routine be called from code without event arguments.
    ''' </summary>
    Private Sub MnuNetworkEnable_ClickHandler() Handles MnuNetworkEnable.Click
        MnuNetworkEnable_Click()
    End Sub
    Private Sub MnuNetworkEnable_Click()

        ''once entered, all further syncing can be triggered from here.
        If ERRORTRAP Then On Error Resume Next

        ' The network state follows the menu's IsChecked at the moment of the call. Unchecking
        ' clears NetworkEnabled, disables the Background menu and stops Timer4. Checking sets
        ' NetworkEnabled, re-enables that menu and calls LinkToValidate, but does not restart
        ' Timer4.
        If Not MnuNetworkEnable.IsChecked Then
            NetworkEnabled = False
            MnuBackground.IsEnabled = False
            Timer4.IsEnabled = False
        Else
            NetworkEnabled = True
            MnuBackground.IsEnabled = True
            LinkToValidate()
        End If

        SUBMESSAGE = "ReadTags.MnuNetworkEnable_Click"
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If

    End Sub

    Private Sub MnuNetworkFolders_ClickHandler() Handles MnuNetworkFolders.Click
        MnuNetworkFolders_Click()
    End Sub
    ''' <summary>
    ''' Any open window named "WPFNetwork" is closed before a new Network window is created and
    ''' shown.
    ''' </summary>
    Private Sub MnuNetworkFolders_Click()
        For Each w As Window In Application.Current.Windows
            If w.Name = "WPFNetwork" Then w.Close()
        Next
        Dim X As New Network
        X.Show()
    End Sub

    Private Sub MnuNetworkHelp_ClickHandler() Handles MnuNetworkHelp.Click
        MnuNetworkHelp_Click()
    End Sub
    ''' <summary>
    ''' Builds the multi-computer setup help as six text blocks and shows them in the shared
    ''' TextWindow.
    ''' </summary>
    Private Sub MnuNetworkHelp_Click()

        If ERRORTRAP Then On Error Resume Next

        Dim NetworkHelp As String = "    ******    MULTIPLE COMPUTER SETUP for SPEED AND REDUNDANCY    ******" & vbCrLf
        NetworkHelp = NetworkHelp + "If you are using more than one scoring computer, create an Event Folder on each computer. C:\Users\Public\RogaineEvents is the best place. " & vbCrLf & vbCrLf
        NetworkHelp = NetworkHelp + "Then, on each computer, you must allow all other computers write-access to the Event folder." & vbCrLf
        NetworkHelp = NetworkHelp + " C:\Users\Public\ should allow this, but Windows 10 can be fussy." & vbCrLf
        NetworkHelp = NetworkHelp + "Make sure you start from C:\Users\Public and do not use Explorer shortcuts." & vbCrLf
        NetworkHelp = NetworkHelp + "Open the 'Choose NETWORK FOLDERS' window and use its HELP menu." & vbCrLf & vbCrLf

        NetworkHelp = NetworkHelp + "Next, tell each computer the full network paths to the Event folders on the other computers." & vbCrLf
        NetworkHelp = NetworkHelp + "Do this from the ""Choose NETWORK FOLDERS"" menu item." & vbCrLf
        NetworkHelp = NetworkHelp + "You establish a path to the 'master' computer and all other computers on the net." & vbCrLf
        NetworkHelp = NetworkHelp + "If your computer is the master, put 'Me' in the top box.." & vbCrLf
        NetworkHelp = NetworkHelp + "A list containing all the Paths is created, and will be saved when you exit." & vbCrLf & vbCrLf

        NetworkHelp = NetworkHelp + "By now, each computer should be able to write to the event folders of all other computers. You can check your computer by clicking the ""VALIDATE"" button in the NETWORK FOLDERS screen. If all is OK, 'SAVE'." & vbCrLf
        NetworkHelp = NetworkHelp + "Files starting with __ and each computer name, are written to your event folder." & vbCrLf
        NetworkHelp = NetworkHelp + "Check that it has worked. Windows 10 describes File Paths in different ways." & vbCrLf & vbCrLf

        NetworkHelp = NetworkHelp + "Once on the network, download the event to your computer from the SYNCHRONISE Menu." & vbCrLf & vbCrLf

        NetworkHelp = NetworkHelp + "Each computer must have its own printer or printers, and must be set to the correct date and time." & vbCrLf & vbCrLf

        Dim NetworkHelp0a As String = "   - - - - - IMPORTANT - - - - - -" & vbCrLf
        NetworkHelp0a = NetworkHelp0a + "There is one ""MASTER"" scoring computer, which was used for the original Event Setup, and for programming Punches and assigning Tags." & vbCrLf & vbCrLf

        NetworkHelp0a = NetworkHelp0a + "All computers MUST be loaded with identical event setups, including the latest Tagnums.txt from the 'master' computer. " & vbCrLf & vbCrLf
        NetworkHelp0a = NetworkHelp0a + "This is most easily done by clicking ""SYNCHRONISE"" from the NETWORK Menu, on your computer, after setting up your network paths." & vbCrLf
        NetworkHelp0a = NetworkHelp0a + "This copies most Event files, but you will still need to select a Printer and a COM port for each computer, as well as setting options in the READ TAGS window." & vbCrLf
        NetworkHelp0a = NetworkHelp0a + "Once copied, the networked computers duplicate the 'master'." & vbCrLf & vbCrLf

        NetworkHelp0a = NetworkHelp0a + "NOTE: SYNCHRONISE downloads to your computer but DOES NOT WRITE to others." & vbCrLf & vbCrLf

        NetworkHelp0a = NetworkHelp0a + "If any event information is subsequently modified on the 'master' computer then SYNCHRONISE should be repeated. Scored files will not be lost." & vbCrLf & vbCrLf
        NetworkHelp0a = NetworkHelp0a + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp0a = NetworkHelp0a + vbCrLf

        Dim NetworkHelp0 As String = "   - - - - - IMPORTANT - - - - - -" & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "For two computers, link each one to the other." & vbCrLf & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "We will identify one as the 'Master' and one as the 'Backup'. " & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "The 'Master' has 'Me' in the top box, and the 'Backup' has the path to the Master." & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "In the bottom box, load the path to the other computer." & vbCrLf & vbCrLf

        NetworkHelp0 = NetworkHelp0 + "For extra computers, put the path to the 'Master' in the top box, and ONLY the paths to the 'Master' and the 'Backup' in the bottom list." & vbCrLf & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "This will reduce un-necessary network access time, which may be an issue if you are using a Wifi network rather than a wired one." & vbCrLf & vbCrLf

        NetworkHelp0 = NetworkHelp0 + vbCrLf
        NetworkHelp0 = NetworkHelp0 + "The RESULTS must be created from one of the two backup computers." & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "You must 'SYNCHRONISE' then'Re-score ALL' before doing the results." & vbCrLf & vbCrLf

        NetworkHelp0 = NetworkHelp0 + "(Note: the backup computers can still be used as scoring computers, but preferably under light load only, to reduce network traffic." & vbCrLf
        NetworkHelp0 = NetworkHelp0 + "A computer dedicated to 'Rolling Results' makes a good backup computer." & vbCrLf

        NetworkHelp0 = NetworkHelp0 + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp0 = NetworkHelp0 + vbCrLf
        NetworkHelp0 = NetworkHelp0 + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp0 = NetworkHelp0 + vbCrLf

        Dim NetworkHelp1 As String = "     ******    DOING THE SCORING.    ******" & vbCrLf & vbCrLf
        NetworkHelp1 = NetworkHelp1 + "Each computer will score the Tags it reads, and will copy the Rawtag and Scored Tag files to every other networked Event Folder which you have set up." & vbCrLf & vbCrLf
        NetworkHelp1 = NetworkHelp1 + "NOTE: Scoring or re-scoring single Tags will update the other computers on the net but re-scoring ALL Tags will not update other computers." & vbCrLf & vbCrLf

        NetworkHelp1 = NetworkHelp1 + "     IMPORTANT     " + vbCrLf
        NetworkHelp1 = NetworkHelp1 + "The Summary Files (the ones which track the overall results) are NOT automatically updated on the other computers, to prevent file sharing arbitration problems. This means that whenever you may want overall results, you must ""Rescore all"" by clicking the Rescore>> button, selecting ALL tags, and re-scoring ALL on one of the main computers." + vbCrLf
        NetworkHelp1 = NetworkHelp1 + vbCrLf
        NetworkHelp1 = NetworkHelp1 + "(Note: Background Scoring is enabled by default in the TOOLS...Menu. This means that the other computers will periodically re-score All, automatically.)" & vbCrLf & vbCrLf
        NetworkHelp1 = NetworkHelp1 + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp1 = NetworkHelp1 + vbCrLf

        Dim NetworkHelp1a As String = "     ******    WHAT HAPPENS WHEN YOU SYNCHRONISE    ******" & vbCrLf & vbCrLf
        NetworkHelp1a = NetworkHelp1a + "Clicking this Menu item will check other computers in the network for files, and will copy any which don't exist (or which are newer and different) to here." & vbCrLf & vbCrLf
        NetworkHelp1a = NetworkHelp1a + "This is useful whenever a computer is connected or re-connected to the network, and as a check before re-scoring ALL to establish results." & vbCrLf
        NetworkHelp1a = NetworkHelp1a + "Main Event files such as Tagnums.txt will be over-written, after they have been saved with a version number." & vbCrLf & vbCrLf

        NetworkHelp1a = NetworkHelp1a + "NO files will be copied from here to any other computer." + vbCrLf
        NetworkHelp1a = NetworkHelp1a + "The other computers must be synched independently." & vbCrLf & vbCrLf

        NetworkHelp1a = NetworkHelp1a + "SYNCHRONISING is a good way to set up a copy of the Event on different computers." & vbCrLf
        NetworkHelp1a = NetworkHelp1a + "Most files are copied, but not Archive files or the _options files which are computer-specific. (eg COMPORT and printer settings.)" & vbCrLf & vbCrLf
        NetworkHelp1a = NetworkHelp1a + "Files will be copied from ALL computers which are writing to your computer, not just the ones you have entered in your network lists." & vbCrLf

        NetworkHelp1a = NetworkHelp1a + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp1a = NetworkHelp1a + vbCrLf

        Dim NetworkHelp2 As String = vbCrLf
        NetworkHelp2 = NetworkHelp2 + "NOTE: Scoring or re-scoring single Tags will update the other computers in the net ,but re-scoring ALL Tags will not update other computers." + vbCrLf
        NetworkHelp2 = NetworkHelp2 + vbCrLf
        NetworkHelp2 = NetworkHelp2 + "__________________________________________________________________________________" & vbCrLf

        NetworkHelp2 = NetworkHelp2 + vbCrLf


        ' A single TextWindow is reused. It is created and given KeepFocus only when TEXTVISIBLE
        ' is false; otherwise the existing window just gets new text.
        If Not TEXTVISIBLE Then
            Text_Window = New TextWindow
            Text_Window.Show()
            TEXTVISIBLE = True
            Text_Window.KeepFocus = True
        End If
        Text_Window.LastWindow = Me
        ' The blocks are joined in this order: NetworkHelp, NetworkHelp0a, NetworkHelp0,
        ' NetworkHelp1, NetworkHelp1a, NetworkHelp2. This order differs from their numbering.
        Text_Window.Text1.Text = NetworkHelp & NetworkHelp0a & NetworkHelp0 & NetworkHelp1 & NetworkHelp1a & NetworkHelp2

        SUBMESSAGE = "ReadTags.MnuNetworkHelp_Click"
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' Sets the wait cursor and the "WAIT" label, then calls DoEvents so the window repaints before
    ''' the synchronisation runs on the same thread; MnuSynchronise puts the cursor and label back.
    ''' </summary>
    Private Sub MnuNetworkUpdate_Click(sender As Object, e As EventArgs) Handles MnuNetworkUpdate.Click
        Me.Cursor = Cursors.Wait
        Label3.Content = "   WAIT - - "
        RogaineID.DoEvents()
        MnuSynchronise()
    End Sub

#End Region

#Region "Just for Testing"

    ''' <summary>
    ''' Runs NetworkUpdateMe, restores the cursor and label, and reports completion. It then reloads
    ''' and reactivates this window and shows the display lines that were present when the update
    ''' finished.
    ''' </summary>
    Private Sub MnuSynchronise()
        If ERRORTRAP Then On Error Resume Next

        If Not MnuNetworkEnable.IsChecked Then MnuNetworkEnable_Click()
        NetworkUpdateMe()

        Me.Cursor = Cursors.Arrow
        Label3.Content = "    Insert Tag"

        ' Lines from index 1 of DISPLAYLINES are copied into DEBUGLINES, so they can be restored
        ' after Form_Load and Form_Activate have run.
        ReDim DEBUGLINES(0)
        Dim X As Integer, S As String
        For X = 1 To UBound(DISPLAYLINES)
            S = DISPLAYLINES(X)
            ReDim Preserve DEBUGLINES(UBound(DEBUGLINES) + 1)
            DEBUGLINES(UBound(DEBUGLINES)) = S
        Next

        MESSAGEACTIVE = True
        Reply = MsgBox("Synchronisation finished.", , "NETWORK SYNCH.")

        ' The load and activate steps of this window run again after the update, before the saved
        ' lines are shown.
        Form_Load()
        Form_Activate()
        ' DISPLAYLINES is rebuilt from the saved copy, keeping index 0 empty, and passed to
        ' SHOWDISPLAY.
        ReDim DISPLAYLINES(0)
        For X = 1 To UBound(DEBUGLINES)
            S = DEBUGLINES(X)
            ReDim Preserve DISPLAYLINES(UBound(DISPLAYLINES) + 1)
            DISPLAYLINES(UBound(DISPLAYLINES)) = S
        Next
        SHOWDISPLAY()

        SUBMESSAGE = "ReadTags.MnuSynchronise"
        If Err.Number <> 0 Then   'we've got an error trap
            ADDtoLOG()
        End If

    End Sub


#End Region
End Class
