' A WPF window that lets the user choose a parent folder and a name for a new event, then writes
' both back to RogaineID. On load it reads the current events folder and event name from RogaineID
' and keeps them as startup values for the reset button. Double-clicking the folder label opens a
' folder browser. OK refuses a name whose folder already exists under the parent; otherwise it
' stores the folder, the quote-free name and EventFormUsed, then closes. Every close ends in
' CloseForm, which calls ReturnFromEventFolder on the window named WPFRogaineID.
Imports System.Windows.Forms

Class EventFolder
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single, Y As Single
    Dim FolderMessage As String
    Dim Label2Caption As String
    Dim SelectedFolder As String
    Dim StartupFolder As String
    Dim StartupEvent As String

    ''' <summary>
    ''' Height-to-width ratio of the area below the title bar, captured once at load so later
    ''' resizes keep the same shape.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double

    Private FormJustLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Height follows width. Example: a loaded height of 303 (after the extra 3) and width
            ' 400 give a ratio of (303-36)/400 = 0.6675, so a width of 600 gives a height of
            ' 0.6675*600+36 = 436.5.
            Height = MyRatio * Width + TitleHeight
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        Dim ExtraHeight As Double = 3.0

        TitleHeight = 36.0
        Height += ExtraHeight

        'Calculate ratio (for preserving aspect ratio)
        MyRatio = (Height - TitleHeight) / Width

        ' From here on, when ERRORTRAP is set, errors are logged through ADDtoLOG under SUBMESSAGE
        ' instead of being raised. The ratio calculation above is outside this trap.
        If ERRORTRAP Then On Error GoTo Err_Handler

        Label2.Text = RogaineID.EventsFolder
        Label2Caption = RogaineID.EventsFolder

        'JUST IN CASE
        If InStr(1, Label2.Text, "C:\ProgramData", vbTextCompare) Then
            'Bad folder
            Label2.Text = MYDOCSPATH
            Label2Caption = MYDOCSPATH
        End If

        SelectedFolder = Label2Caption
        StartupFolder = SelectedFolder
        Text1.Text = RogaineID.NewEventName
        StartupEvent = Text1.Text

        FitLabel2Name()

        RogaineID.EventFormUsed = True

        ' Set before the width is magnified, so the SCREENMAG resize is matched in height by
        ' Me_Sizechanged.
        FormJustLoaded = True                         '10-31-11

        Width *= SCREENMAG

        Exit Sub

Err_Handler:
        SUBMESSAGE = "EventFolder.Form_Load"
        If Err.Number <> 0 Then ADDtoLOG() : Err.Clear()

    End Sub

    Sub StartReader()

    End Sub

    Private Sub Close_Form() Handles Me.Closed
        CloseForm()
    End Sub

    Sub CloseForm()

        If TEXTVISIBLE Then
            TEXT_WINDOW.Close()
        End If

        ' Only the first window with this name is notified. The call is late-bound on the window
        ' object.
        For Each aWindow In System.Windows.Application.Current.Windows
            If aWindow.Name = "WPFRogaineID" Then
                aWindow.ReturnFromEventFolder()
                Exit For
            End If
        Next aWindow

    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub

    Private Sub Command1_Click()
        ' Click OK button

        Dim FileTest As Boolean = False
        Dim FilePath As String

        If ERRORTRAP Then On Error GoTo Err_Handler

        ' Parent and trimmed name are joined with a backslash, e.g. "D:\Events" and " Spring "
        ' give "D:\Events\Spring".
        FilePath = SelectedFolder & "\" & Trim(Text1.Text)
        FileTest = FileIO.FileSystem.DirectoryExists(FilePath)
        ' An existing folder only shows a warning and the form stays open. Nothing is written back
        ' to RogaineID.
        If FileTest Then
            'SIGTRAP IF WORKING IN EDIT MODE
            MESSAGEACTIVE = True
            Reply = MsgBox("Your chosen Parent already has an event called " & Text1.Text & " in it." & vbCrLf & vbCrLf &
            "Choose another name for your new event." & vbCrLf & vbNullString, MsgBoxStyle.Information, "Duplicated Event Folder")

        Else
            RogaineID.EventsFolder = SelectedFolder    'Use your selection of new base
            ' Quotes are removed after the existing-folder test, so that test used the name with
            ' its quotes still in it.
            RemoveQuotes()
            RogaineID.NewEventName = Text1.Text
            RogaineID.EventFormUsed = True

            Me.Close()
        End If

        Exit Sub

Err_Handler:
        SUBMESSAGE = "EventFolder.Command1_Click"
        If Err.Number <> 0 Then ADDtoLOG() : Err.Clear()
    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub

    Private Sub Command2_Click()
        'CANCEL BUTTON
        RogaineID.EventFormUsed = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Restores the label and the selected folder to their startup values and keeps the form open.
    ''' </summary>
    Private Sub Command3_ClickHandler() Handles Command3.Click
        'RESET TO THE STARTUP VALUES
        RogaineID.EventFormUsed = False
        Label2.Text = StartupFolder
        SelectedFolder = StartupFolder
        Text1.Text = StartupEvent
    End Sub

    Private Sub Command3_Click()
        RogaineID.EventFormUsed = False
        Me.Close()
    End Sub

    Private Sub Label1_MouseCLick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Label2.PreviewMouseDown
        ' A left-button press with a click count of 2 counts as the double-click.
        If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            Label2_DblClick()
        End If
    End Sub

    Private Sub Label2_DblClick()
        'Change The Parent Folder to host the event folder
        'PARENT also holds: Photo, Backup, Results and LastYear folders
        Dim Ignore As Boolean

        If ERRORTRAP Then On Error GoTo Err_Handler

        FolderMessage = "A Windows Explorer box will open." & vbCrLf &
                        "Use this to select a Parent folder to hold your Rogaine events, " & vbCrLf &
                        "and click  OPEN." & vbCrLf & vbCrLf &
                        "Your new event, called " & Text1.Text & ", will be created within that Folder" & vbCrLf &
                        "after you click the green OK button." & vbCrLf & vbCrLf & vbNullString

        Ignore = MsgBox(FolderMessage, vbInformation + vbOKOnly, "Choose a New Default Folder")

        Dim dlg1 As New FolderBrowserDialog

        Dim UserFolder As String = SelectedFolder     '03-30-11

        dlg1.SelectedPath = UserFolder

        dlg1.ShowNewFolderButton = True     '03-30-11
        dlg1.Description = "Choose a Parent folder for your new Rogaine event."
        ' Cancelling the browser leaves SelectedFolder and the label unchanged.
        If dlg1.ShowDialog().ToString = "Cancel" Then Exit Sub

        SelectedFolder = dlg1.SelectedPath    'Use your selection of new base

        Dim FileTest As Boolean = False
        Dim FilePath As String

        FilePath = SelectedFolder & "\" & Trim(Text1.Text)

        FileTest = FileIO.FileSystem.DirectoryExists(FilePath)

        Label2.Text = SelectedFolder
        Label2Caption = SelectedFolder

        ' The label takes the new parent either way. A clash only warns here; the OK button checks
        ' again.
        If FileTest Then
            'SIGTRAP IF WORKING IN EDIT MODE
            Label2.Text = SelectedFolder
            Label2Caption = SelectedFolder
            MESSAGEACTIVE = True
            Reply = MsgBox("Your chosen Parent already has an event called " & Text1.Text & " in it." & vbCrLf & vbCrLf &
            "Choose another name for your new event." & vbCrLf & vbNullString, MsgBoxStyle.Information, "Duplicated Event Folder")
        Else
            Label2.Text = SelectedFolder
            Label2Caption = SelectedFolder
            Label2.ToolTip = Label2.Text & ". Double-click to change..."
            FitLabel2Name()

        End If

        Exit Sub

Err_Handler:
        SUBMESSAGE = "EventFolder.Label2_DblClick"
        If Err.Number <> 0 Then ADDtoLOG() : Err.Clear()
    End Sub

    ''' <summary>
    ''' Breaks a long folder path over two lines at the last backslash within the first 45
    ''' characters. Example: a 60-character path whose backslash is at position 40 becomes its first
    ''' 39 characters, a line break, then the last 21 characters starting with that backslash.
    ''' </summary>
    Private Sub FitLabel2Name()
        'ATTEMPT TO SPLIT ANY LONG LABEL2.TEXT OVER 2 LINES
        Dim WorkingValue As String
        Dim Ignore As Integer
        Dim Stop1 As Integer = 45

        If ERRORTRAP Then On Error GoTo Err_Handler

        Dim TrialText As String = Label2.Text
        Dim LL As Integer = Len(TrialText)

        ' Paths shorter than 45 characters are left on one line.
        If LL < Stop1 Then Exit Sub 'dont worry

        Ignore = InStrRev(TrialText, "\", Stop1, vbTextCompare)

        If Ignore = 0 Then
            'No folder separator before Stop1 - leave as it is
            Exit Sub
        End If
        WorkingValue = Strings.Left(TrialText, Ignore - 1) & vbCrLf & Right(TrialText, Len(TrialText) - Ignore + 1)
        Label2.Text = WorkingValue

        Exit Sub

Err_Handler:
        SUBMESSAGE = "EventFolder.FitLabel2Name"
        If Err.Number <> 0 Then ADDtoLOG() : Err.Clear()

    End Sub

    Private Sub RemoveQuotes()
        'GET RID OF ALL QUOTES IN TEXT1
        Dim WorkingValue As String = Trim(Text1.Text)
        ' Removes every double-quote character (Chr(34)); the count of -1 means no limit.
        WorkingValue = Replace(WorkingValue, Chr(34), "", 1, -1, vbTextCompare)
        Text1.Text = WorkingValue
    End Sub

End Class
