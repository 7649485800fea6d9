' A window for setting up punches whose height follows its width. While FormJustLoaded is True,
' each size change works out the height again from a height-per-width ratio, the title height and
' an extra height scaled by width. When the window loads, its current cursor is kept in HoldCursor
' and a wait cursor is shown before Form_Load runs.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Xaml
Imports WpfRogaineSCORE.Code

Partial Public Class SetupPunches
    Inherits Window


    Dim Timer1 As DispatcherTimer
    Dim Timer2 As DispatcherTimer

    Dim DTPicker2 As Date
    Dim DatePoint As Point
    Dim DateWidth As Double
    Dim DateHeight As Double
    Dim DateText As String
    Public DateShown As Boolean
    Public StartHeight As Double
    Dim HoldCursor As System.Windows.Input.Cursor
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    Dim TestLine() As String

    Dim CalLines() As String
    Dim EngFile() As String

    Dim PunchFlashAllowed As Boolean
    Dim DT4Calibration As Boolean
    Dim PunchMatch As Boolean
    Dim ChangedFile As Boolean
    Dim QuitUsed As Boolean
    Dim NotExpanded As Boolean
    Dim Label3Name As String

    Dim FlagOR As String
    Dim Message As String
    Dim PunchData() As String ' to hold the information read from the punch
    Dim PunchLog() As String ' to hold the information about cal points
    Dim Firstline As String
    Dim Secondline As String
    Dim CalibrationStartTime As Date
    Dim DToriginalTime As Date
    Dim FormloadTime As Date
    Dim AdjustedNow As Date
    Dim ThisReading As Date
    Dim MyDate As Date
    Public SetUpPunchesChanged As Boolean
    Public HavePunch As Boolean
    Public Command1Toggle As Boolean
    Public PunchUnrestricted As Boolean
    Public ByPassErase As Boolean ' if a punch was erased off a disk Then System changes the electronic File too. this allows to erase the disk Then erase the electronic If needs too
    ''' <summary>
    ''' The array is declared with a bound of 15, so it holds 16 text boxes at indexes 0 to 15, and
    ''' ActiveText8Index picks one of them.
    ''' </summary>
    Public Text8(15) As TextBox
    Public SetupPunchesLoaded As Boolean = False
    Private Sixteenths As Long
    Private TotalTicks As Long
    Private CourseNames() As String
    Private ShortCourseNames() As String
    Private PunchGroups() As String
    Private PunchPaths() As String
    Private AutoTimeSetting As Boolean
    Private TimeUpdated As Boolean
    Private Manufacturer As Boolean
    Private ActiveText8Index As Integer
    Dim DoubleClickedCourse As String
    ''' <summary>
    ''' MyRatio and ExpandedRatio are height-per-width ratios, and ExtraHeight is scaled by current
    ''' width over FirstWidth, so FirstWidth must be nonzero once FormJustLoaded is True.
    ''' </summary>
    Dim MyRatio As Double
    Dim ExpandedRatio As Double
    Dim TitleHeight As Double
    Dim ExtraHeight As Double
    Dim ExtraWidth As Double
    Dim FirstWidth As Double
    Dim Magnification As Double
    Dim FormJustLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        ' Resizes that happen before FormJustLoaded is True leave the height untouched.
        If FormJustLoaded Then
            Dim MyWHeight As Double
            If ADVANCEDLOADED = False Then
                MyWHeight = MyRatio * Me.Width + TitleHeight
            Else
                MyWHeight = ExpandedRatio * Me.Width + TitleHeight
            End If
            ' For example, MyRatio 0.5, Width 1000, TitleHeight 30, ExtraHeight 40 and FirstWidth
            ' 800 give 500 + 30 + 40 × 1.25 = 580. Setting Height can raise SizeChanged again, but
            ' with the width unchanged it gives the same height.
            Me.Height = Math.Round(MyWHeight + ExtraHeight * (Me.Width / FirstWidth))
        End If
    End Sub

    Private Sub Form_LoadHandler() Handles Me.Loaded
        HoldCursor = Me.Cursor
        ' The wait cursor is set before Form_Load so that it shows while loading runs.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Form_Load()
    End Sub


End Class
