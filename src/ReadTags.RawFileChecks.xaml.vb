Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Re-scores a saved raw tag file. It copies the file into RawTags and takes the team number
    ''' and tag ID from the file name. With ERRORTRAP set, errors do not stop the run; any error is
    ''' logged once at the end under SUBMESSAGE.
    ''' </summary>
    Private Sub DebugScoreTag() 'this routine will allow you to step through the score which assisted in reasolving some arithmetic anomolies in leg scoring.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim Colon As Integer
        Dim READFILENUMBER As Integer
        If My.Computer.FileSystem.FileExists(DebugRawTagsPath & "\" & DebugRawTagFile) = True Then
            ReDim TAGFILE(1)
            READFILENUMBER = FreeFile()
            FileOpen(READFILENUMBER, DebugRawTagsPath & "\" & DebugRawTagFile, OpenMode.Input)
            I = 1
            Do While EOF(READFILENUMBER) = False
                CURRENT_LINE = LineInput(READFILENUMBER)
                TAGFILE(I) = CURRENT_LINE
                ' TAGFILE is 1-based and always has one spare slot past the last line read.
                ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                I = I + 1
            Loop
            FileClose(READFILENUMBER)
            ' Drops the last four characters, the extension, from the file name.
            CONDENSED = Strings.Left(DebugRawTagFile, Len(DebugRawTagFile) - 4)

            'This is the new stuff I added on to reconstruct the array from the .csv file and locate it in "RawTags\"
            DIRNAME = "RawTags"
            DoesDirectoryExist()
            If DIREXISTS = False Then
                DUMMYLINE = PARENTPATH & "\RawTags"
                My.Computer.FileSystem.CreateDirectory(DUMMYLINE)
            End If
            WRITEFILENUMBER = FreeFile()
            THISFILENAME = PARENTPATH & "\RawTags\" & DebugRawTagFile
            FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)
            Dim SIZE As Integer = UBound(TAGFILE)
            J = 1
            Do While J <= SIZE
                LINECONTENTS = TAGFILE(J)
                Print(WRITEFILENUMBER, LINECONTENTS & Chr(13) & Chr(10))
                J = J + 1
            Loop
            FileClose(WRITEFILENUMBER)

            TAGTEAMNUMBER = ""
            Colon = InStr(1, CONDENSED, "_")
            If Colon <> 0 Then
                ' Team number is the text before the first underscore, or empty if there is none.
                TAGTEAMNUMBER = Strings.Left(CONDENSED, Colon - 1)
            End If
            Colon = InStrRev(CONDENSED, "_")
            ' Keeps Len - Colon - 1 characters from the right, skipping the space that follows the
            ' underscores in a raw file name such as "42_____ ABCD".
            TAGIDALPHA = Right(CONDENSED, Len(CONDENSED) - Colon - 1)
            TAGID = Dec2Hex(Alpha2Dec(TAGIDALPHA).ToString)
            ' Pads to six hex digits, so "A3F" becomes "000A3F". Longer values keep only their
            ' rightmost six.
            TAGID = Right(("000000" & TAGID), 6)
            LoadList1()
            ' Clears the pointer and combo flags so scoring runs as a single tag. The score, save,
            ' print and summary steps then run in that order.
            Do_Tag_Pointer = 0
            ComboON = False
            COMBORESULTS = False
            New_Tag_Scoring()
            SaveScoredTag()
            PrintTagTeamResult()
            ComboDoSummaryFiles()

            SUBMESSAGE = "ReadTags.DebugScoreTag"
            If Err.Number <> 0 Then ADDtoLOG()
        End If

    End Sub

    ''' <summary>
    ''' Inserts RawString and RawRank into the parallel 1-based arrays in rising rank order, always
    ''' leaving an empty slot at UBound.
    ''' </summary>
    Private Sub RawFileSort()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim I, K, J As Integer
        If UBound(RawSortFile) = 1 Then
            RawSortFile(1) = RawString
            RawSortIndex(1) = RawRank
            ReDim Preserve RawSortFile(2)
            ReDim Preserve RawSortIndex(2)
            Exit Sub
        End If

        'first find where the new one fits
        I = 1
        Do
            ' A strict < places a new record after earlier records of equal rank, so their arrival
            ' order is kept.
            If RawRank < RawSortIndex(I) Then Exit Do
            I = I + 1
        Loop While I < UBound(RawSortFile)

        'enlarge by one if expanding still
        ReDim Preserve RawSortFile(UBound(RawSortFile) + 1)
        ReDim Preserve RawSortIndex(UBound(RawSortIndex) + 1)
        J = UBound(RawSortFile) - 1

        'now shift everything after I
        If I < J Then
            ' Copies from the top down so each record moves before its slot is overwritten. Record
            ' J-1 moves into the former spare slot J.
            For K = I To J
                RawSortFile(J + I - K) = RawSortFile(J + I - K - 1)
                RawSortIndex(J + I - K) = RawSortIndex(J + I - K - 1)
            Next
        End If

        RawSortFile(I) = RawString
        RawSortIndex(I) = RawRank

        SUBMESSAGE = "ReadTags.RawFileSort"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub FindFileChanges()
        ' This function compares the file sizes of root files that were loaded when the window was opened 'LoadedRootFiles() with the files found in the later scan 'LocalRootBytes(). If the file size on disk has changed, the fileindex() number is added to the list 'RootFilesOnNetwork for later reload in routine Form_update.

        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim MESSAGETEXT As String = ""
        ReDim LocalRootFiles(100, 0)
        BYTE1 = PARENTPATH

        RootFilesOnNetwork = ","
        RootFind()

        Dim THISROOTFILE As String 'Added 10/28/2018
        ' Files are compared by position, so a file counts as changed only when the same name sits
        ' at the same index with a different size.
        For I = 1 To UBound(LocalRootFiles, 2)
            THISROOTFILE = LocalRootFiles(0, I)
            ' Files past the end of the loaded list are never compared.
            If I > UBound(LoadedRootFiles, 2) Then Exit For
            If LoadedRootFiles(0, I) = THISROOTFILE And LoadedRootFiles(1, I) <> LocalRootFiles(1, I) Then
                If UCase(THISROOTFILE) <> "TAGREADER_OPTIONS.TXT" Then MESSAGETEXT = MESSAGETEXT & THISROOTFILE & Chr(13) & Chr(10)
            End If
        Next I



        'MESSAGETEXT to be sent to main window
        If MESSAGETEXT <> "" Then
            MESSAGETEXT = "These files have been updated." & Chr(13) & Chr(10) & "You should restart the READ TAGS window." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & MESSAGETEXT & Chr(13) & Chr(10) & "Do you want to re-start now?" & Chr(13) & Chr(10)

            MESSAGEACTIVE = True
            Reply = MsgBox(MESSAGETEXT, MsgBoxStyle.YesNo, "Files have been updated.")
            ' 6 is the Yes reply. Form_Load runs before Form_Activate to reload the window.
            If Reply = 6 Then
                Form_Load()
                Form_Activate()
                SPLASH(2000, "Defsound", "Re-loaded.")
                Call RogaineID.DoEvents()
            End If
        End If


        SUBMESSAGE = "ReadTags.FindFileChanges"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub ProcessQueryPunch()

        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Nothing is done when there is no query punch or the course is SETTER (any case).
        If QUERYPUNCH = "" Or UCase(ThisCourse) = "SETTER" Then Exit Sub
        BYTEC = CONDENSED
        BYTE8 = "1" 'use BYTE8 as a flag to return to marker after this routine
        LostTagOrPunchShow()

        SUBMESSAGE = "ReadTags.ProcessQueryPunch"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Public Sub ReturnFromLostTag2()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim I As Integer
        Dim MESSAGETEXT As String
        Dim FLAG As Boolean = False
        If BYTE8 = "1" Then

            If UBound(CORRECTEDPUNCHES) = 0 Then
                'marshall chose to ignore instead of enter the new punch number.

            Else
                'marshall did identify and edit a punch number
                For I = 1 To UBound(CORRECTEDPUNCHES)
                    MESSAGETEXT = CORRECTEDPUNCHES(I)
                    ' Strips the "Ignore" prefix and adds the punch to the comma-terminated ignore
                    ' list.
                    If Strings.Left(MESSAGETEXT, 6) = "Ignore" Then
                        MESSAGETEXT = Right(MESSAGETEXT, Len(MESSAGETEXT) - 6)
                        IgnoredQueryPunch = IgnoredQueryPunch & MESSAGETEXT & ","
                    Else
                        ' Grows the array by one and shifts the last two entries up. The corrected
                        ' punch goes just before them, so the final two entries stay last.
                        ReDim Preserve PUNCHRAMFILE(UBound(PUNCHRAMFILE) + 1)
                        PUNCHRAMFILE(UBound(PUNCHRAMFILE)) = PUNCHRAMFILE(UBound(PUNCHRAMFILE) - 1)
                        PUNCHRAMFILE(UBound(PUNCHRAMFILE) - 1) = PUNCHRAMFILE(UBound(PUNCHRAMFILE) - 2)
                        PUNCHRAMFILE(UBound(PUNCHRAMFILE) - 2) = MESSAGETEXT
                        WritePunchSourceFile()
                        FLAG = True
                    End If
                    ' The message appears once, after the last correction, and only if a punch was
                    ' written.
                    If I = UBound(CORRECTEDPUNCHES) And FLAG <> False Then
                        MESSAGEACTIVE = True
                        Reply = MsgBox(" Punchnums.txt updated. " & Chr(13) & Chr(10) & " You should re-score this Tag.", MsgBoxStyle.Information, "PUNCH ADDED")
                    End If

                Next
            End If
        ElseIf BYTE8 = "2" Then
            '   Return from Reconfigure a tag with 
        End If
        SUBMESSAGE = "ReadTags.ReturnFromLostTag2"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub


    Private Sub DoesRawTagExist()
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim READFILENAME, PARTIALFILENAME As String
        Dim READPATH As String
        Dim SLASH, READFILENUMBER As Integer
        RECORDLENGTH = 0
        READPATH = PARENTPATH & "\RawTags"
        For Each READFILENAME In System.IO.Directory.GetFiles(READPATH)
            PARTIALFILENAME = READFILENAME
            SLASH = InStrRev(READFILENAME, "\")
            PARTIALFILENAME = Right(READFILENAME, Len(READFILENAME) - SLASH)
            ' Only the first file whose name contains the tag ID (any case) is counted.
            If InStr(1, PARTIALFILENAME, ReadingTagID, CompareMethod.Text) <> 0 Then
                READFILENUMBER = FreeFile()
                FileOpen(READFILENUMBER, READPATH & "\" & PARTIALFILENAME, OpenMode.Input)
                Do While EOF(READFILENUMBER) = False
                    CURRENT_LINE = LineInput(READFILENUMBER)
                    RECORDLENGTH = RECORDLENGTH + 1
                    If CURRENT_LINE = "END" Then Exit Do
                Loop
                FileClose(READFILENUMBER)
                Exit For
            End If
        Next

        ' The count includes the END line. Subtracting 2 turns 12 lines into 10 records, and
        ' counts below 2 become 0.
        If RECORDLENGTH >= 2 Then
            RECORDLENGTH = RECORDLENGTH - 2
        Else
            RECORDLENGTH = 0
        End If

        SUBMESSAGE = "ReadTags.DoesRawTagExist"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
