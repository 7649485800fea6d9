' Menu handlers for the main window. They rewrite printer, results-printing and display option
' files under PARENTPATH with fixed values, change the window magnification, select a sound mode,
' show help, and choose or switch the working event folder. Folder changes go through the shared
' path globals (PARENTPATH, EXECURDIR, MYDOCSPATH) and then LoadWorkspace, and the resulting paths
' are written to WorkEnvironment.txt. WindowSizeChoose stores LastScreenMag before opening
' ScreenSize, so ReturnFromScreenSize can rescale by a ratio. MnuWorkspace_Click sets OrigPath and
' EventsFolder before opening EventFolder. ReturnFromEventFolder reads both and does nothing
' unless EventFormUsed is True.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shell
Imports System.Windows.Documents
Imports System.Windows.Documents.DocumentPaginator
Imports System.Windows.Input
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps.Serialization
Imports System.Windows.Xps.XpsDocumentWriter
Imports System.Printing
Imports vb = Microsoft.VisualBasic
Imports LIST = System.Collections.Generic.List(Of String)
Imports System
Partial Public Class RogaineID
    Inherits System.Windows.Window

    ''' <summary>
    ''' Shared, so other windows can read or set them without a reference to this window.
    ''' MnuWorkspace_Click fills EventsFolder and gives NewEventName a default before the
    ''' EventFolder form opens.
    ''' </summary>
    Public Shared NewTitle As String
    Public Shared MyPrinter As String
    Public Shared EventsFolder As String
    Public Shared NewEventName As String

    ''' <summary>
    ''' ReturnFromEventFolder exits at once while this is False, so the installation steps run only
    ''' when it has been set elsewhere.
    ''' </summary>
    Public Shared EventFormUsed As Boolean

    Private HelpWindow As HelpDialog
    Private HelpDialogTitle As String
    Private HelpMessage As String

    Public DefaultScreenMag As Double
    ''' <summary>
    ''' The SCREENMAG in force when the ScreenSize window was opened. Resizes divide by it, so the
    ''' window width scales by the ratio of the new factor to the old one.
    ''' </summary>
    Private LastScreenMag As Double
    Private RogaineEventsFolder As String
    Private FolderMessage As String
    ''' <summary>
    ''' Event folder recorded by ReturnFromEventFolder. The second branch of MnuWorkspacePoint_Click
    ''' returns to it.
    ''' </summary>
    Private RootEventPath As String
    ''' <summary>
    ''' PARENTPATH as it stood when MnuWorkspace_Click ran. ReturnFromEventFolder compares against
    ''' it to tell whether the event form changed the working folder.
    ''' </summary>
    Private Shared OrigPath As String

    Private Sub PrinterDefaults() Handles MnuPrintRestore.Click
        Dim PRINTFILE As String = PARENTPATH & "\TagReader_Options.txt"
        Dim HolderString As String
        Dim FileLines() As String
        Dim i As Integer
        Dim FILENUMBER As Integer
        ' TagReader_Options.txt is changed only if it already exists. Only its first line is
        ' replaced and the other lines are written back unchanged.
        If My.Computer.FileSystem.FileExists(PrintFILE) Then
            ' Index 0 is left empty, so the file's first line lands in FileLines(1) and the write
            ' loop starts at 1. An existing but empty file leaves only index 0, so the array is
            ' grown to hold FileLines(1) before the assignment below.
            ReDim FileLines(0)
            FileNumber = FreeFile()
            FileOpen(FileNumber, PrintFile, OpenMode.Input)
            While Not EOF(FileNumber)
                HolderString = LineInput(FileNumber)
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = HolderString
            End While
            FileClose(FileNumber)
            If UBound(FileLines) < 1 Then ReDim Preserve FileLines(1)
            ' Fixed first line: paper, orientation, lines per page, font and font size, each
            ' followed by a tab.
            FileLines(1) = "A4" + vbTab + "Portrait" + vbTab + "80" + vbTab + "Lucida Console" + vbTab + "11" + vbTab
            FileNumber = FreeFile()
            FileOpen(FileNumber, PrintFile, OpenMode.Output)
            ' Index 0 was never filled, so writing from 1 reproduces the file line for line with
            ' the new first line.
            For i = 1 To UBound(FileLines)
                HolderString = FileLines(i)
                PRINT(FileNumber, HolderString + vbCrLf)
            Next
            FileClose(FileNumber)
        End If

        ' Results_Printing_Options.txt is overwritten whether or not it exists. It gets ten fixed
        ' lines, including one line of tabs only.
        PrintFile = PARENTPATH & "\Results_Printing_Options.txt"
        FileNumber = FreeFile()
        FileOpen(FileNumber, PrintFile, OpenMode.Output)
        Print(FileNumber, "A4" + vbTab + "Portrait" + vbTab + "74" + vbTab + "Lucida Console" + vbTab + "8" + vbTab + "0" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "Landscape" + vbTab + "40" + vbTab + "Lucida Console" + vbTab + "10" + vbCrLf)
        Print(FileNumber, vbTab + vbTab + vbTab + vbTab + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "74" + vbTab + "Lucida Console" + vbTab + "8" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "64" + vbTab + "Lucida Console" + vbTab + "11" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "64" + vbTab + "Lucida Console" + vbTab + "10" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "90" + vbTab + "Lucida Console" + vbTab + "7" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "80" + vbTab + "Lucida Console" + vbTab + "11" + vbCrLf)
        Print(FileNumber, "A4" + vbTab + "80" + vbTab + "Lucida Console" + vbTab + "12" + vbCrLf)
        Print(FileNumber, "Landscape" + vbTab + "Portrait" + vbTab + "Portrait" + vbCrLf)
        FileClose(FileNumber)

        ' Optimal lines per page for WPF printing
        PrintFile = PARENTPATH & "\WPF_Print_Options.txt"
        FileNumber = FreeFile()
        FileOpen(FileNumber, PrintFile, OpenMode.Output)
        Print(FileNumber, "WPF_PLinesPerPage=" & vbTab & "80" + vbCrLf)
        Print(FileNumber, "WPF_RLinesPerPage=" & vbTab & "74" + vbCrLf)
        Print(FileNumber, "WPF_WLinesPerPage=" & vbTab & "64" + vbCrLf)
        Print(FileNumber, "WPF_CLinesPerPage=" & vbTab & "64" + vbCrLf)
        Print(FileNumber, "WPF_RPLinesPerPage=" & vbTab & "90" + vbCrLf)
        Print(FileNumber, "WPF_WPLinesPerPage=" & vbTab & "80" + vbCrLf)
        Print(FileNumber, "WPF_CPLinesPerPage=" & vbTab & "80" + vbCrLf)
        ' the following are to tweak the print to fit the page.
        Print(FileNumber, "WPFMargin=" & vbTab & "12" + vbCrLf)
        FileClose(FileNumber)

        PrintFILE = PARENTPATH & "\Reader_Settings.txt"
        ' An existing Reader_Settings.txt keeps its lines. Short files are padded to indexes 1 to
        ' 7, and the padding entries are written out as empty lines because Nothing concatenates
        ' as an empty string.
        If My.Computer.FileSystem.FileExists(PrintFile) Then
            ReDim FileLines(0)
            FileNumber = FreeFile()
            FileOpen(FileNumber, PrintFile, OpenMode.Input)
            While Not EOF(FileNumber)
                HolderString = LineInput(FileNumber)
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = HolderString
            End While
            FileClose(FileNumber)
            If UBound(FileLines) < 7 Then ReDim Preserve FileLines(7)
        Else
            ReDim FileLines(7)
            FileLines(1) = "SCORED FILE" + vbTab + "True" + vbTab + "1" + vbTab + "1" + vbTab + "KeepTags"
            FileLines(2) = "true" + vbTab + "false" + vbTab + "true" + vbTab + "true" + vbTab + "true" + vbTab + "false"
            FileLines(3) = "false" + vbTab + "true" + vbTab + "1"
            FileLines(4) = "Foxit PhantomPDF Printer"
            FileLines(5) = "False"
            FileLines(6) = ""
            FileLines(7) = "PrintThreadEnabled = True"
        End If
        ' get the existing default printer name for RogaineSCORE
        ' grab the System default printer, if we can.
        Dim PrntDlog As New Controls.PrintDialog()
        ChosenDefault = PrntDlog.PrintQueue.Name()
        DEFAULTPRINTER = ChosenDefault
        MyPrinter = ChosenDefault
        MyPaperSize = "A4"
        MyOrientation = "Portrait"
        LinesPerPage = "72"
        MyDefaultFont = "Lucida Console"
        LocalFontSize = "11"
        FileLines(4) = DEFAULTPRINTER
        FileLines(7) = "PrintThreadEnabled = True"
        FileNumber = FreeFile()
        FileOpen(FileNumber, PrintFILE, OpenMode.Output)
        For i = 1 To UBound(FileLines)
            HolderString = FileLines(i)
            PRINT(FileNumber, HolderString + vbCrLf)
        Next
        FileClose(FileNumber)
        ' FOR now, we are NOT providing a button to switch it back OFF.
        MnuThreadEnabled.Header = "ENABLED"
        MnuThreadEnabled.IsChecked = True
        SPEAK("DING")
    End Sub

    ''' <summary>
    ''' Deletes DisplayOptions.txt after clearing its attributes, since a read-only file cannot be
    ''' deleted. It then writes the fixed left, top, width and height lines afresh.
    ''' </summary>
    Private Sub ScoreWindowSize()
        Dim ChosenFolder As String
        ChosenFolder = PARENTPATH & "\DisplayOptions.txt"
        Dim BOGUS As Integer
        If My.Computer.FileSystem.FileExists(ChosenFolder) Then
            File.SetAttributes(ChosenFolder, FileAttributes.Normal)
            FileIO.FileSystem.DeleteFile(ChosenFolder)
        End If
        BOGUS = FreeFile()
        ' write the file afresh with the default display location.
        FileOpen(BOGUS, ChosenFolder, OpenMode.Output)
        Print(BOGUS, "MyLeft = 10" + vbCrLf)
        Print(BOGUS, "MyTop = 370" + vbCrLf)
        Print(BOGUS, "MyWidth = 550" + vbCrLf)
        Print(BOGUS, "MyHeight = 450" + vbCrLf)
        FileClose(BOGUS)
        SPEAK("DING")
    End Sub


    ''' <summary>
    ''' Resets printer files and the display position only. Cancel in the message box stops before
    ''' either is touched.
    ''' </summary>
    Private Sub RestoreAllDefaults() Handles MnuALLDEFAULTS.Click
        MESSAGEACTIVE = True
        reply = MsgBox("Note: This resets Printer Settings and Display location, but not event settings. " + vbCrLf + "To clear Event settings, you must click 'EVENT... New'", MsgBoxStyle.OkCancel, "Limited default settings.")
        If reply = vbCancel Then Exit Sub
        PrinterDefaults()
        ScoreWindowSize()
    End Sub

    Private Sub WindowSizeHelp() Handles MnuZOOMhelp.Click
        ' Clearing the reference makes LoadHelpWindow build a new HelpDialog instead of reusing
        ' the old one.
        If Not HelpWindow Is Nothing Then HelpWindow = Nothing

        MnuHelpSpecific_Click()
    End Sub

    ''' <summary>
    ''' Builds the help text line by line in HelpMessage and sets the title. LoadHelpWindow then
    ''' displays them.
    ''' </summary>
    Private Sub MnuHelpSpecific_Click()
        HelpMessage = " All Window sizes can be adjusted to suit your screen size, and your eyesight." + vbCrLf
        HelpMessage += " " + vbCrLf
        HelpMessage += " By default, all windows are magnified by a factor of 1, ie. Original size. " + vbCrLf
        HelpMessage += " " + vbCrLf
        HelpMessage += " You can customize this factor (called SCREENMAG) by clicking 'Choose a magnification factor'." + vbCrLf
        HelpMessage += " You choose a value, typically in the range 0.9 to 1.5, and this is saved in a file called 'Screen_Options.txt'." + vbCrLf
        HelpMessage += " (a recommendation is made, based on your screen resolution and the largest Window size of 1000)" + vbCrLf
        HelpMessage += " " + vbCrLf
        HelpMessage += " Each time you re-start RogaineSCORE, this file is read, and the saved SCREENMAG value is applied." + vbCrLf
        HelpMessage += " " + vbCrLf
        HelpMessage += " To revert to the default magnification of 1, remove this file by clicking 'Restore to normal.'" + vbCrLf
        HelpMessage += " Alternatively, choose a SCREENMAG factor of 1." + vbCrLf
        HelpMessage += " " + vbCrLf
        If HelpMessage Is Nothing Then HelpMessage = ""
        HelpDialogTitle = "WINDOW SIZES HELP."
        LoadHelpWindow()
    End Sub


    Private Sub LoadHelpWindow()
        If ERRORTRAP Then On Error Resume Next
        ' Before creating a new dialog, any open window named WPFHelpDialog is closed, so only one
        ' help window is left. Back and Next are hidden because the text is a single page.
        If HelpWindow Is Nothing Then
            For Each win In System.Windows.Application.Current.Windows
                If win.Name = "WPFHelpDialog" Then
                    win.Close()
                End If
            Next
            HelpWindow = New HelpDialog
            HelpWindow.MyCancelButton.Content = "CLOSE"
            HelpWindow.BackButton.Visibility = Visibility.Hidden
            HelpWindow.NextButton.Visibility = Visibility.Hidden
            HelpWindow.CallingForm = Me
        End If
        HelpWindow.NewTitle = HelpDialogTitle
        HelpWindow.Show()
        ' The text goes to the dialog through the shared CURRENT_LINE, so it must be set before
        ' LoadLinesDirect is called.
        CURRENT_LINE = HelpMessage
        HelpWindow.LoadLinesDirect()
        SUBMESSAGE = "RogaineID.LoadHelpWindow"
        ' Errors skipped under On Error Resume Next are logged here, with SUBMESSAGE naming this
        ' routine.
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub


    Private Sub WindowSizeDefault() Handles MnuZOOMnormal.Click
        ' there seem to be some ODD glitches in deleting files, or writing to them?
        Dim ChosenFolder As String
        ' Removing Screen_Options.txt means no saved factor remains, so the magnification goes
        ' back to 1.
        ChosenFolder = PARENTPATH & "\Screen_Options.txt"
        If My.Computer.FileSystem.FileExists(ChosenFolder) Then
            File.SetAttributes(ChosenFolder, FileAttributes.Normal)
            FileIO.FileSystem.DeleteFile(ChosenFolder)
        End If

        SCREENMAG = 1.0
        ' now resize existing Screen.
        Me.Width = Me.Width * SCREENMAG / LastScreenMag
        MnuZOOMnormal.IsEnabled = False
    End Sub


    Private Sub WindowSizeChoose() Handles MnuZOOMchoose.Click
        ' there seem to be some ODD glitches in deleting files, or writing to them?
        Dim ChosenFolder As String
        ' Saved before the ScreenSize window can change SCREENMAG, so ReturnFromScreenSize can
        ' compute the ratio.
        LastScreenMag = SCREENMAG
        Dim StatusLabel As String = "You have no saved SCREENMAG."
        ChosenFolder = PARENTPATH & "\Screen_Options.txt"
        If My.Computer.FileSystem.FileExists(ChosenFolder) Then
            StatusLabel = "Your SAVED SCREENMAG factor is " & SCREENMAG.ToString
        End If
        ' kill any Screen size window that is open.
        For Each win As Window In System.Windows.Application.Current.Windows
            If win.Name = "WPFScreenSize" Then
                win.Close()
            End If
        Next
        Dim MyScreenSize As New ScreenSize
        ' Shows the recommended factor (DefaultScreenMag), the saved-factor status, and the
        ' current factor prefilled for editing. The window is then widened by 10 percent.
        MyScreenSize.Label2.Content = "Your optimal SCREENMAG factor is " & DefaultScreenMag.ToString
        MyScreenSize.Label3.Content = StatusLabel
        MyScreenSize.Text1.Text = SCREENMAG.ToString
        MyScreenSize.Show()
        MyScreenSize.Width = MyScreenSize.Width * 1.1
    End Sub

    Public Sub ReturnFromScreenSize()
        ' Scales by new over old. For example, width 800 with LastScreenMag 1 and SCREENMAG 1.2
        ' gives 960. LastScreenMag is then updated so the next change is relative to this one.
        Me.Width = Me.Width * SCREENMAG / LastScreenMag
        LastScreenMag = SCREENMAG
        ' At a factor of 1 the restore-to-normal menu item is left as it is.
        If SCREENMAG = 1 Then Exit Sub
        ' otherwise if it has been altered, we can return to the original size.
        MnuZOOMnormal.IsEnabled = True
    End Sub

    ''' <summary>
    ''' The three sound handlers set SOUND_OPTIONS to 1, 2 or 3 and check only their own menu item,
    ''' so the three items behave as one choice.
    ''' </summary>
    Private Sub MnuSoundOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSoundOn.Click
        SOUND_OPTIONS = 1
        MnuSoundOn.IsChecked = True
        MnuSoundBeep.IsChecked = False
        MnuSoundOff.IsChecked = False
    End Sub

    Private Sub MnuSoundBeep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSoundBeep.Click
        SOUND_OPTIONS = 2
        MnuSoundOn.IsChecked = False
        MnuSoundBeep.IsChecked = True
        MnuSoundOff.IsChecked = False
    End Sub

    Private Sub MnuSoundOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSoundOff.Click
        SOUND_OPTIONS = 3
        MnuSoundOn.IsChecked = False
        MnuSoundBeep.IsChecked = False
        MnuSoundOff.IsChecked = True
    End Sub

    Private Sub MnuEventPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuEventPath.Click
        '   shows the current Event path for scoring.
        MESSAGEACTIVE = True
        ' Shows PARENTPATH, the folder the scoring works in.
        reply = MsgBox("Your event Folder is  " + vbCrLf + PARENTPATH + vbCrLf + "", MsgBoxStyle.OkOnly, "EVENT PATH.")
        Exit Sub
    End Sub


    Private Sub MnuWorkspace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuWorkSpace.Click
        Dim ExistingPath As String = EXECURDIR
        OrigPath = PARENTPATH
        Dim docpath As String = MYDOCSPATH
        Dim FirstPos As Integer
        Dim Configured As Boolean = False
        ' InStr is 1-based and 14 is the length of "\RogaineEVENTS", so Left keeps the path up to
        ' and including that folder. For example, "D:\Data\RogaineEVENTS\Ev1" gives a position of
        ' 8 and Left of 21 characters, which is "D:\Data\RogaineEVENTS".
        FirstPos = InStr(1, PARENTPATH, "\RogaineEVENTS", vbTextCompare)
        If FirstPos <> 0 Then
            EventsFolder = Strings.Left(PARENTPATH, FirstPos - 1 + 14)
            Configured = True
        Else
            ' If PARENTPATH does not contain the folder, MYDOCSPATH is searched the same way.
            FirstPos = InStr(1, MYDOCSPATH, "\RogaineEVENTS", vbTextCompare)
            If FirstPos <> 0 Then
                EventsFolder = Strings.Left(MYDOCSPATH, FirstPos - 1 + 14)
                Configured = True
            End If
        End If

        If Not Configured Then
            ' OK. The EventsFolder doesn't exist. Steer to the next level up. It should.
            FirstPos = InStrRev(PARENTPATH, "\", -1, CompareMethod.Binary)
            If FirstPos <> 0 Then
                EventsFolder = Strings.Left(PARENTPATH, FirstPos - 1)
            Else
                eventsFolder = MYDOCSPATH
            End If
        End If
        ' acts as a default name.
        If newEventName = "" Then newEventName = "Sample Event"


        ' this gets alternated from TRUE to FALSE, when the event options form gets set up.
        Dim EventObject As New EventFolder
        ' The form is shown without waiting. ReturnFromEventFolder is the public routine that
        ' handles its result.
        EventObject.Show()
    End Sub

    ' the End of the event options form. 

    Public Sub ReturnFromEventFolder()
        MAINMESSAGE = "ReturnFromEventFolder"
        SUBMESSAGE = ""
        If ERRORTRAP Then On Error Resume Next
        '    You pass through here when things fail...
        If Not EventFormUsed Then Exit Sub
        ' Records the chosen folder so the later message and RootEventPath refer to it.
        RogaineEventsFolder = EventsFolder
        ' sets the paths.
        CreateNavEnvironment()

        ' Nothing more is done unless CreateNavEnvironment changed PARENTPATH from the value saved
        ' when the event form was opened.
        If PARENTPATH <> OrigPath Then
            MESSAGEACTIVE = True
            reply = MsgBox("Your Scoring folder has been installed,  " & vbCrLf & "in " & RogaineEventsFolder & "\" & NewEventName & vbCrLf & " " & vbCrLf & " " & vbCrLf & " ", MsgBoxStyle.Exclamation, "INSTALLATION DONE.")
            Call LoadWorkspace()

            ' install instant operation for this folder  It is near identical to making a new one.
            If InStr(1, EXECURDIR, "C:\Program Files", vbTextCompare) Then
            Else
                MnuWorkspaceOld.IsEnabled = True
                MnuWorkspacePoint.Header = "Point to " & NewEventName
                RootEventPath = PARENTPATH
                MnuWorkspacePoint.IsEnabled = False
            End If
            '    And port this to any Reader that may EVER be able to use it.
            Dim MyFile As String
            Dim FILENUMBER As Integer
            FILENUMBER = FreeFile()
            ' The paths are always written to this fixed file here. The Point handler writes next
            ' to EXECURDIR instead, unless that is under Program Files.
            MyFile = "C:\ProgramData\DradeRelData\WorkEnvironment.txt"
            FileOpen(FILENUMBER, MyFile, OpenMode.Output)
            Print(FILENUMBER, "RogaineSCORE environment paths." + vbCrLf)
            Print(FILENUMBER, "PARENTPATH = " + PARENTPATH + vbCrLf)
            Print(FILENUMBER, "MYDOCSPATH = " + MYDOCSPATH + vbCrLf)
            FileClose(FILENUMBER)

        End If
        ' Errors skipped by On Error Resume Next above are logged here.
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub MnuWorkspacePoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuWorkspacePoint.Click
        Dim OldEXECURDIR As String = EXECURDIR
        Dim OLDPARENTPATH As String = PARENTPATH
        Dim OldMyDoc As String = MYDOCSPATH
        Dim Selection As String
        Dim FILENUMBER As Integer
        Dim i As Integer
        ' The header picks the mode. The generic text opens a folder browser, and any other header
        ' returns to RootEventPath.
        If MnuWorkspacePoint.Header = "Point to an existing Folder..." Then
            FolderMessage = "A Windows Explorer box will open." & vbCrLf & "Use this to select the Folder to run in," & vbCrLf & "and click OK."
            If ERRORTRAP Then On Error Resume Next

            Selection = PARENTPATH
            If Selection = "" Then Selection = MYDOCSPATH

            ' The text window is created once and reused while TEXTVISIBLE is True. It shows the
            ' instructions, and later the chosen folder.
            If Not TEXTVISIBLE Then
                TEXT_WINDOW = New TextWindow
                TEXT_WINDOW.LastWindow = Me
                TEXT_WINDOW.Show()
                TEXTVISIBLE = True
            Else
                Dim ShownText As String = TEXT_WINDOW.Text1.Text
            End If
            TEXT_WINDOW.Text1.Text = FolderMessage
            MESSAGEACTIVE = True
            reply = MsgBox(FolderMessage, MsgBoxStyle.Information, "CHOOSE WORKING FOLDER.")

            Dim openFolderDialog1 As New System.Windows.Forms.FolderBrowserDialog()
            openFolderDialog1.ShowNewFolderButton = True
            openFolderDialog1.SelectedPath = Selection
            openFolderDialog1.Description = "Choose the folder for your Rogaine event."

            ' The DialogResult is compared as text. Cancel puts the three path globals back to the
            ' values saved on entry.
            BYTE8 = openFolderDialog1.ShowDialog().ToString
            If UCase(BYTE8) = "CANCEL" Then
                i = Err.Number
                Selection = Err.Description
                Err.Clear()
                EXECURDIR = OldEXECURDIR
                PARENTPATH = OLDPARENTPATH
                MYDOCSPATH = OldMyDoc
            Else
                Selection = openFolderDialog1.SelectedPath.ToString
                If Selection <> "" Then
                    TEXT_WINDOW.Text1.Text = Selection
                End If
                ' The match can occur anywhere in the path. The prefix "C:\Program" covers both
                ' Program Files and ProgramData, and a match restores the saved paths and leaves
                ' without loading anything.
                If InStr(1, Selection, "C:\Program", vbTextCompare) Then
                    EXECURDIR = OldEXECURDIR
                    PARENTPATH = OLDPARENTPATH
                    MYDOCSPATH = OldMyDoc
                    MESSAGEACTIVE = True
                    reply = MsgBox("You can not store an Event in the Program Files or ProgramData folders. " + vbCrLf + "Choose another working folder. " + vbCrLf + " ", MsgBoxStyle.Exclamation, "UNABLE TO SET SCORING PATH.")
                    Exit Sub
                End If
                ' PARENTPATH must be set before LoadWorkspace, which works from the new folder.
                PARENTPATH = Selection
                Call LoadWorkspace()
                MESSAGEACTIVE = True
                reply = MsgBox("Rogaine scoring will be done within Folder " + vbCrLf + " " + PARENTPATH + vbCrLf + " ", MsgBoxStyle.Exclamation, "SCORING PATH SET.")
                FILENUMBER = FreeFile()
                Selection = EXECURDIR
                ' The environment file is written next to the program unless the program sits
                ' under Program Files. In that case it goes to the fixed ProgramData folder.
                If InStr(1, Selection, "C:\Program Files", vbTextCompare) Then
                    Selection = "C:\ProgramData\DradeRelData"
                End If
                Selection += "\WorkEnvironment.txt"
                FileOpen(FILENUMBER, Selection, OpenMode.Output)
                Print(FILENUMBER, "RogaineSCORE environment paths." + vbCrLf)
                Print(FILENUMBER, "PARENTPATH = " + PARENTPATH + vbCrLf)
                Print(FILENUMBER, "MYDOCSPATH = " + MYDOCSPATH + vbCrLf)
                FileClose(FILENUMBER)
            End If
        Else
            ' go back to the event folder that ReturnFromEventFolder made.
            MnuWorkspacePoint.IsEnabled = False
            MnuWorkspaceOld.IsEnabled = True
            CloseTheCallingform()
            PARENTPATH = RootEventPath
            Call LoadWorkspace()
        End If

    End Sub

    Private Sub MnuWorkspaceOld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuWorkspaceOld.Click
        ' A header of just "Point to " means no event name was set, so there is no event to point
        ' back to and the item stays disabled.
        If MnuWorkspacePoint.Header.ToString <> "Point to " Then
            MnuWorkspacePoint.IsEnabled = True
        End If
        MnuWorkspaceOld.IsEnabled = False
        CloseTheCallingform()
        ' Runs from the program's own folder by making EXECURDIR the working folder and reloading.
        PARENTPATH = EXECURDIR
        Call LoadWorkspace()
    End Sub

    Private Sub MnuErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuErrors.Click
        ' Note that you should report NO ERRORS if there are none.
        Me.Cursor = Cursors.Wait
        ' ErrorCallingForm is set before LookForErrors runs. The titles are set after that call,
        ' so they apply to DISPLAYOBJECT as it stands once the search has finished.
        ErrorCallingForm = Me
        LookForErrors()
        DISPLAYOBJECT.NewTitle = "ERRORS..."
        DISPLAYOBJECT.Title = "ERRORS..."

    End Sub

End Class
