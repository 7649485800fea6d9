' Copies scored tag files and raw tag files from the local event folder to every configured
' network folder, and gathers file and folder names into shared state. Each write routine saves
' PARENTPATH in HoldPath, walks a copy of NETWORKPATHS while pointing PARENTPATH at each network
' folder in turn, and puts PARENTPATH back afterwards. CheckPathOnNet treats a folder as online
' only when a marker file named after it exists in HoldPath, and RemoveNetsOnLine deletes that
' marker when the folder proves unreachable. CheckPathOnNet and RemoveNetsOnLine overwrite BYTE0
' and BYTE1, so callers must read those first. RootFind, FileFind, NetFindCourses and FindFilePATH
' fill LocalRootFiles, LocalFiles and BYTE0 for other routines to read.
Imports System.Drawing.Printing
Imports System.IO
Imports System.ComponentModel

Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Writes the scored file to "Course &lt;CURRENTCOURSE&gt;" and copies the local raw file to
    ''' "RawTags" in each online network folder; the scored name comes from BYTE0, the raw name from
    ''' BYTE1 and the file body from PrintTagLines.
    ''' </summary>
    Private Sub NetworkCourseScoredWrite()
        If ERRORTRAP Then On Error Resume Next

        If NetworkEnabled = False Then
            Exit Sub
        End If
        ' NETWORKPATHS is used from index 1, so an upper bound below 1 means no network folder is
        ' configured.
        If Microsoft.VisualBasic.UBound(NETWORKPATHS) < 1 Then
            Exit Sub
        End If
        If RESCOREALL = True Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait
        Label3.Content = "Network..."
        RogaineID.DoEvents()

        ' BYTE0 and BYTE1 are copied to locals here because CheckPathOnNet and RemoveNetsOnLine
        ' overwrite both inside the loop.
        Dim ScoredName As String = BYTE0
        Dim RawName As String = BYTE1

        'WRITE FILE TO NETWORK
        HoldPath = PARENTPATH
        ' The loop walks this copy rather than NETWORKPATHS; index 0 is left unset and unused.
        ReDim NetWorkHold(UBound(NETWORKPATHS))
        Dim NetIndex As Integer
        For NetIndex = 1 To UBound(NETWORKPATHS)
            NetWorkHold(NetIndex) = NETWORKPATHS(NetIndex)
        Next NetIndex

        For NetIndex = 1 To UBound(NetWorkHold)
            ' PARENTPATH is repointed so that CheckPathOnNet and RemoveNetsOnLine work on this
            ' network folder; it is restored from HoldPath after the loop.
            PARENTPATH = NetWorkHold(NetIndex)
            CheckPathOnNet()
            If PathIsOffLine = False Then 'the folder is on the network AND ONLINE
                Me.Cursor = System.Windows.Input.Cursors.Arrow
                RogaineID.DoEvents()
                ' The marker can exist while the folder is unreachable; deleting it makes later
                ' calls treat this folder as offline.
                If My.Computer.FileSystem.DirectoryExists(PARENTPATH) = False Then 'it has gone offline
                    RemoveNetsOnLine()
                    ' Only this folder is skipped, and the loop goes on to the next folder.
                    GoTo NEXTFOLDER1
                End If
                'Folders are saved to the Parentfolder network
                DIRNAME = "RawTags"
                DoesDirectoryExist()
                If DIREXISTS = False Then 'create folder if necessary
                    DUMMYLINE = PARENTPATH & "\" & DIRNAME
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE) 'make the network RawTags folder
                    If Err.Number <> 0 Then 'it has gone offline or other error
                        RemoveNetsOnLine()
                        Err.Clear()
                        ' A failed CreateDirectory leaves the loop, so the remaining network
                        ' folders are not written on this call.
                        Exit For
                    End If
                End If

                'copy the tag course file to the network
                DIRNAME = "Course " & CURRENTCOURSE
                DoesDirectoryExist()
                If DIREXISTS = False Then 'create folder if necessary
                    DUMMYLINE = PARENTPATH & "\" & DIRNAME
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE) 'make the network course folder
                    If Err.Number <> 0 Then 'it has gone offline or other error
                        RemoveNetsOnLine()
                        Err.Clear()
                        Exit For
                    End If
                End If

                'WRITE RAW & SCORED FILE TO NETWORK
                THISFILENAME = DIRNAME & "\" & ScoredName & ".txt"
                WRITEFILENUMBER = FreeFile()
                FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Output)
                For I = 1 To UBound(PrintTagLines) - 1
                    Print(WRITEFILENUMBER, PrintTagLines(I) & vbNewLine)
                Next

                FileClose(WRITEFILENUMBER)
                ' When ERRORTRAP is set, an error from FileOpen or any Print stays in Err until
                ' cleared, so this single check after FileClose reports a failure from any of
                ' them.
                If Err.Number <> 0 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Could not write " & ScoredName & ".txt to " & PARENTPATH & "\" & DIRNAME & vbCrLf & "Make sure that network computers have write access to this Folder," & vbCrLf & "and then re-score this Tag.", vbCritical, "NETWORK FILE CREATION ERROR")
                    Err.Clear()
                End If

                'COPY RAW FILE TO NETWORK
                Dim FirstPart As String = Strings.Left(RawName, 7)
                Dim SecondPart As String = Right(RawName, 4)
                ' Only the first 7 and last 4 characters are kept, joined by a space:
                ' "ABCDEFGHWXYZ" becomes "ABCDEFG WXYZ".
                RawName = FirstPart & " " & SecondPart
                ' The source is taken from the local folder in HoldPath, while the target uses the
                ' network folder now in PARENTPATH.
                Dim SRCERAW As String = HoldPath & "\RawTags\" & RawName & ".raw"
                Dim TARGETPATH As String = PARENTPATH & "\RawTags\"
                ' An existing raw file on the network folder is left as it is and is not
                ' overwritten.
                If FileIO.FileSystem.FileExists(TARGETPATH & RawName & ".raw") = False Then 'check for duplicate, which occurs when hacking tagdata.txt only
                    FileIO.FileSystem.CopyFile(SRCERAW, TARGETPATH & RawName & ".raw")
                    If Err.Number <> 0 Then
                        MESSAGEACTIVE = True
                        Reply = MsgBox("Could not write " & RawName & ".raw to " & HoldPath & "\RawTags." & vbCrLf & "Make sure that network computers have write access to this Folder," & vbCrLf & "and then re-score this Tag.", vbCritical, "NETWORK FILE COPY ERROR")
                        Err.Clear()
                    End If
                End If
                Me.Cursor = System.Windows.Input.Cursors.Wait
                RogaineID.DoEvents()
            End If
' Target of the GoTo above, so only the current network folder is skipped.
NEXTFOLDER1:
        Next NetIndex

        '==============================================================================
        'reset all
        PARENTPATH = HoldPath
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        Label3.Content = ""
        RogaineID.DoEvents()

        ' SUBMESSAGE names this routine so that ADDtoLOG can tell where a trapped error came from.
        SUBMESSAGE = "ReadTags.NetworkCourseScoredWrite"

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes only the scored file, into the combined course folder "Course
    ''' &lt;COMBOCOURSENAME&gt;", with CURRENTCOURSE in brackets in the name: ScoredName "T12" on
    ''' course 3 gives "T12(3).txt".
    ''' </summary>
    Private Sub NetworkComboScoredWrite()

        If ERRORTRAP Then On Error Resume Next

        If NetworkEnabled = False Then
            Exit Sub
        End If
        If Microsoft.VisualBasic.UBound(NETWORKPATHS) < 1 Then
            Exit Sub
        End If
        If RESCOREALL = True Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait
        Label3.Content = "Network..."
        RogaineID.DoEvents()

        Dim ScoredName As String = BYTE0

        'WRITE FILE TO NETWORK
        HoldPath = PARENTPATH
        ReDim NetWorkHold(UBound(NETWORKPATHS))
        Dim NetIndex As Integer
        For NetIndex = 1 To UBound(NETWORKPATHS)
            NetWorkHold(NetIndex) = NETWORKPATHS(NetIndex)
        Next NetIndex
        ' DIRNAME is set once, before the loop, and the same folder name is used for every network
        ' folder.
        DIRNAME = "Course " & COMBOCOURSENAME
        For NetIndex = 1 To UBound(NetWorkHold)
            PARENTPATH = NetWorkHold(NetIndex)
            CheckPathOnNet()
            If PathIsOffLine = False Then 'the folder is on the network AND ONLINE
                Me.Cursor = System.Windows.Input.Cursors.Arrow
                RogaineID.DoEvents()
                If My.Computer.FileSystem.DirectoryExists(PARENTPATH) = False Then 'it has gone offline
                    RemoveNetsOnLine()
                    ' Skips only this network folder, the same effect as the GoTo in the other
                    ' write routines.
                    Continue For
                End If
                DoesDirectoryExist()
                If DIREXISTS = False Then 'create folder if necessary
                    DUMMYLINE = PARENTPATH & "\" & DIRNAME
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE) 'make the network course folder
                    If Err.Number <> 0 Then 'it has gone offline or other error
                        RemoveNetsOnLine()
                        Err.Clear()
                        ' As in NetworkCourseScoredWrite, a failed CreateDirectory ends the whole
                        ' loop.
                        Exit For
                    End If
                End If

                THISFILENAME = DIRNAME & "\" & ScoredName & "(" & CURRENTCOURSE & ").txt"
                WRITEFILENUMBER = FreeFile()
                FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Output)
                For I = 1 To UBound(PrintTagLines) - 1
                    Print(WRITEFILENUMBER, PrintTagLines(I) & vbNewLine)
                Next

                FileClose(WRITEFILENUMBER)
                If Err.Number <> 0 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Could not write " & ScoredName & "(" & CURRENTCOURSE & ").txt" & " to " & PARENTPATH & "\" & DIRNAME & vbCrLf & "Make sure that network computers have write access to this Folder," & vbCrLf & "and then re-score this Tag.", vbCritical, "NETWORK FILE CREATION ERROR")
                    Err.Clear()
                End If

                Me.Cursor = System.Windows.Input.Cursors.Wait
                RogaineID.DoEvents()

            End If
        Next NetIndex

        '========================================================================================================================
        'reset all
        PARENTPATH = HoldPath
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        Label3.Content = ""
        RogaineID.DoEvents()

        SUBMESSAGE = "ReadTags.NetworkComboScoredWrite"

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Writes the scored file named by THISFILENAME, which the caller sets including its
    ''' "ScoredTags\" prefix, into "ScoredTags" on each online network folder.
    ''' </summary>
    Private Sub NetworkScoredWrite()
        If ERRORTRAP Then On Error Resume Next
        If NetworkEnabled = False Then
            Exit Sub
        End If
        If Microsoft.VisualBasic.UBound(NETWORKPATHS) < 1 Then
            Exit Sub
        End If
        If RESCOREALL = True Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait
        Label3.Content = "Network..."
        RogaineID.DoEvents()

        'WRITE FILE TO NETWORK
        HoldPath = PARENTPATH
        ReDim NetWorkHold(UBound(NETWORKPATHS))
        Dim NetIndex As Integer
        For NetIndex = 1 To UBound(NETWORKPATHS)
            NetWorkHold(NetIndex) = NETWORKPATHS(NetIndex)
        Next NetIndex

        'common to all.
        DIRNAME = "ScoredTags"

        For NetIndex = 1 To UBound(NetWorkHold)
            PARENTPATH = NetWorkHold(NetIndex)
            CheckPathOnNet()
            If PathIsOffLine = False Then 'the folder is on the network AND ONLINE
                Me.Cursor = System.Windows.Input.Cursors.Arrow
                RogaineID.DoEvents()

                If My.Computer.FileSystem.DirectoryExists(PARENTPATH) = False Then 'it has gone offline
                    RemoveNetsOnLine()
                    GoTo NEXTFOLDER2
                End If

                'Folders are saved to the Parentfolder network
                DoesDirectoryExist()
                If DIREXISTS = False Then 'create folder if necessary
                    DUMMYLINE = PARENTPATH & "\" & DIRNAME
                    My.Computer.FileSystem.CreateDirectory(DUMMYLINE) 'make the network course folder
                    If Err.Number <> 0 Then 'it has gone offline or other error
                        RemoveNetsOnLine()
                        Err.Clear()
                        ' Here a failed CreateDirectory skips only this network folder, unlike the
                        ' other two write routines, which leave the loop.
                        GoTo NEXTFOLDER2
                    End If
                End If

                ' fname is THISFILENAME without its folder prefix and is only used in the error
                ' message.
                Dim fname As String = Replace(THISFILENAME, "ScoredTags\", "", 1, -1, vbTextCompare)

                ' When DeleteNetworkEdit is set and the file is an "Edit" file, the network copy
                ' is deleted and nothing is written for this folder; 15 is the length of
                ' "ScoredTags\Edit".
                If DeleteNetworkEdit = True And Strings.Left(THISFILENAME, 15) = "ScoredTags\Edit" Then
                    'if already exists, delete it first, as may be written with a different name that will duplicate.
                    If My.Computer.FileSystem.FileExists(PARENTPATH & "\" & THISFILENAME) = True Then
                        My.Computer.FileSystem.DeleteFile(PARENTPATH & "\" & THISFILENAME)
                    End If
                    GoTo NEXTFOLDER2
                End If

                'WRITE SCORED FILE TO NETWORK
                WRITEFILENUMBER = FreeFile()
                FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Output)
                For I = 1 To UBound(PrintTagLines) - 1
                    Print(WRITEFILENUMBER, PrintTagLines(I) & vbNewLine)
                Next

                FileClose(WRITEFILENUMBER)
                If Err.Number <> 0 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Could not write " & fname & " to " & PARENTPATH & "\" & DIRNAME & vbCrLf & "Make sure that network computers have write access to this Folder," & vbCrLf & "and then re-score this Tag.", vbCritical, "NETWORK FILE CREATION ERROR")
                    Err.Clear()
                End If

                Me.Cursor = System.Windows.Input.Cursors.Wait
                RogaineID.DoEvents()
            End If
NEXTFOLDER2:
        Next NetIndex

        ' The delete request lasts for one call; it is cleared only when the routine gets past its
        ' early exits.
        DeleteNetworkEdit = False

        ' reset all
        PARENTPATH = HoldPath
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        Label3.Content = ""
        RogaineID.DoEvents()

        SUBMESSAGE = "ReadTags.NetworkScoredWrite"

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Sets PathIsOffLine to False only if the marker for PARENTPATH exists in HoldPath, so
    ''' HoldPath must be set before the call. "\\Server\Share\Event" becomes "__Server\Share\Event"
    ''' and is cut at the first backslash to "__Server", giving HoldPath\__Server.txt; "D:\Event"
    ''' gives "__D__". All shares on one server therefore share one marker.
    ''' </summary>
    Private Sub CheckPathOnNet()
        If ERRORTRAP Then On Error Resume Next
        PathIsOffLine = True
        Dim HoldFirst As Integer, HoldLast As String

        BYTE0 = PARENTPATH
        If InStr(BYTE0, "\\") <> 0 Then 'network path
            BYTE1 = Replace(BYTE0, "\\", "__", 1, -1, vbBinaryCompare)
        ElseIf InStr(BYTE0, ":") <> 0 Then 'local drive
            BYTE1 = "__" & Replace(BYTE0, ":", "__", 1, -1, vbBinaryCompare) 'add leading __ to identify as an add-on Pc
        Else
            BYTE1 = "UnknownComputer"
        End If
        ' Everything from the first backslash on is dropped so the result can be used as a file
        ' name.
        HoldFirst = InStr(BYTE1, "\") 'backslash is not allowed in file name
        If HoldFirst <> 0 Then
            BYTE1 = Strings.Left(BYTE1, HoldFirst - 1)
        End If
        HoldLast = HoldPath & "\" & BYTE1 & ".txt"

        Dim FILEEXIST As Boolean = FileIO.FileSystem.FileExists(HoldLast)
        If FILEEXIST = True Then
            PathIsOffLine = False
        End If

        SUBMESSAGE = "ReadTags.CheckPathOnNet"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Uses the same marker name as CheckPathOnNet, looks for it in HoldPath as CheckPathOnNet
    ''' does, and deletes it there.
    ''' </summary>
    Private Sub RemoveNetsOnLine()
        If ERRORTRAP Then On Error Resume Next

        ' Clearing PathIsOffLine here means this routine does not leave it set to True after
        ' running.
        PathIsOffLine = False 'set this first since this routine may be called from elsewhere.
        Dim FILEEXIST As Boolean = False
        Dim HoldFirst As Integer, FileSize As String

        'code folder name on computer (whether online or offline)
        BYTE0 = PARENTPATH
        If InStr(BYTE0, "\\") <> 0 Then 'network path
            BYTE1 = Replace(BYTE0, "\\", "__", 1, -1, vbBinaryCompare)
        ElseIf InStr(BYTE0, ":") <> 0 Then 'local drive
            BYTE1 = "__" & Replace(BYTE0, ":", "__", 1, -1, vbBinaryCompare) 'add leading __ to identify as an add-on Pc
        Else
            BYTE1 = "UnknownComputer"
        End If
        HoldFirst = InStr(BYTE1, "\") 'backslash is not allowed in file name
        If HoldFirst <> 0 Then
            BYTE1 = Strings.Left(BYTE1, HoldFirst - 1)
        End If
        ' FileSize holds the full path of the marker file in HoldPath.
        FileSize = HoldPath & "\" & BYTE1 & ".txt"

        FILEEXIST = FileIO.FileSystem.FileExists(FileSize)
        If FILEEXIST = True Then 'network file exists
            'NET BOOK IS OFFLINE, so Remove .txt from the book and this computer
            IO.File.SetAttributes(FileSize, IO.FileAttributes.Normal)
            FileIO.FileSystem.DeleteFile(FileSize)
        End If

        SUBMESSAGE = "ReadTags.RemoveNetsOnLine"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Scans the files directly inside folder BYTE1 and records those with an "AUTOTAG_" prefix,
    ''' one of the fixed settings names, or an extension starting with "XLS". Each match adds its
    ''' name and timestamp as a new column of LocalRootFiles, and names not yet in
    ''' RootFilesOnNetwork are appended to it and counted in RootFileCount.
    ''' </summary>
    Private Sub RootFind()

        If ERRORTRAP Then On Error Resume Next
        If Trim(BYTE1) = "" Then Exit Sub

        If FileIO.FileSystem.DirectoryExists(BYTE1) = False Then Exit Sub

        Dim CustomFileString, OriginalFileString, RootName As String
        Dim CurrentLocalDirectory, FileDateHold As String
        Dim SlashLocation As Integer
        Dim NewNum As Integer
        Dim NewFile As Boolean

        Dim filePaths() As String = System.IO.Directory.GetFiles(BYTE1)
        CurrentLocalDirectory = BYTE1
        OriginalFileString = ""

        For Each filePath As String In filePaths
            NewFile = False
            OriginalFileString = filePath 'includes path
            SlashLocation = InStrRev(OriginalFileString, "\")
            OriginalFileString = Right(OriginalFileString, Len(OriginalFileString) - SlashLocation)
            SlashLocation = InStrRev(OriginalFileString, ".")
            ' RootName is the first three letters of the extension, upper-cased: "Results.xlsx"
            ' gives "XLS". With no dot, InStrRev returns 0 and the start of the whole name is
            ' used.
            RootName = Right(OriginalFileString, Len(OriginalFileString) - SlashLocation)
            RootName = UCase(Strings.Left(RootName, 3))

            'CHANGE FILENAME to remove .txt
            CustomFileString = UCase(OriginalFileString)
            ' Matching is done on the upper-case name with ".TXT" removed, so "punch_log.txt" is
            ' compared as "PUNCH_LOG".
            CustomFileString = Replace(CustomFileString, ".TXT", "", 1, -1, vbTextCompare)

            If Strings.Left(CustomFileString, 8) = "AUTOTAG_" Then 'AUTO OR SHOWHEADERS OR XLS OR AUTOTAGMANUAL
                NewFile = True
            ElseIf CustomFileString = "CATEGORIES" Then
                NewFile = True
            ElseIf CustomFileString = "PUNCH_OPTIONS" Then
                NewFile = True
            ElseIf CustomFileString = "PUNCHNUMS" Then
                NewFile = True
            ElseIf CustomFileString = "TAGNUMS" Then
                NewFile = True
            ElseIf CustomFileString = "TAGTEAMS" Then
                NewFile = True
            ElseIf CustomFileString = "TAGREADER_OPTIONS" Then
                NewFile = True
            ElseIf CustomFileString = "THISNAME" Then
                NewFile = True
            ElseIf RootName = "XLS" Then
                NewFile = True
            ElseIf CustomFileString = "PUNCH_LOG" Then
                NewFile = True
            End If
            If NewFile = True Then
                NewNum = UBound(LocalRootFiles) + 1
                NewNum = Microsoft.VisualBasic.UBound(LocalRootFiles, 2) + 1
                ' Only the last dimension can change under ReDim Preserve, so each match adds one
                ' column, and the first bound is kept at 100.
                ReDim Preserve LocalRootFiles(100, 0 To Microsoft.VisualBasic.UBound(LocalRootFiles, 2) + 1)

                LocalRootFiles(0, NewNum) = OriginalFileString

                FileDateHold = ""
                If FileIO.FileSystem.FileExists(CurrentLocalDirectory & "\" & OriginalFileString) = True Then
                    FileDateHold = FileDateTime(CurrentLocalDirectory & "\" & OriginalFileString).ToString
                End If
                LocalRootFiles(1, NewNum) = FileDateHold

                ' The test looks for ",name," so it only matches when the list begins with a
                ' comma; "TAGNUMS.txt" added to ",CATEGORIES.txt," gives
                ' ",CATEGORIES.txt,TAGNUMS.txt,".
                If InStr(RootFilesOnNetwork, "," & OriginalFileString & ",", vbTextCompare) = 0 Then
                    RootFilesOnNetwork = RootFilesOnNetwork & OriginalFileString & ","
                    RootFileCount += 1
                End If
            End If
        Next

        SUBMESSAGE = "ReadTags.RootFind"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Appends to BYTE0 the names of subfolders of SearchPath that start with "Course " or are
    ''' RawTags, ScoredTags or TeamData, each followed by a tab. BYTE0 is not cleared first, so the
    ''' caller's text is kept: folders "Course A", "Misc" and "RawTags" add "Course
    ''' A&lt;tab&gt;RawTags&lt;tab&gt;".
    ''' </summary>
    Private Sub NetFindCourses()
        If ERRORTRAP Then On Error Resume Next
        Dim oneCourseName As String

        If FileIO.FileSystem.DirectoryExists(SearchPath) = False Then
            CURRENT_LINE = "Cannot find Folder " & SearchPath
            ' A missing folder is reported on the display and leaves BYTE0 unchanged.
            ADD_DISPLAYLINES()
            SHOWDISPLAY()
            Exit Sub
        End If

        Dim firstSlashLocation As Integer
        For Each oneFolder As String In FileIO.FileSystem.GetDirectories(SearchPath)
            firstSlashLocation = InStrRev(oneFolder, "\") 'must be \ as folder name cannot have this character.
            oneCourseName = Right(oneFolder, Len(oneFolder) - firstSlashLocation)

            If Strings.Left(oneCourseName, 7) = "Course " Then 'ADD TO BYTE 0
                BYTE0 = BYTE0 & oneCourseName & vbTab
            ElseIf oneCourseName = "RawTags" Then
                BYTE0 = BYTE0 & oneCourseName & vbTab
            ElseIf oneCourseName = "ScoredTags" Then
                BYTE0 = BYTE0 & oneCourseName & vbTab
            ElseIf oneCourseName = "TeamData" Then
                BYTE0 = BYTE0 & oneCourseName & vbTab
            End If
        Next

        SUBMESSAGE = "ReadTags.NetFindCourses"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Adds each file in folder BYTE2 whose name does not start with "COURSE" (any case) as a new
    ''' last column of LocalFiles, holding its name and its timestamp text.
    ''' </summary>
    Private Sub FileFind()

        If ERRORTRAP Then On Error Resume Next

        'do not show an error if cannot find course files
        If FileIO.FileSystem.DirectoryExists(BYTE2) = False Then Exit Sub

        Dim SingleFile As String

        For Each filePath As String In IO.Directory.GetFiles(BYTE2)
            SingleFile = filePath 'includes path
            Dim FILESTART As Integer = InStrRev(SingleFile, "\")
            SingleFile = Right(SingleFile, Len(SingleFile) - FILESTART)

            If UCase(Strings.Left(SingleFile, 6)) <> "COURSE" Then
                ' The first bound stays at MaxNumTags because ReDim Preserve can only grow the
                ' last dimension.
                ReDim Preserve LocalFiles(MaxNumTags, 0 To UBound(LocalFiles, 2) + 1)
                LocalFiles(0, UBound(LocalFiles, 2)) = SingleFile
                LocalFiles(1, UBound(LocalFiles, 2)) = FileDateTime(BYTE2 & "\" & SingleFile).ToString()
            End If
        Next

        SUBMESSAGE = "ReadTags.FileFind"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Clears List1 and lets LoadList2 fill it again.
    ''' </summary>
    Private Sub DebugLoadListBox2()
        List1.Items.Clear()
        LoadList2()
    End Sub

    ''' <summary>
    ''' Opens a folder browser at BYTE1, or at PARENTPATH when BYTE1 is empty; on OK, BYTE0 receives
    ''' the parent of the chosen folder, so choosing "T:\Event\RawTags" gives "T:\Event". On Cancel
    ''' BYTE0 stays empty.
    ''' </summary>
    Private Sub FindFilePATH()
        If ERRORTRAP Then On Error Resume Next

        Dim HoldPath1 As String = EXECURDIR 'default folder, eg "C:\Program Files\FastTag"
        Dim HoldPath2 As String = PARENTPATH 'eg T:\2012\91\Down
        Dim HoldPath3 As String = MYDOCSPATH 'default documents folder, eg C:\users\name\Documents
        Dim FONDPATH As String = BYTE1 'saved in OS KEY.
        BYTE0 = ""
        Dim MovePosition As Integer

        If FONDPATH = "" Then FONDPATH = PARENTPATH
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        fbd.ShowNewFolderButton = False
        fbd.SelectedPath = FONDPATH
        fbd.Description = "Choose the RawTags source folder and click SAVE..."
        ' From here on errors are resumed whether or not ERRORTRAP is set.
        On Error Resume Next 'this is for the ancient CANCEL BUG.
        BYTE8 = fbd.ShowDialog().ToString 'OK or CANCEL
        If UCase(BYTE8) = "CANCEL" Then Exit Sub 'exit quietly if CANCEL, 

        FONDPATH = fbd.SelectedPath
        MovePosition = InStrRev(FONDPATH, "\", , vbTextCompare)
        ' Everything from the last backslash on is dropped, leaving the folder above the one
        ' chosen.
        FONDPATH = Strings.Left(FONDPATH, MovePosition - 1)
        If FONDPATH <> "" Then
            BYTE0 = FONDPATH 'TEMP STORAGE
        End If


        SUBMESSAGE = "ReadTags.FindFilePATH"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


End Class
