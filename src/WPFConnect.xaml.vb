' Lets the user match columns of a tab-delimited spreadsheet text file to six team items (team
' number, people's names, category, course, handicap and team name) and keeps that mapping in
' NamesOptions.txt under PARENTPATH. On load, OpenNamesOptions reads the saved mapping and the
' linked spreadsheet's first rows. Choosing a file from the FILE menu instead reads those rows
' through ReadTeamData and guesses columns from header words in SearchForDefaults. The arrow
' labels and the item list change the column numbers in Label8 and Label11; FillLabels then
' commits changes through Accept, redraws the OLD/NEW boxes and the column preview, and shows SAVE
' only while something differs from the file. SaveNamesOptions writes the file, ExitCheck and
' Form_Unload offer to save on the way out, and helpers share globals such as CURRENT_LINE, BYTE0
' and TABPOS, which must be set before each call.
Option Explicit On
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows

Public Class Connect

    ''' <summary>
    ''' Height-to-width ratio worked out in Form_Load and applied by Me_Sizechanged on every resize.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double
    ''' <summary>
    ''' Stays False until the end of the first Form_Load. It stops Me_Sizechanged from resizing
    ''' during that first sizing, and it stops a later Form_Load (run from MnuCancelLink) from
    ''' overwriting the window messages held for Form_Unload to restore.
    ''' </summary>
    Dim FormJustLoaded As Boolean
    Dim Reply As Integer              'set by MsgBox
    Dim KeyCode As Integer, Button As Integer = 0, Shift As Integer = 0    'Shift parameter to mouse event
    Dim X As Single, Y As Single
    Dim FileName As String
    ''' <summary>
    ''' Lines of NamesOptions.txt, 1-based with index 0 left empty. Index 5 holds the saved
    ''' spreadsheet path, which FillLabels compares with ReadFile to detect a changed spreadsheet.
    ''' </summary>
    Dim FileList1() As String
    Dim LoadUsed As Boolean, QuitUsed As Boolean

    Dim FirstColumnActive As Boolean    'If FALSE, then the tiny arrow column is active
    Dim LastColumnActive As Boolean     'If FALSE, then the tiny arrow column is active

    Dim SkipClick As Boolean

    Dim NamesIncluded As Boolean
    Dim MultiColumn As Boolean          'if TRUE, we are replacing multiple adjacent columns
    Dim ActiveColName As String

    Dim CatColumn As String
    Dim CourseColumn As String
    Dim NameOfTeamColumn As String
    Dim HandicapColumn As String

    Dim HelpMessage As String
    Dim Names2 As String
    ''' <summary>
    ''' Last names column as last loaded or saved. Comparing it with Items(2).SecondColumn shows
    ''' whether the names range has changed; for a single names column it equals the first column.
    ''' </summary>
    Dim NamesExtension As Integer
    ''' <summary>
    ''' Index into Items of the item being edited, 1 to 6. When it is 0, FillLabels only resets the
    ''' prompt labels.
    ''' </summary>
    Dim ActiveItem As Integer
    Dim DisplayedLineCount As Integer
    ''' <summary>
    ''' Row chosen on the previous List1_Click. It lets a click on the same row skip reloading the
    ''' arrow labels from Items.
    ''' </summary>
    Dim LastListItem As Integer
    Dim ColumnListSize As Integer
    ''' <summary>
    ''' Declared as 0 to 6, but only 1 to 6 are used, matching List1, whose row 0 is a blank line. 1
    ''' team number, 2 people's names, 3 category, 4 course, 5 handicap, 6 team name.
    ''' </summary>
    Dim Items(6) As ColumnData
    ''' <summary>
    ''' A column of 0 means the item is deliberately not used. A SavedColumn of -1 means nothing is
    ''' saved yet, and an AcceptedColumn of -1 means no choice has been made yet. Only the names
    ''' item's SecondColumn is written to file.
    ''' </summary>
    Private Structure ColumnData
        Dim SavedColumn As Integer          'original Columns from the NamesOptions.txt file.
        Dim DefaultColumn As Integer        'Columns chosen as most likely
        Dim AcceptedColumn As Integer       'The user accepted Column. Will be Saved next Save.
        Dim SecondColumn As Integer         'A second accepted Column, if 2 columns are used.
        Dim ItemName As String
        Dim Printline As String
    End Structure
    ''' <summary>
    ''' Has no declared type, so NamesReturn is resolved at run time when Form_Unload calls it. It
    ''' may be Nothing, in which case no call is made.
    ''' </summary>
    Public NamesCallingForm    'RegistrationWerks or TagsToTeams
    Public PageNum As Integer

    Dim ReadFile As String         'the full file name
    Dim TempReadFile As String    'work variable
    ''' <summary>
    ''' Rows are stored from index 1, and the final slot is always left empty by ReadTeamData, so
    ''' the preview loops stop one short of UBound.
    ''' </summary>
    Dim SpreadSheetRows() As String    'These rows from the spreadsheet are show for help in choosing columns

    Dim Label11First As String
    ''' <summary>
    ''' The first line of NamesOptions.txt, read in and written back unchanged.
    ''' </summary>
    Dim FileBoxIndex As String
    ''' <summary>
    ''' Savedlist and NewList hold the text for the OLD and NEW boxes, indexed like Items and sized
    ''' to ColumnListSize in Form_Load.
    ''' </summary>
    Dim Savedlist() As String    'Lines of teams, current data path, written from/to the file
    Dim NewList() As String
    Dim FileNotFound As Boolean
    Dim FileLoaded As Boolean       'TRUE if OK, FALSE if some failure to find or load it.
    Dim ConnectHelpClicked As Boolean
    ''' <summary>
    ''' While True, every new List1 selection rewrites the help dialog with text for that item.
    ''' </summary>
    Dim HelpSpecific As Boolean
    Dim HelpWindow As HelpDialog     'for access from a Help Click

    Dim HelpDialogTitle As String
    ''' <summary>
    ''' Repeats an arrow click while the mouse button is held on an arrow. It is created and wired
    ''' fresh in each Form_Load.
    ''' </summary>
    Dim Timer1 As System.Windows.Threading.DispatcherTimer



    ''' <summary>
    ''' Also fires from the width change at the end of Form_Load. Before FormJustLoaded is set, it
    ''' leaves the height alone.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged

        If FormJustLoaded = True Then
            'We keep the ratio WIDTH to HEIGHT the same always.  Tune it to fit vertical on screen.
            Dim NewHeight As Double : NewHeight = MyRatio * Me.Width + TitleHeight
            Me.Height = NewHeight
        End If

    End Sub

    ''' <summary>
    ''' Resets every piece of the form's state and then reloads the saved mapping. It is also called
    ''' again from MnuCancelLink_Click after NamesOptions.txt is deleted, which is why every array
    ''' and flag is rebuilt here rather than only declared.
    ''' </summary>
    Private Sub Form_Load() Handles MyBase.Loaded

        Dim Itemcount As Integer
        Dim Form1Width As Double : Form1Width = 580
        Dim Form1Height As Double : Form1Height = 410
        TitleHeight = 30

        Me.Height = Form1Height + TitleHeight
        Me.Width = Form1Width
        ' Height is kept at MyRatio times width plus the title bar. MyRatio = 410 / 580 =
        ' 0.707, so a width of 580 gives 0.707 * 580 + 30 = 440.
        MyRatio = Form1Height / Form1Width    ' ratio  should be 1/1.414
        ' On the first load FormJustLoaded is still False, so this does nothing. On a reload it
        ' reapplies the ratio to the current width.
        Me_Sizechanged()

        ' Only the first load holds the caller's window messages. A reload must not replace them
        ' with this form's own "Connect." text.
        If Not FormJustLoaded Then
            WINDOWMESSAGEhold = WINDOWMESSAGE
            MAINMESSAGEhold = MAINMESSAGE
        End If
        WINDOWMESSAGE = "Connect."

        Timer1 = New System.Windows.Threading.DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(800)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick

        RogaineID.OpenForm = Me.Name
        Label1.Content = "Click on an item below."
        Label2.Content = "If none, choose 0. The SAVED Column is None."
        Label7.Content = "<"c
        Label9.Content = ">"c
        Label10.Content = "<"c
        Label12.Content = ">"c


        ' The preview shows this many spreadsheet rows, and ReadTeamData stops reading after the
        ' same count.
        DisplayedLineCount = 10    'number of lines shown in the help part of form.
        ReDim SpreadSheetRows(1)
        SpreadSheetRows(1) = ""
        ReDim FileList1(0)
        ReadFile = ""
        TempReadFile = ""
        Label13.Content = ""

        ' Starts in single-column layout. Only the names row switches to two columns, in
        ' List1_Click.
        OneColumn()

        ' Every item starts as nothing saved (-1), nothing accepted (-1) and default column 0.
        ' OpenNamesOptions overwrites these when a saved file exists.
        For Itemcount = 1 To 6
            Items(Itemcount).SavedColumn = -1     'reset default.
            Items(Itemcount).DefaultColumn = 0
            Items(Itemcount).AcceptedColumn = -1
            Items(Itemcount).SecondColumn = 0
            Items(Itemcount).DefaultColumn = 0
        Next Itemcount

        NamesExtension = 0

        ' Until a spreadsheet is read or options are loaded, the team number's default column is
        ' -1. SearchForDefaults later sets it to 1.
        Items(1).DefaultColumn = -1
        Items(1).ItemName = "TEAM NUMBER"
        Items(2).ItemName = "PEOPLES NAMES"
        Items(3).ItemName = "CATEGORY"
        Items(4).ItemName = "COURSE"
        Items(5).ItemName = "HANDICAP"
        Items(6).ItemName = "TEAM NAME"

        List1.Items.Clear()
        List1.Items.Add("")
        List1.Items.Add(" TEAM NUMBER")
        List1.Items.Add(" PEOPLES NAMES")
        List1.Items.Add(" CATEGORY")
        List1.Items.Add(" COURSE")
        List1.Items.Add(" HANDICAP")
        List1.Items.Add(" TEAM NAME")
        List1.SelectedIndex = 1
        LastListItem = 1
        ActiveItem = 1

        Label1.Content = "Click on an item below."
        Label2.Content = "If none, choose 0. The SAVED Column is None."

        ' Six, because row 0 of the list is the blank line.
        ColumnListSize = List1.Items.Count - 1
        ReDim Savedlist(ColumnListSize)
        ReDim NewList(ColumnListSize)
        For Itemcount = 0 To ColumnListSize
            Savedlist(Itemcount) = ""
            NewList(Itemcount) = ""
        Next Itemcount
        FileBoxIndex = "0"
        ' Draws the OLD and NEW boxes with their headings while the lists are still empty.
        ShowChoices()
        FileNotFound = False
        FileLoaded = False
        MultiColumn = False

        ' Must run after the Items and list arrays are sized. It fills them from NamesOptions.txt
        ' and may read the spreadsheet and call FillLabels.
        OpenNamesOptions()    'Fill the control with the Saved Columns
        If TEXTVISIBLE Then TEXT_WINDOW.LastWindow = Me
        ConnectHelpClicked = False
        HelpSpecific = False
        Label7.ToolTip = "Left-Click to go back one column." & vbCrLf & "Hold button down for fast indexing."
        Label9.ToolTip = "Left-Click to go forward one column." & vbCrLf & "Hold button down for fast indexing."
        Label10.ToolTip = "Left-Click to go back one column." & vbCrLf & "Hold button down for fast indexing."
        Label12.ToolTip = "Left-Click to go forward one column." & vbCrLf & "Hold button down for fast indexing."

        FormJustLoaded = True
        ' This width change raises SizeChanged with FormJustLoaded now True, so the height follows
        ' the ratio.
        Me.Width = Me.Width * SCREENMAG

        SUBMESSAGE = "Connect.Form_Load "
        If Err.Number <> 0 Then ADDtoLOG()


    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Saving needs a spreadsheet path, because SaveNamesOptions writes that path and the
    ''' spreadsheet's file date into NamesOptions.txt.
    ''' </summary>
    Private Sub Command1_Click()

        If ReadFile = "" Then
            MESSAGEACTIVE = True
            MsgBox("Can't save anything until you choose a spreadsheet text file from the FILE Menu.")
        Else
            SaveNamesOptions()
        End If
    End Sub
    ''' <summary>
    ''' Commits the arrow labels to the active item. List1_Click then takes its same-row shortcut
    ''' straight into FillLabels, so FillLabels, which calls Accept when the labels differ, runs
    ''' once more and stops because the labels now match.
    ''' </summary>
    Private Sub Accept()
        '   puts the NEW items into the 7-line box beside ITEMS box. User selects a line to start with.
        '
        If ERRORTRAP Then On Error Resume Next
        Items(ActiveItem).AcceptedColumn = Val(Label8.Content)
        Items(ActiveItem).SecondColumn = Val(Label11.Content)
        List1_Click()
        SUBMESSAGE = "Accept"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub
    ''' <summary>
    ''' Undoes unsaved choices. Items that were never saved go back to -1, the names range goes back
    ''' to NamesExtension, and the labels show the selected row's saved values before FillLabels
    ''' redraws.
    ''' </summary>
    Private Sub Command3_Click()
        'Restores the column values to SAVED ones.
        If ERRORTRAP Then On Error Resume Next
        Dim ItemNumber As Integer, Itemcount As Integer
        For Itemcount = 1 To 6    'Zero is not to be used.
            Items(Itemcount).AcceptedColumn = Items(Itemcount).SavedColumn
        Next Itemcount
        ' Only the names item keeps a second column on file, so only it needs this restored.
        Items(2).SecondColumn = NamesExtension
        ItemNumber = List1.SelectedIndex
        Label8.Content = CStr(Items(ItemNumber).SavedColumn)
        Label11.Content = CStr(Items(ItemNumber).SecondColumn)
        FillLabels()

        SUBMESSAGE = "Connect.Command3_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Close raises Closing, which runs ExitCheck again. Because the first pass either saved or hid
    ''' the SAVE button, the second pass does not ask again.
    ''' </summary>
    Private Sub Command4_ClickHandler() Handles Command4.Click
        ExitCheck()
        If RogaineID.QuitButton Then Me.Close()
    End Sub
    Public Sub CloseForm()
        ExitCheck()

    End Sub
    ''' <summary>
    ''' Sets RogaineID.QuitButton to say whether closing may go ahead. SAVE (Command1) being visible
    ''' is the only sign of unsaved changes. MsgBox answers 6 for Yes, 7 for No and 2 for Cancel.
    ''' </summary>
    Private Sub ExitCheck()

        If ERRORTRAP Then On Error Resume Next
        RogaineID.QuitButton = True
        If Command1.Visibility = Windows.Visibility.Visible Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have made changes. Do you want to SAVE before exiting ?", MsgBoxStyle.YesNoCancel, "* COLUMNS CHANGED ****")
            ' Choosing Yes with no spreadsheet chosen cannot save, so the close is refused.
            If Reply = 6 And ReadFile = "" Then
                MESSAGEACTIVE = True
                MsgBox("Can't save anything until you choose a spreadsheet text file from the FILE Menu.")
                RogaineID.QuitButton = False
                Exit Sub
            ElseIf Reply = 6 Then     'YES
                ' After saving, FillLabels hides Command1 because saved and accepted columns now
                ' match, so later close events do not prompt again.
                SaveNamesOptions()
                MESSAGEACTIVE = True
                MsgBox("Saved.")
            ElseIf Reply = 2 Then
                RogaineID.QuitButton = False
                If Err.Number <> 0 Then Err.Clear() 'if cancel, clear the error from being forced to select a spreadsheet.
                Exit Sub
                ' Canceled. Come back to Connect.
            ElseIf Reply = 7 Then     'NO
                ' Hiding SAVE marks the changes as dropped, so Form_Unload and the Closing pass do
                ' not ask again.
                Command1.Visibility = Windows.Visibility.Hidden 'do not save.
                ' Quit without saving.
            End If
        End If
        If HelpWindow IsNot Nothing Then HelpWindow.Close()


        SUBMESSAGE = "Connect.ExitCheck"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub

    ''' <summary>
    ''' MESSAGEACTIVE is set before each message box. Reactivation after a box closes only refocuses
    ''' this window; any other activation registers it with the text window.
    ''' </summary>
    Private Sub Form_Activate()
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Me.Focus()
        Else
            If ERRORTRAP Then On Error Resume Next    ' in case TEXT_WINDOW is not set yet.
            If TEXTVISIBLE Then TEXT_WINDOW.LastWindow = Me

        End If
    End Sub

    Private Sub Form_Deactivate()

        If Not TEXTHOT Then Me.Close()
    End Sub


    ''' <summary>
    ''' Cancel or a failed save leaves QuitButton False, and cancelling the event keeps the window
    ''' open.
    ''' </summary>
    Private Sub Form_ClosingHandler(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ExitCheck()
        If Not RogaineID.QuitButton Then e.Cancel = True
    End Sub
    Private Sub Form_UnloadHandler(sender As Object, e As EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub
    ''' <summary>
    ''' Runs after the window has closed. If SAVE is still visible it asks again. It then returns
    ''' control to the calling form, hands the text window back to the window named WPFRogaineID,
    ''' and restores the window messages held in Form_Load.
    ''' </summary>
    Private Sub Form_Unload()


        If ERRORTRAP Then On Error Resume Next

        If Command1.Visibility = Windows.Visibility.Visible Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have made changes. Do you want to SAVE before exiting ?", MsgBoxStyle.YesNoCancel, "* COLUMNS CHANGED ****")
            If Reply = 6 Then     'YES
                SaveNamesOptions()
                MESSAGEACTIVE = True
                MsgBox("Saved.")
            ElseIf Reply = 2 Then
                RogaineID.QuitButton = False
                Me.Close() 'Ignore if cancel the cancel.
                If Err.Number <> 0 Then Err.Clear() 'if cancel, clear the error from being forced to select a spreadsheet.
                Exit Sub                   ' Canceled. Come back to Connect.
            ElseIf Reply = 7 Then     'NO
                Command1.Visibility = Windows.Visibility.Hidden 'do not save.
                ' Quit without saving.
            End If
        End If
        If HelpWindow IsNot Nothing Then HelpWindow.Close()
        If NamesCallingForm IsNot Nothing Then
            NamesCallingForm.NamesReturn()      'force a return to the calling form.
        End If
        If TEXTVISIBLE Then
            Dim MyForm As Window
            ' The text window is handed back to the window named WPFRogaineID.
            For Each MyForm In Application.Current.Windows
                If MyForm.Name = "WPFRogaineID" Then
                    TEXT_WINDOW.LastWindow = MyForm
                End If
            Next
        End If
        If HelpWindow IsNot Nothing Then HelpWindow.Close()
        WINDOWMESSAGE = WINDOWMESSAGEhold
        MAINMESSAGE = MAINMESSAGEhold
        SUBMESSAGE = "Connect.Form_Unload"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label1_ClickHandler() Handles Label1.PreviewMouseUp
        Label1_Click()
    End Sub
    ''' <summary>
    ''' The status label doubles as a shortcut to the file dialog, but only while it shows this
    ''' prompt.
    ''' </summary>
    Private Sub Label1_Click()
        If Label1.Content.ToString = "Find Spreadsheet from FILE menu." Then MnuFile_Click()
    End Sub

    ''' <summary>
    ''' The first click acts at once. The timer then waits 800 ms before repeating while the button
    ''' stays down.
    ''' </summary>
    Private Sub Label10_ClickHandler() Handles Label10.PreviewMouseLeftButtonDown
        Label10_Click()
        Timer1.Interval = TimeSpan.FromMilliseconds(800)
        Timer1.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Moves the last names column left but never below the first. With first 3 and last 5 it gives
    ''' 4; with last already 3 it stays 3, and any value below the first snaps back to it.
    ''' </summary>
    Private Sub Label10_Click()
        'SECOND COLUMN Decrement
        Dim StartColumn As Integer, LastColumn As Integer
        StartColumn = Val(Label8.Content)
        LastColumn = Val(Label11.Content)
        If LastColumn > StartColumn Then
            Label11.Content = CStr(LastColumn - 1)
        Else
            Label11.Content = CStr(StartColumn)    'set it back.
        End If
        FillLabels()
    End Sub

    Private Sub Label12_ClickHandler() Handles Label12.PreviewMouseLeftButtonDown
        Label12_Click()
        Timer1.Interval = TimeSpan.FromMilliseconds(800)
        Timer1.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Moves the last names column right. Nothing here caps it.
    ''' </summary>
    Private Sub Label12_Click()
        Label11.Content = CStr(CInt(Val(Label11.Content)) + 1)
        FillLabels()
    End Sub

    ''' <summary>
    ''' Moves the first column left by one, down to 0. For the team number row (index 1), column 1
    ''' is the lowest allowed, and a warning is shown instead.
    ''' </summary>
    Private Sub Label7_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim StartColumn As Integer, LastColumn As Integer
        StartColumn = Val(Label8.Content)
        LastColumn = Val(Label11.Content)
        If StartColumn = 1 And List1.SelectedIndex = 1 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You MUST choose a Team Number column. Zero is not allowed.", MsgBoxStyle.Critical, "ERROR. * * * ")
            Exit Sub
        End If
        If StartColumn > 0 Then     'Jan 2020. changed from 1 so that TEAM column does not go wrong.
            Label8.Content = CStr(StartColumn - 1)    'decrement it
        End If
        ' Keeps the range ordered when the second column is shown. With first 4 and last 2, the
        ' first becomes 3 and the last is raised to 3.
        If LastColumn < StartColumn - 1 And Label11.Visibility = Windows.Visibility.Visible Then Label11.Content = CStr(StartColumn - 1)
        FillLabels()
        SUBMESSAGE = "Connect.Label7_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Label7_ClickHandler() Handles Label7.PreviewMouseLeftButtonDown
        Label7_Click()
        Timer1.Interval = TimeSpan.FromMilliseconds(800)
        Timer1.IsEnabled = True
    End Sub
    Private Sub Label9_ClickHandler() Handles Label9.PreviewMouseLeftButtonDown
        Label9_Click()
        Timer1.Interval = TimeSpan.FromMilliseconds(800)
        Timer1.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Moves the first column right. If the range is shown and the last column would fall behind,
    ''' it moves with it: first 3 and last 3 become 4 and 4.
    ''' </summary>
    Private Sub Label9_Click()
        'Increment
        If ERRORTRAP Then On Error Resume Next
        Dim StartColumn As Integer, LastColumn As Integer
        Label8.Content = CStr(CInt(Val(Label8.Content) + 1))
        StartColumn = Val(Label8.Content)
        LastColumn = Val(Label11.Content)
        If LastColumn < StartColumn And Label11.Visibility = Windows.Visibility.Visible Then Label11.Content = CStr(StartColumn)
        FillLabels()
        SUBMESSAGE = "Connect.Label9_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' After the first tick, the interval drops to 160 ms, giving about six steps a second. The
    ''' arrow currently under the mouse is repeated, and moving off every arrow stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick()
        Timer1.Interval = TimeSpan.FromMilliseconds(160)
        If Label7.IsMouseOver Then
            Label7_Click()
        ElseIf Label9.IsMouseOver Then
            Label9_Click()
        ElseIf Label10.IsMouseOver Then
            Label10_Click()
        ElseIf Label12.IsMouseOver Then
            Label12_Click()
        Else
            Timer1.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Releasing the left button anywhere on the window ends fast indexing.
    ''' </summary>
    Private Sub Mouse_Up(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        Timer1.IsEnabled = False
    End Sub

    Private Sub List1_ClickHandler() Handles List1.PreviewMouseUp
        List1_Click()
    End Sub
    ''' <summary>
    ''' On a new row, switches to the two-column layout for names and the single-column layout
    ''' otherwise. It loads the arrow labels from the item's accepted columns, or from its default
    ''' when none is accepted yet (-1).
    ''' </summary>
    Private Sub List1_Click()

        If ERRORTRAP Then On Error Resume Next
        ' A re-click, and every call made from Accept, only redraws. This keeps labels the user
        ' has just changed from being reset to stored values.
        If List1.SelectedIndex = LastListItem Then
            FillLabels()
            Exit Sub
        End If


        Select Case List1.SelectedIndex
            Case 2                   '2 columns
                TwoColumns()
            Case Else                 'all others
                OneColumn()
        End Select

        ' Row 0 is the blank first list line, so selection is forced onto a real item.
        If List1.SelectedIndex < 1 Then List1.SelectedIndex = 1    'force selection of a row. Row 0 is null.
        ActiveItem = List1.SelectedIndex
        'Default positions....
        Label8.Content = CStr(Items(ActiveItem).DefaultColumn)
        Label11.Content = CStr(Items(ActiveItem).DefaultColumn)
        If Items(ActiveItem).AcceptedColumn <> -1 Then    'Already are one or more columns assigned to this
            Label8.Content = CStr(Items(ActiveItem).AcceptedColumn)
            Label11.Content = CStr(Items(ActiveItem).SecondColumn)
        End If
        If HelpSpecific Then MnuHelpSpecific_Click()
        FillLabels()
        LastListItem = List1.SelectedIndex
        SUBMESSAGE = "Connect.List1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuCancelLink_ClickHandler() Handles MnuCancelLink.Click
        MnuCancelLink_Click()
    End Sub
    ''' <summary>
    ''' Deleting NamesOptions.txt and rerunning Form_Load clears every mapping and the spreadsheet
    ''' link, because OpenNamesOptions then finds no file. The read-only attribute is cleared first
    ''' so the delete can succeed.
    ''' </summary>
    Private Sub MnuCancelLink_Click()

        'Cancels link to the Spreadsheet Text File.
        If ERRORTRAP Then On Error Resume Next
        Dim FileExists As Boolean, FileName As String
        FileName = PARENTPATH & "\NamesOptions.txt"
        FileExists = My.Computer.FileSystem.FileExists(FileName)
        If FileExists Then
            IO.File.SetAttributes(FileName, IO.FileAttributes.Normal)
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(FileName)
        End If
        FileName = Dir(PARENTPATH & "\", vbDirectory)
        Form_Load()
        MnuShowPath.IsEnabled = True
        MnuCancelLink.IsEnabled = True

        SUBMESSAGE = "Connect.MnuCancelLink_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuFile_ClickHandler() Handles MnuFile.Click
        MnuFile_Click()
    End Sub
    ''' <summary>
    ''' Opens a file dialog for the spreadsheet text file. It starts in the previously linked folder
    ''' when NamesOptions.txt has at least five lines, and otherwise in TeamData if that exists. A
    ''' chosen full path is read and searched for likely columns.
    ''' </summary>
    Private Sub MnuFile_Click()

        'Insert FILE BROWSER
        If ERRORTRAP Then On Error Resume Next
        Dim OFD As New Microsoft.Win32.OpenFileDialog
        Dim DummyLine As String
        Dim DirPosition As Integer
        Dim LastBackSlashPosition As Integer
        Dim FileHandle As Integer
        Dim FileExists As Boolean

        ' Set dialog options
        OFD.InitialDirectory = PARENTPATH
        OFD.Multiselect = False
        OFD.DefaultExt = "txt"
        OFD.Filter = "Text documents (.txt)|*.txt"
        OFD.Title = "Find a text file to print..."
        FileExists = My.Computer.FileSystem.FileExists(PARENTPATH & "\NamesOptions.txt")
        If FileExists Then
            ReDim FileList1(0)
            FileHandle = FreeFile()
            FileOpen(FileHandle, PARENTPATH & "\NamesOptions.txt", OpenMode.Input)
            Do While Not EOF(FileHandle)
                CURRENT_LINE = LineInput(FileHandle)
                ReDim Preserve FileList1(UBound(FileList1) + 1)
                FileList1(UBound(FileList1)) = CURRENT_LINE
            Loop
            FileClose(FileHandle)
            FileBoxIndex = "0"
            If UBound(FileList1) >= 5 Then
                FileBoxIndex = FileList1(1)
                DummyLine = FileList1(5)
                ' Splits the saved path at its last backslash. For "C:\Ev\TeamData\entries.txt"
                ' (26 characters, last backslash at 15), DirPosition is 11, giving file name
                ' "entries.txt" and folder "C:\Ev\TeamData".
                LastBackSlashPosition = InStrRev(DummyLine, "\", -1, vbTextCompare)    ' Finds the last BACKSLASH position
                If LastBackSlashPosition <> 0 Then   'if backslash found then exclude everything up to and including it.
                    DirPosition = Len(DummyLine) - LastBackSlashPosition

                    Dim A As String : A = Microsoft.VisualBasic.Right(DummyLine, DirPosition)
                    OFD.FileName = A
                    OFD.InitialDirectory = Microsoft.VisualBasic.Left(DummyLine, LastBackSlashPosition - 1)
                End If

            End If
        Else
            DIRNAME = "TeamData"    ' Testing to see if it already exists
            DoesDirectoryExist()
            If DIREXISTS Then
                OFD.InitialDirectory = PARENTPATH & "\TeamData"
            Else
                OFD.InitialDirectory = PARENTPATH
            End If

        End If
        OFD.DefaultExt = ".txt"
        OFD.Filter = "Text files (*.txt)|*.txt"                   ' What's shown on the Filenames line
        If OFD.ShowDialog() = False Then
            ' The working directory is set back to PARENTPATH whether or not a file was chosen.
            ChDir(PARENTPATH)
            Exit Sub 'Selecting, or Editing a File
        End If

        ChDir(PARENTPATH)
        ' Requires a backslash at position 3 or later, as in a drive-qualified path, before the
        ' file is used.
        If InStr(3, OFD.FileName, "\", vbTextCompare) Then
            ReadFile = OFD.FileName
            TempReadFile = ReadFile
            ReadTeamData()
            SearchForDefaults()
            ' SearchForDefaults ends with a List1_Click on the row already selected, which takes
            ' the redraw-only path. The team number default therefore has to be put into Label8
            ' here.
            Label8.Content = Items(1).DefaultColumn.ToString
        End If

        FillLabels()
        SUBMESSAGE = "Connect.MnuFile_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Writes NamesOptions.txt as seven lines: the index, team column, first names column, last
    ''' names column (empty when equal to the first), spreadsheet path, an option line and the
    ''' spreadsheet's file date. FileList1 is rebuilt to match, so FillLabels no longer reports the
    ''' filename as changed.
    ''' </summary>
    Private Sub SaveNamesOptions()
        '
        If ERRORTRAP Then On Error Resume Next
        Dim temp As String = ""
        Dim ItemNumber As Integer
        Dim ReadNames As String, ReadHandicap As String
        '
        '   ****      SAVE THE RE EVENTS OPTIONS
        '
        For ItemNumber = 1 To UBound(Items)
            ' Items never chosen are stored as 0 (not used), so the file never holds -1 and the
            ' OLD box shows them as unused after saving.
            If Items(ItemNumber).AcceptedColumn = -1 Then Items(ItemNumber).AcceptedColumn = 0    'Set to zero, not used
            Items(ItemNumber).SavedColumn = Items(ItemNumber).AcceptedColumn
            Items(ItemNumber).Printline = Items(ItemNumber).ItemName & vbTab & CStr(Items(ItemNumber).AcceptedColumn) _
                & vbTab & CStr(Items(ItemNumber).DefaultColumn) & vbTab & CStr(Items(ItemNumber).SavedColumn)
        Next ItemNumber
        NamesExtension = Items(2).SecondColumn
        ReDim FileList1(6)
        WRITEFILENUMBER = FreeFile()
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\NamesOptions.txt", OpenMode.Output)
        ' Print adds no line end of its own, so each value carries vbNewLine.
        Print(WRITEFILENUMBER, FileBoxIndex & vbNewLine)
        FileList1(1) = FileBoxIndex
        Print(WRITEFILENUMBER, Items(1).AcceptedColumn & vbNewLine)
        FileList1(2) = CStr(Items(1).AcceptedColumn)
        Print(WRITEFILENUMBER, Items(2).AcceptedColumn & vbNewLine)
        FileList1(3) = CStr(Items(2).AcceptedColumn)
        If Items(2).AcceptedColumn = Items(2).SecondColumn Then
            temp = ""
        Else
            temp = CStr(Items(2).SecondColumn)
        End If
        Print(WRITEFILENUMBER, temp & vbNewLine)
        FileList1(4) = temp
        Print(WRITEFILENUMBER, ReadFile & vbNewLine)
        FileList1(5) = ReadFile

        ' Example option line for category 3, course 4, names in column 2, handicap 0 and team
        ' name 7: "CatColumn= 3,CourseColumn=
        ' 4,WithNames=TRUE,NameOfTeamColumn=7,HandicapColumn=0". When both handicap and team name
        ' are 0, the last two fields are left out.
        ReadNames = "WithNames=FALSE"
        If Items(2).AcceptedColumn <> 0 Then ReadNames = "WithNames=TRUE"
        ReadHandicap = ""
        If Items(5).AcceptedColumn <> 0 Or Items(6).AcceptedColumn <> 0 Then ReadHandicap = ",NameOfTeamColumn=" & CStr(Items(6).AcceptedColumn) & ",HandicapColumn=" & CStr(Items(5).AcceptedColumn)
        temp = "CatColumn= " & CStr(Items(3).AcceptedColumn) & ",CourseColumn= " & CStr(Items(4).AcceptedColumn) & "," & ReadNames & ReadHandicap
        Print(WRITEFILENUMBER, temp & vbNewLine)
        FileList1(6) = temp

        ' The spreadsheet's modification time is stored and also kept in LATESTNAMESDATE for use
        ' elsewhere.
        temp = CStr(FileDateTime(ReadFile))
        temp = "SpreadSheetDate=" & temp
        Print(WRITEFILENUMBER, temp & vbNewLine)
        LATESTNAMESDATE = temp

        FileClose(WRITEFILENUMBER)
        If Label1.Content.ToString = "Spreadsheet filename changed." Then Label1.Content = "Click on an item below."
        FillLabels()

        SUBMESSAGE = "Connect.SaveNamesOptions"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Hides the second-column arrows, box and preview, and clears MultiColumn so FillLabels
    ''' compares only the first column.
    ''' </summary>
    Private Sub OneColumn()
        If ERRORTRAP Then On Error Resume Next
        Label6.Visibility = Windows.Visibility.Hidden
        Label10.Visibility = Windows.Visibility.Hidden
        Rect10.Visibility = Windows.Visibility.Hidden
        Label11.Visibility = Windows.Visibility.Hidden
        Rect11.Visibility = Windows.Visibility.Hidden
        Label12.Visibility = Windows.Visibility.Hidden
        Rect12.Visibility = Windows.Visibility.Hidden
        Label14.Visibility = Windows.Visibility.Hidden
        Label5.Content = "Data in Column"
        MultiColumn = False
        SUBMESSAGE = "Connect.OneColumn"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Shows the second-column controls used for a names range, and sets MultiColumn so FillLabels
    ''' also compares Label11.
    ''' </summary>
    Private Sub TwoColumns()
        If ERRORTRAP Then On Error Resume Next

        Label5.Content = "From this column.."
        Label6.Visibility = Windows.Visibility.Visible
        Label10.Visibility = Windows.Visibility.Visible
        Rect10.Visibility = Windows.Visibility.Visible
        Label11.Visibility = Windows.Visibility.Visible
        Rect11.Visibility = Windows.Visibility.Visible
        Label12.Visibility = Windows.Visibility.Visible
        Rect12.Visibility = Windows.Visibility.Visible
        Label14.Visibility = Windows.Visibility.Visible
        MultiColumn = True

        SUBMESSAGE = "Connect.TwoColumns"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Dropping the reference makes LoadHelpWindow build a fresh dialog.
    ''' </summary>
    Private Sub MnuHelpIntro_ClickHandler() Handles MnuHelpIntro.Click
        If HelpWindow IsNot Nothing Then HelpWindow = Nothing
        MnuHelpIntro_Click()
    End Sub
    Private Sub MnuHelpIntro_Click()

        HelpSpecific = False
        HelpMessage = ""
        HelpMessage += " This Window sets up linkages to enable creation of the Tagnums.txt file from a spreadsheet." & vbCrLf
        HelpMessage += " The preferred way of creating Tagnums.txt is from a dedicated spreadsheet 'EventEntries.xls' " & vbCrLf
        HelpMessage += " rather than this method. 'EventEntries.xls' contains macros (internal programs) which creates Tagnums.txt" & vbCrLf
        HelpMessage += " " & vbCrLf
        HelpMessage += " Using this window along with the TAGS to TEAMS window is preferred only if you are allocating Tags" & vbCrLf
        HelpMessage += " directly to people at Event Registration time." & vbCrLf
        HelpMessage += " " & vbCrLf
        HelpMessage += " You need a spreadsheet with Team Numbers in one column, and Names in another." & vbCrLf
        HelpMessage += " You should also have columns for Categories and Course. Columns for Team Name, and Handicap, are optional." & vbCrLf
        HelpMessage += " The spreadsheet must be saved as a .txt file (tab-delimited) in the TeamData subdirectory. Use the FILE...Menu to select your spreadsheet file." & vbCrLf
        HelpMessage += " The text file must have tab-delimited columns." & vbCrLf
        HelpMessage += "" & vbCrLf
        HelpMessage += " From this window, you choose which column holds the team number, which holds the names, categories etc." & vbCrLf
        HelpMessage += " The box at the left shows the item being assigned, and you use the < and > arrows to select its column." & vbCrLf
        HelpMessage += "" & vbCrLf
        HelpMessage += " Click on an item in the left list and click HELP for more details about that item." & vbCrLf
        HelpMessage += " The HELP Menu shows information specific to the selected line (Pale blue background) in the box." & vbCrLf
        HelpMessage += "" & vbCrLf
        HelpMessage += " If you do not want an item to be allocated, select Column 0 for it." & vbCrLf
        HelpMessage += " " & vbCrLf
        HelpMessage += "" & vbCrLf
        LoadHelpWindow()

    End Sub

    Private Sub MnuHelpSpecific_ClickHandler() Handles MnuHelpSpecific.Click
        HelpSpecific = True
        If HelpWindow IsNot Nothing Then HelpWindow = Nothing
        MnuHelpSpecific_Click()
    End Sub
    ''' <summary>
    ''' Chooses help text and title by the selected list row; row 0 or no selection gets the general
    ''' text. The text is passed to the dialog through CURRENT_LINE in LoadHelpWindow.
    ''' </summary>
    Private Sub MnuHelpSpecific_Click()
        HelpMessage = ""
        Select Case List1.SelectedIndex
            Case 1
                HelpMessage += " You MUST have a team number column in your spreadsheet file." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Use the < and > arrows to see the file contents column by column." & vbCrLf
                HelpMessage += " When you get to the right one, proceed to another heading by clicking in the left box." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " The new column choices you have made will show in the box labelled NEW." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished."
                HelpMessage += " "
                HelpMessage += " Click another item for help on that item."
                HelpDialogTitle = "TEAM NUMBER HELP."
            Case 2
                HelpMessage += " It is highly desirable to have Names in your results." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Choose Column 0 if there are no peoples names. You may use TEAM names further down." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Use the LEFT < and > arrows to see the file contents column by column," & vbCrLf
                HelpMessage += " until it shows the names you desire. The right box shows the same column also." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " If Names are spread over more than one column, use the LEFT < and > arrows to choose the first column," & vbCrLf
                HelpMessage += " then use the RIGHT < and > arrows to choose the last column." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Proceed to a new item when you are happy." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Click another item for help on that item." & vbCrLf
                HelpDialogTitle = "PEOPLE'S NAMES HELP."

            Case 3
                HelpMessage += " You will most probably have Categories, such as M, W, XV etc." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Use the  < and > arrows to seletc the column for Categories." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " If there are no categories, choose column 0." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Proceed to a new item when you are happy." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Click another item for help on that item." & vbCrLf
                HelpDialogTitle = "CATEGORY HELP."
            Case 4
                HelpMessage += " If your Event Setup has used Course names, these must show in your spreadsheet." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Use the  < and > arrows to seletc the column for Courses." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " If there is no Course column, choose column 0, and" & vbCrLf
                HelpMessage += " all teams will then default to Course 0." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Proceed to a new item when you are happy." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Click another item for help on that item." & vbCrLf
                HelpDialogTitle = "COURSE HELP."
            Case 5
                HelpMessage += " Most probably, you will not have handicaps. Choose Column 0 for this item." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Handicaps are bonus points which are added automatically to teams." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " If there ARE handicaps in your event, choose the column which holds these points." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Proceed to a new item when you are happy." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Click another item for help on that item." & vbCrLf
                HelpDialogTitle = "HANDICAP HELP."
            Case 6
                HelpMessage += " Team names are optionally included, along with or instead of people's names." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Choose the column for Team Names. If none, choose Column 0." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " If there ARE handicaps in your event, choose the column which holds these points." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Proceed to a new item when you are happy." & vbCrLf
                HelpMessage += " Click SAVE when all choices are finished." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Click another item for help on that item." & vbCrLf
                HelpDialogTitle = "HELP WITH NAME OF TEAM."
            Case Else
                HelpMessage += " You must choose an item from the box on the left." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpMessage += " Click a word in the box and its background goes pale blue." & vbCrLf
                HelpMessage += " It is the the selected item." & vbCrLf
                HelpMessage += "" & vbCrLf
                HelpDialogTitle = "Information"
        End Select
        LoadHelpWindow()

    End Sub
    ''' <summary>
    ''' If the tracked dialog was closed by the user, it clears the reference and HelpSpecific and
    ''' shows nothing. Otherwise it closes any window named WPFHelpDialog before creating a new one,
    ''' so only one help dialog is open. The text reaches the dialog through CURRENT_LINE just
    ''' before LoadLinesDirect.
    ''' </summary>
    Private Sub LoadHelpWindow()
        If ERRORTRAP Then On Error Resume Next
        If HelpWindow IsNot Nothing Then
            If HelpWindow.IsClosed Then
                HelpWindow = Nothing
                HelpSpecific = False    'in case the dialog is closed using the CLOSE BUTTON at topright.
                Exit Sub
            End If
        End If
        If HelpWindow Is Nothing Then   ' Because the .hide and .show properties do not work in WPF.
            Dim Window As Object
            For Each Window In System.Windows.Application.Current.Windows
                If Window.Name = "WPFHelpDialog" Then
                    Window.Close()
                End If
            Next
            Dim MyCancelButtonName As HelpDialog = New HelpDialog
            MyCancelButtonName.MyCancelButton.Content = "CLOSE"
            MyCancelButtonName.BackButton.Visibility = Windows.Visibility.Hidden
            MyCancelButtonName.NextButton.Visibility = Windows.Visibility.Hidden
            MyCancelButtonName.CallingForm = Me
            HelpWindow = MyCancelButtonName
        End If
        HelpWindow.NewTitle = HelpDialogTitle
        HelpWindow.Show()
        CURRENT_LINE = HelpMessage
        HelpWindow.LoadLinesDirect()
        SUBMESSAGE = "Connect.LoadHelpWindow"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Clearing HelpSpecific stops List1_Click from refreshing the help text on later selections.
    ''' </summary>
    Public Sub ReturnFromHelpDialog()
        HelpSpecific = False
    End Sub
    ''' <summary>
    ''' Central redraw, run after every column change. It builds the status message, detects
    ''' changes, fills the OLD/NEW boxes, sets the SAVE and restore buttons, draws the preview, and
    ''' finally calls Accept when the labels differ from the stored choice. Accept comes back here
    ''' once, and then Changed is False.
    ''' </summary>
    Private Sub FillLabels()
        If ERRORTRAP Then On Error Resume Next
        Dim temp As String
        Dim ColumnPosition As Integer
        Dim index As Integer
        Dim Itemcount As Integer
        Dim Changed As Boolean
        Dim Top12 As String
        If ActiveItem = 0 Then
            If Label1.Content.ToString <> "Spreadsheet filename changed." Then Label1.Content = "Click on an item below."

            Label2.Content = ""
            Exit Sub
        End If
        If FileLoaded = False Then
            Label1.Content = "Find Spreadsheet from FILE menu."
        Else
            Label1.Content = "Click on an item below."
        End If



        ' The message describes the stored choice. It is blanked when nothing differs from the
        ' saved file, or when the labels no longer match the stored choice.
        temp = ""
        'shows the saved column for the item in Column 2
        'shows the spreadsheet column wanted in Column 1.
        ColumnPosition = Items(ActiveItem).AcceptedColumn

        If ColumnPosition = -1 Then
            If List1.SelectedIndex = 1 Then
                temp = "You MUST choose a Team number column."
            Else
                temp = "Choose a " & Items(ActiveItem).ItemName & " column. If none, choose 0."
            End If
        ElseIf ColumnPosition = 0 Then
            temp = "You have chosen no " & Items(ActiveItem).ItemName & " column."
        Else
            temp = "You have chosen " & Items(ActiveItem).ItemName & " column " & CStr(ColumnPosition)
            If MultiColumn = True Then
                If Items(ActiveItem).AcceptedColumn <> Items(ActiveItem).SecondColumn Then
                    temp = "You have chosen " & Items(ActiveItem).ItemName & " columns " & CStr(ColumnPosition) _
                    & " to " & CStr(Items(ActiveItem).SecondColumn)
                End If
            End If

            If Items(ActiveItem).SavedColumn = -1 Then  'there is NO existing column for it.
                temp = temp & "."
            ElseIf MultiColumn Then      'two columns
                ' For a names range, "to replace" is added unless both ends equal the saved first
                ' column. The message is cleared when saved, first and last are all the same.
                If ColumnPosition <> Items(ActiveItem).SavedColumn Or ColumnPosition <> Items(ActiveItem).SecondColumn Then
                    temp = temp & " to replace column " & CStr(Items(ActiveItem).SavedColumn) & "."
                End If
                If Items(ActiveItem).SavedColumn = Items(ActiveItem).AcceptedColumn And Items(ActiveItem).AcceptedColumn = Items(ActiveItem).SecondColumn Then
                    temp = ""
                End If
            Else   'one column
                If ColumnPosition <> Items(ActiveItem).SavedColumn Then
                    temp = temp & " to replace column " & CStr(Items(ActiveItem).SavedColumn) & "."
                End If
                If Items(ActiveItem).SavedColumn = Items(ActiveItem).AcceptedColumn Then
                    temp = ""
                End If
            End If    'one or more columns.

            If MultiColumn = False Then
                If CInt(Val(Label8.Content)) <> ColumnPosition Then temp = ""
            Else      'Two columns
                ' In range mode the message survives only if both labels still match the accepted
                ' first and last columns.
                If Not (CInt(Val(Label11.Content)) = Items(ActiveItem).SecondColumn And CInt(Val(Label8.Content)) = Items(ActiveItem).AcceptedColumn) Then
                    temp = ""
                End If        'changed from AND -  "the names continues into a second column..."
            End If        'two or more columns.
        End If


        '      Code to test if Columns are changed.
        ColumnPosition = Items(ActiveItem).AcceptedColumn
        Changed = False
        If MultiColumn = False Then
            If CInt(Val(Label8.Content)) <> ColumnPosition Then Changed = True   'set changed flag - okay here. 
        Else     'Two columns  Cannot allow names to be outside a column adjacent to first one.
            ' Setting the first names column to 0 keeps the old last column in Names2 and zeroes
            ' Label11. When the arrows later take the first column to 1, Label9 sets Label11 to
            ' "1" and Names2 is put back. Example: range 2-3, first set to 0, Names2 "3"; first
            ' raised to 1, so Label11 returns to 3.
            If Not (CInt(Val(Label8.Content)) = ColumnPosition And CInt(Val(Label11.Content)) = Items(ActiveItem).SecondColumn) Then
                If CInt(Val(Label8.Content)) = 0 Then
                    Names2 = Label11.Content.ToString    'save the names second column
                    Label11.Content = "0"

                ElseIf Label11.Content.ToString = "1" Then   'if second part of names is 1 when it should be 0
                    If Names2 <> "0" AndAlso Names2 <> "" Then Label11.Content = Names2   'restore it unless name column = 0
                End If
                Changed = True
            Else
                If CInt(Val(Label11.Content)) <> Items(ActiveItem).SecondColumn Then Changed = True
            End If
        End If        'two or more columns.

        If Changed And temp <> "" Then
            temp = temp & vbCrLf & "Your changed choices show in the NEW box."
        Else
            temp = temp & vbCrLf & "Use the arrows to change."
        End If
        Label2.Content = temp

        '******     HERE WE SHOW ALL THE CHOICES OF COLUMN NUMBERS


        For Itemcount = 1 To UBound(Savedlist)
            If Items(Itemcount).SavedColumn = -1 Then
                Savedlist(Itemcount) = ""

            Else
                Savedlist(Itemcount) = " " & CStr(Items(Itemcount).SavedColumn)
            End If
            If Items(Itemcount).AcceptedColumn = -1 Or Items(Itemcount).AcceptedColumn = Items(Itemcount).SavedColumn Then
                NewList(Itemcount) = ""    'Dont want ot show unchanged or unused columns
            Else
                NewList(Itemcount) = " " & CStr(Items(Itemcount).AcceptedColumn)
                BYTEF = Items(Itemcount).AcceptedColumn
            End If

        Next Itemcount

        '   Previously, savedlist(2) could be both names AND HANDICAP columns which is wrong.
        '   Changed so that handicaps are not shown here.
        ' SECOND NAME COLUMN may be extended
        If (Not (Items(2).SecondColumn = NamesExtension)) Or (Not Items(2).AcceptedColumn = Items(2).SavedColumn) Then
            If Items(2).AcceptedColumn <> Items(2).SecondColumn Then
                NewList(2) = " " & CStr(Items(2).AcceptedColumn) & "-" & CStr(Items(2).SecondColumn)
            Else
                NewList(2) = " " & CStr(Items(2).AcceptedColumn)
            End If
        Else
            NewList(2) = " "
        End If
        ' The OLD names row gains the saved last column, so saved 2 with NamesExtension 4 reads "
        ' 2-4".
        If (Not Items(2).SavedColumn = NamesExtension) And (Not Items(2).SavedColumn = -1) Then
            Savedlist(2) = Savedlist(2) & "-" & CStr(NamesExtension)
        End If
        '
        ShowChoices()

        'Hide or show the SAVE Button, Command1.
        Dim SomethingChanged As Boolean : SomethingChanged = False
        ' SAVE and restore are shown only while an item's accepted column differs from its saved
        ' one or the names range end has moved.
        For index = 1 To 6
            If Items(index).SavedColumn <> Items(index).AcceptedColumn Then SomethingChanged = True
        Next index
        If Items(2).SecondColumn <> NamesExtension Then SomethingChanged = True
        Command1.Visibility = Windows.Visibility.Hidden
        Command3.Visibility = Windows.Visibility.Hidden
        If SomethingChanged Then

            Command1.Visibility = Windows.Visibility.Visible
            Command3.Visibility = Windows.Visibility.Visible
        End If

        '
        '   Show the spreadsheet lines left of Click columns.
        '
        Label13.Content = ""
        Label14.Content = ""
        Top12 = ""
        ' For each preview row, TABPOS is the first chosen column. The code takes BYTE0 after
        ' TABCOUNT, drops a trailing tab, and keeps the text after the last remaining tab as that
        ' row's cell. Rows with too few columns show blank, and cells are cut to 15 characters.
        For Itemcount = 1 To UBound(SpreadSheetRows) - 1
            TABPOS = Val(Label8.Content)
            CURRENT_LINE = SpreadSheetRows(Itemcount)
            TABCOUNT()
            If Microsoft.VisualBasic.Right(BYTE0, 1) = vbTab Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 1)        'get rid of last tab.
            ColumnPosition = InStrRev(BYTE0, vbTab, -1, vbBinaryCompare)  'last tab or zero.
            temp = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - ColumnPosition)
            If TABCOUNTER < TABPOS - 1 Then temp = ""
            If Len(temp) > 15 Then temp = Microsoft.VisualBasic.Left(temp, 15)
            Label13.Content = Label13.Content.ToString & temp & vbCrLf
            ' The right box repeats the first column unless the range is wider. In that case it is
            ' replaced by cells found a further TABPOS (last minus first) columns along.
            Label14.Content = Label14.Content.ToString & temp & vbCrLf
            If CInt(Val(Label11.Content)) > CInt(Val(Label8.Content)) Then
                TABPOS = CInt(Val(Label11.Content)) - CInt(Val(Label8.Content))
                TABCOUNT()
                If Microsoft.VisualBasic.Right(BYTE0, 1) = vbTab Then BYTE0 = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 1)        'get rid of last tab.

                ColumnPosition = InStrRev(BYTE0, vbTab, -1, vbBinaryCompare)
                temp = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - ColumnPosition)
                If Len(temp) > 15 Then temp = Microsoft.VisualBasic.Left(temp, 15)

                Top12 = Top12 & temp & vbCrLf
                Label14.Content = Top12
            End If
        Next Itemcount
        '
        '   Changes text shown if ReadFile is different.
        If UBound(FileList1) >= 5 Then    'there is no line 5 if not loaded
            If FileList1(5) <> ReadFile And ReadFile <> "" Then     'But if the names file has been reloaded, we need to save...
                Command1.Visibility = Windows.Visibility.Visible    'must save ...
                MnuFile.Header = "Change Spreadsheet text file..."
                MnuShowPath.IsEnabled = True
                MnuCancelLink.IsEnabled = True
                Label1.Content = "Spreadsheet filename changed."    'tell click to save.
            ElseIf FileList1(5) = ReadFile And ReadFile = "" Then
                Label1.Content = "Find Spreadsheet from FILE menu."
            End If
        Else
            If FileLoaded = False Then
                Label1.Content = "Find Spreadsheet from FILE menu."
            End If
        End If
        ' Committing only on a real difference stops Accept and FillLabels from calling each other
        ' again.
        If Changed Then   'If actually changed, accept it. Otherwise, ambiguity if column is zero and NAMES may show wrong.
            Accept()
        End If
        SUBMESSAGE = "Connect.FillLabels"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Before reading, it makes sure a copy of the spreadsheet sits in PARENTPATH\TeamData,
    ''' creating the folder and copying the file when the path is outside it and AreFilesSame
    ''' reports a difference. It then reads up to DisplayedLineCount rows from ReadFile into
    ''' SpreadSheetRows.
    ''' </summary>
    Private Sub ReadTeamData()
        If ERRORTRAP Then On Error Resume Next
        FileLoaded = False
        'Name is in ReadFile. 
        ' Assumes the Path or directory is my.computer...TeamData\. If not,tries to copy the file there.
        ' otherwise assumes the path is in it.
        Dim BackSlashPosition As Integer
        BackSlashPosition = InStrRev(ReadFile, "\", -1, CompareMethod.Binary)   ' Finds the last BACKSLASH position
        Dim DirectoryInternalName As String
        Dim FileHandle As Integer
        Dim ShortReadFile As String
        Dim TeamFileName As String
        If BackSlashPosition <> 0 Then
            ShortReadFile = Microsoft.VisualBasic.Right(ReadFile, Len(ReadFile) - BackSlashPosition)  'extract the short filename
            TeamFileName = Microsoft.VisualBasic.Left(ReadFile, BackSlashPosition)     'extract the file path.
            ' The folder comparison ignores case, so a file already in TeamData is read where it
            ' is, without copying.
            If Microsoft.VisualBasic.UCase(TeamFileName) <> Microsoft.VisualBasic.UCase(PARENTPATH & "\TeamData\") Then

                DIRNAME = "TeamData"    ' Testing to see if it already exists
                DoesDirectoryExist()
                If Not DIREXISTS Then
                    DUMMYLINE = PARENTPATH & "\" & DIRNAME
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
                End If
                DirectoryInternalName = PARENTPATH & "\TeamData\" & ShortReadFile
                If Microsoft.VisualBasic.Dir(ReadFile) <> "" And DirectoryInternalName <> ReadFile Then
                    BYTE3 = ReadFile
                    BYTE4 = DirectoryInternalName
                    AreFilesSame()

                    If Not FILESARESAME Then
                        FileIO.FileSystem.CopyFile(ReadFile, DirectoryInternalName, True)    ' Makes a copy of Spreadsheet in TeamData
                        ' A failed copy leaves FileLoaded False and the rows unread, and the error
                        ' is cleared so it is not logged.
                        If Err.Number <> 0 Then
                            MESSAGEACTIVE = True
                            MsgBox("File " & ReadFile & " is copy-protected.")
                            Err.Clear() 'if clear the error from being forced to select a spreadsheet.
                            Exit Sub
                        End If
                    End If

                Else
                    MESSAGEACTIVE = True
                    MsgBox("File " & ReadFile & " not found.")
                    ' A missing source file is flagged so OpenNamesOptions will not then offer the
                    ' TeamData copy.
                    FileNotFound = True
                    Exit Sub
                End If
            End If
        End If

        FileLoaded = True
        FileHandle = FreeFile()
        FileOpen(FileHandle, ReadFile, OpenMode.Input)
        ReDim SpreadSheetRows(1)
        ' Each line is stored at the current top index, and then the array grows by one. With ten
        ' or more lines, the tenth lands at index 10, UBound becomes 11 and reading stops. A
        ' three-line file ends with rows 1 to 3 and UBound 4.
        Do While Not EOF(FileHandle)
            CURRENT_LINE = LineInput(FileHandle)
            SpreadSheetRows(UBound(SpreadSheetRows)) = CURRENT_LINE  'accrues the data lines.
            ReDim Preserve SpreadSheetRows(UBound(SpreadSheetRows) + 1)    '
            If UBound(SpreadSheetRows) > DisplayedLineCount Then Exit Do
        Loop
        FileClose(FileHandle)

        MnuFile.Header = "Change Spreadsheet text file..."
        MnuShowPath.IsEnabled = True
        MnuCancelLink.IsEnabled = True

        SUBMESSAGE = "Connect.ReadTeamData"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Loads the saved mapping when NamesOptions.txt has at least five lines, setting each item's
    ''' saved, accepted and default columns alike. It then reads the linked spreadsheet from its
    ''' saved path, or from the same file name in TeamData when only that copy exists.
    ''' </summary>
    Private Sub OpenNamesOptions()
        If ERRORTRAP Then On Error Resume Next

        Dim TempString As String
        Dim FileExists As Boolean
        Dim FileHandle As Integer
        Dim DummyLine As String
        Dim TryCopyTo As String
        Dim NameDataFileLine As String
        Dim BackSlashPosition As Integer



        '
        '   ****      SAVE OR READ THE FILENAME
        '
        'Save the index, the signature column, ,and finally, the Path and filename.

        FileExists = My.Computer.FileSystem.FileExists(PARENTPATH & "\NamesOptions.txt")

        ' Insert FileList code for accessing the FileList1(), then exclude fileinfo not on drive.
        If FileExists Then
            ReDim FileList1(0)
            FileHandle = FreeFile()
            FileOpen(FileHandle, PARENTPATH & "\NamesOptions.txt", OpenMode.Input)
            Do While Not EOF(FileHandle)
                CURRENT_LINE = LineInput(FileHandle)
                ReDim Preserve FileList1(UBound(FileList1) + 1)
                FileList1(UBound(FileList1)) = CURRENT_LINE
            Loop
            FileClose(FileHandle)
            If UBound(FileList1) >= 5 Then    'exclude not on drive file names.
                FileBoxIndex = FileList1(1)
                Items(1).SavedColumn = Val(FileList1(2))
                Savedlist(1) = " " & FileList1(2)
                Items(1).AcceptedColumn = Items(1).SavedColumn
                Items(1).DefaultColumn = Items(1).SavedColumn
                Label8.Content = Items(1).SavedColumn.ToString
                Items(2).SavedColumn = Val(FileList1(3))
                Savedlist(2) = " " & FileList1(3)
                Items(2).AcceptedColumn = Items(2).SavedColumn
                Items(2).DefaultColumn = Items(2).SavedColumn
                ' A non-zero fourth line is the last names column. An empty or zero line means a
                ' single names column, so the range end equals the first column.
                If CInt(Val(FileList1(4))) <> 0 Then
                    Items(2).SecondColumn = Val(FileList1(4))
                    Savedlist(2) = " " & FileList1(3) & "-" & FileList1(4)
                Else
                    Items(2).SecondColumn = Items(2).SavedColumn
                End If

                NamesExtension = Items(2).SecondColumn

                '   Force CheckBoxes at start
                If UBound(FileList1) >= 6 Then
                    '     OLD CODE READ THE SAVED CODE AND SETS DEFAULTS.
                    'We now prefer to read CHOOSEN columns and ignore defaults.
                    '
                    'Although this is indexed by the above index, I will not use index his time, just work sequentially 
                    'because the index is not implemented now.
                    CURRENT_LINE = FileList1(6)
                    StripToComma()   'CatColumn=
                    If Len(BYTE0) > 10 Then DummyLine = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 10) Else DummyLine = "0"
                    Items(3).SavedColumn = Val(DummyLine)
                    Savedlist(3) = " " & DummyLine
                    Items(3).AcceptedColumn = Items(3).SavedColumn
                    Items(3).DefaultColumn = Items(3).SavedColumn
                    StripToComma()   'CourseColumn=
                    If Len(BYTE0) > 13 Then DummyLine = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 13) Else DummyLine = "0"
                    Items(4).SavedColumn = Val(DummyLine)
                    Savedlist(4) = " " & DummyLine
                    Items(4).AcceptedColumn = Items(4).SavedColumn
                    Items(4).DefaultColumn = Items(4).SavedColumn
                    StripToComma()    'WithNames=TRUE (or FALSE)
                    If Microsoft.VisualBasic.Right(BYTE0, 5) = "FALSE" Then    'WithNames=FALSE, veriable = TRUE
                        Items(2).SavedColumn = 0
                        Savedlist(2) = " 0"
                        Items(2).AcceptedColumn = 0
                        Items(2).SecondColumn = 0
                    End If
                    StripToComma()    'CHECK FOR NameofTeamColumn=NUMBER, in file  e.g. LETTER
                    If Len(BYTE0) > 17 Then DummyLine = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 17) Else DummyLine = "0"
                    Items(6).SavedColumn = Val(DummyLine)
                    Savedlist(6) = " " & DummyLine
                    Items(6).AcceptedColumn = Items(6).SavedColumn
                    Items(6).DefaultColumn = Items(6).SavedColumn
                    StripToComma()    'If true, looks for a LetterColumn= and 
                    If Len(BYTE0) > 15 Then DummyLine = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 15) Else DummyLine = "0"
                    Items(5).SavedColumn = Val(DummyLine)
                    Savedlist(5) = " " & DummyLine
                    Items(5).AcceptedColumn = Items(5).SavedColumn
                    Items(5).DefaultColumn = Items(5).SavedColumn


                    ' Now we test for the TEAMDATA directory and a correct name.
                End If
                ' Only a saved path containing a backslash is followed up; otherwise no
                ' spreadsheet is read.
                TempString = FileList1(5)
                BackSlashPosition = InStrRev(TempString, "\", -1, vbTextCompare)

                If BackSlashPosition <> 0 Then  'if backslash found then exclude everything up to and including it.

                    NameDataFileLine = Microsoft.VisualBasic.Right(TempString, Len(TempString) - BackSlashPosition)

                    TryCopyTo = PARENTPATH & "\TeamData\" & NameDataFileLine
                    ' ReadFile keeps the saved path unless only the TeamData copy is found, or until
                    ' another spreadsheet is chosen from the FILE menu.
                    ReadFile = FileList1(5)    'this file name changes only when we read from  text file again.
                    MnuShowPath.IsEnabled = True
                    MnuCancelLink.IsEnabled = True
                    FileExists = My.Computer.FileSystem.FileExists(ReadFile)    'Look for original file in original PATH
                    If FileExists Then
                        TempReadFile = ReadFile
                        ReadTeamData()      'This reads file codes, and copies it if it does not exist, leaving ReadFile with actual file used.
                        FillLabels()
                        LATESTNAMESDATE = "SpreadSheetDate=" & CStr(FileDateTime(ReadFile))
                    Else    'Spreadsheet file is not in the original directoyr but is also possibly not in generic TeamData directory.
                        FileExists = My.Computer.FileSystem.FileExists(TryCopyTo)    'Look for original file in TeamData DIRECTORY
                        ' FileNotFound is set only by ReadTeamData. It stays False from Form_Load
                        ' unless an earlier read failed, and in that case neither the TeamData
                        ' copy nor the warning is offered.
                        If Not FileNotFound Then
                            If FileExists Then
                                MESSAGEACTIVE = True
                                Reply = MsgBox("File found in " & PARENTPATH & "\TeamData\" & vbCrLf & "but not in original " & ReadFile & "," _
                                    , MsgBoxStyle.Information, "FILE FOUND but not in original PATH.")
                                TempReadFile = TryCopyTo
                                ReadFile = TryCopyTo
                                ReadTeamData()      'This updates the NamesOptions.txt internal path with the new TEAMDATA directory path if we change PATH.
                                'This reads file codes, and copies it if it does not exist, leaving ReadFile with actual file used.
                                FillLabels()
                                LATESTNAMESDATE = "SpreadSheetDate=" & CStr(FileDateTime(TempReadFile))
                            Else    'We cannot find softcopy in directory or TeamData directory. Warn them and initiate new NamesOptions file if quit.
                                MESSAGEACTIVE = True
                                Reply = MsgBox("Can't find file " & ReadFile, MsgBoxStyle.Critical _
                            , "PATH\FILE NOT FOUND.")

                            End If
                        End If
                    End If
                End If
                '
            End If

        Else    ' open file does not EXIST
            Label1.Content = "Find Spreadsheet from FILE menu."
        End If


        SUBMESSAGE = "Connect.OpenNamesOptions"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub MnuShowPath_ClickHandler() Handles MnuShowPath.Click
        MnuShowPath_Click()
    End Sub
    ''' <summary>
    ''' Splits ReadFile at its last backslash to show name and folder separately. With no backslash,
    ''' including when no file is linked, it explains that saving needs a file first.
    ''' </summary>
    Private Sub MnuShowPath_Click()
        'Inform the user of complete PATH\FILE currently nams
        If ERRORTRAP Then On Error Resume Next
        Dim FileName As String, PathName As String
        Dim BackSlashPosition As Integer
        BackSlashPosition = InStrRev(ReadFile, "\", -1, CompareMethod.Text)   ' Finds the last BACKSLASH position
        If BackSlashPosition <> 0 Then  'if backslash found then exclude everything up to and including it.
            FileName = Microsoft.VisualBasic.Right(ReadFile, Len(ReadFile) - BackSlashPosition)
            PathName = Microsoft.VisualBasic.Left(ReadFile, BackSlashPosition - 1)
            MESSAGEACTIVE = True
            Reply = MsgBox("The Spreadsheet Filename is " & FileName & vbCrLf & "Its Path is " & PathName,
                MsgBoxStyle.OkOnly, "CURRENT SPREADSHEET FILE NAME.")
        Else
            MESSAGEACTIVE = True
            Reply = MsgBox("You have not yet opened a spreadsheet text file." & vbCrLf & _
            "You can experiment but you can't SAVE until you open one." & vbCrLf & _
                "Use the FILE... OPEN Menu to load your spreadsheet text file,",
                MsgBoxStyle.OkOnly, "NO SPREADSHEET FILE.")

        End If
        SUBMESSAGE = "Connect.MnuShowPath_Click"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Guesses each item's column from words found in the first rows (at most 10) and first 15
    ''' fields of each row, matched without regard to case. For most items the first match wins,
    ''' scanning row by row, so a header in row 1 takes precedence. All saved and accepted columns
    ''' are reset first, so every item shows as changed until saved.
    ''' </summary>
    Private Sub SearchForDefaults()
        If ERRORTRAP Then On Error Resume Next
        Dim ColumnLoop As Integer, LineLoop As Integer, index As Integer
        Dim ItemNumber As Integer
        Dim TeamCol As Integer
        Dim NamesCol As Integer
        Dim CatCol As Integer
        Dim CrsCol As Integer
        Dim HndcpCol As Integer
        Dim TeamNameCol As Integer
        TeamCol = 0
        NamesCol = 0
        CatCol = 0
        CrsCol = 0
        HndcpCol = 0
        TeamNameCol = 0
        For ItemNumber = 1 To 6
            Items(ItemNumber).SavedColumn = -1     'reset default.
            Items(ItemNumber).DefaultColumn = 0
            Items(ItemNumber).AcceptedColumn = -1
            Items(ItemNumber).SecondColumn = 0
            Items(ItemNumber).DefaultColumn = 0
        Next ItemNumber
        Items(1).DefaultColumn = 1
        NamesExtension = 0
        'Finds likely columns.
        index = UBound(SpreadSheetRows)
        If UBound(SpreadSheetRows) > 10 Then index = 10
        For LineLoop = 1 To index
            CURRENT_LINE = SpreadSheetRows(LineLoop)
            For ColumnLoop = 1 To 15
                ' The column loop ends once both the remaining line and the field in BYTE0 are
                ' empty.
                StripToTab()
                If CURRENT_LINE = "" And BYTE0 = "" Then Exit For
                ' "team" without "name" marks the team number and "name" without "team" marks
                ' people's names. Example header "Team No, Team Name, Names, Cat, Course" as
                ' tab-separated fields gives team 1, team name 2, names 3, category 4 and course
                ' 5.
                If InStr(1, BYTE0, "team", vbTextCompare) <> 0 And InStr(1, BYTE0, "name", vbTextCompare) = 0 Then
                    If TeamCol = 0 Then TeamCol = ColumnLoop
                End If
                If InStr(1, BYTE0, "name", vbTextCompare) <> 0 And InStr(1, BYTE0, "team", vbTextCompare) = 0 Then
                    If NamesCol = 0 Then NamesCol = ColumnLoop
                End If
                If InStr(1, BYTE0, "cat", vbTextCompare) <> 0 And CatCol = 0 Then CatCol = ColumnLoop
                If InStr(1, BYTE0, "class", vbTextCompare) <> 0 And CatCol = 0 Then CatCol = ColumnLoop
                If InStr(1, BYTE0, "course", vbTextCompare) <> 0 And CrsCol = 0 Then CrsCol = ColumnLoop
                If InStr(1, BYTE0, "crs", vbTextCompare) <> 0 And CrsCol = 0 Then CrsCol = ColumnLoop
                If InStr(1, BYTE0, "Handicap", vbTextCompare) <> 0 And HndcpCol = 0 Then HndcpCol = ColumnLoop

                ' A field with both words marks the team name. Unlike the other items, a later
                ' match replaces an earlier one.
                If InStr(1, BYTE0, "team", vbTextCompare) <> 0 Then
                    If InStr(1, BYTE0, "name", vbTextCompare) <> 0 Then
                        TeamNameCol = ColumnLoop
                    ElseIf TeamCol = 0 Then
                        TeamCol = ColumnLoop
                    ElseIf NamesCol = 0 Then
                        NamesCol = 0
                    End If
                End If
            Next ColumnLoop
        Next LineLoop
        ' Items with no match keep default 0, except the team number, which falls back to column
        ' 1.
        If TeamCol <> 0 Then Items(1).DefaultColumn = TeamCol
        If NamesCol <> 0 Then Items(2).DefaultColumn = NamesCol
        If CatCol <> 0 Then Items(3).DefaultColumn = CatCol
        If CrsCol <> 0 Then Items(4).DefaultColumn = CrsCol
        If HndcpCol <> 0 Then Items(5).DefaultColumn = HndcpCol
        If TeamNameCol <> 0 Then Items(6).DefaultColumn = TeamNameCol
        List1.SelectedIndex = 1
        LastListItem = 1
        '   It leaves this as selected when it runs List1_Click.
        List1_Click()
        SUBMESSAGE = "Connect.SearchForDefaults"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Rebuilds the OLD (Label4) and NEW (Label15) boxes one line per item, so each line sits
    ''' beside its row in List1.
    ''' </summary>
    Private Sub ShowChoices()

        If ERRORTRAP Then On Error Resume Next
        Dim Itemcount As Integer
        Label4.Content = " OLD" & vbCrLf
        Label15.Content = " NEW" & vbCrLf

        For Itemcount = 1 To ColumnListSize
            Label4.Content = Label4.Content.ToString & Savedlist(Itemcount) & vbCrLf
            Label15.Content = Label15.Content.ToString & NewList(Itemcount) & vbCrLf
        Next Itemcount
        SUBMESSAGE = "Connect.ShowChoices"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


End Class
