Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class RogaineID
    Inherits System.Windows.Window

    'Form number 1 

    Public Shared RogaineID_Cursor As Windows.Input.Cursor
    Public Shared MyPort As IO.Ports.SerialPort
    Public Shared PortName As String
    Public Shared Timer1Sequence As Integer
    Public Shared PortTest As Integer
    Public Shared MaxPortNumber As Integer
    Public Shared AvailablePortCount As Integer
    Public Shared OpenForm As String
    Public Shared QuitButton As Boolean
    Public Shared TuTorial As Boolean
    Public Shared ChangingComPort As Boolean

    Public Shared TeamTagNumbersLoaded As Boolean
    Public Shared SomeLines() As String
    Public SaveWindow
    Private SavedLabel1Text As String
    Private SavedLabel1Background As System.Windows.Media.Brush
    Private SavedLabel1Visibility As System.Windows.Visibility
    Private AvailablePorts() As String
    Private PortIndex As Integer
    Private PortSequence As Integer
    Private baudHold As Integer
    Private bitsHold As Integer
    Private bufferHold As Integer
    Private threshHold As Integer
    Private parityHold As IO.Ports.Parity
    Private handHold As IO.Ports.Handshake
    Private stopHold As IO.Ports.StopBits
    Private Command4Used As Boolean
    Private QuitNow As Boolean
    Private HideBasic As Boolean
    Private NoEventFolder As Boolean
    Private FirstLoad As Boolean
    Private EventDay As Boolean
    Private ManualComSearch As Boolean
    Private StartupPort As String
    Private Courses() As String
    Private RogaineDocsPath As String
    Private Shared filePath As String
    Private Shared ErrorLogFile() As String
    Private WithEvents Timer1 As System.Windows.Threading.DispatcherTimer
    Public Shared UIIndex As Integer
    Private MyRatio As Double

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Start-up. Sets the globals the other windows expect from the main window, finds the event
    ''' folder (the last one used, or the first-run Sample Event), loads its workspace and screen
    ''' size, opens the serial port with the saved COM options and starts the reader search when
    ''' the computer has ports.
    ''' </summary>
    Private Sub Form_Load() Handles Me.Loaded
        ROGAINE_ID = Me
        ROGAINEIDOBJECT = Me
        OpenForm = Me.Name
        CALLINGFORMCLEAR()
        ' ERRLOG entries start at 1, so an upper bound of 0 means nothing was logged.
        ReDim ERRLOG(0)
        ' Error trapping is assumed, as LoadWorkspace does, so the Err checks in EnvironmentSetup work.
        ERRORTRAP = True
        LoadVersion()
        EXECURDIR = My.Application.Info.DirectoryPath
        MYDOCSPATH = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        ' The last event folder is kept in WorkEnvironment.txt by the FOLDER... Workspace menus: in
        ' the program folder, or in C:\ProgramData\DradeRelData for a Program Files install.
        Dim EnvFile As String = EXECURDIR & "\WorkEnvironment.txt"
        If InStr(1, EXECURDIR, "C:\Program Files", vbTextCompare) Then EnvFile = "C:\ProgramData\DradeRelData\WorkEnvironment.txt"
        If My.Computer.FileSystem.FileExists(EnvFile) Then
            For Each EnvLine As String In IO.File.ReadAllLines(EnvFile)
                If Strings.Left(EnvLine, 13) = "PARENTPATH = " Then PARENTPATH = Mid(EnvLine, 14)
            Next
        End If
        EnvironmentSetup()
        If QuitNow Then
            Close()
            Exit Sub
        End If
        LoadWorkspace()
        ' Reader_Settings.txt line 7 holds the print thread setting (OPTIONS... Print thread...); without it the thread is on.
        PrintThreadEnabled = True
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Reader_Settings.txt") Then
            Dim ReaderSettings() As String = IO.File.ReadAllLines(PARENTPATH & "\Reader_Settings.txt")
            If UBound(ReaderSettings) >= 6 Then PrintThreadEnabled = (ReaderSettings(6) <> "PrintThreadEnabled = False")
        End If
        MnuThreadEnabled.IsChecked = PrintThreadEnabled
        MnuThreadEnabled.Header = If(PrintThreadEnabled, "ENABLED", "ENABLE")

        ' Screen_Options.txt holds "ScreenMag=<factor>". Without it the factor is 1.
        SCREENMAG = 1
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Screen_Options.txt") Then SCREENMAG = Val(Mid(IO.File.ReadAllLines(PARENTPATH & "\Screen_Options.txt")(0), 11))
        LastScreenMag = SCREENMAG
        If SCREENMAG <> 1 Then MnuZOOMnormal.IsEnabled = True
        ' The recommended factor fits the largest window, 1000 wide, to the screen.
        DefaultScreenMag = Math.Round(My.Computer.Screen.WorkingArea.Width / 1000, 1)
        TitleHeight = 30
        MyRatio = (Height - TitleHeight) / Width
        FormJustLoaded = True
        Width *= SCREENMAG

        MyPort = New IO.Ports.SerialPort
        AddHandler MyPort.DataReceived, AddressOf DataReceivedHandler
        MaxPortNumber = 12
        ComportOptionLoad()
        Text4.Text = PORT
        Text3.Text = MaxPortNumber
        Timer1 = New DispatcherTimer
        ' Timer1_Tick tries the saved port first, then counts down 4 seconds and tries each port
        ' in the list. With no ports, Label1 waits for a click.
        LoadPortsList()
        PortIndex = 1
        Timer1.Interval = TimeSpan.FromMilliseconds(2000)
        If UBound(AvailablePorts) >= 0 Then Timer1.Start()
        ReportErors()
    End Sub

    Public Sub UIChange(ByVal inDex As Integer)
        'UIIndex passes forms on the ID page to take up various configurations
        If ERRORTRAP Then On Error Resume Next
        ' SUBMESSAGE names the step in progress for the error log. With ERRORTRAP on, errors are
        ' skipped and a single ADDtoLOG call at the end records the last one.
        SUBMESSAGE = " UIChange " & inDex.ToString + ","
        UIIndex = inDex
        Select Case inDex
            Case Is = 1
                'ID
                Command7.Content = "Reset TUTORIAL"
                Command7.Background = New SolidColorBrush(Color.FromRgb(128, 255, 128))
                If TuTorial Then
                    Command7.Visibility = Visibility.Visible
                Else
                    Command7.Visibility = Visibility.Hidden
                End If
                MnuSAVE.IsEnabled = True
            Case Is = 2
                'SETUP
                MnuSAVE.IsEnabled = True
                ' Restores the Label1 state that MenuClicked saved before the calling form was
                ' closed.
                Label1.Text = SavedLabel1Text
                Label1.Background = SavedLabel1Background
                Label1.Visibility = SavedLabel1Visibility
                Cursor = Windows.Input.Cursors.Arrow
            Case Is = 3
                'ENTRY
                SUBMESSAGE = "SaveEventName"
                ' Overwrites ThisName.txt with the current event name. An empty name writes an
                ' empty line, and the title falls back to the default.
                Dim WK As Integer = FreeFile()
                FileOpen(WK, PARENTPATH & "\ThisName.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
                WRITE_LINE = EVENTNAME
                Print(WK, WRITE_LINE & vbCrLf)
                FileClose(WK)
                If EVENTNAME = "" Then
                    Title = "NavLight System Manager"
                Else
                    Title = EVENTNAME
                End If
                ' Cleared so that Form_Activate does not replace the title that was just set.
                NewTitle = ""
            Case Is = 4
                'SCORING
                MnuSAVE.IsEnabled = True
        End Select
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Public Sub ClearAll()
        If TuTorial Then
            Command7.Visibility = Visibility.Visible
        End If
        Me.Cursor = Windows.Input.Cursors.Wait
        Label1.Text = "PLEASE WAIT---"
        ' HexToColor must run before the next line, because the brush is built from COLORA,
        ' COLORR, COLORG and COLORB.
        HexToColor("&HFFFF0000")
        Label1.Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB))
        Label1.Visibility = Visibility.Visible
        DoEvents()
    End Sub
    Private Sub RogaineID_Closing()
        'Me=RogaineID
        Dim FormToClose As String
        FormToClose = CALLINGFORM.Name.ToString
        WINDOWMESSAGE = "RogaineID. "
        ' Before the port closes, a line is sent to the reader if one of these forms is open.
        ' Which line depends on the form group. OUTPUT_LINE must be set before each SendLineLF
        ' call.
        If MyPort IsNot Nothing Then
            If MyPort.IsOpen Then
                If OpenForm.ToString = "WPFSetupPunches" Or OpenForm.ToString = "WPFReadPunches" Or OpenForm.ToString = "WPFEventSetup" Then
                    OUTPUT_LINE = "B100"
                    Call SendLineLF()
                End If
                If OpenForm.ToString = "WPFInitialiseTags" Or OpenForm.ToString = "WPFTeamTagNumbers" Or OpenForm.ToString = "WPFReadTags" Then
                    OUTPUT_LINE = "T100"
                    Call SendLineLF()
                End If
                MyPort.Close()
            End If
        End If
        Dim AllForms(0) As Object
        ' The test on FormToClose is the same for every window. Either every window with a
        ' non-empty Name closes, or none do.
        For Each Form As Window In Application.Current.Windows
            If Len(Form.Name.ToString) <> 0 And Strings.Left(FormToClose, 3) = "WPF" Then Form.Close()
        Next
    End Sub
    Private Sub ReportErors()
        Dim AI As Integer, FILEOUT As Integer, NewLine As String

        ' ERRLOG entries start at index 1, so an upper bound of 0 means nothing was logged and no
        ' file is written.
        If UBound(ERRLOG) = 0 Then Exit Sub

        'Grab the month and year from the system time

        BYTE1 = DatePart(DateInterval.Day, Now).ToString
        AI = Month(Now)
        BYTE2 = MonthName(AI, True)
        BYTE3 = DatePart(DateInterval.Year, Now).ToString

        'Open an error log file using the same name as the caller so that they can cooperate

        BYTE4 = BYTE1 & BYTE2 & BYTE3 & " Error_log.txt"
        Dim fileExists As Boolean
        ' The existing log is read in full and then written back in Output mode, which truncates
        ' the file. Appending works by rewriting the whole file. Slot 0 stays empty and is skipped
        ' when writing.
        ReDim ErrorLogFile(0)
        fileExists = My.Computer.FileSystem.FileExists(PARENTPATH & "\" & BYTE4)
        If fileExists Then
            FILEOUT = FreeFile()
            FileOpen(FILEOUT, PARENTPATH & "\" & BYTE4, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
            Do Until EOF(FILEOUT)
                ' LineInput drops the line terminator and Print adds none, so vbCrLf is put back
                ' on each line.
                NewLine = LineInput(FILEOUT) & vbCrLf
                ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
                ErrorLogFile(UBound(ErrorLogFile)) = NewLine
            Loop
            FileClose(FILEOUT)
        End If
        ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
        ' Each run's block starts with two blank lines and then a header with PARENTPATH and the
        ' time.
        ErrorLogFile(UBound(ErrorLogFile)) = " " & vbCrLf
        ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
        ErrorLogFile(UBound(ErrorLogFile)) = " " & vbCrLf
        ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
        ErrorLogFile(UBound(ErrorLogFile)) = PARENTPATH & " " & Now.ToString + vbCrLf
        For AI = 1 To UBound(ERRLOG)
            ReDim Preserve ErrorLogFile(UBound(ErrorLogFile) + 1)
            ErrorLogFile(UBound(ErrorLogFile)) = ERRLOG(AI) & vbCrLf
        Next
        FILEOUT = FreeFile()
        FileOpen(FILEOUT, PARENTPATH & "\" & BYTE4, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        For AI = 1 To UBound(ErrorLogFile)
            NewLine = ErrorLogFile(AI)
            Print(FILEOUT, NewLine)
        Next
        FileClose(FILEOUT)
        ' These entries are in the log now; Form1_Unload writes only those logged after them.
        ReDim ERRLOG(0)
        ' Set before the MsgBox so that Form_Activate, when the box closes, only refocuses and
        ' skips the rest.
        MESSAGEACTIVE = True
        MsgBox("An error log file " & BYTE4 & " has been created.", MsgBoxStyle.Information, "ERRORS IN CODE EXECUTION.")
    End Sub
    Private TitleHeight As Double
    Private FormJustLoaded As Boolean
    Private Sub Me_Sizechanged() Handles Me.SizeChanged 'This thing goes bonkers on the first change.
        If FormJustLoaded Then
            ' Height follows width to keep the ratio, for example MyRatio 0.75, width 800 and
            ' TitleHeight 30 give 630. Setting Height raises SizeChanged again, but it computes
            ' the same value, so the resizing settles.
            Dim DesiredHt As Double = MyRatio * Me.Width + TitleHeight
            Me.Height = DesiredHt
        End If
    End Sub
    Private Sub Command11_Click(sender As Object, e As System.EventArgs) Handles Command11.Click
        'comPortframe select
        PORT = Val(Text4.Text)
        MaxPortNumber = Val(Text3.Text)
        Frame4.Visibility = Visibility.Hidden
        Call ComPortOptionSave()
    End Sub
    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        'comPortframe cancel
        Frame4.Visibility = Visibility.Hidden
    End Sub
    Private Sub Form_Activate() Handles Me.Activated

        ' An activation caused by a closing dialog only restores focus. The flag is cleared so the
        ' next activation runs fully.
        If MESSAGEACTIVE Then 'Dialog has just closed
            MESSAGEACTIVE = False
            Focus() 'Refocus the thread from which I came.
            Exit Sub
        End If
        If CALLINGFORM Is Nothing Then Exit Sub 'This is the Sub project form was opened
        If NewTitle <> "" Then Title = NewTitle
        If RogaineID_Cursor Is Nothing Then
            RogaineID_Cursor = Windows.Input.Cursors.Arrow
        Else
            Cursor = RogaineID_Cursor
        End If
        ' A port that was never created is left alone. A port that exists but is closed clears
        ' COMCONNECTED and shows Label1.
        If IsNothing(MyPort) Then
            'Don't do anything if main form hasn't been shown
        ElseIf MyPort.IsOpen = False Then
            COMCONNECTED = False
            Label1.Visibility = Visibility.Visible
        End If
        Cursor = Windows.Input.Cursors.Arrow
    End Sub
    Private Sub MenuClicked() Handles menu.PreviewMouseLeftButtonUp
        'This is called only after a couple of clicks - kind of ugly
        SavedLabel1Text = Label1.Text
        SavedLabel1Background = Label1.Background
        SavedLabel1Visibility = Label1.Visibility
        CloseTheCallingform()
    End Sub

    ''' <summary>
    ''' Runs queued dispatcher work before returning by pushing a nested frame. ExitFrame is queued
    ''' at Background priority, which is below Render and Input, so layout, painting and input all
    ''' happen before the frame ends. ClearAll relies on this so PLEASE WAIT appears before the long
    ''' work starts.
    ''' </summary>
    Public Shared Sub DoEvents()
        Dim frame = New DispatcherFrame()
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        Dispatcher.PushFrame(frame)
    End Sub

    ''' <summary>
    ''' Setting Continue to False ends the frame pushed in DoEvents, which lets PushFrame return.
    ''' </summary>
    Public Shared Function ExitFrame(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function

End Class
