' Code-behind for an event setup window that manages a pop-up date picker and keeps the window's
' proportions. ShowDatePick closes any open picker through HideDatePick, builds a DatePick
' spanning thirty years either side of now, seeds it from DateText when that parses as a date, and
' places it above this window. DateChosen and ReturnWithNewDate copy the shared RETURNDATE into
' DTPicker2 and its text box, and DateWindowKilled clears DateShown. DateShown is set by
' ShowDatePick and cleared by both HideDatePick and DateWindowKilled.
Imports System.Printing
Imports System.Windows
Imports Microsoft.Win32
Imports System.text.RegularExpressions
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Partial Public Class EventSetup
    Inherits System.Windows.Window

    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Public PaperSize As String
    Public Orientation As String
    Public LinesPerPage As String
    Public MyDefaultFont As String
    Public LocalFontSize As String
    Public LineMaxLength As Integer
    Dim TimeLimit As String

    Dim PickerLeft As Integer
    Dim PickerTop As Integer

    Dim CourseLineStart As DateTime
    Dim CourseLineFinish As DateTime
    Dim CourseLineNumber As String
    Dim CourseLineName As String
    Dim CourseLineEnd As String

    Dim ManualButton As Boolean

    Dim MessageFlashOn As Boolean
    Dim MessageStartTime As Long
    Dim ComboCourseGap As Long

    Dim OldMessageBack As Brush
    Dim OldMessageFore As Brush

    Dim DTpickerCourse As Boolean

    Dim MouseDownText As String
    Dim HoldLine As String
    Dim OldText4 As String
    Dim SavedText1 As String

    Dim TotalPath As String
    Dim HoldTotal As String
    Dim TimeScroll As String
    Dim List3Flag As Boolean

    Dim IgnoreHasCourseChanged As Boolean
    Dim TagReader_Options_Exists As Boolean
    Dim DurationHours As Integer
    Dim DurationMinutes As Integer
    Dim SkipCheck5 As Boolean
    Dim Text8(15) As System.Windows.Controls.TextBox
    Dim OldMessage As String = ""

    Private Label16_clicked As Boolean
    Private Label17_clicked As Boolean
    Private TotalChain As Boolean
    Private Option5Left As Boolean
    Dim MyRatio As Double
    Dim TitleHeight As Double

    Dim Timer5 As DispatcherTimer
    Dim Frame3Oldcolor As Brush
    Dim DurationMins As Long

    Public StartHeight As Double

    Dim List2Shadow() As String

    Public DateShown As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Walks every open application window through late binding and closes each one named
    ''' "WPFDatePick", setting its ControlledCLose flag first; DateShown is cleared even when no
    ''' picker was found.
    ''' </summary>
    Private Sub HideDatePick()
        Dim i As Object
        Dim title As String
        Dim TopTitle As String

        For Each i In Application.Current.Windows
            '====== Check to see if its the datepicker window
            title = i.name.ToString
            TopTitle = ""
            ' Names of two characters or fewer leave TopTitle empty.
            If Len(title) > 2 Then TopTitle = Microsoft.VisualBasic.Left(title, 3)
            If TopTitle = "WPF" And title <> "WPFRogaineID" _
                                And title <> "WPFEventSetup" _
                                And title <> "WPFDatePick" Then

            End If
            If title = "WPFDatePick" Then
                i.ControlledCLose = True
                i.close()
            End If
        Next
        DateShown = False
    End Sub

    Private Sub ShowDatePick()
        Dim ratio As Double = Me.Height / StartHeight
        ' With ERRORTRAP set, failing steps are skipped so the routine runs to the end, where a
        ' nonzero Err.Number logs through ADDtoLOG with SUBMESSAGE naming this routine.
        If ERRORTRAP Then On Error Resume Next
        ' Scale factor relative to a 522 height: a WINDOWHEIGHT of 783 gives 1.5, so DATEPICKWIDTH
        ' becomes 450.
        ratio = WINDOWHEIGHT / 522  ' temp fix while daylight time changes 23 oct 2016
        ' Closes any earlier picker before a new one is created.
        HideDatePick()
        Dim minsmah As Date = DateAdd(DateInterval.Year, -30, Now)
        Dim maxsmah As Date = DateAdd(DateInterval.Year, 30, Now)
        Dim midsmah As Long = (minsmah.Ticks + maxsmah.Ticks) / 2

        Dim backup As Date = Now
        Dim SetDate As Date = Now

        ' Both the picker's starting date and its backup date come from DateText when it parses;
        ' otherwise both stay at Now.
        If IsDate(DateText) Then
            DTPicker2 = CDate(DateText)
            backup = DTPicker2
            SetDate = DTPicker2
        End If

        Dim w, h As Double
        Dim x, y As Integer
        Dim MouseX As Integer
        Dim MouseY As Integer
        w = DateWidth
        h = DateHeight

        x = CInt(Math.Round(DatePoint.X))
        y = CInt(Math.Round(DatePoint.Y))

        MouseX = System.Windows.Forms.Control.MousePosition.X
        MouseY = System.Windows.Forms.Control.MousePosition.Y

        DATEPICKWIDTH = 300 * ratio

        DATEWINDOW = New DatePick With {.MinDate = minsmah,
                                        .MaxDate = maxsmah,
                                        .LocalDate = SetDate,
                                        .BackupDate = backup,
                                        .CallingForm = Me,
                                        .InstantReturn = True}
        DATEWINDOW.Show()

        ' Raises the picker so it sits above this window, overlapping by 20 * ratio + 50: a Top of
        ' 300, picker height 400 and ratio 1 give -30, which the next line clamps to 10.
        DATEWINDOW.Top = Me.Top - DATEWINDOW.Height + 20 * ratio + 50
        If DATEWINDOW.Top < 10 Then DATEWINDOW.Top = 10

        ' Centres the picker horizontally over this window.
        DATEWINDOW.Left = Me.Left + (Me.Width / 2) - (DATEWINDOW.Width / 2)
        DateShown = True
        SUBMESSAGE = "EventSetup.ShowDatePick"
        If Err.Number Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Copies the shared RETURNDATE into DTPicker2 and shows it as text; ReturnWithNewDate below
    ''' does the same.
    ''' </summary>
    Public Sub DateChosen()
        Dim t = RETURNDATE

        DTPicker2 = RETURNDATE
        DTPicker2text.Text = DTPicker2.ToString
    End Sub


    Public Sub ReturnWithNewDate()
        Dim t = RETURNDATE

        DTPicker2 = RETURNDATE
        DTPicker2text.Text = DTPicker2.ToString
    End Sub

    ''' <summary>
    ''' Only clears the flag; the picker window itself is not touched.
    ''' </summary>
    Public Sub DateWindowKilled()
        DateShown = False
    End Sub

    ''' <summary>
    ''' While FormJustLoaded is set, height follows width: MyRatio 0.75, width 800 and TitleHeight
    ''' 30 give a height of 630.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged

        If FormJustLoaded Then
            Dim NuHeight As Double = MyRatio * Me.Width + TitleHeight
            Me.Height = NuHeight
        End If

    End Sub

    Public Sub RXinterrupt()
    End Sub

    ''' <summary>
    ''' Forwards the click to Check3_Click.
    ''' </summary>
    Private Sub Check3_ClickHandler() Handles Check3.Click
        Check3_Click()
    End Sub


End Class
