Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls


Partial Public Class HelpMaster
    Inherits System.Windows.Window

    '*********************** dlgHelpMaster.Vb ****************************
    'Form that handles help for whole system. Each form has a help button
    '   which calls this splash, passing form from which it was called
    'The help data file is chapter-indexed text with "#" as chapter
    '   start character. Each page holds X lines of text, defined by
    '   LINESPERPAGE. Form and line title can be put into help file
    '   with form:line as page heading
    'Form caled is passed in string. Any of the following may be used
    '   to start a chapter of the help datafile. If multiple match, longest
    'is chosen
    '   - Form+Control (eg NewEventFormButton9)
    '   - Form+ControlSubscript (used if input is a control array) eg NewEventFormButton(0)
    '   - Form - call this to enter an extra "preamble" chapter before control help
    '**********************************************************************

    '----- Help related inputs
    Dim Reply, KeyCode As Integer, Button As Integer = 0, Shift As Integer = 0
    Dim Y As Single
    Public HelpCallingName As String

    '----- Multipage management

    'Screen mangement
    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim FormJustLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            Height = MyRatio * Width + TitleHeight
        End If
    End Sub

    Private Sub Form_LoadHandler() Handles Me.Loaded
        Form_Load()
    End Sub

    Private Sub Form_Load()
        'Centered in Dataentry form, same as Data Entry
        TitleHeight = 30
        Dim FormWidth As Double = 360
        Dim FormHeight As Double = 300
        Height = FormHeight + TitleHeight
        Width = FormWidth
        ' With a 360 by 300 window and a 30 title height this is 300/360, so a width of 360
        ' gives a height of 300 + 30 = 330.
        MyRatio = FormHeight / FormWidth

        'Add chapter titles here for content of choices index
        ReDim Chapters(0)
        Chapters(0) = " "

        'Default is no subroutine name, i.e. not used
        ReDim ChapterSubroutines(0)

        'Load data into arrays
        LoadData()

        FormLoaded = True
        ' Set only after the fixed sizes above, so the ratio rule in the size handler applies from
        ' here on.
        FormJustLoaded = True

        Width = Width * SCREENMAG
        ' Called directly so the height follows the scaled width at once, instead of waiting for
        ' the next layout pass to raise SizeChanged.
        Me_Sizechanged()
    End Sub

    ''' <summary>
    ''' Runs on mouse press rather than on a completed click, so keyboard activation of the button
    ''' does not close the form.
    ''' </summary>
    Private Sub Command4_ClickHandler() Handles Command4.PreviewMouseDown
        Command4_Click()
    End Sub

    Private Sub Command4_Click()
        If ERRORTRAP Then On Error GoTo MyErrorHandler

        'Closes form
        CloseForm()

        Exit Sub  'Avoids Error Catching routine which follows

MyErrorHandler:   '=====================================================
        SUBMESSAGE = "HelpMaster.Command4_Click"
        ' Logs only when an error was actually raised.
        If Err.Number Then ADDtoLOG()

    End Sub



    Private Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub

    Private Sub Form_Activate()
        If ERRORTRAP Then On Error Resume Next


        ' Any pending message flag is cleared each time this window gains focus.
        If MESSAGEACTIVE Then MESSAGEACTIVE = False

    End Sub

End Class
