' Dialog for choosing the Rolling Results scroll settings (lines, pause, line width, ALL or CAT
' results) and one or more Course folders, saved in Scrolling_Options.txt under PARENTPATH. On
' load it lists the Course subfolders, then LoadScollSetup fills the controls from the file, or
' LoadDefaults fills them when there is no file. LoadHoldLines writes the current controls into
' HoldLines in file format, while FileLines keeps the last loaded or saved copy, so Button2 can
' spot unsaved changes before it copies the values into shared globals. When ERRORTRAP is set,
' errors are skipped and logged at the end of each routine through SUBMESSAGE and ADDtoLOG.
Imports System.Windows

Public Class ScrollSetup
    ''' <summary>
    ''' Used only by LoadDefaults to hold the default values before they are shown in the text
    ''' boxes.
    ''' </summary>
    Dim ScrolledLines As Integer
    Dim TimeStep As Integer
    Dim LineChars As Integer
    ''' <summary>
    ''' Set just before a handler replaces a text box's text, so the TextChanged event that this
    ''' raises exits at once instead of running the check again.
    ''' </summary>
    Dim TextChanging As Boolean
    Dim FirstLoad As Boolean

    Dim LocalText As String
    ''' <summary>
    ''' File lines as last loaded or saved; element 0 stays unused and the data starts at 1.
    ''' </summary>
    Dim FileLines() As String
    ''' <summary>
    ''' The current control values in the same line format as FileLines, rebuilt by LoadHoldLines.
    ''' </summary>
    Dim HoldLines() As String
    ''' <summary>
    ''' Client height per unit of width, so that resizing keeps the window's proportions.
    ''' </summary>
    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim FirstHeight As Double
    Dim FirstWidth As Double
    Dim FormJustLoaded As Boolean
    ''' <summary>
    ''' Runs only after Form_Load has finished. Example: a loaded height of 400 and width of 600
    ''' give a ratio of (400-31)/600 = 0.615, so a width of 900 sets the height to 0.615*900+31 =
    ''' 584.5.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded = True Then
            Dim NewHeight As Double = (MyRatio * Me.Width) + TitleHeight
            Me.Height = NewHeight
        End If
    End Sub
    Private Sub Form_Load() Handles Me.Loaded
        ' The title height is taken off before the ratio is found and added back in
        ' Me_Sizechanged, so only the client area is scaled.
        TitleHeight = 31   ' measure diff in title size between WPF and WINFORMS
        Dim HeightCorrection As Double = 3
        FirstHeight = Me.Height + HeightCorrection
        FirstWidth = Me.Width
        Me.Height = Me.Height + HeightCorrection ' correction for the IsWindow situation
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        If ERRORTRAP Then On Error Resume Next

        SUBMESSAGE = ""

        ' Dir with the Directory attribute also returns files, so GetAttr below keeps only real
        ' folders. Only folders whose name contains "Course" (any case) go into List1.
        Dim DirString As String = FileSystem.Dir(PARENTPATH & "\", FileAttribute.Directory)
        Do Until DirString = ""
            If (DirString <> ".") And (DirString <> "..") Then
                If (FileSystem.GetAttr(PARENTPATH & "\" & DirString) And FileAttribute.Directory) = FileAttribute.Directory Then
                    If InStr(1, DirString, "Course", CompareMethod.Text) Then
                        ' The search starts at character 12, so "SavedFiles" earlier in the name
                        ' does not block the folder.
                        If InStr(12, DirString, "SavedFiles", CompareMethod.Text) = 0 Then ' prevents SavedFiles from interfering
                            List1.Items.Add(DirString)
                        End If
                    End If
                End If
            End If
            DirString = FileSystem.Dir()
        Loop
        TextChanging = False
        FirstLoad = True
        ' The arrays are reset before loading, so the comparison in Button2 has valid bounds even
        ' when no file exists.
        ReDim FileLines(0)
        ReDim HoldLines(0)
        LoadScollSetup()
        List1.ToolTip = "Click on a Course to select it, or de-select it." & vbCrLf _
                      & "You can select more than one Course," & vbCrLf _
                      & "but it takes longer to complete a Scroll."
        Button4.ToolTip = "Saves the displayed values and selected Courses." & vbCrLf _
                        & "These will be loaded next time you open this window."
        Button2.ToolTip = "Starts the Rolling Results display," & vbCrLf _
                        & "and closes this window."

        SUBMESSAGE = "ScrollSetup.ScrollSetup_Load"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
        ' Set before the width is multiplied by SCREENMAG, so that width change also resizes the
        ' height through Me_Sizechanged.
        FormJustLoaded = True
        Me.Width = Me.Width * SCREENMAG
    End Sub

    Private Sub ScrollSetup_Activated() Handles Me.Activated
        If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False
        End If
    End Sub
    Private Sub MnuHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuHELP.Click
        ' Any open help window is closed first, so only one help window is open at a time.
        For Each w As Window In Application.Current.Windows
            If w.Name = "WPFHelpMaster" Then w.Close()
        Next
        Dim dr As New HelpMaster With {
                .HelpCallingName = "ScrollSetup",
                .HelpCallingForm = Me
            }
        dr.Show()
    End Sub
    ''' <summary>
    ''' All three handlers share the TextChanging flag, which is cleared when the echo event from
    ''' the text correction arrives.
    ''' </summary>
    Private Sub Text1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text1.TextChanged
        If TextChanging Then
            TextChanging = False
            Exit Sub
        End If
        Text1_TextChanged()
    End Sub
    Private Sub Text2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text2.TextChanged
        If TextChanging Then
            TextChanging = False
            Exit Sub
        End If
        Text2_TextChanged()
    End Sub
    Private Sub Text3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text3.TextChanged
        If TextChanging Then
            TextChanging = False
            Exit Sub
        End If
        Text3_TextChanged()
    End Sub

    Private Sub Text1_TextChanged()

        ' When textchanged event fires, text that is not a number is ignored.

        LocalText = Val(Text1.Text).ToString
        If LocalText <> Text1.Text Then
            TextChanging = True
            Text1.Text = LocalText
        End If

    End Sub
    Private Sub Text2_TextChanged()

        ' When textchanged event fires, text that is not a number is ignored.

        LocalText = Val(Text2.Text).ToString
        If LocalText <> Text2.Text Then
            TextChanging = True
            Text2.Text = LocalText
        End If

    End Sub
    Private Sub Text3_TextChanged()

        ' When textchanged event fires, text that is not a number is ignored.

        LocalText = Val(Text3.Text).ToString
        If LocalText <> Text3.Text Then
            TextChanging = True
            Text3.Text = LocalText
        End If

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        ' CANCEL button
        If Button2.Content.ToString <> "ACCEPT" Then
            READ_TAGS.RollingResults()
        End If
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' START SCROLLING button
        If ERRORTRAP Then On Error Resume Next
        Me.Cursor = Input.Cursors.Wait
        LoadHoldLines()
        Dim index As Integer
        Dim tell As Boolean = False


        ' A different line count, or any differing line, counts as a change. FileLines holds what
        ' was last loaded or saved.
        If UBound(FileLines) <> UBound(HoldLines) Then
            tell = True
        Else
            For index = 0 To UBound(HoldLines)
                If HoldLines(index) <> FileLines(index) Then tell = True
            Next
        End If

        If tell = True Then
            MESSAGEACTIVE = True
            reply = MsgBox("Settings have changed. Do you want to save the new settinggs before starting?", vbYesNoCancel, "SCROLL SETTINGS")
            Select Case reply
                Case vbYes
                    SaveScrollSetup() ' save new settings
                Case vbNo
                Case vbCancel
                    Me.Cursor = Input.Cursors.Arrow
                    Exit Sub
            End Select

        End If
        ' The shared scroll globals are set only after a Yes or No answer; Cancel leaves before
        ' this point.
        ScrollLines = CInt(Val(Text1.Text))
        ScrollPause = CInt(Val(Text2.Text))
        LineLength = CInt(Val(Text3.Text))
        ScrollChoice = 0
        If CATbutton.IsChecked = True Then ScrollChoice = 1
        ' Element 0 stays empty and the selected courses are stored from index 1.
        ReDim CoursesToSearch(0)
        For index = 0 To List1.SelectedItems.Count - 1
            BYTE1 = List1.SelectedItems(index).ToString
            ReDim Preserve CoursesToSearch(UBound(CoursesToSearch) + 1)
            CoursesToSearch(UBound(CoursesToSearch)) = BYTE1
        Next

        ' Like Button1, the display is started only when the window was not opened in ACCEPT mode.
        If Button2.Content.ToString <> "ACCEPT" Then
            READ_TAGS.ReturnFromScrollSetup()
        End If
        Me.Close()
        SUBMESSAGE = "ScrollSetup.Button2_Click"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' LOAD DEFAULTS
        LoadDefaults()

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        SaveScrollSetup()

    End Sub

    Private Sub LoadScollSetup()
        If ERRORTRAP Then On Error Resume Next
        BYTE0 = PARENTPATH & "\Scrolling_Options.txt"
        If My.Computer.FileSystem.FileExists(BYTE0) = True Then
            ReDim FileLines(0)
            ReDim HoldLines(0)
            Dim FileNum As Integer = FreeFile()
            FileOpen(FileNum, BYTE0, OpenMode.Input)
            Do Until EOF(FileNum)
                BYTE1 = LineInput(FileNum)
                ' Each line is also copied into HoldLines, so straight after loading both arrays
                ' match and no change is reported.
                ReDim Preserve FileLines(UBound(FileLines) + 1)
                FileLines(UBound(FileLines)) = BYTE1
                ReDim Preserve HoldLines(UBound(HoldLines) + 1)
                HoldLines(UBound(HoldLines)) = BYTE1
            Loop
            FileClose(FileNum)
            ' now load values from the file
            ReDim CoursesToSearch(0)
            Dim EqualPos As Integer
            For I = 1 To UBound(FileLines)
                BYTE1 = FileLines(I)
                BYTE2 = BYTE1
                EqualPos = InStr(BYTE1, "=")
                If EqualPos <> 0 Then
                    ' The code assumes one space after "=". Example: in "ScrolledLines = 10" the
                    ' length is 18 and "=" is at 15, so Right keeps 18-15-1 = 2 characters, "10".
                    BYTE2 = Microsoft.VisualBasic.Right(BYTE1, Len(BYTE1) - EqualPos - 1)
                End If
                If I = 1 Then
                    Text1.Text = BYTE2
                ElseIf I = 2 Then
                    Text2.Text = BYTE2
                ElseIf I = 3 Then
                    Text3.Text = BYTE2
                ElseIf I = 4 Then
                    If BYTE2 = "CAT" Then
                        CATbutton.IsChecked = True
                        ALLbutton.IsChecked = False
                    Else
                        CATbutton.IsChecked = False
                        ALLbutton.IsChecked = True
                    End If
                Else
                    ' A course name must match a List1 item exactly; names of folders that no
                    ' longer exist are silently dropped.
                    BYTE1 = FileLines(I)
                    For j = 0 To List1.Items.Count - 1
                        If List1.Items(j).ToString = BYTE1 Then
                            List1.SelectedItems.Add(List1.Items(j))
                            ReDim Preserve CoursesToSearch(UBound(CoursesToSearch) + 1)
                            CoursesToSearch(UBound(CoursesToSearch)) = BYTE1
                        End If
                    Next
                End If

            Next
        Else
            LoadDefaults()
        End If

        SUBMESSAGE = "ScrollSetup.LoadScollSetup"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub
    Private Sub SaveScrollSetup()
        ' copy to file
        If ERRORTRAP Then On Error Resume Next
        ' The current controls are copied into FileLines, so a later Button2 check compares
        ' against what was just saved.
        LoadHoldLines()  ' updates Hold lines
        ReDim FileLines(UBound(HoldLines))
        Dim I As Integer
        For I = 0 To UBound(HoldLines)
            FileLines(I) = HoldLines(I)
        Next
        I = FreeFile()
        FileOpen(I, PARENTPATH & "\Scrolling_Options.txt", OpenMode.Output)
        ' Element 0 is skipped, matching the 1-based layout that LoadScollSetup reads.
        For Z = 1 To UBound(HoldLines)
            Print(I, HoldLines(Z) & vbCrLf)
        Next
        FileClose(I)
        SUBMESSAGE = "ScrollSetup.SaveScrollSetup"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub
    Private Sub LoadHoldLines()
        If ERRORTRAP Then On Error Resume Next
        ReDim HoldLines(4)
        HoldLines(1) = "ScrolledLines = " & Text1.Text
        HoldLines(2) = "ScrollTime = " & Text2.Text
        HoldLines(3) = "LineWidth = " & Text3.Text
        HoldLines(4) = "Results = ALL"
        If CATbutton.IsChecked = True Then
            HoldLines(4) = "Results = CAT"
        End If
        For I = 0 To List1.SelectedItems.Count - 1
            BYTE0 = List1.SelectedItems(I).ToString
            ReDim Preserve HoldLines(UBound(HoldLines) + 1)
            HoldLines(UBound(HoldLines)) = BYTE0
        Next

        SUBMESSAGE = "ScrollSetup.LoadHoldLines"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub
    Private Sub LoadDefaults()
        If ERRORTRAP Then On Error Resume Next
        ScrolledLines = 10
        TimeStep = 6000
        LineChars = 80
        Text1.Text = ScrolledLines.ToString
        Text2.Text = TimeStep.ToString
        Text3.Text = LineChars.ToString
        Dim A As Integer = List1.Items.Count
        ' With at least two folders, the second is chosen, unless it is "Course 0", in which case
        ' the first is chosen instead. With one or no folders, nothing is selected.
        If List1.Items.Count > 1 Then
            BYTE0 = List1.Items(1).ToString
            If BYTE0 = "Course 0" Then
                List1.SelectedItems.Add(List1.Items(0))
            Else
                List1.SelectedItems.Add(List1.Items(1))
            End If
        End If
        ALLbutton.IsChecked = True
        CATbutton.IsChecked = False
        SUBMESSAGE = "ScrollSetup.LoadDefaults"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    Private Sub ScrollSetup_FormClosed() Handles Me.Closed
        ' Puts back the arrow cursor that Button2 set to Wait, because Button2 closes the window
        ' while still waiting.
        Me.Cursor = Input.Cursors.Arrow
    End Sub

End Class
