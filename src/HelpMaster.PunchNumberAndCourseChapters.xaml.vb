Option Explicit On
Option Strict On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Automation
Imports System.Windows.Input
Imports System.Drawing.Color

Partial Public Class HelpMaster
    Inherits Window

    ''' <summary>
    ''' Help on the punch list editor and the seven punch statuses, over six pages. A PageNum
    ''' outside 1 to 6 returns without building any text or touching the help box.
    ''' </summary>
    Private Sub PunchNums1()
        ' SUBMESSAGE is set as the very first step, so it already names this routine when any
        ' later statement fails and the error reaches ADDtoLOG.
        SUBMESSAGE = "HelpMaster.PunchNums1"
        ' Errors are only skipped when ERRORTRAP is True. Otherwise an exception while building or
        ' loading the page goes straight to the caller, and the Err check at the end only runs
        ' after a clean pass.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is set before the page switch, so it is right for this topic even when PageNum
        ' is out of range and the routine leaves early.
        PageMax = 6
        ' Clearing first keeps text from the previous page or topic out of this one. The
        ' HelpMessage & ... form below therefore always starts from empty.
        HelpMessage = ""

        ' PageNum is matched against the listed pages only. Zero, negative or larger values all
        ' fall to Case Else.
        Select Case PageNum
            ' Page 1 names all seven statuses on one line. Pages 2 to 6 then take them up in that
            ' order: BRIEF on 2, START and DEPART on 3, FINISH and TEST on 4, GROUP on 5 and LAP
            ' on 6. This page ends with two blank-line pieces of padding.
            Case 1
                ' Page 1 is titled with a space and HelpCaption alone. Later pages add " Page ",
                ' the number and two spaces, so page 2 of a caption C reads " C Page 2  ".
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "This is the most common use of this window. " & vbCrLf &
                "  " & vbCrLf & "The line in the middle of the window shows the Punch you are " &
                "editing. You cannot edit greyed boxes. " & vbCrLf &
                "You can scroll through the punch list with the mouse scrollwheel, or by using" &
                "the scrollbar on the left, or by clicking above or below the displayed line. " & vbCrLf &
                "  " & vbCrLf &
                "There are four parameters for each Punch; ID code, Punch name, score value, and STATUS. " & vbCrLf &
                "The first three punch parameters (ID code, Punch name, and score value) " &
                "are not usually altered.  " & vbCrLf & "The fourth parameter is for any particular " &
                "STATUS assigned to that punch.It is usually blank. " & vbCrLf &
                "  " & vbCrLf &
                "A Punch can have a STATUS of BRIEF, START, DEPART, FINISH, TEST, GROUP, LAP. " & vbCrLf &
                "You MUST have one or more FINISH Punches, and you should have a few BRIEF Punches. " & vbCrLf &
                "See the next page for more details. " & vbCrLf &
                "  " & vbCrLf &
                "Use the up-and-down arrows beside the STATUS box to scroll through the options. " &
                "You can also type the first letter of the Status you want, directly into the box. " & vbCrLf &
                "  " & vbCrLf &
                "(Note that any punch with a STATUS will not add to the score of a tag." &
                "DO NOT change the punch value.) " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 2 covers BRIEF alone, the first status in page 1's list, and ends with two
            ' blank lines as page 1 does.
            Case 2
                ' The & operator turns PageNum into its digits as it joins it into the title, so
                ' no formatting call is needed for the page number.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "BRIEF status means the punch will be used for activating Tags in " &
                "the minutes" & "before the start. Without this, the tags lose the first several checkpoints. " & vbCrLf &
                "You will want several BRIEF punches. If you open the READ PUNCHES window " & vbCrLf &
                "and read ALL the BRIEF punches before starting, you get a list of missed tags. " & vbCrLf &
                "  " & vbCrLf & "If you don't use a BRIEF punch, you can fix this at scoring, by clicking the menu " & vbCrLf &
                "'BRIEF Punch... Allow BRIEF at tag start'. However - expect trouble - " & vbCrLf &
                "- if tags are not erased you must manually brief each Tag after scoring. " & vbCrLf &
                "  " & vbCrLf & "Using a BRIEF punch ensures that teams do not sneak out on the course early, " & vbCrLf &
                "to get an advantage. (Cheating -). It also protects against un-erased tags. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 3 pairs START with DEPART, since the sequence it describes uses both of them
            ' with FINISH. It ends with a single blank line rather than two.
            Case 3
                ' The title uses the same pattern as page 2, so for caption C this text begins ' C
                ' Page 3  ' followed by a blank line.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "START and DEPART punches are only required if you have" &
                "a duration-limited course such as 15 hours in a 24 hour period. " & vbCrLf &
                "For these courses, the time spent on course is the time between a START" &
                "and a FINISH punch plus times between DEPART and FINISH punches. " & vbCrLf &
                "  " & vbCrLf &
                "Thus someone can start an hour or two after the course opens,and use a START punch. " &
                "When they return, they use a FINISH punch. " & vbCrLf &
                "  " & vbCrLf &
                "If they resume on the course, use a DEPART punch as they leave, " & vbCrLf &
                "and again, a FINISH when they return. This can be repeated. " & vbCrLf &
                "The sequenct is START -FINISH - DEPART -FINISH -DEPART -FINISH etc. " & vbCrLf &
                "  " & vbCrLf &
                "If they leave at the course start time, you do not need to use a START punch - " & vbCrLf &
                "- the course start time is the default. " & vbCrLf &
                "  " & vbCrLf
            ' Page 4 joins FINISH with TEST, the two statuses that page 1 lists after DEPART.
            Case 4
                ' For caption C the title reads ' C Page 4  '. Everything after it is fixed
                ' wording that depends on no field.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "FINISH punches are essential. " & vbCrLf &
                "These register the time that each Tag finishes the course. " & vbCrLf &
                "People can resume the course after using a finish punch but must use one again " & vbCrLf &
                "when they return. You do not need a DEPART punch for normal courses. " & vbCrLf &
                "  " & vbCrLf & "NOTE: Since finish time can be critical, you need to " &
                "re-confirm " & vbCrLf & "the FINISH punches on event day, from the PROGRAM PUNCHES button. " & vbCrLf &
                "This will show if the punch clock is in error, and allows you to correct it. " &
                "Thus all the FINISH punches are synchronised. " & vbCrLf &
                "  " & vbCrLf & "A TEST punch does nothing that affects scoring. It can be used at any time " & vbCrLf &
                "as a demonstration to show people how the tag/punch connection works. " & vbCrLf &
                "  " & vbCrLf

            ' Page 5 covers GROUP, the only status whose text refers to a second punch number
            ' entered beside it.
            Case 5
                ' Only HelpCaption and PageNum vary in this text. The punch numbers 21 and 67 are
                ' part of the fixed wording.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "GROUP- status is used when you expect a crowded checkpoint," &
                "and you want to hang more than one punch. " & vbCrLf &
                "  " & vbCrLf & "For example, if you have a punch number 21, you can hang " &
                "another unused punch at that point. " & vbCrLf &
                "  " & vbCrLf & "Choose the second punch, eg. 67, select GROUP_ status for 67, " &
                "and a white box opens on the right side. Enter 21 in the box. " & vbCrLf &
                "  " & vbCrLf & "NOTE. If you have another punch set, hang the other 21 punch " &
                "without grouping. " & vbCrLf & "(Make sure that the two punchnums.txt files are combined. " &
                "See the FUNCTION...OTHER Punch sets... menu.)   " & vbCrLf &
                "  " & vbCrLf

            ' This page's title line leaves out the page number, unlike pages 2 to 5.
            Case 6
                ' With PageNum left out, page 6's first line is the same as page 1's: for caption
                ' C it reads ' C' and then the line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "LAP punches are used to re-enable checkpoints. " & vbCrLf &
                "You may have a mountain bike course with several laps which can be re-used. " & vbCrLf &
                "  " & vbCrLf & "On each lap you may have a punch at mid-point with a score value " &
                "reflecting the length or difficulty of the lap. " & vbCrLf &
                "  " & vbCrLf & "When people finish any lap, they use a LAP punch at the start-finish area, " &
                "which will enable them to do that lap again and get more points. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Leaving here skips LoadHelpBox, so the box keeps whatever it showed before, and the
            ' cleared HelpMessage is never loaded.
            Case Else
                ' PageMax keeps the 6 assigned before the Select even on this path, where no page
                ' text is built.
                Exit Sub
        End Select
        ' LoadHelpBox only runs once a page's text has been fully assembled, one call per page
        ' shown.
        Call LoadHelpBox()
        ' With the trap armed, any error above has been stepped over. A non-zero Err.Number here
        ' hands it to ADDtoLOG rather than letting it stop the window.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on changing a punch's score value, one page. It follows the same clear, select, load
    ''' and log steps as PunchNums1.
    ''' </summary>
    Private Sub PunchNums2()
        ' Each topic overwrites SUBMESSAGE with its own name, so from here on it no longer holds
        ' the name of the topic shown before.
        SUBMESSAGE = "HelpMaster.PunchNums2"
        ' The trap covers only statements in this routine, and only if ERRORTRAP is True at the
        ' moment this line runs.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is set before the switch, as in PunchNums1.
        PageMax = 1
        ' HelpMessage is emptied before the Select, so a PageNum that reaches Case Else leaves it
        ' as an empty string.
        HelpMessage = ""

        ' PageNum is tested against 1, 2 and 3 here, while the PageMax set above is 1.
        Select Case PageNum
            ' Page 1 is the only page in this topic with body text.
            Case 1
                ' This page-1 title has no page number, so for caption C the text opens with ' C'
                ' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "CLick on the FUNCTION... EDIT PUNCH VALUES Menu to change the " &
                "score value of a punch. " & vbCrLf & "This allows you to change the points value of any punch. " & vbCrLf &
                "  " & vbCrLf & "You should not normally do this, but you might decide to after the " &
                "punches are placed on course. " & vbCrLf &
                "  " & vbCrLf & "An example might be a punch labelled '35' but you want it to be worth 50 points. " & vbCrLf &
                "Change the score value of '35' to 50 points, but make sure that the map shows the punch as " &
                "'53' or '55', for example, to indicate its new score value. Your competitors must be told that " &
                "the label on the punch does NOT match the name on the map, so that they do not assume that " &
                "they are lost when they visit the punch. " & vbCrLf &
                "  " & vbCrLf & "TAKE CARE if changing point values. Remember that the competitors expect the " &
                "punch name on the map to indicate its score, and also that the name on the map is " &
                "the same as the label on the punch. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 2 lies beyond the PageMax of 1 set above. Its text is only the unnumbered title
            ' line and three blank lines.
            Case 2
                ' This title also has no page number, so its first line reads exactly like page
                ' 1's.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf

            ' Case 3 has no statements. For PageNum 3, HelpMessage stays the empty string set
            ' above, and execution still goes on to LoadHelpBox and the Err check.
            Case 3

            ' Values other than 1, 2 and 3, such as 0 or 4, come here.
            Case Else
                ' Returning here skips both LoadHelpBox and the Err check, with PageMax already
                ' set to 1.
                Exit Sub
        End Select
        ' Loading and the error check run after the switch for every matched case.
        Call LoadHelpBox()
        ' This check is reached only for pages 1 to 3, because Case Else has already returned for
        ' any other number.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on renaming a punch (its CPNUM), one page. Here LoadHelpBox and the Err check sit
    ''' inside Case 1. Any other PageNum falls to the empty Case Else and does nothing, which has
    ''' the same effect as the Exit Sub used in the other topics.
    ''' </summary>
    Private Sub PunchNums3()
        ' The name is stored first, as in the other topics, so it is in place before any statement
        ' that could fail.
        SUBMESSAGE = "HelpMaster.PunchNums3"
        ' When ERRORTRAP is False, no handler is set, and an error in the concatenation or in
        ' LoadHelpBox passes to the caller.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is 1 and only Case 1 below builds text, so this topic has a single page.
        PageMax = 1
        ' HelpMessage is emptied even for pages this routine does not show, so such a page leaves
        ' it as an empty string.
        HelpMessage = ""
        ' Only page 1 is handled. Every other PageNum, including 0 and negative values, goes to
        ' the empty Case Else.
        Select Case PageNum
            ' For caption C the first line here reads ' C Page 1  ', using the pattern that other
            ' topics keep for pages 2 and up.
            Case 1
                ' This page-1 title carries the page number, unlike the page-1 titles of the other
                ' topics.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "Cick ADD NEW PUNCHES, CHANGE PUNCH NAME etc.  - from the Function menu. " & vbCrLf &
                "The NAME is the checkpoint number, CPNUM. This is sometimes referred to as the " &
                "punch Label. " & vbCrLf &
                "  " & vbCrLf & "Beware of doing this. It is normally used only for maintaining punch sets, " &
                "if new labels are used. " & vbCrLf &
                "Remember that the name (or punch number) is normally written on the outside of " &
                "a punch, and the name you give it here should match that label. " & vbCrLf &
                "  " & vbCrLf & "If you need to change the scoring value of the punch, see the help " &
                "for 'Altering a Punch SCORE value'; do not change its CPNUM. " & vbCrLf &
                "  " & vbCrLf & "Do not change the NAME unless you have the punch to hand, and can physically " &
                "put a new label on it. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

                ' Because loading sits inside this case, errors are only checked and logged when
                ' page 1 is shown.
                Call LoadHelpBox()
                ' Err is tested right after LoadHelpBox within this case. With the trap armed, an
                ' error from either the string build or the load is handed on here.
                If Err.Number <> 0 Then Call ADDtoLOG()

            ' This branch is empty: HelpMessage stays cleared, and neither LoadHelpBox nor
            ' ADDtoLOG is called.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Help on building Punchnums.txt, in three pages: adding punches from the reader, deleting or
    ''' typing in a punch, and combining other punch sets.
    ''' </summary>
    Private Sub PunchNums4()
        ' SUBMESSAGE is set before the trap, PageMax and HelpMessage, the same order every topic
        ' in this class follows.
        SUBMESSAGE = "HelpMaster.PunchNums4"
        ' With the trap armed, a failing statement is stepped over and the routine carries on, so
        ' a page can still be loaded after an error.
        If ERRORTRAP Then On Error Resume Next
        ' Three pages, matching Cases 1 to 3 below.
        PageMax = 3
        ' Emptied so that each of the three pages below builds its text from an empty start.
        HelpMessage = ""
        ' Pages 1 to 3 each describe a different way to add to or trim the punch list. Zero,
        ' negative values and 4 upward go to Case Else.
        Select Case PageNum
            ' Page 1 covers adding punches that are at hand by inserting them in the Reader.
            Case 1
                ' This title has no page number, so for caption C the text starts ' C' and then a
                ' line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "Creating Punchnums.txt files - " & vbCrLf &
                "  " & vbCrLf & "If you have new punches to add to Punchnums.txt, or if you " &
                "are creating a new file from scratch, follow this procedure. " & vbCrLf &
                "  " & vbCrLf & "Click FUNCTION... ADD NEW PUNCHES etc.  " & vbCrLf &
                "  " & vbCrLf & "Insert each new punch into the Reader. A new line forms, with " &
                "the Punch ID code displayed. " & vbCrLf & "You can remove the punch. The line remains active. " &
                "Enter the CP number. " & vbCrLf &
                "  " & vbCrLf & "The points value will be automatically assigned when you scroll away " &
                "or insert another punch. " & vbCrLf &
                "  " & vbCrLf & "You can enter your own points value if you wish.  " & vbCrLf &
                "  " & vbCrLf
            ' Page 2 covers deleting a punch and typing in a punch that is not at hand.
            Case 2
                ' For caption C the title reads ' C Page 2  '. The remark about three-letter
                ' upper-case codes describes the editor, and nothing here checks it.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "To DELETE a punch, you must first click the ADD New PUNCHES etc. menu. " & vbCrLf &
                "This enables the  'DELETE this Punch'  menu, which will delete the active punch. " & vbCrLf &
                "CAUTION - You cannot undo the delete. If you made a mistake, you need to 'Add' " &
                "the punch again. " & vbCrLf &
                "  " & vbCrLf & "You can also type 'delete' into the CPNUM box. " & vbCrLf &
                "  " & vbCrLf & "ADDING a punch WHEN YOU DO NOT HAVE THE PUNCH. " & vbCrLf &
                "If you scroll down to the very bottom line of the Punchnums list, an empty line appears. " &
                "The ID code box (CPID) has a white back-ground instead of Grey. " &
                "This means you can type directly into this box. " & vbCrLf &
                "Type in the three-letter ID code of your new punch. " &
                "It changes to upper-case, and is limited to 3 letters. " & vbCrLf &
                "When entered, you can then edit the CPNum box and the score. " &
                "You need to scroll up then down to create a new blank line. " & vbCrLf &
                "  " & vbCrLf &
                "  " & vbCrLf
            ' Page 3, the last allowed by PageMax, covers combining other punch sets through
            ' PunchRanges.txt.
            Case 3
                ' The example path is fixed wording. Nothing in this routine reads or checks the
                ' file it names.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "You can add punches from other punch sets, by combining their PunchNums.txt files.  " & vbCrLf &
                "Each PunchNum.txt file must be located in its own folder, separate from your event folder. " &
                "(They could be sub-folders which you create under your event folder, for example.) " & vbCrLf &
                "  " & vbCrLf & "Then in your event folder, you must create a text file called 'PunchRanges.txt', and in this file " &
                "you must have a line for each subfolder.  " & vbCrLf & "Each line must be the complete path " &
                "to each PunchNUms.txt file you wish to add. For example,  " & vbCrLf &
                "  " & vbCrLf & "C:\Users\Public\Documents\RogaineEVENTS\AusChamps\PunchesFromLANLENOR\PunchNums.txt " &
                vbCrLf &
                "  " & vbCrLf & "Then use the Menu 'FUNCTION... Other Punch sets... ADDING to your set'.  " & vbCrLf &
                "There is also additional help available from that Menu.  " & vbCrLf &
                "  " & vbCrLf
            ' Any PageNum other than 1, 2 or 3 lands here.
            Case Else
                ' Leaving here skips both LoadHelpBox and the Err check, with PageMax already set
                ' to 3.
                Exit Sub
        End Select
        ' Reached only for pages 1 to 3; Case Else has already returned for anything else.
        Call LoadHelpBox()
        ' With the trap armed, a non-zero Err.Number left by the build or the load is passed to
        ' ADDtoLOG before the routine returns.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on creating Tagnums.txt, one page. As in PunchNums3, the load and the Err check sit
    ''' inside Case 1 and any other page does nothing.
    ''' </summary>
    Private Sub NewTags()
        ' The name goes first, so it is in place for any error that follows.
        SUBMESSAGE = "HelpMaster.NewTags"
        ' Arming the trap here affects only the statements of NewTags itself.
        If ERRORTRAP Then On Error Resume Next
        ' The topic has one page, and only Case 1 below builds text.
        PageMax = 1
        ' Starting empty means any PageNum other than 1 leaves HelpMessage as an empty string.
        HelpMessage = ""
        ' Only 1 is matched. Every other value goes to Case Else, which holds no statements.
        Select Case PageNum
            ' Page 1 covers adding tags to Tagnums.txt as they are erased.
            Case 1
                ' For caption C the text opens ' C' and a line break, followed by the fixed body
                ' and five blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "Creating Tagnus.txt files -  " & vbCrLf &
                "  " & vbCrLf & "Click the 'ERASE TAGS' button to open the Erase Tags window. " & vbCrLf &
                "By default, it is set to erase each tag connected to the reader. " & vbCrLf &
                "  " & vbCrLf & "As you erase each tag, it will be added to the Tagnums.txt file automatically. " &
                vbCrLf &
                "  " & vbCrLf & "Alternatively, Tags can be added and erased from the TAGS to TEAMS window, " & vbCrLf &
                "if you are assigning Tags by reading them. Create a Spreadsheet Link first.  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf
                ' Errors are only checked here when page 1 is shown.
                Call LoadHelpBox()
                ' A non-zero Err.Number here comes from the page build or from LoadHelpBox, and it
                ' is passed to ADDtoLOG.
                If Err.Number <> 0 Then Call ADDtoLOG()
            ' Nothing happens here: HelpMessage stays empty, and neither LoadHelpBox nor ADDtoLOG
            ' is called.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Help on creating Punchnums.txt starting from the PunchValues window, with PageMax set to 1.
    ''' </summary>
    Private Sub NewPunches()
        ' Stored first, in the same order as every other topic in this class.
        SUBMESSAGE = "HelpMaster.NewPunches"
        ' Armed only when ERRORTRAP is True. Otherwise errors from the build or the load reach the
        ' caller.
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is set to 1, although the Select below also has a Case 2.
        PageMax = 1
        ' Emptied before the Select, so both pages build from an empty string.
        HelpMessage = ""

        ' PageNum 1 and 2 are matched. Every other value returns without loading.
        Select Case PageNum
            ' Page 1 walks through creating Punchnums.txt from the PunchValues window.
            Case 1
                ' The title has no page number, so for caption C it begins ' C' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "Creating Punchnums.txt files - " & vbCrLf &
                "  " & vbCrLf & "Click the yellow 'PUNCH values' button. " &
                "This opens the PunchValues window. " & vbCrLf &
                "Click FUNCTION... ADD NEW PUNCHES from the PunchValues window. " &
                vbCrLf &
                "  " & vbCrLf & "Insert each new punch into the Reader. A new line forms. " & vbCrLf &
                "You can remove the punch. The line remains active. " &
                "Enter the CP number. " & vbCrLf &
                "  " & vbCrLf & "The points value will be automatically assigned when you scroll away " & vbCrLf &
                "or insert another punch. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf
            ' Page 2 lies beyond the PageMax of 1. Its text is only the numbered title and blank
            ' lines.
            Case 2
                ' For caption C this builds ' C Page 2  ' and then ten blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf
            ' Values other than 1 and 2 come here.
            Case Else
                ' The routine returns with HelpMessage empty and PageMax at 1, without calling
                ' LoadHelpBox.
                Exit Sub
        End Select
        ' LoadHelpBox runs for every page matched above.
        Call LoadHelpBox()
        ' When the trap is armed, any error left by the build or the load is passed to ADDtoLOG.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on chain courses, in three pages: what they combine, how to build one from the course
    ''' lists, and how entries work.
    ''' </summary>
    Private Sub ChainCourses()
        ' The routine's name is stored first, so it is set for any error that reaches ADDtoLOG.
        SUBMESSAGE = "HelpMaster.ChainCourses"
        ' Errors are stepped over only when ERRORTRAP is True.
        If ERRORTRAP Then On Error Resume Next
        ' Three pages, matching Cases 1 to 3.
        PageMax = 3
        ' Each of the three pages starts from this empty string.
        HelpMessage = ""

        ' PageNum 1 to 3 select the pages. Any other value returns early.
        Select Case PageNum

            ' Page 1 explains what a chain course combines and begins the setup steps, using the
            ' course names 6Hr, Mid6 and Last6.
            Case 1
                ' This title has no page number. Unlike page 1 of most topics here, the text ends
                ' on a line of words with no blank padding.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "CHAIN courses combine two or more existing courses into another " &
                "course. " & vbCrLf & "The existing courses are courses in their own right, such as 6Hr and Last8. " & vbCrLf &
                "They are scored independently as usual, with their own set of results. " & vbCrLf &
                "  " & vbCrLf & "Teams who choose to do both or all of the separate courses keep their tags. " & vbCrLf &
                "These MUST be  'BRIEFED'  before each event but must not be erased. " & vbCrLf &
                "  " & vbCrLf & "The CHAIN course will combine the totals of the constituent courses. " & vbCrLf &
                "  " & vbCrLf & "To create a CHAIN course -  " & vbCrLf &
                "Create the constituent courses first, with start and finish times as usual. " & vbCrLf &
                "Let's call them 6Hr, Mid6, and Last6. " & vbCrLf

            ' Page 2 continues the setup begun on page 1, using the name 'Chain1'.
            Case 2
                ' For caption C the title reads ' C Page 2  '.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "Create a new course and call it 'Chain1'. " & vbCrLf &
                "As soon as 'chain' is written, two white list boxes appear. " & vbCrLf &
                "The top one is a list of all your courses. The bottom is blank. " & vbCrLf &
                "  " & vbCrLf & "Double-click each course in turn to add it to the chain course. " & vbCrLf &
                "Alternatively, you can drag them. Get the sequence right. " & vbCrLf &
                "  " & vbCrLf & "Double-click a course in the bottom box to remove it. " & vbCrLf &
                "  " & vbCrLf & "Checkpoints which lie on several courses should not be re-usable. " & vbCrLf &
                "This is the default. click 'can be re-used' to allow. " & vbCrLf &
                "  " & vbCrLf
            ' Page 3 covers entries. After its two lines of text come ten blank lines.
            Case 3
                ' For caption C the title reads ' C Page 3  '.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "In Event Entries, Teams enter the 'Chain' course, not the individual ones. " & vbCrLf &
                "They will still appear in the results of each course. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf

            ' Values outside 1 to 3 come here.
            Case Else
                ' Returning skips LoadHelpBox, leaving HelpMessage empty and PageMax at 3.
                Exit Sub

        End Select

        ' Only reached for pages 1 to 3, after the text is built.
        Call LoadHelpBox()
        ' Any error left in Err by the build or the load is handed to ADDtoLOG.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on total courses, which merge results of the same course run at different times. It has
    ''' three pages: setup, tag reuse across events, and adding totals when names match.
    ''' </summary>
    Private Sub TotalCourses()
        ' The name is stored before the trap and the page fields, as in each topic here.
        SUBMESSAGE = "HelpMaster.TotalCourses"
        ' With ERRORTRAP True, a failing statement below is skipped and the routine continues with
        ' the next one.
        If ERRORTRAP Then On Error Resume Next
        ' Three pages, matching Cases 1 to 3.
        PageMax = 3
        ' An empty start for whichever of the three pages is built.
        HelpMessage = ""

        ' PageNum is matched against 1, 2 and 3.
        Select Case PageNum

            ' Page 1 covers setting up a total course and how it differs from a chain course.
            Case 1
                ' For caption C the first line is ' C' and a line break, with no page number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "If a course is used twice or more at different times, " &
                "results can be combined. " & vbCrLf &
                "Typically, you will run the same course on a Saturday and a Sunday, " & vbCrLf &
                "and teams choose either day to compete. You want to combine the results. " & vbCrLf &
                "  " & vbCrLf & "The courses must have different names. " & vbCrLf &
                "Set up the two courses as usual, with different names. " & vbCrLf &
                "  " & vbCrLf & "Create a new course and call it 'Total1'. " & vbCrLf &
                "The process is similar to Chain courses. Drag the two courses to TOTAL. " & vbCrLf &
                "  " & vbCrLf & "Teams enter the course of their choice, not the 'Total' course. " & vbCrLf &
                "This is different from  'Chain'  courses " & vbCrLf &
                "  " & vbCrLf & "The results are combined only when the results are printed. " & vbCrLf &
                "TOTAL courses can be set up even after event scoring has finished. " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 covers whether tags are reused between the two courses.
            Case 2
                ' For caption C the title is ' C Page 2  '. Unlike pages 1 and 3, this text ends
                ' on a line of words with no blank padding.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "TAG options -   " & vbCrLf &
                "It is easiest if the tags from the first day are not re-used on the second. " & vbCrLf &
                "This is the default option. " & vbCrLf &
                "  " & vbCrLf & "If you need to re-use tags because of the number of people, " & vbCrLf &
                "the second course must be a SEPARATE EVENT, in its own event folder. " & vbCrLf &
                "  " & vbCrLf & "When you click 'Add another event', a Windows Explorer screen opens. " & vbCrLf &
                "Use this to point to the second event folder and the appropriate Course sub-folder. " & vbCrLf &
                "The second course (abbreviated) should show in the bottom list. " & vbCrLf &
                "  " & vbCrLf & "Ensure that the tags are erased between events. " & vbCrLf

            ' Page 3 covers adding totals when names are identical, then pads the text with six
            ' blank lines.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "Some people may want to do both days and add them together. " & vbCrLf &
                "If so, check 'Allow total if NAMES same'. " & vbCrLf &
                "If the names entered in the two courses are IDENTICAL, they will add. " & vbCrLf &
                "  " & vbCrLf & "Note that this gives an unfair advantage unless everyone does it. " & vbCrLf &
                "This is similar to a Chain course except that the tags can be new. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf

            ' Any other page number lands here.
            Case Else
                ' The routine leaves without loading, with PageMax already at 3.
                Exit Sub

        End Select

        ' Only reached for pages 1 to 3.
        Call LoadHelpBox()
        ' Any error left by the build or the load is logged here.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on duration-limited courses, in three pages: setting the limit, using START, DEPART and
    ''' FINISH punches, and reading a tag mid-event.
    ''' </summary>
    Private Sub DurationCourses()
        ' Stored first, so the name is set for every statement after it.
        SUBMESSAGE = "HelpMaster.DurationCourses"
        If ERRORTRAP Then On Error Resume Next
        ' Three pages, matching Cases 1 to 3.
        PageMax = 3
        ' Every page starts from this empty string.
        HelpMessage = ""

        ' Pages 1 to 3 are handled. Any other value returns.
        Select Case PageNum

            ' Page 1 covers setting the time limit on a new course.
            Case 1
                ' This title has no page number, so for caption C it starts ' C' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "These courses restrict teams to a limited total amount of time on-course, " & vbCrLf &
                "but they can choose their time-slots over a greater time period. " & vbCrLf &
                "A typical example is a '15 in 24' course, where the course is open " & vbCrLf &
                "for 24 hours but teams must not exceed 15 hours total on the course. " & vbCrLf &
                "  " & vbCrLf & "After creating a new course, and setting the start and finish times " & vbCrLf &
                "to cover the course Open time (maybe noon Saturday to noon Sunday), " & vbCrLf &
                "click the 'Apply limit' box above the Start and Finish time labels. " & vbCrLf &
                "  " & vbCrLf & "Some small buttons appear, allowing you to increase or reduce " &
                "the time " & vbCrLf & "allowed on course. The amount of time is displayed in white letters " & vbCrLf &
                "beside the 'Apply limit' box. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 2 covers the punches teams use, the same START, DEPART and FINISH statuses
            ' described in PunchNums1's pages.
            Case 2
                ' For caption C the title reads ' C Page 2  '.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "You will need 'DEPART' Punches, and optionally a 'START' Punch. " & vbCrLf &
                "  " & vbCrLf & "Whenever a team returns during the event, the MUST use a " &
                "'FINISH' Punch. " & vbCrLf & "When the wish to depart again, they MUST use a " &
                "'DEPART' Punch. " & vbCrLf &
                "  " & vbCrLf & "They can do this as often as they like, but they must use a final 'FINISH' punch.  " & vbCrLf &
                "Their time-on-course is the elapsed time between course Start and last FINISH punch, " & vbCrLf &
                "minus the time between FINISH and DEPART Punches. " & vbCrLf &
                "  " & vbCrLf & "If a team does not start at the course start time, they can use a 'START' Punch " & vbCrLf &
                "at their first departure. Time will be measured from there. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 3 covers reading a tag mid-event. The 30-minute figure is fixed wording, not a
            ' value this routine uses.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "If someone on these courses inquires about how much time they have left, " & vbCrLf &
                "you can read one of their Tags.  " & vbCrLf &
                "  " & vbCrLf & "Provided that more than 30 minutes have passed since they used a 'FINISH' Punch, " & vbCrLf &
                "their Tag score will not be saved, but it will show in the 'Score' Window. " & vbCrLf &
                "This wil show their time-on-course beneath the recognised Finish time. " & vbCrLf &
                "  " & vbCrLf & "If you read their tag less than 30 minutes after they used a FINISH punch, " & vbCrLf &
                "their tag will be scored and saved. This is not fatal, " & vbCrLf &
                "but will cause some problems when the team is finally scored after returning to the course. " & vbCrLf &
                "You may get many printouts and wrong results until the last tag is scored. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf

            ' Values outside 1 to 3 come here.
            Case Else
                ' The routine returns without loading, and HelpMessage stays empty.
                Exit Sub

        End Select

        ' Only reached for pages 1 to 3.
        Call LoadHelpBox()
        ' With the trap armed, any error from the build or the load goes to ADDtoLOG.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on reading punches without warnings, with PageMax set to 1.
    ''' </summary>
    Private Sub PunchDataOnly()
        ' The name is stored before anything that could fail.
        SUBMESSAGE = "HelpMaster.PunchDataOnly"
        If ERRORTRAP Then On Error Resume Next
        ' One page is set, although the Select also has a Case 2.
        PageMax = 1
        ' Both pages build from this empty string.
        HelpMessage = ""

        Select Case PageNum
            ' Page 1 describes reading punches without warnings and points to the sorting help by
            ' its title.
            Case 1
                ' No page number here, so for caption C the text begins ' C' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "This option prevents warning messages from appearing, " &
                "such as Clock error, " & vbCrLf & "incorrect Reference time, " &
                "or the Punch not being in Punchnums.txt. " & vbCrLf &
                "  " & vbCrLf & "It can not be used with the NEW EVENT option; only the " &
                "Reconfirm option. " & vbCrLf & "It displays the Punch code and " &
                "number of records stored. " & vbCrLf &
                "  " & vbCrLf & "Its primary use is as an aid to punch manufacturing, " &
                "but may also be used " & vbCrLf & "to identify punches from different sets, using colours. " &
                vbCrLf &
                "  " & vbCrLf & "See the Help subject 'Sorting Punches into different sets' " &
                "for more details. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf
            ' Page 2 lies beyond the PageMax of 1 and holds only the numbered title and blank
            ' lines.
            Case 2
                ' For caption C this builds ' C Page 2  ' followed by fifteen blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf
            ' Values other than 1 and 2 come here.
            Case Else
                ' The routine returns without loading, with PageMax at 1.
                Exit Sub
        End Select
        ' Loads whichever page the switch matched; unmatched pages have already returned.
        Call LoadHelpBox()
        ' Errors from the build or the load are handed to ADDtoLOG when the trap is armed.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on range colours when sorting punches into sets, in three pages: the basic behaviour,
    ''' ranges given as PunchNums.txt paths, and ranges given as ID codes.
    ''' </summary>
    Private Sub PunchSortOnly()
        ' The name is stored first, as in each topic here.
        SUBMESSAGE = "HelpMaster.PunchSortOnly"
        If ERRORTRAP Then On Error Resume Next
        ' Three pages, matching Cases 1 to 3.
        PageMax = 3
        ' Each of the three pages builds from this empty start.
        HelpMessage = ""

        ' Pages 1 to 3 are matched. Anything else returns.
        Select Case PageNum
            ' Page 1 says when range colours apply. Page 2 then gives ranges as paths, and page 3
            ' gives them as ID codes.
            Case 1
                ' This title has no page number, so for caption C it opens ' C' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "You must enable 'Display Punch data without warnings' to use this tool. " & vbCrLf &
                "It can not be used with the NEW EVENT option; only the Reconfirm option. " &
                vbCrLf &
                "  " & vbCrLf & "When a Punch is read, the Punch code and number of records stored is shown. " & vbCrLf &
                "It can be used to identify punches from different sets, using colours. " &
                vbCrLf &
                "  " & vbCrLf & "If a punch exists in your Punchnums.txt file, the background of the Punch " &
                "number remains white. " & vbCrLf & "If not, the background goes red by default, or a colour " &
                "indicating a range. " & vbCrLf &
                "  " & vbCrLf & "If you create a file PunchRanges.txt in your event folder, the background colour" &
                "will change to another colour if the punch falls within a specified range. " &
                vbCrLf &
                "  " & vbCrLf & "See the next page for more details. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 2 lists the colour order. The colour names are fixed wording in the text, not
            ' values this routine uses.
            Case 2
                ' For caption C the title reads ' C Page 2  '. The example path is plain text that
                ' nothing here opens.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "Each range is specified by a path to a PunchNums.txt file. " & vbCrLf &
                "The full path must be entered as a line in PunchRanges.txt - for example, " & vbCrLf &
                " C:\Users\Public\Documents\RogaineEvents\Nevis2014\PunchNums.txt " &
                vbCrLf &
                "  " & vbCrLf & "If a punch falls within one of the ranges, the background colour will change. " & vbCrLf &
                "There is a separate colour for each line of the PunchRanges.txt file. " & vbCrLf &
                "The colour sequence is Yellow, Lime, Blue, Magenta, Pink, " &
                "Turquoise,and Orange. " &
                "Light Gray is used for all remaining ranges. " & vbCrLf &
                "  " & vbCrLf & "You can have up to seven paths to different PunchNums.txt files.  " &
                vbCrLf &
                "  " & vbCrLf & "If a punch is present in more than one range, only the first colour shows. " &
                vbCrLf &
                "  " & vbCrLf & "If the punch is in your PunchNums.txt file, the Range colour over-rides the white. " &
                vbCrLf &
                "  " & vbCrLf
            ' Page 3 shows two example range lines as plain text.
            Case 3
                ' For caption C the title reads ' C Page 3  '.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "You can also specify a range by the Punch ID codes. " & vbCrLf &
                "  " & vbCrLf & "Each line in PunchRanges.txt should contain the first and last punch codes " &
                vbCrLf & " of a range. Some example lines follow. " & vbCrLf &
                "ANT-ZNW " & vbCrLf & "ZOG  aoF " & vbCrLf &
                "  " & vbCrLf & "You can freely mix Punch ID ranges and Punchnums.txt paths in PunchRanges.txt " &
                vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf
            ' Values outside 1 to 3 come here.
            Case Else
                ' The routine returns without loading, with PageMax already at 3.
                Exit Sub
        End Select
        ' Only reached for pages 1 to 3.
        Call LoadHelpBox()
        ' Any error left by the build or the load is logged.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on adding punches from the read-punches window, in two pages: why it is not the usual
    ''' route, and how to enable it from the TOOLS menu.
    ''' </summary>
    Private Sub PunchAdd()
        ' The name is stored before any statement that could fail.
        SUBMESSAGE = "HelpMaster.PunchAdd"
        If ERRORTRAP Then On Error Resume Next
        ' Two pages, matching Cases 1 and 2.
        PageMax = 2
        ' Both pages start from an empty string.
        HelpMessage = ""

        ' PageNum 1 and 2 are matched. Any other value returns.
        Select Case PageNum
            ' Page 1 advises against adding punches here and sends the reader to page 2.
            Case 1
                ' No page number in this title, so for caption C it starts ' C' and a line break.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "You can add new punches to Punchnums.txt from this window, " &
                "but it is not recommended except for manufacturing purposes." &
                "The problem is that if you add them here, they " &
                "do not have a label (ie. checkpoint number) or a score value. " & vbCrLf &
                "  " & vbCrLf & "They are best added from the 'Event Setup' window, and clicking " &
                "'PUNCH values -', then using the FUNCTION... Menu. " & vbCrLf &
                "  " & vbCrLf & "If you want to add punches now, see the next page. " & vbCrLf &
                "  " & vbCrLf
            ' Page 2 is the last page allowed by PageMax.
            Case 2
                ' For caption C the title is ' C Page 2  ', and the text ends with four blank
                ' lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "To enable adding Punches, first click the 'TOOLS... Reading Punches " &
                "without warnings' Menu. " & vbCrLf &
                "  " & vbCrLf & "Then, click the TOOLS... Menu again, and a new item is visible -   " &
                vbCrLf &
                "  " & vbCrLf & "'Add new punches to Punchnums.txt'.  " & vbCrLf &
                "  " & vbCrLf & "Click this item. It will show as Ticked. " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf
            ' Values other than 1 and 2 come here.
            Case Else
                ' The routine leaves without loading, with PageMax at 2.
                Exit Sub
        End Select
        ' Only reached for pages 1 and 2.
        Call LoadHelpBox()
        ' With the trap armed, errors from the build or the load reach ADDtoLOG.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on punch clock calibration. The two steps, taken some days apart, are split over the
    ''' two pages PageMax allows.
    ''' </summary>
    Private Sub PunchCalibration()
        ' The name is stored first, as in each topic here.
        SUBMESSAGE = "HelpMaster.PunchCalibration"
        If ERRORTRAP Then On Error Resume Next
        ' PageMax is set before the switch, as in the other topics.
        PageMax = 2
        ' Every page starts from this empty string.
        HelpMessage = ""
        ' PageNum is matched against 1, 2 and 3, while PageMax is 2.
        Select Case PageNum
            Case 1
                ' Page 1 describes the first step and ends with the report file that step saves.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "Punch clocks, like all clocks, drift over time. " & vbCrLf &
                "There is a procedure to re-calibrate the accuracy of your punches. " & vbCrLf &
                "This is done in two steps, approximately a week or more apart. " & vbCrLf &
                "  " & vbCrLf & "Both steps require your computer clock to be very accurate, " &
                "so use the Date and Time " & vbCrLf & "settings on your computer to synchronise to Internet " &
                "time before each step. " & vbCrLf & "In Windows 10, this is Settings.. Time and Language... " &
                " " & vbCrLf & "Additional date, time, and regional settings... " & vbCrLf &
                "Set the time and date... Internet time.. Change settings... Update now. " & vbCrLf &
                "  " & vbCrLf & "To enter Calibration mode, click in the right-hand white box under NavPunch ID, " &
                "and type 'calibrate' " & vbCrLf &
                "The window expands and you choose one of two options -  " & vbCrLf & "the default is " &
                "'Read and save Punch Clock' which is the first step. " & vbCrLf &
                "Insert punches one at a time until instructed to remove punch. " & vbCrLf &
                "When finished, click 'End Calibration'.  " & vbCrLf &
                "A file called 'PunchCalReport.txt' is saved. " & vbCrLf &
                "  " & vbCrLf

            ' Page 2 describes the second step, taken a week or more after the first.
            Case 2
                ' For caption C this builds the title ' C Page 2  ', the step text, and then eight
                ' blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "A week or more later, re-enter Calibration mode as above,  " & vbCrLf &
                "but this time select the 'Use saved record to calibrate Punch' option. " & vbCrLf &
                "Again, insert each punch until asked to remove,  " & vbCrLf &
                "and when finished, click 'End Calibration' " & vbCrLf &
                "  " & vbCrLf & "The punches are now calibrated. A report 'PunchEngineering.txt' is saved. " &
                vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf
            ' Page 3 lies beyond the PageMax of 2 and holds only the numbered title and blank
            ' lines.
            Case 3
                ' For caption C this builds ' C Page 3  ' followed by twelve blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf
            ' Values outside 1 to 3 come here.
            Case Else
                ' The routine returns without loading, with PageMax at 2.
                Exit Sub
        End Select
        ' Loads the page the switch matched; unmatched pages have already returned.
        Call LoadHelpBox()
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Help on the alarm tolerances for clock error and battery voltage, with PageMax set to 1.
    ''' </summary>
    Private Sub Tolerances()
        ' The name is stored before the trap and the page fields.
        SUBMESSAGE = "HelpMaster.Tolerances"
        If ERRORTRAP Then On Error Resume Next
        ' One page is set, although the Select also has a Case 2.
        PageMax = 1
        ' Both pages build from this empty string.
        HelpMessage = ""
        ' PageNum 1 and 2 are matched. Every other value returns.
        Select Case PageNum
            Case 1
                ' The figures 1.2v, 1 second and 50% are fixed wording in the text, not values
                ' this routine reads or sets.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                "  " & vbCrLf & "When confirming a Punch, an alarm is raised if the clock is wrong " & vbCrLf &
                "or the battery is flat. The allowable tolerance before an alarm " & vbCrLf &
                "occurs, is adjusted in the Time Tolerance and Minimum Volts boxes. " & vbCrLf &
                "  " & vbCrLf & "The defaults are a minimum battery voltage of 1.2v, " & vbCrLf &
                "and a time tolerance of 1 second. " & vbCrLf &
                "  " & vbCrLf & "(The voltage margin has no effect on re-chargeable punches,  " & vbCrLf &
                "which have a fuel gauge. The margin is fixed at 50%.) " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf

            ' Page 2 lies beyond the PageMax of 1 and holds only the numbered title and blank
            ' lines.
            Case 2
                ' For caption C this builds ' C Page 2  ' followed by eight blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf & "  " & vbCrLf & "  " & vbCrLf &
                "  " & vbCrLf
            ' Values other than 1 and 2 come here.
            Case Else
                ' The routine returns without loading, leaving HelpMessage empty.
                Exit Sub
        End Select
        ' Loads the page the switch matched; unmatched pages have already returned.
        Call LoadHelpBox()
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

End Class
