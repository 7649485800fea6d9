' Lets the user choose a printer, a group of printers, paper size, margin and, for each print job,
' font family, font size, lines per page and orientation, then saves them and hands them back to
' the window that opened it. ReadSourceFiles reads four text files under PARENTPATH into
' SourceChoices as the saved baseline and copies it into CurrentChoices, which the controls edit
' through the CurrentIndex + CurrentOffset slot. LoadCurrentChoices shows one slot, and nearly
' every edit ends in CheckForChanges, which compares the two arrays and shared values to show or
' hide Save, Cancel and Preview. SaveSourceFiles writes the files back or pushes a slot into
' CallingForm, then resets the baseline. Form_Load must size both arrays before ReadSourceFiles
' runs.
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Printing
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Documents
Imports System.IO

Public Class PrinterChoices

    ''' <summary>
    ''' One print job's settings, all kept as text. CheckForChanges compares them as strings, so
    ''' "10" and "010" count as different values.
    ''' </summary>
    Private Structure FontChoices
        Dim JobName As String
        Dim JobOrientation As String
        Dim SetupOrientation As String
        Dim FontFamily As String
        Dim FontSize As String
        Dim LinesPerPage As String
    End Structure

    ''' <summary>
    ''' Set by the opener before the window loads. Its members are late-bound, so FormPaperSize,
    ''' FormOrientation, FormLinesPerPage, FormDefaultFont, FormFontSize and the return calls
    ''' resolve at run time, and a window lacking them raises an exception; several callers catch
    ''' it. When it is Nothing, ListSize stays 7 and slot 8 does not exist.
    ''' </summary>
    Public CallingForm As Object

    ''' <summary>
    ''' Name of the calling window with "WPF" removed. It becomes the Combo3 entry and the job name
    ''' of slot 8 for any caller other than ReadTags or Results.
    ''' </summary>
    Private CallingName As String
    ''' <summary>
    ''' True while slot 8 (a caller that is neither ReadTags nor Results) is being edited. The
    ''' orientation handlers then leave CurrentOffset alone, and SaveSourceFiles writes only to the
    ''' caller and skips the files.
    ''' </summary>
    Private RandomWindow As Boolean
    ''' <summary>
    ''' Set when reading the caller's print properties threw. SaveSourceFiles then puts slot 8 into
    ''' the shared print globals instead of into CallingForm.
    ''' </summary>
    Private CallingFormBlank As Boolean
    Private Reply As Integer
    Private KeyCode As Integer
    Private ListSize As Integer
    Private CurrentChoice As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X As Single
    Private Y As Single
    Private dialogFont, dialogSize As String
    Private SelectedPrinter As String
    Private JustLoaded As Boolean
    ''' <summary>
    ''' Taken from the sixth tab field of the tag reader file when that field is not empty. It is
    ''' set to 100 when the results file is missing and to 0 by Default_READTAGS.
    ''' </summary>
    Private LineMaxLength As Integer
    Private MyDefaultPrinter As String
    Private OriginalTagReader, OriginalResultsOptions As String()
    Private ReaderSettings As String()
    ''' <summary>
    ''' Comma-separated printer names with the selected printer first, for example "A,B".
    ''' PrinterGroupHold is its value at the last read or save, and CheckForChanges reports a change
    ''' when the two differ.
    ''' </summary>
    Private PrinterGroup As String
    Private PrinterGroupHold As String
    ''' <summary>
    ''' The seventh tab field of the tag reader file's first line, kept only when it starts with
    ''' "Network_". It is written back unchanged.
    ''' </summary>
    Private NetWork As String
    ''' <summary>
    ''' Paper size at the last read or save; CheckForChanges compares it with PPaperSize.
    ''' </summary>
    Private HoldPPaperSize As String
    ''' <summary>
    ''' Built anew by each CheckForChanges call, one CR-LF-ended line per change. Preview and the
    ''' right-button view on Save show it.
    ''' </summary>
    Private Differences As String
    ''' <summary>
    ''' CurrentIndex picks the job: 1 is READTAGS, 2 to 4 are the three results jobs, and 5 means
    ''' the calling window. CurrentOffset is 0 or 3, and the sum is the CurrentChoices slot being
    ''' edited. For example, SECTION WINNERS is index 3; with offset 3 it uses slot 6, the portrait
    ''' entry, and with offset 0 it uses slot 3, the landscape entry. Index 5 plus offset 3 gives
    ''' slot 8.
    ''' </summary>
    Private CurrentIndex As Integer
    Private CurrentOffset As Integer
    Private LastSimpleFont As String
    ''' <summary>
    ''' Comma-terminated font names, for example "Arial,Tahoma,". LoadStandardFontList splits it
    ''' into Combo1, and Combo1_Changed appends each newly chosen font so it stays listed after the
    ''' list is reloaded.
    ''' </summary>
    Private AddedFonts As String
    Private MyRatio As Double
    Private TitleHeight As Double
    ''' <summary>
    ''' Stays False until the end of Form_Load, so the SizeChanged events raised while Form_Load
    ''' sets the first size do not apply MyRatio before it has a value.
    ''' </summary>
    Private FormJustLoaded As Boolean
    ''' <summary>
    ''' SourceChoices is the saved baseline and CurrentChoices holds the edits; slot 0 of each is
    ''' unused. After a successful save the current values are copied into the baseline, and
    ''' CheckForChanges reports every field where the two differ.
    ''' </summary>
    Private SourceChoices() As FontChoices
    Private CurrentChoices() As FontChoices
    ''' <summary>
    ''' Shared, so the value carries over between instances of this window. It is set after a save,
    ''' or when the user answers No in Command3Close, so that Close_Form does not ask again.
    ''' CheckForChanges clears it whenever it finds a change.
    ''' </summary>
    Public Shared SaveButtonCLicked As Boolean = False

    ''' <summary>
    ''' Before opening help, any help window already opened for this form is closed, so only one of
    ''' them exists at a time.
    ''' </summary>
    Private Sub Help_Clicked() Handles MnuHELP.Click
        ' The loop variable has no declared type, so Name and HelpCallingForm are resolved at run
        ' time on each open window.
        For Each window In Application.Current.Windows
            If window.Name = "WPFHelpMaster" Then
                If InStr(window.HelpCallingForm.ToString, "PrinterChoices") Then window.Close()
            End If
        Next
        Dim HelpWrite As New HelpMaster
        With HelpWrite
            .HelpCallingName = "PrinterChoices"
            .HelpCallingForm = Me
            .Show()
        End With

    End Sub

    ''' <summary>
    ''' Prints a built-in sample page. PrepareSamplePrint sends the header line and leaves the
    ''' sample text in BYTEE. The BYTE values set here hold the current printer, font, paper and
    ''' margin choices, and BYTED is then reused to hold each line as it is sent.
    ''' </summary>
    Private Sub TestPageLocal() Handles MnuPrintResource.Click

        PrepareSamplePrint()
        BYTE8 = MyDefaultPrinter
        BYTE9 = RogaineID.MyPrinter
        BYTEA = Combo1.Text
        BYTEB = Combo2.Text
        BYTEC = PPaperSize
        BYTED = MarginText.Text
        BYTE2 = Text2.Text
        BYTE3 = Text1.Text
        BYTE4 = CurrentChoices(CurrentIndex + CurrentOffset).SetupOrientation

        ' Splits the sample text at CR-LF. For "A" & vbCrLf & "B": CR is 2, "A" is sent, and Len 4
        ' - 2 - 1 leaves "B". On the next pass CR is 0, so the loop exits and the last line is
        ' sent after it.
        Dim CurrentLine As String = BYTEE
        STORERESULTS = True
        Do While CurrentLine <> ""
            Dim CR As Integer = InStr(CurrentLine, vbCrLf)
            If CR = 0 Then Exit Do
            BYTED = Strings.Left(CurrentLine, CR - 1)
            CurrentLine = Right$(CurrentLine, Len(CurrentLine) - CR - 1)
            SENDPRINT(BYTED)
        Loop
        ' Sends the final piece, which has no CR-LF after it; without this step the last line of
        ' the sample would be lost.
        If CurrentLine <> "" Then SENDPRINT(CurrentLine)
        STORERESULTS = True
        ENDPRINT()
    End Sub
    ''' <summary>
    ''' Copies the current slot into the shared print globals and the BYTE values, then picks a
    ''' sample text by job name. Only the three results job names match, so READTAGS and the
    ''' calling-window job fall back to the READTAGS sample. The printer name, job and font go out
    ''' first as a header line followed by a blank line.
    ''' </summary>
    Private Sub PrepareSamplePrint()

        Try
            BYTE8 = CurrentChoices(CurrentIndex + CurrentOffset).SetupOrientation
            BYTE9 = CurrentChoices(CurrentIndex + CurrentOffset).FontFamily
            BYTEA = CurrentChoices(CurrentIndex + CurrentOffset).FontSize
            BYTEB = CurrentChoices(CurrentIndex + CurrentOffset).LinesPerPage
            BYTEC = CurrentChoices(CurrentIndex + CurrentOffset).JobName
            MyOrientation = CurrentChoices(CurrentIndex + CurrentOffset).SetupOrientation
            MyPaperSize = PPaperSize
            LinesPerPage = BYTEB
            MyDefaultFont = BYTE9
            LocalFontSize = BYTEA
            MyMargin = MarginText.Text
            RogaineID.MyPrinter = Combo2.Text
            ' The default sample; the three checks below replace it only for an exact match with
            ' the Combo3 result names.
            BYTEE = My.Resources.PrintSampleREADTAGS
            If BYTEC = "RESULTS - ALL" Then BYTEE = My.Resources.PrintSampleAll
            If BYTEC = "RESULTS - Section WINNERS" Then BYTEE = My.Resources.PrintSampleWinners
            If BYTEC = "RESULTS - by CATEGORY" Then BYTEE = My.Resources.PrintSample_Categories
            ' Resets both buffers to a single element before anything is sent, so no output from
            ' an earlier print is mixed in.
            ReDim PRINTBUFFER(0)
            ReDim DEBUGPRINTLINES(0)
            STORERESULTS = True

            PrintThreadEnabled = True

            Dim Method As String = "Printer is " & Combo2.Text & ", Sample for " & BYTEC & ", " & BYTE8 & " orientation Option. Font family = " & BYTE9 & ", Font size = " & BYTEA
            ' READTAGS (index 1) has no separate landscape and portrait slots, so its orientation
            ' comes from the job radio buttons rather than from SetupOrientation, and the header
            ' line is rewritten to match.
            If (CurrentIndex = 1) AndAlso (DefaultPortrait.IsChecked = True) Then
                MyOrientation = "Portrait"
                Method = "Printer is " & Combo2.Text & ", Sample for READTAGS, Portrait format. Font family = " & BYTE9 & ", Font size = " & BYTEA
            ElseIf (CurrentIndex = 1) AndAlso (DefaultLandscape.IsChecked = True) Then
                MyOrientation = "Landscape"
                Method = "Printer is " & Combo2.Text & ", Sample for READTAGS, Landscape format. Font family = " & BYTE9 & ", Font size = " & BYTEA
            End If
            SENDPRINT(Method)
            SENDPRINT("")
        Catch ex As Exception
            ' The error is only logged. Callers go on sending lines and calling ENDPRINT, so a
            ' failure here still produces a page, without the header.
            SUBMESSAGE = "PrepareSamplePrint "
            ADDTOLOG()
        End Try
    End Sub
    ''' <summary>
    ''' Prints any text file the user picks, one line at a time, after the same header that the
    ''' built-in sample gets. Cancelling the dialog or choosing a file that no longer exists ends
    ''' the method without printing.
    ''' </summary>
    Private Sub TestImportedPage() Handles MnuPrintFile.Click

        Try
            Dim FDialog As New Microsoft.Win32.OpenFileDialog

            FDialog.InitialDirectory = PARENTPATH
            FDialog.Multiselect = False
            FDialog.DefaultExt = "txt"
            FDialog.Filter = "Text documents (.txt)|*.txt"
            FDialog.Title = "Find a text file to print..."

            ' The WPF dialog returns a nullable Boolean; only an explicit False from Cancel stops
            ' here.
            Dim Result? As Boolean = FDialog.ShowDialog()

            If Result = False Then Exit Sub
            Dim PrintFile As String = FDialog.FileName
            If My.Computer.FileSystem.FileExists(PrintFile) = False Then Exit Sub
            PrepareSamplePrint()
            STORERESULTS = True
            ' Uses the Visual Basic file-number API: FreeFile gives an unused number, and
            ' LineInput returns each line without its line ending.
            Dim FileNumber As Integer = FreeFile()
            FileOpen(FileNumber, PrintFile, OpenMode.Input)
            Do While EOF(FileNumber) = False
                SENDPRINT(LineInput(FileNumber))
            Loop
            FileClose(FileNumber)
            ENDPRINT()
        Catch Ex As Exception
            SUBMESSAGE = "TestImportedPage"
            ADDTOLOG()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the printer-group panel with List2 filled from PrinterGroup, one name per entry.
    ''' </summary>
    Private Sub MultiplePrinters() Handles MnuMultiplePrinters.Click

        ' Errors are skipped here only when ERRORTRAP is set; otherwise they propagate to the
        ' caller. The Err.Number check at the end logs any skipped error.
        If ERRORTRAP Then On Error Resume Next
        List2.Items.Clear()
        CURRENT_LINE = PrinterGroup
        ' The loop ends only when StripToComma has consumed CURRENT_LINE. Each pass adds the piece
        ' it leaves in BYTE0.
        Do Until CURRENT_LINE = ""
            StripToComma()
            List2.Items.Add(BYTE0)
        Loop
        AddPrinters.Visibility = Windows.Visibility.Visible
        SUBMESSAGE = "MultiplePrinters"
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    ''' <summary>
    ''' Hides the group panel and discards nothing; List2 edits take effect only through Command2.
    ''' </summary>
    Private Sub Command1_ClickHandler() Handles Command1.Click
        AddPrinters.Visibility = Windows.Visibility.Hidden
    End Sub
    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    ''' <summary>
    ''' Applies the group panel. PrinterGroup is rebuilt from List2 with its first item as the
    ''' selected printer, duplicates dropped and the trailing comma cut. For List2 items A, B, A:
    ''' the group starts "A,", A is found, B is added to give "A,B,", the second A is skipped, and
    ''' the result is "A,B".
    ''' </summary>
    Private Sub Command2_Click()

        If ERRORTRAP Then On Error Resume Next
        ChosenDefault = List1.Items(List1.SelectedIndex).ToString
        Dim Pnum As Integer
        ' When the list holds only the default printer, the group is just that name with no comma
        ' handling needed.
        If List2.Items.Count = 1 And List2.Items(0).ToString = MyDefaultPrinter Then
            PrinterGroup = MyDefaultPrinter
            SelectedPrinter = MyDefaultPrinter
        ElseIf List2.Items.Count > 0 Then
            PrinterGroup = List2.Items(0).ToString & ","
            SelectedPrinter = List2.Items(0).ToString
            Dim HoldPsel As String
            ' The search wraps both sides in commas so that a name is matched whole: "A" does not
            ' match inside "AB".
            For Pnum = 0 To List2.Items.Count - 1
                HoldPsel = List2.Items(Pnum).ToString
                If InStr("," & PrinterGroup, "," & HoldPsel & ",") = 0 Then PrinterGroup = PrinterGroup & HoldPsel & ","
            Next
            PrinterGroup = Strings.Left(PrinterGroup, Len(PrinterGroup) - 1)
        Else
            ' With List2 empty, the group falls back to the single selected printer.
            PrinterGroup = SelectedPrinter
        End If
        ' Combo2 falls back to its first entry unless one of its items equals the new selected
        ' printer.
        Combo2.SelectedIndex = 0
        For Pnum = 0 To Combo2.Items.Count - 1
            If Combo2.Items(Pnum).ToString = SelectedPrinter Then Combo2.SelectedIndex = Pnum : Exit For
        Next
        AddPrinters.Visibility = Windows.Visibility.Hidden
        CheckForChanges()

        SUBMESSAGE = "PrinterChoices.Command2_Click"
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    ''' <summary>
    ''' WPF lists have no double-click event of their own here, so a second left press (ClickCount =
    ''' 2) in PreviewMouseDown stands in for one.
    ''' </summary>
    Private Sub List1_DblClickHandler(sender As Object, e As MouseButtonEventArgs) Handles List1.PreviewMouseDown

        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then
            List1_DblClick()
        End If

    End Sub
    ''' <summary>
    ''' Adds the installed printer picked in List1 to the group list. A name already in List2 is
    ''' ignored, so the group never holds duplicates from this path.
    ''' </summary>
    Private Sub List1_DblClick()

        If ERRORTRAP Then On Error Resume Next
        Dim DefaultItemHold As String = List1.Items(List1.SelectedIndex).ToString
        If List2.Items.Count > 0 Then
            For Pnum As Integer = 0 To List2.Items.Count - 1
                If List2.Items(Pnum).ToString = DefaultItemHold Then Exit Sub
            Next
        End If
        List2.Items.Add(DefaultItemHold)
        SUBMESSAGE = "PrinterChoices.List1_DblClick"
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    Private Sub List2_DblClickHandler(sender As Object, e As MouseButtonEventArgs) Handles List2.PreviewMouseDown

        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then
            List2_DblClick()
        End If

    End Sub
    ''' <summary>
    ''' Removes the picked printer from the group. The group never ends up empty: a list holding
    ''' only the default printer is left alone, and if a removal empties the list, the default
    ''' printer is put back.
    ''' </summary>
    Private Sub List2_DblClick()

        If ERRORTRAP Then On Error Resume Next
        Dim DefaultItemHold As Integer = List2.SelectedIndex
        If DefaultItemHold < 0 Then Exit Sub
        If List2.Items.Count = 1 And List2.Items(0).ToString = MyDefaultPrinter Then Exit Sub
        List2.Items.RemoveAt(List2.SelectedIndex)
        If List2.Items.Count = 0 Then List2.Items.Add(MyDefaultPrinter)
        SUBMESSAGE = "PrinterChoices.List2_DblClick"
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub

    ''' <summary>
    ''' Resets every job to its hard-coded defaults, sets the margin to 12 and makes the default
    ''' printer the selected one, moving it to the front of the group.
    ''' </summary>
    Private Sub Default_EVERYTHING() Handles MnuEVERYTHING.Click

        Default_READTAGS()
        Default_ALL()
        Default_WINNERS()
        Default_CATEGORIES()
        MyMargin = "12"
        MarginText.Text = "12"
        SelectedPrinter = MyDefaultPrinter
        Dim PSel As String = SelectedPrinter & ","
        Dim Chosen As String = PrinterGroup & ","
        ' Removes the printer from its old position in the group. With group "B,A" and default
        ' printer A: ",B,A," becomes ",B," after the replace, Mid gives "B,", "A," is put in front
        ' to give "A,B,", and the trailing comma is cut to give "A,B".
        Chosen = Mid(Replace("," & Chosen, "," & PSel, ","), 2)
        Chosen = PSel & Chosen
        If Right$(Chosen, 1) = "," Then Chosen = Strings.Left(Chosen, Len(Chosen) - 1)
        PrinterGroup = Chosen
        Dim Pnum As Integer
        For Pnum = 0 To Combo2.Items.Count - 1
            PSel = Combo2.Items(Pnum).ToString
            If PSel = SelectedPrinter Then Combo2.SelectedIndex = Pnum
        Next
        CheckForChanges()

    End Sub
    ''' <summary>
    ''' Puts the READTAGS defaults into the shared P globals, the live print globals and slot 1. It
    ''' then redisplays whichever slot is current, which may not be slot 1, and refreshes the change
    ''' state.
    ''' </summary>
    Private Sub Default_READTAGS() Handles MnuREADTAGS.Click

        Try
            LineMaxLength = 0
            PPaperSize = "A4"
            POrientation = "Portrait"
            PLinesPerPage = "80"
            PDefaultFont = "Lucida Console"
            PFontSize = "11"
            MyPaperSize = PPaperSize
            MyOrientation = POrientation
            LocalFontSize = PFontSize
            MyDefaultFont = PDefaultFont
            WPF_PLinesPerPage = "80"
            LinesPerPage = WPF_PLinesPerPage
            ' Combo3.Items(0) is the READTAGS name only because Form_Load adds the jobs in a fixed
            ' order. The other Default methods rely on Items(1) to Items(3) in the same way.
            With CurrentChoices(1)
                .JobName = Combo3.Items(0).ToString
                .JobOrientation = POrientation
                .SetupOrientation = POrientation
                .FontFamily = PDefaultFont
                .FontSize = PFontSize
                .LinesPerPage = WPF_PLinesPerPage
            End With
            ' Redisplays the slot being shown so that the controls reflect the reset whenever that
            ' slot is the one that changed.
            LoadCurrentChoices(CurrentIndex + CurrentOffset)
            CheckForChanges()
        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.Default_READTAGS"
            ADDTOLOG()
        End Try


    End Sub
    ''' <summary>
    ''' Resets the ALL results job in both slots: slot 2 with landscape setup and slot 5 with
    ''' portrait setup. Both slots get a Landscape job orientation so the pair stays in step, and
    ''' the margin goes back to 12.
    ''' </summary>
    Private Sub Default_ALL() Handles MnuRESULTSALL.Click
        Try
            ROrientation = "Landscape"
            RPaperSize = "A4"
            RLinesPerPage = "74"
            RDefaultFont = "Lucida Console"
            RFontSize = "8"
            RPPaperSize = "A4"
            RPLinesPerPage = "90"
            RPDefaultFont = "Lucida Console"
            RPFontSize = "7"
            WPF_RLinesPerPage = "74"
            WPF_RPLinesPerPage = "90"
            With CurrentChoices(2)
                .JobName = Combo3.Items(1).ToString
                .JobOrientation = "Landscape"
                .SetupOrientation = "Landscape"
                .FontFamily = RDefaultFont
                .FontSize = RFontSize
                .LinesPerPage = WPF_RLinesPerPage
            End With
            ' Slot 5 is the portrait partner of slot 2 (2 + 3). Its setup orientation differs from
            ' slot 2's, but its job orientation matches.
            With CurrentChoices(5)
                .JobName = Combo3.Items(1).ToString
                .JobOrientation = "Landscape"
                .SetupOrientation = "Portrait"
                .FontFamily = RPDefaultFont
                .FontSize = RPFontSize
                .LinesPerPage = WPF_RPLinesPerPage
            End With
            MyMargin = "12"
            MarginText.Text = "12"
            LoadCurrentChoices(CurrentIndex + CurrentOffset)
            CheckForChanges()
        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.Default_ALL"
            ADDTOLOG()
        End Try

    End Sub
    ''' <summary>
    ''' Resets the SECTION WINNERS job in slot 3 (landscape setup) and slot 6 (portrait setup), both
    ''' with a Portrait job orientation.
    ''' </summary>
    Private Sub Default_WINNERS() Handles MnuRESULTSWINNERS.Click
        Try
            WOrientation = "Portrait"
            WPaperSize = "A4"
            WLinesPerPage = "64"
            WDefaultFont = "Lucida Console"
            WFontSize = "11"
            WPPaperSize = "A4"
            WPLinesPerPage = "80"
            WPDefaultFont = "Lucida Console"
            WPFontSize = "11"
            WPF_WLinesPerPage = "64"
            WPF_WPLinesPerPage = "80"
            With CurrentChoices(3)
                .JobName = Combo3.Items(2).ToString
                .JobOrientation = "Portrait"
                .SetupOrientation = "Landscape"
                .FontFamily = WDefaultFont
                .FontSize = WFontSize
                .LinesPerPage = WPF_WLinesPerPage
            End With
            With CurrentChoices(6)
                .JobName = Combo3.Items(2).ToString
                .JobOrientation = "Portrait"
                .SetupOrientation = "Portrait"
                .FontFamily = WPDefaultFont
                .FontSize = WPFontSize
                .LinesPerPage = WPF_WPLinesPerPage
            End With
            LoadCurrentChoices(CurrentIndex + CurrentOffset)
            CheckForChanges()
        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.Default_WINNERS"
            ADDTOLOG()
        End Try

    End Sub
    ''' <summary>
    ''' Resets the CATEGORY job in slot 4 (landscape setup) and slot 7 (portrait setup), both with a
    ''' Portrait job orientation.
    ''' </summary>
    Private Sub Default_CATEGORIES() Handles MnuRESULTSCATEGORIES.Click
        Try
            COrientation = "Portrait"
            CPaperSize = "A4"
            CLinesPerPage = "64"
            CDefaultFont = "Lucida Console"
            CFontSize = "10"
            CPPaperSize = "A4"
            CPLinesPerPage = "80"
            CPDefaultFont = "Lucida Console"
            CPFontSize = "12"
            WPF_CLinesPerPage = "64"
            WPF_CPLinesPerPage = "80"
            With CurrentChoices(4)
                .JobName = Combo3.Items(3).ToString
                .JobOrientation = "Portrait"
                .SetupOrientation = "Landscape"
                .FontFamily = CDefaultFont
                .FontSize = CFontSize
                .LinesPerPage = WPF_CLinesPerPage
            End With
            With CurrentChoices(7)
                .JobName = Combo3.Items(3).ToString
                .JobOrientation = "Portrait"
                .SetupOrientation = "Portrait"
                .FontFamily = CPDefaultFont
                .FontSize = CPFontSize
                .LinesPerPage = WPF_CPLinesPerPage
            End With
            LoadCurrentChoices(CurrentIndex + CurrentOffset)
            CheckForChanges()
        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.Default_CATEGORIES"
            ADDTOLOG()
        End Try

    End Sub
    ''' <summary>
    ''' Shows the change list from the last CheckForChanges. MESSAGEACTIVE is set before the box
    ''' opens and is not cleared here.
    ''' </summary>
    Private Sub PreviewChanges() Handles MnuPreview.Click

        MESSAGEACTIVE = True
        Reply = MsgBox(Differences, , "UNSAVED CHANGES")
    End Sub
    ''' <summary>
    ''' Normalises lines per page as the user types. A leading letter gives "Auto". Otherwise the
    ''' text is parsed with Val and rounded, so "72.6" becomes "73". A value below 1 or above 500
    ''' becomes "Auto" with a warning. Text1Changed handles the same event and copies the text into
    ''' the current slot.
    ''' </summary>
    Private Sub Text1_Keyup() Handles Text1.PreviewKeyUp
        Text1.Text = Trim$(Text1.Text)
        If IsCharLetter(Strings.Left(Text1.Text, 1)) Then Text1.Text = "Auto" : Exit Sub
        ' Val reads leading digits and ignores the rest, so "60x" gives 60.
        Dim TextValue As Double = Val(Text1.Text)
        Text1.Text = CInt(TextValue).ToString
        If TextValue < 1 Or TextValue > 500 Then
            Text1.Text = "Auto"
            MESSAGEACTIVE = True
            Reply = MsgBox("Lines per page should be between 10 and 500. Auto is best! " & vbCrLf & "Choice changed to Auto.", vbExclamation, "MAXIMUM NUMBER OF PRINTED LINES PER PAGE")
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for font size: a leading letter, or a value below 1 or above 80, gives "8". For
    ''' example, "12pt" becomes "12" through Val. Text2Changed stores the result in the current
    ''' slot.
    ''' </summary>
    Private Sub Text2_Keyup() Handles Text2.PreviewKeyUp
        Text2.Text = Trim$(Text2.Text)
        If IsCharLetter(Strings.Left(Text2.Text, 1)) Then Text2.Text = "8" : Exit Sub
        Dim TextValue As Double = Val(Text2.Text)
        Text2.Text = CInt(TextValue).ToString
        If TextValue < 1 Or TextValue > 80 Then
            Text2.Text = "8"
            MESSAGEACTIVE = True
            Reply = MsgBox("Font size should be in the range 4 to 80. " & vbCrLf & "8 to 16 is recommended.", vbExclamation, "UNUSUAL FONT SIZE.")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds Combo1 from AddedFonts only, which drops any system fonts added by FindAllFonts.
    ''' </summary>
    Private Sub LoadStandardFontList()

        Try
            Combo1.Items.Clear()
            CURRENT_LINE = AddedFonts
            Do Until CURRENT_LINE = ""
                StripToComma()
                Combo1.Items.Add(BYTE0)
            Loop
            ' Selects the second entry, not the first.
            If Combo1.Items.Count > 0 Then Combo1.SelectedIndex = 1
        Catch ex As Exception
            SUBMESSAGE += " LoadStandardFontList"
            ADDTOLOG()
        End Try
    End Sub
    ''' <summary>
    ''' Fills a preview while the right button is held on Combo1, then applies the selected family
    ''' and the size in Text2 to every run. A size that CDbl cannot convert or a bad family name is
    ''' caught and logged, and the preview keeps whatever was already added.
    ''' </summary>
    Private Sub ShowFont(sender As Object, e As MouseButtonEventArgs) Handles Combo1.PreviewMouseRightButtonDown

        Try
            Dim FontName As String = Combo1.SelectedItem.ToString
            SampleFont.Visibility = Windows.Visibility.Visible
            SampleFont.Inlines.Clear()
            SampleFont.Inlines.Add(New Run("Sample for " & FontName & ", Font size " & Text2.Text & vbCrLf))
            SampleFont.Inlines.Add(New Run("The next three lines have tabs in them, to show how the text aligns." & vbCrLf))
            SampleFont.Inlines.Add(New Run("ABCDEFGHIJKLMNOPQRSTU" & vbTab & "1>TAB" & vbTab & "Christchurch and" & vbCrLf))
            SampleFont.Inlines.Add(New Run("abcdefghijklmnopqrstu" & vbTab & "2>tab" & vbTab & "Adelaide are" & vbCrLf))
            SampleFont.Inlines.Add(New Run("1234567890" & vbTab & "3>Tab" & vbTab & "Sister cities." & vbCrLf))

            SampleFont.Inlines.Add(New Run("Monospaced fonts have equal spacing for all characters," & vbCrLf))
            SampleFont.Inlines.Add(New Run("so  these  two  lines  have equal length if monospaced." & vbCrLf))

            Dim Snum As Integer
            ' The runs are added first and styled afterwards in one pass, so every line of the
            ' sample gets the same font and size.
            For Snum = 0 To SampleFont.Inlines.Count - 1
                SampleFont.Inlines.ElementAtOrDefault(Snum).FontSize = CDbl(Text2.Text)
                SampleFont.Inlines.ElementAtOrDefault(Snum).FontFamily = New FontFamily(FontName.ToString)
            Next

        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.ShowFont"
            ADDTOLOG()
        End Try

    End Sub
    Private Sub HideFont() Handles Combo1.PreviewMouseRightButtonUp

        SampleFont.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Both this and FontFamilyChanged handle DropDownClosed and write the chosen font into the
    ''' current slot. This handler also appends the font to AddedFonts when that list does not
    ''' contain it yet, so the font stays listed when the standard list is reloaded.
    ''' </summary>
    Private Sub Combo1_Changed() Handles Combo1.DropDownClosed

        Dim NewFont As String = Combo1.SelectedItem.ToString
        CurrentChoices(CurrentIndex + CurrentOffset).FontFamily = NewFont
        If InStr(AddedFonts, NewFont & ",") = 0 Then
            AddedFonts = AddedFonts & NewFont & ","
        End If
    End Sub
    ''' <summary>
    ''' Uses Combo1.Text rather than SelectedItem and then refreshes the change state.
    ''' </summary>
    Private Sub FontFamilyChanged() Handles Combo1.DropDownClosed

        CurrentChoices(CurrentIndex + CurrentOffset).FontFamily = Combo1.Text
        CheckForChanges()

    End Sub
    ''' <summary>
    ''' Toggles on the button's caption. The first click appends every installed font family to
    ''' Combo1, which may repeat names already listed; the next click rebuilds the short list from
    ''' AddedFonts. The drop-down is opened in both cases.
    ''' </summary>
    Private Sub FindAllFonts() Handles Command4.Click

        If Command4.Content = "Show all fonts..." Then
            LastSimpleFont = Combo1.Text
            Command4.Content = "Reload initial fonts..."
            ' Fonts.SystemFontFamilies lists the families installed on the machine; ToString gives
            ' each family's name.
            For Each SystemFont As FontFamily In Fonts.SystemFontFamilies
                Combo1.Items.Add(SystemFont.ToString)
            Next
        Else
            Command4.Content = "Show all fonts..."
            LoadStandardFontList()
        End If
        ' Opening the list right away lets the user pick from the new list without a second click.
        Combo1.IsDropDownOpen = True

    End Sub

    ''' <summary>
    ''' Records the printer chosen in Combo2. While the group panel is showing, the printer is also
    ''' moved to the front of PrinterGroup in the same way as in Default_EVERYTHING, so it becomes
    ''' the group's first entry.
    ''' </summary>
    Private Sub Combo2_Chosen() Handles Combo2.DropDownClosed

        If AddPrinters.Visibility = Windows.Visibility.Visible Then
            Dim PSel As String = Combo2.Text & ","
            Dim Chosen As String = PrinterGroup & ","
            Chosen = Mid(Replace("," & Chosen, "," & PSel, ","), 2)
            Chosen = PSel & Chosen
            If Right$(Chosen, 1) = "," Then Chosen = Strings.Left(Chosen, Len(Chosen) - 1)
            PrinterGroup = Chosen
        End If
        SelectedPrinter = Combo2.Text
        CheckForChanges()

    End Sub
    ''' <summary>
    ''' A new PrintDialog starts with the system default queue, so its PrintQueue name is the
    ''' default printer. If that fails, for example with no printer installed, the error is logged
    ''' and the name stays empty.
    ''' </summary>
    Private Sub FindDefaultPrinter()
        MyDefaultPrinter = ""
        Try
            ' Must run before ReadSourceFiles and InitialiseDisplay use MyDefaultPrinter, which is
            ' why Form_Load and ReadSourceFiles both call it.
            Dim PQ As New System.Windows.Controls.PrintDialog()
            MyDefaultPrinter = PQ.PrintQueue.Name
            DPrinter.Content = "Default Printer is " & MyDefaultPrinter
        Catch ex As Exception
            SUBMESSAGE = "FindDefaultPrinter "
            ADDTOLOG()
        End Try

    End Sub

    ''' <summary>
    ''' Turns the Combo3 choice into a slot and shows it. Job positions 0 to 3 map to CurrentIndex 1
    ''' to 4. A results job whose job orientation is Portrait uses its portrait partner: CATEGORY,
    ''' for example, gives index 4 plus offset 3, which is slot 7. The calling-window entry maps to
    ''' index 5 plus offset 3, which is slot 8.
    ''' </summary>
    Private Sub Combo3_Chosen() Handles Combo3.DropDownClosed

        Try
            Dim ItemIndex As Integer = Combo3.SelectedIndex + 1
            ' The calling window's entry is matched by name, since its position in Combo3 varies.
            If Combo3.Text = CallingName Then
                RandomWindow = True
                CurrentIndex = 5
                CurrentOffset = 3
                Frame1.Visibility = Windows.Visibility.Hidden
            Else
                RandomWindow = False
                CurrentIndex = ItemIndex
                Dim SelectedOrientation As String = CurrentChoices(CurrentIndex).JobOrientation
                CurrentOffset = 0
                ' READTAGS (index 1) always uses slot 1, whatever its orientation.
                If SelectedOrientation = "Portrait" And CurrentIndex > 1 Then CurrentOffset = 3
            End If
            LoadCurrentChoices(CurrentIndex + CurrentOffset)
        Catch ex As Exception
            SUBMESSAGE = "PrinterChoices.Combo3_Chosen"
            ADDTOLOG()
        End Try
    End Sub

    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Height follows width so the canvas layout keeps its shape. Example: at width 810,
            ' height = 500 / 540 * 810 + 30 = 780. Setting Height raises SizeChanged again, but it
            ' gives the same value, so it settles.
            Me.Height = (MyRatio * Me.Width) + TitleHeight
        End If
    End Sub
    Private Sub Form_Load() Handles Me.Loaded
        Dim ratio As Double
        TitleHeight = 30

        ' The window starts 540 wide and 530 high. MyRatio is 500 / 540, about 0.93: at width 540,
        ' Me_Sizechanged gives a height of 500 + 30 = 530.
        ratio = 540
        Dim NewHeight As Double = 500
        Me.Height = NewHeight + TitleHeight
        Me.Width = ratio
        MyRatio = NewHeight / ratio

        ' The shared log-context strings are saved here and restored in Close_Form, so messages
        ' logged after this window closes name the right window again.
        WINDOWMESSAGEhold = WINDOWMESSAGE
        MAINMESSAGEhold = MAINMESSAGE
        WINDOWMESSAGE = "PrinterChoices"
        MAINMESSAGE = "Form_Load"
        SUBMESSAGE = ""

        ' Records this window as the open form in the shared RogaineID object.
        RogaineID.OpenForm = Me.Name

        CallingFormBlank = False

        ' The order of these four entries fixes the mapping that other code relies on:
        ' SelectedIndex + 1 is the job index, and Items(0) to Items(3) supply the slot job names.
        Combo3.Items.Add("READTAGS Printing")
        Combo3.Items.Add("RESULTS - ALL")
        Combo3.Items.Add("RESULTS - Section WINNERS")
        Combo3.Items.Add("RESULTS - by CATEGORY")
        Combo3.SelectedIndex = 0
        ' The starting short font list; each name ends with a comma so that LoadStandardFontList
        ' can split it.
        AddedFonts = "Arial,Times New Roman,Tahoma,Lucida Console,Consolas,"
        SampleFont.Visibility = Windows.Visibility.Hidden
        SUBMESSAGE = "FormLoad1 "
        Call FindDefaultPrinter()
        SUBMESSAGE = "FormLoad2 "

        Call LoadStandardFontList()

        ' Seven slots without a caller, eight with one. Both arrays must be sized before
        ' ReadSourceFiles fills them.
        ListSize = 7

        If Not CallingForm Is Nothing Then ListSize = 8
        ReDim SourceChoices(ListSize)
        ReDim CurrentChoices(ListSize)

        ' Starting slot when no caller is set. In that case Form_Load does not call
        ' LoadCurrentChoices, so nothing is shown from the arrays until a job is picked.
        CurrentIndex = 8
        CurrentOffset = 0

        SUBMESSAGE = "FormLoad3 "
        ReadSourceFiles()
        SUBMESSAGE = "FormLoad4 "

        Combo1.ToolTip = "Choose your preferred Font style." & vbCrLf & "Hold the right-mouse button down to see a sample."
        Yellow_Rectangle.ToolTip = "Tag reading and RESULTS can have different printer setups." & vbCrLf & "Choose a print job to configure, and select your options."
        MarginText.ToolTip = "Size of the non-printable area around the paper edges." & vbCrLf & "Printing starts at this distance in from the left side of the page."
        DPrinter.ToolTip = "This is the default printer as chosen from Windows Settings..." & vbCrLf & "You cannot change it here, although the printer you choose will be used."
        Command5.ToolTip = "Saves the options you have selected." & vbCrLf & "Hold the right-mouse button down to see a summary of changes."
        Text1.ToolTip = "Force each page to print when it gets to this number of lines." & vbCrLf & "'Auto' automatically fills pages, but header lines appear only on the first page."

        ' The caller's name decides which job is shown first. ReadTags gets slot 1, Results gets
        ' one of slots 2 to 7, and any other window gets slot 8.
        If Not CallingForm Is Nothing Then
            BYTE8 = CallingForm.name.ToString
            CallingName = Replace(BYTE8, "WPF", "")
            Select Case BYTE8
                Case "WPFReadTags"
                    CurrentIndex = 1
                    InitialiseDisplay(CurrentIndex)
                Case "WPFResults"
                    CurrentIndex = 2
                    ' CurrentPrintJob picks among the three results jobs, and a Portrait
                    ' CurrentPrintOrientation adds 3 to reach the portrait slot. For example,
                    ' WINNERS with Portrait gives 3 + 3, which is slot 6.
                    If UCase(CurrentPrintJob) = "WINNERS" Then CurrentIndex = 3
                    If UCase(CurrentPrintJob) = "CATEGORIES" Then CurrentIndex = 4
                    If UCase(CurrentPrintOrientation) = "PORTRAIT" Then CurrentOffset = 3
                    InitialiseDisplay(CurrentIndex)
                ' Any other caller is shown through slot 8. Its settings are read directly from
                ' the caller's properties; if any read fails, fixed defaults are used and
                ' CallingFormBlank is set, which sends a later save to the shared globals instead
                ' of the caller.
                Case Else
                    Combo3.Items.Add(CallingName)
                    Combo3.SelectedIndex = 4
                    RandomWindow = True
                    CurrentIndex = 5
                    CurrentOffset = 3
                    FontOrientation.Visibility = Windows.Visibility.Hidden
                    Try
                        CurrentChoices(8).JobName = CallingName
                        SourceChoices(8).JobName = CallingName
                        SourceChoices(8).SetupOrientation = CallingForm.FormOrientation.ToString
                        SourceChoices(8).LinesPerPage = CallingForm.FormLinesPerPage.ToString
                        SourceChoices(8).FontFamily = CallingForm.FormDefaultFont.ToString
                        SourceChoices(8).FontSize = CallingForm.FormFontSize.ToString
                        SourceChoices(8).JobOrientation = CallingForm.FormOrientation.ToString
                        PPaperSize = CallingForm.FormPaperSize.ToString
                        POrientation = CallingForm.FormOrientation.ToString
                    Catch ex As Exception
                        ' Fallback for a caller without the expected print properties: A4 paper,
                        ' Portrait, 60 lines, Lucida Console at size 10.
                        SourceChoices(8).SetupOrientation = "Portrait"
                        SourceChoices(8).LinesPerPage = "60"
                        SourceChoices(8).FontFamily = "Lucida Console"
                        SourceChoices(8).FontSize = "10"
                        SourceChoices(8).JobOrientation = "Portrait"
                        SourceChoices(8).JobName = Replace(CallingForm.name.ToString, "WPF", "")
                        CurrentChoices(8).JobName = SourceChoices(8).JobName
                        PPaperSize = "A4"
                        POrientation = "Portrait"
                        CallingFormBlank = True
                    End Try

                    Dim Pnum As Integer

                    ' Copies the baseline into the edit slots so that slot 8 starts out unchanged
                    ' and no change is reported.
                    For Pnum = 1 To ListSize
                        CurrentChoices(Pnum) = SourceChoices(Pnum)
                    Next
                    HoldPPaperSize = PPaperSize
                    Frame1.Visibility = Windows.Visibility.Hidden
            End Select

            LoadCurrentChoices(CurrentIndex + CurrentOffset)

        End If

        ' Only now may SizeChanged resize the window. SCREENMAG scales the width, and the direct
        ' call to Me_Sizechanged makes the height follow even when the width did not change and no
        ' event was raised.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
        Me_Sizechanged()

        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    Private Sub PrinterChoices_Activated() Handles Me.Activated

        If MESSAGEACTIVE Then Exit Sub

    End Sub
    ''' <summary>
    ''' Runs after the window has already closed, so only Yes or No is offered: Yes saves, and No
    ''' closes without saving. The prompt is skipped when Save was clicked, or when No was chosen in
    ''' Command3Close.
    ''' </summary>
    Private Sub Close_Form() Handles Me.Closed

        ' Refreshes the change state first, because whether the Save button is visible is what
        ' decides if there are unsaved edits.
        If SaveButtonCLicked = False Then CheckForChanges()
        If Command5.Visibility = Windows.Visibility.Visible And SaveButtonCLicked = False Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Changes made. Do you want To save them?", vbYesNo, "YES saves And closes, NO closes without saving.")
            If Reply = vbYes Then Call SaveSourceFiles()
        End If
        ' Puts back the log context saved in Form_Load.
        WINDOWMESSAGE = WINDOWMESSAGEhold
        MAINMESSAGE = MAINMESSAGEhold

        Try
            ' Notifies the caller through a late-bound call. A caller without ReturnFromPrinters
            ' raises an exception, which is ignored.
            If Not CallingForm Is Nothing Then
                CallingForm.ReturnFromPrinters()
            End If
        Catch ex As Exception

        End Try
        Try
            For Each window In Application.Current.Windows
                If window.Name = "WPFHelpMaster" Then
                    If InStr(window.HelpCallingForm.ToString, "PrinterChoices") Then window.Close()
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    Public Sub CloseForm()

    End Sub

    ''' <summary>
    ''' Saves, then makes the current values the new baseline and hides Save, Cancel and Preview.
    ''' The copy here also covers the calling-window path, where SaveSourceFiles returns before its
    ''' own copy.
    ''' </summary>
    Private Sub SAVEstuff() Handles Command5.Click

        SaveSourceFiles()
        Dim Pnum As Integer
        ' After this copy, CheckForChanges finds no field differences until the next edit.
        For Pnum = 1 To ListSize
            SourceChoices(Pnum) = CurrentChoices(Pnum)
        Next
        MyMargin = MarginText.Text
        Command5.Visibility = Windows.Visibility.Hidden
        Command6.Visibility = Windows.Visibility.Hidden
        SaveButtonCLicked = True
        MnuPreview.Visibility = Windows.Visibility.Hidden

    End Sub
    ''' <summary>
    ''' Discards the edits by re-reading all four files, which resets both arrays and the shared
    ''' values, then redraws the display and the current slot.
    ''' </summary>
    Private Sub CancelSTuff() Handles Command6.Click

        ' ReadSourceFiles replaces CurrentChoices with the file values, so every unsaved slot is
        ' lost, not just the one on screen.
        ReadSourceFiles()
        InitialiseDisplay(CurrentIndex)
        LoadCurrentChoices(CurrentIndex + CurrentOffset)
        CheckForChanges()

    End Sub

    ''' <summary>
    ''' The Close button's handler. Yes saves and closes, No closes without saving, and Cancel keeps
    ''' the window open.
    ''' </summary>
    Private Sub Command3Close() Handles Command3.Click

        CheckForChanges()
        If Command5.Visibility = Windows.Visibility.Visible Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Changes made. Do you want To save them?", vbYesNoCancel, "YES saves, NO does Not, CANCEL stays in this Window.")
            If Reply = vbCancel Then Exit Sub
            If Reply = vbYes Then Call SAVEstuff()
            ' Marks the edits as handled so the Closed handler does not ask a second time.
            If Reply = vbNo Then SaveButtonCLicked = True
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' While the right button is held on Save, the pending changes are listed in place; releasing
    ''' the button or clicking the list hides them again.
    ''' </summary>
    Private Sub ShowDifferences() Handles Command5.PreviewMouseRightButtonDown

        DifferenceContent.Visibility = Windows.Visibility.Visible
        DifferenceContent.Text = Differences

    End Sub
    Private Sub HideDifferences() Handles Command5.PreviewMouseRightButtonUp

        DifferenceContent.Visibility = Windows.Visibility.Hidden

    End Sub
    Private Sub DifferencesLostFocus() Handles DifferenceContent.PreviewMouseUp
        DifferenceContent.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' For the results jobs, Portrait switches to the portrait partner slot (offset 3) before
    ''' marking its setup orientation, so index 2 edits slot 5. For the calling window the offset is
    ''' left as it is, so slot 8 is edited.
    ''' </summary>
    Private Sub Radio_Portrait() Handles RadioPortrait.Click

        If RandomWindow = False Then
            CurrentOffset = 0
            CurrentOffset = 3
        End If
        ' Marks the slot being shown, which after the offset change is the portrait slot for a
        ' results job.
        CurrentChoices(CurrentIndex + CurrentOffset).SetupOrientation = "Portrait"
        LoadCurrentChoices(CurrentIndex + CurrentOffset)

    End Sub
    ''' <summary>
    ''' For the results jobs, Landscape switches back to the landscape slot (offset 0), so index 2
    ''' edits slot 2.
    ''' </summary>
    Private Sub Radio_Landscape() Handles RadioLandscape.Click

        If RandomWindow = False Then
            CurrentOffset = 1
            CurrentOffset = 0
        End If
        CurrentChoices(CurrentIndex + CurrentOffset).SetupOrientation = "Landscape"
        LoadCurrentChoices(CurrentIndex + CurrentOffset)

    End Sub

    ''' <summary>
    ''' Sets the job orientation. For a results job, both the landscape slot and its portrait
    ''' partner get it, so the pair stays equal, and the portrait slot becomes the one shown.
    ''' READTAGS changes only slot 1.
    ''' </summary>
    Private Sub MainPortrait() Handles DefaultPortrait.Click

        If RandomWindow = False Then
            CurrentChoices(CurrentIndex).JobOrientation = "Portrait"
            ' Keeping both slots equal matters because CheckForChanges reports job orientation
            ' only for slots 1 to 4 and 8.
            If CurrentIndex > 1 Then CurrentChoices(CurrentIndex + 3).JobOrientation = "Portrait" : CurrentOffset = 3
        Else
            CurrentChoices(8).JobOrientation = "Portrait"
        End If
        LoadCurrentChoices(CurrentIndex + CurrentOffset)

    End Sub
    ''' <summary>
    ''' The Landscape counterpart of MainPortrait. For a results job both slots of the pair are set
    ''' and the landscape slot (offset 0) becomes the one shown; the calling window edits its own
    ''' slot directly.
    ''' </summary>
    Private Sub MainLandscape() Handles DefaultLandscape.Click

        ' In the calling-window case, CurrentIndex + CurrentOffset is slot 8.
        If RandomWindow = True Then
            CurrentChoices(CurrentIndex + CurrentOffset).JobOrientation = "Landscape"
        Else
            CurrentChoices(CurrentIndex).JobOrientation = "Landscape"
            If CurrentIndex > 1 Then CurrentChoices(CurrentIndex + 3).JobOrientation = "Landscape" : CurrentOffset = 0
        End If
        LoadCurrentChoices(CurrentIndex + CurrentOffset)

    End Sub

    ''' <summary>
    ''' Paper size is one shared value for every job, kept outside the slots. Each paper size
    ''' handler sets it, updates the label, closes the expander and refreshes the change state.
    ''' </summary>
    Private Sub PaperSizeA3() Handles RadioA3.Click

        PPaperSize = "A3"
        label2.Content = "PAPER SIZE = " & PPaperSize
        PaperSize.IsExpanded = False
        CheckForChanges()

    End Sub
    Private Sub PaperSizeA4() Handles RadioA4.Click

        PPaperSize = "A4"
        label2.Content = "PAPER SIZE = " & PPaperSize
        PaperSize.IsExpanded = False
        CheckForChanges()

    End Sub
    Private Sub PaperSizeA5() Handles RadioA5.Click

        PPaperSize = "A5"
        label2.Content = "PAPER SIZE = " & PPaperSize
        PaperSize.IsExpanded = False
        CheckForChanges()

    End Sub
    Private Sub PaperSizeA6() Handles RadioA6.Click

        PPaperSize = "A6"
        label2.Content = "PAPER SIZE = " & PPaperSize
        PaperSize.IsExpanded = False
        CheckForChanges()

    End Sub
    ''' <summary>
    ''' Stores the raw lines-per-page text in the current slot and refreshes the change state.
    ''' Text1_Keyup, which handles the same event, normalises the text.
    ''' </summary>
    Private Sub Text1Changed(sender As Object, e As KeyEventArgs) Handles Text1.PreviewKeyUp

        CurrentChoices(CurrentIndex + CurrentOffset).LinesPerPage = Text1.Text
        CheckForChanges()

    End Sub
    Private Sub Text2Changed(sender As Object, e As KeyEventArgs) Handles Text2.PreviewKeyUp

        CurrentChoices(CurrentIndex + CurrentOffset).FontSize = Text2.Text
        CheckForChanges()

    End Sub

    ''' <summary>
    ''' The margin is kept only in MarginText until a save; CheckForChanges compares it with
    ''' MyMargin.
    ''' </summary>
    Private Sub Margin_Changed() Handles MarginText.PreviewKeyUp

        CheckForChanges()

    End Sub

    ''' <summary>
    ''' Rebuilds every setting from four files under PARENTPATH, using fixed defaults for any file
    ''' that is missing. TagReader_Options.txt gives READTAGS; Results_Printing_Options.txt gives
    ''' the six results slots and their job orientations; WPF_Print_Options.txt gives lines per page
    ''' and the margin; Reader_Settings.txt gives the printer group. It ends by filling
    ''' SourceChoices and copying it into CurrentChoices.
    ''' </summary>
    Private Sub ReadSourceFiles()

        Dim FNum As Integer, FileString As String, Pnum As Integer, LineCount As Integer
        Dim OldDefault As String
        ' Both arrays restart with one empty element, so the file lines begin at index 1, which is
        ' the numbering SaveSourceFiles expects.
        ReDim OriginalTagReader(0)
        ReDim ReaderSettings(0)
        LineCount = 0
        NetWork = ""
        SUBMESSAGE = "PrinterChoices.ReadSourceFiles"

        ' Refreshes the default printer, because a missing Reader_Settings.txt makes it the
        ' printer group.
        Call FindDefaultPrinter()
        ROrientation = "Landscape"
        WOrientation = "Portrait"
        COrientation = "Portrait"
        POrientation = "Portrait"

        'Forcing Landscape in all cases degrades what CLIENTFORM thinks is the portrait position.
        'Should really default to portrait, and default to landscape for results if landscape
        'specified in the Results_Printing_Options file.

        FILEOPENED = False
        ' The first line is tab-separated: paper size, orientation, lines per page, font, font
        ' size, a length field and an optional field starting with "Network_". Each
        ' TabDelimitedText call moves STRIPPEDSTRING to the next field.
        FileString = PARENTPATH & "\TagReader_Options.txt"
        If My.Computer.FileSystem.FileExists(FileString) Then
            FNum = FreeFile()
            FileOpen(FNum, FileString, OpenMode.Input)
            FILEOPENED = True
        End If
        If Not FILEOPENED Then
            PPaperSize = "A4"
            PLinesPerPage = "200"
            PDefaultFont = "Lucida Console"
            PFontSize = "8"
        Else
            If EOF(FNum) = False Then CURRENT_LINE = LineInput(FNum)
            ReDim Preserve OriginalTagReader(UBound(OriginalTagReader) + 1)
            OriginalTagReader(UBound(OriginalTagReader)) = CURRENT_LINE
            TabDelimitedText() : PPaperSize = STRIPPEDSTRING
            TabDelimitedText() : POrientation = STRIPPEDSTRING
            TabDelimitedText() : PLinesPerPage = STRIPPEDSTRING
            TabDelimitedText() : PDefaultFont = STRIPPEDSTRING
            TabDelimitedText() : PFontSize = STRIPPEDSTRING
            ' Sixth field: an empty value leaves LineMaxLength unchanged, and any other value is
            ' read with Val.
            TabDelimitedText()
            If STRIPPEDSTRING <> "" Then LineMaxLength = Val(STRIPPEDSTRING)
            TabDelimitedText()
            ' Seventh field: kept only when it starts with "Network_"; otherwise NetWork stays
            ' empty.
            If Strings.Left(STRIPPEDSTRING, 8) = "Network_" Then NetWork = STRIPPEDSTRING
            Do Until EOF(FNum)
                CURRENT_LINE = LineInput(FNum)
                ReDim Preserve OriginalTagReader(UBound(OriginalTagReader) + 1)
                OriginalTagReader(UBound(OriginalTagReader)) = CURRENT_LINE
            Loop
        End If
        FileClose(FNum)

        FILEOPENED = False
        FileString = PARENTPATH & "\Results_Printing_Options.txt"
        If My.Computer.FileSystem.FileExists(FileString) Then
            FNum = FreeFile()
            FileOpen(FNum, FileString, OpenMode.Input)
            FILEOPENED = True
        End If

        LineCount = 0
        ' Defaults for the three leading lines of the results file, used when the file is missing
        ' or shorter than three lines.
        ReDim OriginalResultsOptions(3)
        OriginalResultsOptions(1) = "A4" & vbTab & "Portrait" & vbTab & "64" & vbTab & "Lucida Console" & vbTab & "8"
        OriginalResultsOptions(2) = "A4" & vbTab & "Portrait" & vbTab & "64" & vbTab & "Lucida Console" & vbTab & "8"
        OriginalResultsOptions(3) = "A4" & vbTab & "Portrait" & vbTab & "64" & vbTab & "Lucida Console" & vbTab & "8"

        Try
            ' Without the results file, every results value gets a fixed default: 40 lines at size
            ' 10 for the landscape jobs and 64 lines at size 10 for the portrait jobs.
            If Not FILEOPENED Then
                LineMaxLength = 100
                RPaperSize = "A4"
                RLinesPerPage = "40"
                RDefaultFont = "Lucida Console"
                RFontSize = "10"
                WPaperSize = "A4"
                WLinesPerPage = "40"
                WDefaultFont = "Lucida Console"
                WFontSize = "10"
                CPaperSize = "A4"
                CLinesPerPage = "40"
                CDefaultFont = "Lucida Console"
                CFontSize = "10"
                RPPaperSize = "A4"
                RPLinesPerPage = "64"
                RPDefaultFont = "Lucida Console"
                RPFontSize = "10"
                WPPaperSize = "A4"
                WPLinesPerPage = "64"
                WPDefaultFont = "Lucida Console"
                WPFontSize = "10"
                CPPaperSize = "A4"
                CPLinesPerPage = "64"
                CPDefaultFont = "Lucida Console"
                CPFontSize = "10"
            Else

                CURRENT_LINE = LineInput(FNum)
                OriginalResultsOptions(1) = CURRENT_LINE
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    OriginalResultsOptions(2) = CURRENT_LINE
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    OriginalResultsOptions(3) = CURRENT_LINE
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : RPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : RLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : RDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : RFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : WPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : WLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : WDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : WFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : CPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : CLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : CDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : CFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : RPPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : RPLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : RPDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : RPFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : WPPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : WPLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : WPDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : WPFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : CPPaperSize = STRIPPEDSTRING
                    TabDelimitedText() : CPLinesPerPage = STRIPPEDSTRING
                    TabDelimitedText() : CPDefaultFont = STRIPPEDSTRING
                    TabDelimitedText() : CPFontSize = STRIPPEDSTRING
                End If
                If EOF(FNum) = False Then
                    CURRENT_LINE = LineInput(FNum)
                    TabDelimitedText() : ROrientation = STRIPPEDSTRING
                    TabDelimitedText() : WOrientation = STRIPPEDSTRING
                    TabDelimitedText() : COrientation = STRIPPEDSTRING
                End If

                FileClose(FNum)

            End If
        Catch ex As Exception
            SUBMESSAGE = "ReadSourceFiles1"
            If FILEOPENED Then FileClose(FNum)
            If Err.Number <> 0 Then Call ADDTOLOG()
        End Try

        ' --- Now point at WPF_Print_Options.txt to pick up WPF linesperpage and Margin options

        WPF_PLinesPerPage = "Auto"
        ' Each lines-per-page value and the margin get a default before the WPF options file is
        ' read, so any key missing from the file keeps "Auto" or "18".
        WPF_RLinesPerPage = "Auto"
        WPF_WLinesPerPage = "Auto"
        WPF_CLinesPerPage = "Auto"
        WPF_RPLinesPerPage = "Auto"
        WPF_WPLinesPerPage = "Auto"
        WPF_CPLinesPerPage = "Auto"
        MyMargin = "18"

        FILEOPENED = False
        FileString = PARENTPATH & "\WPF_Print_Options.txt"
        If My.Computer.FileSystem.FileExists(FileString) Then
            FNum = FreeFile()
            FileOpen(FNum, FileString, OpenMode.Input)
            FILEOPENED = True
        End If

        If FILEOPENED Then
            ' Each line is a key ending in "=", a tab and a value. Unknown keys are ignored, and
            ' if a key appears twice, the later value wins.
            Do While EOF(FNum) = False
                CURRENT_LINE = LineInput(FNum)
                TabDelimitedText() : BYTE0 = STRIPPEDSTRING
                TabDelimitedText()
                Select Case BYTE0
                    Case "WPF_PLinesPerPage=" : WPF_PLinesPerPage = STRIPPEDSTRING
                    Case "WPF_RLinesPerPage=" : WPF_RLinesPerPage = STRIPPEDSTRING
                    Case "WPF_WLinesPerPage=" : WPF_WLinesPerPage = STRIPPEDSTRING
                    Case "WPF_CLinesPerPage=" : WPF_CLinesPerPage = STRIPPEDSTRING
                    Case "WPF_RPLinesPerPage=" : WPF_RPLinesPerPage = STRIPPEDSTRING
                    Case "WPF_WPLinesPerPage=" : WPF_WPLinesPerPage = STRIPPEDSTRING
                    Case "WPF_CPLinesPerPage=" : WPF_CPLinesPerPage = STRIPPEDSTRING
                    Case "WPFMargin=" : MyMargin = STRIPPEDSTRING : MarginText.Text = STRIPPEDSTRING
                End Select
            Loop
            FileClose(FNum)
        End If

        SUBMESSAGE += "ReadSourceFiles4"

        Try
            FILEOPENED = False
            FileString = PARENTPATH & "\Reader_Settings.txt"
            If My.Computer.FileSystem.FileExists(FileString) Then
                FNum = FreeFile()
                FileOpen(FNum, FileString, OpenMode.Input)
                FILEOPENED = True
            End If

            ' Without the settings file, the group is just the default printer.
            If Not FILEOPENED And MyDefaultPrinter IsNot Nothing Then
                SelectedPrinter = MyDefaultPrinter
                PrinterGroup = SelectedPrinter
            Else
                LineCount = 0
                PrinterGroup = ""
                Do While EOF(FNum) = False
                    CURRENT_LINE = LineInput(FNum)
                    ReDim Preserve ReaderSettings(UBound(ReaderSettings) + 1)
                    ReaderSettings(UBound(ReaderSettings)) = CURRENT_LINE
                    LineCount = LineCount + 1
                    If LineCount = 4 Then
                        If CURRENT_LINE <> "" Then
                            PrinterGroup = CURRENT_LINE
                            SelectedPrinter = CURRENT_LINE
                            StripToComma()
                            If CURRENT_LINE <> "" Then SelectedPrinter = BYTE0
                            ' Sets the shared printer only if nothing has set it yet.
                            If RogaineID.MyPrinter Is Nothing Then RogaineID.MyPrinter = SelectedPrinter
                        End If
                    End If
                Loop
                FileClose(FNum)
            End If
            ' The group as read becomes the baseline for change detection.
            PrinterGroupHold = PrinterGroup
        Catch ex As Exception
            SUBMESSAGE = "ReadSourceFiles2"
            If Err.Number <> 0 Then Call ADDTOLOG()
        End Try

        SUBMESSAGE += "ReadSourceFiles5"
        Try
            ' Builds the baseline slots. Each results job shares one job orientation between its
            ' landscape slot (2 to 4) and its portrait slot (5 to 7), while the setup orientation
            ' is fixed by slot: Landscape for 2 to 4 and Portrait for 5 to 7.
            With SourceChoices(1)
                .JobName = Combo3.Items(0).ToString
                .JobOrientation = POrientation
                .SetupOrientation = POrientation
                .FontFamily = PDefaultFont
                .FontSize = PFontSize
                .LinesPerPage = WPF_PLinesPerPage
            End With
            ' All three landscape results slots take their lines per page from the WPF options
            ' file, not from the results file; the results file's values are used by
            ' SaveSourceFiles only in place of "Auto".
            With SourceChoices(2)
                .JobName = Combo3.Items(1).ToString
                .JobOrientation = ROrientation
                .SetupOrientation = "Landscape"
                .FontFamily = RDefaultFont
                .FontSize = RFontSize
                .LinesPerPage = WPF_RLinesPerPage
            End With
            With SourceChoices(3)
                .JobName = Combo3.Items(2).ToString
                .JobOrientation = WOrientation
                .SetupOrientation = "Landscape"
                .FontFamily = WDefaultFont
                .FontSize = WFontSize
                .LinesPerPage = WPF_WLinesPerPage
            End With
            With SourceChoices(4)
                .JobName = Combo3.Items(3).ToString
                .JobOrientation = COrientation
                .SetupOrientation = "Landscape"
                .FontFamily = CDefaultFont
                .FontSize = CFontSize
                .LinesPerPage = WPF_CLinesPerPage
            End With

            ' Slot 5 ends with the ALL job orientation, matching slot 2.
            With SourceChoices(5)
                .JobName = Combo3.Items(1).ToString
                .JobOrientation = WOrientation
                .JobOrientation = ROrientation
                .SetupOrientation = "Portrait"
                .FontFamily = RPDefaultFont
                .FontSize = RPFontSize
                .LinesPerPage = WPF_RPLinesPerPage
            End With
            With SourceChoices(6)
                .JobName = Combo3.Items(2).ToString
                .JobOrientation = WOrientation
                .SetupOrientation = "Portrait"
                .FontFamily = WPDefaultFont
                .FontSize = WPFontSize
                .LinesPerPage = WPF_WPLinesPerPage
            End With
            With SourceChoices(7)
                .JobName = Combo3.Items(3).ToString
                .JobOrientation = COrientation
                .SetupOrientation = "Portrait"
                .FontFamily = CPDefaultFont
                .FontSize = CPFontSize
                .LinesPerPage = WPF_CPLinesPerPage
            End With

        Catch ex As Exception
            SUBMESSAGE = "ReadSourceFiles3"

            If Err.Number <> 0 Then Call ADDTOLOG()

        End Try

        ' Slot 8 exists only when a caller is set. It is read from the caller's properties, with
        ' the same fixed fallback as in Form_Load.
        If ListSize >= 8 Then
        Try
            With SourceChoices(8)
                .JobName = Combo3.Items(4).ToString
                .JobName = CallingName
                .SetupOrientation = CallingForm.FormOrientation.ToString
                .LinesPerPage = CallingForm.FormLinesPerPage.ToString
                .FontFamily = CallingForm.FormDefaultFont.ToString
                .FontSize = CallingForm.FormFontSize.ToString
                .JobOrientation = CallingForm.FormOrientation.ToString
            End With
        Catch ex As Exception
            SourceChoices(8).SetupOrientation = "Portrait"
            SourceChoices(8).LinesPerPage = "60"
            SourceChoices(8).FontFamily = "Lucida Console"
            SourceChoices(8).FontSize = "10"
            SourceChoices(8).JobOrientation = "Portrait"
            SourceChoices(8).JobName = Replace(CallingForm.name.ToString, "WPF", "")
        End Try
        End If

        ' The edit slots start equal to the baseline, so no change is reported straight after a
        ' read.
        For Pnum = 1 To ListSize: CurrentChoices(Pnum) = SourceChoices(Pnum) : Next

        ' Paper size baseline for CheckForChanges.
        HoldPPaperSize = PPaperSize

        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub

    ''' <summary>
    ''' Prepares the display for the ReadTags and Results callers and for Cancel. The shared print
    ''' globals are first set from the READTAGS values and then overwritten from the caller's own
    ''' properties. The paper and orientation radios are set, the slot numbered sourCe is shown, and
    ''' Combo2 and List1 are filled with the installed printers.
    ''' </summary>
    Private Sub InitialiseDisplay(ByVal sourCe As Integer)

        Dim DefaultValue As String, RealPrinter As String, DisplayPrinter As String
        Dim PrinterCount As Integer = 0
        Dim RealSelection As Integer = -1
        Dim DefaultSelection As Integer = -1
        If ERRORTRAP Then On Error Resume Next

        ' These values stand if the late-bound reads below fail and ERRORTRAP lets execution
        ' continue.
        MyPaperSize = PPaperSize
        MyOrientation = POrientation
        LocalFontSize = PFontSize
        MyDefaultFont = PDefaultFont
        LinesPerPage = WPF_PLinesPerPage

        ' The caller's values replace the ones above whenever it has the matching properties.
        MyPaperSize = CallingForm.FormPaperSize.ToString
        MyOrientation = CallingForm.FormOrientation.ToString
        LocalFontSize = CallingForm.FormFontSize.ToString
        MyDefaultFont = CallingForm.FormDefaultFont.ToString
        LinesPerPage = CallingForm.FormLinesPerPage.ToString
        MarginText.Text = MyMargin

        AddPrinters.Visibility = Windows.Visibility.Hidden
        Command5.Visibility = Windows.Visibility.Hidden
        Command6.Visibility = Windows.Visibility.Hidden

        ' The radio follows the caller's paper size, and any unknown size selects A4, while the
        ' label shows PPaperSize.
        Select Case MyPaperSize
            Case "A3"
                RadioA3.IsChecked = True
            Case "A4"
                RadioA4.IsChecked = True
            Case "A5"
                RadioA5.IsChecked = True
            Case "A6"
                RadioA6.IsChecked = True
            Case Else
                RadioA4.IsChecked = True
        End Select
        label2.Content = "PAPER SIZE = " & PPaperSize
        DefaultPortrait.IsChecked = True
        If MyOrientation = "Landscape" Then DefaultLandscape.IsChecked = True
        Frame1.Visibility = Windows.Visibility.Hidden

        LoadCurrentChoices(sourCe)

        ' The printer preselected in Combo2 and List1 is the shared RogaineID.MyPrinter when it is
        ' set, otherwise the system default.
        DefaultValue = MyDefaultPrinter
        RealPrinter = MyDefaultPrinter
        If RogaineID.MyPrinter <> "" Then DefaultValue = RogaineID.MyPrinter

        Combo2.Items.Clear()
        List1.Items.Clear()
        ' Lists the printers installed on the machine, recording the positions of the default
        ' printer and of SelectedPrinter as it goes.
        For Each DisplayPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            RealPrinter = DisplayPrinter
            Combo2.Items.Add(RealPrinter)
            List1.Items.Add(RealPrinter)
            If RealPrinter = MyDefaultPrinter Then DefaultSelection = PrinterCount
            If RealPrinter = SelectedPrinter Then RealSelection = PrinterCount
            If RealPrinter = DefaultValue Then Combo2.SelectedIndex = PrinterCount : List1.SelectedIndex = PrinterCount
            PrinterCount = PrinterCount + 1
        Next
        ' Fallback when the preferred printer is not installed: first SelectedPrinter, then the
        ' default printer, which also becomes SelectedPrinter. If neither is found, the index
        ' stays -1 and Combo2 has no selection.
        If Combo2.SelectedIndex = -1 Then
            If RealSelection = -1 Then RealSelection = DefaultSelection : SelectedPrinter = MyDefaultPrinter
            Combo2.SelectedIndex = RealSelection
        End If

        SUBMESSAGE = "PrinterChoices.InitialiseDisplay"
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    ''' <summary>
    ''' Writes the edits out. For the calling-window slot, or a caller without print properties,
    ''' slot 8 goes to the caller or to the shared globals and the method returns without writing
    ''' any file. Otherwise the three options files and Reader_Settings.txt are rewritten, the
    ''' printer list and the baseline are refreshed, and a Results caller is told.
    ''' </summary>
    Private Sub SaveSourceFiles()

        Dim Srow As Integer, Pnum As Integer, FileString As String
        Dim FNum As Integer, FileRow As String, FileLines As String, LineCount As String

        ' In this path the paper size baseline is updated but the slot baseline is not; SAVEstuff
        ' makes that copy afterwards.
        If RandomWindow = True Or CallingFormBlank = True Then
            If CallingFormBlank = False Then
                CallingForm.FormPaperSize = PPaperSize
                CallingForm.FormOrientation = CurrentChoices(8).JobOrientation
                CallingForm.FormLinesPerPage = CurrentChoices(8).LinesPerPage
                CallingForm.FormDefaultFont = CurrentChoices(8).FontFamily
                CallingForm.FormFontSize = CurrentChoices(8).FontSize
                Try
                    CallingForm.PrinterSettingsChanged = True
                Catch ex As Exception

                End Try
            Else
                ' No caller properties were available, so the values go into the shared globals,
                ' and the margin is set to 18.
                MyPaperSize = PPaperSize
                MyOrientation = CurrentChoices(8).JobOrientation
                LinesPerPage = CurrentChoices(8).LinesPerPage
                MyDefaultFont = CurrentChoices(8).FontFamily
                LocalFontSize = CurrentChoices(8).FontSize
                MyMargin = "18"
            End If
            HoldPPaperSize = PPaperSize
            If Err.Number <> 0 Then Call ADDTOLOG()
            Exit Sub
        End If
        ' A ReadTags caller receives slot 1 directly, in addition to the files written below.
        If CallingForm.Name = "WPFReadTags" Then
            CallingForm.FormPaperSize = PPaperSize
            CallingForm.FormOrientation = CurrentChoices(1).JobOrientation
            CallingForm.FormLinesPerPage = CurrentChoices(1).LinesPerPage
            CallingForm.FormDefaultFont = CurrentChoices(1).FontFamily
            CallingForm.FormFontSize = CurrentChoices(1).FontSize
        End If

        SUBMESSAGE = "PrinterChoices.SaveSourceFiles"

        FileString = PARENTPATH & "\TagReader_Options.txt"
        FNum = FreeFile()
        Try
            FileOpen(FNum, FileString, OpenMode.Output)
            ' The orientation written here is the READTAGS job orientation, which is the value
            ' read back into POrientation.
            FileRow = PPaperSize & vbTab & CurrentChoices(1).JobOrientation & vbTab & CurrentChoices(1).LinesPerPage & vbTab & CurrentChoices(1).FontFamily & vbTab & CurrentChoices(1).FontSize & vbTab & "0" & vbTab & NetWork
            Print(FNum, FileRow & vbCrLf)
            If UBound(OriginalTagReader) > 1 Then
                For Srow = 2 To UBound(OriginalTagReader)
                    FileRow = OriginalTagReader(Srow)
                    Print(FNum, FileRow & vbCrLf)
                Next
            End If
            FileClose(FNum)
            If Err.Number <> 0 Then SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles1"

            ' The first three lines are copied back unchanged, followed by six job lines and one
            ' orientation line, in the layout ReadSourceFiles expects.
            FileString = PARENTPATH & "\Results_Printing_Options.txt"
            FNum = FreeFile()
            FileOpen(FNum, FileString, OpenMode.Output)
            FileRow = OriginalResultsOptions(1)
            Print(FNum, FileRow & vbCrLf)
            FileRow = OriginalResultsOptions(2)
            Print(FNum, FileRow & vbCrLf)
            FileRow = OriginalResultsOptions(3)
            Print(FNum, FileRow & vbCrLf)

            If Err.Number <> 0 Then SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles1A"

            ' The results file holds numbers, so an "Auto" lines-per-page value is replaced by the
            ' value read from this file. For example, if slot 2 is "Auto" and RLinesPerPage is
            ' "40", then "40" is written. The real "Auto" is kept in WPF_Print_Options.txt.
            LineCount = CurrentChoices(2).LinesPerPage : If LineCount = "Auto" Then LineCount = RLinesPerPage
            FileLines = PPaperSize & vbTab & LineCount & vbTab & CurrentChoices(2).FontFamily & vbTab & CurrentChoices(2).FontSize
            Print(FNum, FileLines & vbCrLf)

            LineCount = CurrentChoices(3).LinesPerPage : If LineCount = "Auto" Then LineCount = WLinesPerPage
            FileLines = WPaperSize & vbTab & LineCount & vbTab & CurrentChoices(3).FontFamily & vbTab & CurrentChoices(3).FontSize
            Print(FNum, FileLines & vbCrLf)

            LineCount = CurrentChoices(4).LinesPerPage : If LineCount = "Auto" Then LineCount = CLinesPerPage
            FileLines = CPaperSize & vbTab & LineCount & vbTab & CurrentChoices(4).FontFamily & vbTab & CurrentChoices(4).FontSize
            Print(FNum, FileLines & vbCrLf)

            LineCount = CurrentChoices(5).LinesPerPage : If LineCount = "Auto" Then LineCount = RPLinesPerPage
            FileLines = RPPaperSize & vbTab & LineCount & vbTab & CurrentChoices(5).FontFamily & vbTab & CurrentChoices(5).FontSize
            Print(FNum, FileLines & vbCrLf)

            LineCount = CurrentChoices(6).LinesPerPage : If LineCount = "Auto" Then LineCount = WPLinesPerPage
            FileLines = WPPaperSize & vbTab & LineCount & vbTab & CurrentChoices(6).FontFamily & vbTab & CurrentChoices(6).FontSize
            Print(FNum, FileLines & vbCrLf)

            LineCount = CurrentChoices(7).LinesPerPage : If LineCount = "Auto" Then LineCount = CPLinesPerPage
            FileLines = CPPaperSize & vbTab & LineCount & vbTab & CurrentChoices(7).FontFamily & vbTab & CurrentChoices(7).FontSize
            Print(FNum, FileLines & vbCrLf)

            If Err.Number <> 0 Then SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles1B"

            FileLines = ROrientation + vbTab + WOrientation + vbTab + COrientation
            ' The orientation line takes the job orientations from slots 2 to 4. Their portrait
            ' partners hold the same values, so nothing is lost.
            FileLines = CurrentChoices(2).JobOrientation & vbTab & CurrentChoices(3).JobOrientation & vbTab & CurrentChoices(4).JobOrientation
            Print(FNum, FileLines & vbCrLf)
            FileClose(FNum)

            ' Key-tab-value lines that ReadSourceFiles matches by key. The margin is taken from
            ' the text box.
            FileString = PARENTPATH & "\WPF_Print_Options.txt"
            FNum = FreeFile()
            FileOpen(FNum, FileString, OpenMode.Output)
            Print(FNum, "WPF_PLinesPerPage=" & vbTab & CurrentChoices(1).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_RLinesPerPage=" & vbTab & CurrentChoices(2).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_WLinesPerPage=" & vbTab & CurrentChoices(3).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_CLinesPerPage=" & vbTab & CurrentChoices(4).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_RPLinesPerPage=" & vbTab & CurrentChoices(5).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_WPLinesPerPage=" & vbTab & CurrentChoices(6).LinesPerPage & vbCrLf)
            Print(FNum, "WPF_CPLinesPerPage=" & vbTab & CurrentChoices(7).LinesPerPage & vbCrLf)
            Print(FNum, "WPFMargin=" & vbTab & MarginText.Text & vbCrLf)
            FileClose(FNum)

        Catch ex As Exception
            If Err.Number <> 0 Then Call ADDTOLOG()
        End Try
        Try

            ' The chosen printer becomes the shared printer for the rest of the program.
            If SelectedPrinter <> "" Then RogaineID.MyPrinter = SelectedPrinter

            HoldPPaperSize = PPaperSize
            SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles2"

            FileString = PARENTPATH & "\Reader_Settings.txt"
            FNum = FreeFile()
            If UBound(ReaderSettings) >= 4 Then
                FileOpen(FNum, FileString, OpenMode.Output)
                For Srow = 1 To UBound(ReaderSettings)
                    CURRENT_LINE = ReaderSettings(Srow)
                    If Srow = 4 Then
                        CURRENT_LINE = PrinterGroup & ","
                        If InStr("," & CURRENT_LINE, "," & SelectedPrinter & ",") Then
                            CURRENT_LINE = Mid(Replace("," & CURRENT_LINE, "," & SelectedPrinter & ",", ","), 2)
                            PrinterGroup = SelectedPrinter & "," & CURRENT_LINE
                            If Right$(PrinterGroup, 1) = "," Then PrinterGroup = Strings.Left(PrinterGroup, Len(PrinterGroup) - 1)
                        Else
                            ' A selected printer that is not in the group replaces the whole
                            ' group.
                            PrinterGroup = SelectedPrinter
                        End If
                        Print(FNum, PrinterGroup & vbCrLf)
                    Else
                        Print(FNum, CURRENT_LINE & vbCrLf)
                    End If
                Next
                FileClose(FNum)
            End If
            PrinterGroupHold = PrinterGroup
        Catch ex As Exception
            If Err.Number <> 0 Then SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles3"
            Call ADDTOLOG()
        End Try
        ' Rebuilds the shared PRINTERLIST from the final group, one name per element starting at
        ' index 1, so element 1 is the selected printer. PRINTERINDEX goes back to 0.
        ReDim PRINTERLIST(0)
        PRINTERINDEX = 0
        CURRENT_LINE = PrinterGroup
        Do Until CURRENT_LINE = ""
            StripToComma()
            ReDim Preserve PRINTERLIST(UBound(PRINTERLIST) + 1)
            PRINTERLIST(UBound(PRINTERLIST)) = BYTE0
        Loop
        If Err.Number <> 0 Then SUBMESSAGE = SUBMESSAGE & "SaveSourceFiles4"
        ' The saved values become the new baseline.
        For Pnum = 1 To ListSize
            SourceChoices(Pnum) = CurrentChoices(Pnum)
        Next
        PrinterGroupHold = PrinterGroup
        Try
            ' Only a Results caller is called back here; any error from that late-bound call is
            ' ignored.
            If CallingForm.Name = "WPFResults" Then CallingForm.ReturnFromPrinterSettings()
        Catch ex As Exception

        End Try
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub

    ''' <summary>
    ''' Shows slot sourceNum. It selects the slot's job in Combo3, adding the name if it is missing,
    ''' and sets the job orientation radios. For slots above 1 it also sets the setup orientation
    ''' radios and a title naming the results job. It then selects the font, adding it if it is
    ''' missing, and fills the size and lines boxes. Frame1 is shown only for slots 2 to 7, and the
    ''' printer-group menu only for slot 1.
    ''' </summary>
    Private Sub LoadCurrentChoices(ByVal sourceNum As Integer)

        Dim ItemLook As String, ItemFound As Boolean, Inum As Integer
        Dim SourceNumHold As Integer
        ' Slot numbers outside 1 to 8 are ignored, so a stale index leaves the display as it is.
        If sourceNum > 8 Or sourceNum < 1 Then Exit Sub
        SourceNumHold = sourceNum
        If ERRORTRAP Then On Error Resume Next

        ' Works on the edit slot, so a font added to Combo1 here is also written back into the
        ' slot.
        With CurrentChoices(SourceNumHold)
            ItemFound = False
            ItemLook = .JobName
            For Inum = 0 To Combo3.Items.Count - 1
                If Combo3.Items(Inum).ToString = ItemLook Then Combo3.SelectedIndex = Inum : ItemFound = True : Exit For
            Next
            If ItemFound = False Then Combo3.Items.Add(ItemLook) : Combo3.SelectedIndex = Combo3.Items.Count - 1
            FontOptions.Text = "Settings for " & ItemLook
            FontOptions1.Text = "Settings for " & ItemLook
            FontOrientation.Text = ""
            DefaultPortrait.IsChecked = True
            If .JobOrientation = "Landscape" Then DefaultLandscape.IsChecked = True
            ' Slot 1 has no separate setup orientation, so its setup radios and title are left as
            ' they are.
            If SourceNumHold > 1 Then
                RadioPortrait.IsChecked = True
                FontOrientation.Text = "(Portrait option)"
                If .SetupOrientation = "Landscape" Then RadioLandscape.IsChecked = True : FontOrientation.Text = "(Landscape option)"

                If SourceNumHold = 2 Or SourceNumHold = 5 Then
                    FontOptions.Text = "ALL RESULTS settings"
                    FontOptions1.Text = "ALL RESULTS settings"
                ElseIf SourceNumHold = 3 Or SourceNumHold = 6 Then
                    FontOptions.Text = "SECTION WINNERS settings"
                    FontOptions1.Text = "SECTION WINNERS settings"
                ElseIf SourceNumHold = 4 Or SourceNumHold = 7 Then
                    FontOptions.Text = "CATEGORY RESULTS settings"
                    FontOptions1.Text = "CATEGORY RESULTS settings"
                Else
                    FontOptions.Text = "Settings for " & ItemLook
                    FontOptions1.Text = "Settings for " & ItemLook

                End If
            End If

            ItemFound = False
            ItemLook = .FontFamily
            For Inum = 0 To Combo1.Items.Count - 1
                If Combo1.Items(Inum).ToString = ItemLook Then Combo1.SelectedIndex = Inum : ItemFound = True : Exit For
            Next
            ' A font that is not in the list is appended and selected, so a slot's saved font
            ' always shows, even after the short list has been reloaded.
            If ItemFound = False Then Combo1.Items.Add(ItemLook) : Combo1.SelectedIndex = Combo1.Items.Count - 1 : .FontFamily = ItemLook
            Text2.Text = .FontSize
            Text1.Text = .LinesPerPage

            ' Frame1 holds the setup orientation choice, which only the results slots 2 to 7 use.
            If sourceNum = 1 Then
                Frame1.Visibility = Windows.Visibility.Hidden
                MnuMultiplePrinters.Visibility = Windows.Visibility.Visible

            ElseIf sourceNum = 8 Then
                Frame1.Visibility = Windows.Visibility.Hidden
                MnuMultiplePrinters.Visibility = Windows.Visibility.Collapsed

            Else
                Frame1.Visibility = Windows.Visibility.Visible
                MnuMultiplePrinters.Visibility = Windows.Visibility.Collapsed
            End If

        End With

        CheckForChanges()

        SUBMESSAGE = "PrinterChoices.LoadCurrentChoices(" & sourceNum.ToString & ") "
        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub

    ''' <summary>
    ''' Compares every edit slot with its baseline field by field, then compares the printer, paper
    ''' size, margin and group with their saved values. Each difference adds a line to Differences,
    ''' and any difference shows Save, Cancel and Preview; otherwise they are hidden. It runs after
    ''' nearly every edit, so it must stay cheap and free of side effects on the settings.
    ''' </summary>
    Private Sub CheckForChanges()

        Dim Pnum As Integer, MarginHeader As String = ""
        Dim ShowChanges As Boolean
        If ERRORTRAP Then On Error Resume Next
        SUBMESSAGE = "PrinterChoices.CheckForChanges "
        Differences = ""
        ShowChanges = False
        ' Each slot gets a heading for its change lines. Slot 8 uses its own job name, for example
        ' "Reports settings. ".
        For Pnum = 1 To ListSize
            If Pnum = 1 Then MarginHeader = "READTAGS settings. "
            If Pnum = 2 Then MarginHeader = "ALL RESULTS Landscape settings. "
            If Pnum = 3 Then MarginHeader = "WINNERS Landscape settings. "
            If Pnum = 4 Then MarginHeader = "Categories Landscape settings. "
            If Pnum = 5 Then MarginHeader = "ALL RESULTS Portrait settings. "
            If Pnum = 6 Then MarginHeader = "WINNERS Portrait settings. "
            If Pnum = 7 Then MarginHeader = "Categories Portrait settings. "
            ' Slot 8 exists only when ListSize is 8, so this branch runs only when a caller is
            ' set.
            If Pnum = 8 Then MarginHeader = CurrentChoices(8).JobName & " settings. "

            If CurrentChoices(Pnum).JobName <> SourceChoices(Pnum).JobName Then
                ShowChanges = True
                Differences = Differences & MarginHeader & "Jobname changed from " & SourceChoices(Pnum).JobName & " to " & CurrentChoices(Pnum).JobName & vbCrLf
            End If
            If CurrentChoices(Pnum).JobOrientation <> SourceChoices(Pnum).JobOrientation Then
                ShowChanges = True
                ' Removes "Landscape settings. " from the heading, so that a job orientation
                ' change reads, for example, "ALL RESULTS JobOrientation changed", without naming
                ' a slot type.
                Dim TleftLC = Replace(MarginHeader, "Landscape settings. ", "")
                ' Job orientation is reported only for entries 1 to 4 and 8, because each portrait entry
                ' carries the same value as its landscape partner.
                If Pnum = 1 Or Pnum = 2 Or Pnum = 3 Or Pnum = 4 Or Pnum = 8 Then
                    Differences = Differences & TleftLC & "JobOrientation changed from " & SourceChoices(Pnum).JobOrientation & " to " & CurrentChoices(Pnum).JobOrientation & vbCrLf
                End If
            End If
            If CurrentChoices(Pnum).FontFamily <> SourceChoices(Pnum).FontFamily Then
                ShowChanges = True
                Differences = Differences & MarginHeader & "FontFamily changed from " & SourceChoices(Pnum).FontFamily & " to " & CurrentChoices(Pnum).FontFamily & vbCrLf
            End If

            If CurrentChoices(Pnum).FontSize <> SourceChoices(Pnum).FontSize Then
                ShowChanges = True
                Differences = Differences & MarginHeader & "FontSize changed from " & SourceChoices(Pnum).FontSize & " to " & CurrentChoices(Pnum).FontSize & vbCrLf
            End If
            If CurrentChoices(Pnum).LinesPerPage <> SourceChoices(Pnum).LinesPerPage Then
                ShowChanges = True
                Differences = Differences & MarginHeader & "LinesPerPage changed from " & SourceChoices(Pnum).LinesPerPage & " to " & CurrentChoices(Pnum).LinesPerPage & vbCrLf
            End If
        Next
        SUBMESSAGE += "1 "
        ' The printer is compared only once the shared printer has been set; before that, a
        ' printer choice counts as no change.
        If Not RogaineID.MyPrinter Is Nothing Then
            If RogaineID.MyPrinter <> SelectedPrinter Then ShowChanges = True : Differences = Differences & "Selected Printer changed from " & RogaineID.MyPrinter & " to " & SelectedPrinter & vbCrLf
        End If
        If (PPaperSize <> HoldPPaperSize) Then
            ShowChanges = True : Differences = Differences & "Printer paper size changed from " & HoldPPaperSize & " to " & PPaperSize & vbCrLf
        End If
        SUBMESSAGE += "2 "
        If (MarginText.Text <> MyMargin) Then
            ShowChanges = True : Differences = Differences & "Page MARGIN changed from " & MyMargin & " to " & MarginText.Text & vbCrLf
        End If

        If PrinterGroup <> PrinterGroupHold Then
            ShowChanges = True : Differences = Differences & "Printer group changed from " & PrinterGroupHold & " to " & PrinterGroup & vbCrLf
        End If

        ' For a ReadTags caller, a selected printer outside the group also counts as a change. For
        ' example, with group "A,B" and printer C, ",A,B," does not contain ",C,".
        If InStr("," & PrinterGroup & ",", "," & SelectedPrinter & ",") = 0 And CallingForm.name.ToString = "WPFReadTags" Then
            ShowChanges = True : Differences = Differences & "PrinterGroup changed from " & PrinterGroup & " to " & SelectedPrinter & vbCrLf
        End If

        ' The buttons and menu reflect the result of this pass, and a change clears
        ' SaveButtonCLicked so that closing asks about it again.
        If ShowChanges = True Then
            Command5.Visibility = Windows.Visibility.Visible
            Command6.Visibility = Windows.Visibility.Visible
            SaveButtonCLicked = False
            MnuPreview.Visibility = Windows.Visibility.Visible
        Else

            Command5.Visibility = Windows.Visibility.Hidden
            Command6.Visibility = Windows.Visibility.Hidden
            MnuPreview.Visibility = Windows.Visibility.Hidden
        End If

        If Err.Number <> 0 Then Call ADDTOLOG()

    End Sub
    Public Sub StartReader()

    End Sub

End Class
