' Saves the working event as one text archive and loads such archives back, through a small window
' whose combo box lists the archives in PARENTPATH\Archive. Saving collects the .txt and .raw
' files of the parent folder and of certain named subfolders into SaveList, marking each folder
' with an '@@name@@' line and each file with a '<<name>>' line, then writes that list to name.ach.
' Loading reads an archive into the same list, calls DeleteEvent, and rebuilds each file under
' PARENTPATH from those markers, skipping any path that resolves outside it. LoadList1 sorts the
' archive names and folds versions such as name(01) and name(02) into one combo entry; choosing
' that entry lists its versions in List1 and widens the window. The global LOADSAVE picks load,
' save or save-as behaviour in Initialise, and helpers take their inputs from shared fields such
' as NameOfFile, DirPath, LoadStart and LoadEnd, which the caller must set first.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Directory
Imports System.Windows
Imports System.Windows.Media.Animation

Class Save_As
    ''' <summary>
    ''' Window that receives UIChange calls: an open window named WPFRogaineID, found in Form_Load,
    ''' or else this window; the field has no declared type, so calls on it are late-bound.
    ''' </summary>
    Public CallingForm
    Dim Reply As Integer, KeyCode As Integer, Button As Integer = 0, Shift As Integer = 0, X As Single, Y As Single
    ''' <summary>
    ''' When set, the next activation not consumed by MESSAGEACTIVE shows both labels with a
    ''' Deleting message naming SAVE_AS_DIR, then clears the flag.
    ''' </summary>
    Public LabelDelete As Boolean
    ''' <summary>
    ''' Base names of the archives found, without the .ach extension; slot 0 stays empty and
    ''' LoadList1 reads from index 1, so UBound equals the number of names.
    ''' </summary>
    Dim ExistingList() As String
    Dim ArchiveFile As String, DirPath As String, NameOfFile As String, NameOfDirectory As String
    ''' <summary>
    ''' ListPlace is the SortedList index matching EVENTNAME, SavedIndex the combo selection
    ''' remembered by Combo1_Click for List1_Click, and NumArchives counts the entries LoadList1
    ''' adds.
    ''' </summary>
    Dim ListPlace As Integer, SavedIndex As Integer, NumArchives As Integer
    ''' <summary>
    ''' Line ranges in SaveList shared by CommandLoad, CreateTheFiles and CreateOneFile:
    ''' LoadStart..LoadEnd bound one folder section, FileStart..FileEnd one file's content lines.
    ''' </summary>
    Dim LoadStart As Long, LoadEnd As Long, FileStart As Long, FileEnd As Long
    Dim SaveList() As String
    ''' <summary>
    ''' Merged archive entries such as 'aaa(none)(01)(03)', one per Combo1 item at the same index;
    ''' LoadList1 leaves an empty last slot, so UBound equals the item count and a higher Count
    ''' means an extra item was appended.
    ''' </summary>
    Dim SortedList() As String
    Dim FileSaved As Boolean, FolderEmpty As Boolean, LoadFlag As Boolean, FormJustLoaded As Boolean
    Dim LoadFile As String
    Dim Combo1Text As String, Combo1List As String
    ''' <summary>
    ''' NormalWidth is the layout without the version list, WideWidth with it; DesiredWidth is the
    ''' layout wanted now and HoldWidth the last one UpdateWidth applied.
    ''' </summary>
    Dim FirstWidth As Double, DesiredWidth As Double, HoldWidth As Double, NormalWidth As Double, WideWidth As Double, FirstHeight As Double
    Private Sub Combo1_ClickHandler() Handles Combo1.DropDownClosed
        Combo1_Click()
    End Sub
    ''' <summary>
    ''' Compares the selected merged entry in SortedList with its displayed text. When they differ
    ''' the entry has several versions, so each '(..)' group goes into List1 and the window widens;
    ''' otherwise List1 is hidden and the window narrows. E.g. 'aaa(none)(01)(03)', shown as 'aaa
    ''' (Multiple versions...)', fills List1 with (none), (01), (03).
    ''' </summary>
    Private Sub Combo1_Click()
        ' With ERRORTRAP set, an error does not stop the routine; execution goes on at the next
        ' statement and any error left in Err is logged under SUBMESSAGE at the end. Most methods
        ' here follow this pattern.
        If ERRORTRAP Then On Error Resume Next
        Dim SearchSTR As String, PartSTR As String, ItemSTR As String, J As Integer, Itemplace As Integer

        SavedIndex = Combo1.SelectedIndex

        ' Removes an item appended after LoadList1, such as the save name added in Initialise, so
        ' combo indexes line up with SortedList again, and clamps the remembered index if it
        ' pointed at that item.
        If Combo1.Items.Count > UBound(SortedList) Then
            Combo1.Items.RemoveAt(Combo1.Items.Count - 1)
            If Combo1.Items.Count <= SavedIndex Then SavedIndex = Combo1.Items.Count - 1
        End If
        If SavedIndex = -1 Then Exit Sub
        If Combo1.SelectedIndex = -1 Then Exit Sub

        ' Kept so the displayed text can be put back after List1 and the selection change below.
        BYTEA = Combo1.SelectedItem.ToString
        SearchSTR = SortedList(SavedIndex)

        List1.SelectedIndex = 0
        ' A differing, non-empty display text is the 'Multiple versions' form; a single archive is
        ' shown exactly as stored.
        If SearchSTR <> Combo1.Items(Combo1.SelectedIndex).ToString And Combo1.Items(Combo1.SelectedIndex).ToString <> "" Then
            List1.Items.Clear()
            PartSTR = SearchSTR
            ' Cuts PartSTR at each '(' and takes text up to the next ')': 'aaa(none)(01)' yields
            ' '(none)', then '(01)'. An unclosed '(' ends the scan.
            Do
                Itemplace = InStr(1, PartSTR, "(", vbBinaryCompare)
                If Itemplace = 0 Then Exit Do
                PartSTR = Microsoft.VisualBasic.Right(PartSTR, Len(PartSTR) - Itemplace + 1)
                Itemplace = InStr(1, PartSTR, ")", vbBinaryCompare)
                If Itemplace = 0 Then Exit Do
                ItemSTR = Microsoft.VisualBasic.Left(PartSTR, Itemplace)
                PartSTR = Microsoft.VisualBasic.Right(PartSTR, Len(PartSTR) - Itemplace)
                List1.Items.Add(ItemSTR)
                ' Preselects the version that EVENTNAME contains. J counts the items added so far,
                ' so it is this item's index.
                If InStr(EVENTNAME, ItemSTR, vbBinaryCompare) <> 0 Then List1.SelectedIndex = J
                J += 1
            Loop
            List1.Visibility = Windows.Visibility.Visible
            DesiredWidth = WideWidth
            BackCanvas.Width = WideWidth
            ' An entry with no parenthesised groups still needs a selected List1 item, so an empty
            ' one is added and List1_Click rebuilds the combo text from it.
            If List1.Items.Count = 0 Then
                List1.Items.Add("") : List1.SelectedIndex = 0
                List1_Click()
            End If

            Itemplace = InStr(1, SearchSTR, "(", vbBinaryCompare)
            ItemSTR = ""
            If List1.SelectedItems.Count <> 0 Then ItemSTR = List1.SelectedItem.ToString
            If ItemSTR = "(none)" Then ItemSTR = ""
            If Itemplace = 0 Then
                SearchSTR = ""
            Else : SearchSTR = Microsoft.VisualBasic.Left(SearchSTR, Itemplace - 1) & ItemSTR
            End If

            ' Brings the chosen version into view and reapplies SavedIndex before resizing through
            ' UpdateWidth.
            List1.ScrollIntoView(List1.SelectedItem)
            Combo1.SelectedIndex = SavedIndex
            DesiredWidth = WideWidth
            BackCanvas.Width = WideWidth
            UpdateWidth()
        Else
            List1.Visibility = Windows.Visibility.Hidden
            DesiredWidth = NormalWidth
            BackCanvas.Width = NormalWidth
            UpdateWidth()
        End If

        Combo1.Text = BYTEA
        Combo1.IsEditable = False
        Combo1.IsEditable = True
        SUBMESSAGE = "Save_As.Combo1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' When the dropdown opens with a selection, removes any item appended after LoadList1, so the
    ''' listed items again match SortedList one to one.
    ''' </summary>
    Private Sub Combo1_Drop() Handles Combo1.DropDownOpened
        If ERRORTRAP Then On Error Resume Next
        Dim BYTEC As String, BYTED As Integer, BYTEF As Integer, BYTEG As Integer
        Dim SearchText As String, ItemText As String
        BYTEC = Combo1.Text

        BYTED = Combo1.SelectedIndex
        If BYTED = -1 Then Exit Sub
        If Combo1.SelectedItem Is Nothing Then Exit Sub

        If Combo1.Items.Count > UBound(SortedList) Then
            Combo1.Items.RemoveAt(Combo1.Items.Count - 1)
            If Combo1.Text = "" Then
                BYTEG = InStr(BYTEC, "(", vbTextCompare)
                SearchText = BYTEC
                If BYTEG <> 0 Then SearchText = Microsoft.VisualBasic.Left(SearchText, BYTEG - 1) & " ("
                For BYTEF = 1 To UBound(SortedList)
                    ItemText = Combo1.Items(BYTEF).ToString
                    If BYTEG <> 0 Then
                        If InStr(ItemText, SearchText, vbBinaryCompare) <> 0 Then Exit For
                    End If
                Next BYTEF
            End If

        End If
        Combo1.IsEditable = False
        Combo1.IsEditable = True
        SUBMESSAGE = "Save_As. Combo1.Drop"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' In LOAD mode, loads the chosen archive, clears FORMINUSE and DISPLAYLINES, refreshes the
    ''' display and calls Errors.Check_Punchnums. Otherwise, saves under the combo text. Both paths
    ''' send UIChange(1) to CallingForm and close the window.
    ''' </summary>
    Sub Command1_Click()
        ' CommandLoad checks FORMINUSE to tell this button apart from the EasyLoad caller.
        FORMINUSE = " Save_As"
        If LOADSAVE = "LOAD" Then
            CommandLoad()
            FORMINUSE = ""
            ReDim DISPLAYLINES(0) : SHOWDISPLAY()
            Errors.Check_Punchnums()
            CallingForm.UIChange(1)

            CloseForm()
            Exit Sub
        End If
        CommandSave()
        CallingForm.UIChange(1)

        CloseForm()
    End Sub
    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    Private Sub Command2_Click()
        Me.Close()
        Exit Sub
    End Sub

    Public Sub Form_ActivateHandler() Handles Me.Activated
        Form_Activate()
    End Sub
    Sub Form_Activate()
        If ERRORTRAP Then On Error Resume Next
        ' Every MsgBox here is preceded by MESSAGEACTIVE = True, so the activation that follows
        ' closing the message box is consumed here and does nothing else.
        If MESSAGEACTIVE Then MESSAGEACTIVE = False : Exit Sub
        If LabelDelete Then
            Label1.Visibility = Windows.Visibility.Visible
            Label2.Visibility = Windows.Visibility.Visible
            Label2.Content = "Deleting " & SAVE_AS_DIR
            LabelDelete = False
        End If

        SUBMESSAGE = "Save_As.Form_Activate"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_LoadHandler() Handles Me.Loaded
        Form_Load()
    End Sub
    Private Sub Form_Load()
        Dim ExtraWidth As Double
        ExtraWidth = 34
        ' Base sizes at magnification 1, with ExtraWidth added to the height: 138 + 34 = 172.
        NormalWidth = 439 * 1

        WideWidth = 540 * 1
        Me.Height = 138 * 1 + ExtraWidth
        Me.Width = NormalWidth
        FirstWidth = Me.Width

        DesiredWidth = Me.Width
        HoldWidth = Me.Width

        FirstHeight = 138 * 1 + ExtraWidth

        RogaineID.OpenForm = Me.Name
        ReDim ExistingList(0) : ExistingList(0) = ""
        FileSaved = False
        ' Defaults to this window, then takes an open window named WPFRogaineID instead if one
        ' exists.
        CallingForm = Me
        For Each entry In System.Windows.Application.Current.Windows
            If (entry.Name = "WPFRogaineID") Then
                CallingForm = entry : Exit For
            End If
        Next entry
        ' Initialise runs before FormJustLoaded is set, so width changes it makes do not recompute
        ' the height through Me_Sizechanged.
        Initialise()
        FormJustLoaded = True

        ' Scales the width by SCREENMAG and derives the height from it: SCREENMAG 1.5 gives width
        ' 658.5 and height 0.252 * 658.5 * 540 / 439 + 35 ≈ 239.1.
        Me.Width = Me.Width * SCREENMAG : WidthChanged()
    End Sub

    ''' <summary>
    ''' Prepares the window for LOADSAVE. LOAD relabels the button, SAVE with no event name becomes
    ''' SAVEAS, and SAVE with a name saves at once under the next version and closes. When the
    ''' Archive folder exists, it also gathers the .ach base names, builds the combo list and
    ''' preselects the entry for EVENTNAME.
    ''' </summary>
    Private Sub Initialise()
        If ERRORTRAP Then On Error Resume Next
        Dim ArchiveName As String, ArchiveDir As String, FileName As String, Extension As String
        Dim BYTE2 As Integer, Itemplace As Integer, BYTEC As Integer, STRUE As Integer
        Dim SavedName As String, VersionText As String, NextVersion As String
        RogaineID.OpenForm = Me.Name
        Command1.Content = "SAVE"


        If LOADSAVE = "LOAD" Then
            Command1.Content = "LOAD"
            Title = "LOAD EXISTING EVENT..."
            Combo1.Text = "Find an archive..." : Combo1.ToolTip = "Choose an Event to load from the dropdown list."
        End If
        ReDim ExistingList(0)
        ' A save with no current event name has nothing to version, so it becomes a save-as where
        ' the user types the name.
        If LOADSAVE = "SAVE" And EVENTNAME = "" Then LOADSAVE = "SAVEAS"

        ' In save-as mode the current name, or an empty line, goes first in the combo; with
        ' BASICFORM a non-empty name is also added to ExistingList so it is sorted among the
        ' archives.
        If LOADSAVE = "SAVEAS" Then
            If BASICFORM Then
                Combo1.Items.Insert(0, EVENTNAME) 'Push EventName into Combobox as first item 
                If EVENTNAME <> "" Then
                    ReDim Preserve ExistingList(UBound(ExistingList) + 1)
                    ExistingList(UBound(ExistingList)) = EVENTNAME
                End If
            Else
                Combo1.Items.Insert(0, "")
            End If
        End If

        'Get list of existing archives

        ArchiveName = PARENTPATH & "\Archive"
        ' Dir with the Directory attribute returns 'Archive' only when that folder exists; without
        ' it the routine ends before any list is built.
        TEMPSTRING = Dir(ArchiveName, FileAttribute.Directory)
        If TEMPSTRING <> "Archive" Then Exit Sub

        ArchiveDir = PARENTPATH & "\Archive"
        ListPlace = 0

        For Each FoundFile As String In Directory.GetFiles(ArchiveDir)
            ArchiveName = FoundFile
            BYTE2 = InStrRev(FoundFile, "\")
            FileName = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTE2)
            ' The extension is everything after the first dot, so 'race.old.ach' has extension
            ' 'old.ach' and is not listed.
            BYTE2 = InStr(1, FileName, ".")
            'Extract extension from past the first dot to final character
            If BYTE2 <> 0 Then
                Extension = Microsoft.VisualBasic.Right(FileName, Len(FileName) - BYTE2)
                If UCase(Extension) = "ACH" Then
                    ArchiveName = Microsoft.VisualBasic.Left(FileName, BYTE2 - 1)
                    If Err.Number <> 0 Then BYTE8 = Err.Description : Err.Clear()
                    ReDim Preserve ExistingList(UBound(ExistingList) + 1)
                    ExistingList(UBound(ExistingList)) = ArchiveName
                End If
            End If
        Next
        ' Loading with no archives has nothing to offer, so the user is told and the window
        ' closes.
        If UBound(ExistingList) = 0 And LOADSAVE = "LOAD" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("There are no archive files to load. Closing this Window.",
                                 vbInformation, "NO SAVED EVENTS.")
            Me.Close() : Exit Sub
        End If

        LoadList1()

        ' Preselects the combo entry for the current event. BYTE8 is the name before any '(' and
        ' BYTE9 the version part: 'aaa(03)' gives 'aaa' and '(03)'.
        If EVENTNAME <> "" Then
            Combo1.Text = EVENTNAME : Combo1.Visibility = Windows.Visibility.Visible
            BYTE8 = EVENTNAME : BYTE9 = ""
            Itemplace = InStr(1, EVENTNAME, "(", vbBinaryCompare)
            If Itemplace <> 0 Then         'Split off existing version designator
                BYTE8 = Microsoft.VisualBasic.Left(EVENTNAME, Itemplace - 1) : BYTE9 = Microsoft.VisualBasic.Right(EVENTNAME, Len(EVENTNAME) - Itemplace + 1)
            End If
            Combo1.Text = EVENTNAME
            STRUE = -1
            ' An unversioned name must equal the item exactly, giving the normal width. A
            ' versioned name, or an item containing '(', matches when the item starts with the
            ' base name, giving the wide width for the version list; 'aaa(03)' matches 'aaa
            ' (Multiple versions...)'.
            For BYTEC = 0 To Combo1.Items.Count - 1
                BYTE0 = Combo1.Items(BYTEC).ToString
                If BYTE0 = BYTE8 And Itemplace = 0 Then
                    Combo1.SelectedIndex = BYTEC
                    STRUE = BYTEC
                    DesiredWidth = NormalWidth
                    Exit For
                Else
                    BYTEA = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE8))
                    If Itemplace <> 0 And BYTEA = BYTE8 Then
                        Combo1.SelectedIndex = BYTEC
                        STRUE = BYTEC
                        DesiredWidth = WideWidth
                        Exit For
                    End If
                    If BYTEA = BYTE8 And InStr(BYTE0, "(", vbBinaryCompare) <> 0 Then
                        Combo1.SelectedIndex = BYTEC
                        STRUE = BYTEC
                        DesiredWidth = WideWidth
                        Exit For
                    End If
                End If
            Next BYTEC
            ' With no match the first item is taken; Combo1_Click then fills List1 and sizes the
            ' window, and the event name is written back into the text.
            If STRUE = -1 Then STRUE = 0

            Combo1.SelectedItem = Combo1.Items(STRUE)
            Combo1_Click()
            Combo1.Text = EVENTNAME
        Else
            DesiredWidth = NormalWidth
            Combo1.Text = "Type a name or choose an existing one."
        End If
        ' Resizes only when the chosen layout differs from the width at load.
        If DesiredWidth <> FirstWidth Then
            BackCanvas.Width = DesiredWidth
            UpdateWidth()
        End If

        ' Only SAVE with an existing event name continues and saves at once; LOAD and SAVEAS wait
        ' for the button.
        If LOADSAVE <> "SAVE" Then Exit Sub

        ArchiveFile = EVENTNAME
        SavedName = EVENTNAME
        ' Derives the next version name unless EASYTUTORIAL is set. A name without a trailing ')'
        ' gets '(01)', so 'Race' becomes 'Race(01)'. Otherwise the text in the last parentheses is
        ' incremented: 'Race(09)' becomes 'Race(10)', and 'Race(1)' becomes 'Race(02)' because
        ' values below 10 are padded to two digits.
        If ListPlace <> -1 And EASYTUTORIAL = False Then
            ArchiveName = EVENTNAME

            For I = 0 To Combo1.Items.Count - 1
                If UCase(Combo1.Items(I).ToString) = UCase(EVENTNAME) Then ArchiveName = EVENTNAME : Exit For
            Next

            If ArchiveName <> "" Then
                If Microsoft.VisualBasic.Right(ArchiveName, 1) <> ")" Then
                    ArchiveFile = EVENTNAME & "(01)"
                Else

                    ' Drops the ')' and moves characters from the end into VersionText until the
                    ' '(' is reached and removed, leaving the base name in ArchiveFile.
                    VersionText = "" : ArchiveFile = Microsoft.VisualBasic.Left(ArchiveFile, Len(ArchiveFile) - 1)
                    While Len(ArchiveFile) >= 1
                        If Microsoft.VisualBasic.Right(ArchiveFile, 1) = "(" Then
                            ArchiveFile = Microsoft.VisualBasic.Left(ArchiveFile, Len(ArchiveFile) - 1) : Exit While
                        Else
                            VersionText = Microsoft.VisualBasic.Right(ArchiveFile, 1) & VersionText
                            ArchiveFile = Microsoft.VisualBasic.Left(ArchiveFile, Len(ArchiveFile) - 1)
                        End If
                    End While
                    ' Val of text with no leading digits is 0, so 'Race(b)' gives version 01.
                    NextVersion = Val(VersionText) + 1
                    If Len(NextVersion) < 2 Then NextVersion = Microsoft.VisualBasic.Right("00" & NextVersion, 2)
                    ArchiveFile = ArchiveFile & "(" & NextVersion & ")"
                End If
            End If

            EVENTNAME = ArchiveFile
        End If

        ' The new name is appended after the LoadList1 items and selected; this is the extra item
        ' that Combo1_Click, Combo1_Drop and List1_Click remove.
        Combo1.Items.Add(EVENTNAME)
        Combo1.SelectedIndex = Combo1.Items.Count - 1
        FileSaved = True
        Me.Cursor = Input.Cursors.Wait
        ' SaveArchive clears FileSaved when the user declines to overwrite; the name is then
        ' restored to its value before versioning.
        SaveArchive()
        If Not EASYTUTORIAL And (FileSaved) Then
            MESSAGEACTIVE = True
            Reply = MsgBox(EVENTNAME & " Saved.", vbOKOnly, "ARCHIVE")
        End If
        If Not FileSaved Then
            EVENTNAME = SavedName
            ArchiveFile = EVENTNAME
        End If
        RogaineID.NewTitle = EVENTNAME
        FileSaved = False : CloseForm()
        SUBMESSAGE = "Save_As. Initialise"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Form_Deactivate()
        CloseForm()
    End Sub
    Private Sub CloseForm()
        Me.Close()
    End Sub
    Sub SaveEventName()
        CallingForm.UIChange(3)

    End Sub
    ''' <summary>
    ''' Saves under whatever the combo text holds, with no versioning; an empty text does nothing.
    ''' </summary>
    Private Sub CommandSave()
        If ERRORTRAP Then On Error Resume Next
        Dim ComboText As String
        ComboText = Combo1.Text : If ComboText = "" Then Exit Sub

        ArchiveFile = ComboText
        FileSaved = True
        Me.Cursor = Input.Cursors.Wait
        SaveArchive()
        ' The confirmation shows only when SaveArchive wrote the file.
        If FileSaved Then MESSAGEACTIVE = True : Reply = MsgBox(EVENTNAME & " Saved.", vbOKOnly, "ARCHIVE")
        SUBMESSAGE = "Save_As.CommandSave"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds SaveList from the event's files and writes it to PARENTPATH\Archive\EVENTNAME.ach,
    ''' one list line per file line. EVENTNAME takes ArchiveFile first and reverts to PrevName if
    ''' the user declines to overwrite.
    ''' </summary>
    Private Sub SaveArchive()
        If ERRORTRAP Then On Error Resume Next
        Dim BYTEA As String, Byte2 As String, BYTEB As Integer, BYTEC As String, FolderName As String
        Dim BYTEE As Integer, BYTEA64 As Long, PrevName As String

        If DISPLAYOBJECT IsNot Nothing Then DISPLAYOBJECT.SaveDisplaySettings()
        PrevName = EVENTNAME
        EVENTNAME = ArchiveFile
        Combo1.Text = EVENTNAME
        ReDim SaveList(0)
        BYTEA = PARENTPATH & "\Archive\" & EVENTNAME & ".ach"
        Byte2 = Dir(BYTEA, FileAttribute.Normal)
        ' An existing archive with the same name, compared ignoring case, needs confirmation,
        ' except 'easyback', which is overwritten without asking.
        If UCase(Byte2) = UCase(EVENTNAME & ".ach") And UCase(EVENTNAME) <> UCase("easyback") Then
            MESSAGEACTIVE = True
            Reply = MsgBox(EVENTNAME & ".ach already exists. Do you want to over-write it?",
                             vbYesNo, "FILE OVER_WRITE")
            If Reply = vbNo Then
                FileSaved = False
                EVENTNAME = PrevName
                Me.Cursor = Input.Cursors.Arrow
                Exit Sub
            End If

        End If

        ' Slot 0 stays empty. The parent folder's own files go under '@@CurDir@@', which
        ' CreateOneFile maps back to PARENTPATH itself.
        ReDim SaveList(UBound(SaveList) + 1)
        SaveList(UBound(SaveList)) = "@@CurDir@@"
        DirPath = PARENTPATH
        Label1.Visibility = Windows.Visibility.Visible : Label2.Visibility = Windows.Visibility.Visible
        Label2.Content = "PARENT Directory"
        ' Fixed files come first, each read from DirPath; FileToSaveList skips any that do not
        ' exist.
        NameOfFile = "TagNums.txt" : FileToSaveList()
        NameOfFile = "PunchNums.txt" : FileToSaveList()
        NameOfFile = "Categories.txt" : FileToSaveList()
        NameOfFile = "TagTeams.txt" : FileToSaveList()
        NameOfFile = "Reader_Settings.txt" : FileToSaveList()
        SPEAK("Start")
        ' Adds other parent-folder files whose upper-cased names contain OPTIONS, or contain both
        ' _LOG and .TXT, since And binds tighter than Or; FileToSaveList still keeps only .txt and
        ' .raw files.
        For Each foundfile As String In Directory.GetFiles(PARENTPATH)
            BYTEA = foundfile
            BYTEB = InStrRev(foundfile, "\")
            BYTEA = Microsoft.VisualBasic.Right(foundfile, Len(foundfile) - BYTEB)
            BYTEC = UCase(BYTEA)
            If InStr(1, BYTEC, "OPTIONS", vbTextCompare) <> 0 Or InStr(1, BYTEC, "_LOG", vbTextCompare) <> 0 And
                        InStr(1, BYTEC, ".TXT", vbTextCompare) <> 0 Then
                NameOfFile = BYTEA
                BYTEA = "" : BYTEC = ""
                ' Keeps what follows the last backslash; BYTEA already holds the bare name, so the
                ' whole name is kept.
                While Len(NameOfFile) <> 0
                    BYTEC = Microsoft.VisualBasic.Right(NameOfFile, 1)
                    If BYTEC <> "\" Then
                        BYTEA = BYTEC & BYTEA
                        NameOfFile = Microsoft.VisualBasic.Left(NameOfFile, Len(NameOfFile) - 1)
                    Else : Exit While
                    End If
                End While
                NameOfFile = BYTEA
                If NameOfFile <> "" Then FileToSaveList()

            End If
        Next

        ' Each direct subfolder whose name starts with COURSE, SCOREDTAGS, RAWTAGS, RAWPUNCHES or
        ' TEAMDATA, ignoring case, becomes its own '@@name@@' section holding its .txt and .raw
        ' files; nested folders are not visited.
        For Each FolderPath As String In FileIO.FileSystem.GetDirectories(PARENTPATH)
            BYTEB = InStrRev(FolderPath, "\")
            FolderName = Microsoft.VisualBasic.Right(FolderPath, Len(FolderPath) - BYTEB)
            If UCase(Microsoft.VisualBasic.Left(FolderName, 6)) = "COURSE" Then
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = "@@" & FolderName & "@@"
                DirPath = PARENTPATH & "\" & FolderName
                Label2.Content = FolderName
                ' DoEvents lets the label show the folder name while its files are read.
                RogaineID.DoEvents()
                For Each FoundFile As String In Directory.GetFiles(DirPath)
                    BYTEA = FoundFile : BYTEB = InStrRev(FoundFile, "\")
                    NameOfFile = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTEB)
                    FileToSaveList()
                Next
                SPEAK("Start")
            End If
            If UCase(Microsoft.VisualBasic.Left(FolderName, 10)) = "SCOREDTAGS" Then
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = "@@" & FolderName & "@@"
                DirPath = PARENTPATH & "\" & FolderName
                Label2.Content = FolderName
                RogaineID.DoEvents()
                For Each FoundFile As String In Directory.GetFiles(DirPath)
                    BYTEA = FoundFile : BYTEB = InStrRev(FoundFile, "\")
                    NameOfFile = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTEB)
                    FileToSaveList()
                Next
                SPEAK("Start")
            End If

            If UCase(Microsoft.VisualBasic.Left(FolderName, 7)) = "RAWTAGS" Then
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = "@@" & FolderName & "@@"
                DirPath = PARENTPATH & "\" & FolderName
                Label2.Content = FolderName
                RogaineID.DoEvents()
                For Each FoundFile As String In Directory.GetFiles(DirPath)
                    BYTEA = FoundFile : BYTEB = InStrRev(FoundFile, "\")
                    NameOfFile = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTEB)
                    FileToSaveList()
                Next
                SPEAK("Start")
            End If
            If UCase(Microsoft.VisualBasic.Left(FolderName, 10)) = "RAWPUNCHES" Then
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = "@@" & FolderName & "@@"
                DirPath = PARENTPATH & "\" & FolderName
                Label2.Content = FolderName
                RogaineID.DoEvents()
                For Each FoundFile As String In Directory.GetFiles(DirPath)
                    BYTEA = FoundFile : BYTEB = InStrRev(FoundFile, "\")
                    NameOfFile = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTEB)
                    FileToSaveList()
                Next
                SPEAK("Start")

            End If
            If UCase(Microsoft.VisualBasic.Left(FolderName, 8)) = "TEAMDATA" Then
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = "@@" & FolderName & "@@"
                DirPath = PARENTPATH & "\" & FolderName
                Label2.Content = FolderName
                RogaineID.DoEvents()
                For Each FoundFile As String In Directory.GetFiles(DirPath)
                    BYTEA = FoundFile : BYTEB = InStrRev(FoundFile, "\")
                    NameOfFile = Microsoft.VisualBasic.Right(FoundFile, Len(FoundFile) - BYTEB)
                    FileToSaveList()
                Next
                SPEAK("Start")
            End If
        Next


        Label2.Content = "Saving - - " : RogaineID.DoEvents()
        ' Creates the Archive folder on the first save.
        DIRNAME = "Archive" : DoesDirectoryExist()
        If Not DIREXISTS Then
            DUMMYLINE = PARENTPATH & "\Archive" : My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
        End If
        ' Writes from index 1, skipping the unused slot 0; each Print carries its own vbCrLf, so
        ' each list entry becomes one line.
        BYTEE = FreeFile()
        FileOpen(BYTEE, PARENTPATH & "\Archive\" & EVENTNAME & ".ach", OpenMode.Output)
        For BYTEA64 = 1 To UBound(SaveList)
            Print(BYTEE, (SaveList(BYTEA64) & vbCrLf))
        Next
        FileClose(BYTEE)
        Label1.Content = "FINISHED" : Label2.Content = "SAVED" : RogaineID.DoEvents()


        SPEAK("ding")


        ' Sends UIChange code 3, through SaveEventName, and then code 4 to CallingForm before
        ' closing this window.
        SaveEventName()
        CallingForm.UIChange(4)


        Me.Cursor = Input.Cursors.Arrow
        CloseForm()
        SUBMESSAGE = "Save_As.SaveArchive"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Loads the archive named by the combo text, plus the List1 version when that list is shown.
    ''' After confirmation it reads the file into SaveList, deletes the current event through
    ''' DeleteEvent, and recreates each folder section with CreateTheFiles.
    ''' </summary>
    Sub CommandLoad()
        If ERRORTRAP Then On Error Resume Next
        Dim ComboText As String, ListText As String, BYTEL As Long, BYTEM As String, BYTEC As Integer
        Dim ArchivePath As String, ArchiveFound As Boolean, FileNumber As Integer
        If Combo1.Text = "" Then Exit Sub

        ComboText = Combo1.Text
        ' The base name is cut at '(', trimmed, and the chosen version appended: 'aaa (Multiple
        ' versions...)' with '(03)' gives 'aaa(03)', and with '(none)' just 'aaa'.
        If List1.Visibility = Windows.Visibility.Visible Then
            BYTEC = InStr(1, ComboText, "(", vbBinaryCompare)
            If BYTEC <> 0 Then ComboText = Microsoft.VisualBasic.Left(ComboText, BYTEC - 1)
            ComboText = Microsoft.VisualBasic.Trim(ComboText)
            ListText = List1.SelectedItem.ToString
            If ListText = "(none)" Then ListText = ""
            ComboText = ComboText & ListText
        End If
        ' The EasyLoad caller loads the archive named by EVENTNAME, whatever the combo shows.
        If FORMINUSE = "EasyLoad" Then ComboText = EVENTNAME
        ArchivePath = PARENTPATH & "\Archive\" & ComboText & ".ach"

        ' A missing archive ends the load before anything is deleted.
        ArchiveFound = My.Computer.FileSystem.FileExists(ArchivePath)
        If Not ArchiveFound Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Event " & ComboText & ".ach does not exist.", vbOKOnly, "FILE NOT FOUND") : Exit Sub
        End If

        If Not EASYTUTORIAL Then
            Me.Cursor = Input.Cursors.Wait

            MESSAGEACTIVE = True
            Reply = MsgBox("This will erase the existing event." & vbCrLf & "It may take some time - - please wait." & vbCrLf & "Continue with load?",
                               vbYesNo, "EVENT OVER_WRITE")
            If Reply = vbNo Then Me.Cursor = Input.Cursors.Arrow : Exit Sub
            Label2.Content = " Deleting files ..." : Label1.Visibility = Windows.Visibility.Visible : Label2.Visibility = Windows.Visibility.Visible
        End If
        Me.Cursor = Input.Cursors.Wait : RogaineID.DoEvents()
        LoadFile = ArchivePath
        LoadFlag = ArchiveFound
        ' Lines are stored from index 1 on, matching the layout SaveArchive writes.
        ReDim SaveList(0)
        If LoadFlag Then
            FileNumber = FreeFile()
            FileOpen(FileNumber, LoadFile, OpenMode.Input)
            While Not EOF(FileNumber)
                ListText = LineInput(FileNumber)
                ReDim Preserve SaveList(UBound(SaveList) + 1)
                SaveList(UBound(SaveList)) = ListText
            End While
            FileClose(FileNumber)
        End If
        ' Fewer than two lines cannot hold both a folder marker and a file marker, so the archive
        ' is refused before DeleteEvent runs.
        If UBound(SaveList) < 2 Then
            MESSAGEACTIVE = True
            MsgBox("The archive file is empty. Can't load it.") : CloseForm()
            Me.Cursor = Input.Cursors.Arrow
            Exit Sub
        End If
        ' From here the existing event files are gone, and the sections of SaveList are rebuilt in
        ' order.
        DeleteEvent()
        EVENTNAME = ComboText
        Label2.Content = " Reconstructing files ..."
        LoadStart = 1
        Do
            ' SaveList(LoadStart) is expected to be a '@@name@@' line; cutting two characters from
            ' each end gives 'CurDir' or a folder name.
            BYTEM = SaveList(LoadStart)
            NameOfDirectory = Microsoft.VisualBasic.Right(BYTEM,
                                                             Len(BYTEM) - 2) 'Remove leading "@@"
            NameOfDirectory = Microsoft.VisualBasic.Left(NameOfDirectory, Len(NameOfDirectory) - 2) 'Remove @@
            LoadStart = LoadStart + 1

            ' The section ends just before the next '@@' line, or at the last line.
            LoadEnd = UBound(SaveList)
            For BYTEL = LoadStart To LoadEnd
                If Microsoft.VisualBasic.Left(SaveList(BYTEL), 2) = "@@" Then
                    LoadEnd = BYTEL - 1 : Exit For
                End If
            Next

            Label2.Content = NameOfDirectory
            Label1.Visibility = Windows.Visibility.Visible : Label2.Visibility = Windows.Visibility.Visible : RogaineID.DoEvents()

            CreateTheFiles()
            ' An empty section leaves LoadEnd = LoadStart - 1, so LoadStart already points at the
            ' next marker and needs no advance.
            If Not FolderEmpty Then LoadStart = LoadEnd + 1
            ' The loop ends once a section reaches the last line of the list.
            If LoadEnd = UBound(SaveList) Then Exit Do
            SPEAK("Start")

        Loop
        SaveEventName()
        SPEAK("DING")


        Me.Cursor = Input.Cursors.Arrow
        CallingForm.UIChange(2)
        SUBMESSAGE = "Save_As.CommandLoad"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Appends one file to SaveList as a '&lt;&lt;name&gt;&gt;' line followed by its lines, reading
    ''' NameOfFile from DirPath; the caller sets both fields.
    ''' </summary>
    Private Sub FileToSaveList()
        'writes the file's lines to the save list
        If ERRORTRAP Then On Error Resume Next
        Dim Line As String, FilePath As String, FoundName As String
        ' Only .txt and .raw files, ignoring case, are archived.
        If UCase(Microsoft.VisualBasic.Right(NameOfFile, 4)) <> ".TXT" And UCase(Microsoft.VisualBasic.Right(NameOfFile, 4)) <> ".RAW" Then Exit Sub

        FilePath = DirPath & "\" & NameOfFile : FoundName = Dir(FilePath, vbNormal)


        ' Dir returns the name only when the file exists, so a missing file adds nothing, not even
        ' its header.
        If UCase(NameOfFile) <> UCase(FoundName) Then Exit Sub


        ReDim Preserve SaveList(UBound(SaveList) + 1)
        SaveList(UBound(SaveList)) = "<<" & NameOfFile & ">>"
        READFILENUMBER = FreeFile()
        FileOpen(READFILENUMBER, FilePath, OpenMode.Input)
        While Not (EOF(READFILENUMBER))
            Line = LineInput(READFILENUMBER) : ReDim Preserve SaveList(UBound(SaveList) + 1)
            SaveList(UBound(SaveList)) = Line

        End While
        FileClose(READFILENUMBER)

        SUBMESSAGE = "Save_As.FileToSaveList"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub CreateTheFiles()
        If ERRORTRAP Then On Error Resume Next
        Dim BYTEG As Integer, BYTEA As String, BYTEA64 As Long
        Label2.Content = NameOfDirectory
        FileStart = LoadStart
        Do
            If FileStart > UBound(SaveList) Then Exit Do
            BYTEA = SaveList(FileStart)
            'in the above "<<filename>>" is seeked, and upon finding it, 
            'the file name is extracted from between "<<" AND ">>"
            NameOfFile = Microsoft.VisualBasic.Right(BYTEA, Len(BYTEA) - 2)
            ' The name runs from the third character up to the last '>>'. A line with no '>>',
            ' such as a '@@' marker in an empty section, sets FolderEmpty and ends the loop.
            BYTEG = Val(InStrRev(NameOfFile, ">>", -1, vbBinaryCompare)) : FolderEmpty = False
            If BYTEG = 0 Then FolderEmpty = True : Exit Do
            NameOfFile = Microsoft.VisualBasic.Left(NameOfFile, BYTEG - 1)
            FileStart = FileStart + 1 : FileEnd = LoadEnd
            ' A header directly followed by another header gives FileEnd < FileStart, and
            ' CreateOneFile then writes nothing for it.
            For BYTEA64 = FileStart To FileEnd
                If Microsoft.VisualBasic.Left(SaveList(BYTEA64), 2) = "<<" Then
                    FileEnd = BYTEA64 - 1 : Exit For
                End If
            Next
            'The above re-assembles the name of the file that is to be created in NameOFFile, then searches all list 
            'items after it until:
            'either another "<<" is found, in which case list setting that precedes it is the end of the current file
            'Or All of the remaining lines have been read
            CreateOneFile()
            FileStart = FileEnd + 1 'go to next set of lines to pick up the next file

        Loop Until FileEnd = LoadEnd 'There are still files to be created, so keep grabbing them
        SUBMESSAGE = "Save_As.CreateTheFiles"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Writes SaveList lines FileStart..FileEnd to NameOfFile inside the folder named by
    ''' NameOfDirectory, where 'CurDir' means PARENTPATH itself, and creates the folder when
    ''' missing. Output mode replaces any existing file of that name.
    ''' </summary>
    Private Sub CreateOneFile()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Long, Line As String, DirPart As String, FilePath As String
        DirPart = "\" & NameOfDirectory & "\"
        If DirPart = "\CurDir\" Then
            DirPart = "\"
        Else  'test if directory exists, if not create it
            ' Folder and file paths are both checked with IsInsideParent, so a name containing
            ' '..' that resolves outside PARENTPATH is skipped, not written.
            If Not IsInsideParent(PARENTPATH & DirPart) Then Exit Sub
            DIRNAME = NameOfDirectory : DoesDirectoryExist()
            If Not DIREXISTS Then

                DUMMYLINE = PARENTPATH & "\" & NameOfDirectory
                My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
            End If
        End If
        WRITEFILENUMBER = FreeFile()
        ' An empty range creates no file at all, not even an empty one.
        If FileEnd < FileStart Then Exit Sub
        FilePath = PARENTPATH & DirPart & NameOfFile
        If Not IsInsideParent(FilePath) Then Exit Sub
        FileOpen(WRITEFILENUMBER, FilePath, OpenMode.Output)
        If FileEnd >= FileStart Then
            For I = FileStart To FileEnd
                Line = SaveList(I)
                Print(WRITEFILENUMBER, Line & vbCrLf)
            Next

        End If
        FileClose(WRITEFILENUMBER)
        SUBMESSAGE = "Save_As.CreateOneFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' True when TargetPath, made absolute with '.' and '..' resolved, begins with PARENTPATH plus
    ''' a backslash, ignoring case. The trailing backslash stops a sibling folder whose name merely
    ''' starts with the parent's name from matching. Any exception from GetFullPath, such as for an
    ''' invalid path, counts as outside.
    ''' </summary>
    Private Function IsInsideParent(TargetPath As String) As Boolean
        Try
            Dim BasePath As String = Path.GetFullPath(PARENTPATH & "\")
            Dim FullTarget As String = Path.GetFullPath(TargetPath)
            Return FullTarget.StartsWith(BasePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closing the window by any route sends UIChange(2) to CallingForm.
    ''' </summary>
    Private Sub Form_UnloadHandler(sender As Object, e As EventArgs) Handles Me.Closed
        CallingForm.UIChange(2)
    End Sub
    ''' <summary>
    ''' Closes every window named WPFDisplay, then sends UIChange(1) to CallingForm.
    ''' </summary>
    Private Sub ResetRogaineID()
        For Each entry In System.Windows.Application.Current.Windows
            If (entry.Name = "WPFDisplay") Then
                entry.close()
            End If
        Next entry
        CallingForm.UIChange(1)

    End Sub
    ''' <summary>
    ''' Turns ExistingList into the combo list in three passes. The first is an insertion sort into
    ''' a comma-separated string. The second merges versions sharing a base name into entries such
    ''' as 'aaa(none)(01)(03)'. The third stores each entry in SortedList and adds its display text
    ''' to Combo1.
    ''' </summary>
    Private Sub LoadList1()
        'ExistingList contains all of the archive files that have been saved, one after another
        'xddd,aaa(03),aaa(01),aaa(02),ali,abb,fred(01) 
        'Need to parse this to generate a new listing sorted by order of letter and number
        'step 1: parse into events with multiple versions (ie xddd being one event)
        'need to be able to look for xddd( and remove the commas and the (03) etc text

        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer, J As Integer, K As Integer
        Dim TempSaveList As String, SortedText As String, ThisEntry As String
        Dim InSorted As Boolean, FirstChar As String, SecondChar As String, MultiName As String
        ' Clearing the combo makes item indexes start at 0, in step with SortedList.
        Combo1.Items.Clear() : TempSaveList = "" : NumArchives = 0

        For I = 1 To UBound(ExistingList)
            ThisEntry = ExistingList(I)
            InSorted = False : SortedText = ""
            ' Walks the sorted items until ThisEntry belongs before one; SortedText collects the
            ' items passed, and running off the end appends ThisEntry.
            Do
                J = InStr(1, TempSaveList, ",", vbBinaryCompare)
                If J = 0 Then TempSaveList = SortedText & ThisEntry & "," : Exit Do
                MultiName = Microsoft.VisualBasic.Left(TempSaveList, J)
                TempSaveList = Microsoft.VisualBasic.Right(TempSaveList, Len(TempSaveList) - J)
                K = 1
                Do
                    ' Compares characters ignoring case; a missing character becomes Chr(0), which
                    ' sorts first, so 'ab' goes before 'abc'. Reaching '(' in ThisEntry while the
                    ' two are still equal also places it in front, so 'aaa(03)' goes before an
                    ' 'aaa(01)' that arrived earlier.
                    FirstChar = Microsoft.VisualBasic.Mid(ThisEntry, K, 1) : SecondChar = Microsoft.VisualBasic.Mid(MultiName, K, 1)
                    K = K + 1
                    If FirstChar = "" Then FirstChar = Chr(0)
                    If SecondChar = "" Then SecondChar = Chr(0)
                    If Asc(UCase(FirstChar)) < Asc(UCase(SecondChar)) Or FirstChar = "(" Then TempSaveList = SortedText & ThisEntry & "," & MultiName & TempSaveList : InSorted = True : Exit Do
                Loop Until Asc(UCase(FirstChar)) > Asc(UCase(SecondChar)) Or SecondChar = "("
                If InSorted Then Exit Do
                SortedText = SortedText & MultiName
            Loop Until InSorted
        Next I

        'TempSaveList: A comma separated list of every archive, in order.
        SortedText = "" : ReDim SortedList(0)

        ' Each item absorbs the following items whose text up to the first '(' matches its base.
        ' 'aaa,aaa(01),aaa(03),ali,' becomes 'aaa(none)(01)(03)' and 'ali'; a bare name turns into
        ' 'name(none)' once a version joins it.
        Do
            J = InStr(1, TempSaveList, ",", vbBinaryCompare)
            If J = 0 Or J = 1 Then Exit Do
            ThisEntry = Microsoft.VisualBasic.Left(TempSaveList, J - 1)
            TempSaveList = Microsoft.VisualBasic.Right(TempSaveList, Len(TempSaveList) - J)
            ' The temporary '(' lets a bare name match its versions by prefix; it is removed again
            ' when nothing joins.
            If InStr(1, ThisEntry, "(") = 0 Then ThisEntry = ThisEntry & "(" ' Add "(" to end
            Do
                J = InStr(1, TempSaveList, "(", vbBinaryCompare)
                If J = 0 Then Exit Do
                FirstChar = Microsoft.VisualBasic.Left(TempSaveList, J)
                If InStr(1, ThisEntry, FirstChar) = 1 Then
                    If Microsoft.VisualBasic.Right(ThisEntry, 1) = "(" Then
                        ThisEntry = Microsoft.VisualBasic.Left(ThisEntry, Len(ThisEntry) - 1)
                        ThisEntry = ThisEntry & "(none)"
                    End If
                    K = InStr(1, TempSaveList, ",")
                    FirstChar = Microsoft.VisualBasic.Mid(TempSaveList, J, K - J)
                    ThisEntry = ThisEntry & FirstChar
                    TempSaveList = Microsoft.VisualBasic.Right(TempSaveList, Len(TempSaveList) - K)
                Else : Exit Do
                End If
            Loop
            If Microsoft.VisualBasic.Right(ThisEntry, 1) = "(" Then ThisEntry = Microsoft.VisualBasic.Left(ThisEntry, Len(ThisEntry) - 1)
            SortedText = SortedText & ThisEntry & ","
        Loop
        SecondChar = ""
        'Step 2, parse sortedlist one item at a time to load combo, and check versions to remove
        'duplicates from list.
        Do
            ' Entry i goes into SortedList(i), and the array then grows by one, leaving an empty
            ' last slot. An entry containing a second '(' is shown as 'base (Multiple
            ' versions...)', and its 'base(' prefix is kept in SecondChar.
            J = InStr(1, SortedText, ",", vbBinaryCompare)
            If J = 0 Or J = 1 Then Exit Do
            FirstChar = Microsoft.VisualBasic.Left(SortedText, J - 1)
            SortedText = Microsoft.VisualBasic.Right(SortedText, Len(SortedText) - J)
            Me.SortedList(UBound(Me.SortedList)) = FirstChar
            ' ListPlace marks the entry equal to EVENTNAME. It is moved later to the latest
            ' multi-version entry whose 'base(' prefix EVENTNAME contains.
            If UCase(FirstChar) = UCase(EVENTNAME) Then ListPlace = UBound(Me.SortedList)
            ReDim Preserve Me.SortedList(UBound(Me.SortedList) + 1)
            J = InStr(1, FirstChar, "(")
            If J <> 0 Then
                K = InStr(J + 1, FirstChar, "(")
                If K <> 0 Then
                    SecondChar = Microsoft.VisualBasic.Left(FirstChar, J)
                    FirstChar = Microsoft.VisualBasic.Left(FirstChar, J - 1) & " (Multiple versions...)"
                End If
            End If
            Combo1.Items.Add(FirstChar)
            NumArchives = NumArchives + 1
            Combo1.Text = "Find an archive..."

            If InStr(1, EVENTNAME, SecondChar) <> 0 And SecondChar <> "" Then
                ListPlace = UBound(Me.SortedList)
            End If
        Loop
        SUBMESSAGE = "Save_As.LoadList1"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List1_ClickHandler() Handles List1.PreviewMouseLeftButtonUp
        List1_Click()

    End Sub
    ''' <summary>
    ''' Builds the combo text from the base of the remembered combo item plus the chosen version:
    ''' 'aaa (Multiple versions...)' with '(01)' gives 'aaa(01)', and with '(none)' gives 'aaa'.
    ''' </summary>
    Private Sub List1_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim Namefound As String, TempText As String, I As Integer
        If SavedIndex = -1 Then Exit Sub
        Namefound = Combo1.Items(SavedIndex).ToString
        I = InStr(1, Namefound, "(", vbBinaryCompare)
        ' Cutting at I - 2 also drops the space before '('.
        If I >= 2 Then Namefound = Microsoft.VisualBasic.Left(Namefound, I - 2)
        ' Removes the extra appended item so the combo again matches SortedList.
        If Combo1.Items.Count > UBound(SortedList) Then Combo1.Items.RemoveAt(Combo1.Items.Count - 1)
        TempText = List1.SelectedItem.ToString
        If TempText = "(none)" Then TempText = ""
        Combo1.Text = Namefound & TempText

        SUBMESSAGE = "Save_As.List1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub StartReader()

    End Sub
    ''' <summary>
    ''' Height follows each size change only after Form_Load has finished.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then WidthChanged()
    End Sub
    Private Sub WidthChanged()
        Dim NewHeight As Double


        If FormJustLoaded Then
            ' Height follows the width scaled to the wide layout. At width 439 with DesiredWidth
            ' 439, or 540 with 540, both give 0.252 * 540 + 35 ≈ 171.1, so switching layouts
            ' changes the width but not the height.
            NewHeight = 0.252 * Me.Width * WideWidth / DesiredWidth + 35
            Me.Height = NewHeight

        End If
    End Sub
    ''' <summary>
    ''' Scales the window by the wide/normal ratio when DesiredWidth moves between NormalWidth and
    ''' WideWidth, keeping any SCREENMAG factor; widening 658.5 gives 658.5 * 540 / 439 ≈ 810.
    ''' HoldWidth records the layout applied, so a repeat call with the same DesiredWidth leaves the
    ''' size alone.
    ''' </summary>
    Private Sub UpdateWidth()
        Dim NewWidth As Double
        NewWidth = Me.Width
        If HoldWidth > DesiredWidth Then NewWidth = (Me.Width * NormalWidth / WideWidth)
        If HoldWidth < DesiredWidth Then NewWidth = (Me.Width * WideWidth / NormalWidth)
        HoldWidth = DesiredWidth
        If NewWidth <> Me.Width Then Me.Width = NewWidth 'Because the shape is maintained by resizing in the Size Changed event
    End Sub

End Class
