' Provides the click handlers of the main window: two fixed help texts shown in a shared text
' window, an about box, revision and developer notes opened in a help window, buttons that open
' the setup, programming, tag and reading windows, and the finish button. Each opening handler
' follows the same order: LabelEnable, require NoEventFolder to equal Nothing, close the text
' window, set QuitButton to True, run CloseTheCallingform, and open the new window only if
' QuitButton is still True, recording Me in CALLINGFORM. CloseTheCallingform uses the shared
' CALLINGFORM, OpenForm and QuitButton values to close the previous window, and treats QuitButton
' being cleared during that close as an abort.
Imports System.IO
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class RogaineID
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds one long help text from eight sections and shows it in the shared text window,
    ''' creating that window only when TEXTVISIBLE says none is showing.
    ''' </summary>
    Private Sub MnuHelp_Click(sender As Object, e As EventArgs) Handles MnuOpenHelp.Click
        Dim P_Message0 = "    ******    HELP RESOURCES    ****** " & vbCrLf &
            " " & vbCrLf &
            "This is a broad, general introduction only. " & vbCrLf &
            " " & vbCrLf &
            "Most windows will have much more help available, " & vbCrLf &
            "usually related to the purpose of that window.  " & vbCrLf &
            " " & vbCrLf &
            "This window can be re-sized to increase the displayed information. " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf

        Dim P_Message2 = "    ******    SOFTWARE SETUP    ****** " & vbCrLf &
            "RogaineSCORE.exe should be copied into folder ""C:\Program Files\DradeRel Rogaine Scoring""" & vbCrLf &
            "This folder should contain another file 'EventEntries<date>.xls'.  " & vbCrLf &
            "Older versions also optionally used some .wav files but these are now built-in. " & vbCrLf &
            " " & vbCrLf &
            "The folder should also hold the PunchNums.txt, TagNums.txt, and TagTeams.txt files which are unique to your set of equipment. " & vbCrLf &
            " " & vbCrLf &
            "If you do not have equipment yet, you can still continue.  " & vbCrLf &
            "You will create these files when you erase Tags and set up Punches. " & vbCrLf &
            " " & vbCrLf &
            "Each event must be run from its own folder. Read further down for setting this up. " & vbCrLf &
            "The RogaineSCORE program may be run either from the C:\Program Files\DradeRel Rogaine Scoring folder, or from a copy of RogaineSCORE placed directly into your event folder. " & vbCrLf &
            " " & vbCrLf &
            "Running from the C:\Program Files\DradeRel Rogaine Scoring folder will allow you to set up an event folder, and copy important files to it. " & vbCrLf &
            " " & vbCrLf

        Dim P_Message5 = "    ******    FOLDER SETUP    ****** " & vbCrLf &
            "When the program was first run, you should have set up a RogaineEvents Folder within your ""Public Documents"" or user Folder. " & vbCrLf &
            "This is the recommended setup.  " & vbCrLf &
            " " & vbCrLf &
            "You can see your current workspace from the FOLDER...Show event Folder name from the Menu bar. " & vbCrLf &
            " " & vbCrLf &
            "If this has not happened, or you want to create a different work space,  " & vbCrLf &
            "you should start by creating a Folder for all events; for example, ""C:\Users\Public\Documents\RogaineEvents"". " & vbCrLf &
            "Then use the  FOLDER... Workspace... Create NEW event...  Menu.  " & vbCrLf &
            "A window will open. Type the name of your event into the white box, for example, ""TasChamps"". " & vbCrLf &
            " " & vbCrLf &
            "Then double-click the top, fawn box.  " & vbCrLf &
            "A standard File window will open, which you use to find your Public\Documents\RogaineEvents folder. " & vbCrLf &
            "Click SAVE and your workspace will be created. " & vbCrLf &
            " " & vbCrLf &
            "Future events should also created in this same parent folder, " & vbCrLf &
            "by entering the new event name in the white box and clicking OK. " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf

        Dim P_Message1 = "   - - - - - IMPORTANT - - - - - - " & vbCrLf &
            "A properly created event workspace will contain a spreadsheet, " & vbCrLf &
            "EventEntries.xls, possibly re-named to your event. " & vbCrLf &
            "There will be a TeamData sub- folder. " & vbCrLf &
            "EventEntries.xls (probably already re-named to your event) is an advanced spreadsheet and is recommended, as it automatically generates Tagnums.txt and performs error-checking. " & vbCrLf &
            "You should use this spreadsheet file as your event spreadsheet, appropriately re-named if needed. " & vbCrLf &
            " " & vbCrLf &
            "RogaineSCORE will automatically start in the last Event used, " & vbCrLf &
            "so if you want to point to a previous event, " & vbCrLf &
            "use the ""FOLDER... Workspace... Point to an existing Folder"" Menu. " & vbCrLf &
            " " & vbCrLf &
            "If your usual Tagnums.txt and Punchnums.txt files exist in the folder " & vbCrLf &
            "C:\Program Files\Evvitec Rogaine Scoring, they will also be copied to your new event folder. " & vbCrLf &
            " " & vbCrLf &
            "__________________________________________________________________________________ " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf

        Dim P_Message3 = "     ******    COMPORT SETUP    ****** " & vbCrLf &
            "When RogaineSCORE is started, it searches all available COM PORTS for a Reader. " & vbCrLf &
            "If there are no available ports, a yellow box shows 'Connect to Reader'. " & vbCrLf &
            "Plugging in a reader creates an available COM port. Click 'Connect to Reader' to start a search. " & vbCrLf &
            " " & vbCrLf &
            "If ports are available, a search is made from COMPORT 1 to MaxPortNumber (which is 12 by default).  " & vbCrLf &
            "MaxPortNumber can be changed from the OPTIONS...COMMS port defaults menu. " & vbCrLf &
            " " & vbCrLf &
            "Before a search is started, if ports exist, a yellow box gives you 4 seconds warning. " & vbCrLf &
            "CLick 'CANCEL SEARCH' if you do not have a reader connected. " & vbCrLf &
            "The reason for the warning is that you probably have some Wifi ports on your computer, and each of these takes 5 seconds or more to time out, causing a long startup delay. " & vbCrLf &
            " " & vbCrLf &
            "Once a reader is detected, its COM PORT number is saved as a default when you exit, which speeds up connection next time you start. " & vbCrLf &
            " " & vbCrLf &
            "__________________________________________________________________________________" & vbCrLf

        Dim P_Message4 = "     ******    CREATING AN EVENT    ****** " & vbCrLf &
            "Additional help is available from each window as you proceed. " & vbCrLf &
            "Make a copy of the spreadsheet EventEntries.xls and use this as a template for your event. " & vbCrLf &
            " " & vbCrLf &
            "Use the EVENT SETUP Window to set the event date, course Start and Finish times, age/gender classes, Punch status etc. " & vbCrLf &
            " " & vbCrLf &
            "This takes some time, but you can return later to add/modify your event. " & vbCrLf &
            "Setting the event date (the Event Reference Time) is the most critical starting point. " & vbCrLf &
            " " & vbCrLf &
            "Use the EVENT... Menu to SAVE AS your setup, giving a name to your event. " & vbCrLf &
            " " & vbCrLf &
            "All your event editing is kept in the DradeRel_Scoring folder, but changes over-write earlier work.  " & vbCrLf &
            "As you add more event setup detail, and later assign Tags to Teams from the spreadsheet, you should periodically return to the EVENT... Menu and SAVE. This archives your files with a version number automatically added. The spreadsheet is NOT saved by this process. " & vbCrLf &
            "You can re-load earlier setups at any time from the EVENT...LOAD Menu. " & vbCrLf &
            " " & vbCrLf &
            "The PROGRAM PUNCHES window is used to prepare the Punches for placement on the course. " & vbCrLf &
            "It erases previous events and sets the internal clock. " & vbCrLf &
            " " & vbCrLf &
            "ERASE TAGS is used to clear old events from the Tags. You should do this before issuing them. " & vbCrLf &
            " " & vbCrLf &
            "The TAGS to TEAMS window is another way of assigning Tags to people, but is not as convenient as using the spreadsheet. " & vbCrLf &
            "However it does allow you to view the teams and people assigned to Tags. " & vbCrLf &
            "It is also a very powerful way of assigning Tags to people, by placing each Tag in the Reader. " & vbCrLf &
            "This avoids the need to physically sort your Tags before issuing, and is very convenient if you have a mix of Tags from other sets. " & vbCrLf &
            " " & vbCrLf &
            "More help is available from the TAGS to TEAMS Window." & vbCrLf &
            " " & vbCrLf &
            "__________________________________________________________________________________" & vbCrLf

        Dim P_Message6 = " " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf &
            "   ******    SCORING    ****** " & vbCrLf &
            "The READ TAGS window is the main scoring window used on Event Day. " & vbCrLf &
            "It scores each Tag as it is read, and compiles team, course, and event results. " & vbCrLf &
            "There is provision for altering scores to allow for missed Punches and other errors. " & vbCrLf &
            " " & vbCrLf &
            "By default, a ""SIMPLE Reader Window"" opens on Event day, " & vbCrLf &
            "providing a simplified user interface. This Window is optional and can be closed if you wish. " & vbCrLf &
            "While users of earlier versions may prefer to close, newer users may like the simpler approach. " & vbCrLf &
            "__________________________________________________________________________________ " & vbCrLf &
            " " & vbCrLf &
            "The  READ PUNCHES Window is not needed for an event, " & vbCrLf &
            "but is useful after Briefing to read the BRIEF punches. " & vbCrLf &
            "When they are all read, a list of teams who haven't BRIEFed is shown. " & vbCrLf &
            " " & vbCrLf &
            "However, the READ PUNCHES Window can be used to see which Teams have visited each Punch, even before any Punches have been retrieved, based on Tag records. " & vbCrLf &
            " " & vbCrLf &
            "You may read Punches after they have been collected " & vbCrLf &
            "to store the records in each Punch for archive purposes. " & vbCrLf &
            "Most users ignore this step.  " & vbCrLf &
            " " & vbCrLf

        Dim P_Message7 = "  " & vbCrLf &
            "__________________________________________________________________________________ " & vbCrLf &
            " " & vbCrLf &
            "  IF ALL ELSE FAILS, READ THE MANUAL. " & vbCrLf &
            " " & vbCrLf &
            "IF THE READER IS NOT RECOGNISED ON YOUR COMPUTER, even though a USB driver was found, You may need to install a driver manually. " & vbCrLf &
            "Use the link below for information -   " & vbCrLf &
            "http://www.silabs.com/products/mcu/Pages/USBtoUARTBridgeVCPDrivers.aspx " & vbCrLf &
            " " & vbCrLf &
            "To download the driver directly,  " & vbCrLf &
            "http://www.silabs.com/Support%20Documents/Software/CP210x_VCP_Windows.zip " & vbCrLf &
            "Unzip and install the driver. " & vbCrLf &
            " " & vbCrLf &
            "_________________________________________________________________________________________________ " & vbCrLf &
            " " & vbCrLf

        ' Sections are joined in the order 0, 2, 5, 1, 3, 4, 6, 7, not in numeric order, so the
        ' text reads introduction, software setup, folder setup, workspace notes, port setup,
        ' event creation, scoring and driver notes; a new section must be placed in this join
        ' where it should appear.
        Dim P_Message9 As String = P_Message0 & P_Message2 & P_Message5 & P_Message1 _
            & P_Message3 & P_Message4 & P_Message6 & P_Message7

        ' Error handling is reset first so a trap left on elsewhere does not silently swallow
        ' failures here; errors are skipped only when ERRORTRAP is True, which is the same
        ' variable the kill button sets as ErrorTrap, since names are not case-sensitive.
        On Error GoTo 0   'might get re-set
        If ERRORTRAP = True Then On Error Resume Next               'see Code.Kill task, used with FAKEERROR for testing

        ' When TEXTVISIBLE is already True no window is created, and the text assignment below
        ' goes to whatever window TEXT_WINDOW still refers to, replacing its previous text.
        If TEXTVISIBLE = False Then
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.LastWindow = Me
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
            ' KeepFocus is set only by this handler; the error help handler creates its text
            ' window without it.
            TEXT_WINDOW.KeepFocus = True           '18.02.08
        End If

        TEXT_WINDOW.Text1.Text = P_Message9

    End Sub

    ''' <summary>
    ''' Opens the punch reading window. When NoEventFolder is not Nothing the click does nothing
    ''' beyond LabelEnable; the same gate guards every window-opening button in this file.
    ''' </summary>
    Private Sub Command3_Click(sender As Object, e As EventArgs) Handles Command3.Click            'READ PUNCHES Menu
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            ' QuitButton is primed to True so CloseTheCallingform can signal an abort by clearing
            ' it; if the previous window refuses to close, the new window is not opened.
            QuitButton = True
            CloseTheCallingform()
            If QuitButton = True Then
                ' Cleared before opening so a leftover True does not carry into the next close
                ' sequence.
                QuitButton = Nothing
                ' Recording Me means the next button press sees the main window as caller, so
                ' CloseTheCallingform skips its CloseForm branch and relies on OpenForm to find
                ' the open child window.
                CALLINGFORM = Me
                Dim WIN6 As New ReadPunches
                WIN6.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same gate and close sequence as the punch reading button, opening the event setup window
    ''' instead.
    ''' </summary>
    Private Sub Command10_Click(sender As Object, e As EventArgs) Handles Command10.Click          'Event Setup
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            QuitButton = True
            CloseTheCallingform()
            If QuitButton = True Then
                QuitButton = Nothing
                CALLINGFORM = Me
                Dim WIN6 As New EventSetup
                WIN6.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same gate and close sequence, opening the punch setup window.
    ''' </summary>
    Private Sub Command4_Click(sender As Object, e As EventArgs) Handles Command4.Click  'PunchSetup Menu
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            QuitButton = True
            CloseTheCallingform()
            If QuitButton = True Then
                QuitButton = Nothing
                CALLINGFORM = Me
                Dim WIN6 As New SetupPunches
                WIN6.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same gate and close sequence, opening the tag erasing window.
    ''' </summary>
    Private Sub Command2_Click(sender As Object, e As EventArgs) Handles Command2.Click             'ERASE TAGS
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            QuitButton = True
            CloseTheCallingform()
            If QuitButton = True Then
                QuitButton = Nothing
                CALLINGFORM = Me
                Dim WIN6 As New InitialiseTags
                WIN6.Show()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows the tag to team numbers by calling ShowTEAMTAGNumbers rather than creating a new
    ''' window object, unlike the other buttons.
    ''' </summary>
    Private Sub Command8_Click(sender As Object, e As EventArgs) Handles Command8.Click               'TAGS TO TEAMS
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            QuitButton = True
            ' When TeamTagNumbersLoaded is True the empty branch skips the close step entirely,
            ' QuitButton stays True, and the list is shown without touching the current window.
            If TeamTagNumbersLoaded = True Then      'just show the list
            Else
                CloseTheCallingform()               'otherwise see if this form is OK to close 
            End If
            If QuitButton = True Then                                   'can proceed
                QuitButton = Nothing
                CALLINGFORM = Me
                ShowTEAMTAGNumbers()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same gate and close sequence, opening the tag reading window.
    ''' </summary>
    Private Sub Command1_Click(sender As Object, e As EventArgs) Handles Command1.Click            'READ TAGS Menu
        LabelEnable()
        If NoEventFolder = Nothing Then
            If TEXTVISIBLE Then TEXT_WINDOW.Close()
            QuitButton = True
            CloseTheCallingform()
            If QuitButton = True Then
                QuitButton = Nothing
                CALLINGFORM = Me
                Dim WIN6 As New ReadTags
                WIN6.Show()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finishes the session: sends one line to the reader if its port is open, closes the current
    ''' working window, and then closes this main window unless that close was aborted.
    ''' </summary>
    Private Sub Command5_Click(sender As Object, e As EventArgs) Handles Command5.Click                'FINISH
        ' MyPort is Nothing when the port search was abandoned, so the IsOpen test must stay
        ' nested inside this check.
        If MyPort IsNot Nothing Then   'can be null if aborted
            If MyPort.IsOpen = True Then          'turn the reader off if it is still connected
                ' OpenForm picks the line: the punch setup, punch reading and event setup windows
                ' give "B100", the tag erasing, tag-to-team and tag reading windows give "T100",
                ' and any other value sends nothing. Each SendLineLF call is preceded by its own
                ' OUTPUT_LINE assignment.
                If OpenForm = "WPFSetupPunches" Or OpenForm = "WPFReadPunches" Or OpenForm = "WPFEventSetup" Then
                    OUTPUT_LINE = "B100"
                    SendLineLF()
                End If
                If OpenForm = "WPFInitialiseTags" Or OpenForm = "WPFTeamTagNumbers" Or OpenForm = "WPFReadTags" Then
                    OUTPUT_LINE = "T100"
                    SendLineLF()
                End If
            End If
        End If
        QuitButton = True
        ' When CALLINGFORM is already Me there is nothing else to close, so QuitButton stays True
        ' and the main window closes directly.
        If Not CALLINGFORM.Equals(Me) Then      'if they are already the same, look no further
            CloseTheCallingform()                       'close any form that might be active
        End If
        ' If the working window aborted its close, the main window stays open as well.
        If QuitButton = True Then
            QuitButton = Nothing
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Sets the error trap flag that both help handlers read, after which they run with On Error
    ''' Resume Next; the button is hidden so it cannot be pressed again.
    ''' </summary>
    Private Sub ErrortrapKill() Handles Command9.Click           '03/10/11 changed to KILL
        'A kill button, test all errors - also invoked with break point/"F1"  KILL task
        ErrorTrap = True
        Me.Command9.Visibility = Windows.Visibility.Hidden         'in case it has previously been shown
    End Sub
    ''' <summary>
    ''' MsgBox style 64 is the information icon with a single OK button; the result is stored in
    ''' reply.
    ''' </summary>
    Private Sub MnuAbout_Click(sender As Object, e As EventArgs) Handles MnuAbout.Click
        reply = MsgBox(THISVERSION, 64, "This WPF release of RogaineSCORE")
    End Sub


    ''' <summary>
    ''' Closes the window recorded in CALLINGFORM and any window whose name equals OpenForm, leaving
    ''' QuitButton False if a close was aborted. Callers set QuitButton to True before calling and
    ''' test it afterwards.
    ''' </summary>
    Private Sub CloseTheCallingform() 'Wednesday, 24 April, 2013
        'close any open displays
        Dim CALLER As Window = CALLINGFORM
        ' The caller's name is read once; it decides both whether any window is collected and
        ' which collected window receives CloseForm.
        Dim CALLERNAME As String = CALLER.Name.ToString        'only find the name of the form from which we are calling
        ' OpenForm is copied on entry, so later tests use its value from before any window was
        ' closed.
        Dim CALLERTYPE As String = OpenForm                     '22.5.16 remember the original caller
        Dim FormNAME As String
        WINDOWMESSAGE = "RogaineID "
        MAINMESSAGE = "CloseTheCallingform"
        ' Errors from closing windows or from windows lacking an expected member are skipped; the
        ' Err.Clear calls below stop one failure from leaving Err set for later tests.
        On Error Resume Next
        ' Slot 0 is never filled and collected windows start at index 1, so when nothing is
        ' collected UBound is 0 and the closing loop does not run.
        Dim OPENWINDOW(0)
        For Each win As Object In Application.Current.Windows
            FormNAME = win.name.ToString
            ' Len of a non-empty name is non-zero and counts as True, so unnamed windows are
            ' skipped.
            If Len(FormNAME) Then
                ' The test is on the caller's name, not on win, so either every named window is
                ' collected or none: if CALLINGFORM's name does not begin with "WPF", nothing is
                ' closed and QuitButton is returned as the caller set it.
                If Strings.Left(CALLERNAME, 3) = "WPF" Then             '17.12.16 changed from previous fudge to first 3 characters - hopefully covers all opening names. No point unless it is a WPFform
                    ReDim Preserve OPENWINDOW(UBound(OPENWINDOW) + 1)
                    OPENWINDOW(UBound(OPENWINDOW)) = win

                    BYTE8 = win.ToString
                End If
            End If
        Next
        ' Example: caller and OpenForm both "WPFReadTags", windows listed as "WPFRogaineID" then
        ' "WPFReadTags". Index 1 matches neither name, so nothing happens; index 2 matches
        ' CALLERNAME, CloseForm runs, and the window is closed only if QuitButton is still True.
        For X = 1 To UBound(OPENWINDOW)
            BYTE8 = OPENWINDOW(X).Name.ToString         'Saturday, 27 April, 2013
            ' Once a window has cleared QuitButton, the loop stops so that the abort is kept.
            ' Otherwise it is reset to True for the next window.
            If X > 1 And QuitButton = False Then Exit For
            ' The reset means an abort from one window is seen by the exit test only on the next
            ' pass; an abort on the last window stays False in QuitButton for the caller.
            QuitButton = True
            ' Skipped when the main window itself is the caller, so CloseForm is never called on
            ' Me.
            If Not CALLINGFORM.Equals(Me) Then      'if they are already the same, look no further
                If BYTE8 = CALLERNAME Then
                    ' CloseForm runs before Close so the caller's own close routine can clear
                    ' QuitButton to refuse; Close is then called only if it did not.
                    CALLINGFORM.CloseForm()                                     'this is needed for WPF, somehow
                    If Err.Number Then Err.Clear()

                    If QuitButton = True Then       'might have been reset, if he aborts
                        OPENWINDOW(X).Close()
                    End If
                    If Err.Number Then Err.Clear()
                End If
            End If
            ' This second test in the same pass catches a child window named by OpenForm even when
            ' it is not CALLINGFORM; it is skipped when OpenForm names this main window.
            If Not CALLERTYPE.Equals(Me.Name) Then
                BYTE8 = OPENWINDOW(X).Name.ToString
                ' The display window and the main window are never closed by this step, even if
                ' OpenForm names them.
                If BYTE8 <> "WPFDisplay" And BYTE8 <> "WPFRogaineID" Then
                    If BYTE8 = CALLERTYPE Then          '22.5.16 added to pick up missed childforms
                        If Err.Number Then Err.Clear()

                        If QuitButton = True Then       'might have been reset, if he aborts
                            OPENWINDOW(X).Close()
                        End If
                        If Err.Number Then Err.Clear()
                    End If
                End If

            End If
        Next X

    End Sub

    ''' <summary>
    ''' Shows a fixed description of the error checks in the shared text window, under the same
    ''' error trap rules as the general help.
    ''' </summary>
    Private Sub MnuErrorHelp_Click(sender As Object, e As EventArgs) Handles MnuErrorHelp.Click
        ' Static keeps the variable between clicks, but the whole text is rebuilt on every click.
        Static P_Message As String
        P_Message = "    ******    CHECKING FOR ERRORS>    ****** " & vbCrLf &
            "Checking for errors examines your event setup files and your Tagnums.txt file. " & vbCrLf &
            "It looks for errors such as Course start times being later than Finish times etc,   " & vbCrLf &
            "and the existence of Start and Finish punches. " & vbCrLf &
            " " & vbCrLf &
            "It warns if the Tagnums file contains courses or categories which do not match the course setups. " & vbCrLf &
            " " & vbCrLf &
            "It does various other error checks also. Most of these errors happen because the Tagnums file has been hand-edited.  " & vbCrLf &
            "This should be avoided, because Tabs and Spaces can look the same but they aren't. " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf &
            "These checks do not provide any correction options. If you used the spreadsheet 'EventEntries.xls' or a re-named version, " & vbCrLf &
            "then you should use the error-checking routine provided in that. It is far more powerful than this one. " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf &
            " " & vbCrLf

        On Error GoTo 0   'might get re-set
        If ERRORTRAP = True Then On Error Resume Next               'see Kill task, used with FAKEERROR for testing

        If TEXTVISIBLE = False Then                                   'same as CUMSCORE
            ' Any window still named "WPFTextWindow" is closed before a new one is made, so only
            ' one text window exists afterwards; KeepFocus is not set here.
            For Each W In Application.Current.Windows             'check if it is already open, and close if found
                If W.Name = "WPFTextWindow" Then W.Close()
            Next
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.LastWindow = Me
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
        End If

        ' Reached in both branches, so an already visible text window simply has its text
        ' replaced.
        TEXT_WINDOW.Text1.Text = P_Message

    End Sub

    ''' <summary>
    ''' BYTE0 carries the topic name into OpenHelp, so it must be assigned before the call.
    ''' </summary>
    Private Sub MnuRevisionHistory_Click(sender As Object, e As EventArgs) Handles MnuRevisionHistory.Click
        BYTE0 = "RogaineRevisions"
        OpenHelp()
    End Sub
    ''' <summary>
    ''' Same pattern as the revision history menu, passing the other topic name through BYTE0.
    ''' </summary>
    Private Sub MnuDevNotes_Click(sender As Object, e As EventArgs) Handles MnuDevNotes.Click
        BYTE0 = "DevHistory"
        OpenHelp()
    End Sub
    ''' <summary>
    ''' Closes every open window named "WPFHelpMaster" and opens a fresh HelpMaster for the topic in
    ''' BYTE0 with Me as its calling form, so at most one help window remains open after each call.
    ''' </summary>
    Private Sub OpenHelp()
        For Each G As Window In Application.Current.Windows
            If G.Name = "WPFHelpMaster" Then G.Close()
        Next
        Dim Byte1 As HelpMaster = New HelpMaster
        Byte1.HelpCallingForm = Me
        Byte1.HelpCallingName = BYTE0
        Byte1.Show()
    End Sub

End Class
