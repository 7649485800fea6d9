''' <summary>
''' The WPFDisplay window. It lists DISPLAYLINES(1) to DISPLAYLINES(LineCount): scores, errors, file
''' changes, punch lists and search details. It is held in DISPLAYOBJECT, typed Object, so callers reach
''' its members late-bound. Its place and size are kept in the event folder's DisplayOptions.txt.
''' </summary>
Public Class Display

#Region " WPF/Windows Form Designer generated code "

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LoadDisplaySettings()
    End Sub

#End Region

    Public LineCount As Integer             ' DISPLAYLINES(1) to DISPLAYLINES(LineCount) are listed
    Public MouseEnabled As Boolean = True   ' False while ReadTags reads a tag: clicks on lines are ignored
    Public EndOfScore As Integer            ' last line of the score listing, set by ReadTags.ShowScore
    Public Shared ReadTagsObject As Object  ' the ReadTags window whose punches EDIT.. changes; Nothing once it closes
    Private Shared MyCallingForm As Object
    Private ChosenLine As Integer = -1      ' List1 index of the red (chosen) line, -1 for none

    ''' <summary>
    ''' The window told of each click through its StatusFromDisplay. Shared, because callers also set it
    ''' through the class (Display.CallingForm = Me), before a Display may exist.
    ''' </summary>
    Public Shared Property CallingForm As Object
        Get
            Return MyCallingForm
        End Get
        Set(value As Object)
            MyCallingForm = value
            If TypeOf value Is ReadTags Then ReadTagsObject = value
        End Set
    End Property

    Public Property NewTitle As String
        Get
            Return Title
        End Get
        Set(value As String)
            Title = value
        End Set
    End Property

    ''' <summary>
    ''' Called after DISPLAYLINES and LineCount are set: lists the lines again. The list fills the
    ''' window at any size.
    ''' </summary>
    Public Sub Form_Resizing()
        LoadLines()
    End Sub

    ''' <summary>
    ''' Closes the window from another window's code, so that no second Display is left open.
    ''' </summary>
    Public Sub ExternalClose()
        Close()
    End Sub

    Private Sub LoadLines()
        Dim L As Integer, LastLine As Integer
        If ERRORTRAP Then On Error Resume Next

        List1.Items.Clear()
        ChosenLine = -1
        If DISPLAYLINES Is Nothing Then Exit Sub
        ' LineCount can be left from an earlier listing, so no line past UBound is asked for.
        LastLine = LineCount
        If LastLine > UBound(DISPLAYLINES) Then LastLine = UBound(DISPLAYLINES)
        For L = 1 To LastLine
            Dim Item As New ListBoxItem
            Item.Content = Replace(DISPLAYLINES(L), vbCrLf, "")
            List1.Items.Add(Item)
        Next
        ColourTheLines()

        SUBMESSAGE = "Display.LoadLines"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' In a ReadTags score, lines take their colour from SCORECOLOURS (blue inserted, magenta deleted
    ''' or unmatched punches). ShowScore keeps it three behind the line: DISPLAYLINES(4), List1 index 3,
    ''' has SCORECOLOURS(1). The chosen line is red.
    ''' </summary>
    Private Sub ColourTheLines()
        Dim L As Integer
        If ERRORTRAP Then On Error Resume Next

        For L = 0 To List1.Items.Count - 1
            List1.Items(L).Foreground = Brushes.Black
            If ReadTagsObject IsNot Nothing AndAlso CallingForm Is ReadTagsObject AndAlso SCORECOLOURS IsNot Nothing Then
                If L - 2 >= 1 And L - 2 <= UBound(SCORECOLOURS) Then List1.Items(L).Foreground = SCORECOLOURS(L - 2)
            End If
            If L = ChosenLine Then List1.Items(L).Foreground = Brushes.Red
        Next

        SUBMESSAGE = "Display.ColourTheLines"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A click on a line turns it red and puts its text in CLICKEDLINE; a click on the red line
    ''' de-selects it. Either way the calling window is told through its StatusFromDisplay.
    ''' </summary>
    Private Sub List1_Click(sender As Object, e As MouseButtonEventArgs) Handles List1.PreviewMouseLeftButtonDown
        Dim Item As ListBoxItem
        If ERRORTRAP Then On Error Resume Next

        Item = ItemsControl.ContainerFromElement(List1, e.OriginalSource)
        ' Clicks off the lines (the scroll bar) work as usual.
        If Item Is Nothing Then Exit Sub
        e.Handled = True
        If Not MouseEnabled Then Exit Sub
        If List1.Items.IndexOf(Item) = ChosenLine Then
            ChosenLine = -1
            CLICKEDLINE = ""
        Else
            ChosenLine = List1.Items.IndexOf(Item)
            CLICKEDLINE = Item.Content
        End If
        ColourTheLines()
        If CallingForm IsNot Nothing Then CallingForm.StatusFromDisplay()

        SUBMESSAGE = "Display.List1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Punches are inserted or deleted only in a ReadTags score in EXPANDED mode, with a line chosen.
    ''' </summary>
    Private Sub MnuEdit_Opened() Handles MnuEdit.SubmenuOpened
        MnuInsert.IsEnabled = ALLOWDISPLAYEDIT And EXPANDED And MouseEnabled And ReadTagsObject IsNot Nothing And ChosenLine >= 0
        MnuDelete.IsEnabled = MnuInsert.IsEnabled
    End Sub

    Private Sub MnuInsert_Click() Handles MnuInsert.Click
        ' The punch goes in above the chosen line; LinePick then DatePick ask which punch and when.
        ReadTagsObject.InsertPunchStart()
    End Sub

    Private Sub MnuDelete_Click() Handles MnuDelete.Click
        ReadTagsObject.DisplayDelete()
    End Sub

    Private Sub MnuPrint_Click() Handles MnuPrint.Click
        Dim L As Integer
        If ERRORTRAP Then On Error Resume Next
        ' With PRINTDEBUG (the calling window's Debug Print) the lines go to DEBUGPrint.txt instead.
        ReDim DEBUGPRINTLINES(0), PRINTBUFFER(0)
        For L = 0 To List1.Items.Count - 1
            SENDPRINT(List1.Items(L).Content)
        Next
        ENDPRINT()
        DoDummyPrint()
        SPEAK("ding")
        SUBMESSAGE = "Display.MnuPrint_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Lines read "MyLeft = 10", "MyTop = 370", "MyWidth = 550", "MyHeight = 450", as
    ''' RogaineID.ScoreWindowSize writes them. With no file the window keeps those sizes from its XAML.
    ''' </summary>
    Private Sub LoadDisplaySettings()
        Dim FN As Integer, LineText As String, Parts() As String
        If ERRORTRAP Then On Error Resume Next

        If Not My.Computer.FileSystem.FileExists(PARENTPATH & "\DisplayOptions.txt") Then Exit Sub
        FN = FreeFile()
        FileOpen(FN, PARENTPATH & "\DisplayOptions.txt", OpenMode.Input)
        Do While Not EOF(FN)
            LineText = LineInput(FN)
            Parts = Split(LineText, "=")
            If UBound(Parts) = 1 Then
                Select Case Trim(Parts(0))
                    Case "MyLeft" : Left = Val(Parts(1))
                    Case "MyTop" : Top = Val(Parts(1))
                    Case "MyWidth" : Width = Val(Parts(1))
                    Case "MyHeight" : Height = Val(Parts(1))
                End Select
            End If
        Loop
        FileClose(FN)

        SUBMESSAGE = "Display.LoadDisplaySettings"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub SaveDisplaySettings()
        Dim FN As Integer
        If ERRORTRAP Then On Error Resume Next

        FN = FreeFile()
        FileOpen(FN, PARENTPATH & "\DisplayOptions.txt", OpenMode.Output)
        Print(FN, "MyLeft = " & CInt(Left) & vbCrLf)
        Print(FN, "MyTop = " & CInt(Top) & vbCrLf)
        Print(FN, "MyWidth = " & CInt(Width) & vbCrLf)
        Print(FN, "MyHeight = " & CInt(Height) & vbCrLf)
        FileClose(FN)

        SUBMESSAGE = "Display.SaveDisplaySettings"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_Unload() Handles Me.Closing
        SaveDisplaySettings()
        ' The next SHOWDISPLAY makes a new window.
        If DISPLAYOBJECT Is Me Then DISPLAYOBJECT = Nothing
    End Sub

End Class
