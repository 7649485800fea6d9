Imports System.Printing
Imports System.Windows.Xps
Imports System.Data.OleDb
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class EventSetup
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set once the markup has loaded. InitializeComponent checks it first so that a second call
    ''' returns at once and does not load the XAML and run Connect again over the existing fields.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/RogaineSCORE;component/eventsetup.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    '''<summary>
    '''Connect
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Application.LoadComponent calls this once for each named element in eventsetup.xaml,
        ' passing that element's number and the element itself. Each number must match the field
        ' and type below, so adding, removing or reordering named elements in the XAML changes the
        ' numbering. Every branch returns straight after its assignment. CType throws
        ' InvalidCastException if the element in the XAML is not of the declared type. Because
        ' every field here is WithEvents, each assignment is also the moment VB attaches any
        ' Handles-clause handlers for that field.
        If (connectionId = 1) Then
            ' Number 1 is the root element, so WPFEventSetup ends up referring to this same window
            ' instance.
            Me.WPFEventSetup = CType(target,EventSetup)
            Return
        End If
        If (connectionId = 2) Then
            Me.MainGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.BackCanvas = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 4) Then
            ' The field named menu holds the Menu control whose items MnuGeneral, MnuSpecific and
            ' MnuReview are assigned next.
            Me.menu = CType(target,System.Windows.Controls.Menu)
            Return
        End If
        If (connectionId = 5) Then
            Me.MnuGeneral = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 6) Then
            Me.MnuSpecific = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.MnuReview = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 8) Then
            ' Label9 is a Canvas, not a Label, despite its name. Code that treats it as a Label
            ' will not compile, and changing its element in the XAML to a Label makes this cast
            ' fail.
            Me.Label9 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 9) Then
            Me.textBlock = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            ' Each Rect field takes the number just before one of the Click labels (12 with REF,
            ' 13 with COURSE, and so on up to 16 with SPREADSHEET). Numbers 10 to 19 therefore
            ' alternate between a Rectangle and a Label.
            Me.Rect12 = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 11) Then
            Me.ClickREF = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 12) Then
            Me.Rect13 = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 13) Then
            Me.ClickCOURSE = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 14) Then
            Me.Rect14 = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 15) Then
            Me.ClickCOMPETITORS = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 16) Then
            Me.Rect15 = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 17) Then
            Me.ClickPUNCH = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 18) Then
            Me.Rect16 = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 19) Then
            Me.ClickSPREADSHEET = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 20) Then
            Me.Label3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 21) Then
            ' Frame14, Frame5, Frame4, Frame13, Frame6 and Frame7 are
            ' System.Windows.Controls.Frame elements. Frame3, Frame2, Frame1, Frame8 and Frame12
            ' are Canvas elements. Code that moves children between them has to respect the type
            ' each one actually has.
            Me.Frame14 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 22) Then
            Me.label204 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 23) Then
            Me.List3 = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 24) Then
            Me.Frame5 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 25) Then
            Me.label209 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 26) Then
            ' RefTimeLabel is a Label, so it only displays text. Input for the reference time
            ' comes from the TextBox DTPicker2text, which follows shortly after.
            Me.RefTimeLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 27) Then
            Me.Frame3 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 28) Then
            Me.Frame3Text = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 29) Then
            ' DTPicker2text is a plain TextBox rather than a date or time picker. Whatever it
            ' holds arrives as unparsed text.
            Me.DTPicker2text = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.Command2 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 31) Then
            Me.Command3 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 32) Then
            Me.Command4 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 33) Then
            Me.Command5 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 34) Then
            Me.Frame2 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 35) Then
            Me.label206 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 36) Then
            Me.Label13 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 37) Then
            Me.Label14 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 38) Then
            ' TextHours and TextMinutes are both TextBoxes, so the duration reaches the rest of
            ' the class as two separate strings. Nothing in this method limits them to numbers or
            ' to any range.
            Me.TextHours = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 39) Then
            Me.TextMinutes = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 40) Then
            ' Button1 to Button4 and Command2 to Command15 are all System.Windows.Controls.Button.
            ' Their names do not follow the order of their numbers, so find a particular button by
            ' its field name, not by its position in this list.
            Me.Button1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 41) Then
            Me.Button2 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 42) Then
            Me.Button3 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 43) Then
            Me.Button4 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 44) Then
            Me.Frame4 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 45) Then
            Me.Frame4Text = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 46) Then
            Me.textBlock1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 47) Then
            Me.Check2 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 48) Then
            Me.textBlock2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 49) Then
            Me.Check13 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 50) Then
            Me.textBlock3 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 51) Then
            Me.Check4 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 52) Then
            Me.Frame13 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 53) Then
            Me.label201 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 54) Then
            Me.Label18 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 55) Then
            Me.Label19 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 56) Then
            Me.Label20 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 57) Then
            Me.Text4 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 58) Then
            Me.Label16 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 59) Then
            Me.Label17 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 60) Then
            Me.Command6 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 61) Then
            Me.Frame6 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 62) Then
            Me.Frame6Text = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 63) Then
            Me.Option3 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 64) Then
            Me.Option4 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 65) Then
            Me.Frame7 = CType(target,System.Windows.Controls.Frame)
            Return
        End If
        If (connectionId = 66) Then
            Me.Frame7Text = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 67) Then
            ' Label2 is a TextBlock, not a Label. Its text is set through Text rather than
            ' Content.
            Me.Label2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 68) Then
            ' Label5 is also a TextBlock, like Label2 and Label6.
            Me.Label5 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 69) Then
            Me.Text2 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 70) Then
            Me.Text7 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 71) Then
            Me.Frame1 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 72) Then
            Me.Frame1Text = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 73) Then
            ' Label6 is the third of the TextBlocks named as labels.
            Me.Label6 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 74) Then
            Me.Text1 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 75) Then
            Me.Command9 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 76) Then
            Me.Command10 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 77) Then
            Me.Command11 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 78) Then
            Me.Command12 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 79) Then
            Me.Check3 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 80) Then
            Me.Frame8 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 81) Then
            Me.Label11 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 82) Then
            Me.Label12 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 83) Then
            Me.List1 = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 84) Then
            Me.List2 = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 85) Then
            Me.Check5 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 86) Then
            Me.Frame12 = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 87) Then
            Me.Frame12_1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 88) Then
            Me.Option5 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 89) Then
            Me.Option6 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 90) Then
            ' Information is a TextBlock, so it shows text but cannot be edited by the user.
            Me.Information = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 91) Then
            Me.Command1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 92) Then
            Me.Command15 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 93) Then
            Me.EXITCommand = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 94) Then
            ' Text_0 to Text_15 are sixteen separate fields on consecutive numbers 94 to 109, not
            ' an array. Adding one more needs its own field, its own number and its own branch
            ' here.
            Me.Text_0 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 95) Then
            Me.Text_1 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 96) Then
            Me.Text_2 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 97) Then
            Me.Text_3 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 98) Then
            Me.Text_4 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 99) Then
            Me.Text_5 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 100) Then
            Me.Text_6 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 101) Then
            Me.Text_7 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 102) Then
            Me.Text_8 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 103) Then
            Me.Text_9 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 104) Then
            Me.Text_10 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 105) Then
            Me.Text_11 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 106) Then
            Me.Text_12 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 107) Then
            Me.Text_13 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 108) Then
            Me.Text_14 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 109) Then
            Me.Text_15 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 110) Then
            ' Text17 and Text6 come after Text_15 in numbering even though their names suggest
            ' otherwise. Numbering follows the markup, not the field names.
            Me.Text17 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 111) Then
            Me.Text6 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 112) Then
            ' Help is a TextBox with the highest number, 112. Any number above it falls through to
            ' the line below.
            Me.Help = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        ' Reached only when the number matches none of the branches above. No field is assigned
        ' and no exception is raised; the only effect is to mark the content as loaded.
        Me._contentLoaded = True
    End Sub
End Class
