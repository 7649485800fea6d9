' Handles the course list, the list of course control entries and the help menus of the event
' setup window. Selecting a course loads its stored record into CURRENT_LINE and the display.
' Adding or removing entries updates List2 and its 1-based List2Shadow array together, and each
' edit calls HasCourseChanged. Option6 lets a course take in courses from other event folders:
' their paths are held in TotalPath and HoldTotal and are shown in List2 in a shortened form. When
' ERRORTRAP is set, most routines use On Error Resume Next and end by setting SUBMESSAGE and
' calling ADDtoLOG if Err.Number is non-zero, so a failing step does not stop the steps after it.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class EventSetup
    Inherits System.Windows.Window

    Private Sub ClickSPREADSHEET_MouseMove(Button As Integer, Shift As Integer, X As Double, Y As Double)
        ' Help text is written only while the shared text window is showing (TEXTVISIBLE), and
        ' that window is opened by MnuHelp_Click.
        If ERRORTRAP Then On Error Resume Next
        If TEXTVISIBLE Then
            HELPTEXT = vbCrLf & "You should use the spreadsheet EventEntries.xls to create the Tagnums.txt file, not this button." &
                vbCrLf & "The information below is given for historical reasons only, although the procedures still work." & vbCrLf & vbCrLf &
                "If you use a different spreadsheet to list competitor's names, and other information, you can link the spreadsheet information into this program by clicking this box." & vbCrLf &
                "This can be done at any time before you issue Tags to people." & vbCrLf & vbCrLf &
                "Your spreadsheet should have one column for a team NUMBER, and another column for NAMES." & vbCrLf &
                "All the names for one team can either be in the NAMES column, one below the other, or can be all in the same row but in columns adjacent to the first NAMES column. " & vbCrLf & vbCrLf &
                "You can have other columns for each of CATEGORY (or CLASS) data, COURSE choice, a HANDICAP score, and a TEAM NAME."
            HELPTEXT = HELPTEXT & vbCrLf & vbCrLf & "Your spreadsheet MUST be saved as a TAB_DELIMITED TEXT file." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "After you choose a spreadsheet from the FILE... Menu, click on an item in the left box." & vbCrLf &
                "You can then choose which spreadsheet column stores that information. " & vbCrLf &
                "The column data from the first few rows of the spreadsheet will display to help you." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "You can use any columns you like in the spreadsheet, but it helps if each column has a heading in one of the first few rows. The six headings should be: " & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "Team number; Names: Class (or Category); Course; Handicap; Team Name. " & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "You must have a team number column. Names are desirable. Other columns are optional." & vbCrLf
            HELPTEXT = HELPTEXT & vbCrLf & "When selecting the column for each item, choose Column number 0 to ignore that item." & vbCrLf & vbCrLf
            TEXT_WINDOW.Text1.Text = HELPTEXT
        End If

        SUBMESSAGE = "EventSetup.ClickSPREADSHEET_MouseMove"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub CloseMyOpenForms()

        ' QuitButton is set before each Closeform call and read after it, so each of these windows
        ' is closed only if QuitButton is still True once its Closeform returns.
        RogaineID.QuitButton = True
        ' Windows are found by their Name. Each close is wrapped in its own Try, so a failure on
        ' one window does not stop the others from being checked.
        For Each f As Object In Application.Current.Windows

            If f.Name = "WPFCategories" Then
                Try
                    f.Closeform()
                    If RogaineID.QuitButton Then f.Close()
                Catch ex As Exception
                End Try
            End If

            If f.Name = "WPFPunchValues" Then
                Try
                    f.Closeform()
                    If RogaineID.QuitButton Then f.Close()
                Catch ex As Exception
                End Try
            End If

            If f.Name = "WPFConnect" Then
                Try
                    f.Closeform()
                    If RogaineID.QuitButton Then f.Close()
                Catch ex As Exception
                End Try
            End If

            ' The daylight window is left open when KeepDaylight is set.
            If f.Name = "WPFDaylight" And Not KeepDaylight Then
                Try
                    f.Close()
                Catch ex As Exception
                End Try
            End If
            If f.Name = "WPFDatePick" Then
                Try
                    f.Close()
                Catch ex As Exception
                End Try
            End If

        Next

        Information.Visibility = Windows.Visibility.Hidden
        If Err.Number Then Err.Clear()

    End Sub

    Private Sub List3_ClickHandler() Handles List3.PreviewMouseLeftButtonUp
        List3_Click()
    End Sub

    Private Sub List3_Click()

        HideDatePick()

        If ERRORTRAP Then On Error Resume Next
        If List3Flag = True Then List3Flag = False
        ' Command6 showing means the displayed course has been edited but not stored. Those edits
        ' must be kept, dropped or cancelled before a different course is loaded.
        If Command6.IsVisible Then
            ' has been changing before now, without storing it.

            Dim HoldText As String = List3.Items(LastListIndex).ToString

            MESSAGEACTIVE = True
            ' Gives the course length in whole minutes from the start label to the finish label.
            ' For example, 10:00 to 10:20 gives 20, which stores with the under-30-minutes
            ' warning, while a finish of 09:50 gives -10 and is refused.
            Dim AA As Long = DateDiff(DateInterval.Minute, Label16.Content, Label17.Content)
            Dim BB As String
            If AA <= 0 Then
                BB = "Finish time is before start time. This is not allowed."
                If AA = 0 Then BB = "Start and Finish times are the same. This is not allowed."
                Reply = MsgBox(BB, MsgBoxStyle.Critical, "ERROR - ")
                List3Flag = True
                ' Putting the selection back on the edited course and setting List3Flag leaves the
                ' unsaved edits on screen instead of loading the clicked course.
                List3.SelectedIndex = LastListIndex
                Exit Sub
            ElseIf AA < 30 Then
                BB = "Warning - " & HoldText & " duration is less than 30 minutes." & vbCrLf
            ElseIf AA > 1440 Then
                BB = "Warning - " & HoldText & " duration exceeds 24 hours." & vbCrLf
            Else
                BB = ""
            End If
            ' An unsaved "New" entry is always dropped without asking.
            If HoldText = "New" Then
                Reply = vbNo
            Else
                Reply = MsgBox(BB & HoldText & " has been changed. Do you want to keep the changes?", MsgBoxStyle.YesNoCancel, "COURSE CHANGED")
            End If
            If Reply = vbYes Then
                ReadDisplay2Store()
                Command6.Visibility = Windows.Visibility.Hidden
            ElseIf Reply = vbNo Then
                Command6.Visibility = Windows.Visibility.Hidden
            Else
                List3Flag = True
                List3.SelectedIndex = LastListIndex
                Exit Sub
            End If
        End If

        List3Flag = False
        ' Setting the selection back to LastListIndex can leave no selection (-1), and then
        ' nothing more is done.
        If List3.SelectedIndex = -1 Then Exit Sub
        LastListIndex = List3.SelectedIndex

        Text4.Background = New SolidColorBrush(Colors.White)

        ' CourseInfo is indexed from 1, so list position 0 is course 1.
        CourseIndex = List3.SelectedIndex + 1

        Command15.Visibility = Windows.Visibility.Visible

        ' The last item in List3 is the entry for adding a course rather than a stored one. For
        ' example, with three items, selecting index 2 gives CourseIndex 3, which equals
        ' Items.Count.
        If CourseIndex = List3.Items.Count Then
            ' add a new course

            Command15.Visibility = Windows.Visibility.Hidden
            Text4.Text = "New"
            Text4.IsEnabled = True
            Text4.Background = New SolidColorBrush(Colors.White)

            ReadDisplay2Current()
            ' Keeps the blank display line for the new course in HoldLine before the time labels
            ' are made editable.
            HoldLine = CURRENT_LINE

            Frame3Text.Content = ""
            Label16.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Label16.Foreground = New SolidColorBrush(Colors.Black)
            Label17.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Label17.Foreground = New SolidColorBrush(Colors.Black)

            Label16.IsHitTestVisible = True
            Label17.IsHitTestVisible = True

            Frame8.Visibility = Windows.Visibility.Hidden
            Frame3.Visibility = Windows.Visibility.Visible

            TimeButtonsStop()
            DisableFrame2()

            Exit Sub

        End If

        ' Loads the stored record for the chosen course as the working line for ShowCourseInfo.
        CURRENT_LINE = CourseInfo(CourseIndex)

        Label16.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
        Label17.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))

        TimeButtonsStop()

        ShowCourseInfo()

        CheckForStoreChanges()

        ' CURRENT_LINE is set again from the stored record just before HasCourseChanged, so that
        ' comparison works from the stored line whatever the two calls above left in it.
        CURRENT_LINE = CourseInfo(CourseIndex)
        HasCourseChanged()

        Frame2.Visibility = Windows.Visibility.Visible
        Frame2Color()

        DTPicker2text.Text = CourseFinishTime.ToString

        Information.Visibility = Windows.Visibility.Visible
        Information.Text = "Click on the Course Start time or Finish time buttons below to edit." & vbCrLf &
                "A CALENDAR window will open. You can change the times from any of the sets of buttons which show."

        SUBMESSAGE = "EventSetup.List3_Click"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub TimeButtonsStop()

        Command2.Visibility = Windows.Visibility.Hidden
        Command3.Visibility = Windows.Visibility.Hidden
        Command4.Visibility = Windows.Visibility.Hidden
        Command5.Visibility = Windows.Visibility.Hidden
        Frame3.ToolTip = Nothing
        Frame3Text.ToolTip = Nothing
        label209.ToolTip = Nothing
        Frame3.IsHitTestVisible = False
        Frame3Text.IsHitTestVisible = False
        label209.IsHitTestVisible = False
    End Sub
    Private Sub TimeButtonsGo()
        Command2.Visibility = Windows.Visibility.Visible
        Command3.Visibility = Windows.Visibility.Visible
        Command4.Visibility = Windows.Visibility.Visible
        Command5.Visibility = Windows.Visibility.Visible

        Information.Visibility = Windows.Visibility.Hidden

        Frame3.ToolTip = "CLick to change the displayed time"
        Frame3Text.ToolTip = "CLick to change the displayed time"
        Frame3.IsHitTestVisible = True
        Frame3Text.IsHitTestVisible = True
        label209.IsHitTestVisible = True

    End Sub

    Private Sub List3_DblClickHandler(sender As Object, e As EventArgs) Handles List3.PreviewMouseDoubleClick
        List3_DblClick()
    End Sub

    Private Sub List3_DblClick()

        ' Double-clicking the "New" course puts the cursor in the course name box with the whole
        ' name selected, ready to be typed over.
        If Text4.Text = "New" Then
            Text4.Focus()
            Text4.SelectionLength = Len(Text4.Text)
        End If
    End Sub

    Private Sub List1_DblClickHandler(sender As Object, e As EventArgs) Handles List1.PreviewMouseDoubleClick
        List1_DblClick()
    End Sub
    Private Sub List1_DblClick()

        If ERRORTRAP Then On Error Resume Next

        ' The loop acts only on the selected index. With no selection (-1), no entry is added.
        For i = 0 To List1.Items.Count - 1
            If List1.SelectedIndex = i Then
                ' Sets both BYTE0 (read by AddToList2) and MouseDownText (the text carried by a
                ' drag) to the selected entry.
                BYTE0 = List1.SelectedItem.ToString
                MouseDownText = BYTE0
                AddToList2()
                HasCourseChanged()
                Exit For
            End If
        Next i

        SUBMESSAGE = "EventSetup.List1_DblClick"
        If Err.Number Then ADDtoLOG()

    End Sub
    Private Sub List1_Entered() Handles List1.SelectionChanged
        ' Takes the entry text once, when a selection starts a drag. Later selection changes do
        ' not replace it until the mouse-up handler clears MouseDownText.
        If MouseDownText = "" Then
            Try
                ' With no selected item, SelectedItem is Nothing and ToString throws, so the catch
                ' leaves the drag text empty.
                MouseDownText = List1.SelectedItem.ToString
            Catch ex As Exception
                MouseDownText = ""
            End Try
        End If
    End Sub


    Private Sub List1_MouseUpHandler(sender As Object, e As Windows.Input.MouseEventArgs) Handles List1.MouseLeftButtonUp
        ' The release point is measured against List2, not List1, so the drop test below checks
        ' whether the mouse was let go over List2.
        LocX = e.GetPosition(List2).X
        LocY = e.GetPosition(List2).Y
        List1_MouseUp(LocX, LocY)
        ' Cleared after every release, so the next press starts a new drag text.
        MouseDownText = ""
    End Sub
    Private Sub List1_MouseUp(X As Double, Y As Double)

        If ERRORTRAP Then On Error Resume Next

        If MouseDownText = "" Then Exit Sub

        BYTE0 = MouseDownText

        ' The entry is added only when the point falls strictly inside List2's width and height.
        ' For example, with List2 200 by 150, a release at (50, 40) adds the entry, while (-5, 40)
        ' does not.
        If Y > 0 And Y < List2.Height Then
            If X > 0 And X < List2.Width Then
                AddToList2()
                ' Clearing the List1 selection lets the same entry be selected and dragged again.
                List1.SelectedIndex = -1
            End If
        End If
        HasCourseChanged()

        SUBMESSAGE = "EventSetup.List1_MouseUp"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub List2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles List2.PreviewMouseDoubleClick
        List2_DblClick()
    End Sub

    Private Sub List2_DblClick()
        If ERRORTRAP Then On Error Resume Next
        List1.SelectedIndex = -1
        Dim HoldTex As String = ""
        For i = 0 To List2.Items.Count - 1
            If List2.SelectedIndex = i Then
                HoldTex = List2.SelectedItem.ToString
                List2.Items.RemoveAt(i)
                ' List2Shadow holds the full entries for List2 from index 1, so List2 item i
                ' matches shadow slot i + 1. The slot is blanked and then compacted out.
                List2Shadow(i + 1) = ""
                CleanList2Shadow()
                CheckChainStartFinish()
                ' TotalPath is a tab-separated list of folder paths added from other events. The
                ' loop looks for the path whose display text matches the removed item.
                If Not TotalPath = "" Then
                    BYTE0 = TotalPath
                    BYTE1 = ""
                    Do
                        Dim K As Integer = InStr(BYTE0, vbTab, CompareMethod.Text)
                        ' No tab is left, so what remains is kept in HoldTotal as the only path
                        ' and the search ends.
                        If K = 0 Then
                            HoldTotal = BYTE0
                            TotalPath = ""
                            Exit For
                        End If
                        BYTE1 = Strings.Left(BYTE0, K - 1)
                        BYTE0 = Right(BYTE0, Len(BYTE0) - K)
                        ' Rebuilds the List2 display text used in Option6_Click. For example,
                        ' C:\Events\Spring\Course1 gives last backslash 17, the one before it 10,
                        ' TX = "Spring\Course1", first backslash 3, and so "C:\ - -
                        ' \Spring\Course1".
                        K = InStrRev(BYTE1, "\", -1, CompareMethod.Text)
                        K = InStrRev(BYTE1, "\", K - 1, CompareMethod.Text)
                        Dim TX As String = Right(BYTE1, Len(BYTE1) - K)
                        K = InStr(BYTE1, "\", CompareMethod.Text)
                        BYTE2 = Strings.Left(BYTE1, K) & " - - \" & TX
                        If HoldTex = BYTE2 Then
                            HoldTotal = BYTE1
                            TotalPath = ""
                            ' When the remaining text holds no backslash, no other path is left,
                            ' so the course goes back to Option5.
                            If InStr(BYTE0, "\", CompareMethod.Text) = 0 Then Option5.IsChecked = True
                            ReadDisplay2Current()
                            ShowCourseInfo()
                            Exit For
                        End If
                    Loop

                Else
                    Exit For
                End If
            End If
        Next
        ReadDisplay2Current()
        HasCourseChanged()

        SUBMESSAGE = "EventSetup.List2_DblClick"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub CleanList2Shadow()
        If ERRORTRAP Then On Error Resume Next
        CURRENT_LINE = ""
        ' The remaining entries are joined with tabs, the array is cut back to element 0, and
        ' the text is split again with blank pieces skipped. This removes the cleared slot and
        ' keeps entries starting at index 1.
        For i = 1 To UBound(List2Shadow)
            CURRENT_LINE = CURRENT_LINE & List2Shadow(i) & vbTab
        Next
        ' Cutting back to element 0 leaves slot 0 unused, so rebuilt entries start at index 1,
        ' matching List2 index plus one.
        ReDim List2Shadow(0)
        Do
            If CURRENT_LINE = "" Then Exit Do
            StripToTab()
            ' An empty piece, such as the blanked slot, is skipped without growing the array.
            If BYTE0 = "" Then Continue Do
            ReDim Preserve List2Shadow(UBound(List2Shadow) + 1)
            List2Shadow(UBound(List2Shadow)) = BYTE0
        Loop
        SUBMESSAGE = "EventSetup.CleanList2Shadow"
        If Err.Number Then ADDtoLOG()

    End Sub


    Private Sub MnuHelp_ClickHandler() Handles MnuGeneral.Click
        MnuHelp_Click()
    End Sub
    Private Sub MnuHelp_Click()

        If ERRORTRAP Then On Error Resume Next

        If Not TEXTVISIBLE Then
            ' Any earlier text window is closed before a new one is made, so only one TEXT_WINDOW
            ' is showing. The window opened here keeps this form as its LastWindow.
            For Each f As Windows.Window In Application.Current.Windows
                If f.Name = "WPFTextWindow" Then f.Close()
            Next
            TEXT_WINDOW = New TextWindow With {.LastWindow = Me}
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
        End If
        HELPTEXT = vbCr & vbLf & "Drag the mouse over an item to get help for that item." & vbCrLf & vbCrLf &
                "Normally, you set the Event Reference Time first," & vbCrLf & vbCrLf &
                "then set your Course names and start/finish times," & vbCrLf & vbCrLf &
                "then age/gender categories (even if there are none)," & vbCrLf & vbCrLf &
                "and finally you will want to set special functions for some Punches." & vbCrLf &
                "Use the PUNCH values button to create BRIEF and FINISH Punches." & vbCrLf &
                "You can set other functions for Punches here," & vbCrLf &
                "and also add new Punches to your system or change the score value of Punches." & vbCrLf & vbCrLf
        TEXT_WINDOW.Text1.Text = HELPTEXT

        SUBMESSAGE = "EventSetup.mnuHelp_Click"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub MnuSpecific_Click() Handles MnuSpecific.Click
        ' Only one specific-help window is kept open. A new one is created with this form's name
        ' so it can show help for this window.
        For Each f As Windows.Window In Application.Current.Windows
            If f.Name = "WPFHelpMaster" Then f.Close()
        Next
        Dim T As New HelpMaster With {.HelpCallingName = "EventSetup", .HelpCallingForm = Me}
        T.Show()
    End Sub

    Private Sub Option3_ClickHandler() Handles Option3.Click
        Option3_Click()
    End Sub
    Private Sub Option3_Click()
        HasCourseChanged()
    End Sub
    Private Sub Option4_ClickHandler() Handles Option4.Click
        Option4_Click()
    End Sub
    Private Sub Option4_Click()
        HasCourseChanged()
    End Sub
    Private Sub Option5_ClickHandler() Handles Option5.Click
        Option5_Click()
    End Sub
    ''' <summary>
    ''' Option5Left is set whenever Option5 becomes checked, including when code checks it, and
    ''' Option6_Click clears it again.
    ''' </summary>
    Private Sub Option5_Changed() Handles Option5.Checked
        Option5Left = True
    End Sub
    Private Sub Option5_Click()
        ' The skip flag is used once and then reset, so a click made while it is set is ignored
        ' once.
        If SkipOption5 Then SkipOption5 = False : Exit Sub
        Option6.IsChecked = False
        Option5.IsChecked = True
        HasCourseChanged()
    End Sub
    Private Sub Option6_ClickHandler() Handles Option6.Click
        Option6_Click()
    End Sub
    Private Sub Option6_Click()

        If ERRORTRAP Then On Error Resume Next
        ' The folder browsing runs only when the frame caption shows this exact text. Otherwise
        ' the click just rechecks for changes.
        If Frame12_1.Content = "Tags from earlier courses -" Then

            ' Setting Option5 here in code raises no Click, so SkipOption5 is cleared again
            ' straight away and the next real click on Option5 is handled.
            SkipOption5 = True
            Option5.IsChecked = True
            Option6.IsChecked = False
            SkipOption5 = False
            Dim K, L As Integer
            Dim GoodTotal As Boolean = False
            Dim TSName As String
            ' must be first time caption changes as option4 or 5 is selected.
            Option5Left = False
            Dim ff1 As New System.Windows.Forms.FolderBrowserDialog
            ff1.Description = "DOUBLE_CLICK RogaineSCORE in your working folder."
            ff1.ShowNewFolderButton = False
            ff1.SelectedPath = PARENTPATH

            ' Browsing starts from the last chosen total folder if there is one, otherwise from
            ' the current event folder.
            If Not HoldTotal = "" Then
                ff1.SelectedPath = HoldTotal
                ff1.Description = "Find the Event and Course folder to add to this Total course. Currently selected folder is " &
                    vbCrLf & HoldTotal
            Else
                ff1.SelectedPath = PARENTPATH
                ff1.Description = "Find the Event and Course folder to add to this Total course. The Course must be in a different Event from this one."
            End If

            BYTE2 = TotalPath
            ' The dialog result is compared by name, and "OK" means a folder was chosen.
            BYTE8 = ff1.ShowDialog.ToString
            If BYTE8 = "OK" Then
                TotalPath = ff1.SelectedPath
                GoodTotal = False

                If Not HoldTotal = "" Then
                    If Not HoldTotal = TotalPath Then
                        ' check to see if the selected file is more advanced in the chain, in which case change the tree.

                        CURRENT_LINE = CourseInfo(CourseIndex)
                        ' Builds a key from the first two tab fields of the current course record.
                        ' GoodTotal becomes True if any stored course record contains the chosen
                        ' path and starts with that key, and the path is then not added to List2
                        ' again.
                        StripToTab()
                        BYTE2 = BYTE0
                        StripToTab()
                        BYTE2 = BYTE2 & vbTab & BYTE0 & vbTab
                        For L = 1 To UBound(CourseInfo)
                            BYTE3 = CourseInfo(L)
                            If InStr(BYTE3, TotalPath, CompareMethod.Text) Then
                                If Strings.Left(BYTE3, Len(BYTE2)) = BYTE2 Then GoodTotal = True
                            End If
                        Next L

                    End If
                End If
                HoldTotal = TotalPath

                ' Choosing the current event's own folder (compared without regard to case) is not
                ' taken as a total source. Both paths are cleared and the course goes back to
                ' Option5.
                If UCase(TotalPath) = UCase(PARENTPATH) Then
                    TotalPath = ""
                    HoldTotal = TotalPath
                    Option5.IsChecked = True
                ElseIf Not GoodTotal Then
                    K = InStrRev(TotalPath, "\", -1, CompareMethod.Text)
                    K = InStrRev(TotalPath, "\", K - 1, CompareMethod.Text)
                    TSName = Right(TotalPath, Len(TotalPath) - K)
                    K = InStr(TotalPath, "\", CompareMethod.Text)
                    BYTE2 = Strings.Left(TotalPath, K) & " - - \" & TSName
                    ' The display text and the full path are added together, keeping List2 item i
                    ' paired with List2Shadow slot i + 1.
                    List2.Items.Add(BYTE2)
                    ReDim Preserve List2Shadow(UBound(List2Shadow) + 1)
                    List2Shadow(UBound(List2Shadow)) = TotalPath
                    HasCourseChanged()

                End If
                ShowCourseInfo()
            Else
                ' chose NOT to open a different event tree for total tags.
                ' reselect option5 as selected course to create a course
                Option5.IsChecked = True
                Option6.IsChecked = False
                HasCourseChanged()
                ReadDisplay2Current()
                ShowCourseInfo()

            End If
        Else

            HasCourseChanged()

        End If

        SUBMESSAGE = "EventSetup.Option6_Click"
        If Err.Number Then ADDtoLOG()

    End Sub

    Private Sub Text1_KeyUpHandler(sender As Object, e As Windows.Input.KeyEventArgs) Handles Text1.KeyUp
        ' The key pressed is not used here, and any keystroke in the box only rechecks whether the
        ' course has changed.
        Shift = 0
        Text1_KeyUp(KeyCode, Shift)
    End Sub
    Private Sub Text1_KeyUp(KeyCode As Integer, Shift As Integer)
        HasCourseChanged()
    End Sub
    Private Sub Text2_KeyUpHandler(sender As Object, e As Windows.Input.KeyEventArgs) Handles Text2.KeyUp
        Shift = 0
        Text2_KeyUp(KeyCode, Shift)
    End Sub
    Private Sub Text2_KeyUp(KeyCode As Integer, Shift As Integer)
        HasCourseChanged()
    End Sub

    Private Sub Text4_KeyUpHandler(sender As Object, e As Windows.Input.KeyEventArgs) Handles Text4.KeyUp
        ' Key presses in the course name box are passed on only while FormJustLoaded is set.
        If FormJustLoaded Then
            Shift = 0
            Text4_KeyUp(KeyCode, Shift)
        End If
    End Sub

End Class
