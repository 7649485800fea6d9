' Drives a WPF window where the user builds a search list of team and tag lines and turns it into
' the arrays used to program a scanner. On load, FindFromMissing fills HUNTRAMFILE from
' TAGLISTLINES and fills List1 and List2 from the score strings in READ_TAGS. MnuLast_Click then
' silently replaces both lists with the saved Scanner_Options.txt when that file exists.
' Double-clicks move lines between the three lists with a one-step undo. Command2_Click converts
' the lists into SCANNERSEARCH, SCANNERTAGS and SCANNERFRAME, saves them and closes. Most steps
' share globals: StripToTab reading CURRENT_LINE into BYTE0, and a sort buffer driven by
' SortFileSetup, SORTINGORDER, AddLineToSortfile and SORTSortRamFile, then read from SORTRAMFILE.
Option Explicit On

Public Class Field

    Dim Reply As Integer
    Dim KeyCode As Integer
    Dim ClickedIndex As Integer
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    Dim X As Single
    Dim Y As Single

    ''' <summary>
    ''' Sorted tag and team lines captured by Command2_Click, indexed from 1, so the
    ''' search-list-only branch can reload them into the sort buffer after it has been reused.
    ''' </summary>
    Dim SortLines() As String
    ''' <summary>
    ''' Backslash-terminated records that LoadSortRam consumes from the front; FindFromMissing loads
    ''' it with one score string at a time.
    ''' </summary>
    Dim ScoreLine As String
    ''' <summary>
    ''' One-level undo kept in UndoLine, UndoList and ListPosition: the moved line, the list it came
    ''' from ("1", "2" or "3") and its old index. Each double-click overwrites all three, so only
    ''' the latest move can be undone.
    ''' </summary>
    Dim UndoLine As String
    Dim UndoList As String
    ''' <summary>
    ''' Names the array SearchList3 last searched, "TAGLISTLINES" or "HUNTRAMFILE"; the List3 click
    ''' handlers use it to decide which tab field holds the tag.
    ''' </summary>
    Dim List3File As String
    ''' <summary>
    ''' Built by MnuLoadFromScanner_Click from index 1, one search-list line per team or per
    ''' unmatched tag.
    ''' </summary>
    Dim TeamPairs() As String
    Dim ListPosition As Integer


    ''' <summary>
    ''' Page chosen by the Help menu handlers; HelpList shows text for 1 to 3 and a placeholder for
    ''' any other value.
    ''' </summary>
    Dim HelpPage As Integer

    ''' <summary>
    ''' True only while Form_Load calls MnuLast_Click, suppressing its "no previous scanner" box and
    ''' its file-date box.
    ''' </summary>
    Dim HideMessage As Boolean
    ''' <summary>
    ''' Lets Form_Activate show its splash on the first activation only.
    ''' </summary>
    Dim FirstCall As Boolean
    'VB6 code to set window size dynamically
    Private MyRatio As Double
    ''' <summary>
    ''' Sizing state set once in Form_Load: MyRatio is height below the title per unit of width,
    ''' TitleHeight is added back on every resize, and FirstWidth scales ExtraHeight, which is 0
    ''' here so that term adds nothing.
    ''' </summary>
    Private TitleHeight As Double
    Private ExtraHeight As Double
    Private FirstHeight As Double
    Private FirstWidth As Double
    ''' <summary>
    ''' Stays False until Form_Load has set the ratios, so SizeChanged events raised while the
    ''' window is first laid out leave the height alone.
    ''' </summary>
    Private FormJustLoaded As Boolean
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded = True Then
            ' Height follows width at a fixed ratio. Example: loaded at width 600 and height 400,
            ' Form_Load makes the height 402 and MyRatio 376/600; widening to 900 gives 376/600 *
            ' 900 + 26 = 590.
            Dim TotalHeightAtWidth As Double = MyRatio * Me.Width + TitleHeight
            ' Setting Height raises SizeChanged again, but the width is unchanged, so the second
            ' pass computes the same height and the events settle.
            Me.Height = TotalHeightAtWidth + ExtraHeight * (Me.Width / FirstWidth)
        End If
    End Sub
    Private Sub Form_Load() Handles Me.Loaded


        ' TitleHeight is subtracted when the ratio is taken and added back in Me_Sizechanged, so
        ' the title strip keeps a fixed height while the rest scales with width.
        TitleHeight = 26
        Dim BottomSpace As Double = 2
        FirstHeight = 340 + BottomSpace
        FirstWidth = Me.Width
        ' The two extra units are added before the ratio is taken, so afterwards they scale with
        ' the width like the rest of the window.
        Me.Height = Me.Height + BottomSpace
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ExtraHeight = 0.0#
        FormJustLoaded = True

        ' With ERRORTRAP set, errors in the steps below are skipped and reported once at the end
        ' through ADDtoLOG.
        If ERRORTRAP Then On Error Resume Next
        FIELDOPEN = True
        ' Resets HUNTRAMFILE to only its unused slot 0 before FindFromMissing rebuilds it; the
        ' arrays in this class are read from index 1.
        ReDim HUNTRAMFILE(0)
        ' FindFromMissing fills the lists from the score data first; MnuLast_Click then replaces
        ' both lists when Scanner_Options.txt exists and leaves them as they are when it doesn't.
        FindFromMissing()
        ' HideMessage keeps MnuLast_Click silent and stops it setting MESSAGEACTIVE, so the first
        ' activation still reaches the splash in Form_Activate.
        HideMessage = True

        MnuLast_Click()
        HideMessage = False

        HelpPage = 1

        ' Slot 0 is unused, so an upper bound of 0 means the scanner returned no search list and
        ' there is nothing to load.
        If UBound(SearchListInScanner) = 0 Then MnuLoadFromScanner.IsEnabled = False

        FirstCall = True


        SUBMESSAGE = "Field.Form_Load"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Runs after the window closes by any route, including the Close calls in Command2_Click and
    ''' Command3_Click: it closes the help window if one is showing, clears FIELDOPEN and hands
    ''' control back to READ_TAGS.
    ''' </summary>
    Private Sub Close_Form() Handles MyBase.Closed
        CloseForm()
        If TEXTVISIBLE Then TEXT_WINDOW.Close()
        FIELDOPEN = False
        READ_TAGS.ReturnFromField()
    End Sub

    Sub CloseForm()

    End Sub

    Sub StartReader()

    End Sub


    ''' <summary>
    ''' Refills List3 with every line, from index 1, that contains the search box text
    ''' case-insensitively, and records in List3File which array the lines came from.
    ''' </summary>
    Private Sub SearchList3()  ' Find in Hunters.Txt records with the textbox contents
        'Find all lines in Missing Tag file that match the search box. 
        SUBMESSAGE = System.Reflection.MethodBase.GetCurrentMethod.Name

        If ERRORTRAP Then On Error Resume Next
        List3.Items.Clear()

        Dim I As Integer

        Dim Name As String
        ' Text that round-trips through Val unchanged is treated as a number and searched in
        ' HUNTRAMFILE. Example: "12" gives Val 12 and back "12", so HUNTRAMFILE; "0012" gives
        ' "12", which differs, so TAGLISTLINES; an empty box gives "0" and so also searches
        ' TAGLISTLINES.
        If CStr(Val(Text1.Text)) <> Text1.Text Then ' search name
            List3File = "TAGLISTLINES"
            For I = 1 To UBound(TAGLISTLINES)
                Name = TAGLISTLINES(I)
                ' InStr returns the start position 1 for an empty search string, so an empty box
                ' lists every TAGLISTLINES row.
                If InStr(1, Name, Text1.Text, CompareMethod.Text) Then List3.Items.Add(Name)
            Next I

        Else
            List3File = "HUNTRAMFILE"
            For I = 1 To UBound(HUNTRAMFILE) ' search Team Num
                Name = HUNTRAMFILE(I)
                If InStr(1, Name, Text1.Text, CompareMethod.Text) Then List3.Items.Add(Name)
            Next I

        End If
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub
    ''' <summary>
    ''' Builds the scanner programming data: tag and team pairs from List1 and List2 become
    ''' SCANNERSEARCH, pairs with a nonzero team become SCANNERTAGS, and both counts go into
    ''' SCANNERFRAME. The lists are then saved to Scanner_Options.txt and the window closed.
    ''' </summary>
    Private Sub Command2_Click()
        ' Search for hunters in Hunter lists and create file SearchListLines()

        If ERRORTRAP Then On Error Resume Next
        ' Sorting on the first field puts the pairs in tag order, which is the order SCANNERSEARCH
        ' is filled in.
        SortFileSetup()
        SORTINGORDER = "1,tag" & vbTab

        ' Combine tags for hunters with same tagsnumbers, 
        ' Each Hunter + Tagpair is an item in the Listbox1. Remove the first team number, 
        ' add the others into a list header with the team number repeated as the 2nd sort header.
        ' Extract the tagpairs separately and sort by tags only.

        Dim I, J As Integer
        Dim ListLine As String
        Dim Commapos As Integer
        Dim Team As String
        Dim Tag As String
        For I = 0 To List1.Items.Count - 1

            ListLine = List1.Items(I).ToString
            ' In a line with "__", the text before it is paired with every comma-separated item
            ' after it; a line without "__" gets an empty team. Example: "0009__ACB5,CCC5" queues
            ' "ACB5<tab>0009" and "CCC5<tab>0009".
            J = InStr(1, ListLine, "__", CompareMethod.Binary)
            Team = ""
            If J > 0 Then
                Team = Strings.Left(ListLine, J - 1)
                ' J marks the first underscore, so J + 1 characters are dropped: in "0009__ACB5" J
                ' is 5 and Right keeps 10 - 5 - 1 = 4 characters, "ACB5".
                ListLine = Right(ListLine, Len(ListLine) - J - 1)
            End If
            Do
                If Len(ListLine) = 0 Then Exit Do
                Tag = ListLine
                Commapos = InStr(1, ListLine, ",", CompareMethod.Binary)
                ' With no comma left, the remainder is the last item; otherwise the item before
                ' the comma is taken and the comma is dropped with it.
                If Commapos = 0 Then
                    ListLine = ""
                Else
                    Tag = Strings.Left(ListLine, Commapos - 1)
                    ListLine = Right(ListLine, Len(ListLine) - Commapos) 'remove the comma too
                End If
                'ADD Tag and free the others from both
                SORTLINE = Tag & vbTab & Team ' add team number to the tag pair
                AddLineToSortfile()
                ' Exit For inside the Do leaves the whole List1 loop once the buffer reaches 128
                ' lines; the List2 loop still runs and stops after adding one more line.
                If UBound(SORTRAMFILE) >= 128 Then Exit For
            Loop

        Next

        For I = 0 To List2.Items.Count - 1
            ListLine = List2.Items(I).ToString

            J = InStr(1, ListLine, "__", CompareMethod.Binary)

            Team = Strings.Left(ListLine, J - 1)
            ListLine = Right(ListLine, Len(ListLine) - J - 1)

            Do
                If Len(ListLine) = 0 Then Exit Do
                Tag = ListLine
                Commapos = InStr(1, ListLine, ",", CompareMethod.Binary)
                If Commapos = 0 Then
                    ListLine = ""
                Else
                    Tag = Strings.Left(ListLine, Commapos - 1)
                    ListLine = Right(ListLine, Len(ListLine) - Commapos) 'remove the comma too
                End If
                'ADD Tag and free the others from both
                SORTLINE = Tag & vbTab & Team ' add team number to the tag pair
                AddLineToSortfile()
                If UBound(SORTRAMFILE) >= 128 Then Exit For

            Loop

        Next

        SORTSortRamFile()               ' sort full file

        ' SortLines keeps a copy of the sorted pairs because the sort buffer is rebuilt below.
        ReDim SortLines(UBound(SORTRAMFILE))
        For I = 1 To UBound(SORTRAMFILE)
            SortLines(I) = SORTRAMFILE(I)
        Next I


        ReDim SCANNERSEARCH(UBound(SORTRAMFILE))

        ' SCANNERSEARCH gets one entry per sorted pair, in tag order: the first field is converted
        ' with Alpha2Dec and Dec2Hex, then left-padded with zeros, or cut, to exactly four
        ' characters.
        For I = 1 To UBound(SORTRAMFILE)
            CURRENT_LINE = SORTRAMFILE(I)
            StripToTab()


            ListLine = Dec2Hex(Alpha2Dec(BYTE0).ToString)
            ' Example: Right("0000" & "1F", 4) gives "001F"; a five-character value keeps only its
            ' last four.
            SCANNERSEARCH(I) = Right("0000" & ListLine, 4)

        Next I


        'Select TAGS to display teamnumbers, then the others
        If MnuAllTeams.IsChecked Then
            ' With the all-teams option, SCANNERTAGS is built from every TAGLISTLINES row up to
            ' the 1976-line limit instead of from the search list; MnuAllTeams_Click counts the
            ' same rows for its time estimate.
            SortFileSetup()
            SORTINGORDER = "1,tag" & vbTab
            ' The loop stops one short of the upper bound, like the loops in MnuAllTeams_Click and
            ' FindFromMissing.
            For I = 1 To (UBound(TAGLISTLINES) - 1)
                CURRENT_LINE = TAGLISTLINES(I)
                StripToTab()

                BYTE2 = BYTE0 ' SAVE

                StripToTab() ' get tag
                BYTE0 = Right("0000" & BYTE0, 4)

                ' The first field goes first and the padded second field after it, the same field
                ' order as the pairs built from the lists, so the loop below reads both branches
                ' the same way.
                SORTLINE = BYTE2 & vbTab & BYTE0 & vbTab ' tag and TEAMNUMBER OR BLANK
                AddLineToSortfile()
                If UBound(SORTRAMFILE) >= 1976 Then Exit For
            Next I
            SORTSortRamFile()
        Else
            SortFileSetup()
            SORTINGORDER = "1,tag" & vbTab
            For I = 1 To UBound(SortLines)
                SORTLINE = SortLines(I)
                AddLineToSortfile()
            Next I
            SORTSortRamFile()               ' sort FILE
        End If


        ReDim SCANNERTAGS(0)
        ' Make an array of Tag and Team
        For I = 1 To UBound(SORTRAMFILE)
            CURRENT_LINE = SORTRAMFILE(I)
            StripToTab()
            BYTE2 = Dec2Hex(Alpha2Dec(BYTE0).ToString)
            BYTE2 = Right(BYTE2, 4)
            StripToTab()
            BYTE0 = Right("0000" & BYTE0, 4)

            ' Second fields that pad to "0000", including empty ones, are dropped. Example: a
            ' List1 line without "__" gives an empty team, which pads to "0000" and leaves no
            ' SCANNERTAGS entry, though it still has a SCANNERSEARCH entry.
            If BYTE0 <> "0000" Then
                ' Growing one slot at a time from the ReDim to slot 0 keeps the upper bound equal
                ' to the number of kept pairs, which is what tagcount reports.
                ReDim Preserve SCANNERTAGS(UBound(SCANNERTAGS) + 1)
                SCANNERTAGS(UBound(SCANNERTAGS)) = BYTE2 & BYTE0
            End If

        Next I
        'TAGCOUNT in hex plus TEAMCOUNT in hex

        Dim tagcount As String = Dec2Hex(UBound(SCANNERTAGS).ToString)
        ' Since slot 0 is unused, each upper bound is an element count; Right keeps at most four
        ' characters and, unlike the tag values, adds no zero padding.
        Dim teamcount As String = Dec2Hex(UBound(SCANNERSEARCH).ToString)
        tagcount = Right(tagcount, 4)
        teamcount = Right(teamcount, 4)

        ' SCANNERFRAME is the fixed prefix followed by the SCANNERTAGS count and then the
        ' SCANNERSEARCH count.
        SCANNERFRAME = "T61EF0" & tagcount & teamcount

        ' Saving happens before STATECOUNTER is set and the window closed, so the next
        ' MnuLast_Click reloads exactly this list.
        MnuSAVE_Click() ' Write Scanner_Options.txt file
        STATECOUNTER = 24&
        Close()
    End Sub

    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub
    ''' <summary>
    ''' Leaves without programming: sets STATECOUNTER to 160, or 180 when TAGINSERTED is False,
    ''' hides READ_TAGS.Label11 and closes; nothing is saved.
    ''' </summary>
    Private Sub Command3_Click()

        STATECOUNTER = 160
        If TAGINSERTED = False Then
            STATECOUNTER = 180

        End If
        READ_TAGS.Label11.Visibility = Windows.Visibility.Hidden
        Close()

    End Sub

    Private Sub Form_ActivateHandler() Handles MyBase.Activated
        Form_Activate()
    End Sub
    ''' <summary>
    ''' MESSAGEACTIVE is set before each message box this window shows; the activation that follows
    ''' the box closing is consumed here and the flag cleared.
    ''' </summary>
    Private Sub Form_Activate()
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Exit Sub
        End If

        If FirstCall Then
            FirstCall = False
            ' FILEOPENED was left by the MnuLast_Click call in Form_Load: False means the lists
            ' came from the score data, True means they came from Scanner_Options.txt.
            If FILEOPENED = False Then

                SPLASH(2500, "Defsound", "List loaded from missing tag list." & vbNewLine & vbNewLine & "Remove the scanner while you check the search list.")
            Else
                SPLASH(2000, "Defsound", "Previous List loaded." & vbNewLine & vbNewLine & vbNewLine & "Click the green button to program this Scanner.")

            End If
        End If

    End Sub


    ''' <summary>
    ''' Uses PreviewMouseUp, so the selection made by the press is already in SelectedItem when
    ''' List1_Click reads it.
    ''' </summary>
    Private Sub List1_ClickHandler() Handles List1.PreviewMouseUp
        'check for null selection
        If List1.SelectedItem IsNot Nothing Then List1_Click()
    End Sub
    Private Sub List1_Click()
        'NOTE Listbox is like an integrated COMBOBOX, it does not put back in confirmed selection at click time if a List List item is selected
        Dim X As String = ""

        If ERRORTRAP Then On Error Resume Next

        If List1.SelectedItem Is Nothing Then Exit Sub
        X = List1.SelectedItem.ToString

        If X = "" Then Exit Sub
        Dim I As Integer
        I = InStr(1, X, "__", CompareMethod.Binary)
        ' The text before "__" (the whole line when there is none) goes to SearchHuntFile in
        ' BYTE0; CURRENT_LINE comes back empty when nothing matches.
        BYTE0 = X
        If I > 0 Then BYTE0 = Strings.Left(X, I - 1)

        SearchHuntFile()
        ' SearchHuntFile sets CURRENT_LINE; StripToTab drops its first field so Label7 shows only
        ' what follows it.
        If CURRENT_LINE <> "" Then
            StripToTab()
            Label7.Content = CURRENT_LINE
        Else
            Label7.Content = "Team " & BYTE0 & " has no names assigned."

        End If

        SUBMESSAGE = "Field.List1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub List1_DblClickHandler(sender As Object, e As System.EventArgs) Handles List1.PreviewMouseDoubleClick
        List1_DblClick()
    End Sub

    ''' <summary>
    ''' Removes the first List1 item equal to the selected text and records it so Command1_Click can
    ''' reinsert it at the same index.
    ''' </summary>
    Private Sub List1_DblClick() ' Remove a clicked line from SearchList1
        If ERRORTRAP Then On Error Resume Next

        If List1.SelectedItem Is Nothing Then Exit Sub
        Dim Y As String

        Y = List1.SelectedItem.ToString

        Dim K As String
        Dim I As Integer

        ' Searching by text finds the first equal item, so with duplicate lines the first copy is
        ' the one removed.
        For I = 0 To List1.Items.Count - 1
            K = List1.Items(I).ToString
            If Y = K Then Exit For

        Next I
        If I < 0 Then Exit Sub

        List1.Items.RemoveAt(I)
        UndoLine = Y
        UndoList = "1"
        ListPosition = I

        Command1.Visibility = Windows.Visibility.Visible

        ' The caption shows the text before the first underscore: "0009__ACB5" gives "UNDO delete
        ' 0009 from Search List.", and a line with no underscore shows no team.
        I = InStr(1, Y, "_", CompareMethod.Binary)
        K = ""
        If I > 0 Then K = " " & Strings.Left(Y, I - 1)
        Command1.Content = "UNDO delete" & K & " from Search List."

        SUBMESSAGE = "Field.List1_DblClick"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub List2_ClickHandler() Handles List2.PreviewMouseUp
        List2_Click()
    End Sub
    Private Sub List2_Click()
        'NOTE Listbox is like an integrated COMBOBOX, it does not put back in confirmed selection at click time if a List List item is selected
        If ERRORTRAP Then On Error Resume Next

        If List2.SelectedItem Is Nothing Then Exit Sub

        Dim X As String = List2.SelectedItem.ToString

        Dim I As Integer
        I = InStr(1, X, "__", CompareMethod.Binary)
        BYTE0 = Strings.Left(X, I - 1)

        SearchHuntFile()
        If CURRENT_LINE <> "" Then
            StripToTab()
            Label7.Content = CURRENT_LINE
        Else
            Label7.Content = "Team " & BYTE0 & " has no names assigned."


        End If

        SUBMESSAGE = "Field.List2_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub List2_DblClickHandler(sender As Object, e As System.EventArgs) Handles List2.PreviewMouseDoubleClick
        List2_DblClick()
    End Sub
    ''' <summary>
    ''' Moves the selected List2 line to the end of List1; undo reinserts it at its old List2 index
    ''' and removes List1's last item.
    ''' </summary>
    Private Sub List2_DblClick() ' Transfer a clicked line in SearchList2 to 1
        If ERRORTRAP Then On Error Resume Next
        'REMOVE IT and put it into List1
        If List2.SelectedItem Is Nothing Then Exit Sub
        Dim Y As String = List2.SelectedItem.ToString
        Dim K As String
        Dim I As Integer

        For I = 0 To List2.Items.Count - 1
            K = List2.Items(I).ToString
            If Y = K Then Exit For
        Next I
        If I < 0 Then Exit Sub
        List2.Items.RemoveAt(I)

        ' Appending keeps the moved line last in List1, which Command1_Click relies on when it
        ' undoes by removing the last index.
        List1.Items.Add(Y)

        UndoLine = Y
        UndoList = "2"
        ListPosition = I

        Command1.Visibility = Windows.Visibility.Visible

        I = InStr(1, Y, "_", CompareMethod.Binary)
        K = ""
        If I > 0 Then K = " " & Strings.Left(Y, I - 1)
        Command1.Content = "UNDO add" & K & " to Search List."
        SUBMESSAGE = "Field.List2_DblClick"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List3_ClickHandler() Handles List3.PreviewMouseUp
        List3_Click()
    End Sub
    ''' <summary>
    ''' Shows names for the clicked search result in Label7. Lines from HUNTRAMFILE are shown after
    ''' their first field; lines from TAGLISTLINES are looked up again by their second field.
    ''' </summary>
    Private Sub List3_Click()
        If ERRORTRAP Then On Error Resume Next
        If List3.SelectedItem Is Nothing Then Exit Sub
        Dim X As String = List3.SelectedItem.ToString
        Dim I As Integer
        Dim Y As String

        For I = 0 To List3.Items.Count - 1
            Y = List3.Items(I).ToString
            If X = Y Then Exit For
        Next I

        If I < 0 Then Exit Sub
        CURRENT_LINE = X

        If List3File = "TAGLISTLINES" Then
            ' Two StripToTab calls leave the second field of the clicked line in BYTE0.
            StripToTab()
            StripToTab()
            If BYTE0 <> "" Then
                BYTE1 = vbTab & BYTE0 & vbTab ' tag only
                ' Scans TAGLISTLINES for the first row holding that value between tabs whose field
                ' after the TABPOS = 4 step is not empty; every other row resets CURRENT_LINE to
                ' empty, so no usable match leaves it empty.
                For Z = 1 To UBound(TAGLISTLINES)
                    If InStr(1, TAGLISTLINES(Z), BYTE1, CompareMethod.Binary) Then
                        CURRENT_LINE = TAGLISTLINES(Z)
                        TABPOS = 4
                        TABCOUNT()
                        StripToTab()
                        If BYTE0 <> "" Then
                            ' The leading tab lets the StripToTab below remove an empty first
                            ' field and leave this one for Label7.
                            CURRENT_LINE = vbTab & BYTE0 ' team only
                            Exit For
                        End If
                    End If
                    CURRENT_LINE = ""
                Next Z
            End If
        End If
        If CURRENT_LINE <> "" Then
            StripToTab()
            Label7.Content = CURRENT_LINE
        Else
            Label7.Content = "Team " & BYTE0 & " has no names assigned."
        End If
        SUBMESSAGE = "Field.List3_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub List3_DblClickHandler(sender As Object, e As System.EventArgs) Handles List3.PreviewMouseDoubleClick
        List3_DblClick()
    End Sub
    ''' <summary>
    ''' Turns the selected search result into a List1 line of the form teams__tag, removes it from
    ''' List3 and records undo "3".
    ''' </summary>
    Private Sub List3_DblClick()
        If ERRORTRAP Then On Error Resume Next

        If List3.SelectedItem Is Nothing Then Exit Sub
        Dim Z As String
        Dim X As String = List3.SelectedItem.ToString
        Dim Y As String
        Dim J, I As Integer

        ' Look for the first line after the same starting tag
        For I = 0 To List3.Items.Count - 1
            Y = List3.Items(I).ToString
            If X = Y Then Exit For
        Next I
        If I < 0 Then Exit Sub
        CURRENT_LINE = X
        BYTE3 = ""
        BYTE4 = "__"
        ' The tag is the second field for TAGLISTLINES results and the first for HUNTRAMFILE
        ' results; only TAGLISTLINES results supply a fallback team in BYTE3.
        If List3File = "TAGLISTLINES" Then
            StripToTab()
            BYTE3 = BYTE0 ' Save team number to add it at the end of the tag set
            StripToTab()
        Else
            StripToTab()
        End If
        BYTE2 = BYTE0 ' save TAG
        BYTE1 = vbTab & BYTE0 & vbTab ' pick this TAG from other hunters

        For J = 1 To UBound(TAGLISTLINES)
            CURRENT_LINE = TAGLISTLINES(J)
            ' Collects the first field of every TAGLISTLINES line holding this tag between tabs.
            ' Example: tag ACB5 on lines starting 0009 and 0012 gives the line "0009,0012__ACB5".
            If InStr(1, CURRENT_LINE, BYTE1, CompareMethod.Binary) Then
                StripToTab()
                BYTE4 = BYTE4 & BYTE0 & ","
            End If
        Next J

        ' With no row matching, the fallback team is used alone: "__0009," becomes "0009". With no
        ' fallback either, BYTE4 stays "__", Left leaves "_", Mid from 3 gives "", and the line
        ' added is "__ACB5".
        If BYTE4 = "__" And BYTE3 <> "" Then BYTE4 = BYTE4 & BYTE3 & ","

        ' Len - 1 drops the trailing comma; the teams go before "__" and the tag after, as List1 is read.
        Y = Mid(Strings.Left(BYTE4, Len(BYTE4) - 1), 3) & "__" & BYTE2 ' remove comma from team list

        X = List3.Items(I).ToString
        List3.Items.RemoveAt(I)
        List1.Items.Add(Y)

        UndoLine = X
        UndoList = "3"
        ListPosition = I


        Command1.Visibility = Windows.Visibility.Visible

        Command1.Content = "UNDO add " & Y & " to Search List."
        SUBMESSAGE = "Field.List3_DblClick"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuAllTeams_ClickHandler() Handles MnuAllTeams.Click
        MnuAllTeams_Click()
    End Sub
    ''' <summary>
    ''' Unchecks at once, but checks only after the user accepts a time estimate.
    ''' </summary>
    Private Sub MnuAllTeams_Click()
        If ERRORTRAP Then On Error Resume Next

        If MnuAllTeams.IsChecked Then
            MnuAllTeams.IsChecked = False
        Else
            Dim I As Integer
            Dim C As Integer = 0
            ' Counts TAGLISTLINES rows whose second field does not pad to "0000", with the same
            ' row range and 1976 limit as the all-teams branch of Command2_Click.
            For I = 1 To UBound(TAGLISTLINES) - 1
                CURRENT_LINE = TAGLISTLINES(I)

                StripToTab() '  team num - or not found in field

                BYTE2 = BYTE0 ' SAVE

                StripToTab() ' get tag
                BYTE0 = Right("0000" & BYTE0, 4)
                If BYTE0 <> "0000" Then C = C + 1
                If C >= 1976 Then Exit For
            Next I

            I = List1.Items.Count
            ' Estimates in seconds: with 10 List1 lines and C = 200, F = CInt(180 / 10) = 18 and S
            ' = CInt(210 * 6 / 10) = 126.
            Dim F As Integer = CInt((18 * I) / 10) ' in multiples  0f .017 second
            Dim S As Integer = CInt(((C + I) * 6) / 10) ' in multiples  0f .017 second
            Dim M As String = "Loading Team numbers for ALL Tags will take " & S & " seconds," & vbNewLine _
            & "instead of the minimum time of " & F & " seconds." & vbNewLine _
                & vbNewLine & "Click ""Yes""for ALL tags, or ""No"" for only the Search List Tags." & vbNewLine _
                & vbNewLine & vbNewLine

            ' MESSAGEACTIVE makes Form_Activate ignore the activation caused by the box closing.
            MESSAGEACTIVE = True
            Reply = MsgBox(M, vbYesNo, "MAKE A CHOICE - -")
            If Reply = vbYes Then MnuAllTeams.IsChecked = True
        End If
        SUBMESSAGE = "Field.mnuAllTeams_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuCreate_ClickHandler() Handles MnuCreate.Click
        MnuCreate_Click()
    End Sub
    ''' <summary>
    ''' Rebuilds both lists from the score data, discarding any edits and any loaded list; List3 and
    ''' the undo state are left as they are.
    ''' </summary>
    Private Sub MnuCreate_Click()
        If ERRORTRAP Then On Error Resume Next
        ' Put all missing Hunters and all partial hunters in Lists 
        List1.Items.Clear()
        List2.Items.Clear()
        FindFromMissing()

        SUBMESSAGE = "Field.mnuCreate_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Creates the shared TextWindow only when TEXTVISIBLE is False, then points it back at this
    ''' window and replaces its text; Close_Form closes it along with this window.
    ''' </summary>
    Private Sub HelpList()

        If ERRORTRAP Then On Error Resume Next


        Dim Message As String
        'HELP
        If HelpPage = 3 Then

            Message = "Only Tags in your Search List will show their team number if the Scanner finds them." & vbNewLine _
                & "By default, all other Tags will show only their 4-letter Tag ID code." & vbNewLine _
                & vbNewLine _
                & "You can program the Scanner to show the team number of ALL Tags, not just those in the Search list." & vbNewLine _
                & "Do this from the OPTIONS... Menu by checking ""Program Team numbers for ALL Tags"" " & vbNewLine _
                & vbNewLine _
                & "It will take a while to program the Scanner, and you will be told how long it may take." & vbNewLine _
                & "Then you will be queried whether you want to proceed with the full Tag list or not." & vbNewLine _
                & vbNewLine _
               & vbNewLine & vbNewLine & vbNewLine


        ElseIf HelpPage = 2 Then
            Message = "You can program the Scanner with information to help find a particular Tag or Team." & vbCrLf _
               & vbNewLine _
                & "When programmed, the Scanner will halt an automatic scan whenever it finds one of the Tags" & vbNewLine _
                & "shown in the left-hand ""Search List"" box." & vbNewLine _
                & vbNewLine _
                & "The Search List is initially populated with teams from your event which have not yet been scored." & vbNewLine _
                & "The next box shows teams with some Tags scored, but not all. Double-click any of these" & vbNewLine _
                & "to add them to the Search List." & vbNewLine _
                & vbNewLine _
                & "You can search all Tags for particular data by typing into the search box on the right side." & vbNewLine _
                & "Enter a team number, a name, or a Tag ID. All matching tags will show in the box below." & vbNewLine _
                & "Double-click on a line to add it to the Search List." & vbNewLine _
                & vbNewLine _
                & "HINT - -  Click on any line to see people's names at the bottom of the window." & vbNewLine _
                & vbNewLine _
                & "      PROGRAMMING SEVERAL SCANNERS - - - -" & vbNewLine _
                & vbNewLine _
                & "If you are programming several Scanners, set the Search List up for the first one," & vbNewLine _
                & "and when you program later ones you can re-populate the search list used for the first one" & vbNewLine _
                & "by clicking FILE...OPEN Last used list.. from the FILE Menu." & vbNewLine _
                & vbNewLine _
               & vbNewLine _
               & "You can also add Team Numbers to the Tag display when scanning Punches." & vbNewLine _
               & "Use HELP... PAGE 3 for more details." & vbNewLine
        ElseIf HelpPage = 1 Then
            Message = "You can remove the Reader from the Me Scanner while you process this window." & vbNewLine _
               & vbNewLine _
                & "   HOW IT WORKS - - - " & vbNewLine _
                & vbNewLine _
                & "When a Punch is placed into the Scanner, the Punch record of Tags and times is shown." & vbNewLine _
                & "The Tags are shown only as their 4-letter ID code, for example, AFAT." & vbNewLine _
                & vbNewLine _
                & "The Scanner has a ""Navigation"" switch on it, like a mobile phone." & vbNewLine _
                & "UP and DOWN cause the Scanner to progress one Tag backward or forward through the stored" & vbNewLine _
                & "record. Pushing the button straight into the scanner causes automatic scanning" & vbNewLine _
                & "in the direction last chosen." & vbNewLine _
                & vbNewLine _
                & "You do not need to program the Scanner, but to aid in searching for a particular Tag or Team," & vbNewLine _
                & "you can program the Scanner with additional information." & vbNewLine _
                & vbNewLine _
                & "See HELP... PAGE 2 for more details." & vbNewLine _
                & vbNewLine

        Else
            ' Any page other than 1 to 3, such as 4 from MnuHelpPage4_Click, gets this
            ' placeholder.
            Message = "This Help Page has not yet been written."
        End If
        If TEXTVISIBLE = False Then
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
        End If
        TEXT_WINDOW.LastWindow = Me
        TEXT_WINDOW.Text1.Text = Message
        SUBMESSAGE = "Field.HelpList"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Splits ScoreLine into records ending in a backslash and adds each one as first field, tab,
    ''' rest, tab to the sort buffer with order "1,Num". The caller resets the buffer with
    ''' SortFileSetup and sets ScoreLine first; ScoreLine is consumed, and text after the last
    ''' backslash is ignored.
    ''' </summary>
    Private Sub LoadSortRam()

        If ERRORTRAP Then On Error Resume Next

        Dim I As Integer
        Dim Y As String
        Dim Q As String = ""
        'PARSE THE RECORD TO EXTRACT TAGS AND TIMES
        Do


            I = InStr(1, ScoreLine, "\", CompareMethod.Binary)
            If I = 0 Then Exit Do
            CURRENT_LINE = Strings.Left(ScoreLine, I - 1)
            ScoreLine = Right(ScoreLine, Len(ScoreLine) - I)
            StripToTab()
            SORTLINE = BYTE0 & vbTab & CURRENT_LINE & vbTab ' team number and tag in one sort file
            Y = CURRENT_LINE
            SORTINGORDER = "1,Num" & vbTab
            ' A record is skipped only when its remainder equals the previous record's, so
            ' duplicates are removed only when adjacent. Example:
            ' "0009<tab>ACB5\0009<tab>ACB5\0012<tab>CCC5\" adds two lines.
            If Q <> Y Then
                AddLineToSortfile()

            End If
            Q = Y ' eliminate duplicate tags, just use the first one.


        Loop ' next tag

        SORTSortRamFile()               ' sort FILE

        SUBMESSAGE = "Field.LoadSortRam"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub MnuHelpPage1_ClickHandler() Handles MnuHelpPage1.Click
        MnuHelpPage1_Click()
    End Sub
    Private Sub MnuHelpPage1_Click()
        HelpPage = 1
        HelpList()
    End Sub
    Private Sub MnuHelpPage2_ClickHandler() Handles MnuHelpPage2.Click
        MnuHelpPage2_Click()
    End Sub
    Private Sub MnuHelpPage2_Click()
        HelpPage = 2
        HelpList()
    End Sub
    Private Sub MnuHelpPage3_ClickHandler() Handles MnuHelpPage3.Click
        MnuHelpPage3_Click()
    End Sub
    Private Sub MnuHelpPage3_Click()
        HelpPage = 3
        HelpList()
    End Sub
    Private Sub MnuHelpPage4_ClickHandler() Handles MnuHelpPage4.Click
        MnuHelpPage4_Click()
    End Sub
    Private Sub MnuHelpPage4_Click()
        HelpPage = 4
        HelpList()
    End Sub
    Private Sub MnuLast_ClickHandler() Handles MnuLast.Click
        MnuLast_Click()
    End Sub


    'get each list as x.txt
    'partial list follows a PARTIAL record
    Private Sub MnuLast_Click()
        ' Reads Scanner_Options.txt: lines before one reading exactly PARTIAL go to List1, lines
        ' after it to List2, matching what MnuSAVE_Click writes. The lists are cleared only once
        ' the file is open, so a missing file leaves them unchanged.
        If ERRORTRAP Then On Error Resume Next

        KILLNOFILEMESSAGE = True
        FILEOPENED = False

        READFILENUMBER = FreeFile()
        ' FILEOPENED records whether the file exists and is read later by Form_Activate;
        ' KILLNOFILEMESSAGE is True only around this check and the open.
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Scanner_Options.txt") Then FILEOPENED = True
        If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\Scanner_Options.txt", OpenMode.Input)
        KILLNOFILEMESSAGE = False
        If Not FILEOPENED Then
            If HideMessage = False Then
                MESSAGEACTIVE = True
                MsgBox("No previous scanner has been programmed.")
            End If

            Exit Sub
        End If

        List1.Items.Clear()
        List2.Items.Clear()

        Dim PartialFound As Boolean = False
        Do Until EOF(READFILENUMBER)
            CURRENT_LINE = LineInput(READFILENUMBER)

            If CURRENT_LINE = "PARTIAL" Then
                PartialFound = True
            ElseIf PartialFound = False Then
                List1.Items.Add(CURRENT_LINE)
            Else
                List2.Items.Add(CURRENT_LINE)
            End If
        Loop
        FileClose(READFILENUMBER)
        Dim XX As String = ""
        ' The file date is shown only when the call is not hidden, so Form_Load's call shows
        ' nothing.
        XX = FileDateTime(PARENTPATH & "\Scanner_Options.txt")
        If HideMessage Then XX = ""
        If XX <> "" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Scanner profile dated " & XX & vbNewLine & " is shown.", MsgBoxStyle.Information, "LAST USED LIST")
        End If
        SUBMESSAGE = "Field.mnuLast_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub
    ''' <summary>
    ''' Reverses the last recorded move according to UndoList and hides the button, so each move can
    ''' be undone once.
    ''' </summary>
    Private Sub Command1_Click()
        If ERRORTRAP Then On Error Resume Next


        Command1.Visibility = Windows.Visibility.Hidden
        If UndoList = "1" Then
            ' ListPosition must still be within the list's count for the insert to succeed.
            List1.Items.Insert(ListPosition, UndoLine)
        ElseIf UndoList = "2" Then
            List2.Items.Insert(ListPosition, UndoLine)
            List1.Items.RemoveAt(List1.Items.Count - 1)
        ElseIf UndoList = "3" Then
            List3.Items.Insert(ListPosition, UndoLine)
            List1.Items.RemoveAt(List1.Items.Count - 1)
        End If

        SUBMESSAGE = "Field.Command1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuLoadFromScanner_ClickHandler() Handles MnuLoadFromScanner.Click
        MnuLoadFromScanner_Click()
    End Sub
    ''' <summary>
    ''' Rebuilds List1 from what the scanner holds: each SearchListInScanner code becomes a tag
    ''' through Dec2Alpha(Hex2Dec(...)), and TagsInScanner entries whose first four characters equal
    ''' that code supply its team from their last four characters.
    ''' </summary>
    Private Sub MnuLoadFromScanner_Click()
        'TEAM 0009 ON Tags ACB5 CCC5 CD63
        If ERRORTRAP Then On Error Resume Next

        If UBound(SearchListInScanner) = 0 Then Exit Sub ' no data in scanner

        List1.Items.Clear() ' give this choice a blanket over current contents of the list

        Dim I, J, K As Integer
        Dim X As String
        ReDim TeamPairs(0)
        Dim Y As String
        Dim Found As Boolean

        For I = 1 To UBound(SearchListInScanner)
            X = SearchListInScanner(I)
            X = Dec2Alpha(Hex2Dec(X))
            'CHECK FOR DUPLICATES
            Found = False
            ' TagsInScanner is read with the same index range as SearchListInScanner.
            For J = 1 To UBound(SearchListInScanner)
                Y = "" ' cat team numbers if they are the same but tags different, all on one line (preferred)
                If Strings.Left(TagsInScanner(J), 4) = SearchListInScanner(I) Then
                    ' Val drops leading zeros, so "0009" becomes team 9 and its lines start "9__".
                    Y = Val(Right(TagsInScanner(J), 4)) ' add tag to team in place 2 
                    For K = 1 To UBound(TeamPairs)
                        ' Matching only at position 1 keeps team 9 from joining a line starting
                        ' "19__"; when a line for the team exists, the tag is appended after a
                        ' comma and no new line is added.
                        If InStr(1, TeamPairs(K), Y & "_", CompareMethod.Text) = 1 Then
                            TeamPairs(K) = TeamPairs(K) & "," & X
                            Found = True
                            Exit For
                        End If
                    Next K
                    If Found Then Exit For
                    ' X is found, so change make line X = Team__X
                    X = Y & "__" & X

                End If
            Next J

            ' A code with no TagsInScanner match is added as the bare tag, with no team and no
            ' "__".
            If Found = False Then ' add the completed line or first tag key if not found. Team__X  
                ReDim Preserve TeamPairs(UBound(TeamPairs) + 1)
                TeamPairs(UBound(TeamPairs)) = X
            End If

        Next I

        For I = 1 To UBound(TeamPairs)

            List1.Items.Add(TeamPairs(I))

        Next
        SUBMESSAGE = "Field.mnuLoadFromScanner_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuOpenOther_ClickHandler() Handles MnuOpenOther.Click
        MnuOpenOther_Click()
    End Sub
    ''' <summary>
    ''' Lets the user pick a Scanner_ file, starting in PARENTPATH or in MYDOCSPATH when that is
    ''' empty, and loads it in the same PARTIAL-separated format as MnuLast_Click.
    ''' </summary>
    Private Sub MnuOpenOther_Click()
        Dim I As Integer
        Dim S As String

        If ERRORTRAP Then On Error Resume Next
        Dim Path As String
        Path = PARENTPATH
        If Path = "" Then Path = MYDOCSPATH

        Dim FileFound As Boolean
        Dim Title As String

        Dim opnDlg = New Microsoft.Win32.OpenFileDialog
        With opnDlg
            .InitialDirectory = Path
            .DefaultExt = "txt"
            .FileName = "Scanner_*.*"
            .Filter = "Any Scanner_ file |Scanner_*.txt|All files|*.txt" ' for text format data FILES
            .FilterIndex = 1
            .Title = "Find an existing Scanner_ file and click OPEN..."
            ' Cancel returns False and leaves the lists untouched.
            If Not .ShowDialog Then Exit Sub

            Path = .FileName
            Title = .SafeFileName


            If Err.Number <> 0 Then
                I = Err.Number
                Err.Clear()
            Else
                READFILENUMBER = FreeFile()


                ' The lists are cleared only after the file has opened, so a file that can't be
                ' opened keeps the current lists.
                FileOpen(READFILENUMBER, Path, OpenMode.Input)
                If Err.Number <> 0 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Could not open file " & Path, vbInformation, "FILE NOT FOUND")
                    Err.Clear()
                    Exit Sub
                End If

                List1.Items.Clear()
                List2.Items.Clear()


                FileFound = False
                Do Until EOF(READFILENUMBER)
                    CURRENT_LINE = LineInput(READFILENUMBER)

                    If CURRENT_LINE = "PARTIAL" Then
                        FileFound = True
                    ElseIf FileFound = False Then
                        List1.Items.Add(CURRENT_LINE)
                    Else
                        List2.Items.Add(CURRENT_LINE)
                    End If
                Loop
                FileClose(READFILENUMBER)
                S = ""

                S = FileDateTime(Path)
                If HideMessage Then S = ""
                If S <> "" Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox(Title & " dated " & S & vbNewLine & " is shown.", vbInformation Or MsgBoxStyle.OkOnly, "OPENED LIST DETAILS")
                End If

                SUBMESSAGE = "Field.mnuOpenOther_Click"
                If Err.Number <> 0 Then ADDtoLOG()
            End If
        End With
    End Sub

    Private Sub MnuSAVE_ClickHandler() Handles MnuSave.Click
        MnuSAVE_Click()
    End Sub
    ''' <summary>
    ''' Overwrites Scanner_Options.txt in PARENTPATH with the List1 lines, a PARTIAL line, then the
    ''' List2 lines; a list line reading exactly PARTIAL would be read back as the separator.
    ''' </summary>
    Private Sub MnuSAVE_Click()
        If ERRORTRAP Then On Error Resume Next

        Dim I As Integer
        Dim PartialFound As Boolean
        Dim WRITEFILENUMBER As Integer
        WRITEFILENUMBER = FreeFile()

        FileOpen(WRITEFILENUMBER, PARENTPATH & "\Scanner_Options.txt", OpenMode.Output)
        For I = 0 To List1.Items.Count - 1
            WRITE_LINE = List1.Items(I).ToString
            Print(WRITEFILENUMBER, WRITE_LINE & vbNewLine)
        Next I
        Print(WRITEFILENUMBER, "PARTIAL" & vbNewLine)

        For I = 0 To List2.Items.Count - 1
            WRITE_LINE = List2.Items(I).ToString
            Print(WRITEFILENUMBER, WRITE_LINE & vbNewLine)
        Next I
        FileClose(WRITEFILENUMBER)

        SUBMESSAGE = "Field.mnuSAVE_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuSaveAs_ClickHandler() Handles MnuSaveAs.Click
        MnuSaveAs_Click()
    End Sub
    ''' <summary>
    ''' Writes the same format as MnuSAVE_Click to a file the user names, and reports a write
    ''' failure in a message box instead of the log.
    ''' </summary>
    Private Sub MnuSaveAs_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim I As Integer

        Dim Path As String
        Path = PARENTPATH
        If Path = "" Then Path = MYDOCSPATH

        Dim Title As String

        Dim opnDlg = New Microsoft.Win32.SaveFileDialog
        With opnDlg
            .InitialDirectory = Path
            .DefaultExt = ".txt"
            .FileName = "Scanner_"
            .Filter = "Scanner_   text file (Scanner_xxx.txt)|Scanner_*.txt"
            .FilterIndex = 1
            .Title = "Find an existing Scanner_ file and click OPEN..."
            If Not .ShowDialog Then Exit Sub

            Path = .FileName
            Title = .Title


            If Err.Number <> 0 Then
                I = Err.Number
                Err.Clear()
            Else


                Dim WRITEFILENUMBER As Integer
                WRITEFILENUMBER = FreeFile()
                FileOpen(WRITEFILENUMBER, Path, OpenMode.Output)


                For I = 0 To List1.Items.Count - 1
                    WRITE_LINE = List1.Items(I).ToString
                    Print(WRITEFILENUMBER, WRITE_LINE & vbNewLine)
                Next I
                Print(WRITEFILENUMBER, "PARTIAL" & vbNewLine)

                For I = 0 To List2.Items.Count - 1
                    WRITE_LINE = List2.Items(I).ToString
                    Print(WRITEFILENUMBER, WRITE_LINE & vbNewLine)
                Next I
                FileClose(WRITEFILENUMBER)


                If Err.Number <> 0 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("Unable to write to " & Path & vbNewLine & "The list is not saved. ", vbInformation, "FILE WRITE ERROR")
                    Err.Clear()

                Else
                    SUBMESSAGE = "Field.mnuSaveAs_Click"
                    If Err.Number <> 0 Then ADDtoLOG()
                End If
            End If
        End With
    End Sub

    Private Sub Text1_ChangeHandler() Handles Text1.TextChanged
        Text1_Change()
    End Sub
    ''' <summary>
    ''' Each text change reruns SearchList3, so List3 follows the box contents keystroke by
    ''' keystroke.
    ''' </summary>
    Private Sub Text1_Change() 'Store text
        SearchList3()
    End Sub

    'PURPOSE generate file RAMFILE SORTED in sort order with only tags not recorded to the last control
    Private Sub FindFromMissing()
        'CLEAR SORTFILE
        SUBMESSAGE = System.Reflection.MethodBase.GetCurrentMethod.Name

        ' Builds HUNTRAMFILE from TAGLISTLINES, then fills List1 from READ_TAGS.WithNoScore and
        ' List2 from READ_TAGS.WithSomeScore, each line as first field__second field. The lists
        ' are appended to, not cleared; MnuCreate_Click clears them first.
        If ERRORTRAP Then On Error Resume Next


        Dim CombinedNames As String
        Dim NewLine As String
        Dim LineOfNames As String
        Dim NoScore As String
        ' Both score strings are read once at the start; they hold the backslash-terminated
        ' records that LoadSortRam parses below.
        NoScore = READ_TAGS.WithNoScore ' remove scored team numbers from Tagnumbers
        Dim SomeScore As String
        SomeScore = READ_TAGS.WithSomeScore ' remove scored team numbers from Tagnumbers
        FIELDOPEN = True
        SORTINGORDER = "1,Num" & vbTab & "2,tag" & vbTab

        ReDim SortLines(0) ' Used ONLY in mnuAllTagsProgramming  and Loadfrom buttton
        SortFileSetup()
        SORTINGORDER = "1,Num" & vbTab
        Dim I As Integer


        ' Rows are read from 1 to one before the upper bound; each row's second field and its
        ' first name, found after the TABPOS = 2 step, form a HUNTRAMFILE line, and rows with no
        ' name are skipped.
        For I = 1 To UBound(TAGLISTLINES) - 1
            CURRENT_LINE = TAGLISTLINES(I)

            StripToTab() '  team num - or not found in field

            StripToTab() ' get tag
            BYTE2 = BYTE0

            TABPOS = 2 ' leave only first name, not all names in List2
            TABCOUNT()

            StripToTab() ' get FIRST name

            If BYTE0 <> "" Then
                SORTLINE = BYTE2 & vbTab & BYTE0 & vbTab
                AddLineToSortfile()

            End If
        Next I

        SORTSortRamFile()


        ' HUNTRAMFILE is sized to the sorted buffer and keeps slot 0 unused; the trailing tab
        ' added with each line is removed.
        ReDim HUNTRAMFILE(UBound(SORTRAMFILE))
        Dim X As String
        For I = 1 To UBound(SORTRAMFILE)
            X = SORTRAMFILE(I)
            X = Strings.Left(X, Len(X) - 1) ' remove the second tabs
            HUNTRAMFILE(I) = X
        Next I


        SORTINGORDER = "1,Num" & vbTab & "2,tag" & vbTab
        ReDim SortLines(0) ' Used ONLY in mnuAllTagsProgramming  and Loadfrom buttton
        SortFileSetup()


        ' SortFileSetup above empties the buffer and LoadSortRam sets the numeric order, so
        ' SORTRAMFILE holds only the unscored records when it is read below.
        ScoreLine = NoScore
        LoadSortRam()

        Dim Y As String

        If UBound(SORTRAMFILE) > 0 Then
            For I = 1 To UBound(SORTRAMFILE)
                X = SORTRAMFILE(I)
                X = Strings.Left(X, Len(X) - 1) ' remove the second tabs
                ' Example: "0009<tab>ACB5<tab>" loses its last tab and becomes "0009__ACB5", the
                ' form List1_Click and Command2_Click split on "__".
                Y = Replace(X, vbTab, "__")
                List1.Items.Add(Y)
            Next I
        End If

        ' The buffer is emptied again so List2 receives only the partly scored records.
        SortFileSetup()

        ScoreLine = SomeScore
        LoadSortRam()

        If UBound(SORTRAMFILE) > 0 Then

            For I = 1 To UBound(SORTRAMFILE)
                X = SORTRAMFILE(I)
                X = Strings.Left(X, Len(X) - 1) ' remove the second tabs
                Y = Replace(X, vbTab, "__")
                List2.Items.Add(Y)
            Next I
        End If

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
