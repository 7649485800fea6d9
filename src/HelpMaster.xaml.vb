' Presents a help index window whose list entries map to help topics, and drives one HelpDialog
' that shows the chosen topic page by page. A list click resets the page to 1 and calls
' SelectChapter, which turns the list position into an index into the parallel Chapters and
' ChapterSubroutines arrays, sets HelpCaption and dispatches by name to a topic routine. A topic
' routine, as Dummy shows, sets PageMax and builds HelpMessage for the current PageNum, then calls
' LoadHelpBox, which clamps the page, sets the Back and Next buttons and has the dialog load its
' lines. PageNum, PageMax, HelpCaption, HelpMessage and SUBMESSAGE are project-wide values rather
' than fields of this class.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class HelpMaster
    Inherits Window

    ''' <summary>
    ''' The single help dialog this window drives; it is reused across chapters and pages and
    ''' replaced only once it reports IsClosed.
    ''' </summary>
    Private HelpWindow As HelpDialog
    ''' <summary>
    ''' Receives focus when this window closes; it is late-bound, so any object with a Focus method
    ''' works here.
    ''' </summary>
    Public HelpCallingForm As Object
    ''' <summary>
    ''' Chapters and ChapterSubroutines are parallel: one index gives a topic's caption and the
    ''' routine name dispatched in SelectChapter, so both must hold entries before the list is
    ''' clicked.
    ''' </summary>
    Private Chapters() As String
    Private ChapterSubroutines() As String
    ''' <summary>
    ''' Set by ChooseButtons and read by LoadHelpBox to show or hide the dialog's Next and Back
    ''' buttons.
    ''' </summary>
    Private ShowNext As Boolean
    Private ShowBack As Boolean
    ''' <summary>
    ''' Shared by all instances; CloseForm clears it before closing the window.
    ''' </summary>
    Public Shared FormLoaded As Boolean

    Private Sub Form_UnloadHandler(sender As Object, e As EventArgs) Handles Me.Closed
        Form_Unload()
    End Sub

    ''' <summary>
    ''' Closes the help dialog only when this window opened it, matched by the string form of both
    ''' windows, and only if it is still open; focus returns to HelpCallingForm whenever a dialog
    ''' reference exists.
    ''' </summary>
    Private Sub Form_Unload()
        Dim CloseHelp As Boolean

        CloseHelp = False
        If Not (HelpWindow Is Nothing) Then
            If HelpWindow.CallingForm.ToString = Me.ToString Then
                CloseHelp = True
            End If
            If Not HelpWindow.IsClosed And CloseHelp Then
                HelpWindow.Close()
            End If
            HelpCallingForm.Focus()
        End If
    End Sub

    Sub CloseForm()

        ' Cleared before Close, so the flag is already false while the Closed handler runs.
        FormLoaded = False
        Me.Close()

    End Sub

    Private Sub List1_ClickHandler() Handles List1.PreviewMouseUp
        List1_Click()
    End Sub

    ''' <summary>
    ''' Keeps the selection within 0 to the last ChapterSubroutines slot, and restarts at page 1
    ''' because a newly chosen chapter opens on its first page.
    ''' </summary>
    Private Sub List1_Click()

        SUBMESSAGE = "List1_Click"
        ' With ERRORTRAP set, errors are skipped and logged once at the end through Err.Number;
        ' without it they propagate to the caller.
        If ERRORTRAP Then On Error Resume Next

        If List1.SelectedIndex < 0 Then
            List1.SelectedIndex = 0
        End If
        If List1.SelectedIndex > UBound(ChapterSubroutines) Then
            List1.SelectedIndex = UBound(ChapterSubroutines)
        End If
        PageNum = 1
        SelectChapter()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Rebuilds the current chapter for whatever PageNum now holds, without the reset to page 1
    ''' that List1_Click does.
    ''' </summary>
    Sub ReturnFromHelpDialog()

        SelectChapter()
    End Sub

    Private Sub LoadHelpBox()

        ' The caller's SUBMESSAGE is saved here and restored at the end, so the label this routine
        ' sets for logging does not leak out.
        Dim CallingForm As String = SUBMESSAGE

        If ERRORTRAP Then On Error Resume Next

        BASICFORM = False
        ChooseButtons()

        ' A closed WPF window cannot be shown again, so the stale reference is dropped and a new
        ' dialog is created below.
        If Not (HelpWindow Is Nothing) Then
            If HelpWindow.IsClosed Then
                HelpWindow = Nothing
            End If
        End If
        If HelpWindow Is Nothing Then
            HelpWindow = New HelpDialog
            HelpWindow.MyCancelButton.Content = "CLOSE"
            HelpWindow.CallingForm = Me
            HelpWindow.Show()
        End If

        If ShowBack Then
            HelpWindow.BackButton.Visibility = Visibility.Visible
        Else
            HelpWindow.BackButton.Visibility = Visibility.Hidden
        End If
        If ShowNext Then
            HelpWindow.NextButton.Visibility = Visibility.Visible
        Else
            HelpWindow.NextButton.Visibility = Visibility.Hidden
        End If

        ' Runs after ChooseButtons, so the dialog loads text for the already clamped page.
        HelpWindow.LoadLines()

    ' A plain label reached by falling through; it logs only if an error was skipped above.
    ErrorHandler:
        SUBMESSAGE = "HelpMaster.LoadHelpBox"
        If Err.Number <> 0 Then ADDtoLOG()
        SUBMESSAGE = CallingForm
    End Sub

    ''' <summary>
    ''' Clamps PageNum into 1 to PageMax and derives the buttons: with PageMax 2, page 1 gives Next
    ''' only and page 2 Back only, while PageNum 3 is pulled back to 2 with Next hidden and Back
    ''' shown.
    ''' </summary>
    Private Sub ChooseButtons()

        If ERRORTRAP Then On Error Resume Next

        'Setting 'ShowNext' & 'ShowBack' for next & previous pages of HelpMessage
        If PageNum < PageMax Then
            If PageMax > 1 Then
                ShowNext = True
            End If
        Else
            PageNum = PageMax
            ShowNext = False
        End If
        If PageNum > 1 Then
            ShowBack = True
        Else
            PageNum = 1
            ShowBack = False
        End If

    ErrorHandler:
        SUBMESSAGE = "HelpMaster.ChooseButtons"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub SelectChapter()

        If ERRORTRAP Then On Error Resume Next

        Dim Index As Integer

        'List1 is the listing of index entries
        'Index will point to the actual text to display
        Index = List1.SelectedIndex + 1
        ' Chapters slot 0 is skipped and the last slot is never reached; with UBound 10,
        ' SelectedIndex 9 gives Index 10, which becomes 9 and moves the list selection back to 8.
        If Index >= UBound(Chapters) Then
            Index = UBound(Chapters) - 1
            List1.SelectedIndex = List1.SelectedIndex - 1
        End If

        ' Set before dispatch because the topic routines put the caption into each page heading,
        ' as Dummy does.
        HelpCaption = Chapters(Index)

        ' A name with no matching Case shows nothing and raises no error.
        Select Case ChapterSubroutines(Index)
            Case ("TeamTagIntro")
                TeamTagIntro()
            Case ("TeamTagAuto")
                TeamTagAuto()
            Case ("TeamTagTags")
                TeamTagTags()
            Case ("TeamTagManual")
                TeamTagManual()
            Case ("TeamTagEdit")
                TeamTagEdit()
            Case ("NormalScoring")
                NormalScoring()
            Case ("TeamChanges")
                TeamChanges()
            Case ("EventChanges")
                EventChanges()
            Case ("PunchChanges")
                PunchChanges()
            Case ("ReScoring")
                ReScoring()
            Case ("TagScanning")
                TagScanning()
            Case ("PunchFail")
                PunchFail()
            Case ("TagFail")
                TagFail()
            Case ("InsertPunch")
                InsertPunch()
            Case ("SCOREdisplay")
                SCOREdisplay()
            Case ("SCOREdisplay1")
                SCOREdisplay1()
            Case ("SCOREdisplay2")
                SCOREdisplay2()
            Case ("TeamNoShow")
                TeamNoShow()
            Case ("TeamWithDrawn")
                TeamWithDrawn()
            Case ("FinishTime")
                FinishTime()
            Case ("ManualScore")
                ManualScore()
            Case ("BriefChange")
                BriefChange()
            Case ("EraseTags")
                EraseTags()
            Case ("TeamPrintouts")
                TeamPrintouts()
            Case ("Results")
                Results()
            Case ("Searching")
                Searching()
            Case ("PrinterTasks")
                PrinterTasks()
            Case ("PrinterInstructions")
                PrinterInstructions()
            Case ("PrinterOptions")
                PrinterOptions()
            Case ("PrinterDefaults")
                PrinterDefaults()
            Case ("BriefPunches")
                BriefPunches()
            Case ("RollingResults")
                RollingResults()
            Case ("Debug 4.11 to 4.14")
                Debug4_11To4_14()
            Case ("Debug 4.0 to 4.2")
                Debug4_0To4_2()
            Case ("Debug 4.2 to 4.7")
                Debug2_4_2To2_4_7()
            Case ("Debug 3.0 to 3.1")
                Debug3_0To3_1()
            Case ("Debug 3.1 to 3.2")
                Debug3_1To3_2()
            Case ("BackGround")
                BackGroundScore()
            Case ("Networking1")
                Networking1()
            Case ("Networking1a")
                Networking1a()
            Case ("Networking2")
                Networking2()
            Case ("Networking3")
                Networking3()
            Case ("Networking4")
                Networking4()
            Case ("PunchGeneral")
                PunchGeneral()
            Case ("PunchBrief")
                PunchBrief()
            Case ("PunchFindTeams")
                PunchFindTeams()
            Case ("PunchFindAll")
                PunchFindAll()
            Case ("PunchActual")
                PunchActual()
            Case ("RefTime")
                RefTime()
            Case ("Courses")
                Courses()
            Case ("Categories")
                Categories()
            Case ("PunchValue")
                PunchValue()
            Case ("PunchNums1")
                PunchNums1()
            Case ("PunchNums2")
                PunchNums2()
            Case ("PunchNums3")
                PunchNums3()
            Case ("PunchNums4")
                PunchNums4()
            Case ("NewTags")
                NewTags()
            Case ("NewPunches")
                NewPunches()
            Case ("Chains")
                ChainCourses()
            Case ("Totals")
                TotalCourses()
            Case ("Duration")
                DurationCourses()
            Case ("Rev4_9_13")
                Rev4_9_13()
            Case ("Rev5_0_0")
                Rev5_0_0()
            Case ("PunchDataOnly")
                PunchDataOnly()
            Case ("PunchSortOnly")
                PunchSortOnly()
            Case ("PunchRefOnly")
                PunchRefOnly()
            Case ("PunchAdd")
                PunchAdd()
            Case ("PunchCalibration")
                PunchCalibration()
            Case ("Tolerances")
                Tolerances()
            Case ("Flashes")
                Flashes()
            Case ("Timestamps")
                Timestamps()
            Case ("Restrictions")
                Restrictions()
            Case ("TagSortOnly")
                TagSortOnly()
            Case ("TagOptions")
                TagOptions()
            Case ("TagCourseNums")
                TagCourseNums()
            Case ("TagRestrict")
                TagRestrict()
        End Select

    ErrorHandler:
        ' The chapter index is added to the log text to identify which topic failed.
        SUBMESSAGE = "Helpdialog SelectChapter " & Index.ToString
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Pattern for a two-page topic: PageMax is set first so ChooseButtons can clamp against it,
    ''' then one HelpMessage is built per page; any other PageNum leaves without loading the box.
    ''' </summary>
    Private Sub Dummy()

        If ERRORTRAP Then On Error Resume Next

        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage _
                              & " " & HelpCaption & " Page " & PageNum & "  " & vbNewLine _
                              & "  " & vbNewLine _
                              & "  " & vbNewLine _
                              & "  " & vbNewLine
            Case 2
                HelpMessage = HelpMessage _
                              & " " & HelpCaption & " Page " & PageNum & "  " & vbNewLine _
                              & "  " & vbNewLine _
                              & "  " & vbNewLine _
                              & "  " & vbNewLine
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

    ErrorHandler:
        SUBMESSAGE = "HelpMaster.Dummy"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
