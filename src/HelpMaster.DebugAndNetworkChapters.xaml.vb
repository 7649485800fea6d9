Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Shapes
Imports System.IO

Partial Public Class HelpMaster
    Inherits System.Windows.Window

    ''' <summary>
    ''' One page of help on the Printer Options window used for tag printing.
    ''' </summary>
    Private Sub PrinterDefaults()
        ' SUBMESSAGE is set before the error trap, so an error at any step of this sub is logged
        ' under this name.
        SUBMESSAGE = "HelpMaster.PrinterDefaults"
        ' When ERRORTRAP is True, failing statements are skipped and the error is left in Err for
        ' the check at the end. When it is False, the first error leaves the sub, and the log call
        ' at the bottom is never reached.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax is set before the Select, so it is updated even when PageNum matches no case and
        ' the sub exits early.
        PageMax = 1
        ' HelpMessage is Shared, so it is cleared first. Without this, the page text would be
        ' appended to the last page built by any topic.
        HelpMessage = ""
        ' PageNum picks the page to build: 1 gives the text page, 2 gives a header with blank
        ' lines, and any other value, such as 0 or 3, goes to Case Else.
        Select Case PageNum
            ' The caption sits on the first line after one leading space. The next line holds two
            ' spaces and acts as a gap before the body text.
            Case 1
                ' The first page header is the caption alone. Later pages add " Page " and the
                ' number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf & "You can change the way TAGS are printed. " & vbCrLf &
                    "  " & vbCrLf &
                    "From the TOOLS...  Menu, click 'Printer Options...'  " & vbCrLf &
                    "The Printer Setup window opens. (This can also be opened from the MAIN window, and the RESULTS window.) " & vbCrLf &
                    "This window allows you to set options for RESULTS printing as well,  " & vbCrLf &
                    "but right now you probably only want to change READTAGS printing. " & vbCrLf &
                    "  " & vbCrLf &
                    "You can change your Printer, page orientation, Font family, and Font size, " & vbCrLf &
                    "and even print a sample page. " & vbCrLf &
                    "  " & vbCrLf &
                    "You can even add more printers. " & vbCrLf &
                    "The Printer setup Window has further HELP.  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' This page builds nine lines: the numbered header and eight lines of two spaces each,
            ' so no body text is shown.
            Case 2
                ' & converts the Integer PageNum to text. With HelpCaption "Printing" and PageNum
                ' 2, the header line is " Printing Page 2  ".
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' For a PageNum with no case, LoadHelpBox is skipped and HelpMessage is left empty. No
            ' error check runs either.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs only after a page has been built. It is the one step that hands
        ' HelpMessage to the window.
        LoadHelpBox()
        ' Under Resume Next, Err still holds the last error raised by any statement above. One log
        ' entry therefore covers both building and loading the page.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page of help on reading brief punches after the start briefing.
    ''' </summary>
    Private Sub BriefPunches()
        ' As in PrinterDefaults, the log name is set first, so an error while building either page
        ' or in LoadHelpBox is logged as HelpMaster.BriefPunches.
        SUBMESSAGE = "HelpMaster.BriefPunches"
        ' ERRORTRAP is read on every call, so changing it between calls switches this sub between
        ' logging its own errors and letting them leave the sub.
        If ERRORTRAP = True Then On Error Resume Next
        ' A PageMax of 1 counts only page 1, the page that holds body text.
        PageMax = 1
        ' Because HelpMessage is cleared here, the leading "HelpMessage &" in each case adds
        ' nothing, and each page is built from the empty string.
        HelpMessage = ""
        ' Only PageNum 1 and 2 build text; any other value returns without calling LoadHelpBox.
        Select Case PageNum
            ' No vbCrLf comes until after the " " piece, so the first body line runs from
            ' "Probably too late" to "read all the brief punches." and ends with two spaces.
            Case 1
                ' Pieces joined without vbCrLf run on as one display line. Each piece ends with a
                ' space so that words at the joins do not fuse.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf & "Probably too late " &
                    "now, but after everyone has assembled for the briefing at the start, " &
                    "and hopefully have all used a brief punch to reset their tags, " &
                    "open the READ PUNCHES window and read all the brief punches. " &
                    " " & vbCrLf &
                    "  " & vbCrLf &
                    "When the last one is read, a list will appear of teams who " &
                    "have not used a brief punch. " & vbCrLf &
                    "  " & vbCrLf &
                    "Chase these people down, and punch their tags. Otherwise they will " &
                    "not be scored for the first hour, and you may be faced with manual " &
                    "intervention during scoring.  " & vbCrLf &
                    "  " & vbCrLf &
                    "It also gives protection if tags have not been " &
                    "erased from an earlier event. " & vbCrLf & "  " & vbCrLf
            ' Page 2 of this topic has no body text.
            Case 2
                ' This builds eight lines in all: the numbered header and seven lines of two
                ' spaces.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Case Else catches every PageNum other than 1 and 2, including zero and negative
            ' values.
            Case Else
                ' Returning here skips LoadHelpBox, so this call leaves the help box as it was.
                Exit Sub
        End Select
        ' LoadHelpBox takes no arguments, so the page built above reaches it only through shared
        ' fields. HelpMessage must be complete before this call.
        LoadHelpBox()
        ' Err.Number is nonzero only if a statement above failed while Resume Next was active. A
        ' zero means the page was built and loaded without a trapped error.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Developer notes for the Debug4_11To4_14 topic. It uses the same page layout as the user help
    ''' topics.
    ''' </summary>
    Private Sub Debug4_11To4_14()
        ' Unlike the user help topics, SUBMESSAGE is not set before the trap. It is set only just
        ' before the error check below.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax is 3 here, one for each of the three pages that carry notes in cases 1 to 3.
        PageMax = 3
        ' HelpMessage is cleared so the page is built from scratch on each call, even when the
        ' same PageNum is shown twice in a row.
        HelpMessage = ""
        ' PageNum 1 to 3 build note pages, 4 builds a header with blank lines, and any other value
        ' leaves the sub.
        Select Case PageNum
            ' The notes start on the line right after the caption, with no blank gap, unlike the
            ' user help topics.
            Case 1
                ' Notes text is shown exactly as written, including the names of subs and controls
                ' it quotes. Renaming code elsewhere does not update it.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "4_11 to 4_12, alterations from Peter. Label 19 removed from BasicTeader, and password hidden." & vbCrLf &
                    " " & vbCrLf &
                    "4_12 to 4_13, the Display line-editing system is disabled unless in EXPANDED mode. " & vbCrLf &
                    "This prevents BASIC READER from using it, and also prevents using it when reading a Tag. " & vbCrLf &
                    "The issue is that line numbers are wrong. " & vbCrLf &
                    " " & vbCrLf &
                    "The Failed Clock Count (FailedClockCount) in ScoreRawTagLine is disabled for Combo courses" & vbCrLf &
                    " " & vbCrLf &
                    "Scrolling Courses in Course Data --Choose a Course (List3) gave a blank box in Text4, " & vbCrLf &
                    "which stopped the Green OK button from showing when a new course was entered. " & vbCrLf &
                    "Fixed by 'If List3.SelectedIndex = -1 Then Exit Sub' in List3_Click " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    ""
            ' The notes continue here under a header that carries the page number.
            Case 2
                ' The numbered header is followed directly by notes. Each note group is separated
                ' by a line holding one space.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "In 4.9.13. From Alan Brook. Event Setup had the default time penalty for Duration courses set at 30." & vbCrLf &
                    "Now set to same as main course - Text1.Text = Text2.Text in EventSetup Check3_Click()" & vbCrLf &
                    " " & vbCrLf &
                    "Spurious 'Information' shows when Ref Time saved." & vbCrLf &
                    "'Information.Visibility = Visibility.Visible' moved in EventSetup Command1_Click()" & vbCrLf &
                    " " & vbCrLf &
                    "Display editability when Results started has been disabled.  " & vbCrLf &
                    "(It was only enabled if RESULTS was started from Expanded mode.) " & vbCrLf &
                    " " & vbCrLf &
                    "In 4.9.14, 'If localNum = -1 Then localNum = 0' is added in Save-As Initialise." & vbCrLf &
                    "This is to prevent an error if the Archive folder did not have the name of the current event in it." & vbCrLf &
                    " " & vbCrLf &
                    "ROGAINEIDOBJECT replaced with ROGAINE_ID in InitialiseTags. " & vbCrLf &
                    "DISPLAYOBJECT.NewTitle = 'SCORE' added in ReadTags so Dislay window title chages from 'ERRORS..' " & vbCrLf &
                    "Many windows have had (sender as object, e as eventargs) removed from Form_Activate." & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    "  " & vbCrLf
            Case 3
                ' This page header carries the caption only, without " Page " and the number used
                ' on page 2.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "'RawTagDate_Options.txt' holds creation dates of Rawtags. If the file does not exist, " & vbCrLf &
                    "Creation dates of RawTags can be generated fro the date/time of the last FINISH punch for each Rawtag file." & vbCrLf &
                    " See Sub ReDateRawTags() in READTAGS." & vbCrLf &
                    " " & vbCrLf &
                    "The routine is accessed from the DEBUG... Debug from Rawtags.. Datestamp from FINISH punches Menu. " & vbCrLf &
                    "This is only visible if ErrorTrapActive.txt exists." & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    ""
            ' Case 4 builds only the caption header and five lines of spaces.
            Case 4
                ' The first three body lines hold one space and the last two hold two, so all five
                ' show as blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    " " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Any PageNum other than 1 to 4 lands here.
            Case Else
                ' This early return skips both LoadHelpBox and the SUBMESSAGE assignment below.
                Exit Sub
        End Select
        ' LoadHelpBox runs for pages 1 to 4. Under Resume Next its errors, like those above, stay
        ' in Err for the check below.
        LoadHelpBox()
        ' Because SUBMESSAGE is set right before ADDtoLOG, the log entry names this sub whatever
        ' value earlier code left in SUBMESSAGE.
        SUBMESSAGE = "HelpMaster.Debug4_11To4_14"
        ' A nonzero Err here may come from any statement since the trap was set, including
        ' LoadHelpBox.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Developer notes for the Debug4_0To4_2 topic, spread over four pages. Pages 2 to 4 carry the
    ''' page number in their header.
    ''' </summary>
    Private Sub Debug4_0To4_2()
        ' No SUBMESSAGE assignment comes before the trap here; the name is set only after
        ' LoadHelpBox.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 4 matches cases 1 to 4, and each of those pages holds text.
        PageMax = 4
        ' Clearing HelpMessage stops the previous page's text from being carried into this one.
        HelpMessage = ""
        ' PageNum 1 to 4 select a notes page; any other value returns at Case Else.
        Select Case PageNum
            Case 1
                ' Single quotes inside these strings are plain characters, since only a double
                ' quote ends a literal. A name such as 'Queue#' therefore shows as typed.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "4.0 to 4.1, sent to John Carver only " & vbCrLf &
                    "In Printthread.vb, full path has been added to file.delete " & vbCrLf &
                    "DeleteFile(localWord) becomes DeleteFile(ThreadFilePrintName) " & vbCrLf &
                    "where ThreadFilePrintName = THREADPARENT & '\' & localWord " & vbCrLf &
                    "RogaineID deletes all files 'Queue#' on startup, from Call ClearPrintQueue() " & vbCrLf &
                    "  " & vbCrLf &
                    "4.1 to 4.1.1,  " & vbCrLf &
                    "In PrintThread, Sub PrintFromQueue, filenames 'Queue#' were added to UBound(PrintFiles). " & vbCrLf &
                    "Now, once printed, the filename is added to ubound(PrintedFiles). " & vbCrLf &
                    "When 'Queue#' is searched, if already present in PrintedFiles, not added to PrintFiles.  " & vbCrLf &
                    "PrintedFiles is initialised when RogaineID is started, from RunPrintThread. " & vbCrLf &
                    "Timer2 is removed. Instead of starting a new printthread every second, " & vbCrLf &
                    "PrintFromQueue is called in endless loop from RogaineID.RunPrintThread " & vbCrLf &
                    "PrintFromQueue prints all Queue# files and then sleeps for 1000 ms before returning. " & vbCrLf &
                    "Issued only to John Carver for testing. " & vbCrLf &
                    "  " & vbCrLf
            ' Page 2 continues the notes from page 1 under a numbered header.
            Case 2
                ' With PageNum 2 the header reads the caption, " Page 2" and two trailing spaces;
                ' & turns the Integer into text.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "4.1.1 to 4.1.2, print thread is run for each file, directly from Printing.ENDPRINT " & vbCrLf &
                    "which invokes PrintThread. ThreadPrint with parameter ThreadBuffer. " & vbCrLf &
                    "ThreadBuffer is a single string, vbCRLF delimited. " & vbCrLf &
                    "PrintFiles() is removed, as is PrintFiles, Queue# etc.  " & vbCrLf &
                    "PrintingBuffer.txt is still written but only used if threading is off. " & vbCrLf &
                    "There are no timers or sleeps, and no neeed to close the threads. " & vbCrLf &
                    "  " & vbCrLf &
                    "Setup Puches has calibration fixed. correcTion = CLng((LocalError * 32768) / Elapsed) " & vbCrLf &
                    "  " & vbCrLf &
                    "Extra debug reporting in Environment Setup, for HongKong issue. " & vbCrLf &
                    "Issued only to JLEE " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 3 carries notes on several program areas, one group after another.
            Case 3
                ' The trailing "" after the last vbCrLf adds no line, so the page ends on the
                ' DisplayInsert line.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "2.4.1.3  DEFAULTFINISHTIME added in Code and Readtags to prevent error on reading from non-existent ScoredTags " & vbCrLf &
                    "Rawtag file comparison doesn't query if new tag is extension of old. " & vbCrLf &
                    "If tag peresented in expanded mode, reverts to norma scoring. " & vbCrLf &
                    "  " & vbCrLf &
                    "2.4.2 Time on course for normal events was not correct. " & vbCrLf &
                    "DEPARTTIME = TIMEFROMPUNCH  'inserted version 2.4.2 in ScoreRawTagLine " & vbCrLf &
                    "Look for 'ScanFlag' in ReadTags. This controls scanning of time-limited courses " & vbCrLf &
                    "so that time available can be displayed.  " & vbCrLf &
                    "  " & vbCrLf &
                    "In 2.5.0, can insert or delete punches from SCORE window. " & vbCrLf &
                    "Changes are stored in 'ScoredTags' as file EditNNNN.txt , which is the effective rawtag file. " & vbCrLf &
                    "These changes are incorporated when reading a rawtag in LoadRawTag2RAM. " & vbCrLf &
                    "Look at Sub LoadEditTagLines and ColourTheLines, and DisplayInsert or DisplayDelete " & vbCrLf &
                    ""
            ' This is the last case of this topic; PageNum 5 or more falls to Case Else.
            Case 4
                ' The header is followed by a two-space line, so the notes on this page start one
                ' line lower than on pages 2 and 3.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "In DISPLAY code, look for Call ReadTags.DisplayInsert or DisplayDelete. " & vbCrLf &
                    "  " & vbCrLf &
                    "Daylight saving changes -  " & vbCrLf &
                    "Sub Check_Punch_Options() in Errors.vb,  and Sub Form_Load() in Readtags, both have a line commented out. " & vbCrLf &
                    "If TIMESHIFT <> 0 Then PUNCHREFERENCETIME = DateAdd('s', TIMESHIFT, PUNCHREFERENCETIME) " & vbCrLf &
                    "TIMESHIFT is only used to load PUNCHCORRECTIONS in Sub LoadPunchCorrections(). " & vbCrLf &
                    "PUNCHCORRECTIONS are loaded from Punch_Log.txt " & vbCrLf &
                    "  " & vbCrLf &
                    "A warning ss given if the last punch In a Tag is not FINISH. " & vbCrLf &
                    "Bug fixed from 3.0.1 to 3.0.2 " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Case Else catches PageNum values outside 1 to 4.
            Case Else
                ' Leaving here skips LoadHelpBox, the SUBMESSAGE assignment and the error check.
                Exit Sub
        End Select
        ' LoadHelpBox is called for each page that matched a case above.
        LoadHelpBox()
        ' As in Debug4_11To4_14, the log name is set only after the page has been loaded.
        SUBMESSAGE = "HelpMaster.Debug4_0To4_2"
        ' A logged entry here covers a failure in building the page or in LoadHelpBox, named with
        ' the value set just above.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Developer notes for the Debug2_4_2To2_4_7 topic. Only page 1 holds text. Cases 2 to 4 build
    ''' a header followed by blank lines.
    ''' </summary>
    Private Sub Debug2_4_2To2_4_7()
        ' This sub never sets SUBMESSAGE, so ADDtoLOG sees whatever value earlier code left there.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 1 counts only page 1, the one page with notes text.
        PageMax = 1
        ' HelpMessage is cleared so that each call starts from an empty page.
        HelpMessage = ""
        ' Any PageNum from 1 to 4 builds a page; other values leave without loading.
        Select Case PageNum
            ' Page 1 gives the caption, a two-space gap line and then the notes text.
            Case 1
                ' The file names quoted here, such as Simulate_Allowed.txt and SimulTags, are
                ' display text only. Nothing in this window reads them.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "  " & vbCrLf &
                    "Simulation without TagSimulator. " & vbCrLf &
                    "If a file 'Simulate_Allowed.txt' exists in the event folder, " & vbCrLf &
                    "a one-second timer (Timer 8) is started.  " & vbCrLf &
                    "It searches for rawtag files in a folder called 'SimulTags' " & vbCrLf &
                    "  " & vbCrLf &
                    "The Tag Simulator creates Rawtag files as well as sending to the tag simulator. " & vbCrLf &
                    "The rawtag file is copied by the simulator into the SimulTags folder. " & vbCrLf &
                    "  " & vbCrLf &
                    "When the Timer finds a file, it transfers it from SimulTags to RawTags folder. " & vbCrLf &
                    "Then it loads Listbox1, selects the file, and re-scores it. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Cases 2, 3 and 4 build the same layout; they differ only in the page number shown in
            ' the header.
            Case 2
                ' This builds eleven lines: the numbered header and ten lines of two spaces. The
                ' final "" adds nothing.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' This page has the same blank layout as page 2, with 3 in the header.
            Case 3
                ' With PageNum 3, the header is the caption followed by " Page 3  ".
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' This page has the same blank layout, with 4 in the header.
            Case 4
                ' Ten blank lines follow the header, as on pages 2 and 3.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Only PageNum values outside 1 to 4 reach this case.
            Case Else
                ' Returning here leaves the help box as it was before this call.
                Exit Sub
        End Select
        ' LoadHelpBox is reached for PageNum 1 to 4, including the three blank pages.
        LoadHelpBox()
        ' Any error from building the page or from LoadHelpBox is logged here, but only when
        ' ERRORTRAP turned on Resume Next above.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Developer notes for the Debug3_0To3_1 topic, two pages. Like the other Debug subs after the
    ''' first two, it does not set SUBMESSAGE.
    ''' </summary>
    Private Sub Debug3_0To3_1()
        ' As in the other note subs, the trap is set without a SUBMESSAGE assignment.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 2 matches the two cases that build pages, 1 and 2.
        PageMax = 2
        ' HelpMessage is cleared so the page starts empty.
        HelpMessage = ""
        ' PageNum 1 or 2 builds a page; any other value returns early.
        Select Case PageNum
            Case 1
                ' The page is the caption, a two-space gap line, three groups of notes separated
                ' by gap lines, and trailing blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "  " & vbCrLf &
                    "Edit files are written to the network. If re-edited to no inserts or deletes, " & vbCrLf &
                    "it was deleted; also on network. But if network offline, file is not deleted " & vbCrLf &
                    "from remote computers and could be re-instated by SYNCHRONISE. " & vbCrLf &
                    "  " & vbCrLf &
                    "Now the empty Edit file is saved with latest date so other computers synching will get it. " & vbCrLf &
                    "  " & vbCrLf &
                    "Erase Tags displays Team number. " & vbCrLf &
                    "  " & vbCrLf &
                    "A repeat hangup in Opening Basic Reader. I cannot repeat the problem  " & vbCrLf &
                    "but have tried fixes in Rogaine ID. Look in EventDayOption and 3.1.0 " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Page 2 holds a single short note among blank lines.
            Case 2
                ' This builds the numbered header, a gap line, one text line and eight two-space
                ' lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "My Login is email then <password> " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Any PageNum other than 1 or 2 lands here.
            Case Else
                ' This early return skips LoadHelpBox and the error check.
                Exit Sub
        End Select
        ' LoadHelpBox is called only for pages 1 and 2.
        LoadHelpBox()
        ' ADDtoLOG runs only when a trapped error left Err.Number nonzero.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Developer notes for the Debug3_1To3_2 topic, three pages. SUBMESSAGE is not set here either.
    ''' </summary>
    Private Sub Debug3_1To3_2()
        ' The trap is set first; no log name is assigned anywhere in this sub.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 3 matches cases 1 to 3, each of which holds notes.
        PageMax = 3
        ' HelpMessage is cleared so that no text from a previous page remains.
        HelpMessage = ""
        ' PageNum 1 to 3 build pages; other values leave at Case Else.
        Select Case PageNum
            ' Page 1 lists notes on display, Save_As and printing, with gap lines between groups.
            Case 1
                ' In a VB string, only a doubled double quote is an escape, so the doubled
                ' apostrophes in this text are shown as two apostrophes.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "  " & vbCrLf &
                    "Display bug fix in ReadTags ShowScore(); 4x Call StripToTab() and a DO loop " & vbCrLf &
                    "replaces Call Strip3Tabs(). " & vbCrLf &
                    "  " & vbCrLf &
                    "Save_As has ElseIf BYTEA = BYTE8 And InStr(BYTE0, ''('' ) <> 0 Then - - " & vbCrLf &
                    "added in Form_Activate() to allow Listbox1 to load if the existing " & vbCrLf &
                    "event is the (no version) version of multiple versions. " & vbCrLf &
                    "  " & vbCrLf &
                    "Blank alternate pages in Results printing fixed - - " & vbCrLf &
                    "In Printing - - Sub PrintTheFile() " & vbCrLf &
                    "If UBound(PageBuffer) > 0 Then 'added in version 3.2.0 " & vbCrLf &
                    "  " & vbCrLf &
                    "Also in PrintThread - -  Sub PrintThisList(), " & vbCrLf &
                    "If UBound(ThreadPageBuffer) > 0 Then " & vbCrLf &
                    "  " & vbCrLf &
                    "My Login is email then <password> " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Page 2 continues the notes under a numbered header.
            Case 2
                ' A single quote inside the text, as in 'Added in version, is shown as written and
                ' does not start a VB comment, because it sits inside a string literal.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "My Login is email then <password> " & vbCrLf &
                    "  " & vbCrLf &
                    "Since version 2.4.2, adding failed punches to partially scored teams has errors. " & vbCrLf &
                    "Fixed in Sub IncludeAddedPunches() " & vbCrLf &
                    "localText = Trim(localText)   and  BYTE0 = Trim(BYTE0) 'Added  in version 3.2.0 " & vbCrLf &
                    "  " & vbCrLf &
                    "Also added then commented out in Sub AddThisTeamCommonPunches(), " & vbCrLf &
                    "'If localWord = <comma> Then Exit Sub ' Added in version 3.2.0 " & vbCrLf &
                    "  " & vbCrLf &
                    "Extra search functions added to PunchValues menu. " & vbCrLf &
                    "When saving, Display window is used to show changes.  " & vbCrLf &
                    "Sub Check4Changes() is main place, look for MeChanged. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Page 3 is the last page of this topic.
            Case 3
                ' Quoted code fragments such as 'RECORDLENGTH >= 2 Then' are display text only and
                ' are not run.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "Auto-tag erasure had a problem with already-erased tags being auto-erased. " & vbCrLf &
                    "In TagConnected, readingLength = RECORDLENGTH added to preserve RECORDLENGTH. " & vbCrLf &
                    "  " & vbCrLf &
                    "Also, the Rawtag file lost the last line if re-scored. " & vbCrLf &
                    "in Sub DoesRawTagExist, 'RECORDLENGTH >= 2 Then' and 'RECORDLENGTH = RECORDLENGTH - 2' " & vbCrLf &
                    "Also, 'If CURRENT_LINE = 'END' Then Exit Do' added. " & vbCrLf &
                    "  " & vbCrLf &
                    "A problem with a messagebox warning skipping in TagConnected has been fixed. " & vbCrLf &
                    "Look for 'If SPLASHINUSE = False' in Case 100 " & vbCrLf &
                    "  " & vbCrLf &
                    "Sub RefreshMe() Handles Me.LostFocus added in DISPLAY. " & vbCrLf &
                    "  " & vbCrLf &
                    "The .wav files are now an embedded resource. " & vbCrLf &
                    "  " & vbCrLf &
                    "On 12 Sept 2017, a bug fix in Readtags, in Case 80, where readingLength is now static and loaded in Case 70.  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Case Else catches every PageNum except 1, 2 and 3.
            Case Else
                ' Returning here skips loading the page and logging.
                Exit Sub
        End Select
        ' LoadHelpBox shows whichever of the three pages was built.
        LoadHelpBox()
        ' This check sees any error trapped since Resume Next was set at the top of the sub.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page of help on Background scoring from the Tools menu. Log entries from this sub carry
    ''' the name "HelpMaster.BackGround", not the sub name.
    ''' </summary>
    Private Sub BackGroundScore()
        ' This log name is set before the trap, so every error in this sub is recorded under it.
        SUBMESSAGE = "HelpMaster.BackGround"
        ' When ERRORTRAP is True, errors are held in Err until the check at the end.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 1 counts the one page with body text.
        PageMax = 1
        ' HelpMessage is cleared so that the page is built from the empty string.
        HelpMessage = ""
        ' PageNum 1 or 2 builds a page; any other value exits early.
        Select Case PageNum
            ' Several sentences here span two pieces joined without vbCrLf, so each piece ends in
            ' a space to keep the words apart.
            Case 1
                ' Help text states that the menu item is hidden on computers that are not
                ' networked. That state is shown, not checked, in this window.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "  " & vbCrLf &
                    "If your computer is networked, you can enable 'Background' scoring " &
                    "from the Tools.. Menu. " & vbCrLf &
                    "The menu item is not visible if you are " &
                    "not networked, because all the tags you score " & vbCrLf &
                    "are automatically added to the results on the computer they are scored on. " & vbCrLf &
                    "  " & vbCrLf &
                    "The background scoring process is used by the 'Rolling Results' display, " & vbCrLf &
                    "but if you are not showing the Rolling Results, you can still enable " &
                    "backgrond scoring, " & vbCrLf &
                    "although there is no real purpose in doing so. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 2 is only a header with blank lines.
            Case 2
                ' This builds eight lines: the numbered header and seven lines of two spaces.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Any PageNum other than 1 or 2 lands here.
            Case Else
                ' Leaving here skips LoadHelpBox and the error check.
                Exit Sub
        End Select
        ' LoadHelpBox is called after either page has been built.
        LoadHelpBox()
        ' One log entry, under HelpMaster.BackGround, covers any trapped error in this sub.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page pointing to the network help elsewhere in the program.
    ''' </summary>
    Private Sub Networking1()
        ' The log name matches the sub name and is set before the trap.
        SUBMESSAGE = "HelpMaster.Networking1"
        ' The trap applies to every statement after this line, including LoadHelpBox.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 1 counts the single page of text.
        PageMax = 1
        ' HelpMessage is cleared so this topic's text does not follow an earlier page.
        HelpMessage = ""
        ' PageNum 1 or 2 builds a page; any other value returns.
        Select Case PageNum
            ' Page 1 gives a short lead-in and points the reader to two other help places.
            Case 1
                ' The menu names quoted here must match the real menu captions, or the user cannot
                ' follow the directions.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf &
                    "You may wish to score on several computers at once for redundancy, " & vbCrLf &
                    "or if you have a large event, as it speeds up scoring. " & vbCrLf &
                    "  " & vbCrLf &
                    "The computers must be networked together and have write privileges " & vbCrLf &
                    "to each other. " & vbCrLf &
                    "  " & vbCrLf &
                    "See 'NETWORK... HELP...' from the main Menu for more information, " & vbCrLf &
                    "and also HELP.. from 'NETWORK.. Choose NETWORK FOLDERS' window. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 2 has no body text.
            Case 2
                ' This builds the numbered header and seven two-space lines, eight lines in all.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Any PageNum outside 1 and 2 falls here.
            Case Else
                ' The early return skips LoadHelpBox, so the help box is not reloaded.
                Exit Sub
        End Select
        ' LoadHelpBox is reached only for pages 1 and 2.
        LoadHelpBox()
        ' Errors trapped anywhere in this sub are logged once, under HelpMaster.Networking1.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page on connecting to the event folders of the other scoring computers.
    ''' </summary>
    Private Sub Networking1a()
        ' The log name is set first, so errors in building or loading the page are logged under
        ' this sub.
        SUBMESSAGE = "HelpMaster.Networking1a"
        ' With the trap active, a failure in one concatenation does not stop LoadHelpBox from
        ' running.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 1 counts the one page with text.
        PageMax = 1
        ' HelpMessage is cleared before the Select so that each page starts empty.
        HelpMessage = ""
        ' PageNum 1 or 2 builds a page; other values leave the sub.
        Select Case PageNum
            ' Long sentences are split over pieces without vbCrLf, so they display as one line
            ' each.
            Case 1
                ' Backslashes in VB strings are not escapes, so 'C:\Users\Public' displays exactly
                ' as typed.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf &
                    "You need to connect to the event folder of several computers " &
                    "which will be used for scoring. " & vbCrLf &
                    "One computer will be the one used for Event Setup, creating " &
                    "Tagnums.txt, Punchnums.txt, and the Course information " &
                    "in Tagreader-Options.txt " & vbCrLf &
                    "  " & vbCrLf &
                    "The Event Setup computer may or may not be this one. " & vbCrLf &
                    "  " & vbCrLf &
                    "You must have 'Read' and 'Write' privileges for the event folder " &
                    "on each computer. " & vbCrLf &
                    "This is most easily achieved if all of the Event folders, including " &
                    "yours, " & vbCrLf &
                    "are placed somewhere under the 'C:\Users\Public' folder " & vbCrLf &
                    "  " & vbCrLf &
                    "The paths to these computers are saved in a file " &
                    "Network_Options.txt so that whenever you need to re-connect, " &
                    "you are ready to SYNCHRONISE. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 2 is a header with blank lines only.
            Case 2
                ' This builds eight lines: the numbered header and seven lines of two spaces.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' PageNum values other than 1 and 2 reach this case.
            Case Else
                ' Returning here leaves HelpMessage empty and the help box unchanged by this call.
                Exit Sub
        End Select
        ' LoadHelpBox shows page 1 or page 2, whichever was built.
        LoadHelpBox()
        ' Any trapped error is logged under HelpMaster.Networking1a.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Three pages of help for the Choose NETWORK FOLDERS window.
    ''' </summary>
    Private Sub Networking2()
        ' The log name is set before the trap, so errors on all three pages are recorded under it.
        SUBMESSAGE = "HelpMaster.Networking2"
        ' Under Resume Next, a failure on one statement still lets the page load.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 3 matches cases 1 to 3, each of which carries text.
        PageMax = 3
        ' HelpMessage is cleared so that each page is built from the empty string.
        HelpMessage = ""
        ' PageNum 1 to 3 build pages; other values return without loading.
        Select Case PageNum
            Case 1
                ' Page 1 ends by sending the reader to the next page. That works because PageMax
                ' is 3 and case 2 exists.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf &
                    "Click in the top box, then BROWSE to the computer which has all the Event Setup files " & vbCrLf &
                    "- Tagnums,Punchnums, and Tagreader_Options.txt  " & vbCrLf &
                    "  " & vbCrLf &
                    "That computer will automatically be added to the bottom box. " & vbCrLf &
                    "If your computer is the source, leave the top box blank or enter 'Me'  " & vbCrLf &
                    "  " & vbCrLf &
                    "The bottom box is a list of all computers used for Tag reading " &
                    "(except this one.) " & vbCrLf &
                    "These computers will be up-dated whenever you score or re-score a Tag. " & vbCrLf &
                    "Click in the bottom box and BROWSE and look for network folders. " & vbCrLf &
                    "  " & vbCrLf &
                    "DO NOT USE 'shortcuts' like the Quick Access ones to locate the folder - " & vbCrLf &
                    "WIndows 10 in particular has different paths for apparently the same folder. " & vbCrLf &
                    "Always start from the 'C:\Users\Public' folder and look for your " &
                    "rogaine event there. " & vbCrLf &
                    "  " & vbCrLf &
                    "Click 'VALIDATE' to test, which writes and deletes a file to each path. " & vbCrLf &
                    "Make sure you read the next page. " & vbCrLf & "  " & vbCrLf
            Case 2
                ' This page and page 3 describe the __<computer name>.txt files written when a
                ' path is validated. The text must stay in step with the code that writes those
                ' files.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "CHECKING NETWORK CONNECTIONS.. " & vbCrLf &
                    "------------------------------ " & vbCrLf &
                    "Windows 10 has various ways of describing File Paths. When validating a network,  " & vbCrLf &
                    "you may get a 'Validated' message but may have gone to the wrong folder. " & vbCrLf &
                    "A file __<computer name>.txt is written to your event folder for each computer " &
                    "validated. " & vbCrLf &
                    "Check your event folder for these files. Open them to see the full path. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "MAINTAINING  NETWORK CONNECTIONS.. " & vbCrLf &
                    "---------------------------------- " & vbCrLf &
                    "When a Tag is scored, its Rawtag and Scoredtag files are written to the network " &
                    "computers. " & vbCrLf &
                    "If a computer has been turned off, Windows still tries to write to it. " & vbCrLf &
                    "This attempt eventually times out, but sometimes it takes two minutes! " & vbCrLf &
                    "  " & vbCrLf &
                    "There are some precautions you can take to avoid this. " & vbCrLf &
                    "  " & vbCrLf
            ' Page 3 ends the topic and explains how the __ files control which computers are
            ' written to.
            Case 3
                ' The numbered header is followed by a gap line and three groups of instructions
                ' separated by two-space lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "When validating, a .txt file is saved to your event folder, " &
                    "named after each networked computer. " & vbCrLf &
                    "The filename starts with '__'. Network writes go only to these computers. " & vbCrLf &
                    "If a name is removed from this file, the network does not try to access it. " & vbCrLf &
                    "  " & vbCrLf &
                    "If your computer fails to access a networked computer, its file is removed. " & vbCrLf &
                    "It will be re-established only following a successful 'VALIDATE' procedure. " & vbCrLf &
                    "  " & vbCrLf &
                    "RogaineSCORE does not need to be running on a networked computer for file writes " &
                    "to succeed. " & vbCrLf &
                    "You can close and re-open RogaineSCORE as you wish. " & vbCrLf &
                    "  " & vbCrLf &
                    "When you re-open, SYNCHRONIZE your computer again. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Any PageNum other than 1, 2 or 3 lands here.
            Case Else
                ' Leaving here skips LoadHelpBox and the error check.
                Exit Sub
        End Select
        ' LoadHelpBox is called for pages 1 to 3.
        LoadHelpBox()
        ' One log entry, under HelpMaster.Networking2, covers any error trapped above.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Five pages on network access errors. Page 2 sends the reader to "the next three pages",
    ''' which are cases 3 to 5. Adding or removing a page means updating that text and PageMax
    ''' together.
    ''' </summary>
    Private Sub Networking3()
        ' The log name is set before the trap, so errors on any of the five pages are logged under
        ' it.
        SUBMESSAGE = "HelpMaster.Networking3"
        ' With the trap on, errors are held in Err until the check at the end.
        If ERRORTRAP = True Then On Error Resume Next
        ' PageMax 5 matches cases 1 to 5, which are all text pages.
        PageMax = 5
        ' HelpMessage is cleared so that the page is built from scratch.
        HelpMessage = ""
        ' PageNum 1 to 5 build pages; any other value returns early.
        Select Case PageNum
            Case 1
                ' The computer and folder names inside these messages are only sample text for the
                ' reader.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                    "You may get messages like 'Windows cannot access \\scorepc.example' or  " & vbCrLf &
                    "'The folder \\Scorepc.example\Users\Public\RogaineEvents cannot be found' or " & vbCrLf &
                    "The folder ....... exists but cannot be written to. " & vbCrLf &
                    "  " & vbCrLf &
                    "'cannot be written to' means that you do not have permission to write to that folder. " & vbCrLf &
                    "  " & vbCrLf &
                    "The ''Windows cannot access..' message may be because the computer " &
                    "is turmed off or not connected to the network. " & vbCrLf &
                    "  " & vbCrLf &
                    "The folder should be under 'C:\Users\Public\'  " & vbCrLf &
                    "Firstly, go to the offending computer and make sure that the folder " &
                    "does exist,  " & vbCrLf &
                    "and that it is somewhere under the 'C:\Users\Public\' folder. " & vbCrLf &
                    "  " & vbCrLf &
                    "Different versions of Windows have different ways of addressing this folder; " & vbCrLf &
                    "and often have multiple paths to the same place. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 2 explains where the Public folder appears in each Windows version and leads
            ' into the permission pages.
            Case 2
                ' With PageNum 2, the header is the caption followed by " Page 2  ", then a gap
                ' line and the body text.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "Be careful when localting  'C:\Users\Public\' " & vbCrLf &
                    "In Windows 7 it may be under 'Libraries\Documents\Public DOcuments' " & vbCrLf &
                    "  " & vbCrLf &
                    "In Windows 10 it may be under 'This PC > Acer(C:) > Users > Public > " &
                    "Public Documents' which reduces to 'C:\Users\Public\Documents' if you " &
                    "click in the address bar. " & vbCrLf &
                    "It is NOT at 'This PC > Documents > Public Documents', which is under " &
                    "the main user's name.   " & vbCrLf &
                    "  " & vbCrLf &
                    "Use File explorer to find 'This PC... Local disk(C:)...Users... Public.  " & vbCrLf &
                    "  " & vbCrLf &
                    "You may have to edit the 'Permissions'. " & vbCrLf &
                    "See the next three pages. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Windows 7 steps are on this page alone. The "next pages for Windows 10" are cases 4
            ' and 5.
            Case 3
                ' This page ends with a trailing "", which adds no line after the last vbCrLf.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "WINDOWS 7. " & vbCrLf &
                    "The Public folder in Windows 7 is usually OK. " & vbCrLf &
                    "Try right-clicking the folder and look under 'Properties'. " & vbCrLf &
                    "You must have Administrator privileges. CLick 'Sharing', " &
                    "then 'Share..'  " & vbCrLf &
                    "Use the down arrow to find 'Everyone', click 'Add',  " & vbCrLf &
                    "and make 'Permission level' Read/Write  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "See next pages for Windows 10 " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Page 4 covers the Windows 10 network sharing settings.
            Case 4
                ' Pieces without vbCrLf join into longer display lines. For example, "...turn on
                ' network discovery and " runs straight into "file and printer sharing.".
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "WINDOWS 10. " & vbCrLf &
                    "Make sure the folder 'C:\Users\Public\' exists, and your event is somewhere " &
                    "in that. " & vbCrLf &
                    "  " & vbCrLf &
                    "In File Explorer, find that folder and right-click on it. " & vbCrLf &
                    "Click 'Share with' and then 'Advanced sharing settings'  " & vbCrLf &
                    "Click the down-arrow beside 'Private' and turn on network discovery and " &
                    "file and printer sharing. " & vbCrLf &
                    "  " & vbCrLf &
                    "Do the same for 'Guest or Public'and then click the down arrow for 'All networks'. " & vbCrLf &
                    "Turn on sharing, and turn off Password-protected sharing at the bottom " &
                    "of the page. " & vbCrLf &
                    "Click 'Save changes'. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf
            ' Page 5 is the last page of this topic and covers folder-level sharing on Windows 10.
            Case 5
                ' The header is followed by a gap line, the steps, blank lines and a final "" that
                ' adds nothing.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                    "  " & vbCrLf &
                    "WINDOWS 10. " & vbCrLf &
                    "You may need to do more. " & vbCrLf &
                    "In File Explorer, find 'C:\Users\Public\Public Documents' and right-click " &
                    "on it. " & vbCrLf &
                    "  " & vbCrLf &
                    "This time click 'Properties' and then click the 'Sharing' tab and " &
                    "then Share'  " & vbCrLf &
                    "If 'Everyone' is not there, use the down arrow, click 'Everyone', then " &
                    "click 'Add'. " & vbCrLf &
                    "  " & vbCrLf &
                    "Click on 'Everyone' in the bottom box and make the Permission level Read/Write " & vbCrLf &
                    "Click Share at the bottom of the window. " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    "  " & vbCrLf &
                    ""
            ' Any PageNum outside 1 to 5 lands here.
            Case Else
                ' Returning here skips loading and logging for an unmatched page.
                Exit Sub
        End Select
        ' Like every topic, LoadHelpBox is reached only for PageNum 1 to 5, the values this Select
        ' handles.
        LoadHelpBox()
        ' Any error trapped while building or loading one of the five pages is logged under
        ' HelpMaster.Networking3.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub


End Class
