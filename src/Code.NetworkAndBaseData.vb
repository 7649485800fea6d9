' Handles a punch-reader program's options file, network folder checks and hex field decoding,
' with all routines sharing module-level state such as CURRENT_LINE, BYTE0 to BYTE5, CheckSum and
' STATECOUNTER. ReadEventReference fills PUNCHFILE from Punch_Options.txt and sets TIMESHIFT and
' CHANGEDATE, and WritePunchOptions writes PUNCHFILE back, so it must run after PUNCHFILE is
' loaded. ValidateNet write-tests each folder in NETWORKPATHS and keeps one marker file per
' reachable computer in PARENTPATH; RemoveNetsOnLine deletes that marker. The Read and Decode
' routines take two-character hex fields off CURRENT_LINE through GetSpaceData or GetDelimitedText
' and read each one from BYTE0. They seed a checksum with 5A, add the data bytes, reduce it mod
' 256 and compare it with the final field; on a mismatch they set STATECOUNTER to 200 and
' DONEXTINLOOP.
Partial Module Code

    Public Sub ReadEventReference()

        If ERRORTRAP = True Then On Error Resume Next
        CHANGEDATE = ""
        CURRENT_LINE = ""
        TIMESHIFT = 0
        Dim ANS As String
        ' Slot 0 is never filled, so file lines are stored from index 1, which is where
        ' WritePunchOptions starts writing. If the file is missing, PUNCHFILE keeps only slot 0,
        ' TIMESHIFT stays 0 and CHANGEDATE stays empty.
        ReDim PUNCHFILE(0)
        FILEOPENED = False

        ' Dir returns the file name when the file exists and an empty string when it does not;
        ' UCase makes the name comparison case-insensitive.
        ANS = Dir(PARENTPATH & "\Punch_Options.txt")
        If UCase(ANS) = "PUNCH_OPTIONS.TXT" Then
            FILEOPENED = True
            Dim READFILENAME As Integer
            READFILENAME = FreeFile()
            FileOpen(READFILENAME, PARENTPATH & "\Punch_Options.txt", OpenMode.Input)
            Dim J As Integer
            If Not EOF(READFILENAME) Then
                CURRENT_LINE = LineInput(READFILENAME)
                ReDim Preserve PUNCHFILE(UBound(PUNCHFILE) + 1)
                PUNCHFILE(UBound(PUNCHFILE)) = CURRENT_LINE
            End If
            ' J counts the first line already read, and each loop pass adds one, so J matches the
            ' 1-based line number of ANS.
            J = 1
            Do
                ANS = ""
                If EOF(READFILENAME) Then Exit Do
                ANS = LineInput(READFILENAME)
                ReDim Preserve PUNCHFILE(UBound(PUNCHFILE) + 1)
                PUNCHFILE(UBound(PUNCHFILE)) = ANS
                J = J + 1
                If J = 21 Then
                    If InStr(1, ANS, "Timeshift=", CompareMethod.Text) Then
                        ANS = Right(ANS, Len(ANS) - 10)
                    End If
                    TIMESHIFT = Val(ANS)
                End If
                If J = 22 Then
                    ANS = Replace(ANS, "a.m.", "AM")
                    ANS = Replace(ANS, "p.m.", "PM")
                    CHANGEDATE = ANS
                End If
            Loop
            FileClose(READFILENAME)
        End If

        SUBMESSAGE = "Code.Sub ReadEventReference"
        If Err.Number <> 0 Then AddToLog()
    End Sub

    Public Sub ValidateNet()
        If ERRORTRAP = True Then On Error Resume Next
        Dim S10, SE, swipe, THENETWORKPATH, RANDOM, PATERROR0, PATERROR1, PATERROR2, FOLDERNAME1, SWIPEREAD As String
        Dim FULLFILENAME As String
        Dim PATERROR As Boolean = False
        Dim FILENUMBER1 As Integer
        Dim PATHFOUND As Boolean
        Dim GOTONETPATH As Boolean = False
        Dim I, K As Integer
        Dim NETFOLDEREXISTS, FILEEXISTS, DUMMY As Boolean

        ' Having only slot 0 means no paths are configured, and READ_TAGS.ReturnFromValidate is
        ' still called on this early exit.
        If UBound(NETWORKPATHS) = 0 Then
            READ_TAGS.ReturnFromValidate()
            Exit Sub
        End If

        PATERROR0 = ""
        For I = 1 To UBound(NETWORKPATHS)
            PATERROR2 = NETWORKPATHS(I)
            If PATERROR2 <> "" Then PATERROR0 = PATERROR0 & PATERROR2 & vbCrLf
        Next
        READ_TAGS.OpenDisplay()
        CURRENT_LINE = PATERROR0
        MESSAGE1 = "" : MESSAGE2 = "" : MESSAGE3 = ""
        FOLDERNAME1 = "__" & My.Computer.Name

        Do
            Call GetLine()
            If BYTE0 = "" And CURRENT_LINE = "" Then
                Exit Do
            Else
                If BYTE0 <> "" Then
                    ' CURRENT_LINE is reused for display text, so the unread rest of the path list
                    ' is kept in SWIPE and restored at NEXTPATH before the next GetLine.
                    SWIPE = CURRENT_LINE
                    CURRENT_LINE = " Searching " & BYTE0
                    ADD_DISPLAYLINES()
                    SHOWDISPLAY()
                    RogaineID.DoEvents()
                    THENETWORKPATH = BYTE0
                    If My.Computer.FileSystem.DirectoryExists(BYTE0) = False Then
                        PATERROR = True
                        MESSAGE1 = MESSAGE1 & "The Folder " & BYTE0 & " can not be found." & vbCrLf &
                            "If it is not on the network yet, when it joins the network," & vbCrLf &
                                   "make sure you SYNCHRONISE it from its Network menu." & vbCrLf
                        ' A missing folder also loses its computer's marker file, so it is no
                        ' longer listed as online.
                        Call RemoveNetsOnLine()
                        GoTo NEXTPATH
                    End If

                    PATHFOUND = False
                    Randomize() : Dim sTempString As String
                    ' Rnd is in [0,1), so the token is a whole number from 1,000,000 to about
                    ' 101,000,000. The folder counts as writable only if this exact token is read
                    ' back from TemporaryTest.txt.
                    STempString = CStr(CLng(100000000 * Rnd() + 1000000))
                    FILENUMBER1 = FreeFile()
                    FULLFILENAME = BYTE0 & "\TemporaryTest.txt"
                    FILEEXISTS = FileIO.FileSystem.FileExists(FULLFILENAME)
                    ' A leftover test file is cleared of read-only attributes and deleted first,
                    ' so an old token can't be read back as a false pass.
                    If FILEEXISTS = True Then
                        IO.File.SetAttributes(FULLFILENAME, IO.FileAttributes.Normal)
                        FileIO.FileSystem.DeleteFile(FULLFILENAME)
                    End If
                    FileOpen(FILENUMBER1, FULLFILENAME, OpenMode.Output)
                    Print(FILENUMBER1, STempString & vbCrLf)
                    FileClose(FILENUMBER1)
                    ' Under On Error Resume Next, a failed open or print only shows up here.
                    ' Err.Clear stops that error from also being logged by AddToLog at the end.
                    If Err.Number <> 0 Then
                        BYTE1 = Err.Description
                        Err.Clear()
                        MESSAGE2 = MESSAGE2 & "Can't write to " & BYTE0 & "." & vbCrLf &
                                   "Check permissions for that computer/folder and try again." & vbCrLf
                    End If

                    If My.Computer.FileSystem.FileExists(FULLFILENAME) Then
                        SWIPEREAD = "" : FILENUMBER1 = FreeFile()
                        FileOpen(FILENUMBER1, FULLFILENAME, OpenMode.Input)
                        If Not EOF(FILENUMBER1) Then SWIPEREAD = LineInput(FILENUMBER1)
                        FileClose(FILENUMBER1)
                        If SWIPEREAD = STempString Then PATHFOUND = True
                        Call IO.File.SetAttributes(FULLFILENAME, IO.FileAttributes.Normal)
                        FileIO.FileSystem.DeleteFile(FULLFILENAME)
                        If Err.Number <> 0 Then
                            BYTE2 = Err.Description
                            Err.Clear()
                        End If
                    End If
                    If PATHFOUND = False Then
                        PATERROR = True
                        MESSAGE3 = MESSAGE3 & "The Folder " & BYTE0 & " exists but cannot be written to." & vbCrLf &
                                   "You must allow writes to this folder And its sub-folders." & vbCrLf
                        GoTo NEXTPATH
                    End If
                    GOTONETPATH = True
                    ' The marker name comes from the folder's computer or drive. "\\server\share"
                    ' becomes "__server\share" and is cut at the first backslash to "__server".
                    ' "D:\Data" becomes "__D__\Data" and then "__D__". Any other form becomes
                    ' "UnknownComputer".
                    If InStr(BYTE0, "\\") Then
                        BYTE1 = Replace(BYTE0, "\\", "__")
                    Else
                        If InStr(BYTE0, ":") Then
                            BYTE1 = "__" & Replace(BYTE0, ":", "__")
                        Else
                            BYTE1 = "UnknownComputer"
                        End If
                    End If
                    K = InStr(BYTE1, "\")
                    If K > 0 Then BYTE1 = Left(BYTE1, K - 1)
                    S10 = PARENTPATH & "\" & BYTE1 & ".txt"
                    FILEEXISTS = FileIO.FileSystem.FileExists(S10)
                    ' The marker file holds the validated path and is written only if it doesn't
                    ' already exist, so an existing marker keeps its first path.
                    If FILEEXISTS = False Then
                        FILENUMBER1 = FreeFile()
                        FileOpen(FILENUMBER1, S10, OpenMode.Output)
                        Print(FILENUMBER1, BYTE0 & vbCrLf)
                        FileClose(FILENUMBER1)
                    End If

NEXTPATH:
                    CURRENT_LINE = SWIPE
                End If
            End If
        Loop

        ' A missing or unwritable folder sets PATERROR. When every folder is missing, no splash is shown.
        If PATERROR = False Then
            SPLASH((1000), "Ding", "Paths Validated.")
        Else
            If GOTONETPATH = True Then SPLASH((1000), "Ding", "Some but not all Paths Validated.")
        End If
        CURRENT_LINE = " Finished Validation test."
        ADD_DISPLAYLINES() : SHOWDISPLAY()
        ' READ_TAGS.ReturnFromValidate is called whether or not any path validated.
        READ_TAGS.ReturnFromValidate()

        SUBMESSAGE = "Code.ValidateNet"
        If Err.Number <> 0 Then AddToLog()
    End Sub

    Private Sub UpdateNetsOnLine()

    End Sub

    ''' <summary>
    ''' Builds the marker name from BYTE0 exactly as ValidateNet does, so it deletes the same
    ''' PARENTPATH file that ValidateNet creates. Attributes are reset first so a read-only marker
    ''' can still be deleted.
    ''' </summary>
    Private Sub RemoveNetsOnLine()
        If ERRORTRAP = True Then On Error Resume Next
        If InStr(BYTE0, "\\") Then
            BYTE1 = Replace(BYTE0, "\\", "__")
        Else
            If InStr(BYTE0, ":") Then
                BYTE1 = "__" & Replace(BYTE0, ":", "__")
            Else
                BYTE1 = "UnknownComputer"
            End If
        End If
        Dim K As Integer
        K = InStr(BYTE1, "\")
        If K > 0 Then BYTE1 = Left(BYTE1, K - 1)
        Dim FOUND As Boolean
        Dim S10 As String
        S10 = PARENTPATH & "\" & BYTE1 & ".txt"
        FOUND = FileIO.FileSystem.FileExists(S10)
        If FOUND = True Then
            Call IO.File.SetAttributes(S10, IO.FileAttributes.Normal)
            FileIO.FileSystem.DeleteFile(S10)
        End If

        SUBMESSAGE = "Code.RemoveNetsOnLine"
        If Err.Number <> 0 Then AddToLog()
    End Sub

    Public Sub LogOffOnlineNet()

    End Sub

    ''' <summary>
    ''' Overwrites Punch_Options.txt with PUNCHFILE(1) onward, one line each; if PUNCHFILE holds
    ''' only slot 0, the file is left empty. This routine has no error trap of its own.
    ''' </summary>
    Public Sub WritePunchOptions()
        Dim I As Integer
        Dim SAVEOPTIONSFILE As Integer
        SAVEOPTIONSFILE = FreeFile()
        FileOpen(SAVEOPTIONSFILE, PARENTPATH & "\Punch_Options.txt", OpenMode.Output)
        For I = 1 To UBound(PUNCHFILE)
            Print(SAVEOPTIONSFILE, PUNCHFILE(I) & vbCrLf)
        Next
        FileClose(SAVEOPTIONSFILE)
    End Sub

    ''' <summary>
    ''' Returns 0 for an empty string or any character outside 0-9 and A-F after upper-casing, so
    ''' "5A" gives 90 while "G1" gives 0, the same as "0".
    ''' </summary>
    Public Function Hex2Dec(ByVal HexNum As String) As Long
        Dim I As Integer
        Dim CurChar As String
        Dim Length As Integer
        Dim value As Long
        value = 0 : Length = Len(HexNum)
        If Length = 0 Then GoTo EndConvert
        HexNum = UCase(HexNum)
        For I = 1 To Length
            ' Taking the first character of the rightmost Length-I+1 characters selects the I-th
            ' character from the left.
            CurChar = Left(Right(HexNum, Length - I + 1), 1)
            Select Case CurChar
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"
                    ' Hex digit found; do nothing
                Case Else
                    ' Invalid Hex digit found
                    GoTo EndConvert
            End Select
        Next I
        value = CLng(CDec("&H" & HexNum))
EndConvert:
        Hex2Dec = value
    End Function

    Public Function Dec2Hex(ByVal DecNum As String) As String
        Dim StrHexNum As String
        ' Pads the hex form to eight digits with leading zeros, so "255" gives "000000FF".
        StrHexNum = Right("00000000" & Hex(DecNum), 8)
        ' Check for negative numbers > -32768
        If Val(DecNum) < 0 And Val(DecNum) > -32768 Then
            StrHexNum = "FFFF" & Right(StrHexNum, 4)
        End If
        Dec2Hex = StrHexNum
    End Function

    ''' <summary>
    ''' Works from the last character to the first, putting four bits in front of the result for
    ''' each digit, so "A3" gives "10100011". Any other character, including lowercase a-f, adds no
    ''' bits.
    ''' </summary>
    Public Function Hex2Bin(ByVal NumIn As String) As String
        Dim CurChar As String
        Dim NumLng As String
        Dim NumBin As String
        NumBin = "" : NumLng = NumIn
        Do While Len(NumLng) >= 1
            CurChar = Right(NumLng, 1)
            NumLng = Left(NumLng, Len(NumLng) - 1)
            Select Case CurChar
                Case "0" : NumBin = "0000" & NumBin
                Case "1" : NumBin = "0001" & NumBin
                Case "2" : NumBin = "0010" & NumBin
                Case "3" : NumBin = "0011" & NumBin
                Case "4" : NumBin = "0100" & NumBin
                Case "5" : NumBin = "0101" & NumBin
                Case "6" : NumBin = "0110" & NumBin
                Case "7" : NumBin = "0111" & NumBin
                Case "8" : NumBin = "1000" & NumBin
                Case "9" : NumBin = "1001" & NumBin
                Case "A" : NumBin = "1010" & NumBin
                Case "B" : NumBin = "1011" & NumBin
                Case "C" : NumBin = "1100" & NumBin
                Case "D" : NumBin = "1101" & NumBin
                Case "E" : NumBin = "1110" & NumBin
                Case "F" : NumBin = "1111" & NumBin
            End Select
        Loop
        Hex2Bin = NumBin
    End Function

    ''' <summary>
    ''' Expects a space followed by a two-character field, so " 5A 12" sets BYTE0 to "5A" and leaves
    ''' " 12". ERROR1 is cleared only on success; on failure BYTE0 keeps its previous value.
    ''' </summary>
    Public Sub GetSpaceData()
        ERROR1 = True
        If Left(CURRENT_LINE, 1) <> " " Or CURRENT_LINE = "" Then Exit Sub
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        If Len(CURRENT_LINE) < 2 Then Exit Sub
        BYTE0 = Left(CURRENT_LINE, 2)
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
        ERROR1 = False
    End Sub

    Public Sub ReadBaseTime()
        If ERRORTRAP = True Then On Error Resume Next
        Dim P1 As Long
        ' The first field is consumed without being used in the checksum or the time.
        Call GetDelimitedText()
        CheckSum = Hex2Dec("5A")

        PUNCHREADTIME = 0 : NEGATIVE = False

        Call GetDelimitedText()
        BYTE1 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        P1 = (Hex2Dec(BYTE0))
        ' The top bit of the first byte is a sign flag. It is removed here and applied after the
        ' checksum passes, by subtracting 2^31 (twice 1073741824).
        If P1 > 127 Then P1 = P1 - 128 : NEGATIVE = True
        ' The four bytes are combined big-endian, weighting the first by 16^6 (2^24). For example,
        ' 80 00 00 01 gives 1 and then -2147483647 after the sign step.
        PUNCHREADTIME = PUNCHREADTIME + ((16.0 ^ 6) * Convert.ToDouble(P1))

        Call GetDelimitedText()
        BYTE2 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        PUNCHREADTIME = PUNCHREADTIME + ((16.0 ^ 4) * Hex2Dec(BYTE0))

        Call GetDelimitedText()
        BYTE3 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        PUNCHREADTIME = PUNCHREADTIME + ((16.0 ^ 2) * Hex2Dec(BYTE0))

        Call GetDelimitedText()
        BYTE4 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        PUNCHREADTIME = PUNCHREADTIME + Hex2Dec(BYTE0)

        Call GetDelimitedText()
        BYTE5 = BYTE0
        ' The checksum is 90 plus the four data bytes, mod 256. For 00 00 00 01 that is 91, so the
        ' fifth field must be 5B.
        CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            ErrorMessage = "Reading Time Checksum error."
            DONEXTINLOOP = True
        Else
            If NEGATIVE = True Then PUNCHREADTIME = PUNCHREADTIME - 1073741824 - 1073741824
            SUBMESSAGE = "Code.ReadBaseTime"
            If Err.Number <> 0 Then AddToLog()
        End If
    End Sub

    Public Sub Seconds2Time()
        If ERRORTRAP = True Then On Error Resume Next
        Dim TT As Date
        If CStr(PUNCHREFERENCETIME) <> "" Then
            ' The count is divided by 1382400 before being added as seconds, so 2764800 adds 2
            ' seconds. A negative PUNCHEIGHTHS takes one more second off.
            TT = DateAdd(DateInterval.Second, PUNCHREADTIME / 1382400, PUNCHREFERENCETIME)
            If PUNCHEIGHTHS < 0 Then TT = DateAdd(DateInterval.Second, -1, TT)
        End If
        DISPLAYTIME = TT.ToString
        SUBMESSAGE = "code.Seconds2Time"
        If PUNCHREFERENCETIME.ToString = "1/01/0001 12:00:00 a.m." Then
            SUBMESSAGE = SUBMESSAGE + " Punch not programmed with Ref Time."
        End If
        If Err.Number <> 0 Then AddToLog()
    End Sub

    Public Sub ReadBaseID()
        If ERRORTRAP = True Then On Error Resume Next
        ' This bit because of different structure
        CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 2)
        CheckSum = Hex2Dec("5A")
        BASEIDSUM = 0
        Call GetSpaceData()
        BYTE1 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        ' BASEIDSUM is the plain sum of the three ID bytes mod 256, with no 5A seed, unlike
        ' CheckSum.
        BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        Call GetSpaceData()
        BYTE2 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        Call GetSpaceData()
        BYTE3 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        BASEIDSUM = BASEIDSUM + Hex2Dec(BYTE0)
        BASEIDSUM = BASEIDSUM Mod 256
        Call GetSpaceData()
        BYTE5 = BYTE0
        CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "Checksum Error in Punch ID."
        Else
            ' The three bytes are joined as one hex number, so "01","02","03" gives "010203",
            ' which Hex2Dec turns into 66051 before Dec2Alpha.
            BASEID = BYTE1 & BYTE2 & BYTE3
            BASEIDALPHA = Dec2Alpha(Hex2Dec(BASEID))
            SUBMESSAGE = "Code.ReadBaseID"
            If Err.Number <> 0 Then AddToLog()
        End If
    End Sub

    Public Sub DecodeRecordCount()
        Dim S1 As String = "Code.DecodeRecordCount " & CURRENT_LINE & ". "
        If ERRORTRAP = True Then On Error Resume Next
        Call ReadBaseE2ROM()
        ' ReadBaseE2ROM sets STATECOUNTER to 200 on failure, so no count is built from BYTERECORD.
        If STATECOUNTER = 200 Then Exit Sub
        Dim PIN7MAX As Long = Hex2Dec(BYTERECORD(15))
        Dim I As Integer
        Dim TRIMEDMAX As Integer
        ' TRIMEDMAX is 14 minus the first index where a byte differs from the next one, and stays
        ' 0 when bytes 0 to 15 all match. With BYTERECORD(15) = "02" and the first change between
        ' 3 and 4, the count is 16*2+11 = 43. Str adds a leading space, giving " 43".
        For I = 0 To 14
            If BYTERECORD(I + 1) <> BYTERECORD(I) Then
                TRIMEDMAX = 14 - I
                Exit For
            End If
        Next
        RECORDTEXT = Str(16 * PIN7MAX + TRIMEDMAX)

        SUBMESSAGE = S1
        If Err.Number <> 0 Then AddToLog()
    End Sub

    Public Sub DecodeRecordCountOld()
        If ERRORTRAP = True Then On Error Resume Next
        Dim S1 As String = "Code.DecodeRecordCount " & CURRENT_LINE & ". "
        CheckSum = Hex2Dec("5A")
        ' The first field is skipped.
        Call GetDelimitedText()
        Call GetDelimitedText()
        BYTE1 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetDelimitedText()
        BYTE2 = BYTE0
        CheckSum = CheckSum + Hex2Dec(BYTE0)
        Call GetDelimitedText()
        BYTE5 = BYTE0
        CheckSum = CheckSum Mod 256
        If CheckSum <> Hex2Dec(BYTE0) Then
            STATECOUNTER = 200
            DONEXTINLOOP = True
            ErrorMessage = "DecodeRecordCountOld."
        Else
            ' The two bytes form a big-endian 16-bit count, so "01","2C" gives "012C", which is
            ' 300. Its checksum is 90+1+44 = 135, so the last field is 87.
            RECORDTEXT = Str(Hex2Dec(BYTE1 & BYTE2))
            SUBMESSAGE = S1
            If Err.Number <> 0 Then AddToLog()
        End If
    End Sub


End Module
