' Builds and shows the scoring view for a read tag and drives the rescoring of tags after lost
' punches are added. ShowScore writes the score labels, then matches each edited tag line to a
' tag-file entry by ID and punch time. It colours unmatched and inserted lines and sends the
' headers, the matched lines and the closing summary to the shared display. ExtractPunchNumber
' supplies paper and punch numbers for lines that find no match. DisplayFile loads a saved
' scored-tag text file into the same display, and ReturnFromAddTags rescores each tag listed in
' FilesToRescore. Values move through shared fields such as CURRENT_LINE and BYTE0 rather than
' parameters, so each helper call depends on the fields set just before it.
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Partial Public Class ReadTags
    Inherits Window

    Private Sub ShowScore()

        ' When ERRORTRAP is set, a failing statement is skipped and the routine carries on; the
        ' Err check at the end logs the failure under the routine name placed in SUBMESSAGE.
        If ERRORTRAP Then On Error Resume Next

        Label10.Content = FinishScore & " Points scored."
        Label10.Visibility = Visibility.Visible
        Label11.Content = Deduction & " Penalty."
        Label11.Visibility = Visibility.Visible
        If Frame3.Visibility = Visibility.Hidden Then
            Label12.Visibility = Visibility.Visible
            Label12.Content = CONDENSED
        End If
        ' Str puts a space before a non-negative number, so a net of 40 plus a manual 5 shows as "
        ' Score  45". A withdrawn team changes only Label3; the BASIC_READER label keeps the
        ' number.
        Label3.Content = " Score " & Str(NETSCORE + ManualScore)
        If BASICFORM Then BASIC_READER.Label23.Content = " Score " & Str(NETSCORE + ManualScore)
        If WithDrawn Then Label3.Content = " Score Zero"
        Label3.Visibility = Visibility.Visible
        If BASICFORM Then BASIC_READER.Label23.Visibility = Visibility.Visible

        ' When there is no display object yet, a blank line is sent through the display before the
        ' code below uses DISPLAYOBJECT.
        If DISPLAYOBJECT Is Nothing Then
            CURRENT_LINE = "  "
            ADD_DISPLAYLINES()
            SHOWDISPLAY()
        End If
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim J0 As Integer
        Dim l As Integer
        Dim ref(0) As String
        Dim FieldCell$
        Dim IDNo$
        Dim ComboTime As Date
        Dim ref2(0) As Date
        Dim TagID As String



        ' Builds the parallel arrays ref (entry IDs) and ref2 (entry times), indexed like
        ' TagFileID, so a match at j points back to TagFileID(j). Reading stops at an "END" entry.
        For j = 1 To UBound(TagFileID)
            CURRENT_LINE = TagFileID(j)
            If CURRENT_LINE = "END" Then
                Exit For
            End If
            GetDelimitedText()
            IDNo = BYTE0
            StripToTab()
            StripToTab()
            StripToTab()
            StripToTab()
            ' After four fields are stripped, further fields are skipped until one parses as a
            ' date or the line runs out.
            While True
                If IsDate(BYTE0) Then Exit While
                If CURRENT_LINE = "" Then Exit While
                StripToTab()
            End While
            ComboTime = BYTE0

            ReDim Preserve ref(UBound(ref) + 1)
            ref(UBound(ref)) = IDNo
            ReDim Preserve ref2(UBound(ref2) + 1)
            ref2(UBound(ref2)) = ComboTime
        Next
        ThisReferenceTime = PUNCHREFERENCETIME
        DisplayCalled = True

        Dim ComboLines(0) As String
        ' With Check5 off, only the labels are updated. With fewer than five TAGLINES entries,
        ' nothing is listed.
        If Check5 = False Then Exit Sub

        DISPLAYOBJECT.CallingForm = Me
        ReDim DISPLAYLINES(0)
        If UBound(TAGLINES) < 4 Then Exit Sub

        ' Holds one brush per EDITTAGLINES entry, all black until a line below sets its colour by
        ' its ComboLines position.
        ReDim SCORECOLOURS(UBound(EDITTAGLINES))
        For i = 0 To UBound(SCORECOLOURS)
            SCORECOLOURS(i) = Brushes.Black
        Next

        For i = 1 To 3 'copying the headers
            ReDim Preserve ComboLines(UBound(ComboLines) + 1)
            ComboLines(UBound(ComboLines)) = TAGLINES(i)
        Next


        ' Picks the range i..k of EDITTAGLINES to list. A single combo widens k by one for each
        ' "Delete" line in 2..k, so ComboTagEndLine 10 with two deleted lines gives k = 12.
        If ComboON Then
            If ComboCount > 1 Then
                k = ComboTagEndLine
                i = FirstTagPrintLine - 4
            Else
                k = ComboTagEndLine
                i = FirstTagPrintLine - 2
                l = 0
                For J0 = 2 To k
                    FieldCell = EDITTAGLINES(J0)
                    If Strings.Left(EDITTAGLINES(J0), 6) = "Delete" Then l = l + 1
                Next
                k = k + l
            End If
        Else 'no combo
            k = UBound(EDITTAGLINES)
            i = FirstTagPrintLine - 2
        End If

        Do
            If i < 1 Then Exit Do
            FieldCell = EDITTAGLINES(i)
            If FieldCell Is Nothing Then Exit Do
            CURRENT_LINE = FieldCell
            If FieldCell = "END" Then Exit Do
            ' Insert and Delete lines carry the ID in characters 8 to 10, so "Delete A23..." gives
            ' "A23". Other lines use their first four characters, trimmed.
            If Strings.Left(FieldCell, 6) = "Insert" Or Strings.Left(FieldCell, 6) = "Delete" Then
                IDNo = Strings.Left(FieldCell, 10)
                IDNo = Right(IDNo, 3)
                CURRENT_LINE = Right(FieldCell, Len(FieldCell) - 6)  'removing the "Delete" or "Insert"
            Else
                IDNo = Trim(Strings.Left(FieldCell, 4))
                CURRENT_LINE = FieldCell
            End If
            ' LineTime is read from CURRENT_LINE, which has already lost the six-character Insert
            ' or Delete prefix.
            MakePunchtime2Date()
            ComboTime = LineTime
            Dim Found As Boolean
            Found = False
            ' TABCOUNT runs with TABPOS at 2 on both the tag-file entry and each TAGLINES line, so
            ' both sides are compared on the same field.
            TABPOS = 2
            Dim TestValue2 As String = ""
            Dim FoundIndex As Integer = 0
            Dim TestValue As String
            ' The first pass needs both the ID and the time to agree and stops at the first such
            ' entry. The first four characters of that entry are dropped, and the TAGLINES line
            ' whose field equals the remainder becomes the output text.
            For j = 1 To UBound(ref) 'first try combotime as well
                TestValue = ""
                If IDNo = ref(j) And ComboTime = ref2(j) Then
                    Found = True
                    TagID = TagFileID(j)

                    CURRENT_LINE = Right(TagID, Len(TagID) - 4) 'extracting just the number
                    TABCOUNT()
                    TestValue = Trim(BYTE0)

                    For l = 0 To UBound(TAGLINES)
                        CURRENT_LINE = TAGLINES(l)
                        TABCOUNT()
                        If Trim(BYTE0) = TestValue Then
                            TestValue2 = TAGLINES(l)
                            FoundIndex = j
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            If Found = False Then
                ' The fallback matches on the ID alone. With no Exit For, the last matching entry
                ' and the last matching TAGLINES line are the ones kept.
                For j = 1 To UBound(ref) 'try without the combotime
                    TestValue = ""
                    If IDNo = ref(j) Then
                        Found = True
                        TagID = TagFileID(j)
                        CURRENT_LINE = Right(TagID, Len(TagID) - 4) 'extracting just the number
                        TABCOUNT()
                        TestValue = Trim(BYTE0)

                        For l = 0 To UBound(TAGLINES)
                            CURRENT_LINE = TAGLINES(l)
                            TABCOUNT()
                            If Trim(BYTE0) = TestValue Then
                                TestValue2 = TAGLINES(l)
                                FoundIndex = j

                            End If
                        Next

                    End If
                Next

            End If

            ' The colour index is UBound(ComboLines) - 2, taken before the append. After the three
            ' header lines, the first tag line lands at ComboLines(4) and colours SCORECOLOURS(1).
            If Found Then
                TestValue = TagFileID(FoundIndex)
                TestValue = Right(TestValue, Len(TestValue) - 4) 'extracting just the number
                If InStr(FieldCell, "Insert") <> 0 Then
                    TestValue2 = TestValue2 + Chr(9) + "Inserted"
                    SCORECOLOURS(UBound(ComboLines) - 2) = Brushes.Blue


                End If
                ReDim Preserve ComboLines(UBound(ComboLines) + 1)
                ComboLines(UBound(ComboLines)) = TestValue2

            Else 'not found
                ' Uses the ID isolated above for either kind of line.
                ' ExtractPunchNumber then appends the paper and punch numbers.
                BYTE0 = IDNo 'isolating the ID no
                ExtractPunchNumber()
                TestValue2 = FieldCell & " " & BYTE0
                ' An unmatched line shows magenta; an unmatched inserted line shows blue.
                If InStr(FieldCell, "Insert") = 0 Then
                    SCORECOLOURS(UBound(ComboLines) - 2) = Brushes.Magenta

                Else
                    SCORECOLOURS(UBound(ComboLines) - 2) = Brushes.Blue
                End If
                ReDim Preserve ComboLines(UBound(ComboLines) + 1)
                ComboLines(UBound(ComboLines)) = TestValue2
            End If

            i = i + 1
            If i > k Then Exit Do
        Loop While i <= UBound(EDITTAGLINES)

        ' Finds the first TAGLINES line from index 2 that starts with "END". If there is none, J0
        ' ends past UBound and no closing lines are copied.
        For J0 = 2 To UBound(TAGLINES)
            If Strings.Left(TAGLINES(J0), 3) = "END" Then Exit For
        Next


        ' Copies the END line and every line after it. EndOfScore is rewritten on each pass, so it
        ' ends as the index of the last ComboLines entry.
        For j = J0 To UBound(TAGLINES)
            CURRENT_LINE = TAGLINES(j)
            ReDim Preserve ComboLines(UBound(ComboLines) + 1)
            ComboLines(UBound(ComboLines)) = CURRENT_LINE
            DISPLAYOBJECT.EndOfScore = UBound(ComboLines)
        Next


        ' Starts at 1 because ComboLines(0) stays empty.
        For i = 1 To UBound(ComboLines)
            CURRENT_LINE = ComboLines(i)
            ADD_DISPLAYLINES()
        Next

        SHOWDISPLAY()

        SUBMESSAGE = "ReadTags.ShowScore"
        If Err.Number <> 0 Then ADDtoLOG()


    End Sub

    ''' <summary>
    ''' Finds the PUNCHRAMFILE line whose first three characters equal the ID in BYTE0 and replaces
    ''' BYTE0 with "(paper punch)". Paper 12 and punch 7 give "(12)" and then "(12 7)". The last
    ''' PUNCHRAMFILE entry is not searched. Without a paper number the result stays empty, because
    ''' Replace finds no ")". A STRINGSTRIPPED result stops the reading and keeps whatever has been
    ''' read so far.
    ''' </summary>
    Private Sub ExtractPunchNumber()
        If ERRORTRAP Then On Error Resume Next

        Dim PaperNo As String = ""
        Dim PunchNo As String = ""
        For ii As Integer = 1 To UBound(PUNCHRAMFILE) - 1
            If Strings.Left(PUNCHRAMFILE(ii), 3) = BYTE0 Then
                CURRENT_LINE = PUNCHRAMFILE(ii)
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
                TabDelimitedText() 'trip number
                If STRINGSTRIPPED = True Then Exit For
                If STRIPPEDSTRING <> "" Then PaperNo = STRIPPEDSTRING
                TabDelimitedText() 'teamcount
                If STRINGSTRIPPED = True Then Exit For
                TabDelimitedText() 'tag no
                If STRINGSTRIPPED = True Then Exit For
                PunchNo = STRIPPEDSTRING
                Exit For
            End If
        Next
        BYTE0 = ""
        If PaperNo <> "" Then BYTE0 = "(" & PaperNo & ")"

        If PunchNo <> "" Then
            BYTE0 = Replace(BYTE0, ")", " " & PunchNo & ")", 1, -1, vbBinaryCompare)
        End If

        SUBMESSAGE = "ReadTags.ExtractPunchNumber"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    Private Sub DisplayFile()

        If ERRORTRAP Then On Error Resume Next

        Dim FirstFile As String = FileToView
        Dim FirstFile1 As String = ""
        Dim spacelocate As Integer
        spacelocate = InStr(1, FileToView, " ", vbTextCompare)
        ' A name with a space, such as "ABC 2", also gets the joined form "ABC2". Without a space,
        ' the joined name stays empty.
        If spacelocate <> 0 Then FirstFile1 = Strings.Left(FirstFile, spacelocate - 1) & Right(FirstFile, Len(FirstFile) - spacelocate) 'used to ID .tag1 or other
        FileToView = ""
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & FirstFile & ".txt") Then FileToView = FirstFile & ".txt"
        ' The joined name wins when both files exist. If neither exists, FileToView is empty, the
        ' check below tests only the folder path, and nothing is shown.
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & FirstFile1 & ".txt") Then FileToView = FirstFile1 & ".txt" '...in the case of alternates
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\ScoredTags\" & FileToView) Then
            Dim k As Integer
            ' The text before the first underscore is the team, so "T12_x" gives "T12". With no
            ' underscore, or one in first place, the team-name line is left out.
            k = InStr(1, FileToView, "_", vbTextCompare)
            If k > 1 Then
                LocalTeam = Strings.Left(FileToView, k - 1)
                TeamNamesFromTagFile()
                CURRENT_LINE = TeamNameString
                ADD_DISPLAYLINES()
            End If
            Dim fileNum As Integer
            fileNum = FreeFile()
            FileToView = "\ScoredTags\" & FileToView
            FileOpen(fileNum, PARENTPATH & FileToView, OpenMode.Input)
            ' Every line of the file goes to the display in order, and the display is shown once
            ' the file is closed.
            Do Until EOF(fileNum)
                CURRENT_LINE = LineInput(fileNum)
                ADD_DISPLAYLINES()
            Loop
            FileClose(fileNum)
            SHOWDISPLAY()
            DisplayCalled = True
            Focus()

        End If

        SUBMESSAGE = "ReadTags.DisplayFile"
        If Err.Number <> 0 Then ADDtoLOG()


    End Sub

    ''' <summary>
    ''' Public so that other code can mark this form's display as shown.
    ''' </summary>
    Public Sub StatusFromDisplay()
        DisplayCalled = True
    End Sub

    ''' <summary>
    ''' Rescores each tag in the comma list FilesToRescore, together with the team's other tags when
    ''' the expanded view is used, then resets the lost-punch state.
    ''' </summary>
    Public Sub ReturnFromAddTags()

        If ERRORTRAP Then On Error Resume Next

        Dim STR$ = FilesToRescore 'this line and below should only be needed after the first reading
        If STR$ <> "" Then ShowFailedPunchList.Visibility = Visibility.Visible
        ReadPunchFile2RAM()

        ReDim DISPLAYLINES(0)
' Each pass takes the next comma-separated entry. The loop ends only when both the entry taken and
' the remainder are empty.
tryagain:

        CURRENT_LINE = FilesToRescore
        StripToComma() 'Strip is with comma
        FilesToRescore = CURRENT_LINE

        If BYTE0 = "" And CURRENT_LINE = "" Then
        Else
            ' Entries of three characters or fewer are not rescored, but the team-tag step below
            ' still runs for them.
            If Len(BYTE0) > 3 Then
                SHORTCONDENSED = Strings.Left(BYTE0, Len(BYTE0) - 4) ' removing the /line number suffix
                SHORTCONDENSED = BYTE0
                CONDENSED = SHORTCONDENSED
                Label3.Content = BYTE0 'methods used to reestablish when PunchReexamined RESCORES a tag
                If BASICFORM Then BASIC_READER.Label23.Content = BYTE0
                RogaineID.DoEvents()
                Check2.IsChecked = True
                ' Combo mode is cleared before rescoring unless added tags are being deleted.
                If DeletingAddedTags = False Then ComboON = False
                New_Tag_Scoring()
                SaveScoredTag()
                ComboDoSummaryFiles()
            End If
            STR$ = Replace(CONDENSED, " ", "", 1, 1, vbTextCompare)
            NetworkMessageGiven = False
            ' Rescores each entry in OtherTagsInThisTeam that is followed by a comma, then returns
            ' to the outer list when no comma is left.
            If OtherTagsInThisTeam <> "" And EXPANDED And (RESCOREALL = False) Then
                STR$ = OtherTagsInThisTeam

                While True
                    If STR$ = "" Then GoTo tryagain
                    Dim CommaSpot As Integer
                    CommaSpot = InStr(1, STR$, ",", vbBinaryCompare)
                    If CommaSpot = 0 Then GoTo tryagain
                    SHORTCONDENSED = Strings.Left(STR$, CommaSpot - 1)
                    CONDENSED = SHORTCONDENSED
                    STR$ = Right(STR$, Len(STR$) - CommaSpot)
                    New_Tag_Scoring() 'other tags
                    SaveScoredTag()
                    ComboDoSummaryFiles()
                End While
            End If
            GoTo tryagain
        End If

        ComboON = False
        If EXPANDED Then SPLASH(1000, "Defsound", "Lost Punch processing finished.")
        ' The basic reader prints only while its Frame1 is visible.
        If BASICFORM Then
            If BASIC_READER.Frame1.Visibility = Visibility.Visible Then PrintWriteFile()
            SPLASH(1000, "Defsound", "Lost Punch processing finished.")
        End If
        ' Resets the missing-punch count and closes every open window named WPFLostPunch.
        MISSINGPUNCHCOUNT = 0

        For Each element As Window In Application.Current.Windows
            If element.Name = "WPFLostPunch" Then
                element.Close()
            End If
        Next
        Check2.IsChecked = False

        If EXPANDED Then Command7_Click()

        SUBMESSAGE = "ReadTags.ReturnFromAddTags"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Forwards the menu click to MnuDeleteSummaries_Click.
    ''' </summary>
    Private Sub MnuDeleteSummaries_ClickHandler() Handles MnuDeleteSummaries.Click
        MnuDeleteSummaries_Click()

    End Sub
End Class
