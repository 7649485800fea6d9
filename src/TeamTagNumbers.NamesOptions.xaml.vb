' Reads the NamesOptions.txt settings in PARENTPATH to decide whether a team names file is used
' and which columns hold numbers, names, categories, courses, teams and handicaps. It then caches
' that file's lines in FileList1 and hands off to LoadColumns. It also writes TAGGFILE out as the
' permanent TagTeams.txt, optionally adding or keeping A/B suffixes on paired team numbers, then
' shows a flashing saved message. Both routines work through shared fields such as CURRENT_LINE,
' BYTE0 and BYTE1, which the Strip helpers read and update. When ERRORTRAP is set, errors are
' skipped with On Error Resume Next and logged once at the end through ADDtoLOG.
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading


Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    Public Sub LoadNamesOptions()          'Subroutine name

        If ERRORTRAP Then On Error Resume Next
        NamesIncluded = True 'flag that names will be loaded
        NamesOptionsIgnored = False
        DataLoaded = False
        KILLNOFILEMESSAGE = True
        FILEOPENED = False 'flag that the permanent name file has been opened
        READFILENUMBER = FreeFile()
        ' FILEOPENED is only set when the file exists, so a missing options file never reaches
        ' FileOpen.
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\NamesOptions.txt") Then FILEOPENED = True
        If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\NamesOptions.txt", OpenMode.Input)
        KILLNOFILEMESSAGE = False
        ' FileList1 is cleared only before the first successful load, so later calls keep the
        ' cached names file lines.
        If NamesOptionsCalled = False Then ReDim FileList1(0)
        ReDim NEWNUMS(0)
        ' These are the defaults kept when the options file is missing or has fewer than seven
        ' lines: number column 1 and name column 2.
        Line1 = " 0"
        Line2 = " 1"
        Line3 = " 2"
        Line4 = ""
        Line5 = ""
        Line6 = ""
        Line7 = ""
        NumberColumn = 1
        NameColumn = 2
        FirstColumn = 0
        LastColumn = 0
        TeamColumn = ""
        HandiColumn = ""
        'Team numbers, first names and surnames
        If FILEOPENED = False Then
            NamesOptionsIgnored = True
            NamesIncluded = False
            GoTo PastNamesInput
        End If

        If EOF(READFILENUMBER) = False Then Line1 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line2 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line3 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line4 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line5 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line6 = LineInput(READFILENUMBER)
        If EOF(READFILENUMBER) = False Then Line7 = LineInput(READFILENUMBER)
        If LATESTNAMESDATE = "" Then LATESTNAMESDATE = Line7
        FileClose(READFILENUMBER)
        BYTEF = Line5 'Names file with whole path name
        ' The stored path is moved onto the current PARENTPATH, e.g. "D:\Old\TeamData\n.txt" with
        ' PARENTPATH "C:\Run" becomes "C:\Run\TeamData\n.txt".
        N = InStr(1, BYTEF, "\TeamData\", CompareMethod.Text) 'True if has whole path name
        If N > 0 Then
            BYTEF = Right(BYTEF, Len(BYTEF) - N + 1)
            Line5 = PARENTPATH & BYTEF
        End If
        NumberColumn = Val(Line2)
        NameColumn = Val(Line3)
        FirstColumn = 0
        LastColumn = 0
        FirstColumnActive = False
        LastColumnActive = False
        If Line4 <> "" Then
            FirstColumnActive = True
            FirstColumn = NameColumn
            LastColumn = Val(Line4)
            LastColumnActive = True
        End If
        ReDim NEWNUMS(0)
        'Check the full path of the names file.
        Dim NAMESPATH As String = PARENTPATH & "\TeamData\" 'where to store team files
        ' The text after PARENTPATH\TeamData\ is kept, e.g. "C:\Run\TeamData\n.txt" leaves
        ' "n.txt"; any other path makes the names be ignored.
        Dim ABC As Integer = InStr(1, Line5, NAMESPATH, CompareMethod.Text) 'Remove all but filename
        If ABC Then 'Data file has full name
            NAMESPATH = Right(Line5, Len(Line5) - Len(NAMESPATH) - ABC + 1) 'filename only
        Else 'full path name is not in Namesoptions.txt
            NamesOptionsIgnored = True
            NamesIncluded = False
            GoTo PastNamesInput
        End If
        ' Dir returns the file name only if the file exists, so a mismatch or an empty name means
        ' the file is absent.
        TEMPSTRING = Dir(Line5, vbNormal)

        If TEMPSTRING <> NAMESPATH Or NAMESPATH = "" Then 'Names file is not in correct place.
            NamesOptionsIgnored = True
            NamesIncluded = False
        Else
            'Open and read the NamesFile -- and closes it
            If NamesOptionsCalled = False Then
                Dim NamesFile1 As Integer = FreeFile()
                FileOpen(NamesFile1, Line5, OpenMode.Input)
                ReDim FileList1(0)
                ' Index 0 stays empty, so data lines start at 1, and a count below 1 further down
                ' means the file had no lines.
                Do Until EOF(NamesFile1)
                    CURRENT_LINE = LineInput(NamesFile1)
                    CURRENT_LINE = StripTrailingTabs(CURRENT_LINE)
                    ReDim Preserve FileList1(UBound(FileList1) + 1)
                    FileList1(UBound(FileList1)) = CURRENT_LINE  'all the lines from the Namesfile
                Loop
                NamesOptionsCalled = True 'subroutine has been called so no more access to NamesFile
                FileClose(NamesFile1)
            End If
            NamesIncluded = True
            NAMESFILE = Line5
            CatColumn = ""
            CourseColumn = ""
            ' Each comma field begins with a fixed-length label that is cut off: 10 characters for
            ' category, 13 for course, 17 for team and 15 for handicap; a third field ending in
            ' FALSE turns names off.
            If Line6 <> "" Then
                CURRENT_LINE = Line6
                StripToComma()
                If Len(BYTE0) > 10 Then CatColumn = Right(BYTE0, Len(BYTE0) - 10)
                StripToComma()
                If Len(BYTE0) > 13 Then CourseColumn = Right(BYTE0, Len(BYTE0) - 13)
                StripToComma()
                If Right(BYTE0, 5) = "FALSE" Then NamesIncluded = False 'team names not being included in spreadsheets.
                StripToComma()
                If Len(BYTE0) > 17 Then TeamColumn = Right(BYTE0, Len(BYTE0) - 17)
                StripToComma()
                If Len(BYTE0) > 15 Then HandiColumn = Right(BYTE0, Len(BYTE0) - 15)
            End If
            ABC = UBound(FileList1)
            'Returns if data file not found or contains no lines of data
            If ABC < 1 Then
                GoTo PastNamesInput
            End If
            DataLoaded = True
            LoadColumns()
        End If
' Every early exit lands here, so any error skipped above is still logged.
PastNamesInput:

        SUBMESSAGE = "TeamTagNumbers.LoadNamesOptions"
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Swaps the Command5 button for the Label3 message.
    ''' </summary>
    Private Sub ShowFlash()
        Command5.Visibility = Visibility.Hidden
        Label3.Visibility = Visibility.Visible
        Timer1.IsEnabled = True  'The flashing has begun
    End Sub
    Private Sub WritePermanentFile()  'Rewrites the permanent tags folder with permanent home numbers.
        If ERRORTRAP Then On Error Resume Next
        Dim AddLetters As Boolean = False
        Dim KeepLetters As Boolean = False
        ' The value left in BYTE0 after two Strip1Tab calls on rows 4 and 5, the first data rows,
        ' is compared: "12" and "12" are duplicates with no letters, while "12A" and "12B" have
        ' equal Val but different text, so suffixes already exist.
        CURRENT_LINE = TAGGFILE(4)
        Strip1Tab()
        Strip1Tab()
        BYTE2 = BYTE0
        CURRENT_LINE = TAGGFILE(5)
        Strip1Tab()
        Strip1Tab()
        If Val(BYTE0) = Val(BYTE2) And BYTE0 = BYTE2 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have tags with the same team numbers but no ""a"" or ""b""." & vbCrLf & "Do you want to add them? (Recommended.)", vbYesNo, "PERMANENT TAG FILE letters.")

            If Reply = vbYes Then AddLetters = True
        ElseIf Val(BYTE0) = Val(BYTE2) And BYTE0 <> BYTE2 Then
            AddLetters = True
            MESSAGEACTIVE = True
            Reply = MsgBox("You have tags with the same team numbers and a and b suffixes." & vbLf & "Do you want to keep them? ", vbYesNo, "PERMANENT TAG FILE letters.")
            If Reply = vbYes Then KeepLetters = True
            If Reply = vbNo Then AddLetters = False
        End If

        ' A row whose second field is "0" is cut down to its first field and a tab.
        For I As Integer = 4 To UBound(TAGGFILE)
            CURRENT_LINE = TAGGFILE(I)
            StripToTab()
            BYTE1 = BYTE0
            StripToTab()
            If BYTE0 = "0" Then
                TAGGFILE(I) = BYTE1 & vbTab
            End If
        Next
        Dim TeamTagsExist As Integer = FreeFile()
        TABPOS = 2
        Dim N1 As String, N2 As Integer, N3 As Integer
        FileOpen(TeamTagsExist, PARENTPATH & "\TagTeams.txt", OpenMode.Output)
        For I As Integer = 1 To UBound(TAGGFILE)
            N1 = TAGGFILE(I)
            ' Header rows 1 to 3 and END: rows are written unchanged.
            If I > 3 And InStr(1, N1, "END:", CompareMethod.Text) = 0 Then
                CURRENT_LINE = N1
                TABCOUNT()
                BYTE2 = Right(BYTE1, 1)
                ' Even rows get A and odd rows B, so row 4 becomes A and row 5 becomes B.
                N2 = I Mod 2
                If AddLetters = True Then
                    ' Suffixes are only rewritten for BYTE1 longer than six characters, and any
                    ' existing A or B is removed first so it is not doubled.
                    If KeepLetters = False And Len(BYTE1) > 6 Then
                        If BYTE2 = "A" Or BYTE2 = "B" Then
                            BYTE1 = Strings.Left(BYTE1, Len(BYTE1) - 1) 'Removes the A or B from team number
                        End If
                        If N2 = 0 Then N1 = BYTE1 & "A" & vbTab & CURRENT_LINE Else N1 = BYTE1 & "B" & vbTab & CURRENT_LINE
                    End If
                Else
                    ' Without suffixes, the second field goes through Val, so "007" is written as
                    ' 7.
                    CURRENT_LINE = N1
                    StripToTab()
                    BYTE1 = BYTE0
                    StripToTab()
                    If N2 = 0 Then
                        N1 = BYTE1 & vbTab & Val(BYTE0) & vbTab & CURRENT_LINE
                    Else
                        N1 = BYTE1 & vbTab & Val(BYTE0) & vbTab & CURRENT_LINE
                    End If
                End If
                ' Only the first two tab fields are written, e.g. "12A<tab>5<tab>Smith" becomes
                ' "12A<tab>5"; a line with no tab gets one appended.
                N2 = InStr(1, N1, vbTab, CompareMethod.Binary)
                N3 = InStr(N2 + 1, N1, vbTab, CompareMethod.Binary)
                If N3 Then N1 = Strings.Left(N1, N3 - 1)

                If N2 = 0 Then
                    N1 = N1 & vbTab
                End If
            End If
            Print(TeamTagsExist, N1 & vbCrLf)
        Next
        FileClose(TeamTagsExist)
        Label3.Content = " Permanent     TagTeams        SAVED."
        ShowFlash()
        SUBMESSAGE = "TeamTagNumbers.WritePermanentFile"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
