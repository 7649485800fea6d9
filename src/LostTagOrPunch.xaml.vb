' A modal dialog serving two modes, chosen on load by the shared BYTE8 flag. With "0", it credits
' a lost tag to a team typed in Text1 and shows the team's names. With "1", it walks the
' QUERYPUNCH string one unrecognised punch at a time, appending each accepted or ignored punch to
' CORRECTEDPUNCHES. The next punch is loaded while QUERYPUNCH still holds text; otherwise control
' goes back through READ_TAGS.ReturnFromLostTag. Results travel back through shared globals
' (BYTEC, BYTE2, BYTE3, BYTE8, BYTEA), not return values.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class LostTagOrPunch
    Inherits Window

    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    Dim ScoredFileList() As String
    Dim LostFilename As String
    Dim ReplacementFile() As String
    Dim RescoreList As String
    Dim ShortTeam As String
    Dim LongTeam As String
    Dim ScoredTagFiles() As String
    ''' <summary>
    ''' The punch label currently on screen, saved from BYTEC because ACCEPT_Click overwrites BYTEC
    ''' with Text1.
    ''' </summary>
    Dim MissingPunch As String
    ''' <summary>
    ''' This window's own mode: "0" for a lost tag, "1" for punch correction, or the unexpected
    ''' BYTE8 value; the button handlers branch on it.
    ''' </summary>
    Dim MyBYTE8 As String
    Dim ReturnedPunch As String
    Dim ErroredTag As String
    Dim Timer1 As DispatcherTimer
    ''' <summary>
    ''' Counts flash ticks, so Timer1_Timer can alternate colours on even and odd values.
    ''' </summary>
    Dim Timer1Counter As Integer
    ''' <summary>
    ''' Client height divided by width, taken once on load, so resizing keeps the window's shape.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double
    ''' <summary>
    ''' Stays False until Form_Load ends, so the SizeChanged handler does nothing during setup.
    ''' </summary>
    Dim FormJustLoaded As Boolean


    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Example: with Height 336 and Width 600 on load, the ratio is (336-36)/600 = 0.5, so
            ' a width of 720 gives a height of 0.5*720+36 = 396.
            Dim MyHeight As Double = (MyRatio * Me.Width) + TitleHeight
            Me.Height = MyHeight
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        Dim NudgeUp As Double

        TitleHeight = 36
        NudgeUp = 4
        Me.Height += NudgeUp
        ' The 4-unit nudge is added before the ratio is taken, so it becomes part of every later
        ' height.
        MyRatio = (Me.Height - TitleHeight) / Me.Width

        ACCEPT.ToolTip = "Accepts the entered values," & vbCrLf & "and up-dates PunchNums.txt" & vbCrLf & "You will need to re-score the Tag" & vbCrLf & "to recognise the additions."
        CANCEL.ToolTip = "Cancels the process, and closes the window." & vbCrLf & "It ignores ALL punches which you have just accepted," & vbCrLf & "not just the currently-showing punch."
        IGNORE.ToolTip = "IGNORE this punch. It is added to a list of ignored punches" & vbCrLf & "And you will not be asked about it again, uless you re-start ReadTags." & vbCrLf & "Returns to the ReadTags window if it is the last Query punch."

        If ERRORTRAP Then On Error Resume Next

        ' The timer must exist before LoadForStrangePunch or a button handler calls Timer1.Start.
        AddHandlersInFormLoad()

        If BYTE8 = "0" Then
            MyBYTE8 = "0"
            Me.Title = "Allowing a lost TAG to be scored.... " 'BYTEC = raw tag number
            ' Setting Text1 fires TextChanged, which runs ShowNames; MyBYTE8 is already "0" here,
            ' so the lookup is not skipped.
            Text1.Text = BYTEC
            Label1.Text = "WARNING - You are about to credit a lost tag with the score of the other tags in the team." & vbCrLf &
                " This may be contrary to event rules."
            Label2.Content = "Enter the Team number, then click ACCEPT."
            Label3.Content = ""
            IGNORE.Visibility = Visibility.Hidden
            Text1.Visibility = Visibility.Visible       'team number
            Text2.Visibility = Visibility.Hidden 'tag/punch value
            Text3.Visibility = Visibility.Hidden        'late value
            If Text1.Text <> "" Then
                ShowNames()
            End If
        ElseIf BYTE8 = "1" Then
            ErroredTag = BYTEC
            ReturnedPunch = ""
            ' Index 0 is left as a placeholder; accepted and ignored punches are appended from
            ' index 1.
            ReDim CORRECTEDPUNCHES(0)
            LoadForStrangePunch()

        Else
            Label1.Text = "OOOPS - This window shouldn't have opened. It is out of context." & vbCrLf & " Click CANCEL to resume."
            MyBYTE8 = BYTE8
        End If

        SUBMESSAGE = "LostTagOrPunch.Form_Load"

        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
        ' Set before the width is scaled by SCREENMAG, so the SizeChanged that follows recomputes
        ' the height from MyRatio.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
    End Sub

    Private Sub Form_ActivateHandler() Handles Me.Activated
        ' When a message box has just closed, the flag is cleared and focus is left where it was.
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
        Else
            Text1.Focus()
        End If
    End Sub

    Private Sub AddHandlersInFormLoad()
        Timer1 = New DispatcherTimer
        Timer1.Interval = TimeSpan.FromMilliseconds(600)
        AddHandler Timer1.Tick, AddressOf Timer1_Timer
    End Sub

    ''' <summary>
    ''' Called every 600 ms after Start. Ticks 1, 3, 5 and 7 shade Label3 and ticks 2, 4 and 6 turn
    ''' it white. Once the counter passes 6, it resets to 0 and the timer stops, so a flash lasts
    ''' about 4.2 seconds and ends shaded.
    ''' </summary>
    Private Sub Timer1_Timer()

        If Timer1Counter Mod 2 = 0 Then
            Label3.Background = New SolidColorBrush(Color.FromRgb(192, 192, 160))
        Else
            Label3.Background = New SolidColorBrush(Color.FromRgb(255, 255, 255))
        End If
        Timer1Counter += 1
        If Timer1Counter > 6 Then
            Timer1Counter = 0
            Timer1.Stop()
        End If
    End Sub

    Private Sub ACCEPT_ClickHandler() Handles ACCEPT.Click
        Call ACCEPT_Click()
    End Sub
    Private Sub ACCEPT_Click()

        If ERRORTRAP Then On Error Resume Next
        BYTEC = Text1.Text
        BYTE2 = Text2.Text
        BYTE3 = Text3.Text

        If MyBYTE8 = "1" Then
            BYTEC = MissingPunch
            ' Example: MissingPunch "57", Text2 "38" and Text3 "30" store "57<tab>38<tab>30<tab>".
            Dim NewPunchString As String = BYTEC & vbTab &
            BYTE2 & vbTab &
            BYTE3 & vbTab
            'add to the cumulative punches held in ReadTags
            ReDim Preserve CORRECTEDPUNCHES(UBound(CORRECTEDPUNCHES) + 1)
            CORRECTEDPUNCHES(UBound(CORRECTEDPUNCHES)) = NewPunchString


            ' LoadForStrangePunch leaves the unparsed rest of the query in QUERYPUNCH, so
            ' non-empty text means another punch is waiting.
            If QUERYPUNCH <> "" Then
                Label3.Background = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                Timer1Counter = 0
                Timer1.Start()
                LoadForStrangePunch()
            Else
                BYTE8 = MyBYTE8
                READ_TAGS.ReturnFromLostTag()
                Me.Close()
            End If
        Else
            ' In lost-tag mode, BYTEC now holds the team number typed in Text1.
            BYTE8 = MyBYTE8
            READ_TAGS.ReturnFromLostTag()
            Me.Close()
        End If

        SUBMESSAGE = "LostTagOrPunch.ACCEPT_Click"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    Private Sub MyCancelButton_ClickHandler() Handles CANCEL.Click
        Call MyCancelButton_Click()
    End Sub
    Private Sub MyCancelButton_Click()

        If ERRORTRAP Then On Error Resume Next

        If MyBYTE8 = "1" Then
            'must also be in READ_TAGS, as it is called from there
            ReDim CORRECTEDPUNCHES(0)
            BYTE8 = "1"
            Me.Close()
        Else
            ' Cleared so the caller sees no team number and no mode.
            MyBYTE8 = ""
            BYTEC = ""
            BYTE8 = ""
            Me.Close()
        End If

        SUBMESSAGE = "LostTagOrPunch.MyCancelButton_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub


    Private Sub Ignore_ClickHandler() Handles IGNORE.Click
        Call Ignore_Click()
    End Sub
    Private Sub Ignore_Click()

        If ERRORTRAP Then On Error Resume Next

        If MyBYTE8 = "1" Then

            ReDim Preserve CORRECTEDPUNCHES(UBound(CORRECTEDPUNCHES) + 1)
            ' Unlike accepted entries, this has no tabs, e.g. "Ignore57".
            CORRECTEDPUNCHES(UBound(CORRECTEDPUNCHES)) = "Ignore" & MissingPunch

            If QUERYPUNCH <> "" Then
                Label3.Background = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                Timer1Counter = 0
                Timer1.Start()
                LoadForStrangePunch()
            Else
                BYTE8 = "1"
                READ_TAGS.ReturnFromLostTag()
                Me.Close()
                ' Leaves before the error logging below, since the window is already closed.
                Exit Sub
            End If

        Else
            ' Reached in any mode other than "1".
            BYTEA = "I" 'Have to specify directly as it is something being dropped completely
            BYTEC = MissingPunch
            READ_TAGS.ReturnFromLostTag()
            Me.Close()
        End If

        SUBMESSAGE = "LostTagOrPunch.Ignore_Click"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Takes the first punch off QUERYPUNCH and sets up the window for it. Example:
    ''' "57,12,L:5,V:30,/rest" gives BYTEC "57", BYTEB "12", BYTE9 "5" and BYTEA "30", and leaves
    ''' "rest" in QUERYPUNCH.
    ''' </summary>
    Private Sub LoadForStrangePunch()

        Dim TempString As String
        Dim WhereComma As Integer

        If ERRORTRAP Then On Error Resume Next

        TempString = QUERYPUNCH
        'first field (up to the comma) is the punchnumber
        BYTEC = ""
        BYTE8 = "1"
        BYTE9 = ""
        BYTEA = ""
        BYTEB = ""

        WhereComma = InStr(1, TempString, ",")
        ' With no comma, this returns with BYTEC empty and BYTE8 "1", leaving MyBYTE8 and the
        ' labels as they were.
        If WhereComma = 0 Then
            Exit Sub
        End If
        BYTEC = Strings.Left(TempString, WhereComma - 1)
        TempString = Right(TempString, Len(TempString) - WhereComma)
        'second field is the line count number
        WhereComma = InStr(1, TempString, ",")
        BYTEB = Strings.Left(TempString, WhereComma - 1)
        TempString = Right(TempString, Len(TempString) - WhereComma)

        'third field is the Late value
        If Strings.Left(TempString, 1) = "L" Then
            ' Drops the field's letter and the character after it.
            TempString = Right(TempString, Len(TempString) - 2)
            WhereComma = InStr(1, TempString, ",")
            BYTE9 = Strings.Left(TempString, WhereComma - 1)
            TempString = Right(TempString, Len(TempString) - WhereComma)
        End If

        'next field is the Variation value
        If Strings.Left(TempString, 1) = "V" Then
            TempString = Right(TempString, Len(TempString) - 2)
            WhereComma = InStr(1, TempString, ",")
            BYTEA = Strings.Left(TempString, WhereComma - 1)
            TempString = Right(TempString, Len(TempString) - WhereComma)
        End If

        'remaining field(s) are a tag/punch number, followed by MinPerPoint, eg 41/4
        If Strings.Left(TempString, 1) = "/" Then 'get rid of the slash
            TempString = Right(TempString, Len(TempString) - 1)
        End If
        QUERYPUNCH = TempString

        MyBYTE8 = "1" 'To stay for another go-round
        Me.Title = "Creating a scored Punch which is not recognised.. "
        ' The tag number is right-aligned in four characters: "7" shows as "   7", and a longer
        ' number keeps only its last four characters.
        Label1.Text = " Punch " & BYTEC & " not recognised on line " & BYTEB & " of Tag " & Right("    " & ErroredTag, 4) & vbCrLf &
            " Enter the punch Label (eg 38) and its value (eg 30), then click ACCEPT." & vbCrLf &
            "You will need to re-score the tag afterwards."

        Label2.Content = "Enter the punch number and value, then click ACCEPT."
        Label3.Content = "Punch " & BYTEC
        MissingPunch = BYTEC

        IGNORE.Visibility = Visibility.Visible
        Text1.Visibility = Visibility.Hidden
        Text2.Visibility = Visibility.Visible
        Text3.Visibility = Visibility.Visible

        ' The L and V values, if present, prefill the label and value boxes.
        Text2.Text = BYTE9
        Text3.Text = BYTEA

        SUBMESSAGE = "LostTagOrPunch.LoadForStrangePunch"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If

    End Sub
    Private Sub Text1_ChangeHandler() Handles Text1.TextChanged
        Call Text1_Change()
    End Sub
    Private Sub Text1_Change()
        Call ShowNames()
    End Sub

    ''' <summary>
    ''' Finds the first TAGTEAMLIST line, from index 1 on, whose team field equals Text1. It shows
    ''' the text left after the tag, team, points and bonus fields, assuming that each StripToTab
    ''' call, as its inline notes say, takes one tab field from CURRENT_LINE.
    ''' </summary>
    Private Sub ShowNames()

        'this displays underneath Label3 in Screen, but also allows for multipunch option

        Dim RawTeam As String
        ' This local hides the class field of the same name, so the field is not changed here.
        Dim LongTeam As String

        If ERRORTRAP Then On Error Resume Next

        RawTeam = Text1.Text

        LongTeam = ""

        If TAGTEAMLIST Is Nothing Then Exit Sub
        ' In punch mode, Text1 is hidden and holds no team number.
        If MyBYTE8 = "1" Then Exit Sub


        For I = 1 To UBound(TAGTEAMLIST)
            CURRENT_LINE = TAGTEAMLIST(I)
            Call StripToTab() 'tag
            Call StripToTab() 'team
            If BYTE0 = RawTeam Then
                Call StripToTab() 'points
                Call StripToTab() 'bonuspoints
                If CURRENT_LINE <> "" Then
                    LongTeam = CURRENT_LINE
                    Exit For
                End If
            End If
        Next

        Label3.Content = LongTeam & "                                        "

        SUBMESSAGE = "LostTagOrPunch.ShowNames"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

    Private Sub Text2_LostFocusHandler() Handles Text2.LostFocus
        Call Text2_LostFocus()
    End Sub
    ''' <summary>
    ''' Fills an empty value from the label: all but its last character, times ten. For example,
    ''' "38" gives 30, and a single character such as "5" gives 0.
    ''' </summary>
    Private Sub Text2_LostFocus()

        If ERRORTRAP Then On Error Resume Next

        If Text2.Text <> "" And Text3.Text = "" And Text2.Visibility = Visibility.Visible Then
            Dim T As Long = 10 * Val(Strings.Left(Text2.Text, Len(Text2.Text) - 1))
            ' Str puts a leading space before a non-negative number, and this strips it.
            Text3.Text = Right(Str(T), Len(Str(T)) - 1)
        End If
        If Text2.Text = "" Then
            Text3.Text = ""
        End If

        SUBMESSAGE = "LostTagOrPunch.Text2_LostFocus"
        If Err.Number <> 0 Then
            Call ADDtoLOG()
        End If
    End Sub

End Class
