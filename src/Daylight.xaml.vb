' Lets the user view, accept, enter or remove a daylight saving change date and time shift, which
' are kept in slots 21 and 22 of the shared PUNCHFILE array and written out through
' WritePunchOptions. Form_Load sizes the window, fills the labels and calls LoadDisplay, which
' calls DAYLIGHTDATA and then reads the shared values CURRENT_LINE, TIMESHIFT, CHANGEDATE,
' SUGGESTEDSHIFT and SUGGESTEDDATE. Each save or remove rewrites the file and calls LoadDisplay
' again, so the boxes always show what was just stored. Help goes from DaySaving (page text) to
' LoadHelpBox (window) to ChooseButtons (page clamping), and the date goes from ShowDatePick to a
' DatePick window that reports back through DateChosen or ReturnWithNewDate. Most routines run
' under On Error Resume Next when ERRORTRAP is set, and at the end they log any error with the
' SUBMESSAGE tag through ADDtoLOG.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Threading
Public Class Daylight
    ''' <summary>
    ''' Public entry point that rebuilds and reshows the help text for the current PageNum, so a
    ''' caller can change the public PageNum first and then call this to move between pages.
    ''' </summary>
    Public Sub ReturnFromHelpDialog()
        Call Me.DaySaving()
    End Sub
    ' This form allows the user to Salect Daylight Saving Change stuff.
    ' A click on ShowDate loads a DatePick window to select the date.

    Dim MyRatio As Double ' Used to preserve the image ratio while resizing
    ''' <summary>
    ''' Pixels added to the ratio-derived height in Me_Sizechanged. Form_Load sets it to 30.
    ''' </summary>
    Dim TitleHeight As Double ' Allowance for the title bar
    ''' <summary>
    ''' Stays False until the end of Form_Load, so size changes made during loading are not forced
    ''' to the fixed ratio.
    ''' </summary>
    Dim FormJustLoaded As Boolean
    ''' <summary>
    ''' Taken before Form_Load resizes the window. ShowDatePick divides the current height by it to
    ''' scale the picker position.
    ''' </summary>
    Dim StartHeight As Integer ' Height of the form when it is loaded
    ''' <summary>
    ''' The ShowDate text at the moment the picker opened. ReturnWithNewDate puts it back when the
    ''' pick is cancelled.
    ''' </summary>
    Dim OriginalDate As String
    Private DateWindow As DatePick ' Displays a Calendar window
    Private HelpWindow As HelpDialog
    Public HelpCallingForm As Object
    Public HelpCallingName As String
    Private Chapters() As String ' Working copy of the captions
    Private ChapterSubroutines() As String 'Working copy of the subroutine names called by each page
    Private HelpCaption As String
    Private HelpMessage As String
    Private HelpDialogTitle As String
    ''' <summary>
    ''' The current help page. ChooseButtons clamps it to 1..PageMax.
    ''' </summary>
    Public PageNum As Integer
    Public PageMax As Integer
    ''' <summary>
    ''' ShowNext and ShowBack are set only by ChooseButtons and read by LoadHelpBox right after.
    ''' </summary>
    Private HelpClicked As Boolean
    Private ShowNext As Boolean
    Private ShowBack As Boolean

#Enable Warning
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Builds HelpMessage for PageNum, then shows it. PageMax is reset to 3 on every call, and a
    ''' PageNum outside 1 to 4 exits before anything is shown or logged.
    ''' </summary>
    Private Sub DaySaving()
        If ERRORTRAP Then On Error Resume Next
        PageMax = 3
        HelpCaption = " Handling Daylight Saving"
        HelpMessage = ""
        HelpDialogTitle = "DAYLIGHT SAVING."
        Select Case PageNum
            ' Page 1 has no "Page n" in its heading line, while the other pages append the page
            ' number.
            Case 1
                HelpMessage += " " & HelpCaption & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " If your computer clock is changed because of Daylight Saving, " & vbCrLf
                HelpMessage += " and you programmed the punches before the change, " & vbCrLf
                HelpMessage += " and your Event occurs after the change, " & vbCrLf
                HelpMessage += " you will get incorrect punch times in the team printouts." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Note that this should NOT affect the scores if the Tags have been briefed," & vbCrLf
                HelpMessage += " and you have re-confirmed the Finish punches to correct their clocks." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " You can correct the errors by loading the Daylight change date in this window." & vbCrLf
                HelpMessage += " You can do this at any time, but if you do it after scoring has started," & vbCrLf
                HelpMessage += " you will have to re-score all tags." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " NOTE: ALL punches must be programmed on the same side of a Daylight change, either before or after." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " The next page tells you how to load the change date." & vbCrLf
            Case 2
                HelpMessage += " " & HelpCaption & " Page " & PageNum & " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " There are three display boxes showing." & vbCrLf
                HelpMessage += " The centre one suggests when a daylight saving change is expected." & vbCrLf
                HelpMessage += " This is based on your location (NZ or Australia) and uses published rules." & vbCrLf
                HelpMessage += " Unless you are in Queensland, NT, or WA, click the green button." & vbCrLf
                HelpMessage += " Thats all you have to do - the rest is automatic. Exit." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " The top box shows the date and shift saved in your Punch_Options.txt file." & vbCrLf
                HelpMessage += " Click 'REMOVE' if you want to cancel daylight saving." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " The bottom box allows you to select and save your own change date." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " The information is stored at the end of Punch_Options.txt as two lines;" & vbCrLf
                HelpMessage += " typically 'Timeshift=-3600' for Autumn, or 'Timeshift=3600' for Spring." & vbCrLf
                HelpMessage += "  The last line is the date and time when the daylight change occurs." & vbCrLf
                HelpMessage += " " & vbCrLf
            Case 3
                HelpMessage += " " & HelpCaption & " Page " & PageNum & " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " How it works - When you program your punches, a record is kept in a file called " & vbCrLf
                HelpMessage += " 'Punch_Options.txt'. Each time you program, check, or correct the time in a punch," & vbCrLf
                HelpMessage += " a new line is added to this file." & vbCrLf
                HelpMessage += " Each line has the punch ID code, its label, and a word 'New' or 'Time' or 'Read'," & vbCrLf
                HelpMessage += " and the time when the punch was connected, as well as some other data." & vbCrLf
                HelpMessage += " 'New' or 'Time' means that the Punch clock was set. This is important." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " Provided you have set a Timeshift and Date as described on the previous pages," & vbCrLf
                HelpMessage += " all this information is processed when you open READTAGS, and a time correction" & vbCrLf
                HelpMessage += " for each punch is calculated, from lines with 'New' or 'Time' in them." & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " It is essential that you program and re-confirm your punches from the same event" & vbCrLf
                HelpMessage += " folder that you score from, so that 'Punch_Optios.txt' is accurate." & vbCrLf
                HelpMessage += " " & vbCrLf
            Case 4
                HelpMessage += " " & HelpCaption & " Page " & PageNum & " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " " & vbCrLf
                HelpMessage += " " & vbCrLf


            Case Else
                Exit Sub
        End Select
        ' The text is passed on only after the whole page is built. The log tag is set afterwards,
        ' so it covers errors raised anywhere in this routine.
        Call LoadHelpBox()
        SUBMESSAGE = "Daylight.helpexample"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Shows HelpMessage in a single reused HelpDialog with Back/Next buttons that match the page
    ''' position.
    ''' </summary>
    Private Sub LoadHelpBox()
        If ERRORTRAP Then On Error Resume Next
        BASICFORM = False
        HelpClicked = True ' The display box is separate from the main box. Used when the HELP is clicked.
        ' When the previous help window has been closed, this call only drops the reference and
        ' shows nothing. A later call then creates a new window.
        If HelpWindow IsNot Nothing Then
            If HelpWindow.IsClosed Then
                HelpWindow = Nothing
                Exit Sub
            End If
        End If
        ' A new window starts with both navigation buttons hidden and gets this form as
        ' CallingForm, so the dialog can call back into ReturnFromHelpDialog.
        If HelpWindow Is Nothing Then
            HelpWindow = New HelpDialog()
            HelpWindow.MyCancelButton.Content = "CLOSE"
            HelpWindow.BackButton.Visibility = Windows.Visibility.Hidden
            HelpWindow.NextButton.Visibility = Windows.Visibility.Hidden
            HelpWindow.CallingForm = Me
            CURRENT_LINE = HelpMessage
        End If
        HelpWindow.NewTitle = HelpDialogTitle
        HelpWindow.Show()
        ' Set again here, right before LoadLinesDirect, so CURRENT_LINE holds the message whether
        ' or not a new window was just created.
        CURRENT_LINE = HelpMessage
        HelpWindow.LoadLinesDirect()
        ' ChooseButtons may change PageNum. The visibility lines below depend on the flags it
        ' sets.
        Call ChooseButtons()
        If ShowBack = True Then HelpWindow.BackButton.Visibility = Windows.Visibility.Visible Else HelpWindow.BackButton.Visibility = Windows.Visibility.Hidden
        If ShowNext = True Then HelpWindow.NextButton.Visibility = Windows.Visibility.Visible Else HelpWindow.NextButton.Visibility = Windows.Visibility.Hidden

        HelpWindow.MyCancelButton.Content = "CLOSE"
        SUBMESSAGE = "Daylight_LoadHelpBox"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' With PageMax 3: page 1 gives Next only, page 2 gives both, page 3 gives Back only. A page of
    ''' 5 is clamped to 3 with Back only, and a page of 0 shows Next, is reset to 1, and hides Back.
    ''' </summary>
    Private Sub ChooseButtons()
        If ERRORTRAP Then On Error Resume Next
        If PageNum < PageMax Then
            ' We need a NEXT button
            If PageMax > 1 Then ShowNext = True
        Else
            'We have reached the last page, so no NEXT needed
            PageNum = PageMax
            ShowNext = False
        End If
        If PageNum > 1 Then
            ' We are beyond the first page, so we must have a BACK button
            ShowBack = True
        Else
            PageNum = 1
            ShowBack = False
        End If
        SUBMESSAGE = "Daylight_ChooseButtons"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub
    Private Sub MnuHelp_Click(sender As Object, e As EventArgs) Handles MnuHELP.Click
        ' Always opens help at the first page.
        PageNum = 1
        Call DaySaving()
    End Sub
    ''' <summary>
    ''' Stores the date shown in ShowDate and the hours typed in Text5 as the saved change.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Saves your own change date and timeshift to Punch_Options.txt
        If ERRORTRAP Then On Error Resume Next
        Dim WriteDate As String
        WriteDate = ShowDate.Content.ToString
        Dim WriteLine As String
        Dim SL As Integer ' upper range for Punch_Options.txt
        SL = UBound(PUNCHFILE)
        ' allow for 3 Punch_Options.txt formats from UBound=19 to 23
        If SL < 23 And SL > 19 Then
            ReDim Preserve PUNCHFILE(22)
            PUNCHFILE(22) = WriteDate ' Saved date and time
            Dim WriteTimeShift As Single
            ' Decimals are accepted: 1.5 gives 5400 and the line "Timeshift=5400", while -1 gives
            ' "Timeshift=-3600". If the text is not numeric while ERRORTRAP is on, the shift stays
            ' 0, "Timeshift=0" is written, and the error is logged.
            WriteTimeShift = CSng(Text5.Text) ' Hours
            WriteTimeShift *= 3600 ' seconds
            WriteLine = "Timeshift=" & WriteTimeShift.ToString
            PUNCHFILE(21) = WriteLine ' Timeshift
            ' The file is written first, so LoadDisplay then shows the values just saved.
            Call WritePunchOptions()
            Call LoadDisplay()
        Else
            ' MESSAGEACTIVE makes the next Activated event skip its focus change once the message
            ' box returns.
            MESSAGEACTIVE = True
            reply = MsgBox("Punch_Options.txt is invalid. Run EVENT SETUP and set the Reference Time.", MsgBoxStyle.Exclamation, "FILE ERROR.")
            Me.Close()
        End If
        SUBMESSAGE = "Daylight.Button3_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()

    End Sub
    ''' <summary>
    ''' Puts focus on the accept-suggestion button each time the window is activated, except once
    ''' right after a message box.
    ''' </summary>
    Private Sub Daylight_Activated() Handles MyBase.Activated
        If ERRORTRAP Then On Error Resume Next
        If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False
            Exit Sub
        End If
        Button2.Focus()
        SUBMESSAGE = "Daylight_Activate"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Fills the saved, suggested and editable boxes. It is called from Form_Load and after every
    ''' change.
    ''' </summary>
    Private Sub LoadDisplay()
        If ERRORTRAP Then On Error Resume Next
        DAYLIGHTDATA() ' Fetches the shift and date
        ' An empty CURRENT_LINE after DAYLIGHTDATA is taken to mean there is no reference time.
        ' The form closes, and because Form_Load calls this, the form can close while it is still
        ' loading.
        If CURRENT_LINE = "" Then

            MESSAGEACTIVE = True
            reply = MsgBox("Event Reference Time not set. You cannot set Daylight Saving without that." & vbCrLf &
                           "Run EVENT SETUP to set the Reference Time.", MsgBoxStyle.Information, "NO REFERENCE TIME")
            Me.Close()
            Exit Sub
        End If
        Dim SecondsShift As Long
        Dim HoursOut, MinutesOut As Integer
        Dim TimeOut As String
        SecondsShift = TIMESHIFT
        ' For TIMESHIFT -5400: HoursOut = 1 and MinutesOut = (5400 - 3600) \ 60 = 30, giving "Back
        ' 1 Hours, 30 Minutes". A shift of 0 reads "Forward 0 Hours, 0 Minutes".
        HoursOut = Math.Floor(Math.Abs(TIMESHIFT) / 3600)
        MinutesOut = (Math.Abs(SecondsShift) - HoursOut * 3600) \ 60
        If TIMESHIFT < 0 Then
            ' Back
            TimeOut = "Back " & HoursOut & " Hours, " & MinutesOut & " Minutes"
        Else
            TimeOut = "Forward " & HoursOut & " Hours, " & MinutesOut & " Minutes"
        End If
        ' With no saved date, the Remove button is disabled, because there is nothing to remove.
        If CHANGEDATE = "" Then
            Me.TextBox1.Text = "No saved time"
            Me.TextBox2.Text = ""
            Me.Button1.IsEnabled = False
        Else
            Me.TextBox1.Text = CHANGEDATE
            Me.TextBox2.Text = TimeOut
            Me.Button1.IsEnabled = True
        End If
        If ENGLISH = "AUS" Then
            Me.Label4.Content = "Suggested Australian Daylight Change time, and timeshift."
        Else
            Me.Label4.Content = "Suggested NZ Daylight Change time, and timeshift."
        End If
        ' The hours box is preset from the first characters of SUGGESTEDSHIFT: "+" gives +1,
        ' "Back" gives -1 with a general label, and anything else gives 0.
        Me.Text5.Text = "0"
        If Strings.Left(SUGGESTEDSHIFT, 1) = "+" Then Me.Text5.Text = "+1"
        If Strings.Left(SUGGESTEDSHIFT, 4) = "Back" Then
            Me.Label4.Content = "Suggested Daylight Change time, and timeshift."
            Me.Text5.Text = "-1"
        End If
        Me.TextBox3.Text = SUGGESTEDSHIFT
        Me.TextBox4.Text = SUGGESTEDDATE
        ' ShowDate starts with the suggested date, so Button3 saves that date if the user never
        ' opens the picker.
        Me.ShowDate.Content = SUGGESTEDDATE
        SUBMESSAGE = "Daylight.LoadDisplay"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Only an array with UBound 22 is shrunk to 21 with its shift set to 0. Any other size is
    ''' written back as it is. This routine has no error trap.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Remove the time change
        If UBound(PUNCHFILE) = 22 Then
            ' remove last line
            ReDim Preserve PUNCHFILE(UBound(PUNCHFILE) - 1)
            PUNCHFILE(21) = "Timeshift=0"
        End If
        Call WritePunchOptions()
        Call LoadDisplay()
    End Sub

    ''' <summary>
    ''' Saves SUGGESTEDDATE and SUGGESTEDSHIFT, as shown in TextBox4 and TextBox3, as the change.
    ''' The size check works as in Button3_Click.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Accept the suggested time
        If ERRORTRAP Then On Error Resume Next
        Dim SL As Integer
        SL = UBound(PUNCHFILE)
        ' allow for 3 Punch_Options.txt formats from UBound=19 to 23
        If SL < 23 And SL > 19 Then
            ReDim Preserve PUNCHFILE(22)
            PUNCHFILE(22) = Me.TextBox4.Text
            ' GetDelimitedText is called twice on the suggested shift text. The first field is
            ' copied to BYTE1 before the second call replaces BYTE0, so BYTE1 holds the direction
            ' and BYTE0 holds the hours.
            CURRENT_LINE = Me.TextBox3.Text
            Call GetDelimitedText()
            BYTE1 = BYTE0
            Call GetDelimitedText()
            Dim WriteTimeShift As Single
            ' CLng rounds the hours to a whole number before conversion, so "1" gives 3600
            ' seconds.
            WriteTimeShift = CLng(BYTE0) * 3600 ' Hours to seconds
            Dim WriteLine As String
            ' The sign comes only from the first field: "+" writes "Timeshift=3600", and anything
            ' else writes "Timeshift=-3600".
            If Strings.Left(BYTE1, 1) = "+" Then
                WriteLine = "Timeshift=" & WriteTimeShift.ToString
            Else
                WriteLine = "Timeshift=-" & WriteTimeShift.ToString
            End If
            PUNCHFILE(21) = WriteLine ' Timeshift
            Call WritePunchOptions()
            Call LoadDisplay()
        Else
            MESSAGEACTIVE = True
            reply = MsgBox("Punch_Options.txt is invalid. Run EVENT SETUP and set the Reference Time.", MsgBoxStyle.Exclamation, "FILE ERROR.")
            Me.Close()
        End If
        SUBMESSAGE = "Daylight.Button2_Click"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Reports, in a message box, whether the event span from the earliest punch to the last finish
    ''' seems to cross the saved or suggested change.
    ''' </summary>
    Private Sub MnuEVENTINFO_Click(sender As Object, e As EventArgs) Handles MnuEVENTINFO.Click
        ' Displays context information
        If ERRORTRAP Then On Error Resume Next
        ' All four values must parse as dates, otherwise only the missing-files message is shown. With no
        ' saved change date, that date and the suggestion (then perhaps "No date suggested.") may be left out.
        If IsDate(EARLIESTPUNCH) And IsDate(FINALFINISHTIME) And ((IsDate(SUGGESTEDDATE) And IsDate(CHANGEDATE)) Or CHANGEDATE = "") Then
        Else
            reply = MsgBox("Ooops - - Punch_Log.txt missing, or no Courses set, or Reference Time not set." & vbCrLf _
            & "Run EVENT SETUP to load a Course, and a Reference Time, " & vbCrLf _
            & "and you must have programmed a Punch to show if it was before or after Daylight Saving change.",
            MsgBoxStyle.Exclamation, "MORE FILES NEDED.")
            Exit Sub
        End If
        Dim DayDiff As Long
        ' DayDiff is minutes from the suggested date to the saved date. It is 0 when they match,
        ' positive when the saved date is later and negative when it is earlier; 0 when none is saved.
        If CHANGEDATE <> "" Then DayDiff = DateDiff(DateInterval.Minute, CDate(SUGGESTEDDATE), CDate(CHANGEDATE))
        Dim TimeOut As String
        Dim Hours As Double
        ' Seconds to hours for display: -3600 gives -1.
        Hours = TIMESHIFT / 3600
        Dim FinishDiff, EarlyDiff As Long
        ' Both differences are in minutes from the earliest punch. A saved date overrides the
        ' suggested one for EarlyDiff. If the punch is 6000 minutes before the finish and the
        ' change falls 5000 minutes after the punch, EarlyDiff < FinishDiff and the change lies
        ' inside the event.
        FinishDiff = DateDiff(DateInterval.Minute, CDate(EARLIESTPUNCH), CDate(FINALFINISHTIME))
        If IsDate(SUGGESTEDDATE) Then EarlyDiff = DateDiff(DateInterval.Minute, CDate(EARLIESTPUNCH), CDate(SUGGESTEDDATE))
        If CHANGEDATE <> "" Then EarlyDiff = DateDiff(DateInterval.Minute, CDate(EARLIESTPUNCH), CDate(CHANGEDATE))
        TimeOut = "The earliest Punch clock is " & EARLIESTPUNCH & vbCrLf _
            & "Your latest Finish time is " & FINALFINISHTIME & vbCrLf
        ' The branches are tested in order and the first match wins. If none matches, for example
        ' DayDiff 0 with no warning and EarlyDiff equal to FinishDiff, only the punch and finish
        ' lines are shown.
        If CHANGEDATE = "" And DAYSAVINGWARNING = False Then
            TimeOut &= "Your event does not seem to cross a daylight saving boundary" & vbCrLf
        ElseIf CHANGEDATE <> "" And DayDiff > 0 Then
            TimeOut &= "Your event may cross a daylight saving boundary but you have chosen to ignore it." & vbCrLf
        ElseIf DayDiff = 0 And DAYSAVINGWARNING = True Then
            TimeOut &= "Your event seems to cross a Daylight boundary on " & SUGGESTEDDATE & vbCrLf _
                      & "You should consider setting this date by clicking the green button." & vbCrLf
        ElseIf DayDiff = 0 And DAYSAVINGWARNING = False And EarlyDiff < FinishDiff Then
            TimeOut &= "Your event crosses a Daylight boundary on " & SUGGESTEDDATE & vbCrLf _
                & "and you have already set up this date." & vbCrLf _
                & "The time change is " & Hours.ToString & "Hour." & vbCrLf
        ElseIf DayDiff = 0 And DAYSAVINGWARNING = False And EarlyDiff > FinishDiff Then
            TimeOut &= "You have set up a Daylight boundary on " & SUGGESTEDDATE & vbCrLf _
                & "but this appears to be after the finish of your event." & vbCrLf _
                & "You may want to remove it. " & vbCrLf & vbCrLf _
                & "The time change is " & Hours.ToString & "Hour." & vbCrLf
        ElseIf DayDiff < 0 Then
            TimeOut &= "Your event crosses a chosen Daylight boundary on " & CHANGEDATE & vbCrLf _
                & "The time change is " & Hours.ToString & "Hour." & vbCrLf
        End If
        ' Keeps the Activated handler from moving focus when the box closes.
        MESSAGEACTIVE = True
        reply = MsgBox(TimeOut, MsgBoxStyle.OkOnly, "EVENT INFORMATION.")
        SUBMESSAGE = "Daylight Event Info"
        If Err.Number <> 0 Then Call ADDtoLOG
    End Sub
    ''' <summary>
    ''' Once loading has finished, every width change resets the height to MyRatio times the width
    ''' plus TitleHeight, so the form keeps its shape.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles MyClass.SizeChanged
        If FormJustLoaded Then
            Dim MyNewHeight As Double
            MyNewHeight = MyRatio * Width + TitleHeight 'This preserves the ratio 
            Height = MyNewHeight
        End If
    End Sub
    Private Sub Form_Load() Handles MyClass.Loaded
        ' Read before the size is changed below, so it is the designed height that ShowDatePick
        ' later compares against.
        StartHeight = Height
        TitleHeight = 30
        Dim NewWidth, NewHeight As Double
        NewWidth = 558 ' This is the base form width, and is unchanged
        NewHeight = 572 ' should give sensible Form features
        Height = NewHeight + TitleHeight
        Width = NewWidth
        ' With NewHeight 572 the ratio is 572/558, about 1.025. At width 558 this gives a height
        ' of 572 + 30 = 602. With SCREENMAG 1.5 the width becomes 837 and the height about 888.
        MyRatio = NewHeight / NewWidth ' Height to width ratio- - This is the trick to fixed ratio resizing
        'LOAD THE LABELS
        Me.Label1.Content = "Enter the date and time at which the daylight saving change takes place." & vbCrLf &
                              "This is typically 2 or 3 am on a Sunday morning."
        Me.Label6.Content = "Enter the amount of the change in hours, typically +1 in Spring," & vbCrLf &
                            "and -1 in Autumn. Decimals are allowed."
        Me.Button1.ToolTip = "Removes dayligt saving from your Event." & vbCrLf & "You can CLOSE the window.  No need to SAVE."
        Me.Button2.ToolTip = "Saves the recommended Daylight Saving Time For your Event." & vbCrLf & "This is the recommended option. Click CLOSE to finish."
            Me.Button3.ToolTip = "Saves your selected Date at 2:00 AM as the Dayliht Saving change." & vbCrLf & "Click Close to finish."
        ' LoadDisplay may close the form here when no reference time exists.
        Call LoadDisplay()
        Me.Button2.Focus()
        FormJustLoaded = True
        ' Scales only the width for the screen. The explicit Me_Sizechanged call then derives the
        ' matching height, since FormJustLoaded is now True.
        Width *= SCREENMAG
        Call Me_Sizechanged() 'This has to be called to correct the size changes. MUST GO AFTER FORM PROPERTIES CHANGED.

    End Sub
    ''' <summary>
    ''' Opens a DatePick centred over the ShowDate label, with a range of 30 years either side of
    ''' the shown date.
    ''' </summary>
    Private Sub ShowDatePick(sender As Object, e As MouseButtonEventArgs) Handles ShowDate.PreviewMouseUp
        Dim ww1 As Integer
        Dim wh1 As Integer ' Window left and top positions
        ww1 = Left ' The base form left and top
        wh1 = Top
        Dim ww2 As Integer
        Dim wh2 As Integer ' Window Height and width
        wh2 = Height
        ww2 = Width
        Dim HeightRatio As Double ' These will show any change to size of the window
        ' Above 1 when the window has grown since load. It is used to scale the label offsets
        ' below.
        HeightRatio = wh2 / StartHeight
        Dim timelocation As Point ' Gets the click location within the label
        timelocation = e.GetPosition(ShowDate)
        Dim BackupDate As Date
        Dim X As Long
        If ERRORTRAP Then On Error Resume Next ' Close any open DatePick
        Dim win As System.Windows.Window
        ' Closes every open window whose ToString matches the DatePick type name, so only one
        ' picker is open at a time.
        For Each win In System.Windows.Application.Current.Windows
            If win.ToString = "WpfRogaineSCORE.DatePick" Then
                win.Close()
            End If
        Next
        OriginalDate = ShowDate.Content.ToString ' Save teh original text, if needed
        BackupDate = Now()
        If IsDate(OriginalDate) Then
            BackupDate = CDate(OriginalDate)
        End If
        ' A non-date label is replaced with the current time, so the conversion on the next line
        ' has a valid date.
        If IsDate(ShowDate.Content) Then
        Else
            ShowDate.Content = Now.ToString
        End If
        BackupDate = ShowDate.Content
        Const DateAllow As Integer = 30 ' 30 Years on each side of the chosen date.
        Dim MyMinDate, MyMaxdate As Date
        MyMinDate = DateAdd(DateInterval.Year, -DateAllow, BackupDate)
        MyMaxdate = DateAdd(DateInterval.Year, DateAllow, BackupDate)
        ' The midpoint of the two range ends, in ticks. It lands on BackupDate or within a day of
        ' it, because the two 30-year spans can hold different numbers of leap days.
        X = (MyMinDate.Ticks + MyMaxdate.Ticks) / 2
        Dim Mylabelwidth, mylabelheight, mypointx, mypointy, mymouselocationx, mymouselocationy As Integer ' These are for the original click
        Mylabelwidth = ShowDate.RenderSize.Width
        mylabelheight = ShowDate.RenderSize.Height
        mypointx = timelocation.X
        mypointy = timelocation.Y
        mymouselocationx = System.Windows.Forms.Control.MousePosition.X
        mymouselocationy = System.Windows.Forms.Control.MousePosition.Y
        DateWindow = New DatePick With {
            .MinDate = MyMinDate,
            .MaxDate = MyMaxdate,
            .LocalDate = New Date(X),
            .BackupDate = New Date(X),
        .CallingForm = Me,
        .InstantReturn = True
        }
        ' Shown before it is positioned, so its RenderSize is known for the placement below.
        DateWindow.Show()
        ' Places the picker just above the label by subtracting the click offset inside the label
        ' and the picker height from the mouse position. If that would leave the screen top, it
        ' goes below the label.
        DateWindow.Top = mymouselocationy - mypointy * 1 - DateWindow.RenderSize.Height ' Up offset included
        If DateWindow.Top < 0 Then DateWindow.Top = mymouselocationy - mypointy * 1 + ShowDate.Height ' Down if no room above
        ' Centres the picker horizontally on the label, using HeightRatio to scale the label
        ' offsets for a resized window.
        DateWindow.Left = mymouselocationx - mypointx * HeightRatio - DateWindow.RenderSize.Width / 2 + Mylabelwidth * HeightRatio / 2
        SUBMESSAGE = "Daylight.PreviewMouseUp"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Keeps only the date part of RETURNDATE and adds 3 hours when Text5 is negative, otherwise 2
    ''' hours. With "-1" the result is 03:00, and with "+1" or non-numeric text (Val gives 0) it is
    ''' 02:00.
    ''' </summary>
    Public Sub DateChosen()
        ' Called by the Datepick when the chosen date is selected, or the return date is picked
        ' Sets the time to 2 AM, or 3 AM for a negative shift
        If ERRORTRAP Then On Error Resume Next
        Dim MyNewdate As Date
        MyNewdate = CDate(RETURNDATE.ToLongDateString()) ' Dont add time yet
        ShowDate.Content = MyNewdate.ToString
        If Val(Text5.Text) < 0 Then
            MyNewdate = DateAdd(DateInterval.Hour, 3, MyNewdate)
        Else
            MyNewdate = DateAdd(DateInterval.Hour, 2, MyNewdate)
        End If
        ShowDate.Content = MyNewdate.ToString
        SUBMESSAGE = "Daylight.DateChosen"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Shows the picked date without a time. If the pick was cancelled, it shows the text saved in
    ''' OriginalDate instead.
    ''' </summary>
    Public Sub ReturnWithNewDate()
        ' After resetting the Datepick window, this re-inserts the date into ShowDate
        Dim MyDate As Date
        MyDate = RETURNDATE
        ShowDate.Content = RETURNDATE.ToLongDateString
        If DATEPICKCANCELLED = True Then ShowDate.Content = OriginalDate
    End Sub
    ''' <summary>
    ''' Closes the help window together with this form, so it does not stay open on its own.
    ''' </summary>
    Private Sub Daylight_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed

        If HelpWindow IsNot Nothing Then
            HelpWindow.Close()
        End If
    End Sub
    ''' <summary>
    ''' Public callback that does nothing when called.
    ''' </summary>
    Public Sub DateWindowKilled()
    End Sub
End Class
