Imports System.Windows
Imports System.Windows.Media
Imports WpfRogaineSCORE.Code


Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window


#Region "0000_LoadUnLoad"
#End Region


#Region "0020_Printing"

    '0020a690 
    '        LOOKUP/EDIT TAG NUMBERS/TEAM NUMBERS
    '        Start at line 6728 in TeamTagnumbers.frm


    Private Sub PrintList()         '0020a690 
        'Last revision 26 June 09.
        'PRINTS THE CURRENT TAGGFILE TO THE PRINTER.
        'Allows alphabetic and permanent sorts.
        'Option to list just 100 team numbers per page or as many as possible
        'LISTS THREE OR MORE TAGS ON A PAGE
        'IF WRAPPING IS ENABLED:
        '   IF FIRST TAG IN A TEAM HAS NO STRING, THEN THE TEAM NO IS LISTED, BUT NO ENTRY.
        '   THE SECOND AND SUBSEQUENT TAGGS IN A TEAM USE THE MULTIPLE CODE TO LIST THEMSELVES.
        'IF WRAPPING DISABLED:
        '   WRITE NAMES FROM THE FIRST TAG DOWN THE PAGE.
        '   LISTS THE TEAM NUMBERS, OTHER DATA AND TAG ID NUMBERS OF THE ALLOCATED TAGGS.
        'ADDED UNUSED TAG LIST FEATURE, MARCH 2005
        'ADDED TAG PAGERANGE VARIABLES AND FUNCTION (ENDPAGE DECLARED ABOVE AS PUBLIC VARIABLE) Printing.March 30 2005

        Dim PRECEDING_TEAM_NO As String       '0020a700 
        Dim PRECEDING_LINE As String
        Dim NAME_ID As String
        Dim PRINTED_LINE As String
        Dim TEAM_COURSE As String
        Dim SHORT_LEFT_COURSE As String
        Dim COUNT As Integer
        Dim ENTRY As Integer
        Dim COL1 As String
        Dim COL2 As String
        Dim COL3 As String
        Dim COL3_7 As String
        Dim LINE_NOT_PRINTED As Boolean
        Dim LINE_PRINTED As Boolean


        ' With ERRORTRAP set, a failing step is skipped and the error is logged once by ADDtoLOG
        ' at the end.
        If ERRORTRAP Then On Error Resume Next       '0020a710 
        ' "Auto" means 999 lines per page. Any other value is read as a number of lines.
        If Me.FormLinesPerPage = "Auto" Then
            COUNT = 999
        Else
            COUNT = Val(Me.FormLinesPerPage)
        End If
        If Me.FormLinesPerPage = "Auto" Then COUNT = 999

        Dim FILES_FREE As Integer

        Dim READLINE As String
        Dim NUMERIC_TAG_ID As Long
        Dim LAST_TAGID As Long
        Dim TWO_TAGS As Boolean
        Dim COUNTER As Integer

        TWO_TAGS = False        '0020a730 
        'CHECK TAG OPTIONS FOR THE TWO TAG CODE:
        Printing.MyPaperSize = Me.FormPaperSize        '0020a740 
        Printing.MyOrientation = Me.FormOrientation        '0020a750 
        Printing.MyDefaultFont = Me.FormDefaultFont
        Printing.LocalFontSize = Me.FormFontSize
        Printing.LinesPerPage = Me.FormLinesPerPage
        ' Err.Number is only set here when ERRORTRAP enabled On Error Resume Next. Clearing it
        ' keeps this warning out of the log written at the end.
        If Err.Number Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Some Printer configurations not available.", MsgBoxStyle.Information, "PRINTER WARNING")
            Err.Clear()
        End If

        READLINE = Dir(PARENTPATH & "\AutoTag_Options.txt")
        If READLINE <> "AutoTag_Options.txt" Then
        Else
            'READ THE FILE:
            FILES_FREE = FreeFile()
            FileOpen(FILES_FREE, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Input)
            ' Reading twice leaves the second line in READLINE. A file with a single line leaves
            ' its first line there instead.
            If Not EOF(FILES_FREE) Then READLINE = LineInput(FILES_FREE)
            If Not EOF(FILES_FREE) Then READLINE = LineInput(FILES_FREE)
            ' InStr returns 0 when "TWO" is absent, and 0 equals False, so any match position sets
            ' TWO_TAGS. The search ignores case. If the file has no lines, READLINE still holds
            ' the file name from Dir.
            If InStr(1, READLINE, "TWO", vbTextCompare) = False Then
            Else
                TWO_TAGS = True
            End If
            FileClose(FILES_FREE)
        End If

        COUNTER = 0

        ReadPermanentList()
        ReDim DEBUGPRINTLINES(0)
        ReDim PrintNames1(UBound(TAGGFILE))
        ReDim PrintNames2(UBound(TAGGFILE))
        ReDim ALLOCATED(UBound(TAGGFILE))
        ReDim PrintTaggFile(UBound(TAGGFILE))
        ReDim TagPrintQueue(0)
        ReDim Printing.PRINTBUFFER(0)

        CurrentPage = 1
        STORERESULTS = True

        For I = 1 To UBound(TAGGFILE)
            PrintNames1(I) = ""
            PrintNames2(I) = ""
            ' Every tag starts as "U" (unallocated). The next loop marks a tag "A" when any of its
            ' three fields holds alphanumeric text.
            ALLOCATED(I) = "U"
            PrintTaggFile(I) = TAGGFILE(I)
        Next

        Dim ME_5 As Integer
135:    ME_5 = 0
        COL3 = ""
        For I = 4 To UBound(PrintTaggFile) - 2      '0020a770 
            LINE_NOT_PRINTED = False
            CURRENT_LINE = PrintTaggFile(I)
            GetTabDelimitedText()
            ' The leading space makes TAGID five characters for a four-character ID, matching
            ' Left(PermTagList(J), 5). Right$(..., Len - 6) keeps the label after those five
            ' characters and one more. For example, " 1234 Team 12" gives "Team 12".
            TAGID = " " & BYTE0
            Strip1Tab()
            BYTE0 = BYTE0 & vbTab
            BYTE2 = vbTab & BYTE0
            Strip1Tab()
            BYTE0 = BYTE0 & vbTab
            BYTE2 = BYTE2 & BYTE0
            Strip1Tab()
            BYTE0 = BYTE0 & vbTab
            BYTE2 = BYTE2 & BYTE0
            BYTE3 = "   "
            BYTE4 = CURRENT_LINE
            SHORT_LEFT_COURSE = BYTE2
            If ExtractAlphaNumeric(SHORT_LEFT_COURSE) <> "" Then
                ALLOCATED(I) = "A"
                For J = 1 To UBound(PermTagList)
                    If TAGID = Strings.Left(PermTagList(J), 5) Then
                        BYTE3 = Right$(PermTagList(J), Len(PermTagList(J)) - 6)
                        ' Blanking the entry means each permanent label is used once. A later row
                        ' with the same ID keeps the default three spaces.
                        PermTagList(J) = ""
                        Exit For
                    End If
                Next J
            Else
                ' Unallocated tags get their permanent label only when the unused list is printed.
                If UnusedList Then
                    For J = 1 To UBound(PermTagList)
                        If TAGID = Strings.Left(PermTagList(J), 5) Then
                            BYTE3 = Right$(PermTagList(J), Len(PermTagList(J)) - 6)
                            PermTagList(J) = ""
                            Exit For
                        End If
                    Next J
                End If
            End If
            ' This layout (TAGID, three fields, label, tab, rest) is what the print loop below
            ' parses. TAGGFILE itself is left unchanged.
            CURRENT_LINE = TAGID & BYTE2 & BYTE3 & vbTab & BYTE4
            PrintTaggFile(I) = CURRENT_LINE
            '####### MOVED PRINT TRANSFER AND CONVERSION TO CSV UP TO THE TAG DOWNLOAD, FOR WPF VERSION:
            SplitList = Split(BYTE4, ",", 6, vbTextCompare)
            ' Split makes at most six pieces and only pieces 0 to 4 are used. For "A,B,C,D,E,F,G"
            ' the last piece is "F,G" and only A to E are printed.
            COL1 = ""
            COL2 = ""
            COL3 = ""
            ME_5 = UBound(SplitList)
            If UBound(SplitList) > 4 Then
                ME_5 = 4
            End If

            For J = 0 To ME_5
                COL3_7 = SplitList(J)

                ' Once one name fails to fit, LINE_NOT_PRINTED stays True for the rest of the row.
                ' Later short names then go to COL3 too, so the names keep their order.
                If Len(COL2) + Len(COL3_7) < MaxNamesLen And LINE_NOT_PRINTED = False Then
                    COL2 = COL2 & COL3_7 & ","
                Else
                    If COL3 = "" Then
                        ' Only the first name moved to the second line has its bounding spaces
                        ' stripped.
                        COL3 = StripBoundingSpaces((COL3_7)) & ","
                    Else
                        COL3 = COL3 & COL3_7 & ","
                    End If
                    LINE_NOT_PRINTED = True
                End If
            Next J

            While Right$(COL2, 1) = ","
                COL2 = Strings.Left(COL2, Len(COL2) - 1)
            End While
            ' The trailing comma is stripped first and then put back when COL3 holds more names.
            ' The first line then ends with a comma that shows the list continues.
            If COL3 <> "" Then COL2 = COL2 & ","
            While Right$(COL3, 1) = ","
                COL3 = Strings.Left(COL3, Len(COL3) - 1)
            End While

            PrintNames1(I) = COL2
            PrintNames2(I) = COL3
        Next

        'GET THE TAGGFILE HEADING LINES FROM PrintTaggFile().
        If LongList = True Then
            Printing.SENDPRINT("TagID" & vbTab & "TEAM" & vbTab & "CLASS" & vbTab & "COURSE" & vbTab & " TAG" & vbTab & vbTab & "PAGE " & CurrentPage)
            Printing.SENDPRINT(vbTab & vbTab & vbTab & vbTab & "LABEL")
        Else
            Printing.SENDPRINT("TagID" & vbTab & "TEAM" & vbTab & " TAG" & vbTab & vbTab & "PAGE " & CurrentPage)
            Printing.SENDPRINT(vbTab & vbTab & "LABEL")
        End If
        ' The two heading lines count as entries. The filler line in the unused list makes three.
        ENTRY = 2
        If UnusedList = True Then
            Printing.SENDPRINT(NamesFillerLine)
            ENTRY = 3
        End If

        'READ THE ACTUAL DATA ITEMS. CHECK IF THEY ARE MULTIPLES OF AN EXISTING TEAM NUMBER.
        NAME_ID = ""
        ' Six spaces pass the length test at the next check. The first row then compares against a
        ' single space, so it opens a group.
        PRECEDING_TEAM_NO = "      "
        ' BYTE4 holds BYTE3 from the previous printed row. The "0" start value makes the first row
        ' print its course and names unless its field is "0".
        BYTE4 = "0"
        BYTE5 = "0"


        For I = 4 To UBound(PrintTaggFile) - 2 '     NUM_TAGGS + FOURSFT     '0020a910  FOURSFT= 3
            LINE_PRINTED = False
            If UBound(ALLOCATED) = 0 Then
                'Not ALLOCATED:
                CURRENT_LINE = PrintTaggFile(I)
ZZ142:          If Right$(CURRENT_LINE, 1) = vbTab Then
                    CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                    GoTo ZZ142
                End If
                If InStr(7, CURRENT_LINE, vbTab) Then LINE_PRINTED = True

            Else
                ' The normal list prints allocated tags only, and the unused list prints
                ' unallocated tags only.
                If ALLOCATED(I) <> "U" And UnusedList = False Then LINE_PRINTED = True
                If ALLOCATED(I) = "U" And UnusedList = True Then LINE_PRINTED = True
            End If

            If LINE_PRINTED = False Then
                'Unwanted Tag, do not print.
                GoTo C1195
            End If

            CURRENT_LINE = PrintTaggFile(I)
            StripToTab()
            BYTE2 = BYTE0
            StripToTab()
            BYTE3 = BYTE0
            TEAM_COURSE = BYTE2 & vbTab & BYTE3 & vbTab
            PRECEDING_LINE = TEAM_COURSE 'NEW:

            ' Right$ with a negative length would raise an error, so short values skip the group
            ' check.
            If Len(PRECEDING_LINE) < 5 Or Len(PRECEDING_TEAM_NO) < 5 Then GoTo ZZ150
            ' Dropping the first five characters removes TAGID (five characters for a
            ' four-character ID), so rows are compared on the second field alone. A new value
            ' starts a new group and gets a filler line. In the unused list every row counts as
            ' new.
            If Right$(PRECEDING_LINE, Len(PRECEDING_LINE) - 5) <> Right$(PRECEDING_TEAM_NO, Len(PRECEDING_TEAM_NO) - 5) Or UnusedList = True Then '0020a930
                If Not UnusedList = True Then Printing.SENDPRINT(NamesFillerLine)
                ENTRY = ENTRY + 1
                ' Three lines are held back for a row that may also print a continuation line.
                ' With COUNT = 60 the break comes once ENTRY reaches 58. With "Auto" (999) a break
                ' is rarely reached.
                If ENTRY > COUNT - 3 Then
                    ' Printing stops before starting a page past EndPage. ENDPRINT below still
                    ' runs for the pages already sent.
                    If CurrentPage + 1 > EndPage Then
                        'SUPPRESSES PRINTING BEYOND THE PAGERANGE.
                        Exit For
                    End If
                    ' The pages before StartPage are dropped from the queue instead of printed.
                    If CurrentPage < StartPage Then ReDim DEBUGPRINTLINES(0), Printing.PRINTBUFFER(0) Else Printing.NEXTPAGE()
                    CurrentPage = CurrentPage + 1
                    'PRINT TAGGFILE HEADING LINES.
                    If LongList = True Then
                        Printing.SENDPRINT("TagID" & vbTab & "TEAM" & vbTab & "CLASS" & vbTab & "COURSE" & vbTab & " TAG" & vbTab & vbTab & "PAGE " & CurrentPage)
                        Printing.SENDPRINT(vbTab & vbTab & vbTab & vbTab & "LABEL")
                    Else
                        Printing.SENDPRINT("TagID" & vbTab & "TEAM" & vbTab & " TAG" & vbTab & vbTab & "PAGE " & CurrentPage)
                        Printing.SENDPRINT(vbTab & vbTab & "LABEL")
                    End If
                    Printing.SENDPRINT(NamesFillerLine)
                    ' Two heading lines plus the filler line make three.
                    ENTRY = 3
                End If
            End If

ZZ150:      StripToTab()  'Name
            BYTE0 = Strings.Left(BYTE0, 7)     '0020a970  TAG ID FOR USE WITH UNASSIGNED TAGS.
            If LongList = True Then
                PRINTED_LINE = TEAM_COURSE & BYTE0 & vbTab
            Else
                PRINTED_LINE = TEAM_COURSE
            End If

            StripToTab()  'Class
            BYTE0 = Strings.Left(BYTE0, 7)
            If LongList = True Then
                PRINTED_LINE = PRINTED_LINE & BYTE0 & vbTab & "  "
            Else
                PRINTED_LINE = PRINTED_LINE & "  "
            End If

            StripToTab() 'Course
            If BYTE4 <> BYTE3 Then
                PRINTED_LINE = PRINTED_LINE & BYTE0 & vbTab & PrintNames1(I)
                BYTE5 = BYTE0 'Course
            Else
                'PLACE A VBTAB BETWEEN THE COLUMNS AND THE START OF NAMES COLUMN.
                If NAME_ID <> "" Then
                    NAME_ID = vbTab & vbTab & NAME_ID
                End If
                If BYTE5 = BYTE0 Then
                    'Don't repeat the course.
                    PRINTED_LINE = PRINTED_LINE & NAME_ID
                Else
                    PRINTED_LINE = PRINTED_LINE & BYTE0 & NAME_ID 'no tab added when namid and date are found
                End If
                NAME_ID = ""
            End If    '0020a990 
            Printing.SENDPRINT(PRINTED_LINE)
            ' COUNTER counts printed tag rows only, not continuation or filler lines. The
            ' LimitTo100 limit below therefore counts rows, not lines.
            COUNTER = COUNTER + 1
            ENTRY = ENTRY + 1
            '##### THIS CLAUSE IS FOR SECOND AND SUBSEQUENT TAGGS IN A MULTIPLE ALLOCATION.
            If Not PrintNames2(I) = "" And Not BYTE4 = BYTE3 Then
                CURRENT_LINE = PrintTaggFile(I + 1)
                StripToTab()      'Team #
                StripToTab()      'Class
                ' Dropping six characters removes the five-character TAGID and its tab, leaving
                ' "team" & vbTab. If the next row has the same second field, the overflow names
                ' become NAME_ID and print on that row. Otherwise they print here on a line of
                ' their own.
                If BYTE0 & vbTab = Right$(PRECEDING_LINE, Len(PRECEDING_LINE) - 6) Then
                    NAME_ID = PrintNames2(I)
                    ' Clearing the overflow stops it being printed a second time.
                    PrintNames2(I) = ""
                Else
                    PRINTED_LINE = vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & PrintNames2(I)
                    Printing.SENDPRINT(PRINTED_LINE)     'TO PRINT THE SECOND Tagg IN THIS LISTING.
                    ENTRY = ENTRY + 1
                End If
            End If
            'This is end of second-and-subsequent tags in a team.
            BYTE4 = BYTE3
            PRECEDING_TEAM_NO = PRECEDING_LINE
            If UnusedList = True Then
                If TWO_TAGS Then
                    ' In the two-tag option a filler line follows a row only when its numeric
                    ' value equals the previous row's, so pairs print together. LAST_TAGID starts
                    ' at 0.
                    NUMERIC_TAG_ID = CLng(BYTE0)
                    If NUMERIC_TAG_ID = LAST_TAGID Then
                        Printing.SENDPRINT(NamesFillerLine)
                    End If
                    LAST_TAGID = NUMERIC_TAG_ID
                Else
                    Printing.SENDPRINT(NamesFillerLine)
                End If
            End If

            If LimitTo100 = True Then
                If COUNTER >= 100 Then Exit For
            End If


C1195:  Next I
        If CurrentPage < StartPage Then ReDim DEBUGPRINTLINES(0), Printing.PRINTBUFFER(0)
        Printing.ENDPRINT()
        SPEAK("DING")
        DoDummyPrint()
        SUBMESSAGE = "TeamTagNumbers.PrintList"      '0020a1440 
        If Err.Number Then ADDtoLOG()
    End Sub      '0020a1620 
#End Region

#Region "0025_SORTING"
    '0025a010 
    '        LOOKUP/EDIT TAG NUMBERS
    '        START AT LINE 18610 IN TEAMTAGNUMBERS.FRM
#End Region

#Region "0030_PrinterSettings"

#Region "0030_PrinterChoices"
    Private Sub MnuPageRange_ClickHandler() Handles MnuPageRange.Click
        MnuPageRange_Click()
    End Sub
    Private Sub MnuPageRange_Click() '0030a040 
        'Revision of 7 December 06.
        'Open or close the PageRange form.
        For Each form As System.Windows.Window In System.Windows.Application.Current.Windows
            ' Any PageRange window already open is closed so only one is shown.
            If form.Name = "WPFPageRange" Then
                form.Close()
            End If
        Next
        Dim WPFPageRange1 As New PageRange
        WPFPageRange1.Show()

    End Sub      '0030a970 
#End Region

#Region "0030_PrinterSettings"
    Private Sub MnuPrinterSettings_ClickHandler() Handles MnuPrinterSettings.Click
        MnuPrinterSettings_Click()  'Opens the printer settings support form.
    End Sub
    Private Sub MnuPrinterSettings_Click()
        For Each form As System.Windows.Window In System.Windows.Application.Current.Windows
            ' Any printer choices window already open is closed so only one is shown.
            If form.Name = "WPFPrinterChoices" Then
                form.Close()
            End If
        Next
        ' CallingForm passes this window to the printer choices form.
        Dim printerchoices1 As New PrinterChoices With {.CallingForm = Me}
        printerchoices1.Show()

    End Sub
    Public Sub ReturnFromPrinters()
        'Testing for the Save Button having been clicked from the printer choice form.
        If PrinterChoices.SaveButtonCLicked Then
            a1 = 1
        End If
    End Sub
#End Region

#End Region

#Region "0040_TagFileHandling"

    '0040a990 
    Private Sub MnuMANUAL_Click(sender As Object, e As EventArgs) Handles MnuMANUAL.Click
        ManualControl()
    End Sub      '0040a1560 
    Private Sub MnuHELP_ManualControl_Click(sender As Object, e As EventArgs) Handles MnuHELPonManualControl.Click
        If ERRORTRAP Then On Error Resume Next       '0020a690 
        HelpMessage = ""
        HelpMessage = HelpMessage & "Full manual control allows you to edit the Names list of each team." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "As you scroll through each Tag, the names assigned to that team are displayed. " & vbCrLf
        HelpMessage = HelpMessage & "Only the first Tag in a team allows you to edit the names. "
        HelpMessage = HelpMessage & "Subsequent Tags merely copy the names from the first Tag." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "When the box with the names has a white back-ground, you can edit the names "
        HelpMessage = HelpMessage & "by adding, removing, or correcting them as you wish." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "You can also type in a Tag ID code in the leftmost box. If that Tag exists, the list will "
        HelpMessage = HelpMessage & "scroll to that Tag. If it doesn't exist, yur new Tag will be added to Tagnums.txt." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "CAUTION - Make sure that the Tag physically exists!" & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "Don't forget to SAVE." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & "You must be very careful if changing a team number to another existing team. Check Categories and Courses, and names." & vbCrLf
        HelpMessage = HelpMessage & "Changing the team number is best done from the normal mode, where checks occur." & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & vbCrLf
        HelpMessage = HelpMessage & ""
        BYTE8 = "MANUAL EDITING HELP."    'USED TO PROVIDE HEADING FOR HELP WINDOW.
        LoadHelpWindow()
        SUBMESSAGE = "TeamTagNumbers.MnuHELP_ManualControl"
        If Err.Number Then ADDtoLOG()      '0040a1350 
    End Sub      '0040a1390 
    Private Sub ManualControl() '0040a2920 
        If ERRORTRAP Then On Error Resume Next      '0040a2930 
        ' The live-registration check runs before MnuMANUAL is checked. MnuTagsDirect_Click
        ' therefore sees manual mode off and does not call back into this routine, so the two
        ' modes stay mutually exclusive.
        If MnuMANUAL.IsChecked = False Then
            If MnuTagsDirect.IsChecked = True Then
                'Close the LiveRegistration mode.
                MnuTagsDirect_Click()
            End If
            MnuMANUAL.IsChecked = True
            MnuMANUAL.Header = "Click to close Manual control."
            ManualMode = True
        Else
            'CLOSING MANUAL MODE.
            MnuMANUAL.IsChecked = False
            MnuMANUAL.Header = "Click to Enable full Manual control."
            ManualMode = False
        End If
        If ManualMode = True Then
            'ENABLING THE MNUMANUAL CONTROL.
            If EditNames = False Then
                'OPEN IF IT IS CLOSED.
                MnuShowNames_Click()
                MnuAllowEdit_Click()
            Else
                'ALREADY OPEN.
                If AllowEdit = False Then
                    'OPENS AUTOMATICALLY IF EDIT NAMES IS CALLED.
                    MnuAllowEdit_Click()
                End If
            End If

            Frame6.Visibility = Visibility.Hidden
            MnuShowNames.IsEnabled = False
            Text1.IsEnabled = True
            Text4.IsEnabled = True
            Command4.Content = "Enter or edit names below."
            Command4.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Command4.IsEnabled = False
            ' Manual mode always switches to the DontCount allocation.
            MnuDontCount.IsChecked = True
            DontCount_Click()
        Else
            'END MNUMANUAL CONTROL MODE.
            Frame6.Visibility = Visibility.Hidden
            Frame1.Visibility = Visibility.Visible
            ' EditNames is True at this point, so this call closes the names panel and clears
            ' AllowEdit.
            MnuShowNames_Click()
            Frame6.Visibility = Visibility.Hidden
            MnuShowNames.IsEnabled = True
            Text1.IsEnabled = True
            Text4.IsEnabled = False
            Command4.Content = "ERASE ALL TEAM NUMBERS"
            Command4.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Command4.Visibility = Visibility.Visible 'Start Routine button on form.
            Command4.IsEnabled = True
            MnuShowNames.IsEnabled = True
            AllowEdit = False
        End If
        SUBMESSAGE = "TeamTagNumbers.MANUALcontrol"      '0040a3770 
        If Err.Number Then ADDtoLOG()      '0040a3780 
    End Sub      '0040a3900 
#End Region

#Region "0040_NamesFillerLine"
    '0040a3910 
    '        NAMES LISTS
    '        START IN TEAMTAGNUMBERS.FRM AT LINE 31720

#End Region


#Region "0042_SortPrintNames"
    Private Sub MnuPrintShort_ClickHandler() Handles MnuPrintShort.Click
        MnuPrintShort_Click()
    End Sub
    Private Sub MnuPrintShort_Click()
        ' Landscape is forced only while the user has not changed the printer settings.
        If PrinterSettingsChanged = False Then FormOrientation = "Landscape"
        ' NamesFillerLine must be loaded before PrintList, which prints it between groups.
        LoadNamesFillerLine()
        LongList = False
        UnusedList = False
        LimitTo100 = False
        PrintList()
    End Sub      '00425204 
#End Region

#Region "0044_LongShortPrintOut"
#End Region


#Region "0060_TeamTagNumbers"
    Private Sub MnuSavePermanent_ClickHandler() Handles MnuSavePermanent.Click
        MnuSavePermanent_Click()
    End Sub
    Private Sub MnuSavePermanent_Click()        '0060a505 
        MESSAGEACTIVE = True
        Reply = MsgBox("This saves a permanent assignment of Tags to Team Numbers." & vbCrLf & "It does not save category or course information." & vbCrLf & "It over-writes any previous permanent record, and should only be used" & vbCrLf & "to create the original permanent file, not to edit it. Continue with save?", MsgBoxStyle.YesNo, "PERMANENT TAG ALLOCATIONS")        '00605180 
        If Reply = MsgBoxResult.No Then Exit Sub        '00605190 
        ' Live registration is stopped before saving so no tag is allocated while the file is
        ' written.
        If LiveRegistration = True Then MnuTagsDirect_Click()        '00605200 

        SavePermanent()
        ' The saved permanent file is reloaded so the display shows what was written.
        FileSource = "TagTeams.txt"
        LoadTagFile()
        ShowTagFile()
        ShowSave()

    End Sub      '00605650 
    Private Sub MnuShowNames_ClickHandler() Handles MnuShowNames.Click '00600000 
        MnuShowNames_Click()
    End Sub
    Private Sub MnuShowNames_Click()        '00600010 

        If LiveRegistration = False Then
            Label8.Visibility = Visibility.Hidden
            Label9.Visibility = Visibility.Hidden
        End If
        If EditNames = False Then
            'OPENING SHOWNAMES:
            EditNames = True
            ExtraHeight = 59
            MnuShowNames.IsChecked = True
            Frame1.Visibility = Visibility.Visible
            ShowTagFile()

            Text4.IsEnabled = True
            ' Text4 stays enabled but cannot be clicked, so the grey box shows names without
            ' accepting edits.
            Text4.IsHitTestVisible = False
            Text4.Background = New SolidColorBrush(Color.FromRgb(224, 224, 224))
        Else
            'CLOSING SHOWNAMES:
            EditNames = False
            ExtraHeight = 0
            MnuShowNames.IsChecked = False
            AllowEdit = False     '00606910 
            Frame1.Visibility = Visibility.Hidden
            Text4.IsEnabled = False
        End If
        ' Me_Sizechanged applies the new ExtraHeight to the window layout.
        Me_Sizechanged()
    End Sub      '00606940 
#End Region

#Region "0070_Module"
    Private Sub MnuTagNumsLoad_ClickHandler() Handles MnuTagNumsLoad.Click '00700000 
        MnuTagNumsLoad_Click()
    End Sub
    Private Sub MnuTagNumsLoad_Click()        '00700010 
        'Load the default file "tagnums.txt".
        'WILL LOAD EITHER Tagnums.txt or TagTeams.txt.
        If ERRORTRAP Then On Error Resume Next      '00700040 
        If LiveRegistration Then MnuTagsDirect_Click()      '00700080 
        PermFile = False
        FileSource = "TagNums.txt"     '00700200 
        LoadTagFile()     '00700220 
        TagEndLine = UBound(TAGGFILE)     '00700270 
        ' The scroll range and IndexInFile = 4 follow the data entries, which start at index 4.
        VScroll1.Maximum = TagEndLine - 1     '00700281 
        IndexInFile = 4     '00700340 
        ShowTagFile()     '00700420 
        NamesCreated = False     '00700470 
        SUBMESSAGE = "TeamTagNumbers.MnuTagNumsLoad_Click"      '00700500 
        If Err.Number Then ADDtoLOG()      '00700510 
    End Sub
    Private Sub MnuTagNumsSave_ClickHandler() Handles MnuTagNumsSave.Click '00700720 
        MnuTagNumsSave_Click()

        ShowSave()
    End Sub

    Private Sub MnuTagNumsSave_Click()
        'REVISED 09 MAY 2006 TO APPEND THE ORIGTAGFILE ITEMS IF A TAGG HAS BEEN DELETED.
        'LISTS THE SAVED FILE NAMES
        'REVISED ON 8 FEB 1999 TO ALLOW APPENDING OF A NEW TAG-TEAMNUMBER FILE.
        'SAVES THE TAGGFILE DATA TO THE APPLICATION PATH SUBDIRECTORY "DATA".

        SaveTeamTagFile()

        MakingPermanent = False
        ShowSave()

    End Sub      '00705500 Tagnumsexamplesaved.txt

#End Region

#Region "0080_DIRECTallocation"
    Private Sub MnuTagsDirect_ClickHandler() Handles MnuTagsDirect.Click    '00800000 
        MnuTagsDirect_Click()
    End Sub
    Private Sub MnuTagsDirect_Click()        '00800010 
        'STARTS AND STOPS THE NEWLY DESIGNED MnuTagsDirect TAG REGISTRATION SYSTEM.
        'Suports extra file in AutoTag, to record the Tag ID, Category, Course, Greentime, and YTRT factor.
        'LoadNamesOptions is unnecessary in the VB.NET version. But has been retained because
        'it loads into the variables, the options chosen before, from a separate working file,
        'which isn't necessary for VB.NET, as there is a setting permanent feature.

        Dim fd As String
        Dim path1 As String


        If ERRORTRAP Then On Error Resume Next      '00800070 
        ' ManualControl sees MnuMANUAL checked and takes its closing branch, which never calls
        ' back here.
        If MnuMANUAL.IsChecked Then
            'TURN OFF THE MANUAL CONTROL.
            ManualControl()
        End If
        If LiveRegistration = False Then
            'ENABLE THE MNUTagsDirect TAG REGISTRATION CODE.
            LiveRegistration = True
            MnuTagsDirect.IsChecked = True

            If EditNames = False Then
                'OPEN IF IT IS CLOSED.
                MnuShowNames_Click()
                MnuAllowEdit_Click()
            Else
                'ALREADY OPEN.
                If AllowEdit = False Then
                    'OPENS AUTOMATICALLY IF EDIT NAMES IS CALLED.
                    MnuAllowEdit_Click()
                End If
            End If

            Frame1.Visibility = Visibility.Hidden
            Frame6.Visibility = Visibility.Visible
            MnuShowNames.IsEnabled = False
            AllowEdit = False
            Text1.IsEnabled = False
            Command4.Content = "UNDO THE LAST TAG."
            Command4.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Command4.Visibility = Visibility.Hidden
            NamesOptionsCalled = False
            ' NamesOptionsCalled is reset first so LoadNamesOptions runs its load again.
            LoadNamesOptions()

            MnuTagsDirect.Header = "CLICK to STOP direct allocation."
            ' Only the first checked per-team option is applied. With none checked, the DontCount
            ' setting is used.
            If MnuONETagPerTeam.IsChecked = True Then
                ONETagPerTeam()
            ElseIf MnuTWOTagsPerTeam.IsChecked = True Then
                TWOTagsPerTeam()
            ElseIf MnuONETagPerPerson.IsChecked = True Then
                OneTagPerPerson()
            Else
                'REVERT TO BOTH CLASS AND COURSE ALLOCATIONS.
                MnuDontCount.IsChecked = True
                DontCount_Click()
            End If
            Text6.Focus()

        Else
            'CLOSE THE MNUTagsDirect TAG REGISTRATION CODE.
            LiveRegistration = False
            MnuTagsDirect.IsChecked = False
            Frame6.Visibility = Visibility.Hidden
            Frame1.Visibility = Visibility.Visible
            MnuShowNames_Click()
            Frame6.Visibility = Visibility.Hidden
            MnuShowNames.IsEnabled = True
            Text1.IsEnabled = True
            Command4.Content = "ERASE ALL TEAM NUMBERS"
            Command4.Background = New SolidColorBrush(Color.FromRgb(208, 192, 206))
            Command4.Visibility = Visibility.Visible
            MnuTagsDirect.Header = "CLICK to ENABLE allocation by reading."
            ' Removing AutoTag_Options.txt means PrintList no longer finds the "TWO" option after
            ' live allocation stops.
            path1 = PARENTPATH & "\AutoTag_Options.txt"
            fd = Dir(path1)     '00801150 
            If fd = "AutoTag_Options.txt" Then
                FileIO.FileSystem.DeleteFile(path1)     '00801121 
            End If
        End If
        ShowSave()
        SUBMESSAGE = "TeamTagNumbers.MnuTagsDirect_Click"      '00801320 
        If Err.Number Then ADDtoLOG()      '00801330 
    End Sub      '00801480 
#End Region

#Region "0100_DIRECTTagNumSort"
    Private Sub MnuTagSort_ClickHandler() Handles MnuTagSort.Click '00100000 
        MnuTagSort_Click()
    End Sub
    Private Sub MnuTagSort_Click()
        ' Sort the tags numerically.
        Dim BEFORE As String
        'Revised on 28 July 2003 following problem with using Textbox
        'message active property.
        BEFORE = Text6.Text
        Text6.Text = ""
        'CODE RELOCATED HERE FROM SORT FUNCTION.
        UpdateLine()
        TAGSORTOPTION = 1
        SORT()
        Text6.Text = BEFORE
        ShowSave()
        'STARTED ON 25 MAY 12 TO CHECK SAVED STATUS

        If Me.Command2.Visibility = Visibility.Hidden Then
            For I As Integer = 1 To UBound(TAGGFILE)
                If TAGGFILE(I) <> ORIGTAGFILE(I) Then
                    Command2.Visibility = Visibility.Visible
                    Exit Sub
                End If
            Next
        End If

    End Sub      '00100220 
#End Region

#Region "0110_PERMANENTSORT"
    Private Sub MnuTeamSort_ClickHandler() Handles MnuTeamSort.Click '00110000 
        MnuTeamSort_Click()
    End Sub
    Private Sub MnuTeamSort_Click()
        Dim BEFORE As String
        'Revised on 28 July 2003 following problem with using Textbox
        'message active property.
        BEFORE = Text6.Text
        Text6.Text = ""
        'CODE RELOCATED FROM UPDATETAGNUM FUNCTION.
        UpdateLine()
        TAGSORTOPTION = 2
        SORT()
        Text6.Text = BEFORE
        ShowSave()
        If Me.Command2.Visibility = Visibility.Hidden Then
            For I As Integer = 1 To UBound(TAGGFILE)
                If TAGGFILE(I) <> ORIGTAGFILE(I) Then
                    Command2.Visibility = Visibility.Visible
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub MnuPermSort_ClickHandler(sender As Object, e As EventArgs) Handles MnuPermSort.Click '00110000 
        MnuPermSort_Click()
    End Sub
    Private Sub MnuPermSort_Click()
        Dim BEFORE As String
        'Revised on 28 July 2003 following problem with using Textbox
        'message active property.
        BEFORE = Text6.Text
        Text6.Text = ""
        'CODE RELOCATED FROM UPDATETAGNUM FUNCTION.
        UpdateLine()
        'REINITATE THE PERMANENT SORT ROUTINE.
        TAGSORTOPTION = 3
        SORT()
        Text6.Text = BEFORE
        ShowSave()
        If Me.Command2.Visibility = Visibility.Hidden Then
            For I As Integer = 1 To UBound(TAGGFILE)
                If TAGGFILE(I) <> ORIGTAGFILE(I) Then
                    Command2.Visibility = Visibility.Visible
                    Exit Sub
                End If
            Next
        End If
    End Sub

#End Region




End Class
