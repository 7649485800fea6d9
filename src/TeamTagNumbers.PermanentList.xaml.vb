' Builds a numbered entry list from spreadsheet rows held in FileList1, and reads a saved list
' from TagTeams.txt into PermTagList. LoadColumns copies the number, name, category, course, team
' and handicap columns into parallel arrays and cleans the names with CleanStackColumn2. It then
' merges runs of rows that share a number into one entry per number in the NEW arrays, and calls
' RedundantCats to drop categories that a CategoryFile line lists after another category of the
' same entry. The methods share state: CURRENT_LINE holds the text being split and BYTE0 receives
' each field taken by StripToTab or StripToComma, so CURRENT_LINE must be set before each split.
' When ERRORTRAP is set, errors are skipped and then logged through SUBMESSAGE and ADDtoLOG.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window



    '================================================================================================
    Private Sub LoadColumns()
        ' With ERRORTRAP set, a failing step is skipped and the method carries on; any error still
        ' held in Err is logged at the end.
        If ERRORTRAP = True Then On Error Resume Next

        ' Each array is cut back to the unused slot 0, so row N of FileList1 lands at index N in
        ' every column array and the indexes stay aligned for the merge below.
        ReDim COLUMN4(0)
        ReDim COLUMN5(0)
        ReDim COLUMN6(0)
        ReDim COLUMN7(0)
        ReDim STACKCOLUMN1(0)
        ReDim STACKCOLUMN2(0)
        ReDim STACKCOLUMN3(0)

        Dim N As Integer
        Dim J As Integer
        Dim Z As Integer
        Dim HOLD1 As String
        HOLD1 = "0"
        ' FileList1 rows start at index 1; with no rows the method leaves before the NEW arrays
        ' are rebuilt, so they keep their previous contents.
        If UBound(FileList1) < 1 Then Exit Sub
        For N = 1 To UBound(FileList1)
            CURRENT_LINE = FileList1(N)
            ' StripToTab is called once for each column up to NumberColumn, and BYTE0 is then used
            ' as that column's value.
            For J = 1 To NumberColumn : StripToTab() : Next J
            ' A blank number cell takes the number from the row above, so a continuation row joins
            ' that entry; numbers "12", "", "13" become 12, 12, 13. A blank before any number
            ' becomes "0".
            If BYTE0 = "" Then
                BYTE0 = HOLD1
            Else
                HOLD1 = BYTE0
            End If
            ReDim Preserve STACKCOLUMN1(UBound(STACKCOLUMN1) + 1)
            STACKCOLUMN1(UBound(STACKCOLUMN1)) = StripBoundingSpaces(BYTE0)
        Next N

        If NamesIncluded = True Then
            ' The name is built from FirstColumn plus every nonblank column up to LastColumn,
            ' joined by tabs that CleanStackColumn2 later turns into ", ".
            If FirstColumnActive = True Then
                For N = 1 To UBound(FileList1)
                    CURRENT_LINE = FileList1(N)
                    For J = 1 To FirstColumn : StripToTab() : Next J
                    ReDim Preserve STACKCOLUMN2(UBound(STACKCOLUMN2) + 1)
                    STACKCOLUMN2(UBound(STACKCOLUMN2)) = StripBoundingSpaces(BYTE0)

                    If LastColumnActive = True Then
                        Z = LastColumn
                        For J = FirstColumn + 1 To Z
                            StripToTab()
                            If BYTE0 <> "" Then
                                STACKCOLUMN2(UBound(STACKCOLUMN2)) = STACKCOLUMN2(UBound(STACKCOLUMN2)) & vbTab & StripBoundingSpaces(BYTE0)
                            End If
                        Next J
                    End If
                Next N
            Else
                For N = 1 To UBound(FileList1)
                    CURRENT_LINE = FileList1(N)
                    For J = 1 To NameColumn : StripToTab() : Next J
                    ReDim Preserve STACKCOLUMN2(UBound(STACKCOLUMN2) + 1)
                    STACKCOLUMN2(UBound(STACKCOLUMN2)) = StripBoundingSpaces(BYTE0)
                Next N
            End If
            CleanStackColumn2()
        Else
            ' Without names, one blank per row keeps STACKCOLUMN2 the same length as the other
            ' column arrays.
            ReDim STACKCOLUMN2(UBound(FileList1))
            For N = 1 To UBound(FileList1)
                STACKCOLUMN2(N) = ""
            Next N
        End If

        For N = 1 To UBound(FileList1)
            CURRENT_LINE = FileList1(N)
            ' A column setting of zero or a nonnumeric one gives a blank value on every row.
            If Val(CatColumn) > 0 Then
                For J = 1 To Val(CatColumn)
                    StripToTab()
                Next J
            Else
                BYTE0 = ""
            End If
            ReDim Preserve COLUMN4(UBound(COLUMN4) + 1)
            ' The warning appears only for a value longer than 12 characters that contains a
            ' space, once per such row; the value is still stored unchanged.
            If Len(BYTE0) > 12 Then
                If InStr(1, BYTE0, " ", vbTextCompare) <> 0 Then
                MESSAGEACTIVE = True
                Reply = (MsgBox("This Category list from your spreadsheet, at line number " & N & ", has a space in it." & vbCrLf _
                  & "<" & BYTE0 & ">" & vbCrLf _
                  & "Maybe a space in this list should be a TAB?." & vbCrLf _
                  & "If something in this list is not a category, correct your file" & vbCrLf _
                  & NAMESFILE, vbInformation, "UNUSUAL CATEGORY SELECTION."))
                End If
            End If
            COLUMN4(UBound(COLUMN4)) = StripBoundingSpaces(BYTE0)
        Next N

        For N = 1 To UBound(FileList1)
            CURRENT_LINE = FileList1(N)
            If Val(CourseColumn) > 0 Then
                For J = 1 To Val(CourseColumn)
                    StripToTab()
                Next J
            Else
                BYTE0 = ""
            End If
            ReDim Preserve COLUMN5(UBound(COLUMN5) + 1)
            COLUMN5(UBound(COLUMN5)) = StripBoundingSpaces(BYTE0)
        Next N

        For N = 1 To UBound(FileList1)
            CURRENT_LINE = FileList1(N)
            If Val(TeamColumn) > 0 Then
                For J = 1 To Val(TeamColumn)
                    StripToTab()
                Next J
            Else
                BYTE0 = ""
            End If
            ReDim Preserve COLUMN6(UBound(COLUMN6) + 1)
            COLUMN6(UBound(COLUMN6)) = StripBoundingSpaces(BYTE0)
        Next N

        For N = 1 To UBound(FileList1)
            CURRENT_LINE = FileList1(N)
            If Val(HandiColumn) > 0 Then
                For J = 1 To Val(HandiColumn)
                    StripToTab()
                Next J
            Else
                BYTE0 = ""
            End If
            ReDim Preserve COLUMN7(UBound(COLUMN7) + 1)
            COLUMN7(UBound(COLUMN7)) = StripBoundingSpaces(BYTE0)
        Next N

        'now check for duplicate Numbers.


        I = 1 : HOLD1 = "0"
        ReDim NEWNUMS(0) : ReDim NEWNAMES(0) : ReDim COMMANAMES(0) : ReDim NEWCATS(0) : ReDim NEWCOURSES(0) : ReDim NEWTEAMS(0) : ReDim NEWCAPS(0)


        Do
            ' Leading rows are skipped until a number starts with a digit and is not "0". If none
            ' does, no row is processed.
            If IsCharNumber(Microsoft.VisualBasic.Left(STACKCOLUMN1(I), 1)) And STACKCOLUMN1(I) <> "0" Then Exit Do
            If I >= UBound(STACKCOLUMN1) Then I = I + 1 : Exit Do
            I = I + 1
        Loop
        '
        Do While I <= UBound(STACKCOLUMN1)
            ' Only adjacent rows are merged, since each number is compared with the one before it;
            ' numbers 5, 5, 7, 5 give three entries: 5, 7 and a second 5.
            If STACKCOLUMN1(I) <> HOLD1 Then
                HOLD1 = STACKCOLUMN1(I)
                ' A new number adds one slot to all seven arrays, keeping them on a shared index.
                ReDim Preserve NEWNUMS(UBound(NEWNUMS) + 1) : NEWNUMS(UBound(NEWNUMS)) = STACKCOLUMN1(I)
                ReDim Preserve NEWNAMES(UBound(NEWNAMES) + 1) : NEWNAMES(UBound(NEWNAMES)) = STACKCOLUMN2(I)
                ReDim Preserve COMMANAMES(UBound(COMMANAMES) + 1) : COMMANAMES(UBound(COMMANAMES)) = STACKCOLUMN2(I)
                ReDim Preserve NEWCATS(UBound(NEWCATS) + 1) : NEWCATS(UBound(NEWCATS)) = COLUMN4(I)
                ReDim Preserve NEWCOURSES(UBound(NEWCOURSES) + 1) : NEWCOURSES(UBound(NEWCOURSES)) = COLUMN5(I)
                ReDim Preserve NEWTEAMS(UBound(NEWTEAMS) + 1) : NEWTEAMS(UBound(NEWTEAMS)) = COLUMN6(I)
                ReDim Preserve NEWCAPS(UBound(NEWCAPS) + 1) : NEWCAPS(UBound(NEWCAPS)) = COLUMN7(I)

            Else
                ' Every further nonblank name joins the entry with ", ", and NEWNAMES and
                ' COMMANAMES get the same text.
                If STACKCOLUMN2(I) <> "" Then
                    NEWNAMES(UBound(NEWNAMES)) = NEWNAMES(UBound(NEWNAMES)) & ", " & STACKCOLUMN2(I)
                End If

                If STACKCOLUMN2(I) <> "" Then
                    COMMANAMES(UBound(COMMANAMES)) = COMMANAMES(UBound(COMMANAMES)) & ", " & STACKCOLUMN2(I)
                End If

                ' Categories form a list with no repeats, compared without regard to case;
                ' wrapping both sides in commas matches whole items only, so "M4" is not found in
                ' ",M40,".
                If NEWCATS(UBound(NEWCATS)) = "" Then
                    NEWCATS(UBound(NEWCATS)) = COLUMN4(I)
                ElseIf COLUMN4(I) <> "" And InStr(1, "," & NEWCATS(UBound(NEWCATS)) & ",", "," & COLUMN4(I) & ",", vbTextCompare) = 0 Then
                    NEWCATS(UBound(NEWCATS)) = NEWCATS(UBound(NEWCATS)) & "," & COLUMN4(I)
                End If

                ' The course comes from the first row of the run that has one; team and handicap
                ' come only from the run's first row.
                If NEWCOURSES(UBound(NEWCOURSES)) = "" Then NEWCOURSES(UBound(NEWCOURSES)) = COLUMN5(I)

            End If
            I = I + 1
            If I > UBound(STACKCOLUMN1) Then Exit Do
        Loop

        RedundantCats()

        ' One zero flag per entry, slot 0 included.
        ReDim NEWNUMSDONE(UBound(NEWNUMS))
        For I = 0 To UBound(NEWNUMS)
            NEWNUMSDONE(I) = 0
        Next I

        SUBMESSAGE = "TeamTagNumbers.LoadColumns"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If
    End Sub

    '================================================================================================
    Private Sub ReadPermanentList()
        If ERRORTRAP = True Then On Error Resume Next
        ReDim PermTagList(0)
        Dim file As String = PARENTPATH & "\TagTeams.txt"
        ' Dir returns the name only when the file exists, so the comparison below tests that the
        ' file is present.
        file = Dir(file)
        Dim NEWLINE As String
        Dim I As Integer
        Dim Z As Integer
        If file = "TagTeams.txt" Then
            Z = FreeFile()
            FileOpen(Z, PARENTPATH & "\TagTeams.txt", OpenMode.Input)
            Do While EOF(Z) = False
                NEWLINE = LineInput(Z)
                ' Lines are stored from index 1 in file order.
                ReDim Preserve PermTagList(UBound(PermTagList) + 1)
                PermTagList(UBound(PermTagList)) = NEWLINE
            Loop
            FileClose(Z)
        End If

        ' A file with fewer than five lines is dropped completely.
        If UBound(PermTagList) < 5 Then
            ReDim PermTagList(0)

        Else

            ' Only lines from index 4 up to the second-to-last are changed; the first three lines
            ' and the last line stay as read.
            For I = 4 To UBound(PermTagList) - 1
                CURRENT_LINE = PermTagList(I)
                StripToTab()
                BYTE1 = BYTE0
                StripToTab()
                ' When the second tab field is "0", the line is cut to its first field and a tab,
                ' dropping all later fields.
                If BYTE0 = "0" Then
                    PermTagList(I) = BYTE1 & vbTab
                End If
            Next I

            SUBMESSAGE = "TeamTagNumbers.ReadPermanentList"
            If Err.Number <> 0 Then
                ADDtoLOG()
            End If
        End If


    End Sub

    '================================================================================================
    Private Sub CleanStackColumn2()
        If ERRORTRAP = True Then On Error Resume Next

        Dim I, J As Integer
        Dim LINE1, CHR1, REMOVED As String

        For I = 1 To UBound(STACKCOLUMN2)
            CURRENT_LINE = Trim(STACKCOLUMN2(I))

            'remove some confusing characters
            CURRENT_LINE = Replace(CURRENT_LINE, Chr(34), " ")
            ' Putting a space after every comma lets the space tidy-up below set comma spacing.
            CURRENT_LINE = Replace(CURRENT_LINE, ",", ", ")

            LINE1 = ""
            ' The loop bound is read once, and each pass takes the first character off
            ' CURRENT_LINE; any control character, tab included, becomes ", ".
            For J = 1 To Len(CURRENT_LINE)
                CHR1 = Microsoft.VisualBasic.Left(CURRENT_LINE, 1)
                CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                If Asc(CHR1) < 32 Then
                    CHR1 = ", "
                End If
                LINE1 = LINE1 & CHR1
            Next J
            CURRENT_LINE = LINE1

            ' NAMESEPARATORS is read as items in angle brackets, and each item found in the name
            ' is replaced by ", "; with "<&>", "Ann & Bob" becomes "Ann ,  Bob", which the steps
            ' below turn into "Ann, Bob".
            LINE1 = NAMESEPARATORS
            Do
                J = InStr(1, LINE1, "<")
                If J = 0 Then Exit Do
                LINE1 = Right(LINE1, Len(LINE1) - J)
                J = InStr(1, LINE1, ">")
                If J = 0 Then Exit Do
                REMOVED = Microsoft.VisualBasic.Left(LINE1, J - 1)
                LINE1 = Right(LINE1, Len(LINE1) - J)
                CURRENT_LINE = Replace(CURRENT_LINE, REMOVED, ", ")
            Loop

            ' Only one leading comma is removed, before the trim.
            If Microsoft.VisualBasic.Left(CURRENT_LINE, 1) = "," Then CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            CURRENT_LINE = Trim(CURRENT_LINE)

            ' Each pass deletes the first space of a double space until none remain.
            Do
                J = InStr(1, CURRENT_LINE, "  ")
                If J = 0 Then Exit Do
                CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, J - 1) & Right(CURRENT_LINE, Len(CURRENT_LINE) - J)
            Loop
            ' Deleting the space before each comma leaves the form "Ann, Bob".
            Do
                J = InStr(1, CURRENT_LINE, " ,")
                If J = 0 Then Exit Do
                CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, J - 1) & Right(CURRENT_LINE, Len(CURRENT_LINE) - J)
            Loop
            ' Only one trailing comma is removed.
            If Right(CURRENT_LINE, 1) = "," Then CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)

            STACKCOLUMN2(I) = CURRENT_LINE

        Next I

        SUBMESSAGE = "TeamTagNumbers.CleanStackColumn2"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub

    '================================================================================================
    Private Sub RedundantCats()
        If ERRORTRAP = True Then On Error Resume Next

        ' Nothing to do when no entries exist beyond slot 0.
        If UBound(NEWCATS) < 1 Then Exit Sub

        Dim HOLD1 As String
        Dim I, K, L As Integer
        Dim COMPOUNDCAT As String



        For K = 1 To UBound(NEWCATS)

            CURRENT_LINE = NEWCATS(K)

            ' The entry is split on commas into TempList; splitting stops at the first empty
            ' piece.
            ReDim TempList(0)
            Do
                If CURRENT_LINE = "" Then Exit Do
                StripToComma()
                If BYTE0 = "" Then Exit Do
                ReDim Preserve TempList(UBound(TempList) + 1)
                TempList(UBound(TempList)) = BYTE0
            Loop

            COMPOUNDCAT = ""

            ' An entry with a single category is left unchanged.
            If UBound(TempList) > 1 Then
                For I = 1 To UBound(TempList)
                    HOLD1 = TempList(I)
                    COMPOUNDCAT = HOLD1
                    ' COMPOUNDCAT becomes the first CategoryFile line whose first comma field
                    ' equals this category, or the category alone if no line matches.
                    For L = 1 To UBound(CategoryFile)
                        CURRENT_LINE = CategoryFile(L)
                        StripToComma()
                        If BYTE0 = HOLD1 Then
                            COMPOUNDCAT = CategoryFile(L)
                            Exit For
                        End If
                    Next L
                    COMPOUNDCAT = COMPOUNDCAT & ","

                    For L = 1 To UBound(TempList)
                        ' Categories that appear in the matched line after its start are blanked;
                        ' with line "VET,M40,M50" and entry "M40,VET", the "VET" pass finds "M40,"
                        ' at position 5 and blanks it, while "VET," at position 1 stays.
                        If COMPOUNDCAT <> HOLD1 & "," And InStr(1, COMPOUNDCAT, TempList(L) & ",", vbTextCompare) > 1 Then
                            TempList(L) = "" 'removes a shorter form if a longer version is also in array
                        End If
                    Next L
                Next I

                COMPOUNDCAT = ""
                For I = 1 To UBound(TempList)
                    ' The remaining categories are rejoined with commas; if all were blanked,
                    ' NEWCATS keeps its old value.
                    If TempList(I) = "" Then Else COMPOUNDCAT = COMPOUNDCAT & TempList(I) & ","
                Next I
                If COMPOUNDCAT <> "" Then
                    COMPOUNDCAT = Microsoft.VisualBasic.Left(COMPOUNDCAT, Len(COMPOUNDCAT) - 1)
                    NEWCATS(K) = COMPOUNDCAT
                End If

            End If

        Next K

        SUBMESSAGE = "TeamTagNumbers.RedundantCats"
        If Err.Number <> 0 Then
            ADDtoLOG()
        End If

    End Sub

End Class
