' Synchronises local files with copies found on the network and keeps numbered backups of any
' local file that gets replaced. For each entry in HomeFiles, NetTransfer sorts its network
' candidates by NetSeconds and compares them with the local file, newest first, using
' AreFilesSame. It drops identical or older candidates and asks ChooseNetOrHomeFile to decide for
' the three text files it names. It then backs up or deletes the local file and copies the chosen
' network file over it. ChooseNetOrHomeFile and MakeVersion pass data through shared fields rather
' than arguments: TransferFileName, HomeFilePath, NetFilePath, FileTimeDifference, ShortNetName
' and KeepHomeFile.
Imports System
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ReadTags
    Inherits Window

    ''' <summary>
    ''' Works in place on each HomeFiles(FN).FilesOnNet list, using slot 0 as an unused slot.
    ''' Whatever entries remain after filtering are copied over the local file and reported through
    ''' CURRENT_LINE, ADD_DISPLAYLINES and SHOWDISPLAY.
    ''' </summary>
    Private Sub NetTransfer()
        '---------------------
        If ERRORTRAP = True Then On Error Resume Next
        ' HomeFiles is used from index 1, so an upper bound of 0 means there is nothing to
        ' synchronise.
        If UBound(HomeFiles) = 0 Then Exit Sub

        Dim HomeCopyIndex As Integer
        Dim FileIndex As Integer
        Dim LargestVersion As Integer

        For FN = 1 To UBound(HomeFiles)

            ' step through HomeFiles
            Dim HOMENAME As String = HomeFiles(FN).MyName
            Dim HOMEPATH As String = HomeFiles(FN).MyPath
            ' HomeFNum is the candidate count before filtering; the downward loop below is bounded
            ' by it even though the array shrinks during that loop.
            Dim HomeFNum As Integer = UBound(HomeFiles(FN).FilesOnNet)

            If UBound(HomeFiles(FN).FilesOnNet) > 1 Then

                ' One extra slot past the last candidate serves as the swap buffer for the sort;
                ' it stays at the end of the list until it is trimmed after filtering.
                ReDim Preserve HomeFiles(FN).FilesOnNet(HomeFNum + 1)

                ' Sort the Net files by date
                For BubbleSortIndex = 1 To HomeFNum - 1
                    ' Bubble sort, ascending by NetSeconds, so the highest index holds the newest
                    ' network copy. For example, seconds 40, -5, 10 become -5, 10, 40.
                    For BubbleSortIndex2 = 1 To HomeFNum - 1
                        Dim Bubble0 As Long = HomeFiles(FN).FilesOnNet(BubbleSortIndex2).NetSeconds
                        Dim Bubble1 As Long = HomeFiles(FN).FilesOnNet(BubbleSortIndex2 + 1).NetSeconds
                        If Bubble1 < Bubble0 Then
                            HomeFiles(FN).FilesOnNet(HomeFNum + 1) = HomeFiles(FN).FilesOnNet(BubbleSortIndex2 + 1)
                            HomeFiles(FN).FilesOnNet(BubbleSortIndex2 + 1) = HomeFiles(FN).FilesOnNet(BubbleSortIndex2)
                            HomeFiles(FN).FilesOnNet(BubbleSortIndex2) = HomeFiles(FN).FilesOnNet(HomeFNum + 1)
                        End If
                    Next BubbleSortIndex2
                Next BubbleSortIndex
            End If

            ' Get rid of files which have the wrong size, the same size and date,
            ' home file if there is no net file,
            ' and net files that are out of date
            For TransferIndex = HomeFNum To 1 Step -1

                ' Walks from the newest candidate down. Every later entry has already been
                ' removed, or the loop has exited, by the time an earlier one is examined.
                If UBound(HomeFiles(FN).FilesOnNet) = 0 Then Exit For
                HomeFiles(FN).FilesOnNet(TransferIndex).Same = False
                BYTE3 = HOMEPATH & "\" & HOMENAME
                BYTE4 = HomeFiles(FN).FilesOnNet(TransferIndex).NetPath & "\" & HOMENAME
                ' AreFilesSame compares the two paths placed in BYTE3 and BYTE4 and reports
                ' through FILESARESAME.
                AreFilesSame()

                ' An identical network copy needs no transfer, so it is removed from the list
                ' whatever its age.
                If FILESARESAME = True Then
                    ' Net Found: identical file
                    If HomeFiles(FN).FilesOnNet(TransferIndex).NetSeconds >= 0 Then
                        ' copy later file if Files are identical
                        For TransferIndex2 = TransferIndex To UBound(HomeFiles(FN).FilesOnNet) - 1
                            ' Shifting every later element down one place deletes this entry; the
                            ' trailing swap slot moves down with them.
                            HomeFiles(FN).FilesOnNet(TransferIndex2) = HomeFiles(FN).FilesOnNet(TransferIndex2 + 1)
                        Next TransferIndex2
                        ' The array is only shrunk while it has more than two slots, so a short
                        ' list keeps its last slot.
                        If UBound(HomeFiles(FN).FilesOnNet) > 2 Then
                            ReDim Preserve HomeFiles(FN).FilesOnNet(UBound(HomeFiles(FN).FilesOnNet) - 1)
                        End If
                        ' An identical copy in the first, oldest position empties the whole list,
                        ' so nothing is copied for this home file.
                        If TransferIndex = 1 Then
                            ReDim HomeFiles(FN).FilesOnNet(0)
                        End If
                    Else
                        ' get rid of out-of-date file 
                        For TransferIndex2 = TransferIndex To UBound(HomeFiles(FN).FilesOnNet) - 1
                            HomeFiles(FN).FilesOnNet(TransferIndex2) = HomeFiles(FN).FilesOnNet(TransferIndex2 + 1)
                        Next TransferIndex2
                        If UBound(HomeFiles(FN).FilesOnNet) > 2 Then
                            ReDim Preserve HomeFiles(FN).FilesOnNet(UBound(HomeFiles(FN).FilesOnNet) - 1)
                        End If
                    End If

                Else
                    ' Files are not the same
                    BYTE8 = UCase(HomeFiles(FN).MyName)
                    ' Only these three names get a content-based decision. Any other differing
                    ' file goes straight to the date test that follows.
                    If BYTE8 = "TAGNUMS.TXT" Or BYTE8 = "PUNCHNUMS.TXT" Or BYTE8 = "TAGREADER_OPTIONS.TXT" Then
                        '
                        FileTimeDifference = HomeFiles(FN).FilesOnNet(TransferIndex).NetSeconds
                        HomeFilePath = HomeFiles(FN).MyPath
                        NetFilePath = HomeFiles(FN).FilesOnNet(TransferIndex).NetPath
                        TransferFileName = BYTE8
                        ShortNetName = HomeFiles(FN).FilesOnNet(TransferIndex).ShortPath
                        KeepHomeFile = False
                        ' ChooseNetOrHomeFile reads the shared fields set just above and leaves
                        ' its decision in KeepHomeFile.
                        ChooseNetOrHomeFile()
                        If KeepHomeFile = False Then
                            ' Overwriting NetSeconds turns the user's or the rule's decision into
                            ' the sign test below: 100 takes the keep branch and -10 takes the
                            ' discard branch.
                            HomeFiles(FN).FilesOnNet(TransferIndex).NetSeconds = 100  ' set seconds to non-zero: transfer file without seeing message
                        Else
                            HomeFiles(FN).FilesOnNet(TransferIndex).NetSeconds = -10  ' set seconds to negative: get rid of the Net file 
                        End If

                    End If
                    ' A differing copy that is not older than the home file is kept. It and any
                    ' entries after it are moved to the front of the list, and the scan stops.
                    If HomeFiles(FN).FilesOnNet(TransferIndex).NetSeconds >= 0 Then
                        ' the date is later than home, so keep this one and get rid of all later ones
                        HomeCopyIndex = 1
                        For TransferIndex2 = TransferIndex To UBound(HomeFiles(FN).FilesOnNet)
                            HomeFiles(FN).FilesOnNet(HomeCopyIndex) = HomeFiles(FN).FilesOnNet(TransferIndex2)
                            HomeCopyIndex = HomeCopyIndex + 1
                        Next TransferIndex2
                        ' New upper bound = old upper bound minus TransferIndex plus 1. For
                        ' example, an upper bound of 4 with TransferIndex 3 copies slots 3 and 4
                        ' into 1 and 2, and the array becomes (2).
                        ReDim Preserve HomeFiles(FN).FilesOnNet(UBound(HomeFiles(FN).FilesOnNet) - TransferIndex + 1)
                        Exit For

                    Else
                        ' Net Files also further on the Net (probably to their originator)
                        For TransferIndex2 = TransferIndex To UBound(HomeFiles(FN).FilesOnNet) - 1
                            HomeFiles(FN).FilesOnNet(TransferIndex2) = HomeFiles(FN).FilesOnNet(TransferIndex2 + 1)
                        Next TransferIndex2
                        ' A differing, older copy is dropped. Truncating to TransferIndex - 1 also
                        ' discards everything above it, which the downward scan has already
                        ' handled.
                        ReDim Preserve HomeFiles(FN).FilesOnNet(TransferIndex - 1)
                    End If
                End If
                ' Stops early once the list is empty, because the per-index access at the top of
                ' the loop needs a non-empty array.
                If UBound(HomeFiles(FN).FilesOnNet) = 0 Then Exit For ' Nothing left to look for
            Next TransferIndex

            ' Removes the trailing slot left from the sort, so only real candidates are copied. A
            ' single unsorted candidate never had that slot and is left alone.
            If UBound(HomeFiles(FN).FilesOnNet) > 1 Then
                ReDim Preserve HomeFiles(FN).FilesOnNet(UBound(HomeFiles(FN).FilesOnNet) - 1)
            End If
            ' Each remaining entry is copied in turn onto the same local path, so a later copy
            ' overwrites an earlier one.
            For TransferIndex = 1 To UBound(HomeFiles(FN).FilesOnNet)
                Dim TransferInNetPath As String = HomeFiles(FN).FilesOnNet(TransferIndex).NetPath
                If FileIO.FileSystem.FileExists(HOMEPATH & "\" & HOMENAME) Then
                    ' Back up Home file if it is different from Net File
                    CURRENT_LINE = ""
                    ' Splits the name at its last dot. For TAGNUMS.TXT, RootName is TAGNUMS and
                    ' Extension is TXT.
                    FileIndex = InStrRev(HOMENAME, ".", -1, CompareMethod.Text)
                    Dim RootName As String
                    Dim Extension As String
                    Dim GamesName As String
                    Extension = Right(HOMENAME, Len(HOMENAME) - FileIndex)
                    RootName = Strings.Left(HOMENAME, FileIndex - 1)
                    LargestVersion = 0
                    Dim FileInfo As String
                    Dim SHORTFILENAME As String
                    Dim Version As Integer
                    ' Finds the highest existing backup number. For TAGNUMS(23).TXT, the text
                    ' after the first "(" is 23).TXT; cutting at the last ")" leaves 23, so Val
                    ' gives 23. The test is a case-insensitive substring match on ROOT(.
                    For Each FileInfo In IO.Directory.GetFiles(HOMEPATH)
                        SHORTFILENAME = FileInfo
                        FileIndex = InStrRev(SHORTFILENAME, "\", -1, CompareMethod.Text)
                        GamesName = UCase(Right(SHORTFILENAME, Len(SHORTFILENAME) - FileIndex))
                        FileIndex = InStr(GamesName, UCase(RootName) & "(")
                        If FileIndex <> 0 Then
                            FileIndex = InStr(GamesName, "(", CompareMethod.Text)
                            GamesName = Right(GamesName, Len(GamesName) - FileIndex)
                            ' The variable GAMES now looks like "23).ms2"
                            FileIndex = InStrRev(GamesName, ")", -1, CompareMethod.Text)
                            GamesName = Strings.Left(GamesName, FileIndex - 1)
                            Version = Val(GamesName)
                            If Version > LargestVersion Then LargestVersion = Version
                        End If
                    Next

                    ' The local file is only renamed when it differs from the newest numbered
                    ' backup. Otherwise an identical backup already exists.
                    If LargestVersion <> 0 Then
                        BYTE3 = HOMEPATH & "\" & HOMENAME
                        BYTE4 = HOMEPATH & "\" & RootName & "(" & LargestVersion.ToString & ")." & Extension
                        AreFilesSame()
                        ' The new backup number is one above the largest found. For example, 23
                        ' gives TAGNUMS(24).TXT, and the message is kept for the report below.
                        If FILESARESAME = False Then
                            LargestVersion = LargestVersion + 1
                            BYTE4 = HOMEPATH & "\" & RootName & "(" & LargestVersion.ToString & ")." & Extension
                            FileIO.FileSystem.RenameFile(BYTE3, RootName & "(" & LargestVersion.ToString & ")." & Extension)
                            CURRENT_LINE = HOMENAME & " backed up as version " & LargestVersion.ToString
                        Else
                            ' The numbered backup already matches the local file, so the local
                            ' file is removed rather than backed up twice.
                            FileIO.FileSystem.DeleteFile(HOMEPATH & "\" & HOMENAME)
                        End If
                    Else
                        ' With no numbered copy found, the local file is deleted without a backup
                        ' before the network copy replaces it.
                        FileIO.FileSystem.DeleteFile(HOMEPATH & "\" & HOMENAME)
                    End If
                End If
                ' An entry without a NetPath, such as an unfilled slot, is skipped; no copy is
                ' attempted.
                If TransferInNetPath Is Nothing Then
                    a1 = 1
                Else
                    ' Overwrite is True, so an existing local file left in place here is replaced.
                    FileIO.FileSystem.CopyFile(TransferInNetPath & "\" & HOMENAME, HOMEPATH & "\" & HOMENAME, True)
                    ' Err.Number is only meaningful because On Error Resume Next let CopyFile's
                    ' failure fall through to this line.
                    If Err.Number <> 0 Then
                        MESSAGEACTIVE = True
                        Reply = MsgBox("Could not write " & HOMENAME & " to " & HOMEPATH &
                                       vbCrLf & "Make sure that you have write access to this Folder," & vbCrLf & "and then re-synchronise",
                                       MsgBoxStyle.Critical, "LOCAL FILE COPY ERROR")
                        Err.Clear()
                    Else

                        ' A non-empty CURRENT_LINE means a backup was made above, so the copy line
                        ' is emitted first and the backup note becomes a second line.
                        If CURRENT_LINE = "" Then
                            CURRENT_LINE = HOMENAME & " copied from " & HomeFiles(FN).FilesOnNet(TransferIndex).ShortPath
                        Else
                            CURRENT_LINE = HOMENAME & " copied from " & HomeFiles(FN).FilesOnNet(TransferIndex).ShortPath
                            ADD_DISPLAYLINES()
                            CURRENT_LINE = "        Original backed up as version " & LargestVersion.ToString & "."
                        End If
                        ADD_DISPLAYLINES()
                        SHOWDISPLAY()
                    End If
                End If
            Next TransferIndex
        Next FN
        ' Adds a blank separator line after all home files are processed.
        CURRENT_LINE = " "
        ADD_DISPLAYLINES()
        SUBMESSAGE = "ReadTags.NetTransfer"
        ' Any error still pending is logged under this routine's name.
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Decides whether the local or the network version of TAGNUMS.TXT, PUNCHNUMS.TXT or
    ''' TAGREADER_OPTIONS.TXT should win. It decides without asking in some cases and asks the user
    ''' in others. It sets KeepHomeFile, and on a Yes answer it makes a numbered backup through
    ''' MakeVersion.
    ''' </summary>
    Private Sub ChooseNetOrHomeFile()
        '------------------------------
        If ERRORTRAP = True Then On Error Resume Next
        Dim SELECTED As Integer

        ' SELECTED 1 and 3 use row counting below, and 2 uses line counts. Any other name leaves
        ' it at 0, which falls into the row-counting branch with both counts at zero.
        If TransferFileName = "TAGNUMS.TXT" Then
            SELECTED = 1
        ElseIf TransferFileName = "PUNCHNUMS.TXT" Then
            SELECTED = 3
        ElseIf TransferFileName = "TAGREADER_OPTIONS.TXT" Then
            SELECTED = 2
        End If
        ' fill Home array with the current text
        Dim FileWholeName As String = HomeFilePath & "\" & TransferFileName
        ' With no local file there is nothing to protect, so the network copy is taken.
        If My.Computer.FileSystem.FileExists(FileWholeName) = False Then
            KeepHomeFile = False
            Exit Sub
        End If
        ' Lines are stored from index 1, so UBound(HomeContents) equals the number of lines read.
        ReDim HomeContents(0)
        Dim CurrentFile As Integer = FreeFile()
        FileOpen(CurrentFile, FileWholeName, OpenMode.Input)
        Dim FileLine As String
        Do Until EOF(CurrentFile)
            FileLine = LineInput(CurrentFile)
            ReDim Preserve HomeContents(UBound(HomeContents) + 1)
            HomeContents(UBound(HomeContents)) = FileLine
        Loop
        FileClose(CurrentFile)

        ' Only use home file if it is different
        '-------------------------------------------------------------------------------
        FileWholeName = NetFilePath & "\" & TransferFileName
        ' Without a network file there is nothing to take, so the local file is kept.
        If My.Computer.FileSystem.FileExists(FileWholeName) = False Then
            KeepHomeFile = True
            Exit Sub
        End If
        ' fill the Net array
        ReDim NetContents(0)
        CurrentFile = FreeFile()
        FileOpen(CurrentFile, FileWholeName, OpenMode.Input)
        Do Until EOF(CurrentFile)
            FileLine = LineInput(CurrentFile)
            ReDim Preserve NetContents(UBound(NetContents) + 1)
            NetContents(UBound(NetContents)) = FileLine
        Loop
        FileClose(CurrentFile)

        Dim HomeSplitCount, HomeTagCount As Integer
        HomeSplitCount = 0 ' Tag Numbers in the home file
        HomeTagCount = 0 ' further Tag Numbers in the home file

        Dim SplitIndex As Integer
        Dim SplitIndex2 As Integer
        ' count the Tag Numbers or Punch Numbers on the home
        If SELECTED = 1 Or SELECTED = 3 Then
            ' Counting starts at the fourth line; the first three lines are not counted.
            For SplitIndex = 4 To UBound(HomeContents)
                CURRENT_LINE = HomeContents(SplitIndex)
                ' Each call is expected to take the next field from CURRENT_LINE into BYTE0.
                ' PUNCHNUMS.TXT rows skip three leading fields, and tag rows skip one.
                GetDelimitedText() ' get the Team, Entrant Name or Site Name
                If SELECTED = 3 Then
                    GetDelimitedText() ' get the Entrant Name
                    GetDelimitedText() ' get the Punch Number
                End If
                GetDelimitedText()
                ' A row counts when the field after the skipped ones is non-empty. The fields that
                ' follow are tallied separately.
                If BYTE0 <> "" Then ' it is a Tag Number 
                    'count Tag Numbers which belong to the Team
                    HomeSplitCount = HomeSplitCount + 1
                    ' This loop ends only when CURRENT_LINE becomes empty, so it depends on
                    ' GetDelimitedText consuming the line.
                    Do
                        If CURRENT_LINE = "" Then Exit Do
                        GetDelimitedText()
                        If BYTE0 = "" Then Continue Do
                        HomeTagCount = HomeTagCount + 1
                    Loop
                End If
            Next SplitIndex
        End If

        ' count the Tag Numbers or Punch Numbers on the Net
        Dim NetSplitCount As Integer = 0
        Dim NetTagCount As Integer = 0
        If SELECTED = 1 Or SELECTED = 3 Then
            For SplitIndex = 4 To UBound(NetContents)
                CURRENT_LINE = NetContents(SplitIndex)
                GetDelimitedText()
                If SELECTED = 3 Then
                    GetDelimitedText() ' get the Entrant Name
                    GetDelimitedText() ' get the Punch Number
                End If
                GetDelimitedText()
                If BYTE0 <> "" Then
                    ' count the tag numbers which belong to the Team
                    NetSplitCount = NetSplitCount + 1

                    Do
                        If CURRENT_LINE = "" Then Exit Do
                        GetDelimitedText()
                        If BYTE0 = "" Then Continue Do
                        NetTagCount = NetTagCount + 1
                    Loop
                End If
            Next SplitIndex
        End If

        Dim MESSAGE As String = ""

        ' Messages for TAGREADER_OPTIONS.TXT
        If SELECTED = 2 Then
            ' For the options file, size means line count and FileTimeDifference gives direction:
            ' zero or below is treated as an older network file, above zero as newer.
            If UBound(HomeContents) > UBound(NetContents) And FileTimeDifference <= 0 Then
                MESSAGE = "There is an older but smaller file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your old file will be backed up with a version number."

            ElseIf UBound(HomeContents) < UBound(NetContents) And FileTimeDifference >= 0 Then
                MESSAGE = "There is a newer but smaller file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your old file will be backed up with a version number."

            ElseIf UBound(HomeContents) = UBound(NetContents) Then
                ' Same line count: equal time keeps the local file, and a newer network file is
                ' taken without asking. Only an older network file prompts the user.
                If FileTimeDifference = 0 Then
                    KeepHomeFile = True
                    Exit Sub
                ElseIf FileTimeDifference > 0 Then
                    KeepHomeFile = False
                    Exit Sub
                Else
                    MESSAGE = "There is an older file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                             "Do you want to download it to this computer?" & vbCrLf &
                             "If so, your old file will be backed up with a version number."
                End If
            ElseIf FileTimeDifference > 0 Then
                MESSAGE = "There is a newer but smaller file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your old file will be backed up with a version number."

            Else
                MESSAGE = "There is an older but bigger file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your old file will be backed up with a version number."
            End If

            If MESSAGE <> "" Then
                MESSAGEACTIVE = True
                ' DefaultButton2 makes No the default, and 7 is the No result. So declining keeps
                ' the local file, and Yes backs it up and takes the network copy.
                Reply = MsgBox(MESSAGE, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Information, "CHECK THE FILES MANUALLY.")
                If Reply = 7 Then
                    KeepHomeFile = True
                Else
                    KeepHomeFile = False
                    ' The rename leaves no local file at that path, so NetTransfer's own backup
                    ' step later finds nothing to back up.
                    MakeVersion()
                End If
            End If
        Else

            ' Deal with differences in the TAGNUMS.TXT and PUNCHNUMS.TXT Files
            '-----------------------------------------------------------------
            KeepHomeFile = False
            ' For tag and punch files, size means the number of rows with a tag or punch number.
            ' KeepHomeFile starts False, so any case that sets no message takes the network copy
            ' silently.
            If HomeSplitCount > NetSplitCount And FileTimeDifference <= 0 Then
                MESSAGE = "There is an older file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your existing file will be backed up with a version number."

            ElseIf HomeSplitCount < NetSplitCount And FileTimeDifference >= 0 Then
                MESSAGE = "There is a newer but smaller file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                          "Do you want to download it to this computer?" & vbCrLf &
                          "If so, your old file will be backed up with a version number."

            Else
                ' Equal row counts with a newer network file, for example 5 rows each and
                ' FileTimeDifference 30, leave MESSAGE empty, and the network file is taken.
                If HomeSplitCount = NetSplitCount Then
                    If FileTimeDifference <= 0 Then
                        ' the Net file is older, but has the same number of Tag Nums.
                        MESSAGE = "There is an older file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                                  "Do you want to download it to this computer?" & vbCrLf &
                                  "If so, your existing file will be backed up with a version number."
                    End If

                Else
                    ' Home has more or fewer Tag Numbers than Net
                    If FileTimeDifference >= 0 Then
                        MESSAGE = "There is a newer but smaller file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                                  "Do you want to download it to this computer?" & vbCrLf &
                                  "If so, your old file will be backed up with a version number."
                    Else
                        ' files are different and the home file is newer
                        MESSAGE = "There is an older but larger file " & TransferFileName & " in " & ShortNetName & vbCrLf &
                                  "Do you want to download it to this computer?" & vbCrLf &
                                  "If so, your old file will be backed up with a version number."
                    End If
                End If
            End If

            ' Same prompt handling as for the options file: No keeps the local file, and Yes backs
            ' it up first.
            If MESSAGE <> "" Then
                MESSAGEACTIVE = True
                Reply = MsgBox(MESSAGE, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Information, "CHECK THE FILES MANUALLY.")
                If Reply = 7 Then
                    KeepHomeFile = True
                Else
                    KeepHomeFile = False
                    MakeVersion()
                End If
            End If
        End If
        SUBMESSAGE = "ReadTags.ChooseNetOrHomeFile"
        ' Any error still pending is logged under this routine's name.
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Renames the local TransferFileName in HomeFilePath to the next free numbered name, one above
    ''' the largest existing number or 1 if none exists.
    ''' </summary>
    Private Sub MakeVersion()

        If ERRORTRAP = True Then On Error Resume Next

        Dim Version As Integer
        Dim FileIndex As Integer
        Dim FileInfo As String
        Dim SHORTFILENAME As String
        Dim GamesName As String
        Dim HOMEPATH As String = HomeFilePath
        Dim HOMENAME As String = TransferFileName
        FileIndex = InStrRev(HOMENAME, ".", -1, CompareMethod.Text)
        Dim Extension As String
        Dim RUMPFILENAME As String
        Extension = Right(HOMENAME, Len(HOMENAME) - FileIndex)
        RUMPFILENAME = Strings.Left(HOMENAME, FileIndex - 1)
        Version = 0
        For Each FileInfo In IO.Directory.GetFiles(HOMEPATH)
            SHORTFILENAME = FileInfo
            FileIndex = InStrRev(SHORTFILENAME, "\", -1, CompareMethod.Text)
            GamesName = UCase(Right(SHORTFILENAME, Len(SHORTFILENAME) - FileIndex))
            ' This is a case-insensitive substring test, so any file name containing ROOT( adds
            ' its number to the search.
            FileIndex = InStr(GamesName, UCase(RUMPFILENAME) & "(")
            If FileIndex <> 0 Then
                FileIndex = InStr(GamesName, "(", CompareMethod.Text)
                GamesName = Right(GamesName, Len(GamesName) - FileIndex)
                ' The variable GAMES now looks like "23).ms2"
                FileIndex = InStrRev(GamesName, ")", -1, CompareMethod.Text)
                GamesName = Strings.Left(GamesName, FileIndex - 1)
                Dim smallversion As Integer = Val(GamesName)
                If smallversion > Version Then Version = smallversion
            End If
        Next
        ' For example, with TAGNUMS(1).TXT and TAGNUMS(3).TXT present, Version becomes 4.
        Version = Version + 1
        BYTE3 = HOMEPATH & "\" & HOMENAME
        BYTE4 = HOMEPATH & "\" & RUMPFILENAME & "(" & Version.ToString & ")." & Extension
        ' RenameFile takes only the new file name, so the backup stays in the same folder.
        FileIO.FileSystem.RenameFile(BYTE3, RUMPFILENAME & "(" & Version.ToString & ")." & Extension)
        SUBMESSAGE = "ReadTags.MakeVersion"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
