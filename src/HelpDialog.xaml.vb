Imports System.Windows
Imports System.Windows.Documents

Class HelpDialog
    Dim MyFontSize As Double
    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single
    Public CallingForm    ' To hold a pointer to the form that called this form.
    Public IsClosed As Boolean
    Private HoldDebugPrint As Boolean
    Private LabelLines() As String
    Private SourceLine As String
    Public NewTitle As String

    Private Sub Form_LoadHandler() Handles Me.Loaded
        Form_Load()
    End Sub
    Private Sub Form_Load()
        'This form asssembles text in the window which is passed to it in the "HelpMaster.HelpMessage" object.
        'The string uses the & symbol to act as a new line mark.
        'When the form is called with text help messages other than this (see above) then the string should 
        'end with a & symbol. This determines where a back button has to be placed on the form so the program can 
        'jump back to different parts of the script. It also determines if a Next/Back sequence of scripts is
        'being followed, in which case a Next button is also placed on the form. 

        Dim Reply As MsgBoxResult


        ' Errors are only skipped when ERRORTRAP is set; Err.Number is checked at the end to log
        ' them.
        If ERRORTRAP Then
On Error Resume Next
        End If


        If BASICFORM Then
            ' Places the window 100 below the reader's top and 100 in from its right edge.
            Me.Top = BASIC_READER.Top + 100
            Me.Left = BASIC_READER.Left + BASIC_READER.Width - Me.Width - 100
            BackButton.Visibility = Windows.Visibility.Visible
            NextButton.Visibility = Windows.Visibility.Visible
            MyCancelButton.Content = "Quit Tutorial"
            Me.Title = "Tutorial instructions."
        Else
            MyCancelButton.Content = "CLOSE"
            Me.Title = "HELP message."
        End If

        MyFontSize = Label1.FontSize
        SourceLine = ""
        Call LoadLines()
        IsClosed = False

        SUBMESSAGE = "Helpdialog.Form_Load"
        If Err.Number Then ADDtoLOG()

    End Sub
    Public Sub LoadLines()

        Label1.Inlines.Clear()
        ' Slot 0 stays unused; text lines start at index 1, which PrintTheScreen relies on.
        ReDim LabelLines(0)

        CURRENT_LINE = HelpMaster.HelpMessage
        ' SourceLine is only non-empty after LoadLinesDirect, so font changes rebuild the direct
        ' text instead of the HelpMaster message.
        If SourceLine <> "" Then CURRENT_LINE = SourceLine

        ' The body runs at least once, so an empty message still gives one blank line.
        Do
            GetLine()           'Code.GETLINE reads the lines into Code.BYTE0 for processing into LABELLINES()
            Label1.Inlines.Add(New Run(BYTE0 + Chr(13) + Chr(10)))
            ReDim Preserve LabelLines(UBound(LabelLines) + 1)
            LabelLines(UBound(LabelLines)) = BYTE0
        Loop Until CURRENT_LINE = ""

        ' Applied after all runs exist, so every font change must rebuild the lines.
        For I As Integer = 0 To Label1.Inlines.Count - 1
            Label1.Inlines.ElementAtOrDefault(I).FontSize = MyFontSize
        Next

    End Sub
    Public Sub LoadLinesDirect()

        Label1.Inlines.Clear()
        ReDim LabelLines(0)

        ' Kept before the loop, which runs until CURRENT_LINE is empty, so later font changes can
        ' reload this text.
        SourceLine = CURRENT_LINE

        Do
            GetLine()           ' Code.GetLine reads the lines into Code.BYTE0 for processing into LabelLines()
            Label1.Inlines.Add(New Run(BYTE0 + Chr(13) + Chr(10)))
            ReDim Preserve LabelLines(UBound(LabelLines) + 1)
            LabelLines(UBound(LabelLines)) = BYTE0
        Loop Until CURRENT_LINE = ""

        For I As Integer = 0 To Label1.Inlines.Count - 1
            Label1.Inlines.ElementAtOrDefault(I).FontSize = MyFontSize
        Next
        If NewTitle <> "" Then Me.Title = NewTitle
    End Sub
    Private Sub NEXTButton_ClickHandler() Handles NextButton.Click
        NEXTButton_Click()
    End Sub

    Private Sub NEXTButton_Click()

        If ERRORTRAP Then
On Error Resume Next
        End If

        If BASICFORM Then
            BASIC_READER.TeachIndex = BASIC_READER.TeachIndex + 1
            Call BASIC_READER.DoNextTutor()
        Else
            CallingForm.PageNum = CallingForm.PageNum + 1
            CallingForm.ReturnFromHelpDialog()
        End If

        SUBMESSAGE = "Helpdiaog.NEXTButton_Click"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub BackButton_ClickHandler() Handles BackButton.Click
        BackButton_Click()
    End Sub

    Private Sub BackButton_Click()

        SUBMESSAGE = "HelpDialog.BackButton_Click"
        If ERRORTRAP Then
On Error Resume Next
        End If

        If BASICFORM Then
            BASIC_READER.TeachIndex = BASIC_READER.OldTextIndex - 1
            Call BASIC_READER.DoNextTutor()
        Else
            CallingForm.PageNum = CallingForm.PageNum - 1
            CallingForm.ReturnFromHelpDialog()
        End If

        SUBMESSAGE = "HelpDialog.BackButton_Click"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub CancelButton_ClickHandler() Handles MyCancelButton.Click
        CancelButton_Click()
    End Sub
    Private Sub Form_Close() Handles Me.Closing
        ' Also covers closing from the title bar, not just the CLOSE button.
        IsClosed = True
    End Sub

    Private Sub CancelButton_Click()

        If BASICFORM Then
            ' In tutorial mode the reader's tutorial menu handler runs before this window closes.
            BASIC_READER.MnuTutorial_Click()
            Me.Close()
        Else
            IsClosed = True
            Me.Close()
        End If

    End Sub

    Private Sub Label_Resize(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Label_Resize()
    End Sub

    Private Sub BiggerFont() Handles MnuBigFont.Click

        ' Each step scales by 1.2, for example 14 becomes 16.8 and one Smaller step returns it to
        ' 14.
        MyFontSize = MyFontSize * 1.2
        Call LoadLines()

    End Sub
    Private Sub SmallerFolt() Handles MnuSmallFont.Click

        MyFontSize = MyFontSize / 1.2
        Call LoadLines()

    End Sub
    Private Sub DebugPrint()

        PRINTDEBUG = True
        Call PrintTheScreen()

    End Sub

    Private Sub MnuPrint_Click(sender As Object, e As EventArgs) Handles MnuPrint.Click

        ' The shared PRINTDEBUG flag is restored afterwards so paper printing leaves it as it was.
        HoldDebugPrint = PRINTDEBUG
        PRINTDEBUG = False
        Call PrintTheScreen()
        PRINTDEBUG = HoldDebugPrint

    End Sub
    Private Sub PrintTheScreen()

        Dim I As Integer
        Dim Reply As Integer


        If ERRORTRAP Then
On Error Resume Next
        End If

        ' Only the unused slot 0 exists, so there is nothing to send.
        If UBound(LabelLines) < 1 Then Exit Sub

        ReDim DEBUGPRINTLINES(0)

        ReDim PRINTBUFFER(0)

        STOREresults = True
        For I = 1 To UBound(LabelLines)

            SENDPRINT(LabelLines(I))

        Next

        Reply = ENDPRINT()
        DoDummyPrint()
        If Reply = 0 Then SPEAK("ding")

        SUBMESSAGE = "HelpDialog.PrintTheScreen"
        If Err.Number Then ADDtoLOG()

    End Sub
    Private Sub PrintToFile() Handles MnuDebugPrint.Click

        HoldDebugPrint = PRINTDEBUG
        PRINTDEBUG = True
        Call PrintTheScreen()
        PRINTDEBUG = HoldDebugPrint

    End Sub

    Private Sub Label_Resize()
        ' With the default 500 by 450 window this gives a 450 by 320 label, button tops at 358,
        ' Next at 180 and CLOSE at 348, the same as the XAML layout.
        Me.Label1.Width = Me.Width - 50
        Me.Label1.Height = Math.Max(0, Me.Height - 130)
        BackButton.Margin = New Thickness(BackButton.Margin.Left, Me.Height - 92, 0, 0)
        NextButton.Margin = New Thickness((Me.Width / 2) - 70, Me.Height - 92, 0, 0)
        MyCancelButton.Margin = New Thickness(Me.Width - 152, Me.Height - 92, 0, 0)
    End Sub
End Class
