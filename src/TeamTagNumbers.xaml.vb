' A WPF window class that prepares its working state when it loads and keeps its height
' proportional to its width. Form_Load resets the window's own flags and many shared values, then
' calls the list, printer and permanent-file loaders in a fixed order. It reads an optional
' AutoTag_Options.txt from PARENTPATH to choose the tags-per-team menu option and the live
' registration mode. It then wires a 100 ms dispatcher timer, finds the main window by name and
' scales the window by SCREENMAG. Me_Sizechanged uses the ratio captured during load to recompute
' the height whenever the width changes after loading.
Option Strict Off
Option Explicit On
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window
    ' THIS IS A WINDOW THAT IS SUPPOSED TO BE AT LEAST DIALOG MODELESS BUT PREFERABLY MODAL (True in show statement)

    Dim KeyCode As Integer
    Dim Button As Integer = 0 ' Left mouse button clicked
    Dim Shift As Integer = 0 ' no keyboard keys are pressed
    Dim X As Double ' X-position of mouse cursor
    Dim Y As Double ' Y_position of mouse cursor
    Public TagFileNotFound As Boolean
    Public AutoTagsUsed As Boolean
    Public KillQuestion As Boolean
    Public MakingPermanent As Boolean
    Public DataLoaded As Boolean
    Public NamesIncluded As Boolean
    Private OldTextIDcode As String
    Public NamesOptionsCalled As Boolean
    Private SearchText As String
    Private ThisTeamLine() As Integer
    Private TagFileOpened As Boolean
    Public PermFile As Boolean
    Private ExitUsed As Boolean
    Private LongList As Boolean
    Private UnusedList As Boolean
    Private LimitTo100 As Boolean
    Private EditNames As Boolean
    Private NUMSinTxt As Boolean
    Private CATSinTxt As Boolean
    Private CRSsinTxt As Boolean
    Private FirstColumnActive As Boolean
    Private LastColumnActive As Boolean
    Private NamesOptionsIgnored As Boolean
    Private AutoAssignUsed As Boolean
    Private NumEventCats As Integer
    Private NumEventCourses As Integer
    Private ActiveColName As String
    Public NUMBERtext As String
    Public NAMEStext As String
    Public CATStext As String
    Public COURSEtext As String
    Public FileSource As String
    Public CatColumn As String
    Public CourseColumn As String
    Public TeamColumn As String
    Public HandiColumn As String
    Public NumberColumn As Integer
    Public NameColumn As Integer
    Public PageNum As Integer

    ''' <summary>
    ''' Set in Form_Load to a fixed run of underscores.
    ''' </summary>
    Private NamesFillerLine As String
    Private PrintNames1() As String
    Private PrintNames2() As String
    Private FirstColumn As Integer
    Private LastColumn As Integer
    Private Line7 As String
    Private ShortName As String
    Private TextSaveName As String


    Public StartPage As Integer
    Public EndPage As Integer
    Public MaxNamesLen As Integer

    Private PermTagList() As String
    Private PermTagErrors() As String
    Private PrintTaggFile() As String

    Private CategoryFile() As String
    Private TempList() As String
    Private CourseFile() As String
    Private TagPrintQueue() As String
    Private CurrentPage As Integer

    Private CancelSort As Boolean

    Public Text1Hot As Boolean
    Private ShowText6 As Boolean
    Private Text6New As Boolean
    Public LineMaxLength As Integer
    Public FormName As String
    ''' <summary>
    ''' Kept as strings. Form_Load fills them with A4, Landscape, 40 lines, Lucida Console and size
    ''' 12 before LoadPrinterChoices runs.
    ''' </summary>
    Public FormPaperSize, FormOrientation, FormLinesPerPage, FormDefaultFont, FormFontSize As String

    Private CatMatches() As String
    Private CourseMatches() As String
    Private CatsWord As String
    Private CatReplacement As String
    Private CatCourseChoice As String
    Private HelpMessage As String
    Private FitNamesCaseControl As Integer
    Private SplitIndex, OrigIndex, NamesCount, TagsCount As Integer
    Private DesiredCount As Integer
    Private SplitList() As String
    Private PersonsNames() As String
    Private ThisPerson As String
    Private NewText6 As String
    Private FirstLine As String
    Private OrigLine As String
    Private ChangedLine As String
    Private Text1HotNumber As String
    Private LastText6 As String
    Public OriginalDupes As String
    Private SuppressErrors As Boolean
    Private ManualMode As Boolean
    Private RecordSize As Integer
    Public PrinterSettingsChanged As Boolean
    ''' <summary>
    ''' Created and given its Tick handler in AddHandlersInFormLoad. It is not started there.
    ''' </summary>
    Private Timer1 As System.Windows.Threading.DispatcherTimer
    Private HelpWindow As HelpDialog
    ''' <summary>
    ''' Held as Object, so members are reached by late binding, which Option Strict Off allows.
    ''' </summary>
    Private RogaineThing As Object
    Private HoldText4 As String
    Private Differences() As String
    Private AutoFile1 As String
    Private AutoFile2 As String
    Private LastText1 As String
    Private LoadedTagCount As Integer
    Private EmptyTagCount As Integer
    Private NextBlankLineUp As Integer
    Private NextBlankLineDown As Integer
    Private NextLoadedLineUp As Integer
    Private NextLoadedLineDown As Integer
    Private CurrentCount As Integer
    Private FirstTagInTeam As Boolean
    ''' <summary>
    ''' MyRatio, TitleHeight, ExtraHeight and FirstWidth are captured in Form_Load so that
    ''' Me_Sizechanged can rebuild the height from the current width.
    ''' </summary>
    Private MyRatio, TitleHeight, ExtraHeight, FirstHeight, FirstWidth As Double
    ''' <summary>
    ''' Stays False until the end of Form_Load, so size changes made earlier during loading are not
    ''' adjusted.
    ''' </summary>
    Private FormJustLoaded As Boolean
    Private BlankFlag As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Height = MyRatio * Width + TitleHeight + ExtraHeight * (Width / FirstWidth). For example,
    ''' with a 345 height and 510 width at load, MyRatio is (345 - 39) / 510 = 0.6. A SCREENMAG of
    ''' 1.2 makes the width 612, and the height becomes 0.6 * 612 + 39 = 406.2, since ExtraHeight is
    ''' 0.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            Dim FirstFormHeight As Double = MyRatio * Me.Width + TitleHeight
            Me.Height = FirstFormHeight + ExtraHeight * (Me.Width / FirstWidth)
        End If
    End Sub

    Public Sub Form_Load() Handles Me.Loaded

        ' TitleHeight is removed before the ratio is taken and added back in Me_Sizechanged, so
        ' only the client area scales with the width.
        TitleHeight = 39
        Dim HeightDiff As Double = 5
        FirstHeight = 340 + HeightDiff
        FirstWidth = Me.Width '510
        ' FormJustLoaded is still False here, so this change does not trigger the proportional
        ' resize.
        Me.Height = Me.Height + HeightDiff
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0 'from items in XAML not automatically resized
        TextBox1.ToolTip = "Type a Tag ID 0r team number here," & vbCrLf & "then press ENTER to search." & vbCrLf _
           & "You can go to a line, for example line 23, by typing line23 and pressing ENTER."
        Label10.ToolTip = "Type a Tag ID Or team number here," & vbCrLf & "then press ENTER to search."
        ' From here on, errors skip to the next statement. Err keeps the last error, which is
        ' logged by the check at the end of this method.
        If ERRORTRAP Then On Error Resume Next
        FormName = "Me"
        WINDOWMESSAGE = "TeamTagNumbers. "
        MAINMESSAGE = "Form Load."
        NamesFillerLine = "___________________________________________________________________________________________________"
        PRINTDEBUG = False

        '********************************************
        '        SELECT THE FILE TO BE USED
        TagFileNotFound = False
        FileSource = "TagNums.txt"
        ' TeamNotNumbers is True while ReadPermanentList, LoadListBoxes and LoadPrinterChoices
        ' run, and is set to False afterwards.
        TeamNotNumbers = True

        ' The shared tag arrays are cut back to one element before anything is read into them.
        ReDim TAGGFILE(0)
        ReDim ORIGTAGFILE(0)


        ReadPermanentList()

        ' Records this window as the open and calling form for code that works through the shared
        ' variables.
        RogaineID.OpenForm = Me.Name
        CALLINGFORM = Me

        STATECOUNTER = 0
        TagInPlace = False
        EditNames = False
        LoadListBoxes()
        ExitUsed = False
        PermFile = False
        AutoTagsUsed = False
        ReDim ALLOCATED(0)
        KillQuestion = False
        NamesOptionsCalled = False
        MakingPermanent = False
        Command3.Content = ""
        Text4.Text = ""
        StartPage = 1
        EndPage = 999


        ReDim PRINTERLIST(0)

        FormPaperSize = "A4"
        FormOrientation = "Landscape"
        FormLinesPerPage = "40"
        FormDefaultFont = "Lucida Console"
        FormFontSize = "12"
        MaxNamesLen = 60
        LoadPrinterChoices()

        TeamNotNumbers = False
        Command4.Content = "ERASE ALL TEAM NUMBERS"
        Command4.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(208, 192, 206))
        '***************************************************************************************************

        MnuONETagPerPerson.IsChecked = True
        LiveRegistration = False

        DesiredCount = 0

        ' READ AUTO-TAG SETTINGS FILE, IF CAN BE FOUND.
        Dim TempLine As String = ""
        AutoFile1 = ""
        AutoFile2 = ""
        ' Dir returns the file name when the file exists in PARENTPATH. Otherwise the whole block
        ' is skipped, and the defaults set above remain: DesiredCount 0, one tag per person
        ' checked, and LiveRegistration False.
        Dim TempFile As String = Dir(PARENTPATH & "\AutoTag_Options.txt")
        If TempFile = "AutoTag_Options.txt" Then
            Dim TagFilNum1 As Integer = FreeFile()
            FileOpen(TagFilNum1, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Input)
            ' The first line is kept in AutoFile1. If the file has only one line, TempLine keeps
            ' that text, so AutoFile2 copies it and the count is chosen from it.
            If Not EOF(TagFilNum1) Then TempLine = LineInput(TagFilNum1)
            AutoFile1 = TempLine
            If Not EOF(TagFilNum1) Then TempLine = LineInput(TagFilNum1)
            AutoFile2 = TempLine
            ' This is a case-insensitive substring test checked in order, so "ONE" wins over the
            ' later words. For example, "NONE" contains "ONE" and gives DesiredCount 1. THREE
            ' keeps the one-tag-per-person option checked. Any other text selects the don't-count
            ' option with DesiredCount 0.
            If InStr(1, TempLine, "ONE", vbTextCompare) Then
                MnuONETagPerTeam.IsChecked = True
                DesiredCount = 1
                MnuONETagPerPerson.IsChecked = False
            ElseIf InStr(1, TempLine, "TWO", vbTextCompare) Then
                MnuTWOTagsPerTeam.IsChecked = True
                DesiredCount = 2
                MnuONETagPerPerson.IsChecked = False
            ElseIf InStr(1, TempLine, "THREE", vbTextCompare) Then
                MnuONETagPerPerson.IsChecked = True
                DesiredCount = 3
            Else
                MnuDontCount.IsChecked = True
                DesiredCount = 0
                MnuONETagPerPerson.IsChecked = False
            End If
            ' Cleared so that a missing third line cannot reuse the second line's text in the
            ' LiveRegistration test.
            TempLine = ""
            If Not EOF(TagFilNum1) Then TempLine = LineInput(TagFilNum1)
            If InStr(1, TempLine, "LiveRegistration", vbTextCompare) Then
                MnuTagsDirect.IsChecked = True
                LiveRegistration = True
            End If
            FileClose(TagFilNum1)

        End If

        NamesCreated = False
        LATESTNAMESDATE = ""

        CancelSort = False

        TagFromReader = False
        LoadTagLine = False


        LastTagRead = ""
        ReDim CatMatches(0)
        ReDim CourseMatches(0)

        LineMaxLength = 0

        ' Each separator is written between angle brackets, and the spaces between the bracketed
        ' entries only aid reading.
        NAMESEPARATORS = "<,>  < and >  <&>  < AND > " 'ADDED INSERTED SPACES FOR LAYOUT

        ReadPermanentFile()
        ' ReadPermanentFile runs before FirstLoad, and both run after the auto-tag settings and
        ' the reset values above are in place.
        FirstLoad()

        AddHandlersInFormLoad()

        ' navigate the tree to get access to the main window
        For Each wnd As Object In Application.Current.Windows
            ' Name is read through late binding on Object. If more than one window matches, the
            ' last match in the collection is kept.
            If wnd.Name = "WPFRogaineID" Then RogaineThing = wnd
        Next

        ' Set before the width is scaled, so the size change from SCREENMAG goes through the ratio
        ' in Me_Sizechanged.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
        ' In live registration mode the height is also recomputed directly, without waiting for
        ' the SizeChanged event.
        If LiveRegistration Then Me_Sizechanged()

        SUBMESSAGE = "TeamTagNumbers.Loaded"

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    ''' <summary>
    ''' Builds the timer that Timer1_Tick is attached to. Starting it is left to other code.
    ''' </summary>
    Private Sub AddHandlersInFormLoad()
        ' TIMER
        Timer1 = New System.Windows.Threading.DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(100)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick

    End Sub
End Class
