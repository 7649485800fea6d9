Imports System.IO
Imports System.IO.Ports	'needed for Ports
Imports System.Threading	'needed for Thread.Sleep(100)
Imports Microsoft.VisualBasic
Imports System.Windows
Imports System
Imports System.Printing
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public Class RogaineID
    Inherits Window

    Private Sub Timer1_Tick() Handles Timer1.Tick
        SUBMESSAGE = ""                                          'initialize the error system
        MAINMESSAGE = "Timer1_Tick"
        If ERRORTRAP Then On Error Resume Next
        ' A PortIndex of 0 is the only way out of the search. ConnectionFound and the end of the
        ' port list both set it, and the next tick stops the timer here.
        If PortIndex = 0 Then
            Timer1.Stop()                           'a search was cancelled or was never running
            If MyPort.IsOpen = False Then
                TextBox1.Text = "NONE"
                TextBox1.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(255, 255, 255))
                Label1.Text = "Connect to READER"
            Else
                ' RESTARTFORM is cleared after the call so ReturnFromUnstick runs once per
                ' request.
                If RESTARTFORM = "ReadTags" Then
                    READ_TAGS.ReturnFromUnstick()
                    RESTARTFORM = ""
                End If
            End If
            Return
        End If

        If BAUD = 0 Then
            '   Windows SECOND, 20 SECONDS BEFORE SEARCH SEQUENCE, TRY COMPORT STORED IN DCB
            If PortSequence = 0 Then PortSequence = 1
        Else
            '   OR FIRST, 2 SECONDS BEFORE SEARCH SEQUENCE, TRY COMPORT STORED IN REGISTRY
            If PortSequence = 0 Then
                ' The saved port gets one try. PortSequence moves to 1 whether or not it opened,
                ' and a reply to TryPort's probe ends the search through ConnectionFound.
                If SAVEDPORTNAME <> "" And Not MyPort.IsOpen Then   '15 march 2019
                    MyPort.PortName = SAVEDPORTNAME
                    TextBox1.Text = SAVEDPORTNAME
                    DoEvents()
                    TryPort()
                End If
                PortSequence += 1
                Return
            End If
        End If

        '   WAIT TILL 20 seconds OR 2 SECONDS BEFORE INITIAL SEARCH
        If PortSequence = 1 And PortIndex <> 0 And Not ManualComSearch Then
            ' Label1 and Label6 text double as the state of the countdown. Each tick matches one
            ' exact string and moves to the next, so rewording any of these strings, or the
            ' "Connect to READER" text set elsewhere, stops the countdown. The first match also
            ' sets the interval to 1 second, so the four steps take about 4 seconds.
            If Label1.Text = "Connect to READER" Then             'faster count down
                Label1.Text = "CANCEL SEARCH"                   'CANCEL BUTTON
                Timer1.Interval = TimeSpan.FromMilliseconds(1000)
                Label6.Visibility = Visibility.Visible
                Label6.Content = "READER SEARCH will start in 4 seconds."
                Return
            End If
            ' COUNT DOWN THE LAST 4 SECONDS
            If Label6.Content = "READER SEARCH will start in 4 seconds." Then
                Label6.Content = "READER SEARCH will start in 3 seconds."
                Return
            End If
            If Label6.Content = "READER SEARCH will start in 3 seconds." Then
                Label6.Content = "READER SEARCH will start in 2 seconds."
                Return
            End If
            If Label6.Content = "READER SEARCH will start in 2 seconds." Then
                Label6.Content = "READER SEARCH will start in 1 second."
                Return
            End If
            If Label6.Content = "READER SEARCH will start in 1 second." Then
                ' This step does not return, so the same tick falls through into the port list
                ' below. Clearing SAVEDPORTNAME and BAUD makes TryPort use 19200 from now on and
                ' keeps the saved port from being retried.
                Label6.Content = "READER SEARCH is running "
                SAVEDPORTNAME = ""
                BAUD = 0            'DONT WANT TO USE THIS SAVED BAUD ANYMORE
                PortSequence = 2
                Label6.Visibility = Visibility.Hidden
                Label1.Text = "SEARCHING-"
                DoEvents()                              'let window display catch up
                Timer1.Stop()                           'fixed 18 DEC 2016
                Timer1.Interval = TimeSpan.FromMilliseconds(50)
                Timer1.Start()
            End If
        End If


        ' Ports from the list are tried one per tick, in list order. After each TryPort the tick
        ' returns, and the interval TryPort set decides when the next one is tried.
        If AvailablePortCount <= UBound(AvailablePorts) And Not ManualComSearch Then
            'Stop searching after ALL PORTS HAVE BEEN TRIED
            ' LOOK UP ALL CONNECTED COMPORTS USING GetPortNames
            ' The PortName property gets or sets the communications port, including but not limited to all available COM ports.
            ' AvailablePorts provides an array of strings containing the names of the available serial ports on the current computer.
            ' AvailablePortCount returns the number of available serial ports
            BYTE9 = AvailablePorts(AvailablePortCount)          'BYTE9 is temp variable
            MyPort.Close()                                      'close current port
            MyPort.PortName = BYTE9                             'assign a new port
            AvailablePortCount += 1
            '                               no need to oen COM0 a stangecom port
            '                               error raised in GetTag time goes up, when SerialDataReceivedEventHandler reads COM0
            If BYTE9 <> "COM0" Then
                TextBox1.Text = BYTE9
                MyPort.PortName = BYTE9                             'assign a new port
                DoEvents()                                      'let window display catch up
                TryPort()                          'try this port
                Return
            End If
        ElseIf AvailablePortCount <= UBound(AvailablePorts) And ManualComSearch Then
            'START SEARCH IMMEDIATELY, AN 18 SECOND RESPONSE
            ' USED BOTH INITIALLY AND FROM CONNECT WINDOW
        Else
            ' With the list used up and no manual search, PortIndex 0 ends the search at the next
            ' tick.
            If Not ManualComSearch Then
                PortIndex = 0                                   'exit search immediately, do not search
                Return
            Else
                'SEARCH COMPORTS MANUALLY, STARTING AT COM1
                If PortIndex < 100 Then                         '
                    If MyPort.IsOpen = False Then
                        MyPort.PortName = "COM" + Trim$(PortSequence / 2)
                    End If
                    ' Manual search stops once PortSequence/2 passes MaxPortNumber + 1. With
                    ' MaxPortNumber 10 that is past PortSequence 22.
                    If PortSequence / 2 > (MaxPortNumber + 1) Then
                        PortIndex = 0                               'exit search, we are done
                        Return
                    End If
                End If

            End If
        End If

        ' Every port takes two ticks. An even PortSequence opens COM(PortSequence/2) and an odd
        ' one closes it and advances PortIndex, so PortSequence 6 tries COM3 and 7 closes it.
        If PortSequence Mod 2 = 0 Then
            '                                               TRY TO OPEN COMPORT AND GET A NAL
            TextBox1.Text = "COM" + Trim$(PortSequence / 2)
            BYTE9 = TextBox1.Text
            TextBox1.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(255, 255, 255))
            MyPort.Close()                                      'close current port
            MyPort.PortName = BYTE9                             'assign new port name
            DoEvents()                                          'let window display catch up
            TryPort()
        Else
            '                                               Increment the PortNumber to be tried next time
            MyPort.Close()                                     'close current port
            If PortIndex < 100 Then                         '
                PortIndex += 1
                ' Passing MaxPortNumber + 1 wraps PortIndex to 0, which also ends the search. A
                ' PortIndex of 100 or more is never advanced.
                If PortIndex > (MaxPortNumber + 1) Then PortIndex = 0
            End If
        End If
        '                                             do next stepin the serach sequence
        PortSequence += 1
        ' Clears any error skipped by On Error Resume Next so it is not seen by the next caller.
        Err.Clear()
    End Sub

    Private Sub TryPort()
        MAINMESSAGE = "TryPort"
        SUBMESSAGE = ""
        BUFFER = ""

        ' The current settings are kept so they can be put back if the port does not open. A port
        ' that does open keeps the probe settings.
        baudHold = MyPort.BaudRate                           'Save current baud rate
        parityHold = MyPort.Parity                           'save dcb parity etc
        bitsHold = MyPort.DataBits                           'save dcb parity etc

        handHold = MyPort.Handshake
        stopHold = MyPort.StopBits
        bufferHold = MyPort.ReadBufferSize
        threshHold = MyPort.ReceivedBytesThreshold
        PortName = MyPort.PortName
        If BAUD = 0 Then
            MyPort.BaudRate = 19200                          'set most common baud first try
        Else
            MyPort.BaudRate = BAUD                          'set saved  baud for sensing connect
        End If
        MyPort.Parity = Parity.None                           'nonparity
        MyPort.DataBits = 8                                 'send a byte
        MyPort.Handshake = Handshake.None
        MyPort.StopBits = StopBits.One
        MyPort.ReadBufferSize = 40                          '4 bit sensors are short messages
        ' A threshold of 1 raises DataReceived for every byte, so the reply can be matched as soon
        ' as it arrives.
        MyPort.ReceivedBytesThreshold = 1                   'send en event for each byte received
        MyPort.DtrEnable = True
        If MyPort.IsOpen = False Then

            Try
                ' Open failures are swallowed. The IsOpen test below, not the exception, decides
                ' whether the port is used.
                MyPort.Open()                                       'it will throw an error if no port
                ' Timeouts of 3 ms keep a probe short. ConnectionFound raises them to 500 ms once
                ' a reader answers.
                MyPort.WriteTimeout = 3                  'accomodate rs-232 wait
                MyPort.ReadTimeout = 3
            Catch e As Exception
                'here only to prevent error, in some cases with some USB-comport connectors
                'there is no error generated when we apparently have IsOpen=true, but other attributes are unassigned
            End Try
        End If
        If MyPort.IsOpen = False Then
            MyPort.BaudRate = baudHold                           'RESTORE BAUD RATE
            MyPort.Parity = parityHold                           'restore dcb
            MyPort.DataBits = bitsHold                           'restore dcb
            MyPort.Handshake = handHold
            MyPort.StopBits = stopHold
            MyPort.ReadBufferSize = bufferHold
            MyPort.ReceivedBytesThreshold = threshHold
            Timer1.Interval = TimeSpan.FromMilliseconds(50)                     'check for a connected port every 0.05 sec
        Else
            If BAUD Then                                            'THIS IS A SAVED COMPORT
                TextBox1.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(255, 255, 255))
                TextBox1.Text = MyPort.PortName
            End If
            ' The timer is stopped while probing so no tick moves to another port during the 200
            ' ms wait. This wait runs on the window thread and freezes the window meanwhile.
            Timer1.Stop()
            MyPort.DtrEnable = True                                 'enable dtr to trigger reader RAM interrupt
            Thread.Sleep(200)                                       'write * to ask reader for its port number
            OUTPUT_LINE = "*]"                              'ask reader to send its current COM_PORT
            SendLineLF()
            ' If no reply arrives within 280 ms, the next tick goes on with the search.
            Timer1.Interval = TimeSpan.FromMilliseconds(280)        'give reader 0.28 sec to reply to the '*' message
            Timer1.Start()
        End If
        Err.Clear()
    End Sub
    Public Shared Sub PutChar()                                  'send a character to the P2(sensors) processor on the NavLight
        ' An empty OUTPUT_LINE sends nothing. With the port closed, the line is dropped and
        ' COMCONNECTED cleared instead of writing.
        If Len(OUTPUT_LINE) Then
            If MyPort.IsOpen = False Then
                'can send single char or long FrequencyMessage to P2
                'PUT IT IN A REGISTER STRING OF VARIABLE LENGTH
                COMCONNECTED = False
                OUTPUT_LINE = ""
                Return
            End If
            ' One character per write, with a 2 ms pause before each and after the last, so "*]"
            ' takes about 6 ms. This blocks the calling thread.
            While Len(OUTPUT_LINE) > 0                      'while length to send
                Thread.Sleep(2)                             'takes 2 msec for input PLL
                XX = Microsoft.VisualBasic.Left(OUTPUT_LINE, 1)         'take first char
                OUTPUT_LINE = Microsoft.VisualBasic.Right(OUTPUT_LINE, Len(OUTPUT_LINE) - 1) 'remove first char
                MyPort.Write(XX)
            End While
            Thread.Sleep(2)
        End If
    End Sub
    Private Sub DataReceivedHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        If ERRORTRAP Then On Error Resume Next
        'TA8824 (UART) incoming data has arrived put it into BUFFER
        Dim sp As SerialPort
        ' SerialPort raises DataReceived on a worker thread, so the data is read here but BUFFER
        ' and all window work are handled through the Dispatcher.
        sp = CType(sender, SerialPort)
        Dim sVAL As String
        sVAL = sp.ReadExisting
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf BufferReceived), sVAL)
        SUBMESSAGE = "RogaineID.DataReceived"
        If Err.Number Then ADDtoLOG()
    End Sub
    Private Sub BufferReceived(ByVal sVAL As String)
        BUFFER = BUFFER + sVAL                                  'add new data to the end  of BUFFER
        ' BUFFER keeps growing across events. While a search is running, either the "^" marker or
        ' "Connected" in any letter case counts as the reader's reply.
        If PortIndex <> 0 And (InStr(BUFFER, "^") <> 0 Or InStr(BUFFER, "Connected", CompareMethod.Text) <> 0) Then
            COMCONNECTED = True                              'this is a intial comconnect
            ConnectionFound()
        Else
            DataReceived()
        End If
    End Sub
    Private Sub ConnectionFound()                       '
        If ERRORTRAP Then On Error Resume Next
        If SPEAK("DING") = False Then Beep()            '
        Label6.Visibility = Visibility.Hidden
        Dim BUFF As String = BUFFER
        ' Setting PortIndex to 0 makes the next timer tick stop the search and leave this port
        ' open.
        PortIndex = 0
        TextBox1.Text = PortName
        TextBox1.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(255, 255, 255))
        MyPort.WriteTimeout = 500                        'accomodate rs-232 wait
        MyPort.ReadTimeout = 500
        ' PORT is the number after the first three characters of the name, so "COM12" gives 12.
        PORT = Val(Microsoft.VisualBasic.Right$(PortName, Len(PortName) - 3))
        COMCONNECTED = True
        ComPortOptionSave()                                 'save the current PortName and Baud
        Text4.Text = PORT
        Dim LLL As Integer
        Dim LLLEND As Integer
        ' Drops everything up to and including the first CR LF. For "xx^" + CR LF + "AB", LLL is 4
        ' and the 2 characters "AB" remain.
        LLL = InStr(BUFFER, vbCrLf)                         'clear any extraneous received chars before a EOL
        If LLL Then
            LLLEND = Len(BUFFER)
            BUFFER = Microsoft.VisualBasic.Right$(BUFFER, Len(BUFFER) - LLL - 1)
        End If
        Label1.Visibility = Visibility.Hidden
        ' Resetting the text lets a later search start the countdown again.
        Label1.Text = "Connect to READER"
        SUBMESSAGE = "RogaineID.ConnectionFound "
        If Err.Number Then ADDtoLOG()
    End Sub
    Public Sub HideLabel1()
        Label1.Visibility = Visibility.Hidden
    End Sub
    Private Sub DataReceived()
        'SerialDataReceivedEventHandler fires this procedure
        'we should redirect this to the current "calling form"
        On Error Resume Next
        ' CALLINGFORM decides which form parses the data. On Error Resume Next means a failing or
        ' absent form is silently skipped.
        CALLINGFORM.RXinterrupt()                   'this should be the form requesting, re-direct here
        Return
    End Sub

    Public Sub RXinterrupt()
        Dim BUFF As String = BUFFER                             ' I am still not sure when to use buff or  "BUFFER"
        If ERRORTRAP Then On Error Resume Next
        Dim BUFFEND As Integer                                  'remember old buffend before adding new data
        Dim LLL As Integer
        Label1.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(0, 255, 255))
        BYTE8 = MyPort.PortName
        Label1.Text = BYTE8
        '      check for ID reports, moved o first label1 9Sept2015)
        LLL = InStr(BUFFER, vbCrLf)                         'when CR/LF is found putit in CURRENT_LINE
        ' Only the first complete line is taken per call. Without a CR LF, BUFFER is left alone
        ' and CURRENT_LINE keeps its previous value.
        If LLL Then
            CURRENT_LINE = Microsoft.VisualBasic.Left$(BUFFER, LLL - 1)
            BUFFER = Microsoft.VisualBasic.Right$(BUFFER, Len(BUFFER) - LLL - 1)
        End If
        BUFFEND = Len(BUFFER)
        If Err.Number Then ADDtoLOG()
        Return
    End Sub
    Public Sub CloseForm()
        Return
    End Sub

    Private Sub MnuNew_Click(sender As Object, e As EventArgs) Handles MnuNew.Click
        'see if current form is tagdata
        QuitButton = True               'this allows events to exit
        ' The menu goes on only if QuitButton is still True after CloseTheCallingform.
        CloseTheCallingform()
        If QuitButton Then
            QuitButton = False
            MESSAGEACTIVE = True
            reply = MsgBox("You can start a new event in this Folder, " + vbCrLf +
                           "but it is better to name a new folder for each event. " + vbCrLf +
                           " " + vbCrLf +
                           "Run RogaineSCORE from the Program Files folder, " + vbCrLf +
                           "and use the Folder...Workspace menu to create a new folder. " + vbCrLf +
                           " " + vbCrLf +
                           " " + vbCrLf +
                           "Continuing here will ERASE any existing Tag data. " + vbCrLf +
                           "Save the existing event first if required.  " + vbCrLf +
                           "CONTINUE WITH DELETE?", MsgBoxStyle.YesNo, "**** CAUTION ****")
            ' 7 is the No answer, which leaves the event untouched.
            If reply = 7 Then Exit Sub                      'we chicken out
            TIMESHIFT = 0
            Command7.Visibility = Visibility.Visible
            Label1.Text = "PLEASE WAIT---"
            HexToColor("&HFFFF0000")
            Label1.Background = New SolidColorBrush(Windows.Media.Color.FromArgb(COLORA, COLORR, COLORG, COLORB))
            Me.Cursor = System.Windows.Input.Cursors.Wait
            ' The event files are deleted before the punch status and tag file are stripped.
            DeleteEvent()                                   'this immediately and completely erases all event files
            STRIP_PUNCH_STATUS()                            'clears PUNCH_PROGRESS.txt
            STRIP_TAG_FILE()                                'mark old-subsequent-punches so current data wont get trashed
            Command7.Content = "Finished"
            Command7.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(0, 0, 255))
            MESSAGEACTIVE = True
            MsgBox("Event cleared.")
            Me.Cursor = System.Windows.Input.Cursors.Arrow
            Me.Title = "NavLight System Manager"

            Label1.Text = "Connect to READER"                     'cancel search 
            Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Yellow)
            MnuSAVE.IsEnabled = False
            EVENTNAME = ""
            UIChange(3)
            ' Command7 served as the progress button above and gets its normal caption back here.
            Command7.Content = "Reset TUTORIAL"
            Command7.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(128, 255, 128))
            'this reuses the change name button so need to restore it
            If TuTorial = False Then Command7.Visibility = Visibility.Hidden
        End If          'quitbutton
    End Sub

    Private Sub MnuLOAD_Click(sender As Object, e As EventArgs) Handles MnuLOAD.Click
        QuitButton = True               'this allows events to exit
        CloseTheCallingform()
        If QuitButton Then
            QuitButton = False
            LOADSAVE = "LOAD"                                   'flag this is a load, when in WPFSave_As form
            ' Any open Save_As window is closed so only one exists at a time.
            For Each myWindow As Window In Application.Current.Windows       'only one save_as window at a time
                If myWindow.Name = "WPFSave_As" Then                'do not replace SaveWindow.name is "". not ".name="WPFSave_As"
                    myWindow.Close()
                End If
            Next
            ClearAll()                                              'set up AVAiable folder list etc
            SaveWindow = New Save_As
            SaveWindow.Show()                                   'it doesnt close the form as yet
            ' CallingForm is set only after Show and only for a load; the save menus leave it
            ' unset.
            SaveWindow.CallingForm = Me              'this changes the base record and displays the record in the lstBox
        End If
    End Sub
    Private Sub MnuSAVE_Click(sender As Object, e As EventArgs) Handles MnuSAVE.Click
        QuitButton = True               'this allows events to exit
        CloseTheCallingform()
        If QuitButton Then
            QuitButton = False
            LOADSAVE = "SAVE"
            For Each myWindow As Window In Application.Current.Windows       'only one save_as window at a time
                If myWindow.Name = "WPFSave_As" Then                'do not replace SaveWindow.name is "". not ".name="WPFSave_As"
                    myWindow.Close()
                End If
            Next
            SaveWindow = New Save_As
            SaveWindow.Show()                                    'it doesnt close the form as yet
        End If
    End Sub
    Private Sub MnuSAVE_AS_Click(sender As Object, e As EventArgs) Handles MnuSAVE_AS.Click
        QuitButton = True               'this allows events to exit
        CloseTheCallingform()
        If QuitButton Then
            QuitButton = False
            LOADSAVE = "SAVEAS"
            For Each myWindow As Window In Application.Current.Windows       'only one save_as window at a time
                If myWindow.Name = "WPFSave_As" Then                'do not replace SaveWindow.name is "". not ".name="WPFSave_As"
                    myWindow.Close()
                End If
            Next
            SaveWindow = New Save_As
            SaveWindow.Show()
        End If
    End Sub
    Private Sub MnuBasic_Click(sender As Object, e As EventArgs) Handles MnuBasic.Click
        OpenBasicWindow()
        BASIC_READER.Focus()
    End Sub
    Private Sub MnuScoreRestore_Click(sender As Object, e As EventArgs) Handles MnuScoreRestore.Click
        For Each myWindow As Window In Application.Current.Windows
            If myWindow.Name = "WPFDisplay" Then           ' if present close Score_Restore
                myWindow.Close()
                Exit For
            End If
        Next
        Dim OptionsFile As String = PARENTPATH + "\" + "DisplayOptions.txt"   'delete the WPFdisplay set-up file
        If My.Computer.FileSystem.FileExists(OptionsFile) Then
            ' A read-only file cannot be deleted, so the attribute is cleared first.
            File.SetAttributes(OptionsFile, IO.FileAttributes.Normal)   'Read/Write 
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(OptionsFile)
        End If
    End Sub
    Private Sub MnuComport_Click(sender As Object, e As EventArgs) Handles MnuComport.Click
        Frame4.Visibility = Visibility.Visible                  ' display  
    End Sub
    Private Sub ComPortOff() Handles Frame4.MouseLeave
        Frame4.Visibility = Visibility.Hidden
    End Sub

    Private Sub MnuThreadEnabled_Click(sender As Object, e As EventArgs) Handles MnuThreadEnabled.Click
        EnableThread()
    End Sub
    Private Sub EnableThread()
        ' The menu's checked state decides both the flag and the caption.
        If MnuThreadEnabled.IsChecked Then
            PrintThreadEnabled = True
            MnuThreadEnabled.Header = "ENABLED"
        Else
            PrintThreadEnabled = False
            MnuThreadEnabled.Header = "ENABLE"
        End If
        Dim FILE As String = PARENTPATH + "\Reader_Settings.txt"
        Dim LINE As String
        Dim [BYTE]() As String
        Dim FF As Integer
        ' Lines are stored from index 1 up, with index 0 unused, and the whole file is rewritten
        ' below.
        If My.Computer.FileSystem.FileExists(FILE) Then
            ReDim [BYTE](0)
            FF = FreeFile()
            FileOpen(FF, FILE, OpenMode.Input)
            Do While Not EOF(FF)
                LINE = LineInput(FF)
                ReDim Preserve [BYTE](UBound([BYTE]) + 1)
                [BYTE](UBound([BYTE])) = LINE
            Loop
            FileClose(FF)
            If UBound([BYTE]) < 7 Then ReDim Preserve [BYTE](7)
        Else
            ReDim [BYTE](7)
            [BYTE](1) = "SCORED FILE" & vbTab & "True" & vbTab & "1" & vbTab & "1" & vbTab & "KeepTags"
            [BYTE](2) = "true" & vbTab & "false" & vbTab & "true" & vbTab & "true" & vbTab & "true" & vbTab & "false"
            [BYTE](3) = "false" & vbTab & "true" & vbTab & "1"
            [BYTE](4) = "Foxit PhantomPDF Printer"
            [BYTE](5) = "False"
            [BYTE](6) = ""
            [BYTE](7) = "PrintThreadEnabled = True"
            'now find the name of the default printer
            Dim pq As PrintDialog = New PrintDialog
            LINE = pq.PrintQueue.Name
            [BYTE](4) = LINE
        End If
        [BYTE](7) = "PrintThreadEnabled = " & PrintThreadEnabled
        FF = FreeFile()
        FileOpen(FF, FILE, OpenMode.Output)
        For kk As Integer = 1 To UBound([BYTE])
            LINE = [BYTE](kk)
            Print(FF, LINE & vbCrLf)
        Next
        FileClose(FF)
    End Sub


End Class
