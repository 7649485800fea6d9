' Synchronises the local root folder in PARENTPATH with configured and discovered network folders,
' copying newer or missing network files into matching local subfolders. NetworkUpdateMe gathers
' candidate paths from NETWORKPATHS and from "__" marker files in the local root. It passes
' unreachable ones to RemoveNetsOnLine and leaves a "__<computer name>.txt" marker in each
' reachable one. It then builds HomeFiles from the RootFind results, matches it against the
' NetSourcePath root before NetTransfer, and finally walks every network path folder by folder.
' Helpers exchange data through shared fields such as BYTE0 to BYTE4, CURRENT_LINE, SearchPath,
' DIRNAME and LocalFiles, so each helper call depends on the assignments just before it.
Imports System.IO
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' The loops over NETWORKPATHS, ZF1, HomeFiles and NetFiles all start at 1, so slot 0 of those
    ''' arrays is never processed.
    ''' </summary>
    Private Sub NetworkUpdateMe()

        Dim PathName As String
        Dim NETNAME As String = vbNullString
        Dim iNETNAME As String = vbNullString, NETDATE As String = vbNullString, LOCNAME As String = vbNullString
        Dim LOCDATE As String = vbNullString
        Dim PPNAME As String = vbNullString, SHORTLOCPATH As String = vbNullString


        ' With ERRORTRAP set, failing file operations do not stop the sweep; Err.Number is checked
        ' after copies and at the end instead.
        If ERRORTRAP = True Then On Error Resume Next

        ' An upper bound below 1 means only the unused slot 0 exists, so no network path has been
        ' set up.
        If UBound(NETWORKPATHS) < 1 Then

            MESSAGEACTIVE = True
            Reply = MsgBox("There are no network paths established yet." & vbCrLf & "Use the NETWORK FOLDERS Menu to create them." & vbCrLf, vbOKOnly + vbInformation, "NETWORKS NOT CREATED YET.")
            Exit Sub

        End If

        If NetworkEnabled = False Then
            SPLASH(1000, "Defsound", "NETWORK DISABLED. Click 'ENABLE NETWORK FOLDERS' from the Network menu.")
            Exit Sub
        End If

        PathName = PARENTPATH

        If Not FileIO.FileSystem.DirectoryExists(PathName & "\Archive") Then
            My.Computer.FileSystem.CreateDirectory(PathName & "\Archive")
        End If

        Dim Ad As Integer
        Dim AQ As Integer
        Dim NumNATTOUT As Integer
        Dim DC As String
        Dim Ya1 As DateTime, Yb1 As DateTime, Xc As Integer, DAYSTR As String
        Dim Z12 As String, Qc As String
        Dim IR As String, LocFile As String

        Dim FILENAME2 As String
        SHORTLOCPATH = PathName
        ' iNETNAME becomes the last path segment, used below to build a shortened display form of
        ' the local root.
        Xc = InStrRev(SHORTLOCPATH, "\", , 0)
        iNETNAME = Microsoft.VisualBasic.Right(SHORTLOCPATH, Len(SHORTLOCPATH) - Xc)


        Do

            If Len(SHORTLOCPATH) < 30 Then Exit Do
            Xc = InStrRev(SHORTLOCPATH, "\", , 0)
            If Xc = 0 Then Exit Do
            SHORTLOCPATH = Microsoft.VisualBasic.Left(SHORTLOCPATH, Xc - 1)

        Loop

        If InStr(SHORTLOCPATH, iNETNAME, vbTextCompare) = 0 Then SHORTLOCPATH = SHORTLOCPATH & "...\" & iNETNAME

        OpenDisplay()
        ReDim HomeFiles(0)
        RootFilesOnNetwork = ","
        RootFileCount = 0
        Dim Qa1 As String, Qa2 As String
        Dim QA3 As String, Qa4 As String, Qa5 As String, Qa6 As String, Qa7 As String
        Dim Qa8 As String, Qa9 As String, Qb1 As String, NYX As Long, dif As Boolean
        Dim ResetString As String, RA1 As Integer, RC As Integer, sk1 As String
        ' ZF1 is a working copy, so discovered paths can be appended without touching
        ' NETWORKPATHS; ZF1(0) stays empty.
        Dim ZF1(UBound(NETWORKPATHS)) As String

        For Do28 = 1 To UBound(NETWORKPATHS)
            ZF1(Do28) = NETWORKPATHS(Do28)
        Next

        For Each IR In Directory.GetFiles(PARENTPATH)

            LocFile = IR
            Xc = InStrRev(LocFile, "\", , 1)
            DAYSTR = UCase(Microsoft.VisualBasic.Right(LocFile, Len(LocFile) - Xc))
            ' Only names starting with two underscores are read, and just their first line, which
            ' is taken as a folder path.
            If Microsoft.VisualBasic.Left(DAYSTR, 2) = "__" Then
                'It's a network source

                Qc = ""
                Ad = FreeFile()
                FileOpen(Ad, IR, OpenMode.Input)
                If Not EOF(Ad) Then Qc = LineInput(Ad)
                FileClose(Ad)

                If Qc <> "" Then 'It's an actual network
                    dif = True
                    ' dif starts True and turns False only for an absolute-looking path, either
                    ' ":\" at characters 2-3 or a leading "\\". A match against a path already in
                    ' ZF1 sets it back to True, so only new absolute paths are appended.
                    sk1 = Microsoft.VisualBasic.Left(Qc, 3)
                    sk1 = Microsoft.VisualBasic.Right(sk1, 2)
                    If sk1 = ":\" Then dif = False

                    If Microsoft.VisualBasic.Left(Qc, 2) = "\\" Then dif = False

                    For Each x In ZF1
                        If x = Qc Then dif = True
                    Next

                    If dif = False Then
                        ReDim Preserve ZF1(UBound(ZF1) + 1)
                        ZF1(UBound(ZF1)) = Qc

                    End If
                End If

            End If
        Next

        For AA = 1 To UBound(ZF1)

            NetworkPath = ZF1(AA)

            ' A path whose folder cannot be reached is handed to RemoveNetsOnLine through BYTE0
            ' and skipped for this run.
            dif = My.Computer.FileSystem.DirectoryExists(NetworkPath)
            If dif = False Then
                BYTE0 = NetworkPath
                RemoveNetsOnLine()
                Continue For
            End If

            ' The marker is named after this computer and written only when absent. Its single
            ' line records the local root this machine syncs into.
            ResetString = "__" & My.Computer.Name

            FILENAME2 = NetworkPath & "\" & ResetString & ".txt"

            dif = FileIO.FileSystem.FileExists(FILENAME2)
            If dif = False Then
                'Make it
                RA1 = FreeFile()
                FileOpen(RA1, FILENAME2, OpenMode.Output)
                Print(RA1, PARENTPATH & Chr(13) + Chr(10))

                FileClose(RA1)
            End If

            ' RootFilesOnNetwork and RootFileCount are reset once before this loop and only read
            ' after the local RootFind below. Anything RootFind adds to them therefore accumulates
            ' across all paths.
            BYTE1 = NetworkPath
            ReDim LocalRootFiles(100, 0)
            RootFind()

        Next

        BYTE1 = PathName
        ReDim LocalRootFiles(100, 0)
        RootFind()


        NumNATTOUT = RootFileCount
        Qb1 = RootFilesOnNetwork
        ' The leading comma is stripped so each pass can cut up to the next comma. For example,
        ' ",A.TXT,B.TXT," gives "A.TXT,B.TXT,", and the first pass finds the comma at 6 and takes
        ' "A.TXT".
        Qb1 = Microsoft.VisualBasic.Right(Qb1, Len(Qb1) - 1)

        For AR = 1 To NumNATTOUT

            Xc = InStr(Qb1, ",", vbTextCompare)
            If Xc = 1 Then Exit For
            Qa1 = Microsoft.VisualBasic.Left(Qb1, Xc - 1)
            Qb1 = Microsoft.VisualBasic.Right(Qb1, Len(Qb1) - Xc)
            Z12 = UCase(Qa1)

            ' A missing local copy gets a far-past placeholder date, so any network copy compares
            ' as newer.
            Qa2 = New DateTime(1895, 1, 15, 1, 0, 0).ToString
            If FileIO.FileSystem.FileExists(PathName & "\" & Qa1) Then Qa2 = FileDateTime(PathName & "\" & Qa1).ToString

            ' Entries are appended in list order, which is why the later walk can pair the nth
            ' name with HomeFiles(n).
            ReDim Preserve HomeFiles(UBound(HomeFiles) + 1)
            RC = UBound(HomeFiles)
            HomeFiles(RC).MyName = Qa1
            HomeFiles(RC).Used = False
            HomeFiles(RC).MyPath = PathName
            HomeFiles(RC).MyDate = Qa2
            ReDim Preserve HomeFiles(RC).FilesOnNet(0)

        Next

        NetworkPath = NetSourcePath
        If NetworkPath <> "" Then
            BYTE1 = NetworkPath
            ReDim LocalRootFiles(100, 0)
            RootFind()
            ' Only the name row 0 and date row 1 are carried into NetRootFiles, before
            ' LocalRootFiles is reused.
            ReDim NetRootFiles(100, UBound(LocalRootFiles, 2))

            For AR = 0 To UBound(LocalRootFiles, 2)
                NetRootFiles(0, AR) = LocalRootFiles(0, AR)
                NetRootFiles(1, AR) = LocalRootFiles(1, AR)

            Next

            Qa3 = RootFilesOnNetwork
            Qa4 = NetworkPath

            Xc = InStrRev(Qa4, "\", , 0)
            Z12 = Microsoft.VisualBasic.Right(Qa4, Len(Qa4) - Xc)

            Do

                If Len(Qa4) < 30 Then Exit Do
                Xc = InStrRev(Qa4, "\", , 0)
                If Xc = 0 Then Exit Do
                Qa4 = Microsoft.VisualBasic.Left(Qa4, Xc - 1)

            Loop

            ' When removing one segment reproduces the path exactly, the full path is shown.
            ' Otherwise "...\" and the last segment are appended unless the trimmed text already
            ' contains it.
            If Qa4 & "\" & Z12 = NetworkPath Then
                Qa4 = NetworkPath
            ElseIf InStr(Qa4, Z12, vbTextCompare) = 0 Then
                Qa4 = Qa4 & "...\" & Z12
            End If

            BYTE0 = vbTab
            SearchPath = PathName
            NetFindCourses()
            Qa9 = BYTE0
            BYTE0 = vbTab
            SearchPath = NetworkPath
            NetFindCourses()
            Qa5 = BYTE0

            'Loop through the allowed courses. Make folder shell if not already exist.
            CURRENT_LINE = Qa5

            ' The loop ends only when GetTabDelimitedText returns an empty BYTE0. Each source
            ' folder not already in the local list gets an empty local folder.
            Do
                GetTabDelimitedText()
                BYTE1 = BYTE0
                If BYTE0 = "" Then Exit Do
                Xc = InStr(Qa9, Chr(9) & BYTE1 & Chr(9), vbBinaryCompare)
                If Xc <> 0 Then Continue Do

                DC = PathName & "\" & BYTE1

                My.Computer.FileSystem.CreateDirectory(DC)

            Loop

            If Err.Number <> 0 Then

                ADDtoLOG()
                Err.Clear()

            End If

            QA3 = Microsoft.VisualBasic.Right(QA3, Len(QA3) - 1)


            For AR = 1 To NumNATTOUT

                ' When the source root lists nothing beyond slot 0, only the current entry is
                ' flagged and nothing is pruned.
                If UBound(NetRootFiles, 2) < 1 Then
                    HomeFiles(AR).Used = True
                    Exit For
                End If

                Xc = InStr(QA3, ",", vbTextCompare)
                If Xc <= 1 Then Exit For

                Qa1 = Microsoft.VisualBasic.Left(QA3, Xc - 1)
                QA3 = Microsoft.VisualBasic.Right(QA3, Len(QA3) - Xc)
                Z12 = UCase(Qa1)

                dif = True

                For I = 1 To UBound(NetRootFiles, 2)

                    If Z12 = UCase(NetRootFiles(0, I)) Then
                        If AR > UBound(HomeFiles) Then Exit For
                        Qa6 = HomeFiles(AR).MyDate
                        Qa7 = NetRootFiles(1, I)

                        Ya1 = CDate(Qa6)
                        Yb1 = CDate(Qa7)

                        ' NetSeconds is the source time minus the home time. For example, home
                        ' 10:00:00 and source 10:01:00 give 60, while the placeholder date gives a
                        ' very large positive value.
                        NYX = DateDiff("s", Ya1, Yb1)

                        HomeFiles(AR).Used = True
                        ReDim Preserve HomeFiles(AR).FilesOnNet(UBound(HomeFiles(AR).FilesOnNet) + 1)
                        HomeFiles(AR).FilesOnNet(UBound(HomeFiles(AR).FilesOnNet)).NetSeconds = NYX
                        HomeFiles(AR).FilesOnNet(UBound(HomeFiles(AR).FilesOnNet)).NetPath = NetworkPath
                        HomeFiles(AR).FilesOnNet(UBound(HomeFiles(AR).FilesOnNet)).ShortPath = Qa4
                        dif = False
                        Exit For

                    End If

                Next I

                If AR > UBound(HomeFiles) Then Exit For
                ' An unmatched entry is removed by shifting later entries down, and AR steps back
                ' so the next name pairs with the shifted entry. For example, with entries 1-3 and
                ' entry 2 unmatched, old entry 3 moves to slot 2 and is checked on the next pass.
                If HomeFiles(AR).Used = False Then
                    For RC = AR To UBound(HomeFiles) - 1
                        HomeFiles(RC) = HomeFiles(RC + 1)
                    Next
                    ReDim Preserve HomeFiles(UBound(HomeFiles) - 1)
                    AR = AR - 1
                End If

            Next

            If Err.Number <> 0 Then

                ADDtoLOG()
                Err.Clear()

            End If

            ' NetTransfer runs only for a non-empty NetSourcePath, after HomeFiles holds just the
            ' matched names with their FilesOnNet details.
            NetTransfer()
        End If

        ' Second phase: every ZF1 path, including ones appended from marker files, is mirrored
        ' folder by folder into the local root.
        For Do28 = 1 To UBound(ZF1)

            NetworkPath = ZF1(Do28)
            Qa4 = NetworkPath
            Xc = InStrRev(Qa4, "\", , 0)
            Z12 = Microsoft.VisualBasic.Right(Qa4, Len(Qa4) - Xc)

            CURRENT_LINE = NetworkPath
            ADD_DISPLAYLINES()

            Do

                If Len(Qa4) < 30 Then Exit Do
                Xc = InStrRev(Qa4, "\", , 0)
                If Xc = 0 Then Exit Do
                Qa4 = Microsoft.VisualBasic.Left(Qa4, Xc - 1)

            Loop

            If Qa4 & "\" & Z12 = NetworkPath Then
                Qa4 = NetworkPath
            ElseIf InStr(Qa4, Z12, vbTextCompare) = 0 Then
                Qa4 = Qa4 & "...\" & Z12
            End If

            Qa8 = ""
            BYTE0 = vbTab
            SearchPath = NetworkPath
            NetFindCourses()
            Qa5 = BYTE0
            BYTE0 = vbTab
            SearchPath = PathName
            NetFindCourses()
            Qa9 = BYTE0

            Do
                CURRENT_LINE = Qa5
                If CURRENT_LINE = "" Then Exit Do


                GetTabDelimitedText()
                If BYTE0 = "" Then Exit Do
                DIRNAME = BYTE0
                Qa5 = CURRENT_LINE
                ' PARENTPATH is set to the local root before DoesDirectoryExist, which reports
                ' back through DIREXISTS.
                PARENTPATH = PathName
                DoesDirectoryExist()
                If DIREXISTS = False Then
                    DUMMYLINE = PathName & "\" & DIRNAME
                    FileIO.FileSystem.CreateDirectory(DUMMYLINE)

                End If

                If Err.Number <> 0 Then Err.Clear()
                Label1.Text = "Checking " & Qa4 & "\" & DIRNAME
                Label1.Height = 56
                SPEAK("ding")
                CURRENT_LINE = " Synchronising folder " & DIRNAME
                ADD_DISPLAYLINES()
                SHOWDISPLAY()

                'Find the files in the NetFolder Path & Dirname

                BYTE2 = NetworkPath & "\" & DIRNAME
                ' The first FileFind runs with BYTE2 on the network folder. Its result is copied
                ' into NetFiles before LocalFiles is reset and refilled for the local folder.
                ReDim LocalFiles(MaxNumTags, 0)
                FileFind()
                ReDim NetFiles(MaxNumTags, UBound(LocalFiles, 2))


                For AR = 0 To UBound(LocalFiles, 2)
                    NetFiles(0, AR) = LocalFiles(0, AR)
                    NetFiles(1, AR) = LocalFiles(1, AR)

                Next

                'Find the files in the Home Network Path & Dirname
                BYTE1 = NetworkPath & "\" & DIRNAME
                BYTE2 = PathName & "\" & DIRNAME
                ReDim LocalFiles(MaxNumTags, 0)
                FileFind()

                ' Each network file is looked up case-insensitively among the local files. Note
                ' that the LOC* variables hold the network entry and the NET* variables hold the
                ' local one.
                For AQ = 1 To UBound(NetFiles, 2)
                    LOCNAME = NetFiles(0, AQ)
                    LOCDATE = NetFiles(1, AQ)
                    PPNAME = UCase(LOCNAME)
                    I = 1
                    dif = False
                    BYTE3 = BYTE1 & "\" & LOCNAME
                    BYTE4 = BYTE2 & "\" & LOCNAME

                    Do
                        If I > UBound(LocalFiles, 2) Then Exit Do

                        NETNAME = LocalFiles(0, I)
                        NETDATE = LocalFiles(1, I)
                        IR = UCase(NETNAME)

                        If PPNAME = IR Then
                            ' NYX is the network time minus the local time in seconds. For
                            ' example, network 10:00:30 and local 10:00:00 give 30, meaning the
                            ' network copy is newer.
                            NYX = DateDiff("s", NETDATE, LOCDATE)
                            If NYX <> 0 Then

                                'They really are different
                                AreFilesSame()
                                ' Equal contents with a newer local date are still copied over.
                                ' Different contents are copied only when the network copy is
                                ' newer; otherwise a "Needs synchronising" note is kept and the
                                ' local file is left alone.
                                If FILESARESAME = True Then

                                    If NYX < 0 Then dif = True

                                Else

                                    If NYX > 0 Then

                                        dif = True

                                    Else

                                        Qa8 = Qa4 & " Needs synchronising."
                                        If DIRNAME <> "" Then Qa8 = Qa4 & " Needs synchronising (Folder " & DIRNAME & ")."
                                    End If

                                End If
                            ElseIf NYX < 0 Then

                                dif = True

                            End If

                            If dif = True Then

                                'Update them
                                FileIO.FileSystem.CopyFile(BYTE3, BYTE4 & ".tmp", True)
                                ' The copy goes to a ".tmp" file first, so the existing local file
                                ' is deleted only after a complete copy. After a failed copy the
                                ' partial temp file is removed.
                                If Err.Number = 0 Then
                                    If FileIO.FileSystem.FileExists(BYTE4) Then FileIO.FileSystem.DeleteFile(BYTE4)
                                    FileIO.FileSystem.MoveFile(BYTE4 & ".tmp", BYTE4, True)
                                ElseIf FileIO.FileSystem.FileExists(BYTE4 & ".tmp") Then
                                    FileIO.FileSystem.DeleteFile(BYTE4 & ".tmp")
                                End If

                                If Err.Number <> 0 Then
                                    MESSAGEACTIVE = True
                                    Reply = MsgBox("Could not write " & NetFiles(0, AQ) & " to " & BYTE2 & vbCrLf & "Make sure that you have write access to this Folder," & vbCrLf & "and then re-synchronise", vbOKOnly + vbCritical, "NETWORK FILE COPY ERROR")
                                    Err.Clear()
                                End If

                            End If

                            ' dif is forced True once a name match is found, so the missing-file
                            ' branch below does not copy the file again.
                            dif = True

                            Exit Do
                        End If

                        I = I + 1
                    Loop

                    ' No local file had this name, so the network file is copied in fresh.
                    If dif = False Then
                        If FileIO.FileSystem.FileExists(BYTE4) Then FileIO.FileSystem.DeleteFile(BYTE4)
                        FileIO.FileSystem.CopyFile(BYTE3, BYTE4, True)

                        If Err.Number <> 0 Then
                            MESSAGEACTIVE = True
                            Reply = MsgBox("Could not write " & NetFiles(0, AQ) & " to " & BYTE2 & vbCrLf & "Make sure that you have write access to this Folder," & vbCrLf & "and then re-synchronise", vbOKOnly + vbCritical, "NETWORK FILE COPY ERROR")
                            Err.Clear()
                        End If

                    End If

                Next AQ

            Loop

            ' Qa8 is reset per network path and overwritten per folder, so only the last note for
            ' that path is displayed.
            If Qa8 <> "" Then

                CURRENT_LINE = Qa8
                ADD_DISPLAYLINES()

            End If

        Next

        ' The closing line is added only when the display already holds entries.
        If UBound(DISPLAYLINES) <> 0 Then

            CURRENT_LINE = " Synchronisation of your computer is finished."
            ADD_DISPLAYLINES()

            SHOWDISPLAY()

        End If

        SPEAK("ding")

        Label1.Height = 38
        Label1.Text = "Synchronised - Insert Tag"
        Label1.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
        Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))


        ' PARENTPATH is reassigned so it ends holding the local root, since the loop above set it
        ' for DoesDirectoryExist.
        PARENTPATH = PathName
        ' SUBMESSAGE is set just before ADDtoLOG so any logged error is attributed to this
        ' routine.
        SUBMESSAGE = "ReadTags.NetworkUpdateMe"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub

End Class
