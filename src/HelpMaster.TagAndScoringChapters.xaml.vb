Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System
Imports System.Diagnostics
Imports System.Windows.Controls
Imports System.Windows.Media                                   'enum VerticalAlignment, HorizontalAlignment, enums FontWeights etc
Imports System.Printing       '---can read printer characteristics, POSSIBLY to automatically set orientation
Imports System.Windows
Imports System.Windows.Documents

Partial Public Class HelpMaster
    Inherits Window

#Region "Teams and Tags"

    ''' <summary>
    ''' Four pages on Tagnums.txt: what a line holds, the ways to allocate Tags, creating the file
    ''' by reading Tags, and its exact text layout.
    ''' </summary>
    Private Sub TeamTagIntro()
        ' ERRORTRAP decides what happens to a failure, for example in LoadHelpBox. Either it is
        ' skipped and logged at the end, or it propagates to the caller.
        If ERRORTRAP Then
            ' The handler is installed only inside this If, but once installed it stays in force
            ' for the rest of the sub. The string building, the LoadHelpBox call and the Err check
            ' below all run under it when ERRORTRAP is True.
            On Error Resume Next
        End If
        ' PageMax is set before the page is chosen, so it holds this topic's page count even when
        ' PageNum falls outside it and nothing is shown.
        PageMax = 4

        ' Cleared first because each page is built by appending to HelpMessage. Without this, the
        ' previous page's text would stay in front of the new one.
        HelpMessage = ""

        ' Each case appends exactly one page, chosen by the shared PageNum.
        Select Case PageNum
            ' Page 1 introduces Tagnums.txt. Its sample team line for APAQ is typed with runs of
            ' spaces for readability, while page 4 shows the real layout with vbTab separators.
            Case 1
' Each page is one statement. Pieces ending in " " & continue the same paragraph, vbCrLf starts a
' new line, and the trailing "  " & vbCrLf pieces add blank lines. The heading takes the form "
' <caption> Page 1  ".
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "A file called Tagnums.txt holds a list of the 4-letter ID codes of all your set of Tags. Each Tag used in" & " " &
        "an event must be allocated to a team.  " & vbCrLf &
        "Initially, a line in the file is just a Tag ID code, like ' APAQ'. When it is assigned to team 23, it might look like this: - " & vbCrLf &
        "APAQ    23    XV    Champs    Pat Fenwick, Jo Lindqvist          Agony of Defeet" & " " & vbCrLf &
        "  " & vbCrLf &
        "(The sequence is ID code, team number, Gender class, Course, People's names, and an optional Team name.)  " & vbCrLf &
        "  " & vbCrLf &
        "Tagnums.txt must be initially created if it does not exist. Alternatively you can copy it from any previous event," & " " &
        "provided that your tags are the same ones. Then 'ERASE ALL TEAM NUMBERS'. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 lists the four allocation routes. The numbers 1 to 4 are literal text inside
            ' the strings, so adding or removing a route means renumbering the later lines by
            ' hand.
            Case 2
' HelpMessage was cleared before the Select, so the leading HelpMessage & adds nothing. The result
' is just this page: heading, spacer line, then the paragraphs in order.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "The next step is to allocate people and teams to each Tag. This can be done in" & " " &
        "several ways: " & vbCrLf &
        "1. Use the Navlight spreadsheet 'EventEntries.xls'. Then you do not need this window.  " & vbCrLf &
        "2. Use your own spreadsheet, which must be saved a tab-delimited text file in a" & " " &
        "'TeamData' folder in your event folder.  " & vbCrLf &
        "3. By presenting Tags to the Reader, with a link to the above tab-delimited text file." & " " & vbCrLf &
        "4. Direct editing in this window.  " & vbCrLf &
        "  " & vbCrLf &
        "If Tagnums.txt does not exist, create it either from the 'ERASE TAGS' window," & " " &
        "or by direct allocation from Tags, or by allowing full manual control. " & vbCrLf &
        "  " & vbCrLf &
        "Most users allocate the file using a special spreadsheet called 'EventEntries.xls'" & " " &
        "which contains special macro codes. The spreadsheet uses your existing list of Tag ID codes in" & " " &
        "TagNums.txt and assigns people and teams to those Tags. " & vbCrLf &
        "It also creates a tab-delimited text file called 'Spreadsheet.txt' or similar, in a sub-folder named 'TeamData'.  " & vbCrLf &
        "This file is not needed if you assign Tags from the spreadsheet. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 3 covers creating Tagnums.txt by reading Tags. It refers to another help
            ' subject by its quoted title, so renaming that subject means editing this string as
            ' well.
            Case 3
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "'Spreadsheet.txt' is very desirable if you want to allocate Tags by using the Reader to create your file." & " " &
        "(See the HELP subject 'Creating from a spreadsheet, using Tags' for more.) " & vbCrLf &
        "  " & vbCrLf &
        "Creating TagNums.txt by reading Tags is a very powerful tool if you have a random or mixed collection of Tags -" & " " &
        "it ensures that every Tag is erased, and that every Tag allocated does actually exist. " & vbCrLf &
        "  " & vbCrLf &
        "If you do have a 'Spreadsheet.txt' file in " & " " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 4 is the last page, matching PageMax = 4. A PageNum of 0, or of 5 and above,
            ' skips every case and reaches Case Else.
            Case 4
' The fixed heading row is built with vbTab so the box shows real TAB separators, matching the
' tab-delimited layout this page describes.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "If you want to generate Tagnums.txt in your own text editor, take care - there is a space" & " " &
        "in front of APAQ, and the other fields are separated by <TAB> characters. Also, some text editors" & " " &
        "use a Linefeed character to terminate a line, and NavLight expects the more traditional Carriage Return, LineFeed" & " " &
        "combination. " & vbCrLf &
        "There are two <TAB> characters between the people's names and the team name. Note that the people's names" & " " &
        "are separated by a 'Comma,Space' combination. " & vbCrLf &
        "  " & vbCrLf &
        "The first three lines are fixed: " & vbCrLf &
        "TagID" & vbTab & "TEAM" & vbTab & "CLASS" & vbTab & "COURSE" & vbTab & "NAMES" & vbTab & "HANDICAP" & vbTab & "TEAMNAME " & vbCrLf &
        "(empty line)  " & vbCrLf &
        "START:  " & vbCrLf &
        "  " & vbCrLf &
        "- and the last line must be 'END:' with NO preceding space. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' A page number with no matching case leaves the sub before LoadHelpBox. The box then
            ' keeps whatever it showed last, and no error is logged for this call.
            Case Else
                Exit Sub
        End Select

        ' Reached only for a page this topic defines, and only after HelpMessage is complete.
        LoadHelpBox()

' SUBMESSAGE is assigned just before the check so that ADDtoLOG reports this topic as the source
' of the error.
SUBMESSAGE = "HelpMaster.TeamTagIntro"
' On Error Resume Next skips each failing statement, and Err keeps only the last error, so at most
' one log entry is written per call. When ERRORTRAP is False there is no handler, and an error
' leaves the sub before it reaches this line.
If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Two pages on assigning Tags from a tab-delimited spreadsheet file and linking to that file
    ''' through NamesOptions.txt.
    ''' </summary>
    Private Sub TeamTagAuto()
        ' Same handler pattern as TeamTagIntro. When ERRORTRAP is False nothing is installed, and
        ' the first failing statement raises straight to whatever called TeamTagAuto.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' This topic has two pages. PageNum 1 and 2 have cases, and any other value, for example 3
        ' or 4, exits through Case Else after PageMax has already become 2.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            ' Page 1 quotes the 'AUTO Options.. USE SPREADSHEET..' menu by its caption. The text
            ' then has to be edited by hand if that menu's wording changes.
            Case 1
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Clicking the 'AUTO Options.. USE SPREADSHEET..' menu opens another window called 'AutoTagNums'." & " " & vbCrLf &
        "  " & vbCrLf &
        "Use this option if you have created a spreadsheet, with a column each for team number, gender class, course," & " " &
        "and people's names. " & vbCrLf &
        "Your spreadsheet must be saved as a tab-delimited text file, in a folder called 'TeamData' under your event folder." & " " & vbCrLf &
        "  " & vbCrLf &
        "If you have used the NavLight spreadsheet 'EventEntries.xls' from your event folder, this will already be done. " & vbCrLf &
        "(You may have already created Tagnums.txt from the spreadsheet, in which case you do not need this option.)" & " " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 names NamesOptions.txt as the link to the tab-delimited file. It gives two
            ' ways to create it: the Event Entries window and the AutoTagNums window.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "You must establish a link to your Tab-delimited text file, through a file called 'NamesOptions.txt'." & " " & vbCrLf &
        "Create 'NamesOptions.txt' from the Event Entries window, by clicking 'Spreadsheet LINK'." & " " & vbCrLf &
        "Alternatively, you can create 'NamesOptions.txt' by clicking this 'USE SPREADSHEET..' menu," & " " &
        "which opens another window called 'AutoTagNums. This new window has a menu item 'Link to Spreadsheet...'" & " " &
        "which does the same thing. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Any PageNum other than 1 or 2, including 0 or a negative value, ends the sub here.
            ' HelpMessage is still empty at that point, because neither page case ran.
            Case Else
                Exit Sub
        End Select

        ' The finished page reaches the box only through this call, after the Select has completed
        ' HelpMessage for page 1 or 2.
        LoadHelpBox()

' Here SUBMESSAGE is set after the page is shown, the same order as TeamTagIntro. TeamTagManual
' and every topic after it assign SUBMESSAGE at the very start instead.
SUBMESSAGE = "HelpMaster.TeamTagAuto"
If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Two pages on allocating Tags by presenting them to the Reader. Spreadsheet data for the
    ''' typed team number goes into each Tag record read.
    ''' </summary>
    Private Sub TeamTagTags()
        ' With ERRORTRAP False there is no handler, so an error in building or loading the page
        ' leaves TeamTagTags at once. In that case SUBMESSAGE is never set for this topic.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages again: PageNum 1 and 2 are handled below, and 3 or above goes to Case Else.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            ' The first paragraph of page 1 is the same wording as the opening of page 3 in
            ' TeamTagIntro about reading Tags. A change to that paragraph belongs in both strings.
            Case 1
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Creating TagNums.txt by reading Tags is a very powerful tool if you have a random or mixed collection of Tags -" & " " &
        "it ensures that every Tag is erased, and that every Tag allocated does actually exist. " & vbCrLf &
        "  " & vbCrLf &
        "Using this option requires that you have created a tab-delimited text file in a subfolder called 'TeamData', and" & " " &
        "established a link to itas described in the 'Automatic assignment from a spreadsheet' help. " & vbCrLf &
        "  " & vbCrLf &
        "Your initial Tagnums.txt file can be empty, or it can be an existing one with ALL TEAM NUMBERS ERASED." & " " & vbCrLf &
        "(Exception - if Tagnums.txt has already been partially allocated to this event, you can continue without erasing.) " & vbCrLf &
        "  " & vbCrLf &
        "Start by deciding if you want ONE tag per person, TWO tags per team, or ONE tag per team." & " " & vbCrLf &
        "Select your choice from the 'AUTO Options.. BY READING TAGS...Allocaltion options...' Menu, and" & " " &
        "clicking your choice. " & vbCrLf &
        "This also clicks the 'Allocation by Reading' item. " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 covers the team number box at the bottom-left. It explains that an empty box
            ' adds a Tag with no team data, which is one way to build an unallocated Tagnums.txt.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Type the team number of the next team to be allocated in the white box at the bottom-left of the window. " & vbCrLf &
        "  " & vbCrLf &
        "Present Tags in any order to the Reader. The spreadsheet data for that team will be loaded into the Tag record." & " " & vbCrLf &
        "  " & vbCrLf &
        "When the reqquired number of Tags has been allocated to that team, the team number automatically increments to the next" & " " &
        "team number. " & vbCrLf &
        "  " & vbCrLf &
        "NOTE: If the team number box does not have a team number in it, the new Tag is added to Tagnums.txt" & " " &
        "without any team data.This is one way of creating a new, un-allocated, Tagnums.txt file " & vbCrLf &
        "ALternatively, you can fill in the Team number, Class, and Course in the Edit line, as described in 'Manual creation'" & " " &
        "help. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        ' Reached for PageNum 1 or 2 only. Both cases leave HelpMessage holding exactly one page.
        LoadHelpBox()

SUBMESSAGE = "HelpMaster.TeamTagTags"
If Err.Number <> 0 Then ADDtoLOG()

    End Sub

    ''' <summary>
    ''' Two pages on entering team, class and course by hand, and on entering names, which needs
    ''' full manual control.
    ''' </summary>
    Private Sub TeamTagManual()

' Set before any work, so it already names this topic when the check at the end logs an error.
SUBMESSAGE = "HelpMaster.TeamTagManual"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages: Normal-mode entry of team, class and course on page 1, and names under full
        ' manual control on page 2.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            ' Page 1 gives the Normal-mode steps in the order the text requires. The team number
            ' comes first, then the CLASS list, then the Course list, which the text says opens
            ' only after a class is chosen.
            Case 1
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "In normal mode, scroll down to an un-alocated Tag. " & vbCrLf &
        "Enter a number in the Team box, then click on the CLASS box. A list opens, showing the available categories from" & " " &
        "your Event Setup. " & vbCrLf &
        "Double-click on your chosen class. The box loads, and the 'Course' box is activated, with its own list of available courses.  " & vbCrLf &
        "Double-click on the Course you want for this team. " & vbCrLf &
        "  " & vbCrLf &
        "Scroll down to the next empty Tag and start for the next Tag. If the new tag is for the same team as the last Tag,enter" & " " &
        "the team number, then click on the 'Class' box. The line auto-fills. Just scroll to another line. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 states that names need full MANUAL control. It points to the 'Editing an
            ' existing file' topic by its title, so that title has to stay in step with this
            ' string.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "You cannot add competitor names or team names while in Normal mode. To add Names, you must click 'MANUAL... Click" & " " &
        "to enable full MANUAL control'. This allows you to type in people's names in a long box at the bottom of the window." & " " & vbCrLf &
        "For more than one person, put a comma and space between the people. " & vbCrLf &
        "  " & vbCrLf &
        "You cannot assign Team Names with this method.  " & vbCrLf &
        "  " & vbCrLf &
        "Look at 'Editing an existing file' help for more information. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf

            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        ' SUBMESSAGE was assigned at the top of this sub, so nothing needs setting between
        ' LoadHelpBox and this check before ADDtoLOG runs.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Three pages on editing an existing file. They cover changing class, course, team or Tag ID,
    ''' using full manual control, and adding Tags from the Reader without erasing them.
    ''' </summary>
    Private Sub TeamTagEdit()

' The topic name is assigned before the ERRORTRAP check, as in TeamTagManual. Every topic from
' here to the end of the file uses this same order.
SUBMESSAGE = "HelpMaster.TeamTagEdit"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Three pages, one more than the other Tag topics after TeamTagIntro. PageNum 1 to 3 each
        ' have a case, and 4 reaches Case Else.
        PageMax = 3
        HelpMessage = ""

        Select Case PageNum
            ' Page 1 covers edits made from the normal window. These include moving a Tag to
            ' another team by typing a new team number, and replacing a Tag ID in the left-hand
            ' box.
            Case 1
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "You can change the Class or Course of a Tag from the normal window. Just double-click the appropriate box." & " " &
        "and choose from the list which opens. " & vbCrLf &
        "Remember that you must make the same changes for ALL tags in that team.  " & vbCrLf &
        "  " & vbCrLf &
        "If you enter a different team number in the TEAM box, then scroll away, it is assumed that you want to" & " " &
        "transfer that Tag and a person from that team to the team number you have entered. " & vbCrLf &
        "You are queried about which person you want to transfer.  " & vbCrLf &
        "  " & vbCrLf &
        "You can change the Tag which is assigned to a team, by typing the new Tag ID code in the left-hand box. " & vbCrLf &
        "  " & vbCrLf &
        "To enter or change Names, click 'MANUAL... 'Click to enable full MANUAL control'. " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 covers full manual control. It includes the limit that names can be edited
            ' only while a team's first Tag is selected.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Full manual control allows you to edit almost anything, but this carries risks - you may enter an invaid Tag ID," & " " &
        "for examle.  " & vbCrLf &
        "However it does allow you to add a Tag or Tags by typing in the ID codes.  " & vbCrLf &
        "  " & vbCrLf &
        "It also allows you to edit the names of the competitors in each team. The box at the bottom shows who is in" & " " &
        "the active team, and you can delete, alter, or add as you wish. " & vbCrLf &
        "Remenber to use a comma and space between people.   " & vbCrLf &
        "  " & vbCrLf &
        "(NOTE: Names can only be edited when you have selected the first Tag for each team.) " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 3 is one paragraph plus spacer lines. It contrasts adding Tags from the Reader,
            ' which does not erase them, with assigning by reading, which does.
            Case 3
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "You can also add Tags to the Tagnums.txt file by placing them on the Reader." & " " &
        "Unlike Assigning by reading, this mode does NOT erase the Tags. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


#End Region


#Region "Score, Re-score and Error"

    ''' <summary>
    ''' Two pages on the normal read-and-score routine and on the menus that have their own help.
    ''' </summary>
    Private Sub NormalScoring()

SUBMESSAGE = "HelpMaster.NormalScoring"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages: page 1 describes the read-and-score routine and page 2 lists menus with their
        ' own help. PageNum 3 or more goes to Case Else.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            ' On page 1 the quoted option names built with Chr(34) keep two spaces before the
            ' closing quote, as in "PRINT TAGS  ". Those spaces are part of the displayed text.
            Case 1
' Chr(34) puts a double quote around menu and option names without doubling the quotes inside the
' literal.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Get some helpers to gather each team together as they arrive, and cut off the tags. Then bring the tags to the" & " " &
        "computer person, and tell the team to wait  for  their printout. " & vbCrLf &
        "  " & vbCrLf &
        "Read each Tag In turn. It is best to do a whole team at one time, but this is not mandatory. " & vbCrLf &
        "  " & vbCrLf &
        "The checkbox  " & Chr(34) & "PRINT TAGS  " & Chr(34) & " must be checked to get a team printout. This is the Default Option. " & vbCrLf &
        "A single team printout occurs after the last team tag has been scored. For other options, see  " & Chr(34) & "Getting" & " " &
        "more team printouts" & Chr(34) & " . " & vbCrLf &
        "  " & vbCrLf &
        "Usually, every tag In a team must use a punch  for  it to be counted. This requirement can be disabled by" & " " &
        "Using the  " & Chr(34) & "Team Scoring...  " & Chr(34) & " menu and un-checking the  " & Chr(34) & "Exclude punches" & Chr(34) & " Option. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 names each menu by its path with '...' separators, such as Tools... Debug...,
            ' giving one paragraph per menu with a spacer line between them.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Some Of the menu items have their own HELP files. These include - -  " & vbCrLf &
        "  " & vbCrLf &
        "Tools... Delete scored records...   for  changes to team people, names, categories, courses, or Event setup" & " " &
        "information.  " & vbCrLf &
        "  " & vbCrLf &
        "Tools... Debug... " & vbCrLf &
        "  " & vbCrLf &
        "Network...  For help On networking several computers. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf

            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on team changes. They say which need no re-scoring, which need the summary files
    ''' deleted, and which need all scored records deleted.
    ''' </summary>
    Private Sub TeamChanges()

SUBMESSAGE = "HelpMaster.TeamChanges"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages, arranged by how much must be redone. Page 2 holds the most severe remedy.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            ' Page 1 orders the remedies from least to most work. Name or category changes need
            ' only a reprint. Course or team number changes need summary files deleted and all
            ' tags re-scored. Wrong tags need Tagnums.txt corrected and a full re-score.
            Case 1
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Any changes to teams or courses should be made in the course setup and/or spreadsheet before scoring starts." & " " &
        "If changes are made afterwards, they can still be handled. First, you must correct your spreadsheet" & " " &
        "and create a correct Tagnums.txt file. " & vbCrLf &
        "  " & vbCrLf &
        "For Name or Category changes within a team, no re-scoring is needed. You will have to re-print the RESULTS" & " " &
        "though. " & vbCrLf &
        "  " & vbCrLf &
        "If a team has changed their course, or their team number has been changed, you will have to re-score." & " " &
        "Delete Summary Files from the Tools...Delete scored records...Summary Files menu. " & vbCrLf &
        "Then you must re-score all tags. Any manual score changes you have made, such as added punches or manual" & " " &
        "additions, will be preserved. " & vbCrLf &
        "  " & vbCrLf &
        "If you have given the wrong tags to a team, fix Tagnums.txt to show the correct team number and Tag ID codes." & " " &
        "Then re-open READTAGS and re-score ALL. You must re-do any manual changes to the altered Tags." & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Page 2 covers deleting ALL scored records, the only remedy in this topic that the
            ' text says loses manual changes such as added punches.
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "For severe mistakes and wrong tag allocations, you must delete ALL scored records, and re-score ALL." & vbCrLf &
        "  " & vbCrLf &
        "You will lose all manual changes, including added punches.  " & vbCrLf &
        "  " & vbCrLf &
        "See the TOOLS... Delete Scored records... HELP..  Menu  for  more details." & " " &
        "Two windows will open.  " & vbCrLf &
        "  " & vbCrLf &
        "The first gives you a message which you must close before you continue," & " " &
        "but the second will stay open with the same information. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Event setup changes that require deleting the summary files and re-scoring all tags.
    ''' </summary>
    Private Sub EventChanges()

SUBMESSAGE = "HelpMaster.EventChanges"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' PageMax is 1 here, but the Select below looks only at PageNum. A PageNum of 2 still
        ' builds the Case 2 page, which is the heading with " Page 2  " followed by seven spacer
        ' lines.
        PageMax = 1
        HelpMessage = ""

        Select Case PageNum
            Case 1
                ' The heading on this page carries the caption alone, without " Page " and the
                ' number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "If changes have been made to Event setup information, such as start and finish times," & " " &
        "penalty rates, categories, or changing from MINIMUM score to MAXIMUM score etc," & " " &
        "and you have already started scoring, then you must Delete Summary Files from the" & " " &
        "Tools...Delete scored records...Summary Files menu. " & vbCrLf &
        "  " & vbCrLf &
        "Then you must re-score all tags. Any manual score changes you have made, such as added" & " " &
        "punches or manual additions, will be preserved. Alterations to tag finish times will need re-doing" & " " &
        "If you changed the course finish time. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf

            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on re-scoring after punch value or status changes. Deleting only summary files
    ''' keeps manual changes, while deleting all scored results loses them.
    ''' </summary>
    Private Sub PunchChanges()

SUBMESSAGE = "HelpMaster.PunchChanges"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Page 1 tells the reader 'CAUTION - READ THE Next PAGE!', so the punch number and value
        ' rule on page 2 must stay directly after it.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            Case 1
                ' Unlike page 2, this heading is the caption and a CRLF only. Page 1 of this topic
                ' therefore shows no page number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "If changes have been made to punch data from the Event Setup window, such as a change Of values" & " " &
        "or status, you must re-score. " & vbCrLf &
        "  " & vbCrLf &
        "For changes to punch scores only, delete summary files from the Tools...Delete scored records...Summary" & " " &
        "Files menu. CAUTION - READ THE Next PAGE! Then re-score all tags. Any manual score changes you have made," & " " &
        "such as added punches or manual additions, will be preserved. " & vbCrLf &
        "  " & vbCrLf &
        "Creating or altering Group punches can also be handled by deleting only the Scored Files " & vbCrLf &
        "  " & vbCrLf &
        "For changes to punch status other than Group, you must use the TOOLS...Delete scored records...ALL scored results." & " " &
        "Then you must Re-score and Select all tags  for  re-scoring.  " & vbCrLf &
        "  " & vbCrLf &
        "Any score changes you have made, such as lost punches or manual scores, will be lost, and you must re-Do them" & " " &
        "all. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf

            Case 2
                ' Value is ten times the tens digit of the punch number: 27 gives 20, and 73 gives
                ' 70. That is why the punch number must be changed along with the value.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Punch values are usually the tens value Of the Punch number; eg. Punch 27 is worth 20 points." & " " & vbCrLf &
        " If you are going to change the value Of a Punch because it has been placed at the wrong checkpoint," & " " &
        "you MUST ALSO change the punch number to the checkpoint number On the map. " & vbCrLf &
        "  " & vbCrLf &
        "For example, If Punch 57 has been placed by mistake at CP 73, change the punch number to 73 and change the" & " " &
        "punch value to 70. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf

            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on Re-score mode, where edits are held until SAVE and new tags cannot be scored.
    ''' </summary>
    Private Sub ReScoring()

SUBMESSAGE = "HelpMaster.ReScoring"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages: page 1 covers entering Re-score mode and the SAVE step, and page 2 covers
        ' what can be changed and how to leave the mode.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            Case 1
' The text states that edits show at once but nothing is recorded until SAVE. The button and menu
' captions are quoted with Chr(34), keeping their trailing spaces, as in "Re-score >>  ".
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "Changes can be made to team scores by clicking the  " & Chr(34) & "Re-score >>  " & Chr(34) & " button. A very wide" & " " &
        "range Of changes is possible.  " & vbCrLf &
        "  " & vbCrLf &
        "When you click this button, another menu item appears, called  " & Chr(34) & "RE-SCORING..." & Chr(34) & ".  You Select" & " " &
        "the tag you want to change from the list which appears, and Double-click it.  " & vbCrLf &
        "  " & vbCrLf &
        "Changes appear as you enter them, but Nothing is recorded until you click SAVE. This allows you to experiment." & " " &
        "(Click In the Nil box to show the SAVE button If no changes are made.) " & vbCrLf &
        "  " & vbCrLf
            Case 2
' Page 2 refers to the 'RE-SCORING... What to change...' menu for the detailed cases. It ends with
' the warning that new tags cannot be scored until '<<Resume' is clicked.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "See the  " & Chr(34) & "RE-SCORING... What to change...  " & Chr(34) & " menu  for  help On Brief punches, boundaries between" & " " &
        "sequential courses, finish times, broken or missed punches, or to add a manual score which" & " " &
        "over-rides just about everything. " & vbCrLf &
        "  " & vbCrLf &
        "After clicking SAVE, the button changes to PRINT. Click this If you need a printout. " & vbCrLf &
        "  " & vbCrLf &
        "YOU CANNOT SCORE New TAGS While In RE_SCORE MODE. Click  " & Chr(34) & "<<Resume  " & Chr(34) & " To Continue normal scoring." & " " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Checking elapsed time for a returned team on a duration-limited course. This needs more than
    ''' 15 minutes since FINISH and more than 30 minutes to closure, and the score is not saved.
    ''' </summary>
    Private Sub TagScanning()

' The logged tag is 'HelpMaster.Tag scanning', with a space, and not the method name TagScanning.
' That text is what identifies this topic's entries in the log.
SUBMESSAGE = "HelpMaster.Tag scanning"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' PageMax is 1, yet only PageNum picks the case. PageNum 2 still reaches Case 2, which
        ' appends the heading and nine spacer lines.
        PageMax = 1
        HelpMessage = ""

        Select Case PageNum
            Case 1
' The text states two conditions as literals in this string: more than 15 minutes since a FINISH
' punch, and more than 30 minutes before course closure. Nothing in this sub checks them.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "With duration-limited Courses (eg. 15 hours in 24), teams who have returned " & vbCrLf &
        "and rested, may wish to know how much Course time they still have available to them. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "Provided that it is more than 15 minutes since they used a 'FINISH' Punch, " & vbCrLf &
        "and provided there is more than 30 minutes to the course closure time, " & vbCrLf &
        "you can read any one of their Tags to show their elapsed time. " & vbCrLf &
        "  " & vbCrLf &
        "Their score is NOT saved, and the Tag must be re-read when the team finally finishes. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case 2
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Three pages on adding a failed punch to several teams at once, the AddPunchList window, and
    ''' missed DEPART or FINISH punches.
    ''' </summary>
    Private Sub PunchFail()

SUBMESSAGE = "HelpMaster.PunchFail"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Three pages: entering a failed punch for several teams at once, the AddPunchList window,
        ' and missed DEPART or FINISH punches.
        PageMax = 3
        HelpMessage = ""

        Select Case PageNum
            Case 1
                ' Page 1's heading is the caption alone with no page number, while pages 2 and 3
                ' add " Page " and the number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "Keep a written record Of teams who you believe have found a punch but could NOT record from it." & " " &
        "You need their team number AND the punch number.  " & vbCrLf &
        "  " & vbCrLf &
        "Almost certainly, several teams will have the same problem and it is much easier to do them all at once," & " " &
        "when scoring has ended or nearly ended. " & vbCrLf &
        "  " & vbCrLf &
        "Click the  " & Chr(34) & "Re-score>>  " & Chr(34) & " button and click  " & Chr(34) & "PUNCH failure..." & Chr(34) & ". A brown window opens.  " & vbCrLf &
        "  " & vbCrLf &
        "Enter the broken punch number In the top white box, and the teams you want to add to In the bottom white box." & " " &
        "The team numbers should be separated by a comma. Then click OK. " & vbCrLf &
        "  " & vbCrLf &
        "If scoring is not complete, you can add punches to the later teams In the same way. " & vbCrLf &
        "  " & vbCrLf
            Case 2
' Here several pieces are joined with & alone, without the separate " " used elsewhere. The
' trailing space inside each literal keeps the words apart, as in "the failed " & "punch
' number(s)".
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "After processing a failed Punch, a small window called 'AddPunchList'  opens with the failed " &
        "punch number(s) in it. " & vbCrLf &
        "If you click on a punch number it turns yellow. This means that the next tag you read will have the failed " &
        "punch added to it. " & vbCrLf &
        "The punch number turns grey again after each tag reading. " & vbCrLf &
        "  " & vbCrLf &
        "Although this system works, it is not as convenient as adding a failed punch to several teams at once, " & vbCrLf &
        "as described on the first page. " & vbCrLf &
        "  " & vbCrLf &
        "A record of punches with failures can be seen from the 'TOOLS.. Show Failed Punch list' menu. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case 3
' Page 3 only redirects to the 'Inserting a Punch into a Tag record' topic, then adds spacer
' lines.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "If a DEPART or FINISH Punch has been missed, you can manually insert one. " & vbCrLf &
        "See the 'Inserting a Punch into a Tag record' Help item for details. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            ' Case Else and Exit Sub share one line through the colon separator, which behaves the
            ' same as the two-line form used in the other topics.
            Case Else : Exit Sub
        End Select
        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Why a missed FINISH, DEPART or BRIEF punch is inserted rather than handled as a failed
    ''' punch. One unfinished Tag scores zero and takes the rest of its team to zero.
    ''' </summary>
    Private Sub SCOREdisplay()

SUBMESSAGE = "HelpMaster.SCOREdisplay"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' PageMax is 1, but Case 2 below is still chosen whenever PageNum is 2. That case appends
        ' the numbered heading and ten spacer lines.
        PageMax = 1
        HelpMessage = ""

        Select Case PageNum
            Case 1
                ' The worked case in this text: one Tag without a FINISH punch scores zero, and
                ' each other Tag in its team then scores zero too, because they all 'missed' that
                ' Tag's punches.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "Punch failures for normal Punches are best handled using the 'Failed Punch' method. " & vbCrLf &
        "However in special cases, you may need to 'insert' a punch into a Tag record. " & vbCrLf &
        "This would particularly apply to a missed FINISH, DEPART, or BRIEF Punch. " & vbCrLf &
        "  " & vbCrLf &
        "For example, if you have one Tag in a team which did not use a FINISH Punch, " & vbCrLf &
        "their score will be zero, and the rest of the team will also score zero " & vbCrLf &
        "because 'Some of their team have missed' all of the punches of the un-finished Tag. " & vbCrLf &
        "  " & vbCrLf &
        "The only way to fix this is to insert a FINISH Punch at the end of the Tag record. " & vbCrLf &
        "(You will need to know what finish time to allocate to the punch.) " & vbCrLf &
        "  " & vbCrLf &
        "The same situation might arise for a missed DEPART puhch in a duration-limited course. " & vbCrLf &
        "  " & vbCrLf
            Case 2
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
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on inserting and deleting punches in a Tag record. An inserted punch's time
    ''' defaults to midway between its neighbours, and each change must be saved.
    ''' </summary>
    Private Sub SCOREdisplay1()

SUBMESSAGE = "HelpMaster.SCOREdisplay1"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' Two pages: page 1 covers selecting a line and inserting a punch, and page 2 covers
        ' deleting, with SAVE required after either.
        PageMax = 2
        HelpMessage = ""

        Select Case PageNum
            Case 1
' The heading has no page number. By the text's rule the default time is midway between the
' neighbours, so punches at 10:00 and 10:40 would pre-load 10:20.
HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "Re-score the required Tag, and its record shows in the SCORE window. " & vbCrLf &
        "Select a line in the window by clicking on it. It turns red. " & vbCrLf &
        "(Click again to de-select it.) " & vbCrLf &
        "  " & vbCrLf &
        "To INSERT a punch, select the line below where you want to insert. " & vbCrLf &
        "To DELETE a punch, select the line you want to delete. " & vbCrLf &
        "  " & vbCrLf &
        "To INSERT the punch, use the EDIT.. INSERT menu. " & vbCrLf &
        "Another window opens where you select which Punch to insert. " & vbCrLf &
        "Choose a punch and click 'ACCEPT'. " & vbCrLf &
        "Then a Date window opens where you choose the time of punching. By default, " & vbCrLf &
        " this is pre-loaded with the middle time between the surrounding punches. " & vbCrLf &
        "Click 'ACCEPT to insert it.' " & vbCrLf &
        "  " & vbCrLf &
        "After inserting a Punch, the line changes colour to Blue. " & vbCrLf &
        "You MUST 'SAVE' the change. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case 2
' Page 2 covers deletion and its colour cue. A deleted punch turns the line above it magenta, just
' as an inserted one turns its line blue on page 1, and both need SAVE.
HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
        "  " & vbCrLf &
        "You can use the EDIT... Menu to DELETE a punch as well. " & vbCrLf &
        "To DELETE a Punch, select the line you want to remove, and use EDIT.. DELETE. " & vbCrLf &
        "  " & vbCrLf &
        "The punch is removed, and the line above it changes colour to Magenta. " & vbCrLf &
        "Again, you MUST 'SAVE' the change. " & vbCrLf &
        "  " & vbCrLf &
        "You can remove 'Inserted' Punches by deleting them. " & vbCrLf &
        "  " & vbCrLf &
        "With 'CHAIN' Courses, you must 'SAVE' before going to a previous course. " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf &
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Punch edits are kept in EditNNNN.txt in the ScoredTags folder, separate from the Rawtag
    ''' file. This page explains how they survive deleting scored records.
    ''' </summary>
    Private Sub SCOREdisplay2()

SUBMESSAGE = "HelpMaster.SCOREdisplay2"
        If ERRORTRAP Then
            On Error Resume Next
        End If
        ' PageMax is 1. The content is in Case 1, while Case 2 appends only a numbered heading and
        ' spacer lines if PageNum is 2.
        PageMax = 1
        HelpMessage = ""

        Select Case PageNum
            Case 1
' The text names the edit file 'EditNNNN.txt' with NNNN as the Tag ID, so for the four-letter ID
' APAQ the name would read EditAPAQ.txt in the ScoredTags folder.
HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
        "  " & vbCrLf &
        "The Rawtag file for the tag is not changed. Any added or removed punches are recorded " & vbCrLf &
        "as  a file 'EditNNNN.txt' in the 'ScoredTags' folder, where NNNN is the Tag ID. " & vbCrLf &
        "  " & vbCrLf &
        "These are normally preserved when you 'Delete ALL scored records' " & vbCrLf &
        "but you will be given the option of keeping or deleting them. " & vbCrLf &
        "  " & vbCrLf &
        "CLick 'YES' (the default) when asked to preserve the changes if you want to keep them. " & vbCrLf &
        "  " & vbCrLf &
        "You can NOT remove the edits from the 'Remove manual editing' button. " & vbCrLf &
        "  " & vbCrLf
            Case 2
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
        "  " & vbCrLf
            Case Else
                Exit Sub
        End Select

        LoadHelpBox()

        ' As in every topic here, Err is checked once after LoadHelpBox. A failure while building
        ' the string and one while loading the box lead to the same single ADDtoLOG call.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

#End Region

End Class
