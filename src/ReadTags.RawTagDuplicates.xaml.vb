' Partial window class that reconciles a team tag's punch lines in TAGFILE with the copy saved
' under RawTags\<condensed>.raw, and creates raw files for tags returning from a lost tag.
' IsRawTagSame loads the saved file into TEMPSTORE, counts lines that are missing, moved or extra,
' and either sets SameRawTagExists or lets the user keep the tag, take the file (SwapRawData) or
' merge both by time. RemoveRawtagDuplicates drops near-repeat punches and rebuilds the header
' line. ReturnFromLostTag and MakeRawTag build headers and call WriteRawTagFile and the scoring
' and save routines once per unscored tag. All methods share module-wide globals such as TAGFILE,
' CURRENT_LINE, BYTE0 and BYTE8.
Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Compares the tag held in TAGFILE (header at index 1, lines from 2 up to "END") with its
    ''' saved raw file. If both match line for line it sets SameRawTagExists; otherwise it may
    ''' rewrite TAGFILE according to the user's answer.
    ''' </summary>
    Private Sub IsRawTagSame()

        'CHECKS IF RAW TAG OF SCORED TAG ALREADY EXISTS

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' DIRNAME is set before DoesDirectoryExist is called, and DIREXISTS is tested right after
        ' it.
        DIRNAME = "RawTags"
        DoesDirectoryExist()

        If Not DIREXISTS Then Exit Sub
        ' The condensed name is the team number padded with underscores to 7 characters, then a
        ' space, then TEMPCONDENSED. For example, team "12" with TEMPCONDENSED "A1" gives "12_____
        ' A1". With no team number the prefix is seven underscores and a space.
        If TAGTEAMNUMBER = "" Then
            CONDENSED = Right("_______ ", 8) + TEMPCONDENSED
        Else
            Dim tempstring As String = Strings.Left(TAGTEAMNUMBER + "_______", 7)
            CONDENSED = Right(tempstring + " ", 8) + TEMPCONDENSED
        End If
        THISFILENAME = PARENTPATH + "\RawTags\" + CONDENSED + ".raw"

        If Not FileIO.FileSystem.FileExists(THISFILENAME) Then Exit Sub

        ' The comparison is case-insensitive, so "Setter" and "SETTER" both skip the check.
        If UCase(ThisCourse) = "SETTER" Then Exit Sub

        ' These arrays are filled from index 1 on, so index 0 stays empty.
        ReDim TEMPSTORE(0)
        ReDim AlreadyScored(0)
        Dim SAVEDSKIP As String
        Dim CURRENTSTORE As String
        Dim REPLY As Integer
        Dim NUMBERNEWLINES As Integer = 0
        Dim LINESINTAGFILE As Integer
        Dim NEWLINESINTAGFILE As Integer
        Dim DIFFERENTLINES As Integer = 0
        ReDim FileScored(0)

        ' Open the raw tag file to read it into the memory.

        Dim F As Integer = FreeFile()
        ' Reading stops right after the first line that starts with "END", so anything after it in
        ' the file is ignored.
        FileOpen(F, THISFILENAME, OpenMode.Input)
        Do Until EOF(F)
            CURRENT_LINE = LineInput(F)
            ReDim Preserve TEMPSTORE(UBound(TEMPSTORE) + 1)
            TEMPSTORE(UBound(TEMPSTORE)) = CURRENT_LINE
            If Strings.Left(CURRENT_LINE, 3) = "END" Then Exit Do
        Loop

        FileClose(F)
        ' This adds one empty slot at the end. TEMPSTORE(UBound - 1) is then the END line, and the
        ' loops below stop at UBound - 2 or UBound - 1 to match.
        ReDim Preserve TEMPSTORE(UBound(TEMPSTORE) + 1)

        'REMOVE REFERENCETIME FROM TAG 0 LINE PREVIOUSLY ADDED

        Dim P As Integer = InStrRev(TEMPSTORE(1), "Ref")
        ' Everything from the character just before the last "Ref" onward is cut off, so the saved
        ' header no longer carries its reference time. P = 1 or 0 leaves the line as it is.
        If P > 1 Then
            TEMPSTORE(1) = Strings.Left(TEMPSTORE(1), P - 2)
        End If

        For I = 2 To (UBound(TEMPSTORE) - 2)
            If I > UBound(TAGFILE) Then Exit For
            CURRENTSTORE = TAGFILE(I)
            Dim FoundDupe As Boolean = False
            SAVEDSKIP = ""
            For J = 2 To (UBound(TEMPSTORE) - 1)
                SAVEDSKIP = TEMPSTORE(J)
                If CURRENTSTORE = TEMPSTORE(J) Then
                    FoundDupe = True
                    If I <> J Then
                        DIFFERENTLINES = DIFFERENTLINES + 1
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            Next J
            If FoundDupe = False Then
                NUMBERNEWLINES = NUMBERNEWLINES + 1
            End If
        Next I

        Dim A, B As Date
        LINESINTAGFILE = 0
        ' This is the index of END in TAGFILE, or 0 if there is none. Because data starts at index
        ' 2, the index also measures how many lines the tag has.
        For I = 2 To UBound(TAGFILE)
            If TAGFILE(I) = "END" Then
                LINESINTAGFILE = I
                Exit For
            End If
        Next I

        NEWLINESINTAGFILE = 0
        For I = 2 To UBound(TEMPSTORE)
            If TEMPSTORE(I) = "END" Then
                NEWLINESINTAGFILE = I
                Exit For
            End If
        Next I

        ' A positive value means the tag has more lines than the saved file, and a negative value
        ' means the file has more. For example, END at 9 in TAGFILE and at 7 in the file gives 2.
        Dim DIFFLINES As Integer = LINESINTAGFILE - NEWLINESINTAGFILE

        'IF ALL TAG LINES MATCH EXACTLY THEN DON'T BOTHER

        If DIFFLINES = 0 And NUMBERNEWLINES = 0 And DIFFERENTLINES = 0 Then
            SameRawTagExists = True
        Else
            ' Chain courses leave a differing tag untouched, with no prompt and no flag.
            If Strings.Left(ThisCourse, 5) = "Chain" Then
                Exit Sub
            End If
            Dim MSBACTION As Integer = 0
            REPLY = 0
            ' When lines are only reordered (DIFFERENTLINES alone), or when ComboON is set, no
            ' prompt is shown and TAGFILE is kept.
            If (DIFFLINES <> 0 Or NUMBERNEWLINES <> 0) And ComboON = False Then
                BYTE9 = ThisCourse
                CURRENTSTORE = "A Rawtag file " & CONDENSED & " already exists." & vbCrLf &
                               "This TAG has " & LINESINTAGFILE & " lines, and the file has " & NEWLINESINTAGFILE & " lines."
                Dim MESSAGELINE As String
                If DIFFLINES > 0 And NUMBERNEWLINES <> 0 Then
                    MESSAGELINE = CURRENTSTORE & vbCrLf &
                        "The TAG has " & DIFFLINES & " new lines in it." & vbCrLf &
                        "but there are " & NUMBERNEWLINES & " different lines in the saved file." & vbCrLf &
                        "Click 'YES' to keep the TAG lines only, 'NO' to combine all the lines, or '" &
                        "CANCEL' to ignore this TAG."
                    MSBACTION = 2
                ElseIf DIFFLINES = 0 Then
                    MESSAGELINE = CURRENTSTORE &
                        "There are " & NUMBERNEWLINES & " different lines in the saved file." & vbCrLf &
                        "Click 'YES' to keep the TAG lines only, 'NO' to combine all the lines, or '" &
                        "CANCEL' to ignore this TAG."
                    MSBACTION = 2
                ElseIf DIFFLINES < 0 And NUMBERNEWLINES = 0 Then
                    MESSAGELINE = CURRENTSTORE & "The FILE has " & -DIFFLINES & " more lines than the TAG," & vbCrLf &
                        "but all the TAG lines are already in the FILE." & vbCrLf & "Click 'OK' to over-write the existing file, or" &
                        " 'CANCEL' to ignore this TAG."
                    MSBACTION = 3
                ElseIf DIFFLINES > 0 And NUMBERNEWLINES = 0 Then
                    MESSAGELINE = CURRENTSTORE & vbCrLf & "The TAG has " & DIFFLINES & " new lines in it." & vbCrLf &
                        "but there are no different lines in the saved file." & vbCrLf & "Click 'YES' to over-write the " &
                                "existing file, or" & " 'NO' to ignore this TAG."
                    MSBACTION = 1
                Else
                    MESSAGELINE = CURRENTSTORE & "The FILE has " & -DIFFLINES & " more lines than the Tag," & vbCrLf &
                        "and there are " & NUMBERNEWLINES & " different lines." & vbCrLf &
                        "Click 'YES' to keep the TAG lines only, 'NO' to combine all the lines, or " &
                        "'CANCEL' to ignore this TAG."
                    MSBACTION = 2
                End If

                If MSBACTION = 1 Then
                    MESSAGEACTIVE = True
                    REPLY = MsgBox(MESSAGELINE, MsgBoxStyle.YesNo, "TAG ALREADY SCORED DIFFERENTLY.")
                ElseIf MSBACTION = 2 Then
                    MESSAGEACTIVE = True
                    ' The style flags add up to the YesNoCancel value, so the user sees
                    ' Yes/No/Cancel with the third button (Cancel) as the default.
                    REPLY = MsgBox(MESSAGELINE, MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton3 + MsgBoxStyle.AbortRetryIgnore,
                        "TAG ALREADY SCORED DIFFERENTLY.")
                ElseIf MSBACTION = 3 Then
                    MESSAGEACTIVE = True
                    ' Cancel is the default button here.
                    REPLY = MsgBox(MESSAGELINE, MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, "TAG ALREADY SCORED DIFFERENTLY.")
                End If

                ' Yes or OK keeps TAGFILE as it is. No means "take the file" for action 1 and
                ' "combine" for action 2. Cancel always replaces TAGFILE with the saved lines.
                If REPLY = MsgBoxResult.No Then
                    If MSBACTION = 1 Then
                        SwapRawData()
                    ElseIf MSBACTION = 2 Then
                        'CHECK EACH ENTRY.  IF IT EXISTS IN THE MEMORY ALREADY THEN DECLARE A
                        ' BOOLEAN DUPE TO TRUE, IF NOT FALSE
                        For I = 2 To (UBound(TEMPSTORE) - 2)
                            CURRENTSTORE = TEMPSTORE(I)
                            Dim FoundDupe As Boolean = False
                            SAVEDSKIP = ""
                            ' Saved data lines that do not appear in the tag, up to its END, are
                            ' collected in AlreadyScored.
                            For J = 2 To (UBound(TAGFILE) - 1)
                                SAVEDSKIP = TAGFILE(J)
                                If SAVEDSKIP = "END" Then Exit For
                                If CURRENTSTORE = TAGFILE(J) Then
                                    FoundDupe = True
                                    Exit For
                                End If
                            Next J
                            'CREATE NEW TAG FILE WITHOUT ANY DUPLICATES
                            If FoundDupe = False Then
                                'carry forward
                                If AlreadyScored(UBound(AlreadyScored)) <> CURRENTSTORE Then
                                    ' A line equal to the last one added is skipped, so
                                    ' consecutive repeats are stored once.
                                    ReDim Preserve AlreadyScored(UBound(AlreadyScored) + 1)
                                    AlreadyScored(UBound(AlreadyScored)) = CURRENTSTORE
                                End If
                            End If
                        Next I

                        Dim TEMPORARYFILE() As String
                        ReDim TEMPORARYFILE(0)
                        ' This is the read pointer into AlreadyScored. Entries are consumed in
                        ' file order, at most one per tag line.
                        Dim NUMBEROFEXISTINGTAGS As Integer = 1
                        Dim SKIP As String
                        ' ThisReferenceTime is set before MakePunchtime2Date converts CURRENT_LINE
                        ' into LineTime.
                        ThisReferenceTime = PUNCHREFERENCETIME

                        For I = 2 To (UBound(TAGFILE) - 1)
                            CURRENTSTORE = TAGFILE(I)
                            If CURRENTSTORE = "END" Then Exit For
                            ReDim Preserve TEMPORARYFILE(UBound(TEMPORARYFILE) + 1)
                            TEMPORARYFILE(UBound(TEMPORARYFILE)) = CURRENTSTORE
                            CURRENT_LINE = TAGFILE(I)
                            MakePunchtime2Date()
                            A = LineTime
                            If NUMBEROFEXISTINGTAGS <= UBound(AlreadyScored) Then
                                SKIP = AlreadyScored(NUMBEROFEXISTINGTAGS)
                                CURRENT_LINE = AlreadyScored(NUMBEROFEXISTINGTAGS)
                                MakePunchtime2Date()
                                B = LineTime
                                ' If the tag line is later than the next saved line, the saved
                                ' line goes first. For example, tag times 10:00 and 10:05 with a
                                ' saved 10:03 give 10:00, 10:03, 10:05.
                                If A.Ticks > B.Ticks Then
                                    If Strings.Left(SKIP, 5) <> Strings.Left(CURRENTSTORE, 5) Then
                                        ReDim Preserve TEMPORARYFILE(UBound(TEMPORARYFILE) + 1)
                                        TEMPORARYFILE(UBound(TEMPORARYFILE)) = TEMPORARYFILE(UBound(TEMPORARYFILE) - 1)
                                        TEMPORARYFILE(UBound(TEMPORARYFILE) - 1) = SKIP
                                        NUMBEROFEXISTINGTAGS = NUMBEROFEXISTINGTAGS + 1
                                    Else
                                        ' When the first five characters are the same, the saved
                                        ' line replaces the tag line instead of being inserted.
                                        TEMPORARYFILE(UBound(TEMPORARYFILE)) = SKIP
                                        NUMBEROFEXISTINGTAGS = NUMBEROFEXISTINGTAGS + 1
                                    End If
                                End If
                            End If
                        Next I

                        ' Saved lines later than every tag line are appended after the last tag
                        ' line, in order.
                        If NUMBEROFEXISTINGTAGS <= UBound(AlreadyScored) Then
                            For I = NUMBEROFEXISTINGTAGS To UBound(AlreadyScored)
                                SKIP = AlreadyScored(I)
                                ReDim Preserve TEMPORARYFILE(UBound(TEMPORARYFILE) + 1)
                                TEMPORARYFILE(UBound(TEMPORARYFILE)) = SKIP
                            Next I
                        End If

                        ReDim Preserve TEMPORARYFILE(UBound(TEMPORARYFILE) + 1)
                        TEMPORARYFILE(UBound(TEMPORARYFILE)) = "END"
                        SKIP = TAGFILE(1)
                        ' The header is kept at index 1 and the merged lines plus END are placed
                        ' from index 2 on, which restores the TAGFILE layout.
                        ReDim TAGFILE(UBound(TEMPORARYFILE) + 1)
                        TAGFILE(1) = SKIP
                        For J = 1 To UBound(TEMPORARYFILE)
                            TAGFILE(J + 1) = TEMPORARYFILE(J)
                        Next

                    End If

                ElseIf REPLY = MsgBoxResult.Cancel Then
                    ' For both action 2 and action 3, Cancel leaves TAGFILE holding the saved
                    ' file.
                    SwapRawData()
                End If

                SUBMESSAGE = "ReadTags.IsRawTagSame"
                ' With error trapping on, execution continues past failures, and any error left in
                ' Err is logged under this routine's name.
                If Err.Number <> 0 Then ADDtoLOG()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Replaces TAGFILE with the lines read from the saved raw file.
    ''' </summary>
    Private Sub SwapRawData()
        'SWAPS INFO FROM STORE TO WRITE TO INITIAL TEST FILE

        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' The copy includes the trailing empty slot, so TAGFILE ends with END followed by a blank
        ' entry.
        ReDim TAGFILE(UBound(TEMPSTORE))
        For I = 1 To UBound(TEMPSTORE)
            TAGFILE(I) = TEMPSTORE(I)
        Next

        SUBMESSAGE = "ReadTags.SwapRawData"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Blanks the earlier of two consecutive lines that share their first four characters and whose
    ''' times are 1 to 119 seconds apart. It then closes the gaps and rewrites the header's
    ''' reference time and check value.
    ''' </summary>
    Private Sub RemoveRawtagDuplicates()
        'ignore if less than 2 minutes elapsed punchtime
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dim LETTER As String
        Dim Q3 As Integer
        For I = 3 To UBound(TAGFILE) - 1
            If Strings.Left(TAGFILE(I), 4) = Strings.Left(TAGFILE(I - 1), 4) Then
                CURRENT_LINE = TAGFILE(I - 1)
                GetDelimitedText()
                GetDelimitedText()
                GetDelimitedText()
                ' After three GetDelimitedText calls, BYTE0 holds the field that is parsed as the
                ' punch time.
                Dim DATEONE As String = BYTE0
                CURRENT_LINE = TAGFILE(I)
                GetDelimitedText()
                GetDelimitedText()
                GetDelimitedText()
                Dim DATETWO As String = BYTE0
                Dim DIFFERENCE As Long = 0
                If IsDate(DATEONE) And IsDate(DATETWO) Then
                    DIFFERENCE = Math.Abs(DateDiff("s", CDate(DATEONE), CDate(DATETWO)))
                End If

                ' For example, 10:00:00 and 10:01:30 are 90 seconds apart, so the first line is
                ' cleared. Identical times (0 seconds) and unparseable dates are kept.
                If DIFFERENCE > 0 And DIFFERENCE < 120 Then
                    TAGFILE(I - 1) = ""
                End If
            End If
        Next I

        I = 2
        Do
            If TAGFILE(I) = "" Then
                J = UBound(TAGFILE)
                If I < J Then
                    For K = I To J - 1
                        TAGFILE(K) = TAGFILE(K + 1)
                    Next K
                    ReDim Preserve TAGFILE(UBound(TAGFILE) - 1)
                End If
            Else
                I = I + 1
            End If
        Loop Until I >= UBound(TAGFILE)
        'update reference time to this time
        CURRENT_LINE = TAGFILE(1)
        ' The search is case-insensitive and starts at character 20 of the header.
        Q3 = InStr(20, CURRENT_LINE, "ReferenceTime=", CompareMethod.Text)
        If Q3 <> 0 Then
            LETTER = Strings.Left(CURRENT_LINE, Q3 - 1)
            ' "ReferenceTime=" is 14 characters long, so this keeps only the text after the "=".
            CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - Q3 - 13)
            GetTabDelimitedText()
            If BYTE0 <> "" Then TAGREFERENCETIME = BYTE0
            'THE LAST BIT IS A CHECKSUM
            Dim CHECKSUM As String = Right(CURRENT_LINE, Len(CURRENT_LINE) - 6)
            ' The header is rebuilt from the text before the marker, LOCALTIME and
            ' SECURESUMSTRING, with a tab before "Check".
            CreateCheckSum()
            TAGFILE(1) = LETTER + "ReferenceTime=" + LOCALTIME + vbTab
            TAGFILE(1) = TAGFILE(1) + "Check" + SECURESUMSTRING
        End If

        SUBMESSAGE = "ReadTags.RemoveRawtagDuplicates"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' For a team given by BYTEC, builds a raw tag file for every tag that is not yet scored, and
    ''' scores and saves each one in turn.
    ''' </summary>
    Public Sub ReturnFromLostTag()
        'This subroutine creates the appropriate output files for returning from a "lost tag."
        'The CONDENSED name of the team is found from the current open Individuals file.
        'The appropriate ""condensed.raw" file is then opened from the RAWTAGS file in the current directory.
        'This information is imported to the TAGS section, the pointers reset, and the tags totalled.
        'If a team form has already been created, it is updated automatically, and the setter information revised.
        'TAGRAMFILE contains the Individual's name and ID number.

        'To call this routine, a "pointer" to the relevant line in TEAMSFILE() must be supplied in string BYTE8.
        'The team ID number must be supplied in BYTEC,
        'so this program (ReadTags) CAN NOT BE CALLED DURING THE START PROCEDURE.

        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' Any BYTE8 other than "0" is handled by ReturnFromLostTag2.
        If BYTE8 <> "0" Then
            ReturnFromLostTag2()
            Exit Sub
        End If

        ReDim TAGFILE(0)
        Dim TAG As String

        'BYTEC IS PASSED TEAM NUMBER
        TAG = BYTEC

        'BYTE8 = WORKING LINE IN TEAMSFILE

        LocalTeam = TAG
        Dim RAWTAG As String = ""

        ' NOW GET THE TEAM NO FROM THE TAGSFILE

        Dim RAWFILEITEM As String
        Dim SEARCHTAG As String
        Dim NEWRAWFILEITEM As String
        Dim LOOKUPTEAM As String
        Dim ZZ As Integer
        Dim REFERENCELINE As String
        Dim AMTAG As String
        Dim LOCALRECORD As String
        Dim DATABASE As String
        Dim X As Integer
        Dim HOLDSCON As String
        Dim LOCALRETURN As Boolean

        If TAG = "" Then
            MESSAGEACTIVE = True
            MsgBox("You have not entered a valid team number." + TAG + vbCrLf + "Exiting Lost Tag processing.")
            Exit Sub
        End If

        'GET LIST OF ALL SCORED TEAMS BUT USE TEAM LIST TO FIND WHICH RAW TAG TO USE

        FindScoredTeams()
        ' LOCALRECORD becomes a comma-wrapped list of the first tab field of each scored tag, such
        ' as ",A1,B2,". This lets whole names be matched as ",name,".
        LOCALRECORD = ","
        If UBound(TagsScored) >= 1 Then
            RAWTAG = TagsScored(1)
            For I = 1 To UBound(TagsScored)
                CURRENT_LINE = TagsScored(I)
                StripToTab()
                LOCALRECORD = LOCALRECORD + BYTE0 + ","
            Next I
        End If

        REFERENCELINE = ""

        'NEED TO SEE IF TAG HAS BEEN SCANNED BY LOOKING INTO TAGFILE
        Dim WEREFOUND As Integer = 0
        ' If no tag is scored yet, the tag comes from the first TAGRAMFILE line whose second tab
        ' field is the team. Its first field becomes the tag name (BYTE3) and its fourth field
        ' goes into BYTE4.
        If LOCALRECORD = "," Then
            For I = 1 To UBound(TAGRAMFILE)
                CURRENT_LINE = TAGRAMFILE(I)
                GetTabDelimitedText()
                BYTE2 = BYTE0
                GetTabDelimitedText()
                If BYTE0 = LocalTeam Then
                    WEREFOUND = WEREFOUND + 1
                    BYTE3 = BYTE2
                    GetTabDelimitedText()
                    GetTabDelimitedText()
                    BYTE4 = BYTE0
                    Exit For
                End If
            Next I
            ' Here MakeRawTag writes a header-only file, and its header serves as the reference
            ' line for the loop below.
            If WEREFOUND = 1 Then
                NEWRAWFILEITEM = BYTE2
                MakeRawTag()
                REFERENCELINE = TAGFILE(1)
            Else
                MESSAGEACTIVE = True
                MsgBox("There are no scored tags in team " + TAG + "." + vbCrLf + "A team score can not be found." +
                      vbCrLf + "Exiting Lost Tag processing.")
                Exit Sub
            End If

        Else

            ' The raw file name comes from the third tab field of the first scored tag. For
            ' example, "7______ABCD.txt" gives the file "7______ ABCD.raw" and BYTE8 = "ABCD", the
            ' section name that is replaced later.
            CURRENT_LINE = RAWTAG
            StripToTab()
            StripToTab()
            StripToTab()
            X = InStrRev(BYTE0, "_")
            If X = 0 Then Exit Sub

            HOLDSCON = Strings.Left(BYTE0, X) + " "
            Dim SCONTEMP As String = Right(BYTE0, Len(BYTE0) - X)
            BYTE8 = Strings.Left(BYTE0, Len(BYTE0) - 4)
            BYTE8 = Right(BYTE8, 4)
            SCONTEMP = HOLDSCON + Replace(SCONTEMP, ".txt", ".raw")
            Dim EEE As String = PARENTPATH + "\RawTags\" + SCONTEMP

            Dim DDD As String
            DDD = Dir(EEE)
            ' Dir must return exactly the expected file name, otherwise processing stops.
            If DDD <> SCONTEMP Then
                MESSAGEACTIVE = True
                MsgBox("Can't open file RawTags\" + SCONTEMP)
                Exit Sub
            End If

            'IMPORT THE SELECTED "RAWTAG" FILE

            READFILENUMBER = FreeFile()
            ' The whole file is read in, including any lines after END. The header lands at index
            ' 1 because TAGFILE was emptied above.
            FileOpen(READFILENUMBER, EEE, OpenMode.Input)
            Do While Not EOF(READFILENUMBER)
                CURRENT_LINE = LineInput(READFILENUMBER)
                ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                TAGFILE(UBound(TAGFILE)) = CURRENT_LINE
            Loop
            FileClose(READFILENUMBER)

            REFERENCELINE = TAGFILE(1)
            'NOW LOCATE AND EXTRACT FROM THE TAGFILE
            'FIRST FIND CONDENSED NAME

            For I = 1 To UBound(TeamTagString)
                CURRENT_LINE = TeamTagString(I)
                LOOKUPTEAM = ""
                ' A team entry is identified by the text before its "(". The rest after its first
                ' tab is then split on commas below.
                ZZ = InStr(1, CURRENT_LINE, "(", CompareMethod.Text)
                If ZZ <> 0 Then
                    LOOKUPTEAM = Strings.Left(CURRENT_LINE, ZZ - 1)
                End If
                If LOOKUPTEAM = TAG Then
                    StripToTab()
                    SEARCHTAG = CURRENT_LINE
                    Exit For
                End If
            Next I

            NEWRAWFILEITEM = ""

            Do
                StripToComma()
                If BYTE0 = "" Then Exit Do
                ' Only tags not already in LOCALRECORD are queued, as a comma-terminated list.
                ZZ = InStr(1, LOCALRECORD, "," + BYTE0 + ",", CompareMethod.Text)
                If ZZ = 0 Then
                    NEWRAWFILEITEM = NEWRAWFILEITEM + BYTE0 + ","
                End If
            Loop

        End If

        ' The punch lines loaded above are reused for each queued tag. Only TAGFILE(1) is
        ' rewritten for it.
        Do                                          '  FOR EVERY NEW TAG DO....
            CURRENT_LINE = NEWRAWFILEITEM
            StripToComma()
            NEWRAWFILEITEM = CURRENT_LINE
            If BYTE0 = "" Then Exit Do
            AMTAG = BYTE0
            TAGTEAMNUMBER = TAG
            TEMPCONDENSED = BYTE0
            RAWFILEITEM = REFERENCELINE                     '  GET A COMPLETE REFERENCETIME ENTRY
            X = InStr(1, RAWFILEITEM, "e=")                 '    FOR EACH NEW TAG FILE
            ' LOCALTIME is the text between the first "e=" and "Check" in the reference line.
            DATABASE = Right(RAWFILEITEM, Len(RAWFILEITEM) - X - 1)    '
            X = InStr(1, DATABASE, "Check")                 '    REMOVE CHECKSUM
            AMTAG = Strings.Left(DATABASE, X - 1)                   '
            LOCALTIME = AMTAG
            ' Every occurrence of the section name is replaced, case-insensitively. The line is
            ' then cut just before "Ref" to drop the reference time.
            AMTAG = Replace(RAWFILEITEM, BYTE8, TEMPCONDENSED, 1, -1, CompareMethod.Text)  '    REPLACE THE SECTION NAME
            X = InStr(1, AMTAG, "Ref", CompareMethod.Binary)
            AMTAG = Strings.Left(AMTAG, X - 2)
            TAGFILE(1) = AMTAG
            TempFormFlag = True                         '    (Used to add notes to "RawData")
            SameRawTagExists = False                    '    BYBASS "COMBINING" DATA BITS
            WriteRawTagFile()
            ' EXPANDED is turned off while saving and then restored to its earlier value.
            LOCALRETURN = EXPANDED
            New_Tag_Scoring()
            Text6.Text = LocalScore.ToString
            EXPANDED = False
            Command8.Content = "SAVE"
            Command8_Click()
            LoadList1()
            EXPANDED = LOCALRETURN

        Loop

        SUBMESSAGE = "ReadTags.returnFromLostTag"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Builds a minimal tag (header, END and a blank) for team LocalTeam and tag BYTE3, then writes
    ''' it with WriteRawTagFile.
    ''' </summary>
    Private Sub MakeRawTag()
        If ERRORTRAP Then
            On Error Resume Next
        End If

        ' The header uses a zero tag count, and TAGTEAMNUMBER and TEMPCONDENSED are set so that
        ' the file gets this team's condensed name.
        ReDim TAGFILE(3)
        TAGFILE(1) = "Team No. " + LocalTeam + vbTab + "Tag ID = " + BYTE3 + "   Tags=0000"
        TAGFILE(2) = "END"
        TAGFILE(3) = ""
        TAGTEAMNUMBER = LocalTeam    'USUALLY SET IN HARDCOPY
        TEMPCONDENSED = BYTE3
        TempFormFlag = True
        WriteRawTagFile()

        SUBMESSAGE = "ReadTags.MakeRawTag"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
