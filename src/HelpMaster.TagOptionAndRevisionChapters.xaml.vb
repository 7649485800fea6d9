Option Explicit On
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows.Forms

Partial Public Class HelpMaster
    Inherits System.Windows.Window


#Region "Help Text"
    ''' <summary>
    ''' Builds the text for the current page of the punch flash topic and shows it. Every topic
    ''' method below follows the same steps: set SUBMESSAGE, arm error trapping, set PageMax, clear
    ''' HelpMessage, pick the page, load and check.
    ''' </summary>
    Private Sub Flashes()
        ' SUBMESSAGE names this method. It is set on every call, so it holds this name whenever
        ' ADDtoLOG is reached from here.
        SUBMESSAGE = "HelpMaster.Flashes"
        ' When ERRORTRAP is true, a failing statement is skipped and the error stays in Err, to be
        ' checked at the end. When it is false, any error propagates to the caller, so the Err
        ' check below runs only if nothing failed.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is 1 here although a Case 2 exists, so this topic reports one page.
        PageMax = 1
        ' HelpMessage is Shared and each page appends to it, so it must be emptied first or the
        ' new page would follow the old text.
        HelpMessage = ""
        ' PageNum is read here but never set in this method, so the caller has to set it before
        ' the call. Its value picks exactly one Case, and any value that matches no label, such as
        ' 0 or 3, falls through to Case Else.
        Select Case PageNum
            ' Each page is a single expression of string literals joined with &. Each vbCrLf ends
            ' a display line, and each "  " literal before a vbCrLf adds a near-blank spacer line
            ' between paragraphs.
            Case 1
                ' Page 1 shows only the caption. Later pages add " Page n" after it, so page 1
                ' never shows a number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf & "  " & vbCrLf &
                "The Pre-event flash is a small punch flash emmitted about every 16 seconds, " & vbCrLf &
                "to confirm that the punch is working. It stops at the Reference Time. " & vbCrLf &
                "This flash is normally enabled (ON) but some users turn it off; " & vbCrLf &
                "particularly for urban events where attracting attention is undesirable. " & vbCrLf &
                 "  " & vbCrLf &
                 "The Post-event flash starts about 30 hours after the Reference Time,  " & vbCrLf &
                "and is brighter than the pre-event flash. " & vbCrLf &
                "Its purpose is to assist check-point collectors to find it in the dark. " & vbCrLf &
                "It is probably not needed but tells you that the punch is still working. " & vbCrLf &
                 "  " & vbCrLf &
                 "These options can also be chosen in the Event Setup Window. " & vbCrLf &
                 "  " & vbCrLf &
                 "  " & vbCrLf

            ' This page holds only a numbered header and blank lines.
            Case 2
                ' HelpMessage is empty at this point, so the leading HelpMessage & adds nothing.
                ' With PageNum 2 the header becomes a space, the caption, " Page 2", two spaces
                ' and a line break, because & turns the number into its text.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' For any page without a Case, the method leaves before LoadHelpBox. The box then
            ' keeps whatever it showed before, and no error check runs.
            Case Else
                ' By this point PageMax has already been set to 1 and HelpMessage has been
                ' emptied. A caller that reads them after this exit sees the new PageMax together
                ' with an empty message.
                Exit Sub
        End Select
        ' LoadHelpBox runs only after HelpMessage is complete for the chosen page.
        LoadHelpBox()
        ' This catches an error raised anywhere above while trapping was on, including inside
        ' LoadHelpBox.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the immediate timestamp topic, one page.
    ''' </summary>
    Private Sub Timestamps()
        ' The literal is "HelpMaster." followed by this method's name. A new topic built by
        ' copying this method needs its own literal, or its errors would be attributed to this
        ' topic.
        SUBMESSAGE = "HelpMaster.Timestamps"
        ' Once armed, On Error Resume Next stays in force for the rest of this method, including
        ' the call to LoadHelpBox. It ends when the method returns.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is written before the page is chosen, so it is set even when PageNum leads to
        ' Case Else.
        PageMax = 1
        ' Clearing here matters because every Case appends to HelpMessage instead of assigning it
        ' outright.
        HelpMessage = ""
        ' PageNum is compared with the Case labels in order and the first match runs. A PageNum of
        ' 3 or more matches no numbered label here.
        Select Case PageNum
            Case 1
                ' The storage figures in this text follow from its own numbers. With a 6-byte
                ' timestamp and a 2-byte tag record per reading, 4062 / (6 + 2) = 507.75, which
                ' gives ~507 readings.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "Immediate Timestamps controls the resolution of time recorded in the Punches " & vbCrLf &
                "but does not affect the 1 second resolution recorded in the tags. " & vbCrLf &
                "  " & vbCrLf &
                "By default, a timestamp is stored approximately every 8 minutes. " & vbCrLf &
                "  " & vbCrLf &
                "Resolution is therefore 8 minutes but increases to 1 second if you enable this checkbox. " & vbCrLf &
                "Its only use is if you want better accuracy in reading the punches after the event, " & vbCrLf &
                "not usually done or required. All the data is held in the Tag records anyway. " & vbCrLf &
                "  " & vbCrLf &
                "Using Immediate Timestamps requires more storage in the Punches. " & vbCrLf &
                "A Timestamp takes 6 bytes, and a single Tag record takes 2 bytes. " & vbCrLf &
                "There are 4062 bytes of storage available, which allows ~ 507 Tag readings " & vbCrLf &
                "with Immediate Timestamps, or ~ 1,935 Tag readings without. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 adds only the numbered header and four spacer lines, one more spacer line
            ' than page 2 of Flashes.
            Case 2
                ' The page number in the header comes from PageNum itself rather than from a
                ' literal. The same header line therefore reads " Page 2" here and would read "
                ' Page 3" on a third page.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Case Else covers every PageNum other than 1 and 2, including zero and negative
            ' values.
            Case Else
                ' Leaving here skips both LoadHelpBox and the Err check below.
                Exit Sub
        End Select
        ' LoadHelpBox takes no arguments, so the page text reaches it only through shared state
        ' such as HelpMessage. That is why it is called after the Select has filled that text.
        LoadHelpBox()
        ' ADDtoLOG also takes no arguments, so the only per-topic detail set before it in this
        ' method is SUBMESSAGE from the top.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the three-page course restriction topic for punches and tags.
    ''' </summary>
    Private Sub Restrictions()
        ' SUBMESSAGE is set before trapping is armed, the same order as Flashes and Timestamps.
        ' Only the two release-note topics reverse these two lines.
        SUBMESSAGE = "HelpMaster.Restrictions"
        ' With ERRORTRAP false no handler is set. An error in building the text or in LoadHelpBox
        ' then leaves this method at once, and the Err check at the end is never reached.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 3 matches Cases 1 to 3.
        PageMax = 3
        ' HelpMessage is emptied before the Select, so even a page that exits through Case Else
        ' leaves it blank.
        HelpMessage = ""
        ' PageNum 1, 2 and 3 each select a page. Any other value leaves without loading the box.
        Select Case PageNum
            ' Page 1 opens with the caption alone, so the first page of this three-page topic
            ' shows no page number.
            Case 1
                ' The example courses in this text are fixed literals and take no values from the
                ' event, so the page reads the same whatever courses are set up.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "Course restrictions allow you to assign punches to specifc courses. " & vbCrLf &
                "An example is where you have a 12 hour event, and a 3 hour one. " & vbCrLf &
                "You want to put extra checkpoints close to home for the 3 hour event, " & vbCrLf &
                "but you don't want the 12 hour people to use them. " & vbCrLf &
                "  " & vbCrLf &
                "You restrict all of the 12 hour punches to the 12 hour course, " & vbCrLf &
                "and all of the 12 hour tags to the 12 hour course. " & vbCrLf &
                "  " & vbCrLf &
                "An unrestricted Tag will score on ANY punch, so the 3 hour people " & vbCrLf &
                "can use all of the punches, and the 12 hours can only use theirs. " & vbCrLf &
                "If you don't want the 3 hr peole to use the 12 hr punches, " & vbCrLf &
                "you also need to restrict the 3 hr punches and the 3 hr tags to course 3hr. " & vbCrLf &
                 "  " & vbCrLf &
                 "  " & vbCrLf

            ' Page 2 starts with the numbered header. For PageNum 2 it shows the caption followed
            ' by " Page 2".
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "Unrestricted Tags will score on ANY punch, and unrestricted punches will score " & vbCrLf &
                "on ANY tag. It is only when the punch and the tag both have restrictions, " & vbCrLf &
                "that the restrictions must match to record on the tag. " & vbCrLf &
                "  " & vbCrLf &
                "Connecting a mis-matched tag and punch is indicated by the punch " & vbCrLf &
                "flashing three times, repeated at 2 second intervals. " & vbCrLf &
                "  " & vbCrLf &
                "Punches can be restricted to more than one course; up to 16. " & vbCrLf &
                "In the above example, a punch restricted to 12hr and 3hr  " & vbCrLf &
                "will work on both courses. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Page 3 is the last page, in line with the PageMax of 3 set above.
            Case 3
                ' Single quotes inside this double-quoted literal are plain characters and need no
                ' escaping. Only a double quote would have to be doubled.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "Restrictions can only be loaded if you are in 'New Event' mode, " & vbCrLf &
                "i.e. erasing and programming a Punch. " & vbCrLf &
                "Then click the 'Advanced' button, and check the 'Show course restrictions' box. " & vbCrLf &
                "  " & vbCrLf &
                "A list of your courses is shown, preceded by a number. " & vbCrLf &
                "(The number corresponds to the line number in TagReader_Options.txt) " & vbCrLf &
                "Enter the appropriate number in the single box shown. " & vbCrLf &
                "Another empty box will appear in case you need more restrictions.  " & vbCrLf &
                "  " & vbCrLf &
                "The restrictions MUST be visible when you program the punches, " & vbCrLf &
                "or they will not be loaded. " & vbCrLf &
                "They are not saved when you exit. " & vbCrLf &
                "  " & vbCrLf &
                "When you 'CONFIRM' a punch, any stored restrictions will be displayed. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Any PageNum above 3 or below 1 ends here without changing what the box shows.
            Case Else
                Exit Sub
        End Select
        ' This call is reached only after one of Cases 1 to 3 has filled HelpMessage.
        LoadHelpBox()
        ' Err.Number is nonzero only if a statement failed while trapping was on. ADDtoLOG is then
        ' called once even if several statements failed, because Err holds only the most recent
        ' error.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the three-page tag sort topic, covering TagRanges.txt by file path and by tag code.
    ''' </summary>
    Private Sub TagSortOnly()
        ' SUBMESSAGE gets this method's own name, which keeps errors logged from this topic apart
        ' from those of the other topics.
        SUBMESSAGE = "HelpMaster.TagSortOnly"
        ' Trapping is armed on each call, so ERRORTRAP is read again every time this topic is
        ' shown.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 3 matches Cases 1 to 3.
        PageMax = 3
        ' Each Case below appends to HelpMessage, so it has to start empty.
        HelpMessage = ""
        ' There are three pages: page 1 introduces the tool, page 2 covers ranges given by file
        ' path, and page 3 covers ranges given by tag codes.
        Select Case PageNum
            ' Page 1 has no page number, and its text ends by sending the reader on to page 2.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "You must 'Enable Tag sort' to use this tool. " & vbCrLf &
                "Normal warnings are disabled, although Time and Battery flashing remains. " & vbCrLf &
                "  " & vbCrLf &
                "It displays the Tag code and number of records stored, as usual. " & vbCrLf &
                "It is used to identify tags from different sets, using colours. " & vbCrLf &
                "  " & vbCrLf &
                "If a tag exists in your Tagnums.txt file,  " & vbCrLf &
                "the background of the Tag number remains white. " & vbCrLf &
                "If not, the background goes red by default, or a colour indicating a range. " & vbCrLf &
                "  " & vbCrLf &
                "If you create a file TagRanges.txt in your event folder, the background colour " & vbCrLf &
                "will change to another colour if the tag falls within a specified range. " & vbCrLf &
                "  " & vbCrLf &
                "See the next page for more details. " & vbCrLf &
                 "  " & vbCrLf &
                 "  " & vbCrLf

            ' The path in this text is an example shown to the reader. Backslashes in a VB string
            ' literal are ordinary characters and need no escaping.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "Each range is specified by a path to a Tagnums.txt file. " & vbCrLf &
                "The full path must be entered as a line in TagRanges.txt - for example, " & vbCrLf &
                "C:\Users\Public\Documents\RogaineEvents\Nevis2014\TagNums.txt " & vbCrLf &
                "  " & vbCrLf &
                "If a tag falls within one of the ranges, the background colour will change. " & vbCrLf &
                "There is a separate colour for each line of the TagRanges.txt file. " & vbCrLf &
                "The colour sequence is Yellow, Lime, Blue, Magenta, Pink, Turquoise, " & vbCrLf &
                "and Orange. Light Gray is used for all remaining ranges. " & vbCrLf &
                "  " & vbCrLf &
                "You can have up to seven paths to different Tagnums.txt files.  " & vbCrLf &
                "If a Tag is present in more than one range, only the first colour shows. " & vbCrLf &
                "  " & vbCrLf &
                "If the tag is in your Tagnums.txt file, the Range colour over-rides the white. " & vbCrLf &
                "  " & vbCrLf

            ' Page 3 is the final page, matching PageMax 3, and ends with two spacer lines.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "You can also specify a range by the Tag ID codes. " & vbCrLf &
                "  " & vbCrLf &
                "Each line in TagRanges.txt should contain the first and last tag codes " & vbCrLf &
                " of a range. Some example lines follow. " & vbCrLf &
                "AAGW-AZGZ " & vbCrLf &
                "AAEO  azEp " & vbCrLf &
                "  " & vbCrLf &
                "You can freely mix Tag ID ranges and Tagnums.txt paths in TagRanges.txt " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Case Else covers PageNum values outside 1 to 3.
            Case Else
                Exit Sub
        End Select
        ' This call is reached only after one of the three pages has been built.
        LoadHelpBox()
        ' The check runs after LoadHelpBox, so under trapping it also reports a failure inside
        ' that call.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the two-page topic on the ERASE TAGS options.
    ''' </summary>
    Private Sub TagOptions()
        ' SUBMESSAGE carries this topic's name for any error logged at the end of the method.
        SUBMESSAGE = "HelpMaster.TagOptions"
        ' Trapping depends on ERRORTRAP at the moment of the call. If it is false, errors escape
        ' to the caller instead of being logged here.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 2 matches Cases 1 and 2.
        PageMax = 2
        ' HelpMessage is cleared so the chosen page is not appended after the text of a page shown
        ' earlier.
        HelpMessage = ""
        ' PageNum 1 and 2 are the only pages here. A value of 3 or more exits through Case Else.
        Select Case PageNum
            ' Page 1 covers three of the options and page 2 covers the fourth, so the topic is
            ' split between its pages by option.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "The New Event option is the default when you start ERASE TAGS. " & vbCrLf &
                "This option erases all tag records, in preparation for a new event. " & vbCrLf &
                "  " & vbCrLf &
                "The 'Read Status' option does not alter the tags.  " & vbCrLf &
                "It displays the Tag number, and Team number if assigned in Tagnums.txt " & vbCrLf &
                "It also shows how many records are stored, and if the tag is  " & vbCrLf &
                "restricted to a course, it shows the course number. " & vbCrLf &
                "  " & vbCrLf &
                "The Verify Erasure option is similar to Read Status, except that there  " & vbCrLf &
                "is a warning flash if the Tag is not blank. " & vbCrLf &
                "There is a DING only if the tag is erased. " & vbCrLf &
                "  " & vbCrLf &
                "If there is a Course Restriction programmed in an empty Tag, " & vbCrLf &
                "you will still get a warning.  " & vbCrLf &
                "You can prevent this warning by entering the course number in the Course Restriction box. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 pads its text with six spacer lines after the last sentence.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "The Load Course Option is similar to New Event, but the tag is not erased. " & vbCrLf &
                "That means that any records stored on the tag remain unaltered. " & vbCrLf &
                "This option would not normally be required, as tags should be erased " & vbCrLf &
                "anyway, before an event, so the New Event option is best. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Any PageNum other than 1 or 2 ends the method here.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs only once HelpMessage holds page 1 or page 2.
        LoadHelpBox()
        ' Err.Number stays 0 unless a statement failed under On Error Resume Next.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the one-page course number topic.
    ''' </summary>
    Private Sub TagCourseNums()
        ' As in the other topics, SUBMESSAGE is set first so it already holds this name when the
        ' check inside Case 1 runs.
        SUBMESSAGE = "HelpMaster.TagCourseNums"
        ' Trapping covers the text building and the LoadHelpBox call, both of which sit inside
        ' Case 1 in this method.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 1 matches the single Case that carries text.
        PageMax = 1
        ' HelpMessage is cleared even though Case 1 then rebuilds it from scratch, the same step
        ' as in every other topic.
        HelpMessage = ""
        ' Only PageNum 1 leads to any output. Every other value goes to Case Else.
        Select Case PageNum
            ' Several literals on this page are long sentences with no vbCrLf inside them, so any
            ' wrapping of those lines is left to the help box.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "Course restrictions and course numbers are hardly ever used, and can generally be ignored. " & vbCrLf &
                "  " & vbCrLf &
                "Here is a brief explanation. " & vbCrLf &
                "Courses are created in EVENT SETUP, and are given names. The data is saved in a file called 'TagReader-Options.txt'. " & vbCrLf &
                "The Course 'numbers' used in this Window refer to the line numbers in 'TagReader-Options.txt'. " & vbCrLf &
                "  " & vbCrLf &
                "They are only used if you have several courses in your event, and you want to disable some Punches from working on Tags given to people on a specific Course. " & vbCrLf &
                "  " & vbCrLf &
                "See the next help item 'Restricting Tags to courses', or the PROGRAM PUNCHES.. ADVANCED - - Menu, for more information.   " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf
                ' Unlike the other topics, LoadHelpBox and the Err check sit inside Case 1. Only
                ' page 1 ever loads the box or logs from this method.
                LoadHelpBox()
                ' Because this check sits inside Case 1, it runs right after LoadHelpBox and
                ' before End Select. Control then reaches End Sub with nothing further to do.
                If Err.Number <> 0 Then ADDtoLOG()

            ' Any other page exits without touching the box, the same as the other topics.
            Case Else
                ' Nothing follows the Select in this method, so Exit Sub here and falling out of
                ' End Select end the method in the same way.
                Exit Sub
        End Select
    End Sub
    ''' <summary>
    ''' Builds the two-page topic on restricting tags to courses.
    ''' </summary>
    Private Sub TagRestrict()
        ' The topic name in SUBMESSAGE is this method's own name.
        SUBMESSAGE = "HelpMaster.TagRestrict"
        ' When trapping is on, the Err check at the end sees any failure in the text building or
        ' in LoadHelpBox.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 2 matches Cases 1 and 2.
        PageMax = 2
        ' Clearing before the Select keeps earlier text out of the new page.
        HelpMessage = ""
        ' PageNum 1 and 2 are the only pages, matching PageMax 2.
        Select Case PageNum
            ' Page 1 refers the reader to another menu. That reference is plain text and triggers
            ' nothing.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "Restricted Tags are used in conjunction with restricted punches. " & vbCrLf &
                "See the PROGRAM PUNCHES.. ADVANCED Menu for more information. " & vbCrLf &
                "  " & vbCrLf &
                "A Tag restricted to a course number will not register on a restricted Punch,unless the Punch is allocated to the same course as the tag. " & vbCrLf &
                "A restricted Tag will work on any un-restricted Punch. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 starts with the numbered header for PageNum 2.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "A Course Restriction can only be programmed from the New Event Option. " & vbCrLf &
                "  " & vbCrLf &
                "Click on the Course Restriction box, and a list is shownof the courses and their numbers.  " & vbCrLf &
                "Enter a number in the Course Restriction box, or double-click the course in the list. " & vbCrLf &
                "  " & vbCrLf &
                "Then you may program the Tags to be restricted. " & vbCrLf &
                "  " & vbCrLf &
                "A Course Restriction number is not saved when you quit ERASE TAGS.  " & vbCrLf &
                "  " & vbCrLf

            ' Values other than 1 or 2 leave without loading the box.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs only after page 1 or page 2 has been built.
        LoadHelpBox()
        ' If trapping was off and something failed, control never reaches this line.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the one-page topic on the Reference-Time-only punch option.
    ''' </summary>
    Private Sub PunchRefOnly()
        ' SUBMESSAGE is set before trapping is armed, the usual order for the non-release topics.
        SUBMESSAGE = "HelpMaster.PunchRefOnly"
        ' Under trapping, a failed concatenation leaves HelpMessage as it was and execution moves
        ' on to LoadHelpBox.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is 1, so this topic reports a single page.
        PageMax = 1
        ' HelpMessage starts empty so the page text is not appended to an earlier page.
        HelpMessage = ""
        ' PageNum 1 and 2 both have Cases here. Any other value exits.
        Select Case PageNum
            ' Page 1 carries all of this topic's text, with no page number in its header.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "This option is intended for software development and testing,and should not be enabled in normal usage. " & vbCrLf &
                "  " & vbCrLf &
                "It is the same as programming a Punch,in that it sets the clock and stores the Reference Time,but old stored records of Tag visits are not erased. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "Note that the Reference Time stored in the Punch is NOT used for scoring; " & vbCrLf &
                "it is used only as a safety check when re-confirming punches. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' This page holds only a numbered header and blank lines.
            Case 2
                ' Page 2 has the same bare layout as page 2 of Flashes: the caption, " Page 2" and
                ' three spacer lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Case Else covers PageNum values other than 1 and 2.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs after either page.
        LoadHelpBox()
        ' The log call happens only when Err holds an error from this call.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the three-page release notes for 4.9.13. Here error trapping is armed before
    ''' SUBMESSAGE is set, the reverse of the other topics.
    ''' </summary>
    Private Sub Rev4_9_13()
        ' Either order still sets SUBMESSAGE before any page text is built, and the only ADDtoLOG
        ' call in this method comes at the end.
        If ERRORTRAP Then On Error Resume Next
        ' SUBMESSAGE names this release-note topic for any error logged at the end.
        SUBMESSAGE = "HelpMaster.Rev4_9_13"
        ' PageMax 3 matches Cases 1 to 3.
        PageMax = 3
        ' Each Case appends to HelpMessage, so it is emptied first.
        HelpMessage = ""
        ' PageNum 1 to 3 select pages. Any other value exits.
        Select Case PageNum
            ' Like the first page of every other topic, page 1 shows the caption without a page
            ' number.
            Case 1
                ' Some literals here end in a space and & with no vbCrLf, so two source lines join
                ' into one display line. The first two literals form a single line of text.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "Version 4.9.13 onwards is written in VB.Net 2017, using Windows Presentation Foundation " &
                "(WPF) instead of Windows Forms. (Microsoft are continuing to develop WPF, but not WinForms.) " & vbCrLf &
                "  " & vbCrLf &
                "The translation from Winforms to WPF is complex, often without direct equivalents. This has " &
                "resulted in some exhaustive testing, which revealed a number of issues in the last version 3.2.1. " &
                "These issues have been addressed. " & vbCrLf &
                "  " & vbCrLf &
                "One advantage is that all windows are re-sizable to allow for higher screen resolutions (or failing vision) in the future. " & vbCrLf &
                "This can be done individually, or for all windows by selecting a 'SCREENMAG' factor from the main Window 'OPTIONS...  WINDOW SIZES...' menu." & vbCrLf &
                "  " & vbCrLf &
                "This Beta version 4.9.13 is a trial version, as there will probably be new bugs introcuced. " & vbCrLf &
                "Feedback on any issues would be appreciated. " & vbCrLf &
                "  " & vbCrLf &
                "Some Menus have been consolidated or simplified. " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 joins literals the same way as page 1, so literals that lack a vbCrLf run on
            ' into one display line, such as the four that describe the calendar window.
            Case 2
                ' This page starts with the caption alone, without " Page n", even though it is
                ' page 2.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                        "  " & vbCrLf &
                        "Errors in PRINTING, which caused incomplete, missing, or blank pages, have been fixed." & vbCrLf &
                        "Many irregularities in the 'EVENT SETUP' Window have been addressed. " & vbCrLf &
                        "The 'Elapsed time' value on tag printouts is now correct. " & vbCrLf &
                        "  " & vbCrLf &
                        "When setting dates and times, such as Event Reference, or Course start and " &
                        "finish times, a new calendar window opens, similar to a smart-phone '" &
                        "Alarm clock'. Times can be adjusted from this window as well as the familiar 'Hr' and " &
                        "'Min' buttons. " & vbCrLf &
                        "  " & vbCrLf &
                        "People on 'Duration-limited courses' can now have a tag read during a 'break' period, " &
                        "to see how long they have already been on-course. Previously this would lead to final " &
                        "scoring errors unless the Tag which was read, was the first to be scored." & vbCrLf &
                        "  " & vbCrLf &
                        "Printer settings (including margin size) are set from a new 'PRINTER SETTINGS' Window. " & vbCrLf &
                        "Separate setting can be saved for Tag printouts, ALL Results, Section Winners, and Category results. " & vbCrLf &
                        "Printer options are available from ReadTags, Results, and the Main Window Menu." & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf

            ' Page 3 returns to the numbered header.
            Case 3
                ' For PageNum 3 this header reads the caption, " Page 3", two spaces and a line
                ' break.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                            "  " & vbCrLf &
                            "The 'CLOCK CALIBRATION' procedure described in the manual for fine-tuning of Punch " &
                            "clocks now works. " & vbCrLf &
                            "This is not critical but might improve similarity between Punch times." & vbCrLf &
                            "  " & vbCrLf &
                            "  " & vbCrLf &
                            "  " & vbCrLf

            ' Values outside 1 to 3 end the method without loading the box.
            Case Else
                Exit Sub
        End Select
        ' This call is reached only after one of the three pages has been built.
        LoadHelpBox()
        ' Under trapping, this logs any failure from the page text or from LoadHelpBox.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the three-page release notes for 5.0.0. As in Rev4_9_13, error trapping is armed
    ''' before SUBMESSAGE is set.
    ''' </summary>
    Private Sub Rev5_0_0()
        ' Trapping is armed first here, but the ADDtoLOG call at the end still comes after
        ' SUBMESSAGE is set.
        If ERRORTRAP Then On Error Resume Next
        ' SUBMESSAGE gets this topic's name.
        SUBMESSAGE = "HelpMaster.Rev5_0_0"
        ' PageMax 3 matches Cases 1 to 3.
        PageMax = 3
        ' HelpMessage is cleared before the page is appended.
        HelpMessage = ""
        ' PageNum 1 to 3 select pages. Any other value exits through Case Else.
        Select Case PageNum
            ' The pages group the notes: new features on page 1, display and print formatting on
            ' page 2, and corrected bugs on page 3.
            Case 1
                ' Page 1 has no blank line between the caption and the first sentence.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                        "This is the released version of WPF Rogainescore. It has minor revisions from trials " &
                        "of the Beta version 4.9.13  The revisions are described here." & vbCrLf &
                        "  " & vbCrLf &
                        "NEW FEATURES:" & vbCrLf &
                        "Event Setup had the default time penalty for Duration courses set at 30. It is now set " &
                        "to the same value as the main course." & vbCrLf &
                        "  " & vbCrLf &
                        "The READTAGS SEARCH... function can look through Tag records for a given punch, derived " &
                        "from scored tag records. It now also reports teams who have had this punch added as a failed punch." & vbCrLf &
                        "  " & vbCrLf &
                        "A new feature is added, which keeps a record of the date/time when a Tag is first scored. " &
                        "The data is stored in a file called 'RawTagDate_Options.txt'." & vbCrLf &
                        "  " & vbCrLf &
                        "When an archived event is re-loaded, and ReadTags is opened, the Rawtags creation dates " &
                        "are changed back to their original values." & vbCrLf &
                        "This is a useful tool for reconstructing a previous event for software performance analysis " &
                        "(ie. debugging) as it allows tags to be re-scored in their original sequence." & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf

            ' Page 2 puts its section title directly after the header, with no spacer line between
            ' them.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                        "DISPLAY AND PRINT FORMATTING:" & vbCrLf &
                        "  " & vbCrLf &
                        "In Event Setup, a spurious word 'Information' appeared when Ref Time was saved. " & vbCrLf &
                        "  " & vbCrLf &
                        "The Display window (where TAG scores are shown) sometimes showed the incorrect Title at the top. " & vbCrLf &
                        "  " & vbCrLf &
                        "The formatting of a 'Grouped Punch' line in Tag scoring and Printouts did not align correctly " &
                        "with other lines. This is now consistent." & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf

            ' Page 3 ends with five spacer lines after its last note.
            Case 3
                ' This page starts with the caption alone, without " Page n", even though it is
                ' page 3.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                        "BUGS FOUND and corrected:" & vbCrLf &
                        "  " & vbCrLf &
                        "Inserting a Punch above a (blue line) already-inserted Punch in the SCORE window, inserted it " &
                        "incorrectly at the end of the Tag record." & vbCrLf &
                        "  " & vbCrLf &
                        "An error occurred when trying to open a saved archive, if the current event had not been saved." & vbCrLf &
                        "  " & vbCrLf &
                        "Editing a zero-record Rawtags file did not work." & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf &
                        "  " & vbCrLf

            ' Any PageNum outside 1 to 3 leaves here.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs once HelpMessage holds one of the three pages.
        LoadHelpBox()
        ' The Err check comes last, so it covers every step of this call.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds the rolling results topic. PageMax is 3 and Cases 1 to 3 carry text.
    ''' </summary>
    Private Sub RollingResults()
        ' SUBMESSAGE gets this topic's name before trapping is armed.
        SUBMESSAGE = "HelpMaster.RollingResults"
        ' When trapping is on, a failure in any step is held in Err for the check at the end.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 3 governs how many pages this topic reports. That holds even though a Case 4 is
        ' listed below.
        PageMax = 3
        ' HelpMessage is emptied so that each page starts fresh.
        HelpMessage = ""
        ' PageNum 1 to 3 build text and 4 matches an empty Case. Any other value exits.
        Select Case PageNum
            ' Page 1 describes the window and its update timing, with no page number in its
            ' header.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf &
                "You can open a Window which displays results as they are scored. " & vbCrLf &
                "The results are listed in Categories, but show the overall placing as well. " & vbCrLf &
                "  " & vbCrLf &
                "If you have a computer which has an external screen output (eg. VGA, HDMI)  " & vbCrLf &
                "the results can be shown on a compatible external screen Or projector. " & vbCrLf &
                "If your computer supports multiple screens, you can move this Window to the second screen. " & vbCrLf &
                "The Rolling Window can be re-sized to fit your needs, using normal Windows methods. " & vbCrLf &
                "  " & vbCrLf &
                "You can continue to score Tags, even if the window Is on your home screen. " & vbCrLf &
                "  " & vbCrLf &
                "The  'Results' display is up-dated after scrolling through existing results,  " & vbCrLf &
                "or after 30 seconds, whichever is slowest. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 starts with the numbered header and covers how to start the display and its
            ' settings.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "To start a results display, use the 'View...' Menu and click 'Show Rolling Results.'  " & vbCrLf &
                "You choose which Courses to display, and some settings which control the scrolling. " & vbCrLf &
                "You can show results by Category, or Overall (Default). " & vbCrLf &
                "  " & vbCrLf &
                "Adjust the number of lines displayed from the 'No. of Chars across screen'. " & vbCrLf &
                "A higher number makes the font size smaller, so more rows will show vertically. " & vbCrLf &
                "The screen is scrolled after an interval of time called TimeStep. " & vbCrLf &
                "The number of lines scrolled at each timestep is 'Number of Lines'. " & vbCrLf &
                "  " & vbCrLf &
                "These values are set and saved from the 'Show Rolling Results.' Menu " & vbCrLf &
                "which can also stop the Rolling Results. " & vbCrLf &
                "  " & vbCrLf &
                "NOTE: there may be a long re-scoring delay when first started. This is normal. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf


            ' Page 3 covers running a second copy of the program in the same event folder.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf &
                "You can continue to read Tags while the display is running, " & vbCrLf &
                "but for convenience, you can also run a separate instance of RogaineSCORE " & vbCrLf &
                "in the same event folder, which can be left unattended. " & vbCrLf &
                "  " & vbCrLf &
                "Make a copy of RogaineSCORE in your event folder.  " & vbCrLf &
                "You should change its name; perhaps 'RogaineSCORE1.exe' " & vbCrLf &
                "Start it, do not connect to a reader, and set up Rolling Results. " & vbCrLf &
                "  " & vbCrLf &
                "The main scoring program can then be opened, closed, and re-opened, " & vbCrLf &
                "witout affecting the Rolling Results display. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf

            ' Case 4 has no statements. PageNum 4 matches it, does nothing and carries on past End
            ' Select, so LoadHelpBox runs with HelpMessage still empty instead of exiting as Case
            ' Else would.
            Case 4

            ' Case 4 catches the value 4 first, so Case Else here covers PageNum values other than
            ' 1 to 4.
            Case Else
                Exit Sub
        End Select
        ' This call is reached from Cases 1 to 4. When it comes from Case 4, the message it works
        ' from is the empty string set above.
        LoadHelpBox()
        ' The log call runs only when Err holds an error raised during this call.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    ''' <summary>
    ''' Builds a three-page topic whose pages hold only the caption, the page header on pages 2 and
    ''' 3, and blank lines. Its steps match the other topics.
    ''' </summary>
    Private Sub Helpexample()
        ' SUBMESSAGE gets this method's name, following the same first step as the real topics.
        SUBMESSAGE = "HelpMaster.Helpexample"
        ' Trapping is armed in the same way as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax 3 matches Cases 1 to 3.
        PageMax = 3
        ' HelpMessage is cleared before the Select, as everywhere else.
        HelpMessage = ""
        ' PageNum 1 to 3 select pages. Other values exit.
        Select Case PageNum
            Case 1
                ' Each page here is a caption or header followed by eleven spacer lines, so the
                ' text can be filled in without changing the steps around it.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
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
                "  " & vbCrLf

            Case 2
                ' Page 2 carries the numbered header followed by eleven spacer lines.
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
                "  " & vbCrLf

            Case 3
                ' Page 3 follows the same header-plus-spacers layout as page 2.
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
                "  " & vbCrLf

            ' Any other PageNum ends the method without loading the box.
            Case Else
                Exit Sub
        End Select
        ' LoadHelpBox runs after one of the three pages has been built.
        LoadHelpBox()
        ' The Err check closes the method in the same way as in the other topics.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


#End Region

End Class
