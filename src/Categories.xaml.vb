' Provides a WPF window for editing the category list kept in Categories.txt under PARENTPATH,
' where each entry is a name plus a comma list of other names it also qualifies for, held in
' CatLines as "Name,Other,...<tab>color". Sixteen paired text boxes show a scrolling slice of
' CatLines, with row i showing entry ScrollValue+i. Typed edits, arrow keys, the wheel, drag and
' drop and the insert/delete menus all rewrite CatLines through SplitCatLine and MakeCatLine,
' which share FirstText, SecondText, ColorText and CatIndex as working state. CatLinesOld holds
' the last loaded or saved copy, and edit routines finish by calling SaveButtonState, which diffs
' the two arrays to show or hide the Save and Preview controls. Saving writes CatLines without
' colors, and a second screen lists archived .ach events and can load their category section in
' place.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
''' <summary>
''' The fields below are shared working state: most routines take their inputs from them (Index,
''' CatIndex, Shift, KeyCode, FirstText and so on) rather than from arguments, so callers set them
''' before each call.
''' </summary>
Public Class Categories

    Private CaughtText$ 'Text caught when a drag and drop begins 
    Private OldText1$   'Temp storage for Text for drag and drop
    Private CatLines$() 'storage for categories (as they appear in Categories.txt)
    ''' <summary>
    ''' Baseline copy of CatLines as last loaded or saved; CheckforChanges diffs against it, and
    ''' SaveCats and both loaders refill it.
    ''' </summary>
    Private CatLinesOld$()
    ''' <summary>
    ''' Full copy of CatLines taken just before a menu delete, so the UNDO label can put the whole
    ''' list back.
    ''' </summary>
    Private CatLinesHold$()
    ''' <summary>
    ''' Lines of the "&lt;&lt;Categories.txt&gt;&gt;" section read from an archive file; entry 0
    ''' holds that header line itself.
    ''' </summary>
    Private ArchList$()
    Private TextCaught As Boolean  'True when a Drag and drop operation begins
    Private CatsChanged As Boolean  'True when something changed in the Categories file
    Private ExitUsed As Boolean 'True when FORM_DEACTIVATE initiates an EXIT
    ''' <summary>
    ''' Default box background as "&amp;H" followed by two hex digits each for alpha, red, green and
    ''' blue; it is also the color part written into every fresh line.
    ''' </summary>
    Private OldText1BackColor$
    Private TextIndex%  'The current index, used in inserting and deleting
    Private LastTextIndex%
    ''' <summary>
    ''' CatLines position of the line where a left-button drag began (ScrollValue plus the row).
    ''' </summary>
    Private MouseDownIndex%
    ''' <summary>
    ''' CatLines position of a drop target in the list column; Label1_Click uses it to undo that
    ''' drop.
    ''' </summary>
    Private MouseUpIndex%
    Private CatIndex%   'Top index+Scrollvalue to identify CatLines(Index) 
    Private Text1Leave$ 'The text upon leaving a Text1 box
    Private FirstText$  'The contents to the left of the comma
    Private SecondText$  'The contents to the right of the comma
    Private ColorText$  'The color of the text box (in hex ReadingOrder)
    Private CatFileName$    'the name of the category file (Categories.txt for example)
    Private ExistingList$() 'used to build a list of stored toss templates
    Private SaveList$()
    Private ScrollValue% 'the vscroll1.value
    Private ListPlace% 'used to identify position in a list
    Private Index%      'index sent from the calling control
    ''' <summary>
    ''' 1 when a text box press counts as a left click, else 0; only 1 starts a drag, insert or
    ''' delete.
    ''' </summary>
    Private Button%
    ''' <summary>
    ''' 0 for no modifier, 1 for Shift, 2 for Ctrl (Ctrl wins when both are held); the arrow keys
    ''' only act at 0.
    ''' </summary>
    Private Shift%
    Private UndoSource$ 'Source of recent change
    Private HoldText1$
    ''' <summary>
    ''' The target row's list text before a drop, restored by the drag-and-drop undo.
    ''' </summary>
    Private HoldText2$
    ''' <summary>
    ''' Old and new names used by MouseupText1 to rename or remove a name inside other lines' lists.
    ''' </summary>
    Private OldText$
    Private NewText$
    Private ArchFileName$
    Private ThisFile$
    Private UndoValid As Boolean    'Can the change be undone?
    Private DeleteUsed As Boolean
    Private InsertUsed As Boolean
    Private MouseIsDown As Boolean
    ''' <summary>
    ''' Slots 1 to 16 hold the name boxes AText_0 to AText_15 (slot = suffix + 1, matching
    ''' GetIndex); Text2 holds the list boxes BText_0 to BText_15 the same way.
    ''' </summary>
    Private Text1(17) As TextBox
    Private Text2(17) As TextBox
    ''' <summary>
    ''' Pointer positions relative to the Textboxes panel: X1/Y1 at the press, X2/Y2 at the latest
    ''' move or release.
    ''' </summary>
    Private X1Loc#
    Private Y1Loc#
    Private X2Loc#
    Private Y2Loc#
    ''' <summary>
    ''' Height-to-width ratio of the design size (520/570), kept so resizing preserves the shape.
    ''' </summary>
    Private MyRatio#
    ''' <summary>
    ''' CatLines position under the pointer during a drag; a drop into the name column moves the
    ''' dragged line here.
    ''' </summary>
    Private MouseMoveIndex%
    ''' <summary>
    ''' Change report built by CheckforChanges; entry 0 is unused, so an upper bound of 0 means no
    ''' change.
    ''' </summary>
    Private LineDiffs$()
    Private KeyCode As Key
    ''' <summary>
    ''' Set by CloseForm so Text1_LostFocus stops rewriting lines while the window is shutting down.
    ''' </summary>
    Private ExternalClose As Boolean
    ''' <summary>
    ''' Set at the end of loading; until then Me_Sizechanged leaves the height alone.
    ''' </summary>
    Private FormJustLoaded As Boolean

    ''' <summary>
    ''' Turns a wheel notch into an Up or Down arrow press with no modifier and runs the same
    ''' handler the name boxes use; a zero Index becomes 1 so the handler has a real row. KeyCode is
    ''' reset afterwards so a later call does not see a stale key.
    ''' </summary>
    Private Sub Mouse_Wheel(sender As Object, e As MouseWheelEventArgs) Handles MyBase.MouseWheel
        If Index = 0 Then Index = 1
        KeyCode = Key.Up
        If e.Delta < 0 Then KeyCode = Key.Down
        Shift = 0
        Text1_KeyDown()
        KeyCode = Key.None
    End Sub

    ''' <summary>
    ''' Once loading has finished, every size change forces the height to 1.02 times the design
    ''' ratio times the width, e.g. a width of 500 gives a height of about 465.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then Height = 1.02 * MyRatio * Width
    End Sub

    ''' <summary>
    ''' Save: normalize each line, squeeze out blank and malformed lines, then write the file; the
    ''' order matters because SaveCats writes CatLines exactly as it finds them.
    ''' </summary>
    Private Sub Command1_Click() Handles Command1.Click
        Label1.Visibility = Visibility.Hidden            'Turn off the UNDO options
        CheckTextBoxes()            'Make sure textboxes are properly formatted
        PackCatLines()              'Make sure CatLines are sequential
        SaveCats()      'Save the categories list in CatLines
    End Sub

    ''' <summary>
    ''' Captures whether the archive screen is showing before ExitCheck hides it, so there the
    ''' button acts as CANCEL and returns to the editor instead of closing the window.
    ''' </summary>
    Private Sub Command2_Click() Handles Command2.Click  'Exit button
        Dim ArchiveScreen As Boolean = (Frame2.Visibility = Visibility.Visible)
        ExitCheck()          'Check to make sure saving changes is desired
        If RogaineID.QuitButton And Not ArchiveScreen Then Me.Close()
    End Sub

    ''' <summary>
    ''' Either leaves the archive screen or, on the editor, asks whether to save. QuitButton ends
    ''' False only when the user cancels, which tells Command2_Click not to close. After a Yes or No
    ''' both arrays are emptied and ExitUsed is set, so Form_Unload does not ask a second time.
    ''' </summary>
    Private Sub ExitCheck()
        If ERRORTRAP Then On Error Resume Next
        RogaineID.QuitButton = True
        If Frame2.Visibility = Visibility.Visible Then      'Then we are out of the LOAD SCREEN
            Command1.Visibility = Visibility.Visible
            Command2.Content = "EXIT"
            Command2.ToolTip = "Closes the window. You will be asked to save any changes."
            Label1.Visibility = Visibility.Hidden
            Command3.Content = "RELOAD"
            Command3.ToolTip = "Re-loads the last-saved information."
            Combo1.Items.Clear()
            Frame2.Visibility = Visibility.Hidden
        Else        'Normal behavior - saving original form
            ' Normalizing and packing first keeps differences of spacing or empty entries from
            ' being reported as changes.
            CheckTextBoxes()            'Make sure textboxes are properly formatted
            PackCatLines()              'Make sure CatLines are sequential
            CheckforChanges()           'Check for changes
            If CatsChanged Then     'TEST FOR CHANGES CODE
                MESSAGEACTIVE = True
                Reply = MsgBox("Do you want to save changes?", vbYesNoCancel, "CHANGES MADE to Categories.")
                If Reply = vbCancel Then
                    RogaineID.QuitButton = False
                    Exit Sub
                ElseIf Reply = vbYes Then
                    Command1_Click()            'Save the categories only.
                End If
            End If
            CatsChanged = False
            Label1.Visibility = Visibility.Hidden
            Command3.Content = "RELOAD"
            Command3.ToolTip = "Re-loads the last-saved information."
            ' The arrays are emptied only after the save decision, since Command1_Click needs
            ' their contents.
            ReDim CatLines(0)
            ReDim CatLinesOld(0)
            ExitUsed = True
            SUBMESSAGE = "Categories.ExitCheck"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Runs the save prompt unless ExitCheck already ran, then, when TEXTVISIBLE is set, points the
    ''' text window's LastWindow at the main window and closes any open text window.
    ''' </summary>
    Private Sub Form_Unload() Handles MyBase.Closed
        If ERRORTRAP Then On Error Resume Next
        If Not ExitUsed Then ExitCheck()
        ExitUsed = False
        On Error Resume Next
        If TEXTVISIBLE Then
            For Each obj As Window In Application.Current.Windows
                If obj.Name = "WPFRogaineID" Then TEXT_WINDOW.LastWindow = obj
            Next obj
        End If
        MAINMESSAGE = "EVENTSETUP"
        RogaineID.OpenForm = ""
        For Each form In Application.Current.Windows
            If form.Name = "WPFTextWindow" Then form.Close()
        Next form

        SUBMESSAGE = "Categories.Form_Unload"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Lets another window close this editor; the flag keeps focus loss during shutdown from
    ''' editing CatLines while ExitCheck prompts.
    ''' </summary>
    Public Sub CloseForm()
        ExternalClose = True
        ExitCheck()
    End Sub

    ''' <summary>
    ''' Acts as LOAD on the archive screen and RELOAD on the editor; a reload rereads Categories.txt
    ''' and discards unsaved edits without asking.
    ''' </summary>
    Private Sub Command3_Click() Handles Command3.Click
        If ERRORTRAP Then On Error Resume Next
        If Frame2.Visibility = Visibility.Visible Then      'Then this is the ARCHIVE LIST screen
            ArchFileName = Combo1.Items(Combo1.SelectedIndex).ToString
            Command1.Visibility = Visibility.Visible
            Command2.Content = "EXIT"
            Command2.ToolTip = "Closes the window. You will be asked to save any changes."
            Label1.Visibility = Visibility.Hidden
            Command3.Content = "RELOAD"
            Command3.ToolTip = "Re-loads the last-saved information."
            Frame2.Visibility = Visibility.Hidden
            ' An empty selection leaves the current list in place.
            If ArchFileName <> "" Then ArchiveCatsLoad()
            SaveButtonState()
        Else                'This is the normal reload, not the archived reload
            Label1.Visibility = Visibility.Hidden
            TextCaught = False
            CatFileName = "Categories.txt"
            LoadCategories()
            SaveButtonState()
            SUBMESSAGE = "Categories.Command3_Click"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Runs the exit path when the window loses activation, unless TEXTHOT is set. If the user
    ''' cancelled, CatsChanged is still True and the window takes focus back.
    ''' </summary>
    Private Sub Form_Deactivate()
        If ERRORTRAP Then On Error Resume Next
        If TEXTHOT Then Exit Sub
        Command2_Click()
        ExitUsed = True
        If CatsChanged Then 'IF action was canceled
            Me.Focus()
        Else        'Return to other work
            SUBMESSAGE = "Categories.Form_Deactivate"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Clears the flag raised before each message box once this window is active again.
    ''' </summary>
    Private Sub Categories_Activated() Handles MyBase.Activated
        If MESSAGEACTIVE Then MESSAGEACTIVE = False
    End Sub

    ''' <summary>
    ''' Records which row was pressed and where, relative to the Textboxes panel, then hands off to
    ''' Text1_MouseDown; these coordinates later decide the drop target.
    ''' </summary>
    Private Sub TextBox_Mousedown(sender As Object, e As MouseButtonEventArgs)
        If ERRORTRAP Then On Error Resume Next
        Index = GetIndex(sender)
        Button = 0
        Select Case e.ButtonState
            Case e.LeftButton : Button = 1
            Case e.RightButton
            Case e.MiddleButton
            Case e.XButton1
            Case e.XButton2
        End Select
        Dim myText$ = sender.Name.ToString
        Dim myPoint As Point
        myPoint = e.GetPosition(Textboxes)
        X1Loc = myPoint.X
        Y1Loc = myPoint.Y
        Text1_MouseDown()
        SUBMESSAGE = "Categories.TextBox_Mousedown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Only tracks the pointer while a drag is under way, which Text1_MouseDown signals through
    ''' MouseIsDown.
    ''' </summary>
    Private Sub TextBox_Mousemove(sender As Object, e As MouseEventArgs)
        Dim myPoint As Point = e.GetPosition(Textboxes)
        If ERRORTRAP Then On Error Resume Next
        If Not MouseIsDown Then Exit Sub
        Y2Loc = myPoint.Y
        X2Loc = myPoint.X
        Text1_MouseMove()
        SUBMESSAGE = "Categories.TextBox_Mousemove"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Ends the drag before Text1_MouseUp runs, so no later move events highlight rows.
    ''' </summary>
    Private Sub TextBox_Mouseup(sender As Object, e As MouseEventArgs)
        If ERRORTRAP Then On Error Resume Next
        Dim myPoint As Point = e.GetPosition(Textboxes)
        X2Loc = myPoint.X
        Y2Loc = myPoint.Y
        MouseIsDown = False
        Text1_MouseUp()
        SUBMESSAGE = "Categories.TextBox_Mouseup"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Text1_KeyDown reads Index, Shift and KeyCode from fields rather than arguments, so they are
    ''' set here first.
    ''' </summary>
    Private Sub TextBox_Keydown(sender As Object, e As KeyEventArgs)
        If ERRORTRAP Then On Error Resume Next
        Index = GetIndex(sender)
        Shift = 0

        If Keyboard.IsKeyDown(Key.LeftShift) Or
        Keyboard.IsKeyDown(Key.RightShift) Then Shift = 1
        ' Checked after Shift, so holding both counts as Ctrl.
        If Keyboard.IsKeyDown(Key.LeftCtrl) Or
        Keyboard.IsKeyDown(Key.RightCtrl) Then Shift = 2
        KeyCode = e.Key
        Text1_KeyDown()
        SUBMESSAGE = "Categories.TextBox_Keydown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Clears the modifier so a later mouse press is not read as a Shift- or Ctrl-click.
    ''' </summary>
    Private Sub TextBox_Keyup(sender As Object, e As KeyEventArgs)
        Shift = 0
    End Sub

    ''' <summary>
    ''' Records the row and its CatLines position and enables the insert/delete menu, which acts on
    ''' CatIndex.
    ''' </summary>
    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs)
        If ERRORTRAP Then On Error Resume Next
        Index = GetIndex(sender)
        MnuInsertDelete.IsEnabled = True
        CatIndex = ScrollValue + Index
        Text1_GotFocus()
        SUBMESSAGE = "Categories.TextBox_GotFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As EventArgs)
        If ERRORTRAP Then On Error Resume Next
        Index = GetIndex(sender)
        Text1_LostFocus()
        SUBMESSAGE = "Categories.TextBox_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Row number from a box name: the digits after the underscore plus one, so "AText_3" gives 4
    ''' (InStr finds "_" at 6 and Right takes "3"). A name without an underscore or with a non-digit
    ''' suffix gives 0.
    ''' </summary>
    Private Function GetIndex(sender) As Integer
        Dim sName$ = sender.Name.ToString
        Dim myPos% = 0
        If ERRORTRAP Then On Error Resume Next
        myPos = InStr(sName, "_")
        If myPos = 0 Then Return 0  'Non-pattern name
        Dim MySec$ = Right(sName, Len(sName) - myPos)
        If IsInteger(MySec) Then    'It is valid
            Return Val(MySec) + 1   '+ 1 to compensate for Left(0) = Label
        Else
            Return 0
        End If
        SUBMESSAGE = "Categories.Function GetIndex"
        If Err.Number <> 0 Then ADDtoLOG()
    End Function

    ''' <summary>
    ''' True only for a non-empty string made entirely of digits; signs, spaces and decimal points
    ''' give False.
    ''' </summary>
    Private Function IsInteger(ByVal Value As String) As Boolean
        If ERRORTRAP Then On Error Resume Next
        If Value = "" Then Return False
        For Each ch As Char In Value
            If Char.IsDigit(ch) = False Then Return False
        Next
        Return True
        SUBMESSAGE = "Categories.Function IsInteger"
        If Err.Number <> 0 Then ADDtoLOG()
    End Function

''' <summary>
''' Sets the design size, records the shape ratio, then shrinks to 85 percent and later scales the
''' width by SCREENMAG; the ratio is taken before scaling so Me_Sizechanged keeps the design shape.
''' </summary>
Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Loaded
    MAINMESSAGE = "Categories"
    If ERRORTRAP Then On Error Resume Next
    Width = 570 : Height = 520
    MyRatio = Height / Width
    Width *= 0.85 : Height *= 0.85
    ReDim CatLines(0), CatLinesOld(0), LineDiffs(0)
    TextCaught = False
    ' The first name box's background becomes the default color string used in every line and
    ' every reset.
    MYBRUSH = AText_0.Background     'read the existing background color
    OldText1BackColor = String.Format("&H{0:X2}{1:X2}{2:X2}{3:X2}", MYBRUSH.Color.A, MYBRUSH.Color.R, MYBRUSH.Color.G, MYBRUSH.Color.B)
    ColorText = OldText1BackColor
    CatFileName = "Categories.txt"    'If no category file is requested, outputs to Categories.txt
    ReDim ExistingList(1), SaveList(1)
    Text1(1) = AText_0
    Text1(2) = AText_1
    Text1(3) = AText_2
    Text1(4) = AText_3
    Text1(5) = AText_4
    Text1(6) = AText_5
    Text1(7) = AText_6
    Text1(8) = AText_7
    Text1(9) = AText_8
    Text1(10) = AText_9
    Text1(11) = AText_10
    Text1(12) = AText_11
    Text1(13) = AText_12
    Text1(14) = AText_13
    Text1(15) = AText_14
    Text1(16) = AText_15
    Text2(1) = BText_0
    Text2(2) = BText_1
    Text2(3) = BText_2
    Text2(4) = BText_3
    Text2(5) = BText_4
    Text2(6) = BText_5
    Text2(7) = BText_6
    Text2(8) = BText_7
    Text2(9) = BText_8
    Text2(10) = BText_9
    Text2(11) = BText_10
    Text2(12) = BText_11
    Text2(13) = BText_12
    Text2(14) = BText_13
    Text2(15) = BText_14
    Text2(16) = BText_15
    ' All 16 rows share the same handlers; they tell rows apart only through GetIndex on the
    ' sender's name.
    For i = 1 To 16
        AddHandler Text1(i).PreviewMouseDown, AddressOf TextBox_Mousedown
        AddHandler Text1(i).PreviewMouseMove, AddressOf TextBox_Mousemove
        AddHandler Text1(i).PreviewMouseUp, AddressOf TextBox_Mouseup
        AddHandler Text1(i).PreviewKeyDown, AddressOf TextBox_Keydown
        AddHandler Text1(i).PreviewKeyUp, AddressOf TextBox_Keyup
        AddHandler Text1(i).GotFocus, AddressOf TextBox_GotFocus
        AddHandler Text1(i).LostFocus, AddressOf TextBox_LostFocus
        AddHandler Text2(i).LostFocus, AddressOf Text2_LostFocus
        AddHandler Text2(i).KeyDown, AddressOf Text2_KeyDown
        Text1(i).ToolTip = "Enter a NAME for a category here. The order down the page determines the order in the RESULTS printout."
        Text2(i).ToolTip = "Enter other eligible categories here. For example, a Vet may also be eligible for Open."
    Next i
    AddHandler VScroll1.Scroll, AddressOf VScroll1_Scroll
    ' LoadCategories resets ScrollValue and the scrollbar itself, so it can run before the
    ' remaining fields are set.
    LoadCategories()            'Load categories.txt at startup
    ScrollValue = 0
    ExitUsed = False
    TextIndex = 1
    DeleteUsed = False
    InsertUsed = False
    If TEXTVISIBLE Then TEXT_WINDOW.LastWindow = Me
    Command3.ToolTip = "Re-loads the last-saved information."
    MouseIsDown = False
    ' From here on Me_Sizechanged enforces the ratio, including for the SCREENMAG width change
    ' just below.
    FormJustLoaded = True
    Width *= CDbl(SCREENMAG)
    SUBMESSAGE = "Categories.Form1_Load"
    If Err.Number <> 0 Then ADDtoLOG()
End Sub

    ''' <summary>
    ''' Undo label: reverses the last delete, insert or drag-and-drop named by UndoSource. A delete
    ''' copies CatLinesHold back whole; an insert removes the blank line at CatIndex again, which
    ''' relies on CatIndex still pointing at it.
    ''' </summary>
    Private Sub Label1_Click() Handles Label1.MouseDown
        If ERRORTRAP Then On Error Resume Next
        Dim FirstPart$, SecondPart$, CatLength%, ThisLine$

        If UndoSource = "Delete" Then
            ReDim CatLines(UBound(CatLinesHold))
            If UBound(CatLinesHold) > 0 Then
                For i = 1 To UBound(CatLinesHold)
                    CatLines(i) = CatLinesHold(i)
                Next i
                LoadTextBoxes()
            End If
        ElseIf UndoSource = "Insert" Then           'Restores catlines to original condition (before insertion)
            DeleteSpace()
        ElseIf UndoSource = "Dropped" Then

        ElseIf UndoSource = "DragDrop" Then     'Restores catlines to original condition (before drag and drop)
            ' Rebuilds the drop target line as its name plus the list text saved before the drop,
            ' keeping everything after the tab; a line with no comma is left as it is.
            CURRENT_LINE = CatLines(MouseUpIndex)
            CatLength = InStr(1, CURRENT_LINE, ",")
            If CatLength = 0 Then Exit Sub
            FirstPart = Microsoft.VisualBasic.Left(CURRENT_LINE, CatLength - 1)     'extract catlist for further processing
            StripToTab()            'Keep the same CatCode
            ThisLine = CURRENT_LINE
            CatLines(MouseUpIndex) = FirstPart & HoldText2 & vbTab & ThisLine
            LoadTextBoxes()     'load text data into textboxes
        End If
        Label1.Visibility = Visibility.Hidden
        SaveButtonState()
        SUBMESSAGE = "Categories.Label1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Snapshots CatLines into CatLinesHold before removing the line at CatIndex, so the undo can
    ''' restore it. OldText takes OldText1 and NewText is emptied so the removed name counts as
    ''' deleted.
    ''' </summary>
    Private Sub MnuDELETE_Click() Handles MnuDELETE.Click
        If ERRORTRAP Then On Error Resume Next
        UndoSource = "Delete"
        UndoValid = True
        Label1.Visibility = Visibility.Visible
        Label1.Content = " UNDO" & vbNewLine & "DELETE" & vbNewLine & " LINE "
        HoldText1 = CatLines(MouseDownIndex)
        ReDim CatLinesHold(UBound(CatLines))
        If UBound(CatLines) > 0 Then
            For i = 1 To UBound(CatLines)
                CatLinesHold(i) = CatLines(i)
            Next i
        End If
        DeleteSpace()
        DeleteUsed = True
        OldText = OldText1 : NewText = ""
        SaveButtonState()
        SUBMESSAGE = "Categories.MnuDELETE_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Opens a blank line at CatIndex, pushing that line and all below it down one.
    ''' </summary>
    Private Sub MnuINSERT_Click() Handles MnuINSERT.Click
        TextCaught = False
        UndoSource = "Insert"
        UndoValid = True
        Label1.Visibility = Visibility.Visible
        Label1.Content = " UNDO" & vbNewLine & "INSERT" & vbNewLine & " SPACE "
        InsertSpace()
        InsertUsed = True
    End Sub

    ''' <summary>
    ''' Replaces the whole list with the single "(none)" line; the ReDim without Preserve discards
    ''' the entries the loop blanks.
    ''' </summary>
    Private Sub MnuNoCategories_Click() Handles MnuNoCategories.Click
        Dim i% = 0
        If Err.Number <> 0 Then ADDtoLOG()
        For i = 1 To UBound(CatLines)
            Dim CatLine$ = CatLines(i)
            CatLines(i) = vbTab & OldText1BackColor
        Next i
        ScrollValue = 0
        VScroll1.Value = 0
        ReDim CatLines(1)
        CatLines(1) = "(none)" & vbTab & OldText1BackColor
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.MnuNoCategories_Click"
        If ERRORTRAP Then On Error Resume Next
    End Sub

    ''' <summary>
    ''' Replaces the list with the built-in set of 13 entries plus a trailing blank line, the same
    ''' set LoadCategories shows when the file is missing; an entry such as "MV,M" means MV also
    ''' qualifies for M.
    ''' </summary>
    Private Sub MnuStandardDefaults_Click() Handles MnuStandardDefaults.Click
        Dim i%
        If ERRORTRAP Then On Error Resume Next
        For i = 2 To UBound(CatLines)
            CatLines(i) = vbTab & OldText1BackColor
        Next i
        ScrollValue = 0
        VScroll1.Value = 0
        ' The ReDim without Preserve discards the entries blanked above.
        ReDim CatLines(14)
        CatLines(1) = "(none)" & vbTab & OldText1BackColor
        CatLines(2) = "M" & vbTab & OldText1BackColor
        CatLines(3) = "MV,M" & vbTab & OldText1BackColor
        CatLines(4) = "MSV,MV,M" & vbTab & OldText1BackColor
        CatLines(5) = "W" & vbTab & OldText1BackColor
        CatLines(6) = "WV,W" & vbTab & OldText1BackColor
        CatLines(7) = "WSV,WV,W" & vbTab & OldText1BackColor
        CatLines(8) = "X" & vbTab & OldText1BackColor
        CatLines(9) = "XV,X" & vbTab & OldText1BackColor
        CatLines(10) = "XSV,XV,X" & vbTab & OldText1BackColor
        CatLines(11) = "J" & vbTab & OldText1BackColor
        CatLines(12) = "F" & vbTab & OldText1BackColor
        CatLines(13) = "UV" & vbTab & OldText1BackColor
        CatLines(14) = "" & vbTab & OldText1BackColor
        Command1.Visibility = Visibility.Visible
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.MnuStandardDefaults_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Same bookkeeping as TextBox_GotFocus, plus TextIndex, which the arrow handling moves from.
    ''' </summary>
    Private Sub Text1_GotFocus()
        If ERRORTRAP Then On Error Resume Next
        TextIndex = Index
        MnuInsertDelete.IsEnabled = True
        CatIndex = ScrollValue + Index
        SUBMESSAGE = "Categories.Text1_GotFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Arrow keys with no modifier commit the current row and move focus one row, scrolling when
    ''' focus is already at the top or bottom box; Enter only commits the row.
    ''' </summary>
    Private Sub Text1_KeyDown()
        If ERRORTRAP Then On Error Resume Next
        If KeyCode = Key.Up And Shift = 0 Then  'Cursor moved UP
            CatIndex = Index + ScrollValue
            ' Clamp so CatIndex never points past the last line, e.g. Index 5 with ScrollValue 10
            ' and 12 lines sets ScrollValue to 7 and CatIndex to 12.
            If CatIndex > UBound(CatLines) Then
                ScrollValue = UBound(CatLines) - Index
                CatIndex = Index + ScrollValue
            End If
            Text1_LostFocus()
            If TextIndex > 1 Then   'If we aren't at the Top Line
                TextIndex -= 1
                If Text1(TextIndex).IsEnabled Then
                    Text1(TextIndex).SelectAll()
                    ' SelectAll then Select(0,0) leaves the caret at the start with nothing
                    ' selected.
                    Text1(TextIndex).Select(0, 0)
                    Text1(TextIndex).Focus()
                End If
            Else
                ' At the top box the view scrolls up one line instead, unless it already shows the
                ' start.
                If ScrollValue > 0 Then     'we weren't at Top Line
                    ScrollValue -= 1
                    If VScroll1.Value > 1 Then VScroll1.Value -= 1
                    LoadTextBoxes()
                End If
            End If
        ElseIf KeyCode = Key.Down And Shift = 0 Then    'Cursor moved DOWN
            ' At the last line a non-empty row gets a fresh line appended so the cursor can move
            ' onto it; an empty last row stops here, so empty lines cannot pile up.
            If Index + ScrollValue >= UBound(CatLines) Then        'At the bottom row
                ScrollValue = UBound(CatLines) - Index
                If Text1(Index).Text <> "" Then
                    ReDim Preserve CatLines(UBound(CatLines) + 1) : CatLines(UBound(CatLines)) = BYTE9 & vbTab & OldText1BackColor
                Else
                    Exit Sub
                End If
            End If
            Text1_LostFocus()
            TextIndex = Index
            If TextIndex < 16 Then  'If we aren't at the Bottom Line
                TextIndex += 1
                Text1(TextIndex).SelectAll()
                Text1(TextIndex).Select(0, 0)
                Text1(TextIndex).Focus()
                Text1_LostFocus()
            Else
                ' At box 16 the view scrolls down only if the bottom row has text, growing the
                ' scrollbar maximum when it is already at its end.
                If Text1(16).Text <> "" Then    'If we aren't at the end
                    ScrollValue += 1
                    If VScroll1.Value < VScroll1.Maximum Then
                        VScroll1.Value += 1
                    Else
                        VScroll1.Maximum += 1
                        VScroll1.Value += 1
                    End If
                    LoadTextBoxes()
                Else        'WE ARE AT THE BOTTOM ROW
                    ' Otherwise the view steps back up one line.
                    If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value -= 1 : ScrollValue -= 1
                End If
            End If
        ElseIf KeyCode = Key.Enter Then
            Text1_LostFocus()
        End If
        SUBMESSAGE = "Categories.Text1_KeyDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Commits a name edit. If the box text differs from the stored name, the line is rebuilt, the
    ''' old name is renamed in every other list through MouseupText1, and the boxes reload. Index
    ''' and CatIndex are saved and restored because the routines called here change them.
    ''' </summary>
    Private Sub Text1_LostFocus()   'A NAME textbox has lost focus
        If ERRORTRAP Then On Error Resume Next
        If ExternalClose Then Exit Sub
        Dim KeepIndex% = Index
        Dim KeepCatIndex% = CatIndex
        Dim CatLineHold$, CompareText1#

        If CatIndex > UBound(CatLines) Then CatIndex = UBound(CatLines)     '< column is exceeded
        If Index > UBound(CatLines) Then Index = UBound(CatLines)     'row is exceeded
        ' SplitCatLine reads CatLines(CatIndex), so the shown row's line (Index + ScrollValue) is
        ' copied into that slot briefly and then put back, letting it parse the row actually in
        ' the box.
        CatLineHold = CatLines(CatIndex)
        CatLines(CatIndex) = CatLines(Index + ScrollValue)          'synchronize top line with textbox contents
        SplitCatLine()                                   'divide the category lines into FirstText and SecondText, colortext
        CatLines(CatIndex) = CatLineHold

        Text1Leave = Text1(Index).Text      'see if text has changed 
        If Text1Leave <> FirstText Then     'By comparing first words
            ' E.g. renaming "M" to "Men" sets OldText "M" and NewText "Men"; MakeCatLine writes
            ' "Men" plus the row's existing list.
            OldText = FirstText : NewText = Text1Leave : FirstText = Text1Leave       'extract the name
            CatIndex = Index + ScrollValue
            MakeCatLine()                                      'Make a valid category line and store it in class module
            DeleteUsed = False
            ColorText = OldText1BackColor
            MouseupText1() 'transfer changes to SecondText lines
            Command1.Visibility = Visibility.Visible
            LoadTextBoxes()
        End If
        MnuInsertDelete.IsEnabled = False
        Label1.Visibility = Visibility.Hidden
        CatIndex = KeepCatIndex
        Index = KeepIndex
        SaveButtonState()
        SUBMESSAGE = "Categories.Text1_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A left click with no modifier starts a drag: the box turns yellow, the dragged name and
    ''' origin line are recorded, and the origin line's color part becomes "&amp;HFFFFFF00", the
    ''' same ARGB as the highlight brush. Shift-click inserts and Ctrl-click deletes at this row.
    ''' </summary>
    Private Sub Text1_MouseDown()
        If ERRORTRAP Then On Error Resume Next
        CatIndex = ScrollValue + Index
        TextCaught = False
        TextIndex = Index
        If Button = 1 And Shift = 0 Then
            MouseIsDown = True
            Label1.Visibility = Visibility.Hidden
            UndoSource = "DragDrop"     'THIS IS A DRAG AND DROP SOURCE EVENT
            CaughtText = Text1(Index).Text
            TextCaught = True
            Text1(Index).Cursor = Cursors.SizeAll
            Dim MyText = Text1(Index).Text
            Text1(Index).Background = New SolidColorBrush(Color.FromArgb(255, 255, 255, 0))
            MouseDownIndex = (ScrollValue + Index)      'original line position of text being moved 
            MouseMoveIndex = MouseDownIndex                 'Unless changed, there was no movement.
            ' A click on an empty row beyond the data pads CatLines with blank lines up to it so
            ' the index is valid.
            If MouseDownIndex > UBound(CatLines) Then
                Dim Offset% = UBound(CatLines)
                ReDim Preserve CatLines(MouseDownIndex + 1)
                For i = Offset + 1 To MouseDownIndex : CatLines(i) = vbTab & OldText1BackColor : Next i
            End If
            CURRENT_LINE = CatLines(MouseDownIndex)      'strip off category code and tab
            StripToTab()
            CatLines(MouseDownIndex) = BYTE0 & vbTab & "&HFFFFFF00"
        ElseIf Button = 1 And Shift = 1 Then    'Shift-LeftClick
            MnuINSERT_Click()
        ElseIf Button = 1 And Shift = 2 Then    'Ctrl-leftClick
            MnuDELETE_Click()
        End If
        SUBMESSAGE = "Categories.Text1_MouseDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' While dragging, scrolls when the pointer passes below the panel or above y 45 and highlights
    ''' the box a drop would land on; rows are 26 pixels tall, with the first band starting at 45.
    ''' </summary>
    Private Sub Text1_MouseMove()
        Dim CatLength%
        Dim AA#, BB#, DY%, DX%, MyIndex%
        If ERRORTRAP Then On Error Resume Next
        AA = 184 : BB = 26
        Dim Top#
        If MouseIsDown Then
            Top = Y2Loc
            If Top > Textboxes.ActualHeight Then
                If ScrollValue + 16 <= UBound(CatLines) Then
                    ScrollValue += 1
                    VScroll1.Value += 1
                    If VScroll1.Value >= VScroll1.Maximum Then VScroll1.Maximum += 1
                    Command1.Visibility = Visibility.Visible
                    LoadTextBoxes()
                End If
            End If
            If Top < 45 Then
                If ScrollValue > 0 Then
                    ScrollValue -= 1
                    If VScroll1.Value > 0 Then VScroll1.Value -= 1
                    Command1.Visibility = Visibility.Visible
                    LoadTextBoxes()
                End If
            End If
        End If
        If MouseIsDown Then
            ' E.g. Y2Loc 100 gives DY = floor(55/26)+1 = 3 and DX = 100-20-78 = 2, inside 0 to 20,
            ' so row 3 is the candidate; DY > 1 keeps row 1 from ever being a target.
            DY = Math.Floor((Y2Loc - 45) / BB) + 1      'Location of the Text2 line over which the mouse is passing
            DX = Y2Loc - 20 - DY * BB                   'Position in pixels from the center of the Text2 line
            CatLength = Math.Floor((Y1Loc - 45) / BB) + 1 'Location of the original Text1 row at time of MouseDown
            MouseMoveIndex = DY + ScrollValue
            ' The list column spans x 184 to 184 plus the box width; dropping there adds the name
            ' to that list, so the origin's own row (CatLength) is not highlighted.
            If X2Loc > AA And X2Loc < AA + Text2(1).Width Then  'MOUSE is moving over TEXT2 boxes
                If DX < 21 And DX >= 0 And DY > 1 Then      'if mouse is within 20 pixels either side of center
                    MyIndex = DY
                    If MyIndex < 17 And MyIndex > 0 Then
                        HexToColor(OldText1BackColor)
                        For i As Integer = 1 To 16 : Text2(i).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB)) : Next i
                        If DY <> CatLength Then Text2(MyIndex).Background = New SolidColorBrush(Color.FromArgb(255, 255, 255, 0))
                    End If
                End If
            End If
            ' The name column spans x 54 to 54 plus the box width.
            If X2Loc < Text1(Index).Width + 54 And X2Loc > 54 Then  'MOUSE is moving over ROWS 1-16
                If DX < 21 And DX >= 0 And DY > 1 Then      'if mouse is within 20 pixels either side of center
                    MyIndex = DY
                    If MyIndex < 17 And MyIndex > 0 Then
                        For i As Integer = 1 To 16 : HexToColor(OldText1BackColor) : Text1(i).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB)) : Next i
                        Text1(MyIndex).Background = New SolidColorBrush(Color.FromArgb(255, 255, 255, 0))
                    End If
                End If
            End If
        End If
        SUBMESSAGE = "Categories.Text1_MouseMove"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Finishes a drag. Over another row's list box the dragged name is appended unless already
    ''' listed; over the name column the dragged line moves to the row under the pointer if that row
    ''' has no name. Highlights and drag state are cleared either way.
    ''' </summary>
    Private Sub Text1_MouseUp() 'MOUSEUP triggered after MOUSEDOWN
        If ERRORTRAP Then On Error Resume Next
        Dim Offset%
        Shift = 0
        If Button = 1 And TextCaught Then       'THIS IS A DRAG AND DROP TARGET
            HexToColor(OldText1BackColor)
            Text1(Index).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB))
            CURRENT_LINE = CatLines(MouseDownIndex)      'strip off category code and tab
            StripToTab()
            ' Resets the origin line's color from the drag highlight back to the default, keeping
            ' its text.
            CatLines(MouseDownIndex) = BYTE0 & vbTab & OldText1BackColor
            For i = 1 To 16 : Text1(i).Cursor = Cursors.IBeam : Next i
            TextCaught = False
            Dim AA#, BB#, DY%, DX%, MyIndex%, CatLength%
            Dim ThisText$, CheckText$
            AA = 184 : BB = 26
            If X2Loc > AA And X2Loc < AA + Text2(1).Width Then  'MOUSE is moving over TEXT2 boxes
                DY = Math.Floor((Y2Loc - 45) / BB) + 1
                DX = Y2Loc - 20 - DY * BB
                CatLength = Math.Floor((Y1Loc - 45) / BB) + 1
                If DX < 21 And DX >= 0 And DY > 1 And DY <> CatLength Then  'if mouse is within 20 pixels either side of center
                    MyIndex = DY
                    If MyIndex < 17 And MyIndex > 0 Then
                        ' Both sides get commas so only whole names match, case-insensitively:
                        ' list ",MV,M" with "M" checks ",MV,M," for ",M," and finds it, so nothing
                        ' is added.
                        CheckText = Text2(MyIndex).Text & ","  'extract Category, being careful not to select Name
                        ThisText = "," & CaughtText & ","     'extract Text2
                        If InStr(1, CheckText, ThisText, CompareMethod.Text) = 0 Then
                            MouseUpIndex = MyIndex + ScrollValue        'New row location of text the mouse was over
                            If MouseUpIndex > UBound(CatLines) Then
                                Offset = UBound(CatLines)
                                ReDim Preserve CatLines(MouseUpIndex + 1)
                            End If
                            If MouseUpIndex > UBound(CatLines) Then Exit Sub
                            CURRENT_LINE = CatLines(MouseUpIndex)              'pick up line that the mouse is now over
                            HoldText2 = Text2(MyIndex).Text                            'retain original catcode for LABEL1 undo function
                            Label1.Visibility = Visibility.Visible
                            UndoSource = "DragDrop"
                            Command1.Visibility = Visibility.Visible
                            Label1.Content = " UNDO" & vbNewLine & " DRAG " & vbNewLine & "& DROP"
                            Text2(MyIndex).Text = Text2(MyIndex).Text & "," & CaughtText    'add text to Text2(myindex) only.
                            ' The line is rebuilt as its name (text before the first comma, or
                            ' before the tab if there is none), the new list and the tail after
                            ' the tab; e.g. "WV,W<tab>color" with "M" dropped becomes
                            ' "WV,W,M<tab>color".
                            CatLength = InStr(1, CURRENT_LINE, ",", CompareMethod.Binary)   'strip off Text2 and tab from old line
                            If CatLength = 0 Then
                                CatLength = InStr(1, CURRENT_LINE, vbTab, CompareMethod.Binary)   'define to lead tab
                                If CatLength = 0 Then CURRENT_LINE = vbTab & OldText1BackColor : CatLength = 1
                            End If
                            StripToTab()
                            CatLines(MouseUpIndex) = Microsoft.VisualBasic.Left(CatLines(MouseUpIndex), CatLength - 1) & Text2(MyIndex).Text & vbTab & CURRENT_LINE
                        End If
                    End If
                End If
            End If
            If X2Loc < Text1(Index).Width + 54 And X2Loc > 54 Then
                ' This branch measures the row from Y1Loc, the press point, while the destination
                ' is MouseMoveIndex from the last move.
                CatLength = Math.Floor((Y1Loc - 45) / BB) + 1
                DX = Y1Loc - 20 - CatLength * BB
                If DX < 21 And DX >= 0 And CatLength > 0 Then   'if mouse is within 20 pixels either side of center
                    If CatLength < 17 And CatLength > 0 Then
                        MouseUpIndex = CatLength + ScrollValue          'MOUSEmovement Index
                        If MouseUpIndex > UBound(CatLines) Then
                            Offset = UBound(CatLines)
                            ReDim Preserve CatLines(MouseUpIndex + 1)
                            For i = Offset + 1 To MouseUpIndex : CatLines(i) = vbTab & OldText1BackColor : Next i
                        End If
                        CatIndex = MouseMoveIndex
                        SplitCatLine() 'divide the category lines into FirstText and SecondText, colortext
                        CatIndex = MouseDownIndex
                        ' Only a row with an empty name accepts the moved line, and the origin
                        ' becomes a blank line; otherwise nothing moves and focus goes to the row
                        ' under the pointer.
                        If FirstText = "" Then                              '1) If CURRENT_LINE is blank
                            If MouseMoveIndex > UBound(CatLines) Then
                                MouseMoveIndex = UBound(CatLines) + 1
                                ReDim Preserve CatLines(UBound(CatLines) + 1)
                            End If
                            CatLines(MouseMoveIndex) = CatLines(CatIndex)   '2a) Overwrite the blank line with the current data
                            CatLines(MouseDownIndex) = vbTab & OldText1BackColor      '2b) Clear TEXT1 of the original line 
                            LoadTextBoxes()                                 '3) quick reload of all textboxes
                        End If
                        Text1(MouseMoveIndex - ScrollValue).Focus()
                    End If
                End If
            End If
        End If
        HexToColor(OldText1BackColor)
        For i As Integer = 1 To 16 : Text2(i).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB)) : Next
        TextCaught = False
        Button = 0
        SaveButtonState()
        SUBMESSAGE = "Categories.Text1_MouseUp"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Reads the file into CatLines and CatLinesOld with "(none)" always as entry 1. A single blank
    ''' line is kept in CatLines but left out of CatLinesOld, and a second blank line ends reading.
    ''' With no file the built-in defaults load and a message says so.
    ''' </summary>
    Private Sub LoadCategories()
        Dim MyFileName$ = ""
        Dim BlankCount%
        If ERRORTRAP Then On Error Resume Next
        Label1.Visibility = Visibility.Hidden
        MyFileName = PARENTPATH & "\" & CatFileName
        ReDim CatLines(1), CatLinesOld(1)
        Dim myFile% = FreeFile()
        Dim MyName$ = "Categories.txt"
        FILEOPENED = False
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & MyName) Then
            FileOpen(myFile, MyFileName, OpenMode.Input)
            FILEOPENED = True
        End If
        If FILEOPENED Then
            ' E.g. a first line "M" gives CatLines(1) "(none)" and CatLines(2) "M", each followed
            ' by a tab and the default color.
            If Not EOF(myFile) Then MyFileName = LineInput(myFile) 'skips the first (date)line
            If InStr(1, MyFileName, "(none)", CompareMethod.Text) = 0 Then
                CatLines(1) = "(none)" & vbTab & OldText1BackColor
                CatLinesOld(1) = "(none)" & vbTab & OldText1BackColor
                ReDim Preserve CatLines(2), CatLinesOld(2)
                CatLines(2) = MyFileName & vbTab & OldText1BackColor
                CatLinesOld(2) = MyFileName & vbTab & OldText1BackColor
            Else
                CatLines(1) = MyFileName & vbTab & OldText1BackColor
                CatLinesOld(1) = MyFileName & vbTab & OldText1BackColor
            End If
            While Not EOF(myFile)
                MyFileName = LineInput(myFile)
                If MyFileName = "" Then
                    BlankCount += 1
                    If BlankCount > 1 Then Exit While
                End If
                ReDim Preserve CatLines(UBound(CatLines) + 1)
                CatLines(UBound(CatLines)) = MyFileName & vbTab & OldText1BackColor
                If MyFileName <> "" Then
                    ReDim Preserve CatLinesOld(UBound(CatLinesOld) + 1)
                    CatLinesOld(UBound(CatLinesOld)) = MyFileName & vbTab & OldText1BackColor
                End If
            End While
            FileClose(myFile) : FILEOPENED = False
        Else    'LOAD DEFAULTS
            ReDim CatLines(14)
            CatLines(1) = "(none)" & vbTab & OldText1BackColor
            CatLines(2) = "M" & vbTab & OldText1BackColor
            CatLines(3) = "MV,M" & vbTab & OldText1BackColor
            CatLines(4) = "MSV,MV,M" & vbTab & OldText1BackColor
            CatLines(5) = "W" & vbTab & OldText1BackColor
            CatLines(6) = "WV,W" & vbTab & OldText1BackColor
            CatLines(7) = "WSV,WV,W" & vbTab & OldText1BackColor
            CatLines(8) = "X" & vbTab & OldText1BackColor
            CatLines(9) = "XV,X" & vbTab & OldText1BackColor
            CatLines(10) = "XSV,XV,X" & vbTab & OldText1BackColor
            CatLines(11) = "J" & vbTab & OldText1BackColor
            CatLines(12) = "F" & vbTab & OldText1BackColor
            CatLines(13) = "UV" & vbTab & OldText1BackColor
            CatLines(14) = "" & vbTab & OldText1BackColor
            Command1.Visibility = Visibility.Visible
            MESSAGEACTIVE = True
            MsgBox(CatFileName & " not found. Displaying defaults.")
        End If

        ' The scrollbar covers the lines beyond 16, with 1 as its floor.
        VScroll1.Maximum = UBound(CatLines) - 16
        If VScroll1.Maximum < 1 Then VScroll1.Maximum = 1
        VScroll1.Minimum = 1
        VScroll1.Value = 0
        ScrollValue = 0
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.LoadCategories"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes each line's text before the tab, one per line, so colors are never saved; CatLinesOld
    ''' is rebuilt to match, so CheckforChanges then finds no change and the Save button hides.
    ''' </summary>
    Private Sub SaveCats()
        Dim EntryLine%, OutFile%
        If ERRORTRAP Then On Error Resume Next
        Label1.Visibility = Visibility.Hidden
        OutFile = FreeFile()
        Dim ThisFile = ""

        ThisFile = PARENTPATH & "\" & "Categories.txt"

        FileOpen(OutFile, ThisFile, OpenMode.Output)
        ReDim CatLinesOld(UBound(CatLines))
        For EntryLine = 1 To UBound(CatLines)
            CURRENT_LINE = CatLines(EntryLine)
            StripToTab()                            'extract the CatCode
            ' Print adds no line break of its own, so vbNewLine ends each written line.
            WRITE_LINE = BYTE0 & vbNewLine
            CatLinesOld(EntryLine) = CatLines(EntryLine)
            Print(OutFile, WRITE_LINE)
        Next EntryLine
        FileClose(OutFile)
        SUBMESSAGE = "Categories.SaveCats"
        SaveButtonState()
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub LoadTextBoxes()
        If ERRORTRAP Then On Error Resume Next
        If ScrollValue < 0 Then ScrollValue = 0
        ' Up to 16 lines fit without scrolling, so the scrollbar is hidden then.
        If UBound(CatLines) < 17 Then VScroll1.Visibility = Visibility.Hidden Else VScroll1.Visibility = Visibility.Visible
        Dim LastRow% = UBound(CatLines) - ScrollValue
        If LastRow > 16 Then LastRow = 16
        Dim myIndex% = 1
        Dim MyCatIndex = CatIndex
        For i = 1 To LastRow
            CatIndex = i + ScrollValue
            Dim CatLine$ = CatLines(CatIndex)
            SplitCatLine() 'divide the category lines into FirstText and SecondText, colortext
            HexToColor(ColorText)
            Text1(myIndex).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB))
            If ColorText <> OldText1BackColor Then
            End If
            Text1(myIndex).Text = FirstText
            Text2(myIndex).Text = SecondText
            myIndex += 1
        Next i
        For i = myIndex To 16
            Text1(i).Text = ""
            Text2(i).Text = ""
            HexToColor(OldText1BackColor)
            Text1(i).Background = New SolidColorBrush(Color.FromArgb(COLORA, COLORR, COLORG, COLORB))
        Next i
        ' At the top of the list the first row holds "(none)" and cannot be edited; once scrolled
        ' it becomes editable.
        If ScrollValue = 0 Then
            AText_0.IsEnabled = False
            BText_0.Visibility = Visibility.Hidden
        Else
            AText_0.IsEnabled = True
            BText_0.Visibility = Visibility.Visible
        End If
        VScroll1.Maximum = UBound(CatLines) - 16
        If VScroll1.Maximum < 1 Then VScroll1.Maximum = 1
        VScroll1.Minimum = 1
        VScroll1.LargeChange = 3
        VScroll1.SmallChange = 1
        CatIndex = MyCatIndex
        SUBMESSAGE = "Categories.LoadTextBoxes"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Normalizes every line before a save or exit check: a line with no name loses its list, and
    ''' each list is rebuilt from its comma-separated items with leading spaces removed and empty
    ''' items dropped, e.g. ", MV,,M" becomes ",MV,M". Colors are kept.
    ''' </summary>
    Private Sub CheckTextBoxes()
        Dim i%, Comma%
        If ERRORTRAP Then On Error Resume Next
        Dim myIndex% = CatIndex
        For i = 1 To UBound(CatLines)
            CatIndex = i
            SplitCatLine()
            If FirstText = "" Then
                SecondText = ""
            Else
                Comma = InStr(1, FirstText, ",", CompareMethod.Text)
                If Comma <> 0 Then FirstText = Microsoft.VisualBasic.Left(FirstText, Comma - 1)
                'Now check SecondText
                Dim Replace$ = ""
                CURRENT_LINE = SecondText
                Do
                    CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE)
                    StripToComma()
                    If BYTE0 <> "" Then Replace = Replace & "," & BYTE0
                Loop While CURRENT_LINE <> ""
                SecondText = Replace
            End If
            CatLines(i) = FirstText & SecondText & vbTab & ColorText
        Next i
        CatIndex = myIndex
        SUBMESSAGE = "Categories.CheckTextBoxes"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Moves lines whose text is empty, starts with a comma or starts with a tab (no name) toward
    ''' the end, then trims blank lines off the end, so names run contiguously from entry 1 before
    ''' saving or comparing.
    ''' </summary>
    Private Sub PackCatLines()
        Dim i% = 1, j% = 1
        If ERRORTRAP Then On Error Resume Next
        Do
            If CatLines(i) = "" Or Microsoft.VisualBasic.Left(CatLines(i), 1) = "," Or Microsoft.VisualBasic.Left(CatLines(i), 1) = vbTab Then
                For j = i + 1 To UBound(CatLines)
                    CatLines(j - 1) = CatLines(j)
                    Dim temp$ = CatLines(j)
                Next j
                CatLines(j - 1) = vbTab & OldText1BackColor
                If i + 1 >= UBound(CatLines) Then Exit Do
                i += 1
            Else
                i += 1
            End If
        Loop While i <= UBound(CatLines)
        Do While UBound(CatLines) <> 0 'Removes trailing tabs.
            If CatLines(UBound(CatLines)) = "" Or Microsoft.VisualBasic.Left(CatLines(UBound(CatLines)), 1) = vbTab Then
                ReDim Preserve CatLines(UBound(CatLines) - 1)
            Else
                Exit Do
            End If
        Loop
        SaveButtonState()
        SUBMESSAGE = "Categories.PackCatLines"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub InsertSpace()
        Dim k% = 0
        If ERRORTRAP Then On Error Resume Next
        ReDim Preserve CatLines(UBound(CatLines) + 1)
        For k = CatIndex To UBound(CatLines)        'Lateral movement then upward movement
            CatLines(UBound(CatLines) + CatIndex - k) = CatLines(UBound(CatLines) + CatIndex - k - 1)
        Next k
        CatLines(CatIndex) = vbTab & OldText1BackColor             'blank text
        Command1.Visibility = Visibility.Visible
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.InsertSpace"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub DeleteSpace()
        Dim j% = 1
        If ERRORTRAP Then On Error Resume Next
        For j = CatIndex To UBound(CatLines) - 1    'j = Index + ScrollValue
            CatLines(j) = CatLines(j + 1)
        Next j
        ReDim Preserve CatLines(UBound(CatLines) - 1)
        Command1.Visibility = Visibility.Visible
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.DeleteSpace"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Enter in a list box commits it at once through the same path as leaving the box.
    ''' </summary>
    Private Sub Text2_KeyDown(sender As Object, e As KeyEventArgs)
        Index = GetIndex(sender)
        KeyCode = e.Key
        If e.Key = Key.Enter Then Text2_LostFocus(sender, e)
    End Sub

    ''' <summary>
    ''' Collects every line's name first, filters the typed items against them by the rule below,
    ''' and writes the result back into the row's line through MakeCatLine; e.g. on row MSV,
    ''' "MV,Q,MSV" becomes ",MV".
    ''' </summary>
    Private Sub Text2_LostFocus(sender As Object, e As EventArgs)
        Dim NewCodes = ""
        Dim NewCode$, i%
        Dim CatArray$(UBound(CatLines))
        If ERRORTRAP Then On Error Resume Next
        Index = GetIndex(sender)
        Dim myIndex% = 1
        Dim myCatIndex% = ScrollValue + Index
        For i = 1 To UBound(CatLines)       'extract Category Names only
            CatIndex = i
            BYTE8 = CatLines(i)
            SplitCatLine()
            CatArray(i) = FirstText
        Next i
        NewCodes = ""
        CURRENT_LINE = Text2(Index).Text
        Do
            StripToComma()
            ' The loop ends only when both the current item and the remainder are empty.
            If BYTE0 = "" And CURRENT_LINE = "" Then Exit Do                'if no changes, exit.
            If BYTE0 <> "" Then     'found a name before comma
                'now find if the name matches a name in the CategoryList()
                For i = 1 To UBound(CatLines)
                    ' A code is kept only when it exactly equals (case-sensitive) an existing name
                    ' on a line other than this row's. Anything else typed is dropped, so the
                    ' box ends up holding only known names, each with a leading comma.
                    If BYTE0 = CatArray(i) Then
                        If i <> myCatIndex Then NewCodes = NewCodes & "," & BYTE0
                    End If
                Next i
            End If
        Loop
        Text2(Index).Text = NewCodes       'Sets the REGCATS here, after the changes have been processed.
        CatIndex = myCatIndex
        SplitCatLine()         'divide the category lines into FirstText and SecondText, colortext
        SecondText = NewCodes
        MakeCatLine()                           'make a full category line out of the FirstText and SecondText
        SaveButtonState()
        SUBMESSAGE = "Categories.Text2_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Dragging the scrollbar sets the first shown line directly from its value.
    ''' </summary>
    Private Sub VScroll1_Scroll() Handles VScroll1.Scroll
        If ERRORTRAP Then On Error Resume Next
        ScrollValue = VScroll1.Value
        LoadTextBoxes()
        SaveButtonState()
        SUBMESSAGE = "Categories.VScroll1_Scroll"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Compares CatLines with CatLinesOld by name (text before the first comma): the same name with
    ''' different text records an old/new pair, a name only in CatLines is an addition, and a name
    ''' only in CatLinesOld a deletion. CatsChanged ends True only when something was recorded, and
    ''' each call compares every pair of lines.
    ''' </summary>
    Private Sub CheckforChanges()
        Dim myCategory$
        Dim bArr As Boolean     'True when the OldCode is matched with one in NewCodes
        If ERRORTRAP Then On Error Resume Next
        ReDim LineDiffs(0)
        CatsChanged = True

        'Compile list of changes and additions
        Dim cArr() As String
        ' Both outer loops run to UBound, so every entry of each array is checked as a source.
        For i = 1 To UBound(CatLines)
            CURRENT_LINE = CatLines(i)
            GetTabDelimitedText()
            BYTE2 = BYTE0 : CURRENT_LINE = BYTE0
            StripToComma() : BYTE3 = BYTE0
            bArr = False
            For j = 1 To UBound(CatLinesOld)
                CURRENT_LINE = CatLinesOld(j)
                GetTabDelimitedText()
                BYTE4 = BYTE0 : CURRENT_LINE = BYTE0
                StripToComma() : BYTE5 = BYTE0
                If BYTE3 = BYTE5 Then
                    bArr = True
                    If BYTE2 <> BYTE4 Then
                        ReDim Preserve LineDiffs(UBound(LineDiffs) + 1)
                        LineDiffs(UBound(LineDiffs)) = "Old line = " & BYTE4
                        ReDim Preserve LineDiffs(UBound(LineDiffs) + 1)
                        LineDiffs(UBound(LineDiffs)) = "New line = " & BYTE2
                        Exit For
                    End If
                End If
            Next j
            If bArr = False Then
                ReDim Preserve LineDiffs(UBound(LineDiffs) + 1)
                ' A text starting with "&" is reported as a blank line added at position i.
                If Microsoft.VisualBasic.Left(BYTE2, 1) = "&" Then        'indicates a blank line was added via INSERT table
                    LineDiffs(UBound(LineDiffs)) = "Added blank line " & i.ToString
                Else
                    LineDiffs(UBound(LineDiffs)) = "Added line=" & BYTE2
                End If
            End If
        Next i

        For i = 1 To UBound(CatLinesOld)
            CURRENT_LINE = CatLinesOld(i)
            GetTabDelimitedText()
            BYTE4 = BYTE0 : CURRENT_LINE = BYTE0
            StripToComma() : BYTE5 = BYTE0
            bArr = False
            For j = 1 To UBound(CatLines)
                CURRENT_LINE = CatLines(j)
                GetTabDelimitedText()
                BYTE2 = BYTE0 : CURRENT_LINE = BYTE0
                StripToComma() : BYTE3 = BYTE0
                If BYTE3 = BYTE5 Then bArr = True
            Next j
            If bArr = False Then
                ReDim Preserve LineDiffs(UBound(LineDiffs) + 1)
                LineDiffs(UBound(LineDiffs)) = "Deleted line " & BYTE4
            End If
        Next i
        If UBound(LineDiffs) = 0 Then CatsChanged = False
        SUBMESSAGE = "Categories.CheckforChanges"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Renames OldText to NewText in every line's list, or removes it when NewText is empty,
    ''' matching whole names case-insensitively. E.g. "M" to "Men" on "MV,M": BYTE0 "MV,M," has
    ''' ",M," at 3, BeforeCode is "MV" and AfterCode is empty, giving "MV,Men" plus the tab and
    ''' color.
    ''' </summary>
    Private Sub MouseupText1()  'Transfer changes to Text1(Index)
        If ERRORTRAP Then On Error Resume Next
        ' After a delete the removed name comes from OldText1 and is taken out of all lists.
        If DeleteUsed Then DeleteUsed = False : OldText = OldText1 : NewText = ""
        ' An empty OldText means the row had no name, so no list can refer to it.
        If NewText <> OldText And OldText <> "" Then
            Dim myName$
            Dim BeforeCode$
            Dim AfterCode$
            Dim Offset%
            Dim AfterLen%
            Dim CodeIndex%
            Dim PlusComma$ = "," & OldText & ","
            If NewText <> "" Then NewText = "," & NewText
            For i = 1 To UBound(CatLines)
                CURRENT_LINE = CatLines(i)
                StripToTab()
                BYTE0 = BYTE0 & ","
                CodeIndex = InStr(1, BYTE0, PlusComma, CompareMethod.Text)
                If CodeIndex <> 0 Then            '(If the Category has a match in second list,...
                    BeforeCode = Microsoft.VisualBasic.Left(BYTE0, CodeIndex - 1)
                    AfterCode = Right(BYTE0, Len(BYTE0) - CodeIndex - Len(PlusComma) + 1)
                    If AfterCode <> "" Then
                        AfterCode = Microsoft.VisualBasic.Left(AfterCode, Len(AfterCode) - 1)
                        CatLines(i) = BeforeCode & NewText & "," & AfterCode & vbTab & CURRENT_LINE
                    Else
                        CatLines(i) = BeforeCode & NewText & vbTab & CURRENT_LINE
                    End If
                End If
            Next i
            'Check to see if name is in a multicode sequence
            Offset = Len(OldText) + 1
            ' A second pass replaces any list tail that still ends in "," plus the old name.
            For i = 1 To UBound(CatLines)
                CURRENT_LINE = CatLines(i)
                StripToTab()
                If Right(BYTE0, Offset) = "," & OldText Then
                    CatLines(i) = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - Offset) & NewText & CURRENT_LINE
                End If
            Next i
        End If
        SaveButtonState()
        SUBMESSAGE = "Categories.MouseupText1"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Parses CatLines(CatIndex) into FirstText (the name), SecondText (the list with its leading
    ''' comma) and ColorText (the text after the tab); e.g. "MV,M&lt;tab&gt;color" gives "MV", ",M"
    ''' and the color. A line starting with a tab yields only a color, and an index past the end
    ''' yields empty text with the default color.
    ''' </summary>
    Private Sub SplitCatLine()
        Dim Loc%, Length%
        If ERRORTRAP Then On Error Resume Next
        FirstText = ""
        SecondText = ""
        ColorText = OldText1BackColor
        If CatIndex > UBound(CatLines) Then Exit Sub
        Dim CatLine$ = CatLines(CatIndex)
        If Microsoft.VisualBasic.Left(CatLine, 1) = vbTab Then 'Blank first textbox, but maybe separators
            ColorText = Right(CatLine, Len(CatLine) - 1)
            If ColorText = "" Then ColorText = OldText1BackColor
        Else
            Loc = InStr(1, CatLine, vbTab, CompareMethod.Binary)    'define tail
            If Loc <> 0 Then
                ColorText = Right(CatLine, Len(CatLine) - Loc)
                CatLine = Microsoft.VisualBasic.Left(CatLine, Loc - 1)                    'extract catlist for further processing
            End If
            Loc = InStr(1, CatLine, ",", CompareMethod.Binary)
            If Loc = 0 Then
                FirstText = CatLine
            Else
                SecondText = Right(CatLine, Len(CatLine) - Loc + 1)
                FirstText = Microsoft.VisualBasic.Left(CatLine, Loc - 1)
            End If
            SUBMESSAGE = "Categories.SplitCatLine"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Writes FirstText, SecondText and ColorText back into CatLines(CatIndex), undoing the drag
    ''' highlight color and adding a missing leading comma. A name at or past the end grows the
    ''' array so a blank line always follows: e.g. 10 lines and CatIndex 12 grow to 13, with 11 to
    ''' 13 blank before 12 is written.
    ''' </summary>
    Private Sub MakeCatLine()   'Must bear in mind that CatIndex may exceed UBound(CatLines)
        Dim Offset%
        If ERRORTRAP Then On Error Resume Next
        If ColorText = "" Or ColorText = "&HFFFFFF00" Then      'check color consistency
            ColorText = OldText1BackColor                'if DragDrop variations exist...
        End If
        ' A line with no name never keeps a list.
        If FirstText = "" Then SecondText = ""
        If Microsoft.VisualBasic.Left(SecondText, 1) <> "," And SecondText <> "" Then SecondText = "," & SecondText
        If CatIndex >= UBound(CatLines) And FirstText <> "" Then      'New line to be added
            Offset = UBound(CatLines) + 1
            ReDim Preserve CatLines(CatIndex + 1)
            For i = Offset To UBound(CatLines)
                CatLines(i) = vbTab & OldText1BackColor
            Next i
        End If
        ' A blank name past the end is not added.
        If CatIndex > UBound(CatLines) Then Exit Sub
        CatLines(CatIndex) = FirstText & SecondText & vbTab & ColorText
        SaveButtonState()
        SUBMESSAGE = "Categories.MakeCatLine"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Shows Save and Preview exactly when CheckforChanges finds a difference; edit routines call
    ''' this after each change.
    ''' </summary>
    Private Sub SaveButtonState()
        CheckforChanges()
        If CatsChanged Then
            Command1.Visibility = Visibility.Visible
            MnuPreview.Visibility = Visibility.Visible
        Else
            Command1.Visibility = Visibility.Hidden
            MnuPreview.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Preview: lists the change report, one entry per line, through ShowDisplay; nothing appears
    ''' when there are no changes.
    ''' </summary>
    Private Sub Review() Handles MnuPreview.Click
        Dim i%
        CheckforChanges()
        If UBound(LineDiffs) > 0 Then       'Show the changes
            ReDim DISPLAYLINES(UBound(LineDiffs))
            For i = 1 To UBound(LineDiffs)
                DISPLAYLINES(i) = LineDiffs(i) & vbNewLine
            Next i
            ShowDisplay()
        End If

    End Sub

    ''' <summary>
    ''' Loads the category section of the selected archive into both CatLines and CatLinesOld, so it
    ''' counts as unchanged until edited; a later save writes it to Categories.txt. The section
    ''' starts at the "&lt;&lt;Categories.txt&gt;&gt;" line and ends at the next line starting with
    ''' "&lt;&lt;".
    ''' </summary>
    Private Sub ArchiveCatsLoad()
        Dim MyFileName$
        Dim InList As Boolean
        Dim LoadList$ = ""
        Dim BlankCount% = 0
        Dim i%, myLine%
        If ERRORTRAP Then On Error Resume Next
        If ArchFileName = "" Then Exit Sub
        ' Dir returns the file name when the file exists, and it must equal the combo text plus
        ' ".ach".
        MyFileName = Dir(PARENTPATH & "\Archive\" & ArchFileName & ".ach")
        If MyFileName <> Combo1.Text & ".ach" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Event " & ArchFileName & " does not exist.", MsgBoxStyle.OkOnly, "FILE NOT FOUND")
        Else
            myLine = FreeFile()
            InList = False
            ReDim ArchList(0)
            FileOpen(myLine, PARENTPATH & "\Archive\" & ArchFileName & ".ach", OpenMode.Input)
            ReDim SaveList(0)
            While Not EOF(myLine)
                LoadList = LineInput(myLine)
                If LoadList = "<<Categories.txt>>" Then InList = True
                If InList Then
                    If UBound(ArchList) > 0 And Microsoft.VisualBasic.Left(LoadList, 2) = "<<" Then Exit While
                    ArchList(UBound(ArchList)) = LoadList
                    ReDim Preserve ArchList(UBound(ArchList) + 1)
                End If
            End While
            FileClose(myLine)
            ' Needs at least two category lines besides the header and the empty last slot.
            If UBound(ArchList) > 2 Then
                ReDim CatLines(1), CatLinesOld(1)
                'ARCHLIST 0 - has the event name
                CURRENT_LINE = ArchList(1)
                ' As in LoadCategories, "(none)" is put first when the first archived line lacks
                ' it.
                If InStr(1, CURRENT_LINE, "(none)", CompareMethod.Text) = 0 Then
                    CatLines(1) = "(none)" & vbTab & OldText1BackColor
                    CatLinesOld(1) = "(none)" & vbTab & OldText1BackColor
                    ReDim Preserve CatLines(2), CatLinesOld(2)
                    CatLines(2) = CURRENT_LINE & vbTab & OldText1BackColor
                    CatLinesOld(2) = CURRENT_LINE & vbTab & OldText1BackColor
                Else
                    CatLines(1) = CURRENT_LINE & vbTab & OldText1BackColor
                    CatLinesOld(1) = CURRENT_LINE & vbTab & OldText1BackColor
                End If
                ' The loop reaches the empty last slot of ArchList, which becomes a trailing blank
                ' line.
                For i = 2 To UBound(ArchList)
                    CURRENT_LINE = ArchList(i)
                    ReDim Preserve CatLines(UBound(CatLines) + 1)
                    CatLines(UBound(CatLines)) = CURRENT_LINE & vbTab & OldText1BackColor
                    ReDim Preserve CatLinesOld(UBound(CatLinesOld) + 1)
                    CatLinesOld(UBound(CatLinesOld)) = CURRENT_LINE & vbTab & OldText1BackColor
                Next i
                LoadTextBoxes()
            End If
            SaveButtonState()
            SUBMESSAGE = "Categories.ArchiveCatsLoad"
            If Err.Number <> 0 Then ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Stores the main window, found by its name, in CALLINGFORM.
    ''' </summary>
    Public Sub StartReader()
        For Each obj In Application.Current.Windows
            If obj.Name = "WPFRogaineID" Then CALLINGFORM = obj
        Next obj
    End Sub

    ''' <summary>
    ''' Marks the first name box with Index 0 when it takes focus; Mouse_Wheel turns a 0 back into
    ''' 1.
    ''' </summary>
    Private Sub AText_0_Focus() Handles AText_0.GotFocus
        Index = 0
    End Sub

    ''' <summary>
    ''' Switches to the archive screen when PARENTPATH has an Archive folder: the buttons become
    ''' CANCEL and LOAD..., and the combo lists the base names of the .ach files there. ListPlace
    ''' records the entry that matches EVENTNAME.
    ''' </summary>
    Private Sub MnuArchiveList_Click(sender As Object, e As EventArgs) Handles MnuArchiveList.Click
        Dim MyPath$ = PARENTPATH & "\" & "Archive"
        Dim Length%
        Dim FileExt$
        If ERRORTRAP Then On Error Resume Next
        ' Dir with vbDirectory returns the folder name when it exists, compared here without
        ' regard to case.
        TEMPSTRING = Dir(MyPath, vbDirectory)
        If UCase(TEMPSTRING) = "ARCHIVE" Then
            'load the listbox
            Command1.Visibility = Visibility.Hidden
            Command2.Content = "CANCEL"
            Command2.ToolTip = "Returns to the original window with no changes."
            Label1.Visibility = Visibility.Hidden
            Command3.Content = "LOAD..."
            Command3.ToolTip = "CLick to load the Categories.txt from the selected event."
            Frame2.Visibility = Visibility.Visible
            MyPath = PARENTPATH & "\" & "Archive"
            Combo1.Visibility = Visibility.Visible
            Combo1.Items.Clear()    'empty the event name list
            ReDim ExistingList(0)
            ListPlace = 0
            For Each FoundFile As String In System.IO.Directory.GetFiles(MyPath)
                MyPath = FoundFile
                Length = InStrRev(FoundFile, "\", -1, CompareMethod.Binary)
                ThisFile = Right(FoundFile, Len(FoundFile) - Length)
                ' The extension is everything after the first dot, so "Spring.ach" gives "ach" and
                ' the base name "Spring", while a name with more dots is left out of the list.
                Length = InStr(1, ThisFile, ".", CompareMethod.Binary)
                If Length = 0 Then Continue For
                FileExt = Microsoft.VisualBasic.Right(ThisFile, Len(ThisFile) - Length)
                If UCase(FileExt) <> "ACH" Then Continue For

                MyPath = Microsoft.VisualBasic.Left(ThisFile, Length - 1)
                Combo1.Items.Add(MyPath)    'add each file to the list
                ReDim Preserve ExistingList(UBound(ExistingList) + 1)
                ExistingList(UBound(ExistingList)) = MyPath
                If MyPath = EVENTNAME Then ListPlace = UBound(ExistingList)
            Next
            Combo1.Text = Combo1.Items(0).ToString
            MyPath = Dir(PARENTPATH & "\", vbDirectory)
        End If
        SUBMESSAGE = "Categories.MnuArchiveList_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
