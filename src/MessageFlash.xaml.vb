' Flashes a sequence of messages taken from three shared global strings for time, tone and
' message, each of which may hold several null-separated entries. On load, and then on every timer
' tick, ReadSplashStrings takes the next entry from each string. It shows the message, speaks the
' tone or beeps, and sets the timer interval to the time entry. An empty message ends the sequence
' and closes the window, and closing stops the timer and clears SPLASHINUSE.
Imports System.Windows.Threading

Public Class MessageFlash
    'used to flash messages on screen
    Public SplashCurrent As String
    Public SplashSong As String

    Private TimeNullPos As Integer
    Private SongNullPos As Integer
    Private MsgNullPos As Integer
    Private Timestr As String
    Private Tonestr As String
    Private Msgstr As String

    Private Timer1 As DispatcherTimer
    Private MyRatio As Double
    Private TitleHeight As Double
    Private ExtraHeight As Double
    Private FirstHeight As Double
    Private FirstWidth As Double
    Private FormJustLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub Me_Sizechanged() Handles MyBase.SizeChanged
        If FormJustLoaded Then
            Dim db As Double = (MyRatio * Me.Width) + TitleHeight
            ' The extra term scales ExtraHeight by the width relative to the width at load, but
            ' load sets ExtraHeight to 0, so the term adds nothing.
            Me.Height = db + ExtraHeight * (Me.Width / FirstWidth)
        End If
    End Sub

    Public Sub Form_Load() Handles MyBase.Loaded
        TitleHeight = 34.5
        Dim db As Double = 3
        FirstHeight = 340 + db 'of circular screen 340 x 340
        FirstWidth = Me.Width 'of circular screen 340 x 340
        Me.Height += db 'make form slightly larger to get square icons
        ' Example: a 340 by 340 form grows to 343 high, so the ratio is (343 - 34.5) / 340 ≈
        ' 0.907, and a later width of 680 gives a height of about 651.5.
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0
        FormJustLoaded = True
        ' The timer must exist before ReadSplashStrings runs, because that method sets its
        ' interval and enables or stops it.
        AddHandlersInFormLoad()
        ReadSplashStrings()
    End Sub

    Private Sub AddHandlersInFormLoad()
        Timer1 = New DispatcherTimer()
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
    End Sub
    Private Sub Timer1_Tick()
        '100 msec (1/10 sec) (normally running when not flashing a message)
        ReadSplashStrings()
    End Sub
    Private Sub ReadSplashStrings()
        If ERRORTRAP Then On Error Resume Next

        ' Captures the pending strings before they are consumed, so the log line shows what was
        ' queued.
        Dim temp1 As String = SPLASHTIME & ";" & SPLASHTONE & ";" & SPLASHMESSAGE & "."

        Timestr = SPLASHTIME
        ' Example: "500" & vbNullChar & "800" gives InStr 4, so this tick uses "500" and "800" is
        ' left for the next tick. With no null, the whole string is used and the global is
        ' emptied.
        TimeNullPos = InStr(1, SPLASHTIME, vbNullChar)
        If TimeNullPos > 0 Then
            'String provided was not wholly consumed in one read
            Timestr = Strings.Left(SPLASHTIME, TimeNullPos - 1)
            SPLASHTIME = Right$(SPLASHTIME, Len(SPLASHTIME) - TimeNullPos)
        Else
            SPLASHTIME = ""
        End If
        Tonestr = SPLASHTONE
        SongNullPos = InStr(1, SPLASHTONE, vbNullChar)
        If SongNullPos > 0 Then
            'String provided was not wholly consumed in one read
            Tonestr = Strings.Left(SPLASHTONE, SongNullPos - 1)
            SPLASHTONE = Right$(SPLASHTONE, Len(SPLASHTONE) - SongNullPos)
        Else
            SPLASHTONE = ""
        End If
        ' Records the message shown on the previous tick before Msgstr is replaced.
        LASTSPLASHMESSAGE = Msgstr
        Msgstr = SPLASHMESSAGE
        MsgNullPos = InStr(1, SPLASHMESSAGE, vbNullChar)
        If MsgNullPos > 0 Then
            'String provided was not wholly consumed in one read
            Msgstr = Strings.Left(SPLASHMESSAGE, MsgNullPos - 1)
            SPLASHMESSAGE = Right$(SPLASHMESSAGE, Len(SPLASHMESSAGE) - MsgNullPos)
        Else
            SPLASHMESSAGE = ""
        End If

        ' Only an empty message stops the sequence, and leftover time or tone entries are
        ' discarded.
        If Len(Msgstr) = 0 Then
            'if null string
            SPLASHTIME = ""
            SPLASHTONE = ""
            SPLASHMESSAGE = ""
            Timer1.IsEnabled = False
            Timer1.Stop()
            SPLASHINUSE = False
            Me.Close()
        Else
            Timer1.Interval = TimeSpan.FromMilliseconds(Val(Timestr))
            ' Falls back to a beep when SPEAK returns False.
            If Not SPEAK(Tonestr) Then Beep()
            Label1.Text = Msgstr
            Timer1.IsEnabled = True
            SPLASHINUSE = True
        End If

        SUBMESSAGE = "MessageFlash.ReadSplashStrings " & temp1
        ' Logs only when an error was skipped under On Error Resume Next.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_UnloadHandler(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form_Unload()
    End Sub
    ''' <summary>
    ''' Also runs after the close done by ReadSplashStrings, so the timer stops however the window
    ''' closes.
    ''' </summary>
    Private Sub Form_Unload()
        Timer1.IsEnabled = False
        Timer1.Stop()
        SPLASHINUSE = False
    End Sub
End Class
