' Decides which folder becomes the scoring workspace and builds a new event folder when one is
' needed. EnvironmentSetup reads the previous path held in PARENTPATH. On first use it looks for a
' RogaineEVENTS folder under MYDOCSPATH, then either accepts its Sample Event, lets the user pick
' a folder, or offers to create the standard layout. For a new environment it fills
' RogaineEventsFolder and NewEventName and calls CreateNavEnvironment, which makes the event,
' Archive and TeamData folders, copies starter files from a fixed folder under Program Files, and
' then either loads the workspace or restores PARENTPATH. Both methods set PARENTPATH and DIRNAME
' before each DoesDirectoryExist call and read DIREXISTS after it, so those fields must be set
' immediately beforehand.
Option Explicit On
Imports System.Windows
Imports WpfRogaineSCORE.Code

Partial Public Class RogaineID
    Inherits Window

    Private Sub EnvironmentSetup()
        ' MAINMESSAGE and SUBMESSAGE are set on entry, and SUBMESSAGE is set again just before
        ' ADDtoLOG at the end, so a logged error carries this method's name.
        MAINMESSAGE = "EnvironmentSetup"
        SUBMESSAGE = ""
        ' With ERRORTRAP set, a failing statement is skipped and its error left in Err, which the
        ' later Err.Number checks rely on; without it, the first failure propagates out of the
        ' method.
        If ERRORTRAP Then On Error Resume Next

        'Checks the current path
        'If the current path is unknown, offers to create a RogaineEVENTS folder with a Sample Event


        Dim NewFileSpec As String, OldFileSpec As String, PreviousPath As String, answer As String
        Dim PosY As Integer, LastPos As Integer
        Dim NewEnv As Boolean = False
        ' PreviousPath keeps PARENTPATH as it was on entry. An empty value is treated as a
        ' first-time user, and anything else as the full path of the last event folder.
        PreviousPath = PARENTPATH
        Dim EventsPublicDocPath As String = MYDOCSPATH

        Dim DoesIt As Boolean = True

        'Check the executable location
        PARENTPATH = EXECURDIR
        DIRNAME = "Archive"
        DoesDirectoryExist()
        If DIREXISTS = False Then
            'Working in the EXECojutable Directory - we don't create an ARCHIVE here
        End If
        DIRNAME = "TeamData"
        DoesDirectoryExist()
        If DIREXISTS = False Then
            'Working in the EXECojutable Directory - we don't create a TeamData here
        End If

        If PreviousPath = EXECURDIR Then
            'If the scoring folder has not been specified, use the executable folder for this session
        End If

        If PreviousPath = "" Then
            'First time user
            PosY = InStr(1, EventsPublicDocPath, "Documents and Settings", CompareMethod.Text)
            ' Example: for MYDOCSPATH "C:\Documents and Settings\x\My Documents" the match is at 4
            ' and the next backslash at 26, so MYDOCSPATH becomes "C:\Documents and
            ' Settings\Public Documents". This changes the shared MYDOCSPATH, which the TryAgain
            ' message and the new-environment branch use later.
            If PosY <> 0 Then
                PosY = InStr(PosY + 1, MYDOCSPATH, "\", CompareMethod.Binary)
                MYDOCSPATH = Microsoft.VisualBasic.Left(EventsPublicDocPath, PosY - 1) & "\Public Documents"
            End If


            PARENTPATH = MYDOCSPATH
            DIRNAME = "RogaineEVENTS"
            DoesDirectoryExist()
            ' A missing RogaineEVENTS folder marks the first-time case (DoesIt False) and jumps to
            ' TryAgain to ask whether to build it.
            If DIREXISTS = False Then
                '.. we have established a new environment - no RogaineEVENTS folder exists
                DoesIt = False
                GoTo TryAgain
            Else
                'Folder exists
            End If

            PARENTPATH = PARENTPATH & "\RogaineEVENTS"
            DIRNAME = "Sample Event"
            DoesDirectoryExist()
            ' If Sample Event exists it becomes the working folder, and the method returns without
            ' building ENVIRLIST.
            If DIREXISTS = True Then
                'Establishes the EasyTeach for this event
                PARENTPATH = PARENTPATH & "\Sample Event"
                answer = "Debug. Default PATH = " & PARENTPATH
                Exit Sub

            Else
                'Sample Event has been deleted
                answer = "A Windows Explorer box will open." & vbNewLine
                answer = answer & "Select a folder as your default event," & vbNewLine
                answer = answer & "and click  SAVE."
                MESSAGEACTIVE = True
                reply = MsgBox(answer, MsgBoxStyle.Information, "CHOOSE WORKING FOLDER.")
                ' A SaveFileDialog serves as a folder picker: the file name the user types is
                ' discarded and only its folder is kept.
                Dim FileDialog3 As New Microsoft.Win32.SaveFileDialog
                FileDialog3.InitialDirectory = PARENTPATH
                FileDialog3.Title = "Choose the event folder and click SAVE..."
                Dim result3? As Boolean = FileDialog3.ShowDialog()
                If result3 = True Then
                    'File has been selected
                    PARENTPATH = FileDialog3.FileName
                    ' Example: picking "D:\Events\Spring\x" leaves PARENTPATH "D:\Events\Spring".
                    ' The second split then gives RogaineEventsFolder "D:\Events" and NewEventName
                    ' "Spring", the pair that CreateNavEnvironment joins back together.
                    PosY = InStrRev(PARENTPATH, "\", -1, vbTextCompare)
                    If PosY <> 0 Then
                        PARENTPATH = Microsoft.VisualBasic.Left(PARENTPATH, PosY - 1)
                    Else
                        'No path
                    End If
                    NewEnv = True
                    PosY = InStrRev(PARENTPATH, "\", -1, vbTextCompare)
                    NewEventName = ""
                    RogaineEventsFolder = PARENTPATH
                    If PosY <> 0 Then
                        NewEventName = Microsoft.VisualBasic.Right(PARENTPATH, Len(PARENTPATH) - PosY)
                        RogaineEventsFolder = Microsoft.VisualBasic.Left(PARENTPATH, PosY - 1)
                    End If
                    ' Skips the TryAgain prompt and goes straight to building the chosen folder,
                    ' since NewEnv is True.
                    GoTo Redo1
                Else
                    ' Directory has been deleted
                    DUMMYLINE = PARENTPATH & "\Sample Event"
                    NewEnv = FileIO.FileSystem.FileExists(DUMMYLINE)
                    If NewEnv = False Then
                        FileIO.FileSystem.CreateDirectory(DUMMYLINE)
                        PARENTPATH = DUMMYLINE
                        If Err.Number <> 0 Then
                            'Can't create a directory
                            Err.Clear()
                            MESSAGEACTIVE = True
                            MsgBox("Unable to create a Sample Events folder. Try using the Workspace Menu.")
                        End If
                    Else
                        'Directory exists save this EasyTeach to it
                    End If
                    Exit Sub
                End If
            End If
        Else
            'Previous path is known - use it, unless deleted
            OldFileSpec = PreviousPath
            ' Splits the stored path at its last backslash so DoesDirectoryExist can test the
            ' final folder inside its parent; for example, "D:\Events\Spring" gives PARENTPATH
            ' "D:\Events" and DIRNAME "Spring".
            LastPos = InStrRev(OldFileSpec, "\", -1, vbBinaryCompare)
            PARENTPATH = Microsoft.VisualBasic.Left(OldFileSpec, LastPos - 1)
            DIRNAME = Microsoft.VisualBasic.Right(OldFileSpec, Len(OldFileSpec) - LastPos)
            Call DoesDirectoryExist()
            ' When the folder is gone, PARENTPATH stays set to its parent folder after the
            ' warning.
            If DIREXISTS = False Then
                'Event has been deleted
                answer = "Your event folder " & PreviousPath & " has been deleted. " & vbNewLine
                answer = answer & "Use the Workspace menu to point to another event. " & vbNewLine & " "
                MESSAGEACTIVE = True
                reply = MsgBox(answer, MsgBoxStyle.Critical, "EVENT DELETED.")
            Else
                'Path exists
                PARENTPATH = PreviousPath
            End If
        End If

' Reached by the first-time jump and also by falling out of the known-path branch. In the latter
' case DoesIt is still True and NewEnv is False, so no prompt appears and control goes on to
' NoNav.
TryAgain:

        NewEnv = False
        answer = "A RogaineEVENTS folder does not exist in " & MYDOCSPATH & ". " & vbNewLine
        answer = answer & "Do you want to establish this RogaineEVENTS Folder for scoring? " & vbNewLine
        answer = answer & "A Sample Event folder will be opened within the RogaineEVENTS Folder. " & vbNewLine
        answer = answer & " " & vbNewLine
        answer = answer & "Click YES for a standard installation. (Recommended.) " & vbNewLine
        answer = answer & " " & vbNewLine
        answer = answer & "Click NO if you want to execute from the existing Directory, " & vbNewLine
        answer = answer & EXECURDIR & vbNewLine
        answer = answer & " " & vbNewLine
        answer = answer & "If you want to establish a different work area, click NO, " & vbNewLine
        answer = answer & "then, when RogaineSCORE starts, use the FOLDER...New...New Workspace Menu " & vbNewLine
        answer = answer & "to select your workspace folder. " & vbNewLine
        answer = answer & " " & vbNewLine
        answer = answer & "Alternatively, you can manually copy the RogaineSCORE executable " & vbNewLine
        answer = answer & "to an existing scoring folder, over-writing earler versions."
        ' When the executable runs from under "C:\Program Files" (compared case-insensitively),
        ' the message is rebuilt without the option to run from the executable folder; the No
        ' branch below then sets PARENTPATH to a ProgramData folder instead of EXECURDIR.
        PosY = InStr(1, EXECURDIR, "C:" & ChrW(92) & "Program Files", CompareMethod.Text)
        If PosY <> 0 Then
            answer = "A RogaineEVENTS folder does not exist in " & MYDOCSPATH & ". " & vbNewLine
            answer = answer & "Do you want to establish this RogaineEVENTS Folder for scoring? " & vbNewLine
            answer = answer & "A Sample Event folder will be opened within the RogaineEVENTS Folder. " & vbNewLine
            answer = answer & " " & vbNewLine
            answer = answer & "Click YES for a standard installation. (Recommended.) " & vbNewLine
            answer = answer & " " & vbNewLine
            answer = answer & "If you want to establish a different work area, click NO, " & vbNewLine
            answer = answer & "then, when RogaineSCORE starts, " & vbNewLine
            answer = answer & "use the FOLDER...New...New Workspace Menu to select or create your workspace folder. " & vbNewLine
            answer = answer & " " & vbNewLine
            answer = answer & "Alternatively, you can manually copy the RogaineSCORE executable " & vbNewLine
            answer = answer & "to an existing scoring folder, over-writing earler versions."
        Else
            'Launching from another folder
        End If

        If DoesIt = False Then
            'RogaineSCORE does not exist. This is the first time user.
            If TEXTVISIBLE = False Then
                TEXT_WINDOW = New TextWindow

                TEXT_WINDOW.LastWindow = Me
                TEXT_WINDOW.Show()
                TEXTVISIBLE = True
            End If
            TEXT_WINDOW.Text1.Text = answer
            MESSAGEACTIVE = True
            Code.reply = MsgBox(answer, MsgBoxStyle.YesNo, "NEW INSTALLATION OPTIONS.")
            ' 6 and 7 are the MsgBoxResult values for Yes and No.
            If reply = 6 Then 'Yes Return
                'First time user - NO Rogaine event folder
                NewEnv = True
                'Setup the environment RogaineSCORE - rogaining and easyteach
            Else 'No return
                PosY = InStr(1, EXECURDIR, "C:" & ChrW(92) & "Program Files", CompareMethod.Text)
                If PosY = 0 Then
                    PARENTPATH = EXECURDIR
                Else
                    PARENTPATH = "C:" & ChrW(92) & "ProgramData" & ChrW(92) & "DradeRelData"
                    MESSAGEACTIVE = True
                    Code.reply = MsgBox("You should not store an Event in the ProgramData folder. " & vbNewLine & "Choose another working folder. " & vbNewLine & " ", MsgBoxStyle.Exclamation, "UNABLE TO SET SCORING PATH.")
                End If
            End If
        End If

        ' NewEnv is reused here. After the RogaineEVENTS step it is True when the folder already
        ' existed or was created, and False when creation left an error in Err, which stops
        ' CreateNavEnvironment from running at Redo1.
        If NewEnv Then
            'First time user
            'load up the ROGAINE folder in My Documents
            RogaineEventsFolder = MYDOCSPATH & "\RogaineEVENTS"
            NewEventName = "Sample Event"
            NewEnv = False
            DUMMYLINE = MYDOCSPATH & "\RogaineEVENTS"
            NewEnv = FileIO.FileSystem.FileExists(DUMMYLINE)
            If NewEnv = False Then
                FileIO.FileSystem.CreateDirectory(DUMMYLINE)
                If Err.Number <> 0 Then
                    'Can't create a directory
                    Err.Clear()
                    MESSAGEACTIVE = True
                    MsgBox("Unable to create a RogaineEVENTS folder. Try using the Workspace Menu.")
                Else
                    'Directory created successfully.
                    NewEnv = True
                End If
            Else
                'Directory exists save this EasyTeach to it
            End If
        Else
            'No access to the work path
            GoTo NoNav
        End If

Redo1:
        If NewEnv = True Then
            CreateNavEnvironment()

            ' CreateNavEnvironment returns PARENTPATH to its earlier value when it fails, so this
            ' method recognises success by PARENTPATH matching the new event path with both
            ' subfolders present.
            If PARENTPATH = RogaineEventsFolder & "\" & NewEventName AndAlso FileIO.FileSystem.DirectoryExists(PARENTPATH & "\Archive") AndAlso FileIO.FileSystem.DirectoryExists(PARENTPATH & "\TeamData") Then
                'Offer to run it now
                MESSAGEACTIVE = True
                answer = "Your RogaineSCORE Program has been installed, " & " " & vbNewLine
                answer = answer & "in " & RogaineEventsFolder & "\" & NewEventName & vbNewLine
                answer = answer & " " & vbNewLine
                answer = answer & "Do you want to run it now? " & vbNewLine
                answer = answer & " " & vbNewLine & " "
                Code.reply = MsgBox(answer, MsgBoxStyle.YesNo, "INSTALLATION DONE.")
                ' Answering No sets QuitNow and returns without building ENVIRLIST.
                If reply = 7 Then
                    QuitNow = True
                    Exit Sub
                End If
            Else
                MESSAGEACTIVE = True
                Code.reply = MsgBox("Do you want to run RogaineSCORE now, " & vbNewLine & "from " & PARENTPATH & vbNewLine & " " & vbNewLine & " ", MsgBoxStyle.YesNo, "INSTALLATION ERROR.")
                If reply = 7 Then
                    QuitNow = True
                    Exit Sub
                End If
            End If
        End If

NoNav:
        'Create the environment variable list 
        ReDim ENVIRLIST(0)
        LastPos = 1
Skip1:
        NewFileSpec = Environ(LastPos)
        ReDim Preserve ENVIRLIST(UBound(ENVIRLIST) + 1)
        ENVIRLIST(UBound(ENVIRLIST)) = NewFileSpec
        LastPos = LastPos + 1
        If NewFileSpec <> "" Then GoTo Skip1

        SUBMESSAGE = "RogaineID.EnvironmentSetup"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Builds RogaineEventsFolder\NewEventName with Archive and TeamData inside it, and copies
    ''' starter files and the newest event-entries workbook from a fixed Program Files folder. It
    ''' then loads the workspace or, if any folder could not be created, returns PARENTPATH to its
    ''' value on entry. RogaineEventsFolder and NewEventName must both be set before the call.
    ''' </summary>
    Private Sub CreateNavEnvironment()
        MAINMESSAGE = "CreateNavEnvironment"
        SUBMESSAGE = ""
        Dim PreviousPath As String, DirectoryName As String
        Dim DefFile As String, DefFile2 As String, DefFder As String
        Dim DidFail As Boolean = False
        Dim EventsPublicDocPath As String = MYDOCSPATH
        Dim Idees As String, FileList As String

        PreviousPath = PARENTPATH
        PARENTPATH = RogaineEventsFolder
        DIRNAME = NewEventName
        Call DoesDirectoryExist()
        If DIREXISTS = False Then
            'Create a new event folder
            DUMMYLINE = RogaineEventsFolder & "\" & NewEventName
            ' A failure is caught twice, by the Catch and by the Err check, and either one sets
            ' DidFail; the same pattern guards the Archive and TeamData folders.
            Try
                FileIO.FileSystem.CreateDirectory(DUMMYLINE)
            Catch ex As Exception
                DidFail = True
            End Try
            If Err.Number <> 0 Then
                'Can't create a directory
                Err.Clear()
                DidFail = True
            Else
                'Expected result.
            End If
        End If
        ' From here on, PARENTPATH is the event folder, which the subfolder checks, the file
        ' copies and LoadWorkspace all use.
        PARENTPATH = RogaineEventsFolder & "\" & NewEventName
        DIRNAME = "Archive"
        Call DoesDirectoryExist()
        If DIREXISTS = False Then
            'Create a new event folder
            DUMMYLINE = PARENTPATH & "\Archive"
            Try
                FileIO.FileSystem.CreateDirectory(DUMMYLINE)
            Catch ex As Exception
                DidFail = True
            End Try
            If Err.Number <> 0 Then
                'Can't create a directory
                Err.Clear()
                DidFail = True
            Else
                'Do nothing
            End If
        End If
        DIRNAME = "TeamData"
        Call DoesDirectoryExist()
        If DIREXISTS = False Then
            'Create a new event folder
            DUMMYLINE = PARENTPATH & "\TeamData"
            Try
                FileIO.FileSystem.CreateDirectory(DUMMYLINE)
            Catch ex As Exception
                DidFail = True
            End Try
            If Err.Number <> 0 Then
                'Can't create a directory
                Err.Clear()
                DidFail = True
            Else
                'Do nothing
            End If
        End If

        DefFder = "C:" & ChrW(92) & "Program Files" & ChrW(92) & "DradeRel Rogaine Scoring"

        'Any event folder requires an Event Entries.xls

        DefFile = "\EasyTeach.ach"
        DefFile2 = "\EasyTeach.ach"

        ' CopyFile without the overwrite flag fails when the target exists, and the empty Catch
        ' ignores that as well as a missing source. Starter files therefore never replace existing
        ' ones, and these copies never set DidFail.
        Try
            FileIO.FileSystem.CopyFile(DefFder & DefFile, PARENTPATH & "\Archive" & DefFile2)
        Catch ex As Exception

        End Try

        If Err.Number <> 0 Then Err.Clear()


        DefFile = "\TagNums.txt"
        DefFile2 = "\TagNums.txt"
        Try
            FileIO.FileSystem.CopyFile(DefFder & DefFile, PARENTPATH & DefFile2)
        Catch ex As Exception

        End Try

        If Err.Number <> 0 Then Err.Clear()


        DefFile = "\TagTeams.txt"
        DefFile2 = "\TagTeams.txt"
        Try
            FileIO.FileSystem.CopyFile(DefFder & DefFile, PARENTPATH & DefFile2)
        Catch ex As Exception

        End Try

        If Err.Number <> 0 Then Err.Clear()


        DefFile = "\PunchNums.txt"
        DefFile2 = "\PunchNums.txt"
        Try
            FileIO.FileSystem.CopyFile(DefFder & DefFile, PARENTPATH & DefFile2)
        Catch ex As Exception

        End Try

        If Err.Number <> 0 Then Err.Clear()

        Idees = PARENTPATH & "#" & DefFder & "#"
        DefFile = ""
        DefFile2 = ""
        Dim EventFound As Boolean = False
        FileList = ""

        'Now we must copy Rogaining Event Entries.xls into the default event folder.
        Dim filka As String, tyme As DateTime, timeis As DateTime, pos9 As Integer
        Dim Laste As String
        Dim xy, ab, db, eb, IndexNo, BUKdoc As String


        timeis = Now()
        ' Get a listing of the folder's contents.
        Dim theFiles As Array
        Try
            ' If the source folder cannot be listed, the list is empty and EventFound stays False.
            theFiles = System.IO.Directory.GetFiles(DefFder)
        Catch ex As Exception
            theFiles = New String() {}
        End Try
        'Search for the file name
        Laste = ""
        'File date request

        Try
            For Each foundFile In theFiles
                filka = foundFile
                BUKdoc = filka
                pos9 = InStrRev(filka, "\", -1, vbBinaryCompare)
                If pos9 <> 0 Then BUKdoc = Microsoft.VisualBasic.Right(filka, Len(filka) - pos9)
                ' Matches any file whose name starts with EVENTENTRIES in any case, and records
                ' its age in seconds as "age,fullpath/" in FileList.
                If UCase(Microsoft.VisualBasic.Left(BUKdoc, 12)) = "EVENTENTRIES" Then
                    'Found an event entries file - what date and time?
                    'Find the most recent date.
                    'Find current date
                    tyme = FileDateTime(filka)
                    xy = DateDiff("s", tyme, timeis, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    FileList = FileList & xy & "," & filka & "/"
                    EventFound = True
                    Idees = Idees & FileList & ","
                End If
            Next
            ab = ""
            If EventFound = True Then
                ' Takes FileList apart pair by pair and keeps the file name with the smallest age,
                ' so the newest file wins. For example,
                ' "120,...\EventEntriesA.xls/45,...\EventEntriesB.xls/" first takes A because ab
                ' is empty, then B because 45 < 120.
                Do While FileList <> ""
                    pos9 = InStr(1, FileList, ",", CompareMethod.Text)
                    eb = Microsoft.VisualBasic.Left(FileList, pos9 - 1)
                    FileList = Microsoft.VisualBasic.Right(FileList, Len(FileList) - pos9)
                    pos9 = InStr(1, FileList, "/", CompareMethod.Text)
                    db = Microsoft.VisualBasic.Left(FileList, pos9 - 1)
                    FileList = Microsoft.VisualBasic.Right(FileList, Len(FileList) - pos9)
                    If Val(eb) < Val(ab) Or ab = "" Then
                        Laste = db
                        pos9 = InStrRev(Laste, "\", -1, vbBinaryCompare)
                        If pos9 <> 0 Then Laste = Microsoft.VisualBasic.Right(Laste, Len(Laste) - pos9)
                        ab = eb
                    End If
                Loop
            End If

            IndexNo = "M=" & Laste & ","
            Idees = Idees & IndexNo

        Catch ex As Exception

        End Try

        Dim BLOK As Boolean = False
        If Laste <> "" Then BLOK = FileIO.FileSystem.FileExists(PARENTPATH & "\" & Laste)

        DefFile = "\" & Laste
        DefFile2 = "\" & Laste
        ' The copy is renamed after the event but keeps the source extension; for example, Laste
        ' "EventEntriesB.xls" with NewEventName "Spring" gives "\Spring.xls", and BLOK then tests
        ' that name.
        If NewEventName <> "" Then
            Dim PosERR As Integer, DamName As String
            PosERR = InStrRev(Laste, ".", -1, vbBinaryCompare)
            DamName = Microsoft.VisualBasic.Right(Laste, Len(Laste) - PosERR)
            DefFile2 = "\" & NewEventName & "." & DamName
            BLOK = FileIO.FileSystem.FileExists(PARENTPATH & DefFile2)
        End If

        ' Copies only when a source was found and the target is absent. An existing target is kept
        ' and reported, and a missing source is reported when no target exists either.
        If EventFound = True And BLOK = False Then
            ' This copy has no Try, so a failure here is not caught inside this method.
            FileIO.FileSystem.CopyFile(DefFder & DefFile, PARENTPATH & DefFile2)
            If Err.Number <> 0 Then
                'Can't copy the file
                Err.Clear()
            End If
        ElseIf EventFound = True And BLOK = True Then
            MESSAGEACTIVE = True
            Code.reply = MsgBox(Laste & " already exists in " & RogaineEventsFolder & vbNewLine & " " & vbNewLine & "You should save it elsewhere if it no longer applies to this Event. " & vbNewLine & " ", MsgBoxStyle.Information, "FILE ALREADY EXISTS and WILL NOT BE REPLACED.")
        ElseIf EventFound = False And BLOK = False Then
            MESSAGEACTIVE = True
            Code.reply = MsgBox("Event Entries.xls does not exist in " & RogaineEventsFolder & vbNewLine & "or in Program files\Draderel Rogaine Scoring. " & vbNewLine & "Find the latest copy and install on both locations. " & vbNewLine & " ", MsgBoxStyle.Information, "FILE NOT FOUND.")
        End If

        DirectoryName = Dir(PARENTPATH & "\", vbDirectory)   ' Retrieve the first entry.
        ' Only folder creation sets DidFail. On failure, PARENTPATH goes back to its value on
        ' entry and LoadWorkspace is skipped.
        If DidFail = True Then
            MESSAGEACTIVE = True
            Code.reply = MsgBox("Could not create the DradeRel working environment at " & PARENTPATH & vbNewLine & " " & vbNewLine & "Running from source environment at " & PreviousPath & vbNewLine & " ", MsgBoxStyle.Information, "FOLDER CREATION or FILE COPY ERROR.")
            PARENTPATH = PreviousPath
        Else
            'Success
            LoadWorkspace()
        End If

        SUBMESSAGE = "RogaineID.CreateNavEnvironment"
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub


End Class
