' Runs one tag-reader session as a state machine keyed on STATECOUNTER. Each call handles the
' reply in CURRENT_LINE, usually sends the next command through OUTPUT_LINE and SendLineLF, and
' stores the state that will handle that reply; DONEXTINLOOP True marks a state that needs no
' reply. A tag normally passes through 10, 15, 20, 30, 70, 80 (or the dump states 74 and 90), 100
' and 160, with 40 and 50 restoring a lost record count and 140 and 144 erasing. A field scanner
' instead takes states 21 to 28. Helpers that can fail set 200, and shared globals carry data from
' one call to the next.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits Window

    Private Sub TagConnected()
        ' When ERRORTRAP is set, a failing statement is skipped and execution carries on; the
        ' error is checked and logged once, after the Select.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        '  a 1/4 sec. delay is required between transmitting the first command, and further commands.
        '   Sending a characters takes 7.5 ms.
        Dim pointertest As Integer
        Dim regd As Boolean
        Dim SameRespondentExists As Boolean
        Dim VistaString As String
        Dim BlockCountString As String
        Dim temp_line As String
        Dim TemporaryID As String
        Dim HalfTag As Long
        Dim RecordCountValue As Double
        Dim ScoreCount As String
        Dim TagCounter As Integer
        Dim CommaPosition As Integer
        ' Pause in milliseconds passed to Delay before a command is sent, whenever DelayedRead is
        ' set.
        Dim DelayPeriod As Integer = 400
        Select Case STATECOUNTER
            Case 10
                ' State 10 starts a read. It leaves expanded mode through Command6_Click, hides
                ' the progress and result labels on this window and on BASIC_READER, clears the
                ' display to a single blank line and shows the blue "Reading Tag" banner.
                If EXPANDED Then
                    Command6_Click()
                End If
                ProgressBar1.Visibility = Visibility.Hidden
                Lost_Tag.Visibility = Visibility.Hidden
                DONEXTINLOOP = False
                If BASICFORM Then
                    BASIC_READER.Progressbar1.Visibility = Visibility.Hidden
                    BASIC_READER.Label11.Visibility = Visibility.Hidden
                    BASIC_READER.CourseFromReadTags = ""
                    If BASIC_READER.Frame1.Visibility = Visibility.Visible Then
                        Me.Hide()
                    End If
                    BASIC_READER.Label23.Visibility = Visibility.Hidden
                End If
                Text4.Text = ""
                RESCORE = False
                Check2.IsChecked = False
                Label3.Visibility = Visibility.Hidden
                Label3.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                Label10.Visibility = Visibility.Hidden
                Label12.Visibility = Visibility.Hidden
                ReDim DISPLAYLINES(0)
                CURRENT_LINE = " "
                ADD_DISPLAYLINES()
                SHOWDISPLAY()
                Label11.Visibility = Visibility.Hidden
                Label1.Text = "  Reading Tag"
                Label1.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                Label1.Height = 38
                If BASICFORM Then
                    BASIC_READER.Label21.Content = "  Reading Tag"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                End If
                ' If an earlier read already accepted the interface, ExtraLicense is True and the
                ' identity check is skipped: T9 goes out and state 20 handles its reply. Otherwise
                ' T0 is sent and state 15 checks the identity it returns.
                If ExtraLicense Then
                    STATECOUNTER = 20
                    OUTPUT_LINE = "T9"
                    SendLineLF()
                Else
                    STATECOUNTER = 15
                    OUTPUT_LINE = "T0"
                    SendLineLF()
                End If
                ' Reset here; state 70 later sets it from RECORDLENGTH and state 80 counts it
                ' down.
                TagSectorLineCount = 0
            Case 11
                ' States 11 to 14, 16 to 19 and 29 do nothing and return at once, so they also
                ' skip the error check at the end.
                Exit Sub
            Case 12
                Exit Sub
            Case 13
                Exit Sub
            Case 14
                Exit Sub
            Case 15
                ' The reply to T0 is the interface identity. A match with READERIDENTITY, or with
                ' any of ReaderCodes(1) to ReaderCodes(5), sets ExtraLicense; ReaderCodes(0) is
                ' never compared.
                If CURRENT_LINE = READERIDENTITY Then
                    ExtraLicense = True
                Else
                    ' An expired permit, or a ReaderCodes array with fewer than six slots, ends
                    ' the program through ROGAINE_ID.Close; the size test also keeps the loop
                    ' below from indexing past the array. Only the code-mismatch message quotes
                    ' CURRENT_LINE.
                    If LicenseExpired Or UBound(ReaderCodes) < 5 Then
                        If LicenseExpired Then
                            LastMessage = "Permit file has passed expiry date." & vbNewLine _
                                & "This Program is incompatible with your Interface units." & vbNewLine _
                                & "You must use the Units which came with this software."
                            MESSAGEACTIVE = True
                            Reply = MsgBox(LastMessage, MsgBoxStyle.OkOnly, "INCOMPATIBLE SOFTWARE")
                        Else
                            LastMessage = "Interface CODE is " & CURRENT_LINE & vbNewLine _
                                & "This Program is incompatible with your Interface units." & vbNewLine _
                                & "You must use the Units which came with this software." & vbNewLine _
                                & "Contact your vendor for a temporary license, quoting the above CODE."
                            MESSAGEACTIVE = True
                            Reply = MsgBox(LastMessage, MsgBoxStyle.OkOnly, "INCOMPATIBLE SOFTWARE")
                        End If
                        ROGAINE_ID.Close()
                        Exit Sub
                    End If
                    For I = 1 To 5
                        If CURRENT_LINE = ReaderCodes(I) Then
                            ExtraLicense = True
                        End If
                    Next
                End If

                ' An unlicensed interface still continues, but goes straight to state 160 without
                ' reading the tag; when state 180 later runs with ExtraLicense False it shows the
                ' mismatch message and closes this window.
                If ExtraLicense = False Then
                    STATECOUNTER = 160
                    DONEXTINLOOP = True
                    Exit Select
                End If
                STATECOUNTER = 20
                OUTPUT_LINE = "T9"
                SendLineLF()
            Case 16
                Exit Sub
            Case 17
                Exit Sub
            Case 18
                Exit Sub
            Case 19
                Exit Sub

            Case 20
                ' A reply equal to this fixed byte pattern marks the inserted device as a field
                ' scanner rather than a tag. ScannerFound stays set until state 160, or a failed
                ' marker check in state 25, clears it.
                If CURRENT_LINE = "5A 18 8E EE FF ED " Then
                    ScannerFound = True
                    Label1.Text = "  Field Scanner"
                End If

                ' ReadTagID may switch to error state 200, in which case nothing more is done in
                ' this call.
                ReadTagID()
                If STATECOUNTER = 200 Then Exit Sub


                ' In the easy tutorial the physical tag is replaced by BASIC_READER.FalseTag once
                ' the tutor has stepped forward: its last four characters become TAGIDALPHA, which
                ' Alpha2Dec and Dec2Hex turn into the hex TAGID used below.
                If EASYTUTORIAL Then
                    BASIC_READER.DoNextTutor()
                    RogaineID.DoEvents()
                    TAGIDALPHA = Right(BASIC_READER.FalseTag.ToString, 4)
                    TAGID = Dec2Hex(Alpha2Dec(TAGIDALPHA).ToString)
                    CONDENSED = BASIC_READER.FalseTag
                End If

                ' Text3 shows the alphanumeric id rebuilt from the hex TAGID, and Text4 shows the
                ' hex id left-padded with zeros to six digits, so TAGID "1A2B" appears as "001A2B
                ' H".
                Text3.Text = Dec2Alpha(Hex2Dec(TAGID))
                ReadingTagID = Text3.Text
                Text4.Text = Right("000000" & TAGID, 6) & " H"

                ' Scanner branch: both scanner lists are cut back to the single unused slot 0, and
                ' a two-space line is sent whose reply is handled by state 21.
                If ScannerFound Then
                    Text4.Text = "SCANNER"
                    Text3.Text = "   FIELD"
                    Frame5.Visibility = Visibility.Visible
                    STATECOUNTER = 21
                    ReDim SearchListInScanner(0)
                    ReDim TagsInScanner(0)
                    Label11.Visibility = Visibility.Visible
                    Label11.Content = "Please wait - "
                    OUTPUT_LINE = "  "
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    Exit Sub
                Else

                    Frame5.Visibility = Visibility.Visible
                    LabelText = "The Tag memory is not empty."
                    ' In expanded re-scoring mode no tag data is read; the tag is only looked up
                    ' in List1 by Text3. Every item is first deselected, and each item containing
                    ' the id (case-insensitive) is selected again. If one is found the machine
                    ' moves to 160 to finish; if not, a warning is shown and state 180 waits for
                    ' the next tag.
                    If EXPANDED Then
                        InExpanded = False

                        LoadList1()
                        For TagCounter = 0 To List1.Items.Count - 1
                            VistaString = List1.Items(TagCounter).ToString
                            List1.SelectedItems.Remove(List1.Items(TagCounter))
                            If Text3.Text <> "" Then
                                If InStr(1, VistaString, Text3.Text, vbTextCompare) <> 0 Then
                                    pointertest = TagCounter
                                    List1.SelectedItems.Add(List1.Items(pointertest))
                                    InExpanded = True
                                End If
                            End If
                        Next
                        If InExpanded Then
                            STATECOUNTER = 160
                            DONEXTINLOOP = True
                        Else
                            MESSAGEACTIVE = True
                            Reply = MsgBox("The Tag has not been read yet," & vbNewLine _
                                          & "and can't be while in expanded Re-Scoring mode. " & vbNewLine _
                                          & "Click the    ""< < Resume""    button, and re-read the Tag.", MsgBoxStyle.Exclamation, "TAG NOT READ YET.")
                            STATECOUNTER = 180
                            DONEXTINLOOP = True
                        End If
                        Exit Sub
                    End If
                    ' For an ordinary tag, TF is sent and state 30 reads the record count from its
                    ' reply.
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    OUTPUT_LINE = "TF"
                    SendLineLF()
                    STATECOUNTER = 30
                End If
            Case 21
                ' Sends TE1EF0 and hands its reply to state 22; state 24 sends the same command
                ' again later.
                STATECOUNTER = 22
                OUTPUT_LINE = "TE1EF0"
                If DelayedRead Then
                    Delay(DelayPeriod)
                End If
                SendLineLF()
            Case 22
                ' Only the first 26 characters, nine space-separated bytes, are kept. When the
                ' last four bytes match the marker, the counts come from bytes two to five. A
                ' reply starting 00 00 07 00 03 gives "00070003", so ValidTagCount is 7 and
                ' SearchTagCount is 3. Counts above 1980 and 128 respectively are treated as zero.
                CURRENT_LINE = Strings.Left(CURRENT_LINE, 26)
                If Right(CURRENT_LINE, 11) = "5A CB BC A5" Then
                    STATECOUNTER = 23
                    BlockCountString = Strings.Left(CURRENT_LINE, 14)
                    BlockCountString = Right(BlockCountString, 11)
                    BlockCountString = Replace(BlockCountString, " ", "", 1, -1, vbTextCompare)
                    ValidTagCount = Val("&H" & Strings.Left(BlockCountString, 4))
                    BlockCountString = Right(BlockCountString, 4)
                    SearchTagCount = Val("&H" & BlockCountString)
                    If ValidTagCount > 1980 Then
                        ValidTagCount = 0
                    End If
                    If SearchTagCount > 128 Then
                        SearchTagCount = 0
                    End If
                    ' When searches are stored, reading starts with TE1F00 in state 222 and
                    ' ScannerCount restarts at 0. When there are none, both reading states are
                    ' skipped and DONEXTINLOOP chains straight into state 23, so TagsInScanner
                    ' stays empty as well.
                    If SearchTagCount > 0 Then
                        STATECOUNTER = 222
                        DONEXTINLOOP = False
                        ScannerCount = 0
                        OUTPUT_LINE = "TE1F00"
                        If DelayedRead Then
                            Delay(DelayPeriod)
                        End If
                        SendLineLF()
                        Exit Sub
                    Else
                        DONEXTINLOOP = True
                    End If
                Else
                    ' If the marker is missing, a write command carrying the same four marker
                    ' bytes is sent and the machine moves to 23 without reading any counts.
                    STATECOUNTER = 23
                    OUTPUT_LINE = "T61EF45ACBBCA5"
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
            Case 222
                '  4 datalines per Tags and 2 Searches per Dataline
                '  ==================================================

                CURRENT_LINE = Replace(CURRENT_LINE, " ", "")
                ' Each reply is stripped of spaces and cut to 32 hex characters, dropping the
                ' final two. Every four characters form one search entry appended to
                ' SearchListInScanner, so one line holds up to eight.
                CURRENT_LINE = Right(CURRENT_LINE, 34)
                CURRENT_LINE = Strings.Left(CURRENT_LINE, 32)
                ' ScannerCount is raised before the test. Leaving through Exit Do therefore leaves
                ' it one past SearchTagCount, while using up the whole line leaves it equal to the
                ' number of entries stored so far.
                Do
                    ScannerCount = ScannerCount + 1

                    If ScannerCount > SearchTagCount Then Exit Do

                    temp_line = Strings.Left(CURRENT_LINE, 4)
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
                    ReDim Preserve SearchListInScanner(UBound(SearchListInScanner) + 1)
                    SearchListInScanner(UBound(SearchListInScanner)) = temp_line

                Loop Until CURRENT_LINE = ""

                ' Once all searches are in, ScannerCount is reset and TE0000 asks for the first
                ' line of tag entries, which state 224 handles.
                If ScannerCount >= SearchTagCount Then
                    STATECOUNTER = 224
                    DONEXTINLOOP = False
                    ScannerCount = 0
                    OUTPUT_LINE = "TE0000"
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                Else
                    ' Otherwise the next line is requested at two bytes per stored entry past hex
                    ' 1F00: after eight entries ScannerCount is 8 and the request is TE1F10.
                    temp_line = Right(Dec2Hex((&H1F00 + 2 * ScannerCount)), 4)
                    OUTPUT_LINE = "TE" & temp_line
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
                Exit Sub
            Case 224
                ' Trimmed the same way as in state 222, but each tag entry here is eight hex
                ' characters, so one line holds four. Entries go into TagsInScanner until
                ' ScannerCount passes SearchTagCount.
                CURRENT_LINE = Replace(CURRENT_LINE, " ", "")
                CURRENT_LINE = Right(CURRENT_LINE, 34)
                CURRENT_LINE = Strings.Left(CURRENT_LINE, 32)
                '  8 datalines per Tags
                '  =====================================================
                Do
                    ScannerCount = ScannerCount + 1
                    If ScannerCount > SearchTagCount Then Exit Do
                    temp_line = Strings.Left(CURRENT_LINE, 8)
                    CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 8)
                    ReDim Preserve TagsInScanner(UBound(TagsInScanner) + 1)
                    TagsInScanner(UBound(TagsInScanner)) = temp_line

                Loop Until CURRENT_LINE = ""

                ' When done, state 23 runs next without a reply and ScannerCount is set to 1,
                ' ready for the programming states.
                If ScannerCount >= SearchTagCount Then
                    STATECOUNTER = 23
                    DONEXTINLOOP = True
                    ScannerCount = 1
                Else
                    ' The next line is requested at four bytes per entry, so after four entries
                    ' the address is Dec2Hex(16), hex 10.
                    temp_line = Right(Dec2Hex(4 * ScannerCount), 4)
                    OUTPUT_LINE = "TE" & temp_line
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
                Exit Sub
            Case 23
                ' State 23 opens the field reader if needed and asks for the scanner to be
                ' removed. It sends nothing and leaves STATECOUNTER unchanged, so this method
                ' never moves on from 23 by itself.
                DONEXTINLOOP = False
                If FIELDOPEN = False Then
                    OpenFieldReader()
                End If
                Label10.Content = "Remove scanner "
                Label11.Content = "while choosing options."
                Label10.Visibility = Visibility.Visible
            Case 24
                DONEXTINLOOP = False
                ' State 24 sends TE1EF0 again to check the scanner is back before writing to it;
                ' state 25 checks the reply.
                STATECOUNTER = 25
                Label11.Content = "Ready to program -"
                OUTPUT_LINE = "TE1EF0"
                If DelayedRead Then
                    Delay(DelayPeriod)
                End If
                SendLineLF()
                Exit Sub
            Case 25
                ' Same marker test as in state 22, on the first 26 characters. With the marker
                ' present, tags are programmed first and then searches, each list used only when
                ' it holds entries beyond the unused slot 0. Without it, ScannerFound is cleared
                ' and the whole read restarts at state 10.
                CURRENT_LINE = Strings.Left(CURRENT_LINE, 26)
                CURRENT_LINE = Right(CURRENT_LINE, 11)
                If CURRENT_LINE = "5A CB BC A5" Then
                    Label10.Visibility = Visibility.Hidden
                    Label1.Text = " Programming - - -"
                    Label11.Visibility = Visibility.Visible
                    ScannerCount = 1
                    '               Programming SCANNERTAGS Block
                    If UBound(SCANNERTAGS) > 0 Then
                        STATECOUNTER = 26
                        DONEXTINLOOP = True
                        Exit Sub
                    End If
                    '               Programming SCANNERSEARCH Block
                    If UBound(SCANNERSEARCH) > 0 Then
                        STATECOUNTER = 27
                        DONEXTINLOOP = True
                        Exit Sub
                    End If
                    Label11.Visibility = Visibility.Hidden
                    MESSAGEACTIVE = True
                    MsgBox("No data to place in Scanner. Exiting.")
                    STATECOUNTER = 160
                    DONEXTINLOOP = True
                Else
                    ScannerFound = False
                    STATECOUNTER = 10
                    DONEXTINLOOP = True
                    Label11.Visibility = Visibility.Hidden
                End If
            Case 26
                DONEXTINLOOP = False
                ' SCANNERTAGS is written one entry per command, as T6 plus a four-digit address
                ' plus the data, at offset 4*(n-1): entry 1 at offset 0, entry 3 at offset 8.
                ' After the last entry the searches follow if there are any; otherwise
                ' SCANNERFRAME is sent and state 28 handles its reply.
                If ScannerCount > UBound(SCANNERTAGS) Then
                    ScannerCount = 1
                    If UBound(SCANNERSEARCH) > 0 Then
                        STATECOUNTER = 27
                        DONEXTINLOOP = True
                        Exit Sub
                    End If
                    STATECOUNTER = 28
                    OUTPUT_LINE = SCANNERFRAME
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    Exit Sub
                Else
                    HalfTag = 4 * (ScannerCount - 1)
                    ScoreCount = Right(Dec2Hex(HalfTag.ToString), 4)
                    Label11.Content = " Tag count = " & ScannerCount & " of " & UBound(SCANNERTAGS)
                    OUTPUT_LINE = "T6" & ScoreCount & SCANNERTAGS(ScannerCount)
                    ScannerCount = ScannerCount + 1
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
            Case 27
                DONEXTINLOOP = False
                ' Searches are written two per command, starting at 7936 (hex 1F00, the base that
                ' state 222 reads from) and advancing two bytes per entry, so ScannerCount steps
                ' by 2. With three searches, entries 1 and 2 go at 7936 and entry 3 at 7940,
                ' padded with FFFF; ScannerCount then reaches 5 and SCANNERFRAME is sent.
                If ScannerCount > UBound(SCANNERSEARCH) Then
                    STATECOUNTER = 28
                    OUTPUT_LINE = SCANNERFRAME
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    Exit Sub
                Else
                    HalfTag = 7936 + 2 * (ScannerCount - 1)
                    ScoreCount = Right(Dec2Hex(HalfTag.ToString), 4)
                    Label11.Content = " Search count = " & ScannerCount
                    ' Only an odd final entry meets ScannerCount = UBound. An even count ends with
                    ' a full pair, so ScannerCount + 1 never runs past the end.
                    If ScannerCount = UBound(SCANNERSEARCH) Then
                        OUTPUT_LINE = "T6" & ScoreCount & SCANNERSEARCH(ScannerCount) & "FFFF"
                    Else
                        OUTPUT_LINE = "T6" & ScoreCount & SCANNERSEARCH(ScannerCount) & SCANNERSEARCH(ScannerCount + 1)
                    End If
                    ScannerCount = ScannerCount + 2
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
            Case 28
                ' Scanner work ends through the normal removal state 160.
                Label11.Visibility = Visibility.Hidden
                STATECOUNTER = 160
                DONEXTINLOOP = True
            Case 29
                Exit Sub
            Case 30
                ' STATECOUNTER is set to 70 before ReadTagRecordCount so that the helper can
                ' override it with 200. The count is then read from the hex pair BYTE1 BYTE2; FFFF
                ' counts as zero, and Text5 shows the count against 392.
                STATECOUNTER = 70
                DONEXTINLOOP = False
                BYTE8 = CURRENT_LINE
                ReadTagRecordCount()
                If STATECOUNTER = 200 Then Exit Sub
                RECORDTEXT = Hex2Dec(BYTE1 & BYTE2).ToString
                If BYTE1 = "FF" And BYTE2 = "FF" Then
                    RECORDTEXT = Hex2Dec("0000").ToString
                End If
                RECORDLENGTH = Val(RECORDTEXT)

                Text5.Text = RECORDTEXT & " of 392"
                Text5.Visibility = Visibility.Visible
                Frame6.Visibility = Visibility.Visible
                Text8.Text = ""
                ' A zero count with the erase option on calls DoesRawTagExist and then takes
                ' RECORDTEXT from RECORDLENGTH as that call leaves it. Without the erase option,
                ' TE07B0 reads address 07B0, where the erase step in state 100 writes the record
                ' count, and state 40 handles the reply.
                If RECORDLENGTH = 0 Then
                    If MnuErase.IsChecked Then
                        DoesRawTagExist()
                        RECORDTEXT = Trim(RECORDLENGTH)
                    Else
                        STATECOUNTER = 40
                        OUTPUT_LINE = "TE07B0"
                        If DelayedRead Then
                            Delay(DelayPeriod)
                        End If
                        SendLineLF()
                        Exit Sub
                    End If
                End If
                ' A non-zero count, or a zero count under the erase option, goes on to read the
                ' course record with TE07E0.
                STATECOUNTER = 70
                OUTPUT_LINE = "TE07E0"
                If DelayedRead Then
                    Delay(DelayPeriod)
                End If
                SendLineLF()
            Case 40
                ' The reply from 07B0 is parsed by RestoreTagRecordCount and ReadTagRecordCount.
                ' An FF in either byte, or a count above 390, means there is nothing to restore:
                ' the count becomes zero and the course record is read next.
                RestoreTagRecordCount()
                ReadTagRecordCount()
                VistaString = Trim(Hex2Dec(BYTE1 & BYTE2))
                RecordCountValue = Val(VistaString)
                If BYTE1 = "FF" Or BYTE2 = "FF" Or RecordCountValue > 390 Then
                    RECORDTEXT = Hex2Dec("0000").ToString
                    RECORDLENGTH = Val(RECORDTEXT)
                    STATECOUNTER = 70
                    DONEXTINLOOP = False
                    OUTPUT_LINE = "TE07E0"
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    Exit Sub
                End If

                RECORDTEXT = Trim(Hex2Dec(BYTE1 & BYTE2))
                RECORDLENGTH = Val(RECORDTEXT)

                ' Otherwise RecordCount2BUFFERline fills TagRecordCountLine, and state 50 writes
                ' it back starting at 07F0, running at once without waiting for a reply.
                RecordCount2BUFFERline()
                E2ROMADDRESS = "07F0"
                STATECOUNTER = 50
                DONEXTINLOOP = True
            Case 50
                ' Each pass writes the next eight characters of TagRecordCountLine as T6 +
                ' E2ROMADDRESS + data and then advances the address by four, so the writes go to
                ' 07F0, 07F4 and 07F8 in turn, one per reply. Once the line is used up,
                ' "UN_ERASED." is shown and TF makes state 30 read the count again.
                DONEXTINLOOP = False
                If TagRecordCountLine = "" Then
                    Label12.Visibility = Visibility.Visible
                    Label12.Content = " UN_ERASED."
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    STATECOUNTER = 30
                    OUTPUT_LINE = "TF"
                    SendLineLF()
                Else
                    VistaString = Strings.Left(TagRecordCountLine, 8)
                    TagRecordCountLine = Right(TagRecordCountLine, Len(TagRecordCountLine) - 8)
                    OUTPUT_LINE = "T6" & E2ROMADDRESS & VistaString
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    E2ROMADDRESS = Trim(Dec2Hex((Hex2Dec(E2ROMADDRESS) + 4).ToString))
                    E2ROMADDRESS = Right(E2ROMADDRESS, 4)
                    pointertest = Hex2Dec(E2ROMADDRESS) + 4
                End If

            Case 70
                DONEXTINLOOP = False
                ' The reply to TE07E0 is kept in TagCourseRecord, which state 144 later copies
                ' back into CURRENT_LINE. ReadTagCourse may switch to state 200.
                TagCourseRecord = CURRENT_LINE
                ReadTagCourse()
                If STATECOUNTER = 200 Then Exit Sub
                ' ThisCourse defaults to "0". Course lines from index 4 on are searched for one
                ' whose first field starts with the four-character id in Text3; that line's fourth
                ' field, or "0" when the field is empty, becomes the course.
                ThisCourse = "0"
                If UBound(COURSELINES) > 3 Then
                    For I = 4 To UBound(COURSELINES)
                        CURRENT_LINE = LTrim(COURSELINES(I))
                        Strip1Tab()
                        VistaString = BYTE0
                        Strip1Tab()
                        Strip1Tab()
                        Strip1Tab()
                        BYTE3 = BYTE0
                        If BYTE3 = "" Then BYTE3 = "0"
                        If Text3.Text = Strings.Left(VistaString, 4) Then
                            ThisCourse = BYTE3
                            Exit For
                        End If
                    Next
                End If
                Text8.Text = ThisCourse
                ' TAGFILE starts with slots 0 to 2, and slot 1 holds the header line.
                ReDim TAGFILE(2)
                ' With TagDumpOn, T5 asks for a raw dump handled by states 74 and 90. Otherwise
                ' the header is built here and the records are read from 0000 in state 80.
                If TagDumpOn Then
                    STATECOUNTER = 74
                    OUTPUT_LINE = "T5"
                    SendLineLF()
                    Exit Sub
                Else
                    TEMPCONDENSED = TAGIDALPHA
                    TAGTEAMNUMBER = ""
                    ' The team number is the second field of the first TAGTEAMLIST entry whose
                    ' first four characters equal the tag id; TAGTEAMLIST(0) is skipped. A tag
                    ' with no matching entry gets an empty team number in the header.
                    For I = 1 To UBound(TAGTEAMLIST)
                        If Strings.Left(TAGTEAMLIST(I), 4) = TEMPCONDENSED Then
                            CURRENT_LINE = TAGTEAMLIST(I)
                            GetTabDelimitedText()
                            Strip1Tab()
                            TAGTEAMNUMBER = BYTE0
                            Exit For
                        End If
                    Next
                    If TAGTEAMNUMBER = "" Then
                        ' The count is padded to four digits, so RECORDTEXT "25" becomes
                        ' "Tags=0025".
                        TAGFILE(1) = "Team No. " & vbTab & "Tag ID = " & TAGIDALPHA & "   Tags=" & Right("0000" & RECORDTEXT, 4) & vbTab
                    Else
                        TAGFILE(1) = "Team No. " & TAGTEAMNUMBER & vbTab & "Tag ID = " & TAGIDALPHA & "   Tags=" & Right("0000" & RECORDTEXT, 4) & vbTab
                    End If
                    If Frame3.Visibility = Visibility.Hidden Then
                        Label12.Visibility = Visibility.Visible
                        ' The label pads the team number with underscores to seven characters, so
                        ' team "12" shows as "12_____" followed by the id.
                        Label12.Content = Strings.Left(TAGTEAMNUMBER & "________", 7) & " " & TAGIDALPHA
                    End If
                    I = 1
                    STATECOUNTER = 80
                    TagSectorLineCount = RECORDLENGTH
                    RECORDLINE = ""
                    OUTPUT_LINE = "TE0000"
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                End If
            Case 74
                ' The dump header holds the tag id in characters 9 to 16 of the reply. From those
                ' eight characters the pairs at positions 1-2, 4-5 and 7-8 are joined, so "AB CD
                ' EF" becomes "ABCDEF" before conversion to the alphanumeric id. The rest of the
                ' reply after character 16 stays on the header line.
                STATECOUNTER = 90
                TAGFILE(1) = CURRENT_LINE & vbTab
                BYTE8 = Strings.Left(TAGFILE(1), 16)
                BYTE9 = Right(BYTE8, 8)
                TEMPCONDENSED = Strings.Left(BYTE9, 2) & Strings.Left(Right(BYTE9, 5), 2) & Right(BYTE9, 2)
                TEMPCONDENSED = Dec2Alpha(Hex2Dec(TEMPCONDENSED))
                TAGTEAMNUMBER = ""

                For I = 1 To UBound(TAGTEAMLIST)
                    If Strings.Left(TAGTEAMLIST(I), 4) = TEMPCONDENSED Then
                        CURRENT_LINE = TAGTEAMLIST(I)
                        GetTabDelimitedText()
                        Strip1Tab()
                        TAGTEAMNUMBER = BYTE0
                        Exit For
                    End If
                Next

                If TAGTEAMNUMBER = "" Then
                    TAGFILE(1) = "Team No. " & vbTab & "Tag ID = " & TEMPCONDENSED & "  " & Right(TAGFILE(1), Len(TAGFILE(1)) - 16)
                Else
                    TAGFILE(1) = "Team No. " & TAGTEAMNUMBER & vbTab & "Tag ID = " & TEMPCONDENSED & "  " & Right(TAGFILE(1), Len(TAGFILE(1)) - 16)
                End If
                If Frame3.Visibility = Visibility.Hidden Then
                    Label12.Visibility = Visibility.Visible
                    Label12.Content = Strings.Left(TAGTEAMNUMBER & "________", 7) & " " & TEMPCONDENSED
                End If

                I = 3

            Case 80
                CheckEpromLine()
                If STATECOUNTER = 200 Then Exit Sub

                ' CheckEpromLine gets rid of ALL spaces, returning a character stream of 10
                ' characters per TAG, and we assemble the stream in RECORDLINE
                ' SCANNERLINE in E2PROM has this format
                ' SCANNERLINE = ""TAG_MESSAGE & "-" & C35_TAG & "-" & K33 & "-" & D34 & "-" & TAG_MESSAGE & "(blank)-" & TAG_MESSAGE & "(blank)" & "-"
                RECORDLINE = RECORDLINE & DATALINE
                ' A first line that starts with ten zeros and is exactly 32 characters long loses
                ' those ten characters, leaving 22.
                If Strings.Left(RECORDLINE, 10) = "0000000000" And Len(RECORDLINE) = 32 Then
                    RECORDLINE = Right(RECORDLINE, 22)
                End If

11:
                ' The loop at label 11 takes one ten-character record per pass while the count
                ' lasts. A 32-character line gives three records and leaves two characters, which
                ' are joined to the front of the next line. A zero count ends at once with "END".
                If TagSectorLineCount = 0 Then
                    ' "END" goes into the last slot and the array then grows by one, leaving an
                    ' empty slot after it, as state 90 also does; the file written in state 100
                    ' therefore ends with an empty line.
                    TAGFILE(UBound(TAGFILE)) = "END"
                    ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                    STATECOUNTER = 100
                    DONEXTINLOOP = True
                    Exit Select
                Else
                    STATECOUNTER = 80
                End If
                ' With fewer than ten characters buffered, TD asks for the next line and this
                ' state waits for it.
                If Len(RECORDLINE) < 10 Then
                    OUTPUT_LINE = "TD"
                    If DelayedRead Then
                        Delay(DelayPeriod)
                    End If
                    SendLineLF()
                    Exit Select
                End If

                ONETAGRECORD = Strings.Left(RECORDLINE, 10)
                RECORDLINE = Right(RECORDLINE, Len(RECORDLINE) - 10)
                OneTagRecord2TAGFILE()
                I = I + 1
                Label1.Text = "  Line " & Str(I)
                If BASICFORM Then BASIC_READER.Label21.Content = "  Line " & Str(I)
                TagSectorLineCount = TagSectorLineCount - 1
                If TagSectorLineCount > 0 Then
                    GoTo 11
                End If
                TAGFILE(UBound(TAGFILE)) = "END"
                ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                STATECOUNTER = 100
                DONEXTINLOOP = True

            Case 90
                ' Each dump line grows TAGFILE by one and is stored at I - 1, which always keeps
                ' one empty slot beyond the last line. A line beginning with END, in any case,
                ' closes the dump and moves to 100.
                If InStr(1, CURRENT_LINE, "END", vbTextCompare) = 1 Then
                    ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                    TAGFILE(I - 1) = CURRENT_LINE
                    I = I + 1
                    Label1.Text = "  Line " & Str(I)
                    If BASICFORM Then BASIC_READER.Label21.Content = "  Line " & Str(I)
                    STATECOUNTER = 100
                    DONEXTINLOOP = True
                Else
                    If CURRENT_LINE Is Nothing Then
                        CURRENT_LINE = ""
                    End If
                    ReDim Preserve TAGFILE(UBound(TAGFILE) + 1)
                    ' Other lines have their first four hex characters replaced by a space and the
                    ' last three characters of the alphanumeric form; the rest of the line is
                    ' kept. A line that is Nothing becomes an empty string first.
                    CURRENT_LINE = " " & Right(Dec2Alpha(Hex2Dec(Strings.Left(CURRENT_LINE, 4))), 3) & Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
                    TAGFILE(I - 1) = CURRENT_LINE
                    I = I + 1
                    Label1.Text = "  Line " & Str(I)
                    If BASICFORM Then BASIC_READER.Label21.Content = "  Line " & Str(I)
                End If
                ' Display TAGFILE l data lines

            Case 100
                ' 160 is the default next state; the check after scoring turns any other value
                ' into 180.
                STATECOUNTER = 160
                DONEXTINLOOP = True
                ' In normal mode only, raw tag files are handled first. The checksum is then
                ' computed before the reference time and check fields are appended to the header,
                ' and TAGFILE from slot 1 onward is written to THISFILENAME, one line per slot.
                If EXPANDED = False And EASYTUTORIAL = False Then
                    RemoveRawtagDuplicates()
                    SameRawTagExists = False
                    IsRawTagSame()
                    TempFormFlag = False
                    WriteRawTagFile()


                    TAGREFERENCETIME = PUNCHREFERENCETIME
                    CreateCheckSum()
                    TAGFILE(1) = TAGFILE(1) & vbTab & "ReferenceTime=" & LOCALTIME & vbTab
                    TAGFILE(1) = TAGFILE(1) & "Check" & SECURESUMSTRING
                    WRITEFILENUMBER = FreeFile()

                    ' OpenMode.Output creates the file or truncates an existing one; slot 0 is
                    ' never written.
                    FileOpen(WRITEFILENUMBER, THISFILENAME, OpenMode.Output)
                    For J = 1 To UBound(TAGFILE)

                        LINECONTENTS = TAGFILE(J)
                        Print(WRITEFILENUMBER, LINECONTENTS & vbNewLine)
                    Next 'J
                    FileClose(WRITEFILENUMBER)
                End If
                ' As in state 20, List1 is reloaded and every item containing CONDENSED is
                ' selected, case-insensitively. In the tutorial, CONDENSED is replaced by the
                ' matching item minus its last four characters.
                LoadList1()
                regd = False
                For TagCounter = 0 To List1.Items.Count - 1
                    VistaString = List1.Items(TagCounter).ToString
                    List1.SelectedItems.Remove(List1.Items(TagCounter))
                    If CONDENSED <> "" Then
                        If InStr(1, VistaString, CONDENSED, vbTextCompare) <> 0 Then
                            pointertest = TagCounter
                            List1.SelectedItems.Add(List1.Items(pointertest))
                            regd = True
                            If EASYTUTORIAL = True Then
                                CONDENSED = Strings.Left(VistaString, Len(VistaString) - 4)
                            End If
                        End If
                    End If
                Next

                ' With no matching item, regd stays False and the warning is shown, but the
                ' scoring below still runs whenever CONDENSED is not empty.
                If regd = False Then
                    LastMessage = "This Tag has not yet been scored." & vbNewLine _
                                & "You cannot score new Tags when in Manual Scoring mode."
                    MESSAGEACTIVE = True
                    MsgBox("This Tag has not yet been scored." & vbNewLine _
                           & "You cannot score new Tags when in Manual Scoring mode.")
                End If

                If CONDENSED <> "" Then

                    Do_Tag_Pointer = 0

                    If EXPANDED = False Then
                        ComboON = False
                        COMBORESULTS = False
                        NetworkMessageGiven = False

                        ' A SETTER course is scored through CourseFromTagID, ScoreRawTagFile and
                        ' the manual score. All other courses go through New_Tag_Scoring and the
                        ' time check below.
                        If UCase(ThisCourse) = "SETTER" Then
                            KillDTPicker = True
                            CourseFromTagID()
                            SetCourse2Record()
                            ReDim TagFileID(0)
                            ScoreRawTagFile()
                            IncludeAndShowManualScore()
                        Else
                            New_Tag_Scoring()
                            ScanFlag = False

                            '  The Tag Records are erased by this software when downloaded.
                            '  Prevent Tags which have not been there for 0.7*Expected_Time, after Course Start time is reached
                            Dim NewValue As Long
                            Dim LapseTime As Long
                            Dim ELAPSEDTIME As Long
                            Dim SinceFinish As Long
                            Dim FinishTime As Date
                            ' The check applies only when DURATIONSECONDS is below the course
                            ' window LapseTime. NewValue is DURATIONSECONDS minus TIMEONCOURSE,
                            ' capped at the seconds left until CourseFinishTime. Example: a window
                            ' of 86400, DURATIONSECONDS 21600 and TIMEONCOURSE 3600 give 18000.
                            ' With 36000 seconds left, that value stands; if LASTFINISH was 1200
                            ' seconds ago (over 900) and 18000 exceeds 7200, ScanFlag is set.
                            NewValue = DURATIONSECONDS - TIMEONCOURSE
                            FinishTime = CourseFinishTime
                            LapseTime = DateDiff(DateInterval.Second, CourseStartTime, CourseFinishTime)
                            ELAPSEDTIME = DateDiff(DateInterval.Second, Now, FinishTime)
                            If DURATIONSECONDS >= LapseTime Then GoTo 12
                            If NewValue > ELAPSEDTIME Then
                                NewValue = ELAPSEDTIME
                            End If

                            SinceFinish = DateDiff(DateInterval.Second, CDate(LASTFINISH), Now)
                            If SinceFinish > 900 And NewValue > 7200 Then
                                'Presumed Time-limited Course 
                                ScanFlag = True
                            End If
12:
                            ' The operator can override with Yes; any other answer leaves ScanFlag
                            ' set.
                            If ScanFlag = True Then
                                LastMessage = "Presumed Time-limited Course. Tag record not saved." & vbNewLine _
                                    & "To score and save this Tag, click 'YES'," & vbNewLine _
                                    & "or wait until 30 minutes from Course finish time and re-read."
                                MESSAGEACTIVE = True
                                Reply = MsgBox(LastMessage, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                                               "TAG RECORD NOT SAVED")
                                'Y=6
                                If Reply = vbYes Then ScanFlag = False
                            End If
                            '/*********************************************************************/
                            If ScanFlag Then

                                ' For a skipped tag, its raw file under PARENTPATH\RawTags is
                                ' deleted, and SameRespondentExists prevents the normal save
                                ' below.
                                BYTE9 = PARENTPATH & "\RawTags\" & CONDENSED & ".raw"
                                If My.Computer.FileSystem.FileExists(BYTE9) Then
                                    File.Delete(BYTE9)
                                End If
                                ScanFlag = False
                                SameRespondentExists = True
                            Else
                                SameRespondentExists = False
                                ' When the team's other tags are listed, this tag is saved first,
                                ' then each other tag is scored and saved, and then this tag is
                                ' scored again with PrintTheTeam set. The list is comma-separated
                                ' and each id needs a following comma: "B12,C07," yields two tags,
                                ' and any text after the last comma is ignored.
                                If OtherTagsInThisTeam <> "" And EXPANDED = False _
                                    And UCase(ThisCourse) <> "SETTER" Then

                                    ' Only the first space is removed, because the count argument
                                    ' is 1.
                                    TemporaryID = Replace(CONDENSED, " ", "", 1, 1, vbTextCompare)
                                    TempFormFlag = True
                                    WriteRawTagFile()
                                    SaveScoredTag()
                                    ComboDoSummaryFiles()
                                    SameRespondentExists = True

                                    VistaString = OtherTagsInThisTeam
                                    Do While VistaString <> ""
                                        CommaPosition = InStr(1, VistaString, ",")
                                        If CommaPosition = 0 Then
                                            Exit Do
                                        End If
                                        SHORTCONDENSED = Strings.Left(VistaString, CommaPosition - 1)
                                        CONDENSED = SHORTCONDENSED
                                        VistaString = Right(VistaString, Len(VistaString) - CommaPosition)

                                        Label3.Content = CONDENSED
                                        RogaineID.DoEvents()
                                        New_Tag_Scoring()
                                        SaveScoredTag()
                                        ComboDoSummaryFiles()
                                    Loop

                                    CONDENSED = TemporaryID
                                    SHORTCONDENSED = TemporaryID
                                    Label3.Content = CONDENSED
                                    RogaineID.DoEvents()
                                    MnuInsertBrief.IsEnabled = True
                                    MnuInsertBrief.IsChecked = False
                                    New_Tag_Scoring()
                                    PrintTheTeam = True
                                    SaveScoredTag()
                                    ComboDoSummaryFiles()

                                End If
                            End If
                            '/*********************************************************************/
                            If UCase(ThisCourse) <> "SETTER" And SameRespondentExists = False Then
                                ' Single tags not yet saved are written here with printing on;
                                ' SETTER tags are saved without a raw file or summary.
                                TempFormFlag = True
                                WriteRawTagFile()
                                PrintTheTeam = True
                                SaveScoredTag()
                                ComboDoSummaryFiles()
                            ElseIf UCase(ThisCourse) = "SETTER" Then
                                SaveScoredTag()
                            End If

                        End If

                        ' Erasure applies only when MnuErase is checked outside the tutorial, and
                        ' only for a non-zero count. TemporaryID is the count in hex; BYTE2 takes
                        ' its last two digits and BYTE4, like BYTE1 set later, the two before
                        ' those.
                        If EASYTUTORIAL = False And MnuErase.IsChecked = True Then
                            regd = True
                            If RECORDLENGTH = 0 Then
                                regd = False
                            End If

                            TemporaryID = Dec2Hex(Val(RECORDTEXT).ToString)
                            BYTE2 = Right(TemporaryID, 2)
                            BYTE4 = Strings.Left(Right(TemporaryID, 4), 2)
                            ' For CHAIN courses, the matching CourseInfo line is found by its
                            ' third field. After TABPOS is set to 9 and TABCOUNT runs, fields are
                            ' read until an empty one or one starting with "="; the field just
                            ' before that one must equal CURRENTCOURSE for the erase to go ahead.
                            If UCase(Strings.Left(ThisCourse, 5)) = "CHAIN" Then
                                regd = False
                                For I = 1 To UBound(CourseInfo)
                                    CURRENT_LINE = CourseInfo(I)
                                    Strip1Tab()
                                    Strip1Tab()
                                    If ThisCourse = BYTE0 Then
                                        TABPOS = 9
                                        TABCOUNT()
                                        BYTE0 = ""
                                        Do
                                            BYTE3 = BYTE0
                                            Strip1Tab()
                                        Loop Until BYTE0 = "" Or Strings.Left(BYTE0, 1) = "="
                                        If BYTE3 = CURRENTCOURSE Then
                                            regd = True
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If
                            If regd = True Then
                                Dim SecondsAllowed As Long
                                Dim ActualTime As Long
                                ' ActualTime becomes the finish as a percentage of the course
                                ' window: finishing 10800 seconds into a 21600-second window gives
                                ' 50. Below 75 the operator is asked whether the team has really
                                ' finished, once SPLASHINUSE clears.
                                SecondsAllowed = DateDiff("s", CourseStartTime, CourseFinishTime)
                                ActualTime = DateDiff("s", CourseStartTime, CDate(LASTFINISH))
                                If SecondsAllowed <> 0 Then
                                    '         the following line causes a compiler warning
                                    ActualTime = 100 * ActualTime / SecondsAllowed
                                    If ActualTime < 75 Then
                                        Do While SPLASHINUSE = True
                                            RogaineID.DoEvents()
                                        Loop
                                        MESSAGEACTIVE = True
                                        Reply = MsgBox("Tags are erased when read. Tag " & CONDENSED & " has returned early." & vbNewLine _
                                                & "Click YES if they have finished, or NO if they are going out again." & vbNewLine _
                                                & "If you click NO, make sure that the Tag is read again later to get erased.", _
                                                                                      MsgBoxStyle.YesNo + MsgBoxStyle.Information, "AUTOMATIC ERASURE QUERY.")
                                        ' 7 is No: the routine returns without sending the erase
                                        ' write.
                                        If Reply = 7 Then
                                            ComboON = False
                                            Exit Sub
                                        End If
                                    End If
                                End If
                                '         Because tags are erased, only erase them when the final result is obtained.
                                STATECOUNTER = 140
                                DONEXTINLOOP = False
                                ' The erase write puts the count bytes followed by FFFF at 07B0,
                                ' the address state 40 reads back when the main count is zero. If
                                ' Dec2Hex returns 012C, BYTE1 is 01 and BYTE2 is 2C.
                                BYTE1 = Strings.Left(Right(TemporaryID, 4), 2)
                                OUTPUT_LINE = "T6" & "07B0" & BYTE1 & BYTE2 & "FFFF"
                                If DelayedRead Then
                                    Delay(DelayPeriod)
                                End If
                                SendLineLF()
                                ComboON = False
                                Exit Sub
                            Else
                                ComboON = False
                            End If
                        End If
                        ComboON = False
                    End If
                    ' If scoring left STATECOUNTER at 160, the tag-removal state follows; any
                    ' other value is replaced with 180.
                    If STATECOUNTER = 160 Then
                        DONEXTINLOOP = True
                    Else
                        STATECOUNTER = 180
                        DONEXTINLOOP = True
                    End If
                    SameRawTagExists = False
                End If
                NORMALCOLOR = New SolidColorBrush(Color.FromRgb(192, 206, 208))
                RECORDCOLOR = Frame6.Background
                If RESCORE Then
                    Check2.IsChecked = False

                End If
            Case 140
                ' After the reply to the erase write, a short pause, then T8; state 144 handles
                ' the reply.
                STATECOUNTER = 144
                Delay(50)
                OUTPUT_LINE = "T8"
                If DelayedRead Then
                    Delay(DelayPeriod)
                End If
                SendLineLF()
            Case 144
                ' CURRENT_LINE is restored from the TagCourseRecord saved in state 70, followed by
                ' the same colour reset as at the end of state 100.
                CURRENT_LINE = TagCourseRecord
                STATECOUNTER = 160
                DONEXTINLOOP = True
                NORMALCOLOR = New SolidColorBrush(Color.FromRgb(192, 206, 208))
                RECORDCOLOR = Frame6.Background
                If RESCORE Then
                    Check2.IsChecked = False
                End If
            Case 160
                ' Shows the yellow "Remove Tag" banner, or "Remove scanner" while clearing
                ' ScannerFound, on both windows, then parks in 190. Outside expanded mode the
                ' score shown is NETSCORE plus ManualScore.
                DONEXTINLOOP = False
                STATECOUNTER = 190
                Label1.Text = "Remove Tag"
                Label1.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                If ScannerFound Then
                    ScannerFound = False
                    Label1.Text = "Remove scanner"
                    Label1.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))

                End If
                If BASICFORM = True Then
                    BASIC_READER.Label21.Content = "Remove Tag"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(255, 255, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                    BASIC_READER.HighLightCourse()
                    If BASIC_READER.Frame1.Visibility = Visibility.Visible Then
                        BASIC_READER.Label13.Visibility = Visibility.Visible
                        BASIC_READER.Label13.Text = "    You must REMOVE the tag before you can make changes."
                    End If
                End If
                If EXPANDED = False Then

                    Label3.Content = " Score " & Str(NETSCORE + ManualScore)
                    Label3.Visibility = Visibility.Visible
                    If BASICFORM = True Then
                        BASIC_READER.Label23.Content = " Score " & Str(NETSCORE + ManualScore)
                    End If
                    If BASICFORM = True Then
                        BASIC_READER.Label23.Visibility = Visibility.Visible
                    End If
                Else
                    If InExpanded Then Command7_Click()
                End If
                ' T104 and T106 go out 50 ms apart, without waiting for either reply. Timer6
                ' starts only when a save above set PrintTheTeam.
                OUTPUT_LINE = "T104"
                SendLineLF()
                Thread.Sleep(50)
                OUTPUT_LINE = "T106"
                SendLineLF()

                If PrintTheTeam Then
                    Timer6.IsEnabled = True
                    Timer6.Start()
                End If
                SPEAK("ding")
            Case 180
                ' An unlicensed interface closes the window here.
                If ExtraLicense = False Then
                    LastMessage = "The Interface Unit is not licensed for this software." & vbNewLine _
                                & "Scores will be zero. Contact your vendor"
                    MESSAGEACTIVE = True
                    Reply = MsgBox(LastMessage, MsgBoxStyle.OkOnly, "HARDWARE MISMATCH.")
                    Me.Close()
                End If
                Label1.Height = 38
                Label1.Text = "   Insert Tag"
                If ScannerFound Then
                    Label10.Visibility = Visibility.Hidden
                End If
                Label1.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))

                ' In the basic form, WriteRawTagFile with TempFormFlag False runs before the check
                ' for THISFILENAME, and finding that file sets AlreadyScoredFlag.
                AlreadyScoredFlag = False
                If BASICFORM = True Then
                    BASIC_READER.LowLightCourse()
                    TempFormFlag = False
                    WriteRawTagFile()
                    regd = My.Computer.FileSystem.FileExists(THISFILENAME)
                    If regd = True Then AlreadyScoredFlag = True

                    BASIC_READER.Label21.Content = "   Insert Tag"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(0, 255, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                    If BASIC_READER.Frame1.Visibility = Windows.Visibility.Visible Then
                        Me.Show()
                        BASIC_READER.Command8_Click()
                    End If
                End If

                ' State 0 matches no case in this method, so calls made in that state change
                ' nothing.
                DONEXTINLOOP = False
                STATECOUNTER = 0
            Case 190
                ' 190 is the resting state after 160 and 200; no case in this method moves out of
                ' it.
                a1 = 1
            Case 200
                ' Entered when a helper set 200: shows the red "ERROR. Try again" banner, clears
                ' the display and parks in 190.
                DONEXTINLOOP = False
                STATECOUNTER = 190
                Label1.Text = "ERROR. Try again"
                Label1.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                Label1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                Label10.Visibility = Visibility.Hidden
                Label11.Visibility = Visibility.Hidden
                Label12.Visibility = Visibility.Hidden
                ReDim DISPLAYLINES(0)
                CURRENT_LINE = " "
                ADD_DISPLAYLINES()
                SHOWDISPLAY()
                If BASICFORM = True Then
                    BASIC_READER.Label21.Content = "ERROR. Try again"
                    BASIC_READER.Label21.Background = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    BASIC_READER.Label21.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                End If
        End Select

        SUBMESSAGE = "ReadTags.TagConnected"


        ' Only calls that fall out of the Select reach this check; each Exit Sub above returns
        ' before it.
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub


End Class
