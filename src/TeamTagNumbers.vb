' Code-behind for a WPF window that edits an in-memory tag table, TAGGFILE, and reacts to lines
' sent by a serial tag reader. TAGGFILE holds tab-separated lines: each starts with a space and a
' four-character tag code, data lines begin at index 4, and an END marker closes the list.
' UpdateLine writes the text boxes back into the current line. FindAndDisplay finds a tag code
' and, during live registration, may append a new line for it. SaveTeamTagFile commits the edit,
' takes a snapshot and writes the files. AddTeam2RamFile insertion-sorts lines into parallel
' arrays, and RXInterrupt passes complete reader lines to ProcessBuffer. All of these parse
' through shared globals (CURRENT_LINE, BYTE0 to BYTE4) that StripToTab and StripFirstNumber
' overwrite, so each parse must be read before the next one starts.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Media

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

    ''' <summary>
    ''' Cleared by SaveTeamTagFile once the table has been written.
    ''' </summary>
    Public TeamTagNumsChanged As Boolean
    Dim Reply As Integer

    Dim TextIDcode As String

    Public TagChangeError As Boolean
    Public NamesCreated As Boolean

    ''' <summary>
    ''' Tag code that FindAndDisplay searches for in characters 2 to 5 of each line; it is cleared
    ''' when the code is not in the table.
    ''' </summary>
    Dim OldText5 As String
    Dim OldText1 As String
    Dim OldText2 As String
    Dim OldText3 As String

    ''' <summary>
    ''' TagSortFile, TagIndex1 and TagIndex2 are parallel arrays indexed from 1. Their highest slot
    ''' is a spare that AddTeam2RamFile fills or shifts into, so an UBound of 1 means the list is
    ''' empty.
    ''' </summary>
    Dim TagSortFile() As String
    Dim SortString As String
    Dim TagEndLine As Integer
    Dim IndexInFile As Integer

    Dim TagIndex1() As Long
    Dim TagIndex2() As Long
    Dim TagInPlace As Boolean

    Dim Line1 As String
    Dim Line2 As String
    Dim Line3 As String
    Dim Line4 As String
    Dim Line5 As String
    Dim Line6 As String

    ''' <summary>
    ''' Latch that limits the team-number format warning in UpdateLine to once.
    ''' </summary>
    Dim TeamNotNumbers As Boolean
    Dim LiveRegistration As Boolean


    Dim TagFromReader As Boolean
    Dim LoadTagLine As Boolean

    Dim StaticFindAndDisplay As Boolean

    Dim LastTagRead As String


    Dim AllowEdit As Boolean

    Dim IndexInList As Integer

    Dim PermTags() As String

    Private Sub UpdateLine()
        If ERRORTRAP Then On Error Resume Next

        ' "****" in Text1 means the boxes hold placeholder text, so the saved values are put back
        ' before the line is rebuilt.
        If Text1.Text = "****" Then
            Text1.Text = OldText1
            Text2.Text = OldText2
            Text3.Text = OldText3
        End If

        If TAGGFILE Is Nothing Then Exit Sub
        If IndexInFile > UBound(TAGGFILE) Then Exit Sub

        CURRENT_LINE = TAGGFILE(IndexInFile)

        ' A table with only the END marker at index 4 first receives the current tag in slot 4,
        ' then END is moved one slot up. Example: UBound 4 becomes 5, slot 4 holds " " &
        ' TAGIDALPHA, slot 5 holds "END:", and the scroll range and end index each grow by one.
        If CURRENT_LINE = "END:" Then
            If UBound(TAGGFILE) = 4 And MnuMANUAL.IsChecked = False Then
                TAGGFILE(4) = " " & TAGIDALPHA
                ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1)
                TAGGFILE(UBound(TAGGFILE)) = "END:"
                TagEndLine += 1
                VScroll1.Maximum += 1
                Exit Sub
            End If

            If UBound(TAGGFILE) = 5 And (MnuMANUAL.IsChecked Or MnuTagsDirect.IsChecked) Then
                TAGGFILE(4) = " " & TAGIDALPHA
                Exit Sub
            End If
        End If

        TABPOS = 4
        TABCOUNT()

        StripToTab()
        BYTE2 = BYTE0
        StripToTab()
        BYTE3 = BYTE0
        StripToTab()
        BYTE4 = BYTE0
        Dim TaGNumber As String
        If AllowEdit = True Then
            Dim BeginLine As Integer
            BeginLine = IndexInFile

            TaGNumber = Text1.Text


            ' Walks upward while the line above has the same team number (the second field). If
            ' the very first step already differs, or runs below index 4, this line starts its
            ' team's run, and only that line takes Text4 as its BYTE2 field.
            Do
                BeginLine -= 1
                If BeginLine < 4 Then Exit Do
                CURRENT_LINE = TAGGFILE(BeginLine)
                StripToTab()
                StripToTab()
            Loop While BYTE0 = TaGNumber
            If BeginLine + 1 = IndexInFile Then
                BYTE2 = CommaSpace(Text4.Text)
            End If
        End If

        ' InStr returns a position, which VB treats as True when non-zero, so any space in the
        ' team number triggers the warning.
        If Len(Text1.Text) > 7 Or InStr(1, Text1.Text, " ", vbTextCompare) Then
            If TeamNotNumbers = False Then
                TeamNotNumbers = True
                MESSAGEACTIVE = True
                MsgBox("Team numbers should Not " &
        "contain spaces, And must be less than 8 characters Long." & vbCrLf &
        "Numbers only are recommended. Software performance may be affected.")
            End If
        End If

        TAGGFILE(IndexInFile) = " " & TextIDcode & vbTab & UCase(Text1.Text) & vbTab & UCase(Text2.Text) & vbTab & Text3.Text & vbTab & BYTE2 & vbTab & BYTE3 _
            & vbTab & BYTE4
        BYTE0 = TAGGFILE(IndexInFile)
        ' Trims trailing spaces and tabs. For example, when BYTE3 and BYTE4 are empty, the line
        ' ends right after BYTE2 with no empty tab fields.
        Do While Right(BYTE0, 1) = " " Or Right(BYTE0, 1) = vbTab
            BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 1)
        Loop
        TAGGFILE(IndexInFile) = BYTE0

        ShowSave()
        SUBMESSAGE = "TeamTagNumbers.UpdateLine"
        If Err.Number Then ADDtoLOG()
    End Sub

    Public Sub SaveTeamTagFile()
        If ERRORTRAP Then On Error Resume Next

        ' The pending edit is written into TAGGFILE before the scrollbar position is reloaded, so
        ' it is not lost by the reload.
        UpdateLine()
        IndexInFile = VScroll1.Value
        ShowTagFile()


        Check4Changes()

        ' The snapshot copies indexes 1 and up only; index 0 of the fresh array is left unset.
        ' WriteTagFile runs even when Check4Changes reported an error.
        If TagChangeError = False Then
            ReDim ORIGTAGFILE(UBound(TAGGFILE))
            For TagLine As Integer = 1 To UBound(TAGGFILE)
                ORIGTAGFILE(TagLine) = TAGGFILE(TagLine)
            Next TagLine
        End If
        WriteTagFile()



        TeamTagNumsChanged = False
        If NamesCreated Then
            WRITEFILENUMBER = FreeFile()
            ' Print adds no line ending itself, so each of the seven values is followed by an
            ' explicit vbCrLf.
            FileOpen(WRITEFILENUMBER, PARENTPATH & "\NamesOptions.txt",
                     OpenMode.Output)
            Print(WRITEFILENUMBER, Line1 & vbCrLf)
            Print(WRITEFILENUMBER, Line2 & vbCrLf)
            Print(WRITEFILENUMBER, Line3 & vbCrLf)
            Print(WRITEFILENUMBER, Line4 & vbCrLf)
            Print(WRITEFILENUMBER, Line5 & vbCrLf)
            Print(WRITEFILENUMBER, Line6 & vbCrLf)
            Print(WRITEFILENUMBER, LATESTNAMESDATE & vbCrLf)
            FileClose(WRITEFILENUMBER)
        End If
        ShowSave()
        SUBMESSAGE = "TeamTagNumbers.SaveTeamTagFile"
        If Err.Number Then ADDtoLOG()
    End Sub

    Dim TagFoundInFile As Boolean
    Private Sub FindAndDisplay()
        Dim vLine As String
        Dim TagString As String
        Static CheckEndLine As Boolean = False
        Dim StartLine As Integer

        If ERRORTRAP Then On Error Resume Next
        ' The table needs at least seven slots (UBound 6) before it is searched.
        If UBound(TAGGFILE) < 6 Then Exit Sub

        TagFoundInFile = False
        For StartLine = 4 To UBound(TAGGFILE) - 1
            vLine = TAGGFILE(StartLine)
            TagString = Right(Strings.Left(vLine, 5), 4)
            If TagString = OldText5 Then
                IndexInFile = StartLine
                ShowTagFile()
                ShowSave()
                TagFoundInFile = True
                Exit For
            End If
        Next StartLine
        If CheckEndLine And Not StaticFindAndDisplay Then
            CheckEndLine = False
        Else
            CheckEndLine = True


            ' A code typed by hand that is not in the table is never appended as a new line.
            If Not TagFromReader And Not TagFoundInFile Then LoadTagLine = False


            If LiveRegistration And LoadTagLine Then
                If TagFoundInFile Then
                    FitNamesToTeam()
                Else
                    ' Appends the unknown tag: the slot before the last gets " " & tag, the last
                    ' slot gets END, and one empty slot is added. Example: with UBound 10, slot 9
                    ' holds the tag, slot 10 holds END and slot 11 is new. The second search then
                    ' finds slot 9 and displays it.
                    LastTagRead = OldText5
                    TAGGFILE(UBound(TAGGFILE) - 1) = " " & OldText5
                    TAGGFILE(UBound(TAGGFILE) - 0) = "END"
                    ReDim Preserve TAGGFILE(UBound(TAGGFILE) + 1)
                    VScroll1.Maximum += 1
                    TagEndLine += 1
                    Command4.Background = New SolidColorBrush(
                    Colors.Magenta)
                    Command4.Visibility = System.Windows.Visibility.Visible
                    Command4.Content = "DE_ALLOCATE " & LastTagRead & " LINE."
                    For StartLine = 4 To UBound(TAGGFILE) - 1
                        vLine = TAGGFILE(StartLine)
                        TagString = Right(Strings.Left(vLine, 5), 4)
                        If TagString = OldText5 Then
                            IndexInFile = StartLine
                            ShowTagFile()
                            Exit For
                        End If
                    Next StartLine

                    FitNamesToTeam()
                    Exit Sub
                End If

            End If

            If TagFoundInFile = False Then
                If MnuMANUAL.IsChecked = False Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Re-enter an existing Tag ID CODE",
                                   MsgBoxStyle.OkOnly, Title:="TAG Not IN CATALOUE.")

                    OldText5 = ""
                    Text5.Text = ""
                    CheckEndLine = True
                End If
            End If

            ShowSave()
            SUBMESSAGE = "TeamTagNumbers.FindAndDisplay"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub

    Private Sub AddTeam2RamFile()
        If ERRORTRAP Then On Error Resume Next

        Dim TeamRank As String
        Dim CurrentChar As String

        Dim InsertPlace As Integer
        Dim LAST As Integer
        Dim First As Integer
        Dim TempTeamTag As String

        ' StripFirstNumber leaves the first field, the tag code, in BYTE0. It is saved as TeamRank
        ' because later parsing overwrites BYTE0.
        CURRENT_LINE = SortString
        StripFirstNumber()
        BYTE2 = BYTE0
        'INDIVIDUAL TAGS
        TeamRank = BYTE0
        If TAGSORTOPTION = 1 Then
            FIRSTRANK = Alpha2Dec(BYTE0)
            SECONDRANK = 0 : GoTo 10
        End If

        ' BYTE2 is the team field, and the BYTE0 left after three StripToTab calls is a later
        ' field. Ranks within team 12: "12" with that later field filled gives 12/0, "12" with it
        ' empty gives 12/1, "12A" gives 12/2 and "12B" gives 12/3.
        If TAGSORTOPTION = 2 Then
            StripFirstNumber()
            BYTE2 = BYTE0
            StripToTab()
            StripToTab()
            StripToTab()
            If Right(BYTE2, 1) = "A" Then
                FIRSTRANK = Val(Strings.Left(BYTE2, Len(BYTE2) - 1))
                SECONDRANK = 2
                GoTo 10
            End If
            If Right(BYTE2, 1) = "B" Then
                FIRSTRANK = Val(Strings.Left(BYTE2, Len(BYTE2) - 1))
                SECONDRANK = 3
                GoTo 10
            End If
            If BYTE2 <> "" Then
                FIRSTRANK = Val(BYTE2)
                SECONDRANK = 1
                If BYTE0 <> "" Then SECONDRANK = 0
                GoTo 10
            End If


            ' With no team, the tag's alphanumeric value plus 1000000 is used, which sorts it
            ' after the numbered teams as long as their numbers stay below that offset.
            FIRSTRANK = Alpha2Dec(TeamRank) + 1000000
            SECONDRANK = 1
            GoTo 10
        End If 'TAGSORTOPTION = 2
        'INDIVIDUAL IDCODES


        If TAGSORTOPTION = 3 Then
            TempTeamTag = BYTE0
            FIRSTRANK = IndexInList
            SECONDRANK = 0
            If UBound(PermTags) < 4 Then GoTo 10

            For First = 4 To UBound(PermTags) - 1
                CURRENT_LINE = PermTags(First)
                If Strings.Left(CURRENT_LINE, 5) = " " & TempTeamTag Then
                    StripFirstNumber()
                    BYTE0 = ""
                    BYTE1 = ""
                    Do
                        If CURRENT_LINE = "" Then Exit Do
                        CurrentChar = Strings.Left(CURRENT_LINE, 1)
                        CURRENT_LINE = Right(CURRENT_LINE,
                        Len(CURRENT_LINE) - 1)
                        If CurrentChar = "" Or
                        CurrentChar = vbTab Then Exit Do
                        If IsCharNumber(CurrentChar) Then
                            BYTE0 = BYTE0 & CurrentChar
                        Else
                            BYTE1 = BYTE1 & CurrentChar
                        End If
                    Loop

                    If BYTE0 = "" Then

                        FIRSTRANK = Alpha2Dec(TeamRank) + 1000000
                        SECONDRANK = 1

                    Else
                        FIRSTRANK = Val(BYTE0)
                        If UCase(BYTE1) = "A" Then SECONDRANK = 1 : Exit For
                        If UCase(BYTE1) = "B" Then SECONDRANK = 2 : Exit For
                        SECONDRANK = 3
                    End If

                    Exit For
                End If
            Next First

        Else

            ' Any other sort option adds nothing to the list.
            Exit Sub
        End If

10:
        ' First entry: it goes into slot 1, and a new spare slot 2 is added.
        If UBound(TagSortFile) = 1 Then
            TagSortFile(1) = SortString
            TagIndex1(1) = FIRSTRANK
            TagIndex2(1) = SECONDRANK
            ReDim Preserve TagSortFile(2)
            ReDim Preserve TagIndex1(2)
            ReDim Preserve TagIndex2(2)
        Else
            InsertPlace = 1
            ' The search stops at the first entry that ranks higher, so a line equal to existing
            ' entries goes after them. It can go as far as the spare slot.
            Do
                If FIRSTRANK < TagIndex1(InsertPlace) Then Exit Do
                If FIRSTRANK = TagIndex1(InsertPlace) _
                    Then If SECONDRANK < TagIndex2(InsertPlace) Then Exit Do
                InsertPlace += 1
            Loop While InsertPlace < UBound(TagSortFile)

            ReDim Preserve TagSortFile(UBound(TagSortFile) + 1)
            ReDim Preserve TagIndex1(UBound(TagIndex1) + 1)
            ReDim Preserve TagIndex2(UBound(TagIndex2) + 1)
            ' LAST is the old spare index. The copy runs from LAST down to InsertPlace, moving
            ' each entry up one. Example: entries 1 to 3 with spare 4 and InsertPlace 2 give
            ' copies 4←3, 3←2 and 2←1 (the last is then overwritten). Entries fill 1 to 4, and 5
            ' becomes the spare.
            LAST = UBound(TagSortFile) - 1
            If InsertPlace < LAST Then
                For First = InsertPlace To LAST
                    TagSortFile(LAST + InsertPlace - First) =
                    TagSortFile(LAST + InsertPlace - First - 1)
                    TagIndex1(LAST + InsertPlace - First) =
                    TagIndex1(LAST + InsertPlace - First - 1)
                    TagIndex2(LAST + InsertPlace - First) =
                    TagIndex2(LAST + InsertPlace - First - 1)
                Next First
            End If

            TagSortFile(InsertPlace) = SortString
            TagIndex1(InsertPlace) = FIRSTRANK
            TagIndex2(InsertPlace) = SECONDRANK
            SUBMESSAGE = "TeamTagNumbers.AddTeam2RamFile"
            If Err.Number Then ADDtoLOG()
        End If
    End Sub


    Public Sub RXInterrupt()
        ' A line without its CRLF ending stays in BUFFER until more data arrives. In the meantime,
        ' a "^" on a connected port only hides the label.
        If Right(BUFFER, 2) <> vbCrLf Then
            If COMCONNECTED AndAlso InStr(1, BUFFER, "^", vbTextCompare) Then
                RogaineThing.HideLabel1()
                Exit Sub
            End If
        Else
            CURRENT_LINE = Strings.Left(BUFFER, Len(BUFFER) - 2)
            BUFFER = ""


            ProcessBuffer()
        End If
    End Sub

    Private Sub ProcessBuffer()
        'DO processing of current_line
        DONEXTINLOOP = False

        CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE)
        If CURRENT_LINE = "" Then Exit Sub

        ' "LOST" is looked for only in the last 8 characters and is checked before "FOUND".
        ' STATECOUNTER 190 becomes 180, and any other value becomes 200.
        If InStr(Right(CURRENT_LINE, 8), "LOST", vbTextCompare) Then
            TagInPlace = False
            If STATECOUNTER <> 190 Then
                STATECOUNTER = 200
            Else
                STATECOUNTER = 180
            End If
            DONEXTINLOOP = False
            TagConnected()
            Exit Sub
        End If


        If InStr(1, CURRENT_LINE, "FOUND", vbTextCompare) Then
            TagInPlace = True
            STATECOUNTER = 10
            TagConnected()
            Exit Sub
        End If

        ' On the "Connected" reply, the interface announcement is spoken only on the first
        ' detection, then "*T" is sent after a short delay.
        If InStr(1, CURRENT_LINE, "Connected", vbTextCompare) Then
            RogaineThing.Label1.Visibility = System.Windows.Visibility.Hidden
            If Not INTERFACEFOUND Then SPEAK("Foundinterface")
            INTERFACEFOUND = True

            Delay(20)
            DONEXTINLOOP = False
            OUTPUT_LINE = "*T"
            SendLine()
            Exit Sub
        End If
        ' With a tag in place, TagConnected is called again for as long as it sets DONEXTINLOOP.
        If TagInPlace Then
            DONEXTINLOOP = False
            TagConnected()
            Do While DONEXTINLOOP
                TagConnected()
            Loop
        End If
    End Sub


End Class
