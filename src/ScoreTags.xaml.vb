Imports System.IO
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class ReadTags
    Inherits System.Windows.Window

#Region "DEBUG"
    Private Sub MnuDEBUGhelp_Click()
        'Help with DEBUG RawTags
        If ERRORTRAP Then On Error Resume Next
        Dim TESTMESSAGE0 As String = "    ******    FAULT RE-CREATION DIAGNOSIC SYSTEM    ******" & vbCrLf & "This debug feature is for advanced users only. It allows event scoring to be repeated, in the sequence that Tags were originally scored." & vbCrLf & vbCrLf & "This is intended to repeat errors which may have occurred during original scoring, but do not occur when re-scoring (or re-scoring ALL, which often cleans up errors.)" & vbCrLf & vbCrLf & "You need to copy your entire RawTags folder to some other location, preferrably outside the Event folder. Keep the RawTags files in a RawTags folder." & vbCrLf & "These will serve as a source, one by one, to repeat the scoring." & vbCrLf & vbCrLf & "Next, you must delete all the scoring folders in your event." & vbCrLf & "This includes ""ScoredTags"" as well as all ""Course.."" Folders." & vbCrLf & "You must also DELETE THE RAWTAGS folder from the event. (Make sure you have copied it elsewhere first.)" & vbCrLf & vbCrLf & "Finally, you must place a file called ""RawTagsPath.txt""in the Event folder." & vbCrLf & "The file can be empty." & vbCrLf & vbCrLf
        Dim TESTMESSAGE1 As String = " Then, re-start the ReadTags Window, and another menu item will show under this one." & vbCrLf & "It is called START debug re-scoring. Click on it." & vbCrLf & vbCrLf & "An Explorer window will open, which you use to point to your RawTags folder copy." & vbCrLf & "The Path will be saved in RawTagsPath.txt and used next time you do debug re-scoring." & vbCrLf & vbCrLf & "The ReadTags window will expand to show the RawTags files list." & vbCrLf & vbCrLf & "NOTE: The order in the list is based on increasing time of the last Punch used." & vbCrLf & "You should re-score in sequence down the list to best emulate the scoring process." & vbCrLf & vbCrLf & "Click on each Tag in turn, to score it. This duplicates reading the Tag for the first time." & vbCrLf & "Multiple selection is allowed." & vbCrLf & vbCrLf & "HINT: the DUMMY PRINTER ON to save paper, if you don't want printouts." & vbCrLf & "_________________________________________________________________________________________________" & vbCrLf & vbCrLf
        'open the TEXTWINDOW for these instructions
        If TEXTVISIBLE = False Then
            ' A new TextWindow is made only when none is showing; otherwise the text replaces what
            ' the existing one shows.
            Text_Window = New TextWindow
            Text_Window.Show()
            TEXTVISIBLE = True
            Text_Window.KeepFocus = True
        End If
        ' LastWindow is set on every call, including when the window already existed.
        Text_Window.LastWindow = Me 'if we are elevated, go back to ReadTags
        Text_Window.Text1.Text = TESTMESSAGE0 & TESTMESSAGE1
        '_________________________________________________________________________________________________
        SUBMESSAGE = "ReadTags.MnuDEBUGhelp_Click"
        ' Nothing is 0 for an Integer, so this logs only when an error was skipped under On Error
        ' Resume Next.
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub MnuDEBUGrawstart_ClickHandler() Handles MnuDEBUGrawstart.Click
        MnuDEBUGrawstart_Click()
    End Sub
    Private Sub MnuDEBUGrawstart_Click()
        If ERRORTRAP Then On Error Resume Next
        'first see if we already have defined the location for Debug RawTags
        BYTE0 = "" 'used to save a value between use
        Dim FNUM As Integer
        Dim FILESPEC As String
        Dim TESTING As Boolean = My.Computer.FileSystem.FileExists(PARENTPATH & "\RawTagsPath.txt")
        If TESTING Then
            FNUM = FreeFile()
            FileOpen(FNUM, PARENTPATH & "\RawTagsPath.txt", OpenMode.Input)
            ' Only the first line of RawTagsPath.txt is read, and an empty file means no saved
            ' path.
            If Not EOF(FNUM) Then BYTE0 = LineInput(FNUM)
            FileClose(FNUM)
        End If
        TESTING = False
        If BYTE0 <> "" Then
            'maybe we have this already, check
            MESSAGEACTIVE = True
            Reply = MsgBox("Your RawTags source is " & BYTE0 & vbCrLf & "Is this OK? Click NO to change it.", vbYesNo, "CONFIRM RawTags source.")
            If Reply = MsgBoxResult.Yes Then TESTING = True
        End If
        If TESTING = False Then
            'ask for the location of the Source RawTags
            BYTE1 = PARENTPATH
            ' Before FindFilePATH runs, BYTE1 is set to the saved path when there is one,
            ' otherwise to the event folder.
            If BYTE0 <> "" Then BYTE1 = BYTE0
            FindFilePATH()
        End If
        If BYTE0 = "" Then Exit Sub 'user pressed "cancel"
        'save the DebugRawTags Path
        FNUM = FreeFile()
        FILESPEC = PARENTPATH & "\RawTagsPath.txt"
        ' Output mode replaces the file, so it holds only the latest path.
        FileOpen(FNUM, FILESPEC, OpenMode.Output)
        ' Print adds no line end itself, so vbCrLf is written to end the line that LineInput reads
        ' back.
        Print(FNUM, BYTE0 & vbCrLf)
        FileClose(FNUM)
        '_________________________________________________________________________________________________
        'redefine the reference path to point to the DebugRawTags
        DebugRawTagsPath = BYTE0
        'now show the STL and call LoadListBox2 with the DEBUG modifier
        DebugLoadListBox2()
        'if the Window is expanded, contract it
        If EXPANDED Then Command6_Click()
        EXPANDED = True
        DebugRawStart = True
        'expand ReadTags
        Magnification = Me.Width / NormalWidth
        Me.Width = (NormalWidth + RawTagsWidth) * Magnification
        '_________________________________________________________________________________________________
        MnuExpandedHelp.Visibility = Windows.Visibility.Visible
        ' Normal scoring controls stay disabled until debug re-scoring is stopped, where they are
        ' re-enabled.
        Command6.IsEnabled = False
        Command7.IsEnabled = False
        Check2.IsEnabled = False
        Text9.IsEnabled = False
        List1.IsEnabled = False
        MnuDEBUGrawstop.IsEnabled = True
        MnuDEBUGrawstart.IsEnabled = False
        HaltDebug = False
        '_________________________________________________________________________________________________
        SUBMESSAGE = "ReadTags.MnuDEBUGrawstart_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub MnuDEBUGrawstop_ClickHandler() Handles MnuDEBUGrawstop.Click
        MnuDEBUGrawstop_Click()
    End Sub
    Private Sub MnuDEBUGrawstop_Click()
        If ERRORTRAP Then On Error Resume Next
        'set DebugRaw to indicate we are done entering raw tags - we are back to "real" scoring
        EXPANDED = False
        DebugRawStart = False
        'contract ReadTags
        Magnification = Me.Width / (NormalWidth + RawTagsWidth)
        Me.Width = NormalWidth * Magnification
        '_________________________________________________________________________________________________
        MnuExpandedHelp.Visibility = Windows.Visibility.Hidden
        Command6.IsEnabled = True
        Command7.IsEnabled = True
        Check2.IsEnabled = True
        Text9.IsEnabled = True
        List1.IsEnabled = True
        ' This clears text left in Text2 during debug re-scoring.
        Text2.Text = ""
        MnuDEBUGrawstart.IsEnabled = True
        MnuDEBUGrawstop.IsEnabled = False
        '_________________________________________________________________________________________________
        SUBMESSAGE = "ReadTags.MnuDEBUGrawstop_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub ReDateRawTagsClickHandler() Handles MnuRedateRawTags.Click
        ReDateRawTags()
    End Sub
    ''' <summary>
    ''' For each finish tag in StatusPunches, the newest matching punch in its .raw file gives an
    ''' estimated finish time, and the file creation time is set to that only when the file is more
    ''' than a day newer.
    ''' </summary>
    Private Sub ReDateRawTags() 'used to resurrect event damaged by non-scoring activity, to find punch time lapse to set creation date back to last punch.
        If ERRORTRAP Then On Error Resume Next
        ' CREATIONTAGS starts with one empty slot at 0, which the match loop skips.
        Dim CREATIONTAGS(0), CREATIONTIME() As String
        Dim BYTEX, FILENAME, TAGNUMBER, PART As String
        Dim I, K, FNUM, POSITION As Integer
        Dim TagCreationTime, FileCreationTime, STARTTIME As Date
        Dim SECONDS As Double
        Dim TESTING As Boolean
        'NOTE: use the StatusPunches and [UBOUND] to parse each line and create a list of valid FINISH Tag numbers in CREATIONTAGS(I)
        For I = 0 To UBound(StatusPunches)
            CURRENT_LINE = StatusPunches(I)
            GetTabDelimitedText()
            TAGNUMBER = BYTE0 'this is the TAG number we are looking at in BYTE0
            GetTabDelimitedText()    'next field is the punch code
            ' The first field is the tag number and the second is the punch code, and only FINISH
            ' rows are kept.
            If UCase(BYTE0) = "FINISH" Then
                ReDim Preserve CREATIONTAGS(UBound(CREATIONTAGS) + 1)
                CREATIONTAGS(UBound(CREATIONTAGS)) = TAGNUMBER 'save this tag number in our list
            End If
        Next
        'NOTE: now we will use each of these to find the RAW tag, and find the LAST punch
        Dim ALLFILES As Array = System.IO.Directory.GetFiles(PARENTPATH & "\RawTags")
        For Each foundFile As String In ALLFILES
            FILENAME = foundFile
            ' Text compare, so ".RAW" also matches, anywhere in the path.
            If InStr(FILENAME, ".raw", vbTextCompare) <> 0 Then
                'this is a Raw Tag
                FileCreationTime = My.Computer.FileSystem.GetFileInfo(foundFile).CreationTime
                'read the start time from the first line of the file, then all the punch lines
                ReDim CREATIONTIME(0)
                FNUM = FreeFile()
                FileOpen(FNUM, foundFile, OpenMode.Input)
                CURRENT_LINE = LineInput(FNUM)
                GetTabDelimitedText()
                GetTabDelimitedText()
                GetTabDelimitedText()
                ' This drops the first 14 characters of the third tab field, and the rest must
                ' convert to a Date.
                BYTE1 = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - 14)
                STARTTIME = CType(BYTE1, Date)
                Do While EOF(FNUM) = False
                    CURRENT_LINE = LineInput(FNUM)
                    ' Lines after "END" are not read as punches.
                    If CURRENT_LINE = "END" Then Exit Do
                    ReDim Preserve CREATIONTIME(UBound(CREATIONTIME) + 1)
                    CREATIONTIME(UBound(CREATIONTIME)) = CURRENT_LINE
                Loop
                FileClose(FNUM)
                TESTING = False
                ' This walks from the last punch line back to 1, so the first match is the latest
                ' punch. Slot 0 is never filled.
                For I = UBound(CREATIONTIME) To 1 Step -1
                    CURRENT_LINE = CREATIONTIME(I)
                    GetDelimitedText()
                    BYTEX = BYTE0
                    'if this was not a punch in CREATIONTAGS we will get a NO
                    TESTING = False
                    ' Slot 0 of CREATIONTAGS is left empty, so matching starts at 1. A duplicate
                    ' tag number is harmless because the first hit exits.
                    For K = 1 To UBound(CREATIONTAGS)
                        If CREATIONTAGS(K) = BYTEX Then
                            'we have a hit - dump the most recent punch time
                            GetDelimitedText()
                            SECONDS = Val(BYTE0)
                            ' The finish estimate is STARTTIME plus this seconds field plus the
                            ' HH:MM:SS field. For example, 30 and "01:02:03" give STARTTIME + 30 +
                            ' 3723 seconds.
                            TagCreationTime = DateAdd(DateInterval.Second, SECONDS, STARTTIME)
                            'the next field is in the form HH:MM:SS
                            GetDelimitedText()
                            POSITION = InStr(BYTE0, ":", CompareMethod.Binary)
                            PART = Microsoft.VisualBasic.Left(BYTE0, POSITION - 1)
                            BYTE0 = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - POSITION)
                            'ADD in the HOURS part of the punchdate:
                            SECONDS = Val(PART)
                            SECONDS = SECONDS * 3600
                            TagCreationTime = DateAdd(DateInterval.Second, SECONDS, TagCreationTime)
                            'ADD in the MINUTES part of the punchdate:
                            POSITION = InStr(BYTE0, ":", CompareMethod.Binary)
                            PART = Microsoft.VisualBasic.Left(BYTE0, POSITION - 1)
                            BYTE0 = Microsoft.VisualBasic.Right(BYTE0, Len(BYTE0) - POSITION)
                            SECONDS = Val(PART)
                            SECONDS = SECONDS * 60
                            TagCreationTime = DateAdd(DateInterval.Second, SECONDS, TagCreationTime)
                            'ADD in the SECONDS part of the punchdate:
                            SECONDS = Val(BYTE0)
                            TagCreationTime = DateAdd(DateInterval.Second, SECONDS, TagCreationTime)
                            TESTING = True
                            Exit For
                        End If
                    Next
                    ' This stops at the first matching line, so earlier punches in the file are
                    ' never read.
                    If TESTING Then Exit For
                Next
                '_____________________________________________________
                'ok, we have the estimated date the Tag was finished - look at the creation date for this file.
                Dim DIFFERENCE As Double
                ' This is FileCreationTime minus TagCreationTime in seconds: positive when the
                ' file is newer, and negative (never changed) when it is older than the estimate.
                DIFFERENCE = DateDiff(DateInterval.Second, TagCreationTime, FileCreationTime)
                ' TagCreationTime keeps its value from the previous file when nothing matched
                ' here, so TESTING must guard the change.
                If TESTING And DIFFERENCE > 86400 Then
                    'a difference of more than one day is suspicious
                    System.IO.File.SetCreationTime(foundFile, TagCreationTime) 'changes the file creation time
                End If
            End If
            '_____________________________________________________
        Next foundFile
        SPEAK("DING")
        SUBMESSAGE = "ReadTags.ReDateRawTags"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Public Sub MnuDummyPrint_ClickHandler() Handles MnuDummyPrint.Click
        MnuDummyPrint_Click()
    End Sub
    Public Sub MnuDummyPrint_Click()
        If ERRORTRAP Then On Error Resume Next
        If MnuDummyPrint.IsChecked = True Then
            KillPrint.Visibility = Windows.Visibility.Visible
            PRINTDEBUG = True
            Timer7.Start()
        Else
            KillPrint.Foreground = New SolidColorBrush(Windows.Media.Colors.White)
            KillPrint.Visibility = Windows.Visibility.Hidden
            PRINTDEBUG = False
            Timer7.Stop()
        End If
        SUBMESSAGE = "ReadTags.MnuDummyPrint_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Public Sub ResultsPrintToggle() 'toggles the MenuItem
        If MnuDummyPrint.IsChecked = True Then
            MnuDummyPrint.IsChecked = False
        Else
            MnuDummyPrint.IsChecked = True
        End If
        ' Setting IsChecked from code does not raise Click, so the handler is called directly to
        ' apply PRINTDEBUG and Timer7.
        MnuDummyPrint_Click()
    End Sub
    Private Sub MnuDump_ClickHandler() Handles MnuDump.Click
        MnuDump_Click()
    End Sub
    Private Sub MnuDump_Click()
        ' Dump and Handshake are kept mutually exclusive: unchecking Dump checks Handshake.
        If MnuDump.IsChecked = True Then
            MnuHandshake.IsChecked = False
            TagDumpOn = True
        Else
            MnuHandshake.IsChecked = True
            TagDumpOn = False
        End If
    End Sub
    Private Sub MnuExclude_ClickHandler() Handles MnuExclude.Click
        MnuExclude_Click()
    End Sub
    Private Sub MnuExclude_Click()
        If ERRORTRAP Then On Error Resume Next
        ' This is set on every click, including unchecking.
        mnuExcludeUsed = True
        If MnuExclude.IsChecked = True Then
            MnuMaxScore.IsChecked = False
            LookForMAXscoreCourses()
        Else
        End If
        SUBMESSAGE = "ReadTags.MnuExclude_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub MnuLostTag1_ClickHandler() Handles Lost_Tag.Click
        MnuLostTag_Click()
    End Sub
    Private Sub MnuLostTag_ClickHandler() Handles MnuLostTag.Click
        MnuLostTag_Click()
    End Sub
    Public Sub MnuLostTag_Click()  'flag this tag as "Lost" and don't accept new punches, use corresponding Tag number.
        If ERRORTRAP Then On Error Resume Next
        'retrieve the Tag number from the label
        BYTE0 = ""
        Dim TAGLABELCONTENT As String = Label12.Content.ToString
        Dim JJ As Integer = InStr(1, TAGLABELCONTENT, "_", CompareMethod.Binary)
        ' The tag number is the label text before the first "_". With no "_", JJ is 0 and BYTE0
        ' stays "".
        If JJ <> Nothing Then BYTE0 = Microsoft.VisualBasic.Left(TAGLABELCONTENT, JJ - 1)
        '_________________________________________________________________________________________________
        'byte8=0 -->> lost tag, byte8=1 -->> missing punch
        BYTE8 = "0"
        BYTEC = TAGTEAMNUMBER    'save the Tag number as a catch - it is probably from a lost punch, not a Tag
        LostTagOrPunchShow()
        SUBMESSAGE = "ReadTags.MnuLostTag_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub LostTagOrPunchShow()
        'close any previous instance
        For Each myWin As Window In Application.Current.Windows
            If myWin.Name = "WPFLostTagOrPunch" Then myWin.Close()
        Next
        Dim testwin = New LostTagOrPunch
        testwin.Show()
        If BYTE8 = "0" Then testwin.Label4.Visibility = Windows.Visibility.Hidden 'hide Lost Tag note
    End Sub
    Private Sub MnuMaxScore_ClickHandler() Handles MnuMaxScore.Click
        MnuMaxScore_Click()
    End Sub
    Private Sub MnuMaxScore_Click()
        If ERRORTRAP Then On Error Resume Next
        If MnuMaxScore.IsChecked = True Then
            ALLOWMAXSCORE = True
            ' The net effect of these two lines is that OverRideMIN records whether Exclude was
            ' checked when Max Score was turned on. Turning Max Score off restores Exclude only in
            ' that case.
            OverRideMIN = True
            If MnuExclude.IsChecked = False Then OverRideMIN = False
            ' Exclude and Max Score are never left checked together by these handlers.
            MnuExclude.IsChecked = False
            '_________________________________________________________________________________________________
        Else
            ALLOWMAXSCORE = False
            ' IsChecked set from code does not raise Click, so restoring Exclude here does not
            ' rerun LookForMAXscoreCourses.
            If OverRideMIN = True Then MnuExclude.IsChecked = True
        End If
        SUBMESSAGE = "ReadTags.MnuMaxScore_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub MnuFinishHelp_ClickHandler() Handles MnuFinishHelp.Click
        MnuFinishHelp_Click()
    End Sub
    Private Sub MnuFinishHelp_Click()
        If ERRORTRAP Then On Error Resume Next
        MESSAGEACTIVE = True
        Reply = MsgBox(vbCrLf & "Alter the Finish time of a Tag with this button." & vbCrLf & vbCrLf & "Useful if someone forgot to use a Finish Punch." & vbCrLf & "The Finish time can be advanced or retarded," & vbCrLf & "affecting Penalty points." & vbCrLf & vbCrLf & "Don't forget to SAVE." & vbCrLf, vbInformation, "FINSH TIME Changes affect Penalty points.")
        SUBMESSAGE = "ReadTags.MnuFinishHelp_Click"
        If Err.Number <> Nothing Then ADDtoLOG()
    End Sub
    Private Sub MnuHandshake_ClickHandler() Handles MnuHandshake.Click
        MnuHandshake_Click()
    End Sub
    Private Sub MnuHandshake_Click()
        MnuDump.IsChecked = False
        MnuHandshake.IsChecked = True
        TagDumpOn = False
    End Sub
    Public Sub MnuFindTeams_ClickHandler() Handles MnuFindTeams.Click
        MnuFindTeams_Click()
    End Sub

#End Region
End Class
