' Drives a serial tag reader to erase, read, verify or course-restrict tags, one tag at a time,
' keeping a session log and the Tagnums tag list up to date. Form_Load reads several text files
' from PARENTPATH into arrays (tag log, course names, tag range groups, team numbers), then
' FirstActivate sends the reader's "*T" command and builds a 200 ms timer. Reader lines arrive
' through RXInterrupt, which passes each complete line to ProcessBuffer. ProcessBuffer handles
' FOUND, LOST and Connected messages itself and otherwise advances TagConnected, a state machine
' keyed on the shared STATECOUNTER that reads the reply to the last command and sends the next
' one. The checked option button chooses the path through that machine after the tag ID is read,
' and Timer1_Timer flashes any warnings it raises. Form_Unload writes TagLog back to disk.
Imports System.IO
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Printing
Imports System.Windows.Media
Imports System.Windows.Media.ImageSource
Imports System.Windows
Public Class InitialiseTags
    ''' <summary>
    ''' Holds the result of the most recent MsgBox; only the menu handlers test it.
    ''' </summary>
    Private Reply As Integer
    Private KeyCode As Integer
    Private Button As Integer = 0
    Private Shift As Integer = 0
    Private X As Single
    Private Y As Single
    ''' <summary>
    ''' Set True when a tag finishes (state 90) and False at load, after an error (state 200) and
    ''' after removal (state 180); Timer1_Timer flashes warnings only while this and FLASHWARNING
    ''' are both True.
    ''' </summary>
    Private TagFlashAllowed As Boolean
    ''' <summary>
    ''' MessageFlash asks Timer1_Timer to swap a temporary Message into Label1; MessageFlashOn stays
    ''' True while it is shown, and the Old* fields hold what is restored afterwards.
    ''' </summary>
    Private MessageFlash As Boolean
    Private MessageFlashOn As Boolean
    Private TagMatch As Boolean
    Private LoadedCourse As String
    Private OldMessage As String
    Private Message As String
    Private File2Delete As String
    ''' <summary>
    ''' Index 0 is an empty placeholder; entries start at 1, both from Tag_log.txt and from
    ''' AddToTagLog, and Form_Unload writes back from index 1.
    ''' </summary>
    Private TagLog() As String
    Private OldMessageBack As Brush
    Private OldMessageFore As Brush
    Private MessageBack As Brush
    Private MessageFore As Brush
    ''' <summary>
    ''' TAGTIMER value at the moment a flashed message was put up; the old label comes back 6 timer
    ''' ticks later.
    ''' </summary>
    Private MessageStartTime As Long
    Private ExitUsed As Boolean
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Lines of a second Tagnums.txt read by the combine and remove menus; index 0 is unused.
    ''' </summary>
    Private OtherTagFile() As String
    ''' <summary>
    ''' Lines of TagReader_Options.txt starting at index 1; Text8_Click lists from index 2, so a
    ''' course number equals its index here.
    ''' </summary>
    Private CourseNames() As String
    ''' <summary>
    ''' Sized to match CourseNames; element i holds "i  (name)" and is used to turn a typed or read
    ''' course number into its display text.
    ''' </summary>
    Private ShortCourseNames() As String
    ''' <summary>
    ''' TagGroups entries are comma-terminated lists of 4-character tag IDs built from
    ''' TagRanges.txt; TagPaths holds the matching label for each group at the same index.
    ''' </summary>
    Private TagGroups() As String
    Private TagPaths() As String
    ''' <summary>
    ''' Raw lines of TagNums.txt; a tag is matched by a leading space followed by its 4-character
    ''' ID.
    ''' </summary>
    Private TeamNums() As String
    ''' <summary>
    ''' Course text kept from Text8 when Option1 or Option4 is chosen; the option handlers put it
    ''' back into Text8, and a non-empty value adds the restriction warning in FirstActivate.
    ''' </summary>
    Private DesiredTagCourse As String
    Private Timer1 As DispatcherTimer
    ''' <summary>
    ''' MyRatio, TitleHeight, ExtraHeight and FirstWidth are set once in Form_Load and let
    ''' Me_Sizechanged keep the window's height tied to its width.
    ''' </summary>
    Private MyRatio As Double
    Private TitleHeight As Double
    Private ExtraHeight As Double
    Private FirstHeight As Double
    Private FirstWidth As Double
    Private FormJustLoaded As Boolean
    ''' <summary>
    ''' Height is worked out from width alone. Example: a window 400 wide and 300 high at load
    ''' becomes 302 high, so MyRatio = (302 - 27) / 400 = 0.6875; widened to 600 it gets 0.6875 *
    ''' 600 + 27 = 439.5. A second pass with the same width gives the same height.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged    'DEC2013
        ' FormJustLoaded is set only near the end of Form_Load, so the height change made during
        ' load is not reshaped here.
        If FormJustLoaded = True Then
            Me.Height = (MyRatio * Me.Width) + TitleHeight + (ExtraHeight * (Me.Width / FirstWidth))
        End If

    End Sub     'DEC2013
    Private Sub Form_Load() Handles MyBase.Loaded
        ' LOADS WHEN YOU GO INTO SECONDARY SCREEN TO TYPE IN TEAM NAME,NUMBER, AND MEMBERS NAMES. MAY BE USED TO LOAD A TAG AND READ AN EVENT PROGRAM.
        Dim MSG, Hitoe, length As String
        Dim CHECK As String
        Dim FILE As Integer
        Dim FILE2 As Integer
        Dim J As Long
        Dim NUMBER As Long
        Dim REMAINDER As Long
        Dim LETTER1, LETTER2 As String
        Dim RESULT As String
        Dim POSITION As Integer
        Dim STRG As String
        Dim ZERO As Short
        Dim INITIALFOLDER As String
        Dim NEWFILTER As String
        Dim OFD As OpenFileDialog

        'Change  the height of window here
        TitleHeight = 27    'Added DEC2013 -
        ' Two extra pixels are added to the height before the ratio is taken, and TitleHeight is
        ' left out of the ratio so only the area below the title bar scales.
        Dim ScreenHeight As Double = 2

        FirstHeight = Me.Height + ScreenHeight
        FirstWidth = Me.Width
        ExtraHeight = 0
        Me.Height = Me.Height + ScreenHeight
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        ROGAINE_ID.OpenForm = Me.Name
        Text8.ToolTip = "Click to see a list of course numbers." + Chr(13) + Chr(10) +
            "Type the course number that this Tag is restricted to," + Chr(13) + Chr(10) +
            "or double-click in  the list which shows above." + Chr(13) + Chr(10) +
            "<ENTER> to close the list."
        ' When ERRORTRAP is on, any error jumps to ERRORHANDLER, which logs it and resumes at the
        ' next statement, so a failing file read skips that step instead of stopping the load.
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        ' Shared globals that point other code at this window as the current one.
        CALLINGFORM = Me
        CALLINGWINDOW = Me
        TagFlashAllowed = False
        FLASHWARNING = False
        Command1.ToolTip = "Returns to the Main Menu."
        Label1.ToolTip = "Tells you what to do next."
        Frame11.ToolTip = "A course number affects Scoring. The default is no number."
        ' In WPF's Visibility values 0 is Visible and 1 is Hidden; these frames stay hidden until
        ' a tag has been read.
        Frame5.Visibility = 1
        Frame6.Visibility = 1
        Text5.Visibility = 1
        ' The starting brushes are saved so Timer1_Timer and state 180 can put the label and frame
        ' back to normal after a warning flash.
        NORMALCOLOR = Label8.Background
        RECORDCOLOR = Frame6.Background
        ' State 0 is idle: ProcessBuffer ignores data lines until a FOUND message moves the
        ' machine to state 10.
        STATECOUNTER = 0

        TAGINSERTED = False
        LoadedCourse = Text8.Text
        ' With this True, state 50 of TagConnected always takes one of its first two branches.
        ADVANCEDLOADED = True
        Option1.ToolTip = "Erases all old Event data, and loads Course number."
        Option2.ToolTip = "Reads and displays Tag Number, Course Number, and amount of storage used."
        Option3.ToolTip = "Confirms that Tag has been erased, and Course number loaded."
        Option4.ToolTip = "Loads Course number into Tag."
        ExitUsed = False

        ' Element 0 is a placeholder so that log lines sit at indexes 1 and up.
        ReDim TagLog(0)
        ' Dir returns the file's name when it exists and an empty string when it does not; the
        ' result is compared with the exact spelling here, while the TagRanges check below
        ' compares in upper case.
        CHECK = Dir(PARENTPATH & "\Tag_log.txt", FileAttribute.Directory)
        If CHECK = "Tag_log.txt" Then
            FILE = FreeFile()
            FileOpen(FILE, PARENTPATH & "\Tag_log.txt", OpenMode.Input)
            Do Until EOF(FILE)
                CURRENT_LINE = LineInput(FILE)
                ' Grows the array by one for every line read, so the last element is always the
                ' newest line.
                ReDim Preserve TagLog(UBound(TagLog) + 1)
                TagLog(UBound(TagLog)) = CURRENT_LINE
            Loop
            FileClose(FILE)
        End If

        ReDim CourseNames(0)
        ReDim ShortCourseNames(0)

        CHECK = Dir(PARENTPATH & "\TagReader_Options.txt", FileAttribute.Directory)
        If CHECK = "TagReader_Options.txt" Then
            FILE = FreeFile()
            FileOpen(FILE, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
            Do Until EOF(FILE)
                CURRENT_LINE = LineInput(FILE)
                ReDim Preserve CourseNames(UBound(CourseNames) + 1)
                CourseNames(UBound(CourseNames)) = CURRENT_LINE
            Loop
            FileClose(FILE)
            ' Sized to CourseNames so a course number can index both arrays; Text8_Click fills
            ' entries 2 onward straight away, before the user ever clicks the box.
            ReDim ShortCourseNames(UBound(CourseNames))
            Text8_Click()
        End If
        ReDim TagGroups(0)
        ReDim TagPaths(0)

        ' Each line of TagRanges.txt is either a range of tag IDs such as "AAAB - AAAZ" or, when
        ' it holds ":\", the path of a tag list file whose tags form one group.
        CHECK = Dir(PARENTPATH & "\TagRanges.txt", FileAttribute.Directory)     'File containing colour names for TagGroups
        STRG = ""
        If UCase(CHECK) = "TAGRANGES.TXT" Then      'This is not yet created by the program. It must be inserted manually.
            FILE = FreeFile()
            FileOpen(FILE, PARENTPATH & "\TagRanges.txt", OpenMode.Input)
            Do Until EOF(FILE)
                CURRENT_LINE = Trim(LineInput(FILE))
                If InStr(1, CURRENT_LINE, ":\") = 0 Then
                    ' TagPaths takes every range line, but TagGroups takes only a range that
                    ' produced tags; an unmatched TagPaths entry is dropped again at the end of
                    ' the loop. TagConnected pairs the two arrays by index.
                    ReDim Preserve TagPaths(UBound(TagPaths) + 1)
                    TagPaths(UBound(TagPaths)) = CURRENT_LINE
                    STRG = ""
                    ' A range needs at least nine characters: a 4-character start ID, a separator
                    ' and a 4-character end ID.
                    If Len(CURRENT_LINE) >= 9 Then
                        ' The first four characters are the start ID; the rest of the line is then
                        ' searched for the end ID.
                        LETTER1 = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 4))
                        LETTER2 = ""
                        CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 4)
                        ' Drops characters one at a time until the next one is a letter (A to Z
                        ' after upper-casing) and takes four characters from there. Example: " -
                        ' AAAD" loses the space, dash and space and gives "AAAD". If fewer than
                        ' four characters remain first, LETTER2 stays empty and the line yields no
                        ' group.
                        Do
                            CHECK = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 1))
                            If Asc(CHECK) > 64 And Asc(CHECK) < 91 Then
                                LETTER2 = UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 4))

                                Exit Do
                            End If
                            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)

                        Loop While Len(CURRENT_LINE) >= 4
                        If LETTER2 <> "" Then
                            ' Both IDs become numbers and are swapped if reversed, so "AAAD-AAAB"
                            ' builds the same group as "AAAB-AAAD".
                            NUMBER = Alpha2Dec(LETTER1)
                            REMAINDER = Alpha2Dec(LETTER2)
                            If REMAINDER < NUMBER Then
                                J = REMAINDER
                                REMAINDER = NUMBER
                                NUMBER = J
                            End If
                            For J = NUMBER To REMAINDER
                                CHECK = Dec2Alpha(J)
                                ' Left-pads each converted value with "A" to four characters, so a
                                ' short result such as "BC" becomes "AABC", matching the width of
                                ' the IDs read from tags.
                                CHECK = Microsoft.VisualBasic.Right("AAAA" + CHECK, 4)  'They are now all 4 bytes
                                ' Every ID is followed by a comma. Because all items are four
                                ' characters long, searching for ID + "," can only match a whole
                                ' item, never the tail of one and the head of the next.
                                STRG = STRG + (CHECK + ",")
                            Next J
                        End If
                        If STRG <> "" Then
                            ReDim Preserve TagGroups(UBound(TagGroups) + 1)
                            TagGroups(UBound(TagGroups)) = STRG
                        End If
                    End If
                Else        'Path found
                    ' For a path line, TagPaths gets the name of the folder that holds the file.
                    ' Example: "C:\Tags\SetB\Tagnums.txt" is cut at its last backslash to
                    ' "C:\Tags\SetB" and then reduced to "SetB".
                    STRG = CURRENT_LINE
                    POSITION = InStrRev(CURRENT_LINE, "\")
                    If POSITION <> 0 Then
                        CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, POSITION - 1)
                        POSITION = InStrRev(CURRENT_LINE, "\")
                        If POSITION <> 0 Then
                            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - POSITION)
                        End If
                        ReDim Preserve TagPaths(UBound(TagPaths) + 1)
                        TagPaths(UBound(TagPaths)) = CURRENT_LINE

                        'This one bit at the moment for each file set
                    End If
                    ' The full path saved in STRG is restored so the file itself can be checked
                    ' and read.
                    CURRENT_LINE = STRG
                    STRG = ""
                    CHECK = Dir(CURRENT_LINE, FileAttribute.Directory)
                    If Len(CHECK) > 4 Then      '.txt name has 4 letters
                        ' Anything not ending in .TXT is skipped; the jump still reaches the trim
                        ' of TagPaths at the end of the loop.
                        If UCase(Microsoft.VisualBasic.Right(CHECK, 4)) <> ".TXT" Then GoTo 10     'Cannot be a tag source file
                        FILE2 = FreeFile()
                        FileOpen(FILE2, CURRENT_LINE, OpenMode.Input)
                        Do Until EOF(FILE2)
                            CURRENT_LINE = LineInput(FILE2)
                            ' Only lines starting with a space count as tag lines, the same form
                            ' TagConnected writes (space, ID, tab); the first field must be
                            ' exactly four characters to be kept.
                            If Microsoft.VisualBasic.Left(CURRENT_LINE, 1) <> " " Then GoTo 20
                            CURRENT_LINE = Trim(CURRENT_LINE)
                            StripToTab()
                            If Len(BYTE0) <> 4 Then GoTo 20
                            CHECK = BYTE0 + ","
                            STRG = STRG + CHECK
20:                     Loop
                        FileClose(FILE2)
                        ' A file that gave no tag IDs adds no group, and the trim below drops its
                        ' TagPaths entry.
                        If STRG = "" Then GoTo 10
                        ReDim Preserve TagGroups(UBound(TagGroups) + 1)
                        TagGroups(UBound(TagGroups)) = STRG
                    End If
10:             End If
                ReDim Preserve TagPaths(UBound(TagGroups))
            Loop
            FileClose(FILE)
        End If
        ReDim TeamNums(0)
        ' TagNums.txt is read as-is; TagConnected looks up team numbers in it after reading each
        ' tag ID.
        CHECK = Dir(PARENTPATH & "\TagNums.txt", FileAttribute.Directory)
        If CHECK = "TagNums.txt" Then
            FILE = FreeFile()
            FileOpen(FILE, PARENTPATH & "\TagNums.txt", OpenMode.Input)
            Do Until EOF(FILE)
                CURRENT_LINE = LineInput(FILE)
                ReDim Preserve TeamNums(UBound(TeamNums) + 1)
                TeamNums(UBound(TeamNums)) = CURRENT_LINE
            Loop
            FileClose(FILE)
        End If
        ' FirstActivate creates Timer1, so it has to run before the timer is enabled on the next
        ' line.
        FirstActivate()
        Timer1.IsEnabled = True
        EIGHTHSOFSECONDS = 0
        FormJustLoaded = True
        ' Scales the window by SCREENMAG; FormJustLoaded is already True, so Me_Sizechanged
        ' recomputes the height to match the new width.
        Me.Width = Me.Width * SCREENMAG
        SUBMESSAGE = "InitialiseTags.Form_Load"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

' Logs under this method's name and resumes after the failing statement, so the rest of the load
' still runs.
ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.Form_Load"
        ADDtoLOG()

        Resume Next
    End Sub
    ''' <summary>
    ''' Runs once, from Form_Load. Setting FormLoaded lets Option1_Click change Label1 from now on;
    ''' the 200 ms pause comes before the reader command is sent.
    ''' </summary>
    Private Sub FirstActivate()
        FormLoaded = True
        Delay(200)
        OUTPUT_LINE = "*T"        'This is the autobaud command.
        SendLine()
        ' Restarts the tick count that Timer1_Timer uses for flash timing and message durations.
        TAGTIMER = 0
        ' MESSAGEACTIVE is set before each MsgBox so that the Activated event raised when the box
        ' closes is used up by Form_Activate without moving focus.
        MESSAGEACTIVE = True
        MESSAGE1 = "Tags will be completely erased. Choose a different option if you don't want this."
        ' A non-empty DesiredTagCourse means every tag programmed in this session will also get
        ' that course written to it, so the warning says so.
        If DesiredTagCourse <> "" Then MESSAGE1 = MESSAGE1 +
            Chr(13) + Chr(10) + "CAUTION - There is a Course Restriction in place. All Tags will be restricted" +
            " to this Course" + Chr(13) + Chr(10) + "To avoid this, clear the Course Restriction box."

        MESSAGEACTIVE = True
        Reply = MsgBox(MESSAGE1, MsgBoxStyle.Exclamation, "CAUTION - - ")
        BUTTONS = 48
        ' Ticks every 200 ms; the handler is attached here but the timer only starts when
        ' Form_Load enables it.
        Timer1 = New System.Windows.Threading.DispatcherTimer()
        Timer1.Interval = TimeSpan.FromMilliseconds(200)
        AddHandler Timer1.Tick, New System.EventHandler(AddressOf Timer1_Timer)

    End Sub
    ''' <summary>
    ''' When a message box has just closed, one activation is swallowed and MESSAGEACTIVE is
    ''' cleared; otherwise focus goes to Command1 if it is visible (Visibility 0).
    ''' </summary>
    Private Sub Form_Activate() Handles MyBase.Activated
Rerun:  If MESSAGEACTIVE = True Then
            MESSAGEACTIVE = False

            Exit Sub
        End If
        If Command1.Visibility = 0 Then Command1.Focus()
    End Sub
    Private Sub Close_Form() Handles MyBase.Closed
        CloseForm()
    End Sub
    ''' <summary>
    ''' Closes the window and logs any error under this method's name.
    ''' </summary>
    Sub CloseForm()
        SUBMESSAGE = "CloseForm"
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        Me.Close()
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.CloseForm"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Resends the reader's "*T" command after the same 200 ms pause that FirstActivate uses.
    ''' </summary>
    Sub StartReader()
        Delay(200)
        OUTPUT_LINE = "*T"
        SendLine()

    End Sub
    Private Sub Command1_Click() Handles Command1.Click
        'This form is unloaded when the user clicks on the Command1 button.
        ExitUsed = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' On close the reader gets "T100", the timer stops, and Tag_log.txt is rewritten in full from
    ''' TagLog, so log lines added this session are kept only if this runs.
    ''' </summary>
    Private Sub Form_Unload() Handles MyBase.Closed
        Dim CONTENTS As String, FILE_NUMBER As Integer, J As Integer
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        OUTPUT_LINE = "T100"
        SendLineLF()
        ExitUsed = False
        Timer1.IsEnabled = False
        WRITEFILENUMBER = FreeFile()
        ' Output mode replaces the whole file; Print adds no line ending, hence the explicit CR LF
        ' on every line.
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\Tag_log.txt", OpenMode.Output)
        ' Starts at 1 because element 0 is a placeholder; an empty log (upper bound 0) leaves an
        ' empty file.
        For I = 1 To UBound(TagLog)
            LINECONTENTS = TagLog(I)
            Print(WRITEFILENUMBER, LINECONTENTS & Chr(13) & Chr(10))
        Next I
        FileClose(WRITEFILENUMBER)
        ' Closes the help text window if this window had opened one.
        If TEXTVISIBLE Then TEXT_WINDOW.Close()
        SUBMESSAGE = "InitialiseTags.Form_Unload"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Form_Unload"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Merges tag IDs from another Tagnums.txt into TAGRAMFILE, adding only IDs not already
    ''' present, and saves only if the user agrees.
    ''' </summary>
    Private Sub MnuCombine_Click() Handles MnuCombine.Click
        Dim RESULT, Original As String
        Dim STRING1 As String
        Dim FILENAME As String
        Dim FILEPATH2 As String
        Dim FILENO As Integer
        Dim FOUND As Boolean
        Dim COUNTER As Integer

        Dim TempString As String
        Dim OFD As OpenFileDialog

        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        MESSAGEACTIVE = True
        Reply = MsgBox("CAUTION - - It may be risky to combine Tagnums files. Read the warning from the HELP Menu. Do you want to continue to combine sets now?" + Chr(13) + Chr(10) + "If you do, click YES. ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, " **  CAUTION - - ")
        If Reply <> MsgBoxResult.Yes Then Exit Sub

        ReadTagFile2RAM()
        ' An upper bound of 4 or less means there are no tag lines after the header lines.
        If UBound(TAGRAMFILE) <= 4 Then         'There is nothing yet in the file.
            MESSAGEACTIVE = True
            Reply = MsgBox("Your Tagnums.txt is empty. The new file will be added to it.", MsgBoxStyle.Information, "NO ORIGINAL FILE FOUND.")
        End If
        TempString = "A Windows Explorer box will open." + Chr(13) + Chr(10) +
            "Use this to find the Tagnums.txt file you want to add to yours," + Chr(13) + Chr(10) +
            "and click  OPEN."
        OFD = New Microsoft.Win32.OpenFileDialog
        OFD.InitialDirectory = PARENTPATH
        OFD.DefaultExt = ".txt"
        OFD.FileName = "Tagnums.txt"
        OFD.Filter = "Tagnums.txt |Tagnums.txt"
        OFD.ShowReadOnly = False
        OFD.RestoreDirectory = True
        OFD.Title = "Find the Tagnums.txt you want to add and click OPEN..."
        MESSAGEACTIVE = True
        Reply = MsgBox(TempString, MsgBoxStyle.Information, "FIND SOURCE FILE.")
        ' ShowDialog returns a nullable Boolean; cancelling gives False and nothing is changed.
        If OFD.ShowDialog = False Then Exit Sub
        FILEPATH2 = OFD.FileName
        ReDim OtherTagFile(0)       'A dynamic array
        FILENO = FreeFile()
        FileOpen(FILENO, FILEPATH2, OpenMode.Input)
        ' Reading stops after the first line beginning "END:", which is kept as the last element.
        Do While EOF(FILENO) = 0        ' NOW ADD THE BUILT FILE TO THE COMPLETE FIL
            STRING1 = LineInput(FILENO)
            ReDim Preserve OtherTagFile(UBound(OtherTagFile) + 1)
            OtherTagFile(UBound(OtherTagFile)) = STRING1
            If Microsoft.VisualBasic.Left(STRING1, 4) = "END:" Then Exit Do        'Uses autoclose code
        Loop
        FileClose(FILENO)
        COUNTER = 0
        For I = 1 To UBound(OtherTagFile)
            CURRENT_LINE = OtherTagFile(I)
            ' The first field of each line, left in BYTE0, is used; only 4-character first fields
            ' count as tag IDs, so header and path lines are passed over.
            GetTabDelimitedText()
            Original = BYTE0
            If Len(BYTE0) = 4 Then      'Will not check for path names etc
                FOUND = False
                ' Searches from index 4, past the header lines, for a tag line whose first field
                ' matches.
                For J = 4 To UBound(TAGRAMFILE)
                    CURRENT_LINE = TAGRAMFILE(J)
                    GetTabDelimitedText()
                    If Len(BYTE0) = 4 Then
                        If BYTE0 = Original Then
                            FOUND = True
                            Exit For
                        End If
                    End If
                Next J
                If FOUND = False Then
                    COUNTER = COUNTER + 1
                    ' Inserts the new ID just before END. Example: [..., "END:", ""] becomes [...,
                    ' "END:", "END:"], then [..., " AAAC", "END:"], then grows to [..., " AAAC",
                    ' "END:", ""].
                    TAGRAMFILE(UBound(TAGRAMFILE)) = TAGRAMFILE(UBound(TAGRAMFILE) - 1)   'move the END line down one
                    TAGRAMFILE(UBound(TAGRAMFILE) - 1) = " " + Original
                    ReDim Preserve TAGRAMFILE(UBound(TAGRAMFILE) + 1)
                End If
            End If
        Next I
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        If COUNTER > 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have added " & Str(COUNTER) + " Tags. Do you want to save Tagnums.txt now?" +
                Chr(13) + Chr(10) + "If you do, click YES. Otherwise, the additions will be lost.",
                                   MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                   "TAGS ADDED.")
            ' The merged list is only in memory until WriteTagSourceFile runs; answering No leaves
            ' the file on disk as it was.
            If Reply = MsgBoxResult.Yes Then WriteTagSourceFile()

        Else
            MESSAGEACTIVE = True
            Reply = MsgBox("No new Tags have been found which are not already in your file.", MsgBoxStyle.OkOnly, "NO TAGS ADDED.")

        End If


        SUBMESSAGE = "InitialiseTags.mnuCombine_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.mnuCombine_Click"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Fills the fields with sample values and adds a "Read" entry to TagLog, the same way a real
    ''' read would, without a tag being present.
    ''' </summary>
    Private Sub MnuDebug_Click() Handles MnuDebug.Click
        Text3.Text = "    AJAX "
        Text5.Text = "17 of 320"
        Option2.IsChecked = True
        AddToTagLog()

    End Sub
    ''' <summary>
    ''' Opens a fresh text window only when none is showing (closing any window named WPFTextWindow
    ''' first), then always refills it with this window's help.
    ''' </summary>
    Private Sub MnuHelp_Click() Handles MnuHelp.Click
        Dim ctl As System.Windows.Window
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        If TEXTVISIBLE = False Then
            For Each ctl In System.Windows.Application.Current.Windows
                If ctl.Name = "WPFTextWindow" Then ctl.Close()
            Next
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.LastWindow = Me
            TEXT_WINDOW.Show()
            TEXTVISIBLE = True
            TEXTHOT = True
        End If
        LoadHelpText()
        SUBMESSAGE = "InitialiseTags.mnuHelp_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.mnuHelp_Click"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Removes from TAGRAMFILE every tag ID that also appears in another chosen Tagnums.txt, then
    ''' offers to save.
    ''' </summary>
    Private Sub MnuRemove_Click() Handles MnuRemove.Click
        Dim RESULT As String
        Dim STRING1 As String
        Dim FILENAME As String
        Dim FILEPATH2 As String
        Dim FILENO As Integer
        Dim FOUND As Boolean
        Dim COUNTER As Integer
        Dim Original As String
        Dim TempString As String
        Dim OFD As OpenFileDialog
        If ERRORTRAP Then On Error GoTo ERRORHANDLER


        ReadTagFile2RAM()
        ' With no tag lines past the header there is nothing to remove, so the menu stops here.
        If UBound(TAGRAMFILE) <= 4 Then         'There is nothing yet in the file.
            MESSAGEACTIVE = True
            Reply = MsgBox("Your Tagnums.txt is empty. Nothing can be removed from it.", MsgBoxStyle.Information, "NO ORIGINAL FILE FOUND.")
            Exit Sub
        End If
        STRING1 = "A Windows Explorer box will open." + Chr(13) + Chr(10) +
            "Use this to find the Tagnums.txt file you want to remove from yours," + Chr(13) + Chr(10) +
            "and click  OPEN."
        MESSAGEACTIVE = True
        Reply = MsgBox(STRING1, MsgBoxStyle.Information, "FIND SOURCE FILE.")
        OFD = New Microsoft.Win32.OpenFileDialog
        OFD.InitialDirectory = PARENTPATH
        OFD.DefaultExt = ".txt"
        OFD.FileName = "Tagnums.txt"
        OFD.Filter = "Tagnums.txt |Tagnums.txt"
        OFD.ShowReadOnly = False
        OFD.RestoreDirectory = True
        OFD.Title = "Find the Tagnums.txt you want to add and click OPEN..."
        MESSAGEACTIVE = True

        Reply = MsgBox(STRING1, MsgBoxStyle.Information, "FIND SOURCE FILE.")
        If OFD.ShowDialog = False Then Exit Sub
        FILEPATH2 = OFD.FileName
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ReDim OtherTagFile(0)       'A dynamic array
        FILENO = FreeFile()
        FileOpen(FILENO, FILEPATH2, OpenMode.Input)
        Do While EOF(FILENO) = 0        ' NOW ADD THE BUILT FILE TO THE COMPLETE FIL
            STRING1 = LineInput(FILENO)
            ReDim Preserve OtherTagFile(UBound(OtherTagFile) + 1)
            OtherTagFile(UBound(OtherTagFile)) = STRING1
            If Microsoft.VisualBasic.Left(STRING1, 4) = "END:" Then Exit Do        'Uses autoclose code
        Loop
        FileClose(FILENO)
        COUNTER = 0
        ' Each 4-character ID from the other file is looked for from index 4 on; when found, J is
        ' left at its index because Exit For leaves the loop variable unchanged.
        For I = 1 To UBound(OtherTagFile)
            CURRENT_LINE = OtherTagFile(I)
            GetTabDelimitedText()
            Original = BYTE0
            If Len(BYTE0) = 4 Then      'Will not check for path names etc
                FOUND = False
                For J = 4 To UBound(TAGRAMFILE)
                    CURRENT_LINE = TAGRAMFILE(J)
                    GetTabDelimitedText()
                    If Len(BYTE0) = 4 Then
                        If BYTE0 = Original Then
                            FOUND = True
                            Exit For
                        End If
                    End If
                Next J
                If FOUND = True Then
                    COUNTER = COUNTER + 1
                    ' Shifts every later line, including END and the empty last line, up one place
                    ' and shrinks the array, so the matched line is gone and the order of the rest
                    ' is kept.
                    For K = J To UBound(TAGRAMFILE) - 1
                        TAGRAMFILE(K) = TAGRAMFILE(K + 1)   'move the END line down one
                    Next
                    ReDim Preserve TAGRAMFILE(UBound(TAGRAMFILE) - 1)
                End If
            End If
        Next I
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        If COUNTER > 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You have removed " & Str(COUNTER) + " Tags. Do you want to save Tagnums.txt now?" +
                Chr(13) + Chr(10) + "If you do, click YES. Otherwise, the additions will be lost.",
                                   MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                   "TAGS REMOVED.")
            ' The removals exist only in memory until WriteTagSourceFile runs.
            If Reply = MsgBoxResult.Yes Then WriteTagSourceFile()

        Else
            MESSAGEACTIVE = True
            Reply = MsgBox("No Tags have been found which are in your file.", MsgBoxStyle.OkOnly, "NO TAGS REMOVED.")

        End If

        SUBMESSAGE = "InitialiseTags.mnuRemove_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.mnuRemove_Click"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' New Event (erase and load course). Puts back the kept course text and turns tag sort off;
    ''' Label1 is only changed once FirstActivate has set FormLoaded.
    ''' </summary>
    Private Sub Option1_Click() Handles Option1.Click
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        MnuEnableTagSort.IsChecked = False
        Text8.Text = DesiredTagCourse
        Text8.IsEnabled = True
        If FormLoaded = True Then
            Label1.Height = 32
            Label1.Text = "   Insert Tag"
            Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
        End If
        Text8.ToolTip = "Click to see a list of course numbers." + Chr(13) + Chr(10) +
            "Type the course number that this Tag is restricted to," + Chr(13) + Chr(10) +
            "or double-click in  the list which shows above." + Chr(13) + Chr(10) +
            "<ENTER> to close the list."
        SUBMESSAGE = "InitialiseTags.Option1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Option1_Click"
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Read mode: the course box is cleared and locked, because state 70 fills it with the course
    ''' read from the tag.
    ''' </summary>
    Private Sub Option2_Click() Handles Option2.Click
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        'No course number can be entered for this option, since it already exists.
        Text8.Text = ""
        Text8.IsEnabled = False
        Label1.Height = 32
        Label1.Text = "   Insert Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
        Option2.IsChecked = True
        SUBMESSAGE = "InitialiseTags.Option2_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Option2_Click"
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Verify mode: the typed course is what state 70 compares with the course stored in the tag,
    ''' and a mismatch makes it flash.
    ''' </summary>
    Private Sub Option3_Click() Handles Option3.Click
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        MnuEnableTagSort.IsChecked = False
        Text8.Text = DesiredTagCourse
        Text8.IsEnabled = True
        Label1.Height = 32
        Label1.Text = "   Insert Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
        Text8.ToolTip = "If you are verifying the erasure of Tags with a course restriction," + Chr(13) + Chr(10) +
            "Type the course number that this Tag is restricted to," + Chr(13) + Chr(10) +
            "to prevent warning messages."
        SUBMESSAGE = "InitialiseTags.Option3_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Option3_Click"
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Restrict mode: like New Event it writes the course to the tag in state 50, but it does not
    ''' add the tag to TAGRAMFILE.
    ''' </summary>
    Private Sub Option4_Click() Handles Option4.Click
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        MnuEnableTagSort.IsChecked = False
        Text8.Text = DesiredTagCourse
        Text8.IsEnabled = True
        Label1.Height = 32
        Label1.Text = "   Insert Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
        SUBMESSAGE = "InitialiseTags.Option4_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.Option4_Click "
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Runs every 200 ms. TAGTIMER counts ticks and wraps to 0 after 200000; it times both the
    ''' warning flash and the temporary Label1 message.
    ''' </summary>
    Private Sub Timer1_Timer()
        Dim FLASHCASE As Integer
        Dim CASECOUNTER As Long
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        CASECOUNTER = 0
        EIGHTHSOFSECONDS = EIGHTHSOFSECONDS + 1
        TAGTIMER += 1
        If TAGTIMER > 200000 Then TAGTIMER = 0
        If FLASHWARNING = True And TagFlashAllowed = True Then
            If TAGTIMER <> CASECOUNTER Then
                ' FLASHCASE cycles 0 to 5. Under a course warning, Label8 shows LABELTEXT1 on the
                ' first three ticks of each six and LABELTEXT2 in yellow on the last three, so
                ' ticks 14 and 15 show different texts.
                FLASHCASE = TAGTIMER Mod 6
                If FLASHCASE < 6 Then
                    Label8.Visibility = 0
                    Label8.Background = New SolidColorBrush(System.Windows.Media.Colors.Green)
                    If RECORDWARNING = True Then
                        Frame6.Background = New SolidColorBrush(System.Windows.Media.Colors.Red)
                        Label8.Text = LABELTEXT1
                        If LABELTEXT1 <> "" Then Label8.Background = New SolidColorBrush(System.Windows.Media.Colors.Red)
                    End If
                    If COURSEWARNING = True Then
                        ' While the course warning is on, the course box shows the course read
                        ' from the tag, in white on black.
                        Text8.Text = BYTERECORD(0)
                        Text8.Background = New SolidColorBrush(System.Windows.Media.Colors.Black)
                        Text8.Foreground = New SolidColorBrush(System.Windows.Media.Colors.White)
                        If FLASHCASE > 2 Then
                            Label8.Text = LABELTEXT2
                            Label8.Background = New SolidColorBrush(System.Windows.Media.Colors.Yellow)
                        End If
                    End If
                Else
                    Label8.Background = NORMALCOLOR
                    If RECORDWARNING = True Then Frame6.Background = RECORDCOLOR
                    If COURSEWARNING = True Then
                        Text8.Text = BYTEBACKUP(0)
                        Text8.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
                        Text8.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    End If
                End If
                CASECOUNTER = TAGTIMER
            End If
        End If
        ' A message put up by MessageFlash is replaced by the saved label once six ticks (about
        ' 1.2 s) have passed since MessageStartTime.
        If MessageFlashOn = True Then
            If TAGTIMER >= MessageStartTime + 6 Then
                Label1.Text = OldMessage
                Label1.Background = OldMessageBack
                Label1.Foreground = OldMessageFore
                MessageFlashOn = False
                SPEAK("chord")
            End If
        End If
        ' Saves the current Label1 text and colours first so they can be restored, then shows
        ' Message and notes the start tick.
        If MessageFlash = True Then
            OldMessage = Label1.Text
            OldMessageBack = Label1.Background
            OldMessageFore = Label1.Foreground
            Label1.Text = Message
            Label1.Background = MessageBack
            Label1.Foreground = MessageFore
            MessageFlashOn = True
            MessageFlash = False
            Label1.Visibility = 0
            MessageStartTime = TAGTIMER
        End If
        SUBMESSAGE = "InitialiseTags.Timer1_Timer"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.Timer1_Timer "
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Although named for focus loss, it runs on every key release in the course box and is also
    ''' called directly at state 10. It works out a course number C and, when the box holds exactly
    ''' that number, replaces it with the course's "n  (name)" text.
    ''' </summary>
    Private Sub Text8_LostFocus() Handles Text8.KeyUp
        Dim TEXTSTRING As String
        Dim TEMPSTRING As String
        Dim C As Integer
        Dim POSITION As Integer
        Dim SP_position As Integer
        Dim STRINGPOSITION As Integer
        Dim RESULT As Integer
        Dim SPACEWARNING As Boolean = False
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        If Text8.IsEnabled = False Then Exit Sub  'Non editable course number

        ' Val reads only the leading number, so "3  (Long)" gives 3 and text starting with a
        ' letter gives 0.
        C = Val(Text8.Text)
        If (C < 0 Or C > 254) Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Only numbers between 1 and 254 or blank allowed.", MsgBoxStyle.Information, "COURSE NUMBER ERROR")
            TEXTSTRING = ""
            SPACEWARNING = True
        ElseIf C = 0 Then
            TEXTSTRING = ""
        ElseIf C > UBound(ShortCourseNames) Then
            TEXTSTRING = Text8.Text
            CURRENT_LINE = Text8.Text
            GetDelimitedText()      'Look for the course number plus name.
            If Len(BYTE0) > 1 Then C = Microsoft.VisualBasic.Left(BYTE0, Len(BYTE0) - 1) ' Get Number solely.
            If C > UBound(ShortCourseNames) Then
                C = 0
            End If
        Else
            TEXTSTRING = C.ToString
        End If
        If Text8.Text <> "" And TEXTSTRING = "0" Then
            MESSAGEACTIVE = True
            Reply = MsgBox("You must enter a numerical value.", MsgBoxStyle.Information, "COURSE NUMBER ERROR")
            TEXTSTRING = ""
            SPACEWARNING = True
        End If


        ' Only a bare number is expanded. Example: with five course lines, typing "3" gives
        ' TEXTSTRING "3", equal to the box, so it becomes ShortCourseNames(3) and the list is
        ' hidden; "3  (Long)" is left as typed.
        If Text8.Text = TEXTSTRING Then
            Text8.Text = ShortCourseNames(C)
            If Text8.Text <> "" Then Text1.Visibility = 1
        End If
        If (Option1.IsChecked = True Or Option4.IsChecked = True) _
            And SPACEWARNING = False Then DesiredTagCourse = Text8.Text
        If SPACEWARNING Then Text8.Focus()
        SUBMESSAGE = "InitialiseTags.Text8_LostFocus"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Text8_LostFocus"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Stops the timer and busy-waits so it restarts just after a whole second. Ticks are 100 ns,
    ''' so Ticks Mod 10000000 is the position within the current second and dividing by 100000 gives
    ''' hundredths. Example: called at 0.30 s, it waits past 0.50 s and then until 0.02 to 0.09 s
    ''' into the next second; values 3 to 9 are treated as 2 so a slow poll still ends the wait.
    ''' </summary>
    Private Sub Synchronise()
        Dim TRIGGER As Date
        Dim N1, N2 As Integer
        Dim LONGNUMBER As Long
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        Timer1.IsEnabled = False    ' shut off the transmission line first
        LONGNUMBER = Date.Now.Ticks
        N1 = LONGNUMBER Mod 10000000
        N2 = CInt(N1 / 100000)      ' now N2 is a number from 0 to 99.
        Do While N2 < 50        ' wait until time turns to a number between 50 and 99
            LONGNUMBER = Date.Now.Ticks
            N1 = LONGNUMBER Mod 10000000
            N2 = CInt(N1 / 100000)      ' now N2 is a number from 0 to 99.
        Loop
        Do Until N2 = 2
            LONGNUMBER = Date.Now.Ticks
            N1 = LONGNUMBER Mod 10000000
            N2 = CInt(N1 / 100000)      ' now N2 is a number from 0 to 99.
            If N2 > 2 And N2 < 10 Then N2 = 2
        Loop
        Timer1.IsEnabled = True
        EIGHTHSOFSECONDS = 0
        SUBMESSAGE = "InitialiseTags.Synchronise"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Synchronise"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Called with the serial receive buffer in SerialPortCode.BUFFER. Until the buffer ends in CR
    ''' LF the line is incomplete: the last two characters go to BYTE8 and the method returns,
    ''' leaving the buffer to grow.
    ''' </summary>
    Sub RXInterrupt()
        Dim BYTE_OUT As Byte
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        If Microsoft.VisualBasic.Right(SerialPortCode.BUFFER, 2) <> Chr(13) + Chr(10) Then
            BYTE8 = Microsoft.VisualBasic.Right(SerialPortCode.BUFFER, 2)
            If ROGAINE_ID.Label1.Visibility = 0 Then
                ' A "^" in the incoming data hides ROGAINE_ID.Label1 if it is showing.
                If InStr(1, SerialPortCode.BUFFER, "^", vbTextCompare) <> 0 Then
                    ROGAINE_ID.Label1.Visibility = 1
                End If
            End If
            Exit Sub
        End If
        ' Everything before the final CR LF becomes CURRENT_LINE, and the buffer is emptied before
        ' processing so new data starts a fresh line.
        CURRENT_LINE = Microsoft.VisualBasic.Left(SerialPortCode.BUFFER, Len(SerialPortCode.BUFFER) - 2)
        SerialPortCode.BUFFER = ""
        ProcessBuffer()                 ' Gets all full lines and takes action to build pages
        SUBMESSAGE = "InitialiseTags.RXInterrupt"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.TXRxInterrupt"
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' A left double-click in the course list copies the clicked line into the course box. The
    ''' caret position is used as a 1-based start for finding the CR that ends the line, then the
    ''' last LF before it marks the start.
    ''' </summary>
    Private Sub Text1_Double(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Text1.PreviewMouseDown
        Dim POSITION As Integer
        Dim TEXTSTRING As String
        Dim HITEString As String
        Dim length As String
        Dim SP_position As Integer
        Dim STRINGPOSITION As Integer
        Dim RESULT As Integer
        Dim STRING1 As String
        If e.LeftButton <> System.Windows.Input.MouseButtonState.Pressed Or e.ClickCount <> 2 Then Exit Sub  'shift checking
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        POSITION = Text1.SelectionStart
        If POSITION = 0 Then POSITION = 1
        length = Text1.Text
        ' A caret at or past the end of the text acts like the "Close" entry and leaves the course
        ' box unchanged.
        If POSITION >= Len(length) Then
            BYTE0 = "Close"
            STRING1 = Text8.Text
        Else
            RESULT = InStr(POSITION, length, Chr(13))
            ' Example: in "none" CR LF "2  (Short)" CR LF "Close", a caret at 8 finds the CR at
            ' 17; the text before it ends with an LF at 6, and Substring(6, 10) gives "2
            ' (Short)".
            HITEString = Microsoft.VisualBasic.Left(length, RESULT - 1)       ' This is the string up to the tab.
            SP_position = InStrRev(HITEString, Chr(10))
            STRING1 = HITEString.Substring(SP_position, RESULT - SP_position - 1)
            CURRENT_LINE = STRING1
            GetDelimitedText()
        End If
        ' "none" clears the course, "Close" leaves it, and any other line is copied into the
        ' course box whole.
        If BYTE0 = "none" Then
            Text8.Text = ""
        ElseIf BYTE0 = "Close" Then
        Else
            Text8.Text = STRING1
        End If
        Text1.Visibility = 1
        Text8.SelectionLength = 0
        SUBMESSAGE = "InitialiseTags.Text1_Double"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER: SUBMESSAGE = "InitialiseTags.Text8_Double"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Turning on tag sort switches to Read mode; the state machine then colours each tag by group
    ''' instead of logging it.
    ''' </summary>
    Private Sub MnuEnableTagSort_Click(sender As Object, e As EventArgs) Handles MnuEnableTagSort.Click
        Option2_Click()
    End Sub
    ''' <summary>
    ''' Order matters: reader messages FOUND, LOST and Connected are checked before data lines, so a
    ''' tag insertion or removal always resets the state machine whatever state it was in.
    ''' </summary>
    Private Sub ProcessBuffer()
        Dim K As Integer
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
REPROCESS:      ' sometimes the code returns here if the STATECOUNTER must be incremented immediately
        CURRENT_LINE = StripLeadingSpaces(CURRENT_LINE)
        If CURRENT_LINE = "" Then Exit Sub
        ' A new tag restarts the machine at state 10, which asks for the tag ID.
        If InStr(1, CURRENT_LINE, "FOUND", vbTextCompare) <> 0 Then
            TAGINSERTED = True
            STATECOUNTER = 10
            TagConnected()
        ElseIf InStr(1, CURRENT_LINE, "LOST", vbTextCompare) <> 0 Then
            TAGINSERTED = False
            ' A tag pulled out while waiting for removal (190) goes to 180, which resets the
            ' screen; pulled out at any other point, it goes to 200 and shows an error.
            If STATECOUNTER <> 190 Then
                STATECOUNTER = 200
            Else
                STATECOUNTER = 180      'Deliberately blanks the label 
            End If
            DONEXTINLOOP = False
            TagConnected()
        ElseIf InStr(1, CURRENT_LINE, "Connected", vbTextCompare) <> 0 Then
            ROGAINE_ID.Label1.Visibility = 1
            If INTERFACEFOUND = False Then SPEAK("Foundinterface")      'only speaks once during this run
            INTERFACEFOUND = True
            Delay(20)
            DONEXTINLOOP = False
            OUTPUT_LINE = "*T"
            SendLineLF()

        ElseIf TAGINSERTED = True Then      'Tag is in place.
            DONEXTINLOOP = False
            ' Data lines are ignored while the machine is idle at state 0.
            If STATECOUNTER = 0 Then GoTo 10
            TagConnected()

            ' A state that needs no reply sets DONEXTINLOOP, so the next state runs at once on the
            ' same line instead of waiting for more data.
            Do While DONEXTINLOOP = True        ' Sometimes more than one command needs to go out before the next reading.
                TagConnected()
            Loop
10:     End If

        SUBMESSAGE = "InitialiseTags.ProcessBuffer"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.ProcessBuffer"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' State machine for one tag, advanced once per reply line. Each labelled block reads the reply
    ''' to the previous command from CURRENT_LINE, sends the next command, and sets STATECOUNTER.
    ''' Read and verify normally run 10, 20, 30, 50, 70, 90; New Event and Restrict go 50, 60, 90,
    ''' with New Event passing through 35 and 40 first; 190 waits for removal, 180 resets and 200
    ''' shows an error. States not listed in the Select do nothing.
    ''' </summary>
    Private Sub TagConnected()
        Dim K, I, J, L, NUMBER, C As Integer
        Dim length, FORE1 As String
        Dim FLAG As Boolean
        Dim STRING1 As String = ""
        ' GOAROUND is Static so the retry count for state 60 survives between calls; state 10
        ' resets it for each new tag.
        Static GOAROUND As Integer
        Dim COLOR As String
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        If CInt(Text1.Visibility = 0) Then
            Text1.Visibility = 1
        End If
        If STATECOUNTER > 200 Then Exit Sub
        Select Case STATECOUNTER
            Case 10
                GoTo STCNT10
            Case 20
                GoTo STCNT20
            Case 30
                GoTo STCNT30
            Case 35
                GoTo STCNT35
            Case 40
                GoTo STCNT40
            Case 50
                GoTo STCNT50
            Case 60
                GoTo STCNT60
            Case 70
                GoTo STCNT70
            Case 80
                GoTo STCNT80
            Case 90
                GoTo STCNT90
            Case 180
                GoTo STCNT180
            Case 190
                GoTo NEXT14
            Case 200
                GoTo STCNT200
        End Select
        Exit Sub

' Tag found: loads the tag list into TAGRAMFILE with the missing-file message suppressed,
' normalises the course text, and asks the reader for the tag ID.
STCNT10:
        STATECOUNTER = 20       'This waits for a confirmation.
        KILLNOFILEMESSAGE = True
        ReadTagFile2RAM()
        KILLNOFILEMESSAGE = False
        GOAROUND = 0
        If Option1.IsChecked = True Then READFILEMESSAGE = "Starting a New TagNums.txt file."
        Label1.Height = 32
        Text8_LostFocus()       'To get rid of dont-care coarse numbers
        If Option1.IsChecked = True Or Option4.IsChecked = True Then
            Label1.Text = "  Programming Tag"
            Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Blue)
            Label1.Foreground = New SolidColorBrush(System.Windows.Media.Colors.White)
        ElseIf Option2.IsChecked = True Or Option3.IsChecked = True Then
            Label1.Text = "  Reading Tag"
            Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Blue)
            Label1.Foreground = New SolidColorBrush(System.Windows.Media.Colors.White)
        End If
        'COMPUTE THE ADDRESS TO LOAD THE TAG ID. 
        OUTPUT_LINE = "T9"
        SendLineLF()
        GoTo NEXT14
STCNT20:
        ' ReadTagID can switch the state to 200 on a bad reply, so the state is checked before the
        ' ID is used.
        ReadTagID()
        If STATECOUNTER = 200 Then Exit Sub
        Text3.Text = TAGIDALPHA
        ' Shows the hex ID padded to six digits, e.g. "1A2B" becomes "001A2B H"; a match in
        ' TeamNums then replaces it with the team number taken from the third tab field.
        Text4.Text = Microsoft.VisualBasic.Right("000000" + TAGID, 6) + " H"
        For I = 0 To UBound(TeamNums)
            If Microsoft.VisualBasic.Left(TeamNums(I), 5) = " " + TAGIDALPHA Then
                CURRENT_LINE = TeamNums(I)
                Strip1Tab()     ' Name
                Strip1Tab()
                Text4.Text = "Team " + BYTE0
                Exit For
            End If
        Next
        Frame5.Visibility = 0       ' This must make the race name, location, and date Visible.
        ' New Event adds the tag to TAGRAMFILE before END unless it is already listed above END,
        ' then writes the file. Example: header lines plus [" AAAB" tab, "END:", ""] and tag AAAC
        ' give [" AAAB" tab, " AAAC" tab, "END:", ""].
        If Option1.IsChecked = True Then
            'This will change the TagNums file, and write it out.
            TagMatch = False
            If NEWFILE = False And UBound(TAGRAMFILE) > 3 Then  'TAGRAMFILE has five lines at this stage 0,1,2,3 and x
                For I = 4 To UBound(TAGRAMFILE)
                    If Microsoft.VisualBasic.Left(TAGRAMFILE(I), 4) = "END:" Then
                        TAGRAMFILE(I) = " " + TAGIDALPHA + Chr(9)     ' add the Tag number to the ram file before the END line
                        ReDim Preserve TAGRAMFILE(I + 2)
                        TAGRAMFILE(I + 1) = "END:"
                        TAGRAMFILE(I + 2) = ""
                        Exit For
                    End If
                    If Microsoft.VisualBasic.Left(TAGRAMFILE(I), 5) = " " + TAGIDALPHA Then
                        TagMatch = True
                        Exit For
                    End If
                Next
            Else
                ' With no existing list, TAGRAMFILE is restarted with only this tag, after its
                ' header line at index 0.
                ReDim TAGRAMFILE(2)
                TAGRAMFILE(1) = " " + TAGIDALPHA + Chr(9)     '(first line contains the Tagnums header
                TAGRAMFILE(2) = ""
                Splash(2000, "Ding", READFILEMESSAGE)
            End If
            If TagMatch = False Then WriteTagSourceFile()
            TagMatch = False
        End If
        ' Preset warning text for the record count read next; the reader is asked for the count
        ' with "TF".
        LABELTEXT1 = "The Tag memory is not empty."
        OUTPUT_LINE = "TF"
        SendLineLF()
        STATECOUNTER = 30
        GoTo NEXT14


STCNT30:
        ' The state is moved on to 50 with chaining on, so Read and Verify go straight to state
        ' 50; New Event overrides this below.
        STATECOUNTER = 50
        DONEXTINLOOP = True
        ReadTagRecordCount()
        If STATECOUNTER = 200 Then Exit Sub ' This is a bad read. This resets state to 200
        ' The record count is the hex value of BYTE1 followed by BYTE2, e.g. "00" and "11" give
        ' 17, shown as "17 of 392".
        RECORDTEXT = Hex2Dec(BYTE1 + BYTE2).ToString
        Text5.Text = RECORDTEXT + " of 392"
        Text5.Visibility = 0
        Frame6.Visibility = 0
        RECORDWARNING = False
        ' In Verify mode any stored records mean the tag is not blank, so the record warning
        ' starts flashing.
        If Option3.IsChecked = True And RECORDTEXT <> "0" Then
            RECORDWARNING = True
            FLASHWARNING = True
        End If
        ' Tag sort: Text4 turns red unless the tag appears in TAGRAMFILE; then the first group
        ' containing the ID sets Text3 to that group's label and Text4 to a colour by group number
        ' (1 to 7), with group 8 and later grey and ending the search.
        If MnuEnableTagSort.IsChecked = True Then
            FORE1 = Text3.Text     ' tag number as text
            FLAG = False
            Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Red)

            For I = 4 To UBound(TAGRAMFILE)
                length = TAGRAMFILE(I)
                If Microsoft.VisualBasic.Left(length, 5) = " " + FORE1 Then
                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
                    Exit For
                End If
            Next I

            If UBound(TagGroups) > 0 Then
                For I = 1 To UBound(TagGroups)
                    CURRENT_LINE = Trim(TagGroups(I))
                    If Len(CURRENT_LINE) >= 4 Then
                        J = InStr(CURRENT_LINE, FORE1 + ",")
                        If J <> 0 And FLAG = False Then
                            ' this is a hit. Change the background
                            FLAG = True
                            Text3.Text = TagPaths(I)
                            Select Case I
                                Case 1
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Yellow)
                                Case 2
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
                                Case 3
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                                Case 4
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Magenta)
                                Case 5
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Pink)
                                Case 6
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Turquoise)
                                Case 7
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.Orange)
                                Case Else
                                    Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.LightGray)
                                    If Text3.Text = FORE1 Then
                                        'This says that the Tag is not in the TagRange.txt file, but has a CAUTIONARY colour.
                                        Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
                                    End If
                                    GoTo QUITTING
                            End Select
                        End If
                    End If
                Next I
QUITTING:
            End If
        End If

        ' New Event reads the first record with "T8" and waits for the reply in state 35 instead
        ' of chaining.
        If Option1.IsChecked = True Then        ' Option A.. ERASE AND READ record file.
            OUTPUT_LINE = "T8"       ' For edit this is just a reread
            STATECOUNTER = 35
            SendLineLF()
            DONEXTINLOOP = False
        End If
        GoTo NEXT14

STCNT35:        'READ THE FIRST RECORD SAVE FOR THE END AND CLEAR TO ENDECS
        ' Checks the record reply, then sends the write that sets the ECS area to FF bytes and
        ' waits for its "5A" reply in state 40.
        Check5A_and_SUM()
        STATECOUNTER = 40
        OUTPUT_LINE = "T607B0FFFFFFFF"      ' for clearing ECStimes in a break tag. 
        SendLineLF()
        GoTo NEXT14

STCNT40:

        ' Any reply not starting with "5A" is treated as a failed write.
        If Microsoft.VisualBasic.Left(Trim(CURRENT_LINE), 2) <> "5A" Then STATECOUNTER = 200
        If STATECOUNTER = 200 Then Exit Sub
        STATECOUNTER = 50
        DONEXTINLOOP = True
        GoTo NEXT14

STCNT50:
        DONEXTINLOOP = False
        ' New Event and Restrict write the course and wait in state 60; Read and Verify ask for
        ' the course byte at 07E0 and wait in state 70.
        If ADVANCEDLOADED = True Then
            If Option1.IsChecked = True Or Option4.IsChecked = True Then
                STATECOUNTER = 60
                'Erases the entire tag. This is a break tag and we erase to the last entry.
                LoadTagCourse()
                GoTo NEXT14
            Else        ' Otherwise I will erase below after writing the message.
                STATECOUNTER = 70
                E2ROMADDRESS = "07E0"
                OUTPUT_LINE = "TE" + E2ROMADDRESS        'This is the Tag course location
                SendLineLF()
                GoTo NEXT14
            End If
        End If
        ' Reached only when ADVANCEDLOADED is False; Verify then blanks the course box and checks
        ' in state 80 that no course is stored.
        DONEXTINLOOP = True
        STATECOUNTER = 90
        If Option3.IsChecked = True Then
            TEMPSTRING = Text8.Text
            Text8.Text = ""
            DONEXTINLOOP = False
            STATECOUNTER = 80
            E2ROMADDRESS = "07E0"
            OUTPUT_LINE = "TE" + E2ROMADDRESS        'This is the Tag course location
            SendLineLF()
            GoTo NEXT14
        End If
        GoTo NEXT14
' A failed course write is retried by sending the machine back to state 50 on the next reply line:
' the first and second failures retry, and the third leaves state 200 in place so the error is
' shown.
STCNT60:
        'This is for the advanced Tag. Check the correct 5A followed. 
        'keep clearing the tag until it is empty
        Check5A()
        If STATECOUNTER = 200 Then
            GOAROUND += 1
            If GOAROUND < 3 Then STATECOUNTER = 50 'This should go back to the loop checking for unprogrammed records.
            Exit Sub
        End If
        STATECOUNTER = 90
        DONEXTINLOOP = True     'This may be modified later to just read the course
        GoTo NEXT14

STCNT70:
        ' ReadTagCourse leaves the stored course in BYTERECORD(0) and sets 200 on a bad reply.
        ReadTagCourse()
        If STATECOUNTER = 200 Then Exit Sub
        If Option3.IsChecked = True Then
            ' Compares numerically after Val, so "3  (Long)" in the box matches a stored 3.
            If CInt(Val(BYTERECORD(0))).ToString <> CInt(Val(Text8.Text)).ToString Then     'allows for texts mixed with numbers
                BYTEBACKUP(0) = Text8.Text
                FLASHWARNING = True
                COURSEWARNING = True
                LABELTEXT2 = "Tag is programmed to Course number " & BYTERECORD(0) & "."
            End If
        End If
        ' In Read mode the stored course is shown by name when it is in the list, otherwise as
        ' "Course n"; e.g. course 7 with only five course lines shows "Course 7".
        If Option2.IsChecked = True Then
            Text8.Text = BYTERECORD(0)
            C = Val(Text8.Text)
            If C <> 0 Then
                If C > UBound(ShortCourseNames) Then
                    Text8.Text = "Course " + C.ToString
                Else
                    Text8.Text = ShortCourseNames(C)
                End If
            End If
            FLASHWARNING = False
        End If
        STATECOUNTER = 90
        DONEXTINLOOP = True     'This may be modified later to just read the course
        GoTo NEXT14

STCNT80:
        'This can confirm that the course number has been erased.
        ReadTagCourse()
        If STATECOUNTER = 200 Then Exit Sub
        ' Any non-empty course byte means the tag was not cleared, which raises the flashing
        ' course warning.
        If BYTERECORD(0) <> "" Then
            Text8.Text = TEMPSTRING
            LABELTEXT2 = "A course number, " + BYTERECORD(0) + ", is programmed in the Tag."
            FLASHWARNING = True
            COURSEWARNING = True
        End If
        STATECOUNTER = 90
        DONEXTINLOOP = True
        GoTo NEXT14
' Tag done: waits for removal in state 190 and lets the timer flash warnings; without a warning
' the reader gets "T104" and "T106" 50 ms apart and a ding plays; every tag is logged unless tag
' sort is on.
STCNT90:
        Label8.Text = LabelText
        DONEXTINLOOP = False
        STATECOUNTER = 190   'now ready for removal  
        TagFlashAllowed = True
        Label1.Text = "Remove Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Yellow)
        Label1.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
        If FLASHWARNING = False Then
            OUTPUT_LINE = "T104"
            SendLineLF()
            System.Threading.Thread.Sleep(50)
            OUTPUT_LINE = "T106"
            SendLineLF()
            SPEAK("ding")
        End If
        If MnuEnableTagSort.IsChecked = False Then
            AddToTagLog()
        End If
        GoTo NEXT14
' Reached from a LOST message while in state 190: puts back the idle screen, hides the read-out
' frames, restores the course text saved during a course warning and clears all warning flags
' before returning to state 0.
STCNT180:       'TAG REMOVED - - restart the system.
        Label1.Height = 32
        Label1.Text = "   Insert Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)
        TagFlashAllowed = False
        DONEXTINLOOP = False
        STATECOUNTER = 0
        Label1.Text = "   Insert Tag"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Lime)      'This is supposed to flash two lines alternately. Can ignore.
        Label8.Background = NORMALCOLOR
        Frame5.Visibility = 1
        Frame6.Visibility = 1
        If Option2.IsChecked = True And ADVANCEDLOADED = True Then Text8.Text = ""
        Label8.Visibility = 1
        Command1.Visibility = 0
        If COURSEWARNING = True Then
            Text8.Text = BYTEBACKUP(0)
            Text8.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
            Text8.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
        End If
        If RECORDWARNING = True Then Frame6.Background = RECORDCOLOR
        Text4.Background = New SolidColorBrush(System.Windows.Media.Colors.White)
        COURSEWARNING = False
        FLASHWARNING = False
        RECORDWARNING = False
        GoTo NEXT14

' Shows the error and moves to state 190, so removing the tag leads to the normal reset in state
' 180.
STCNT200:
        Label8.Text = LabelText ' E2 ROM faulty
        DONEXTINLOOP = False
        STATECOUNTER = 190       'now ready for removal  
        Label1.Text = "ERROR. Try again"
        Label1.Background = New SolidColorBrush(System.Windows.Media.Colors.Red)
        Label1.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
        TagFlashAllowed = False

NEXT14:
        SUBMESSAGE = "InitialiseTags.TagConnected"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.TagConnected"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Writes the course restriction: the number from the first field of the course text becomes
    ''' two hex characters, padded with a leading 0 (a one-digit result such as C becomes 0C); 0,
    ''' including a blank box, is written as FF, which the code treats as no restriction.
    ''' </summary>
    Private Sub LoadTagCourse()
        Dim TagCourse As Integer
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        CURRENT_LINE = Text8.Text
        GetDelimitedText()      'Look for the course number plus name.
        BYTE3 = CInt(Val(BYTE0)).ToString
        BYTE3 = Microsoft.VisualBasic.Right("00" + Dec2Hex(BYTE3), 2)
        If BYTE3 = "00" Then BYTE3 = "FF"
        BYTE0 = "FF"
        BYTE1 = "FF"
        BYTE2 = "FF"
        'BYTE3 = Course number in hex 00 to ff. To turn off use FF
        E2ROMADDRESS = "07EC"
        WriteTagE2ROM()
        SUBMESSAGE = "InitialiseTags.LoadTagCourse"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER: SUBMESSAGE = "InitialiseTags.LoadTagCourse"
        ADDtoLOG()
        Resume Next

    End Sub
    ''' <summary>
    ''' Builds "T6", then the 4-character address, then four 2-character bytes, e.g. "T607EC"
    ''' followed by "FFFFFF" and the course byte.
    ''' </summary>
    Private Sub WriteTagE2ROM()
        OUTPUT_LINE = "T6" + E2ROMADDRESS + BYTE0 + BYTE1 + BYTE2 + BYTE3         '(in the 7D0 page)
        SendLineLF()
    End Sub
    ''' <summary>
    ''' Appends one tab-separated line to TagLog: the tag ID with spaces removed, the action of the
    ''' checked option, "Now=" plus the current date and time, and the record text with spaces
    ''' removed; e.g. "    AJAX " in Read mode with "17 of 320" logs "AJAX", "Read", the time and
    ''' "17of320".
    ''' </summary>
    Private Sub AddToTagLog()
        Dim TEXTSTRING As String
        Dim NOW As String
        Dim TIMESTRING As String
        Dim LOGLINE As String
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        TEXTSTRING = Text3.Text
        TEXTSTRING = Replace(TEXTSTRING, " ", "")
        NOW = Text5.Text
        NOW = Replace(NOW, " ", "")
        LOGLINE = "No function"
        If Option1.IsChecked = True Then LOGLINE = "New"
        If Option2.IsChecked = True Then LOGLINE = "Read"
        If Option3.IsChecked = True Then LOGLINE = "Verify"
        If Option4.IsChecked = True Then LOGLINE = "Restrict"
        TIMESTRING = DateAndTime.Now
        LOGLINE = TEXTSTRING + Chr(9) + LOGLINE + Chr(9) + "Now=" + TIMESTRING + Chr(9) + NOW
        ReDim Preserve TagLog(UBound(TagLog) + 1)
        TagLog(UBound(TagLog)) = LOGLINE
        SUBMESSAGE = "InitialiseTags.AddToTagLog"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.AddToTagLog"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds the help text for combining and removing tag sets and puts it in TEXT_WINDOW, which
    ''' MnuHelp_Click creates first when no text window is showing.
    ''' </summary>
    Private Sub LoadHelpText()
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        HELPTEXT = Chr(13) + Chr(10) + "You can add tags from another Tag set to your event." + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "This may be required for major events, if you do not have enoug Tags. " + Chr(13) +
            Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "CAUTION - - Be absolutely sure that you actually have all the Tags in the " +
            "new Tagnums.txt file." + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "If you don't, the spreadsheet may assign Tags you don't have." + Chr(13) +
            Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "Also, be sure that the new Tags are ERASED!" + Chr(13) + Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "The safest way is to delete your own Tagnums.txt file, then create it again " +
            "from this Window by erasing all the Tags. (Click New Event.)" +
            " This automatically creates a reliable tagnums.txt, and ensures the Tags are erased." +
            Chr(13) + Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "Place the Tagnums.txt file from the other set into a convenient folder," +
            Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "perhaps under 'TeamData or 'Temp'. You cannot use your event folder because you will " +
            "over-write your own one.'" + Chr(13) + Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "You can choose to ADD to your Tagnums.txt file, or remove the ones " +
            "you may have already added." + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "You will be asked to find the other Tagnums.txt file from an " +
            "Explorer window." + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + "The rest is automatic." + Chr(13) + Chr(10) + Chr(13) + Chr(10)

        HELPTEXT = HELPTEXT + "Another good method is to use the TAGS to TEAMS window. Look at AUTO.." +
            "By reading Tags.. Help from that window." +
            "This erases the tags and adds them to Tagnums.txt as you allocate them." + Chr(13) + Chr(10) +
            Chr(13) + Chr(10) + Chr(13) + Chr(10)

        HELPTEXT = HELPTEXT + Chr(13) + Chr(10) + "You can also use the Punch Values Window to add Punchnums.txt from other sets." + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT + Chr(13) + Chr(10) + "See the TOOLS.. TOOLS Help Menu for help in sorting tags back into original sets." + Chr(13) + Chr(10)

        HELPTEXT = HELPTEXT + Chr(13) + Chr(10) + Chr(13) + Chr(10)
        HELPTEXT = HELPTEXT & ""

        TEXT_WINDOW.Text1.Text = HELPTEXT

        SUBMESSAGE = "InitialiseTags.LoadHelpText"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub

ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.LoadHelpText"
        ADDtoLOG()
        Resume Next
    End Sub
    Private Sub Text8_Lost(sender As Object, e As System.EventArgs) Handles Text8.LostFocus
    End Sub
    ''' <summary>
    ''' Shows the course list (Visibility 0) and rebuilds it on every left click in the course box.
    ''' </summary>
    Private Sub Text8_Clicked() Handles Text8.PreviewMouseLeftButtonUp
        Text1.Visibility = 0
        Text8_Click()
    End Sub
    ''' <summary>
    ''' Rebuilds the course list as "none", then one "n  (name)" line for each course from index 2,
    ''' then "Close", and refreshes ShortCourseNames to the same texts. The name is taken by a
    ''' second GetTabDelimitedText call on the line without its first character.
    ''' </summary>
    Private Sub Text8_Click()
        'This sub loads a list of the courses from Tag_Ids
        Dim NUMBER As Integer
        Dim STRG As String
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        Text1.Text = "none" + Chr(13) + Chr(10)
        For I = 2 To UBound(CourseNames)
            CURRENT_LINE = CourseNames(I)
            GetTabDelimitedText()
            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
            GetTabDelimitedText()       'Look for the name.
            Text1.Text = Text1.Text + I.ToString + "  (" + BYTE0 + ")" + Chr(13) + Chr(10)
            ShortCourseNames(I) = I.ToString + "  (" + BYTE0 + ")"
        Next I
        Text1.Text = Text1.Text + "Close" + Chr(13) + Chr(10)
        SUBMESSAGE = "InitialiseTags.Text8_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.Text8_Click"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs on every key release in the course box. Key code 6, Enter in WPF's Key enumeration,
    ''' hides the course list.
    ''' </summary>
    Private Sub Text8_Char(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Text8.KeyUp
        If ERRORTRAP Then On Error GoTo ERRORHANDLER
        KeyCode = e.Key

        If KeyCode = 6 Then
            Text1.Visibility = 1
        End If
        ' A number beyond the last course is replaced with the last course's number and line.
        If Val(Text8.Text) > UBound(CourseNames) Then Text8.Text = UBound(CourseNames).ToString + " " + CourseNames(UBound(CourseNames))

        ' Anything whose leading number is below 2, including text that does not start with a
        ' digit, is cleared.
        If (Val(Text8.Text) < 2) Then Text8.Text = ""  'Stop, for now.
        SUBMESSAGE = "InitialiseTags.Text8_Char"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
ERRORHANDLER:
        SUBMESSAGE = "InitialiseTags.Text8_Char"
        ADDtoLOG()
        Resume Next
    End Sub
    ''' <summary>
    ''' Closes any open window named WPFHelpMaster, then opens a new HelpMaster with "TagGeneral" as
    ''' its calling name and this window as its caller.
    ''' </summary>
    Private Sub MnuGeneralHelp_Click(sender As Object, e As EventArgs) Handles MnuGeneralHelp.Click
        Dim ctl As System.Windows.Window

        For Each ctl In System.Windows.Application.Current.Windows
            If ctl.Name = "WPFHelpMaster" Then ctl.Close()
        Next
        Dim HM As New HelpMaster
        HM.HelpCallingName = "TagGeneral"
        HM.HelpCallingForm = Me
        HM.Show()

    End Sub
End Class
