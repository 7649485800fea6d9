' Works out, for the team in LocalTeam, which tags have already been scored, using the files in
' the ScoredTags folder under PARENTPATH, and reads reader codes and a licence limit from
' PermitText. The routines take no parameters and return nothing except TagScore, so input and
' output pass through shared fields such as CURRENT_LINE, BYTE0, TagsScored, ScoredTagList and
' UnScoredTagList. FindScoredTeams builds tab-separated score records and sorts them with
' TagScore. HuntScoredTeams strips a team's scored tags out of a tag list. WhoScoredInTeam splits
' a team's tags into scored and unscored lists and drives the progress bars. When ERRORTRAP is
' set, each routine skips failing lines and logs them at its end through SUBMESSAGE and ADDtoLOG.
Partial Public Class ReadTags
    Inherits System.Windows.Window

    ''' <summary>
    ''' Collects one record per FINAL SCORE line in scored files whose names start with LocalTeam
    ''' and an underscore. Files are filtered by the current course when ComboON is set and by
    ''' ChainCourse when that is not empty. Records hold a code (characters 8 to 11 of the file
    ''' name), the score text, the file name and the finish time, joined by tabs, with an optional
    ''' trailing word different. TagsScored is then sorted ascending by score.
    ''' </summary>
    Private Sub FindScoredTeams()
        'enumerate scored tags directory for team's scored tags
        'there may be multiple files scored for a tag
        If ERRORTRAP Then On Error Resume Next
        Dim J As Integer
        Dim I As Integer
        Dim K As Integer
        Dim L As Integer
        Dim M As Integer
        Dim HASDIFFERENTSCORE As Boolean
        Dim STR6 As String
        Dim STR7 As String
        Dim TAG As String
        Dim FILENAME As String 'file full path for each tag file
        Dim WORK_LINE As String
        Dim FILENAMEFIELD As String 'file name with directory removed
        Dim BESTSCOREFIELD As String
        Dim STARTTIME As String 'finish time
        Dim BESTSTARTTIME As String
        Dim ANYWITHDIFFSCORE As Boolean
        Dim GoodToGo As Boolean
        Dim DateDifference As Long
        Dim DateFrom As Date
        Dim DateTo As Date
        ' Index 0 is never filled and records start at 1, so UBound equals the record count.
        ReDim TagsScored(0)

        DIRNAME = "ScoredTags"
        Call DoesDirectoryExist()
        If DIREXISTS = False Then Exit Sub
        BESTSCOREFIELD = ""
        BESTSTARTTIME = ""
        M = 0
        HASDIFFERENTSCORE = False
        ' Dir$ with vbDirectory returns the folder's name when it exists, so any other result ends
        ' the search with TagsScored empty.
        FILENAMEFIELD = Dir$(PARENTPATH & "\" & "ScoredTags", vbDirectory)
        If FILENAMEFIELD <> "ScoredTags" Then Exit Sub
        '=============================================================
        For Each FILENAME In System.IO.Directory.GetFiles(PARENTPATH & "\" & "ScoredTags")
            FILENAMEFIELD = FILENAME
            I = InStrRev(FILENAME, "\")
            FILENAMEFIELD = Microsoft.VisualBasic.Right(FILENAME, Len(FILENAME) - I)
            WORK_LINE = "\" & FILENAMEFIELD
            ' The file name itself holds no backslash, so the added leading one anchors the match
            ' to the start of the name and J is either 0 or 1.
            J = InStr(1, WORK_LINE, "\" & LocalTeam & "_", CompareMethod.Text)   'case insensitive search
            If J = 0 Then GoTo SKIPTHISFILE
            GoodToGo = True
            If ComboON = True Then
                If InStr(1, WORK_LINE, "(" & CURRENTCOURSE & ")", CompareMethod.Text) = 0 Then GoodToGo = False
            End If
            If GoodToGo = False Then GoTo SKIPTHISFILE
            STARTTIME = ""
            ' With J equal to 1, this is the file name without the backslash.
            TAG = Microsoft.VisualBasic.Right(WORK_LINE, Len(WORK_LINE) - J)
            WORK_LINE = PARENTPATH & "\ScoredTags" & WORK_LINE
            ' BYTE7 is set to the file name before LoadScoredTag2RAM runs; the loop below then
            ' reads ScoredRamLines from index 1.
            BYTE7 = FILENAMEFIELD
            If ChainCourse <> "" Then
                ' Unlike the course test above, this ChainCourse match is case sensitive.
                If InStr(FILENAMEFIELD, ChainCourse) = 0 Then
                    GoodToGo = False
                End If
            End If
            If GoodToGo = False Then GoTo SKIPTHISFILE
            Call LoadScoredTag2RAM()
            ' Once a Some of or Withdrawn line is seen, every later score record from the same
            ' file is tagged different.
            ANYWITHDIFFSCORE = False
            For L = 1 To UBound(ScoredRamLines)
                '::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
                'checking 1 scored tag file (1 scored tag list)
                '::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
                CURRENT_LINE = ScoredRamLines(L)

                If InStr(1, CURRENT_LINE, "Some of ", CompareMethod.Text) <> 0 Then ANYWITHDIFFSCORE = True
                If InStr(1, CURRENT_LINE, "Withdrawn", CompareMethod.Text) <> 0 Then ANYWITHDIFFSCORE = True
                If InStr(1, CURRENT_LINE, "finish time ", CompareMethod.Text) <> 0 Then
                    I = InStr(1, CURRENT_LINE, "finish time ", CompareMethod.Text)
                    STARTTIME = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 11)
                ElseIf InStr(1, CURRENT_LINE, "FINAL SCORE = ", CompareMethod.Text) <> 0 Then
                    ' Drops the first 14 characters, so the marker is expected at the very start
                    ' of the line.
                    STR7 = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 14)
                    ' Scores marked IGNORE share one best record across all files, because
                    ' HASDIFFERENTSCORE is not reset per file. The first one seeds the record; a
                    ' later one replaces it when its finish time is a later date, or when the best
                    ' so far has no valid date. Each such line still appends the current best
                    ' record.
                    If InStr(UCase(STR7), "IGNORE", CompareMethod.Text) <> 0 Then
                        If HASDIFFERENTSCORE = False Then
                            HASDIFFERENTSCORE = True
                            BESTSCOREFIELD = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(TAG, 11), 4) & vbTab & STR7 & vbTab & TAG & vbTab & STARTTIME
                            BESTSTARTTIME = STARTTIME
                        ElseIf (IsDate(STARTTIME) = True And IsDate(BESTSTARTTIME) = True) Then
                            DateTo = BESTSTARTTIME
                            DateFrom = STARTTIME
                            ' A positive result means the new finish time is later; for example, a
                            ' best time of 10:00:00 and a new one of 10:00:30 give 30.
                            DateDifference = DateDiff(DateInterval.Second, DateTo, DateFrom)
                            If DateDifference > 0 Then
                                BESTSCOREFIELD = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(TAG, 11), 4) & vbTab & STR7 & vbTab & TAG & vbTab & STARTTIME
                                BESTSTARTTIME = STARTTIME
                            End If
                        ElseIf (IsDate(STARTTIME) = True) Then
                            BESTSCOREFIELD = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(TAG, 11), 4) & vbTab & STR7 & vbTab & TAG & vbTab & STARTTIME
                            BESTSTARTTIME = STARTTIME
                        End If
                        ReDim Preserve TagsScored(UBound(TagsScored) + 1)
                        TagsScored(UBound(TagsScored)) = BESTSCOREFIELD
                    Else
                        ReDim Preserve TagsScored(UBound(TagsScored) + 1)
                        If ANYWITHDIFFSCORE = True Then
                            TagsScored(UBound(TagsScored)) = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(TAG, 11), 4) & vbTab & STR7 & vbTab & TAG & vbTab & STARTTIME & vbTab & "different"
                        Else
                            TagsScored(UBound(TagsScored)) = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(TAG, 11), 4) & vbTab & STR7 & vbTab & TAG & vbTab & STARTTIME
                        End If
                    End If
                    ' M rises once for every record appended, so it always matches
                    ' UBound(TagsScored).
                    M = M + 1 'how many scored tags are collected for this particular team
                End If
            Next L
SKIPTHISFILE:
        Next
        ' Bubble sort over indices 1 to UBound that swaps neighbours until the lowest TagScore
        ' comes first; it runs only with at least two records.
        If UBound(TagsScored) > 1 Then
            For J = 1 To UBound(TagsScored)
                For K = 1 To UBound(TagsScored) - 1
                    If TagScore(TagsScored(K)) > TagScore(TagsScored(K + 1)) Then
                        STR6 = TagsScored(K + 1)
                        TagsScored(K + 1) = TagsScored(K)
                        TagsScored(K) = STR6
                    End If
                Next K
            Next J
        End If
        ' Widens the array to M entries, moves the single record to the last slot and fills the
        ' slots before it with the best IGNORE record.
        If HASDIFFERENTSCORE = True And UBound(TagsScored) = 1 Then
            ReDim Preserve TagsScored(M)
            TagsScored(M) = TagsScored(1)
            For J = 1 To M - 1
                TagsScored(J) = BESTSCOREFIELD
            Next
        End If

        ' Errors skipped under ERRORTRAP are logged here under this routine's name; the early Exit
        ' Sub paths return without logging.
        SUBMESSAGE = "ReadTags.FindScoredTeams"

        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Reads the score field of a TagsScored record. It drops the first five characters (the
    ''' four-character code and its tab), keeps the text up to the next tab and converts its leading
    ''' number with Val. A record with code A001 and score text "45 points" gives 45. A score text
    ''' with no leading digits gives 0.
    ''' </summary>
    Private Function TagScore(ByVal LineIn As String) As Integer
        'given a taglist, score it
        Dim I As Integer
        Dim J As Integer
        Dim STR1 As String
        Dim SCORE As Integer
        SCORE = 0
        STR1 = Microsoft.VisualBasic.Right(LineIn, Len(LineIn) - 5)
        I = InStr(1, STR1, vbTab, CompareMethod.Text)
        STR1 = Microsoft.VisualBasic.Left(STR1, I - 1)
        J = Val(STR1)
        SCORE = J
        Return SCORE
    End Function

    ''' <summary>
    ''' Removes from CURRENT_LINE, a comma-separated tag list, every tag that BeenScored lists for
    ''' LocalTeam, and copies those tags into TagsScored from index 1. For example, A1,B2,C3 with B2
    ''' scored for the team becomes A1,C3. If the search ends without a match, CURRENT_LINE is left
    ''' blank and the routine returns with TagsScored empty.
    ''' </summary>
    Private Sub HuntScoredTeams()
        'the CURRENT_LINE is the tag string information for 1 scored team
        'this routine will remove ALL the used tags of the LocalTeam from the line

        If ERRORTRAP Then On Error Resume Next
        Dim BUFFER As String

        Dim I As Integer

        ReDim TagsScored(0)

        ' The added comma lets the last tag be removed as tag plus comma like all the others; it
        ' is trimmed again at the end.
        BUFFER = CURRENT_LINE & ","
        For I = 1 To UBound(BeenScored)
            CURRENT_LINE = BeenScored(I)
            Call Strip1Tab()   'byte0 team_id
            ' Matches the team id that Strip1Tab places in BYTE0 against LocalTeam.
            If BYTE0 = LocalTeam Then Exit For
            CURRENT_LINE = ""
        Next I  'we have now either found the LocalTeam, or CURRENT_LINE is blank
        If CURRENT_LINE = "" Then Exit Sub
        ' Drops one leading character before the tags are split off one at a time.
        CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Do
            Call StripToComma()
            ' An empty BYTE0 from StripToComma marks the end of the list.
            If BYTE0 = "" Then Exit Do
            'we have found at least 1 scored tag
            ReDim Preserve TagsScored(UBound(TagsScored) + 1)
            TagsScored(UBound(TagsScored)) = BYTE0
            BYTE1 = BYTE0 & ","
            ' Replace removes every occurrence of the tag and its comma from BUFFER.
            BUFFER = Replace(BUFFER, BYTE1, "")
        Loop
        'following code removes any trailing comma we added to the BUFFER earlier
        If Microsoft.VisualBasic.Right(BUFFER, 1) = "," Then BUFFER = Microsoft.VisualBasic.Left(BUFFER, Len(BUFFER) - 1)
        CURRENT_LINE = BUFFER
        SUBMESSAGE = "ReadTags.HuntScoredTeams"

        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    ''' <summary>
    ''' Reads a 16-character timestamp field and a checksum out of PermitText, and checks that the
    ''' digits summed along the way match the checksum. On success it sets LicenseExpired and fills
    ''' ReaderCodes(1 to 5). PermitText is consumed character by character as it is read.
    ''' </summary>
    Private Sub GetReaderCodes()
        'HERE WE FIND THE ACCESS CODES WITHIN PERMIT.TXT
        If ERRORTRAP Then On Error Resume Next
        Dim ROTER(3) As Integer
        Dim MyPtr As Integer
        Dim MyCnt As Integer
        Dim I As Integer
        Dim TIMESUM As Double
        Dim TIMESTAMP2 As String
        Dim CHECKSUM As String
        Dim LICENSEDAYS As Long
        Dim THISDATE As Date
        Dim ELAPSEDDAYS As Long
        If Len(PermitText) < 1 Then Exit Sub
        ' Skip counts cycle 3, 7, 2 through MyPtr. Both loops share MyPtr, so the second one
        ' continues the cycle where the first stopped.
        ROTER(1) = 3
        ROTER(2) = 7
        ROTER(3) = 2

        'ADD CHECK SUM TO JUST PERMIT FIELD
        MyPtr = 0
        TIMESUM = 0
        ' Each round skips the next count of characters, adding their digit values to TIMESUM
        ' (non-digits add 0). It then takes one more character into TIMESTAMP2, which is also
        ' summed. Reaching four characters left jumps straight to the checksum part.
        Do
            MyPtr = MyPtr + 1
            If MyPtr > 3 Then MyPtr = 1
            MyCnt = ROTER(MyPtr)
            For I = 1 To MyCnt
                TIMESUM = TIMESUM + Val(Microsoft.VisualBasic.Left(PermitText, 1))
                PermitText = Microsoft.VisualBasic.Right(PermitText, Len(PermitText) - 1)
                If Len(PermitText) = 4 Then GoTo GOTLASTFOUR
            Next
            TIMESTAMP2 = TIMESTAMP2 & Microsoft.VisualBasic.Left(PermitText, 1)
            TIMESUM = TIMESUM + Val(Microsoft.VisualBasic.Left(PermitText, 1))
            PermitText = Microsoft.VisualBasic.Right(PermitText, Len(PermitText) - 1)
        Loop While Len(TIMESTAMP2) < 16
GOTLASTFOUR:
        ' Skips characters by the same cycle without summing them and appends the character after
        ' each skip to CHECKSUM, until the text runs out.
        Do
            MyPtr = MyPtr + 1
            If MyPtr > 3 Then MyPtr = 1
            MyCnt = ROTER(MyPtr)
            For I = 1 To MyCnt
                PermitText = Microsoft.VisualBasic.Right(PermitText, Len(PermitText) - 1)
                If Len(PermitText) = 0 Then GoTo ADDOFROTERRAN
            Next
            CHECKSUM = CHECKSUM & Microsoft.VisualBasic.Left(PermitText, 1)
            PermitText = Microsoft.VisualBasic.Right(PermitText, Len(PermitText) - 1)

        Loop While Len(PermitText) <> 0
ADDOFROTERRAN:
        ' Val(CHECKSUM) must equal the sum of every character read in the first part. A mismatch
        ' only shows a message and leaves ReaderCodes and LicenseExpired untouched.
        If Val(CHECKSUM) <> TIMESUM Then
            MESSAGEACTIVE = True
            MsgBox("Permit.txt checksum error.")
        Else
            ' A timestamp shorter than 16 characters stops here. Otherwise its first character is
            ' dropped, and the remaining 15 split into five 2-character reader codes plus a
            ' 5-digit day count. For example, 112233445500365 gives codes 11, 22, 33, 44, 55 and
            ' 365 days.
            If Len(TIMESTAMP2) < 16 Then Exit Sub
            TIMESTAMP2 = Microsoft.VisualBasic.Right(TIMESTAMP2, Len(TIMESTAMP2) - 1)
            LICENSEDAYS = CLng(Microsoft.VisualBasic.Right(TIMESTAMP2, 5))
            THISDATE = DateSerial(2006, 1, 1)
            ' LicenseExpired is set once the whole days since the fixed base date exceed the
            ' licensed day count; it is never cleared here.
            ELAPSEDDAYS = DateDiff("d", THISDATE, Now)
            If ELAPSEDDAYS > LICENSEDAYS Then LicenseExpired = True
            ReDim ReaderCodes(5)
            For I = 1 To 5
                ReaderCodes(I) = Microsoft.VisualBasic.Left(TIMESTAMP2, 2)
                TIMESTAMP2 = Microsoft.VisualBasic.Right(TIMESTAMP2, Len(TIMESTAMP2) - 2)
            Next I
            SUBMESSAGE = "ReadTags.GetReaderCodes"

            If Err.Number <> 0 Then
                ADDtoLOG()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the tags of LocalTeam on CURRENTCOURSE into the comma-separated ScoredTagList and
    ''' UnScoredTagList and counts scored tags in COUNTERL. That count is shown against the team's
    ''' tag total on ProgressBar1, and on the BASIC_READER bar when BASICFORM is set. Scored tags
    ''' come from file names in ScoredTags, or from SCOREDDIRECTORYFILENAMES during a rescore-all
    ''' whose names are already cached.
    ''' </summary>
    Private Sub WhoScoredInTeam()
        'routine should be called for a selected team, after changing course and at hunt for single team
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim COUNTERL As Integer
        Dim COUNTERU As Integer

        Dim LOCALTEAMKEY As String
        Dim TAG As String
        Dim FILENAMEN As String
        Dim WholeLine As String
        Dim WORK_LINE As String
        Dim TAGCOUNT As Integer
        Dim Fname As String 'file full path for each tag file
        Dim FILENAMEFIELD As String 'file name with directory removed
        Dim GoodToGo As Boolean
        ScoredTagList = "" 'clear the list of tags scored by current TeamID
        UnScoredTagList = ""
        LOCALTEAMKEY = LocalTeam & "(" & CURRENTCOURSE & ")"
        ' Picks the TeamTagString line that starts with the team name and the course in brackets.
        ' The code below treats what StripToTab leaves in CURRENT_LINE as the tag list; with no
        ' match, CURRENT_LINE is blank.
        For I = 0 To UBound(TeamTagString)
            CURRENT_LINE = TeamTagString(I)
            If InStr(1, CURRENT_LINE, LOCALTEAMKEY, CompareMethod.Text) = 1 Then
                Call StripToTab()
                Exit For
            End If
            CURRENT_LINE = ""
        Next I

        UnScoredTagList = CURRENT_LINE & ","
        ' Assumes four-character tags joined by commas. A001,A002,A003 plus the added comma is 15
        ' characters, and (15 + 1) / 5 = 3.2 rounds to 3; an empty list gives 0.4, which rounds to
        ' 0.
        TAGCOUNT = (Len(UnScoredTagList) + 1) / 5
        COUNTERU = TAGCOUNT
        COUNTERL = 0 'number of scored tags for this team
        ' Each tag gets ChainCourse appended, so later matches compare tag plus chain course.
        UnScoredTagList = Replace(UnScoredTagList, ",", ChainCourse & ",")
        WholeLine = LOCALTAG
        ' LOCALTAG, the first tag read, counts as scored at once, and the splice removes it with
        ' its comma. For example, removing A002 found at position 6 in A001,A002, leaves A001,.
        I = InStr(1, UnScoredTagList, WholeLine & ChainCourse, CompareMethod.Text)
        If I <> 0 Then 'the first tag read points to a COURSE
            UnScoredTagList = Microsoft.VisualBasic.Left(UnScoredTagList, I - 1) & Microsoft.VisualBasic.Right(UnScoredTagList, Len(UnScoredTagList) - I - Len(WholeLine & ChainCourse))
            ScoredTagList = WholeLine & ChainCourse & ","
            COUNTERL = COUNTERL + 1
            COUNTERU = COUNTERU - 1
        End If

        ' The folder is scanned unless a rescore-all already has cached names. During a
        ' rescore-all the scan also caches every file name, prefixed by a backslash, so later
        ' calls take the Else branch.
        If Not RESCOREALL Or (RESCOREALL And UBound(SCOREDDIRECTORYFILENAMES) = 0) Then
            DIRNAME = "ScoredTags"
            Call DoesDirectoryExist()
            If DIREXISTS = False Then Exit Sub
            FILENAMEFIELD = Dir$(PARENTPATH & "\" & "ScoredTags", vbDirectory)
            If FILENAMEFIELD <> "ScoredTags" Then Exit Sub
            For Each FILENAMEN In System.IO.Directory.GetFiles(PARENTPATH & "\" & "ScoredTags")
                Fname = FILENAMEN
                K = InStrRev(Fname, "\")
                FILENAMEFIELD = Microsoft.VisualBasic.Right(Fname, Len(Fname) - K)
                WORK_LINE = "\" & FILENAMEFIELD
                If RESCOREALL = True Then
                    ReDim Preserve SCOREDDIRECTORYFILENAMES(UBound(SCOREDDIRECTORYFILENAMES) + 1)
                    I = InStrRev(WORK_LINE, "\")
                    FILENAMEFIELD = Microsoft.VisualBasic.Right(WORK_LINE, Len(WORK_LINE) - I)
                    SCOREDDIRECTORYFILENAMES(UBound(SCOREDDIRECTORYFILENAMES)) = "\" & FILENAMEFIELD
                End If
                I = InStr(1, WORK_LINE, "\" & LocalTeam & "_", CompareMethod.Text)   'case insensitive search
                If I <> 0 Then
                    TAG = Microsoft.VisualBasic.Right(WORK_LINE, Len(WORK_LINE) - I)
                    ' Drops the name's last four characters. With ComboON, the name must then also
                    ' contain a bracket and the current course in brackets.
                    TAG = Microsoft.VisualBasic.Left(TAG, Len(TAG) - 4)
                    GoodToGo = True
                    If ComboON = True Then
                        If InStr(1, FILENAMEFIELD, "(", CompareMethod.Text) = 0 Then
                            GoodToGo = False

                        ElseIf InStr(1, FILENAMEFIELD, TAG, CompareMethod.Text) = 0 Or InStr(FILENAMEFIELD, "(" & CURRENTCOURSE & ")", CompareMethod.Text) = 0 Then
                            GoodToGo = False

                        End If
                    End If
                    If GoodToGo = True Then
                        ' Drops the first seven characters, leaving the part that the ChainCourse
                        ' filter and both lists compare against.
                        TAG = Microsoft.VisualBasic.Right(TAG, Len(TAG) - 7)
                        GoodToGo = False
                        If ChainCourse = "" Then
                            GoodToGo = True
                        ElseIf InStr(TAG, ChainCourse) <> 0 Then
                            GoodToGo = True
                        End If
                        If GoodToGo = True Then
                            If TAG <> (WholeLine & ChainCourse) Then 'if the first tag read points to a COURSE
                                ' A tag is added only if the list does not already contain it.
                                J = InStr(1, ScoredTagList, TAG, CompareMethod.Text)
                                If J = 0 Then 'this tag has not been added to this list
                                    ScoredTagList = ScoredTagList & TAG & ","
                                    COUNTERL = COUNTERL + 1
                                End If
                            End If
                            J = InStr(1, UnScoredTagList, TAG, CompareMethod.Text)
                            If J <> 0 Then
                                ' Removes the tag with its comma, using the length of LOCALTAG
                                ' plus ChainCourse as the tag length; COUNTERU falls by one.
                                UnScoredTagList = Microsoft.VisualBasic.Left(UnScoredTagList, J - 1) & Microsoft.VisualBasic.Right(UnScoredTagList, Len(UnScoredTagList) - J - Len(WholeLine & ChainCourse))
                                COUNTERU = COUNTERU - 1
                            End If
                        End If
                    End If

                End If

            Next
        Else
            'we have done this while entering dialogcourseteams
            For I = 1 To UBound(SCOREDDIRECTORYFILENAMES)
                Fname = SCOREDDIRECTORYFILENAMES(I)
                ' Cached names are matched on the team key including the course, and no ComboON or
                ' ChainCourse test applies. The tag is the last four characters before the final
                ' four.
                J = InStr(1, Fname, "\" & LOCALTEAMKEY & "_", CompareMethod.Text)   'case insensitive search
                If J <> 0 Then
                    TAG = Microsoft.VisualBasic.Right(Fname, Len(Fname) - J)
                    TAG = Microsoft.VisualBasic.Left(TAG, Len(TAG) - 4)
                    TAG = Microsoft.VisualBasic.Right(TAG, 4)
                    If TAG <> WholeLine Then
                        J = InStr(1, ScoredTagList, TAG, CompareMethod.Text)
                        If J = 0 Then 'this tag has not been added to this list
                            ScoredTagList = ScoredTagList & TAG & ","
                            COUNTERL = COUNTERL + 1
                        End If
                    End If
                    J = InStr(1, UnScoredTagList, TAG, CompareMethod.Text)
                    If J <> 0 Then
                        UnScoredTagList = Microsoft.VisualBasic.Left(UnScoredTagList, J - 1) & Microsoft.VisualBasic.Right(UnScoredTagList, Len(UnScoredTagList) - J - Len(WholeLine & ChainCourse))
                        COUNTERU = COUNTERU - 1
                    End If
                End If
            Next
        End If

        ' Trims the trailing comma each list still carries.
        If Len(ScoredTagList) > 1 Then ScoredTagList = Microsoft.VisualBasic.Left(ScoredTagList, Len(ScoredTagList) - 1)
        If Len(UnScoredTagList) > 0 Then UnScoredTagList = Microsoft.VisualBasic.Left(UnScoredTagList, Len(UnScoredTagList) - 1)
        Text3.Text = LOCALTAG
        ' When List1Calling is set, the lists are ready, and no progress display or logging
        ' follows.
        If List1Calling = True Then Exit Sub
        If TAGCOUNT > 0 Then
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = TAGCOUNT
            ProgressBar1.Visibility = Windows.Visibility.Visible
            If BASICFORM = True Then
                BASIC_READER.Progressbar1.Minimum = 0
                BASIC_READER.Progressbar1.Maximum = TAGCOUNT
                BASIC_READER.Progressbar1.Visibility = Windows.Visibility.Visible
                BASIC_READER.Label11.Visibility = Windows.Visibility.Visible
            End If
            ' More scored tags than tags on the course is reported as a setup error. Answering Yes
            ' (6) returns at once; any other answer clears ProgressBarOK.
            If COUNTERL <= TAGCOUNT Then
                ProgressBar1.Value = COUNTERL
                If BASICFORM = True Then BASIC_READER.Progressbar1.Value = COUNTERL
            Else
                ProgressBar1.Value = TAGCOUNT
                LastMessage = "Team " & LOCALTEAMKEY & " has more scored files than Tags." & vbNewLine & _
                                     "These Tags have been scored for Team " & LocalTeam & ". " & ScoredTagList & vbNewLine & _
                                     "You will have to delete all scored records by using the Tools... Menu " & vbNewLine & _
                                     "Delete Scored Records... ALL scored results." & vbNewLine & _
                                     "You will lose any manual score adjustments you have made."

                MESSAGEACTIVE = True
                Reply = MsgBox(LastMessage & vbNewLine & _
                                     "Continue scoring?", MsgBoxStyle.YesNo, "SETUP DATA ERROR.")
                If Reply = 6 Then Exit Sub
                ProgressBarOK = False
            End If
        Else
            ' A team with no tags hides the progress display and resets Text4 to a white
            ' background.
            Text4.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
            ProgressBar1.Visibility = Windows.Visibility.Hidden
            Lost_Tag.Visibility = Windows.Visibility.Hidden
            If BASICFORM = True Then BASIC_READER.Progressbar1.Visibility = Windows.Visibility.Hidden
            If BASICFORM = True Then BASIC_READER.Label11.Visibility = Windows.Visibility.Hidden
        End If

        ' Errors skipped under ERRORTRAP are logged here; the early returns above skip this step.
        SUBMESSAGE = "ReadTags.WhoScoredInTeam"

        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub
End Class
