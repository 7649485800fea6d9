' Builds the paged help text for this WPF window, with one private routine per help topic. Each
' routine turns the shared page number into one block of text and hands it on for display. Every
' routine follows the same order: it names itself in SUBMESSAGE, optionally turns on unstructured
' error trapping, stores its page count in PageMax, clears HelpMessage, picks the page text with
' Select Case on PageNum, then calls LoadHelpBox and calls ADDtoLOG if an error was skipped.
' PageNum, PageMax and HelpMessage are Shared, so one page position and one message exist for all
' instances, and whoever sets PageNum before calling a topic decides which page is built. A
' PageNum with no matching Case ends the routine early, leaving HelpMessage empty and LoadHelpBox
' uncalled.
Imports System.Windows.Controls.Primitives
Imports System.IO

Partial Public Class HelpMaster
    Inherits System.Windows.Window

    ''' <summary>
    ''' Holds the text of the page most recently built by a topic routine. Each routine clears it
    ''' before concatenating, so no text carries over from another topic or page. Being Public
    ''' Shared, it is one value for the whole program rather than one per window, and it stays empty
    ''' after a routine leaves through its Case Else.
    ''' </summary>
    Public Shared HelpMessage As String
    ''' <summary>
    ''' Heading text placed after a leading space at the top of every page; the routines below only
    ''' read it. If it is Nothing, the &amp; operator treats it as an empty string, so the page
    ''' still builds and simply starts with the space.
    ''' </summary>
    Private HelpCaption As String
    ''' <summary>
    ''' Page to build, counted from 1; the routines only read it. A value below 1, or above the
    ''' highest Case in the routine called, falls to Case Else and exits before anything is handed
    ''' to LoadHelpBox.
    ''' </summary>
    Public Shared PageNum As Integer
    ''' <summary>
    ''' Page count of the topic called last. Each routine writes it before looking at PageNum, so it
    ''' is updated even when the requested page does not exist. The values set in this class run
    ''' from 1 to 5.
    ''' </summary>
    Public Shared PageMax As Integer

#Region "50a. User Guidance"

    ''' <summary>
    ''' Two pages on failed or lost tags. Page 1 covers scoring the team on its remaining tags, the
    ''' Lost TAG menu and the Ignore manual score, which marks the team with an asterisk. Page 2
    ''' covers a team with no usable tag and a punch that was recorded on some of a team's tags but
    ''' not others.
    ''' </summary>
    Private Sub TagFail()
        ' Set as the very first step, before anything that could fail, so that it already names
        ' this routine when the error check at the end runs.
        SUBMESSAGE = "HelpMaster.TagFail"
        ' When ERRORTRAP is False, no handler is enabled: a run-time error leaves the routine as
        ' an exception and the log call at the end never runs. When it is True, a failing
        ' statement is skipped, execution goes on with the next line, and Err keeps the error
        ' number for the final check.
        If ERRORTRAP Then On Error Resume Next

        ' Assigned before the page is chosen, so PageMax reads 2 for this topic after the call
        ' whether or not PageNum matched a page; for example, PageNum 3 still leaves PageMax at 2
        ' and HelpMessage empty.
        PageMax = 2
        ' Clearing first means the concatenation below starts from nothing, so text never builds
        ' up across repeated calls, and an unmatched page leaves an empty message rather than the
        ' previous topic's text.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 puts no Page label after the caption, while page 2 does. ChrW(34) is the
                ' double-quote character, so the menu names appear in quotes; vbCrLf is a carriage
                ' return plus line feed.
                HelpMessage = HelpMessage & " " & HelpCaption &
                              vbCrLf & "Tag failures are rare. If only one punch has failed on only one tag, be suspicious. If a tag has failed on many punches, or the tag has been lost, the team can be scored on the other tag or tags. " &
                              vbCrLf & "  " & vbCrLf &
                              "Make sure the rest of the team is scored. If there are NO scored tags for this team, see the next page." &
                              vbCrLf & "  " & vbCrLf &
                              "If the faulty tag is completely un-readable or has been lost, from the  " & ChrW(34) & "Team scoring...  " & ChrW(34) & " menu, click  " & ChrW(34) & "Lost TAG... " & ChrW(34) & ".You will be guided through a process to choose the team. " & vbCrLf &
                              "A Rawtag file will be created for the lost Tag, which will be a duplicate of one of the scored tags. " & vbCrLf &
                              "This will automatically be scored. " & vbCrLf &
                              "  " & vbCrLf &
                              "If the faulty tag has been partially scored, (other than a failed Punch,) re-score it and enter a manual score of  " & ChrW(34) & "Ignore" & ChrW(34) & vbCrLf &
                              "Then Click SAVE. Results will be based on the tags already scored, but there will be a '*' beside the team number and final score. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Worked example: with PageNum 2 and a caption of Tag help, the message begins "
                ' Tag help Page 2  " followed by CR LF, because & turns the integer into its
                ' digits.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "If all the team's tags fail, or if this is the only tag for the team, create a Rawtag file as described above from the 'Team scoring... Lost Tag menu. " & vbCrLf &
                              "Enter the Team number and click 'ACCEPT'. A RawTag file will be created, and scored with zero score. " & vbCrLf &
                              "Then re-score the Tag and either give a manual score, or EDIT the score window to add punches and timestamps. " & vbCrLf &
                              "This is laborious so it may have to wait until you have time. Easiest to just give a manual score." & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "If a partial punch failure has caused some tags in a team to record it but not others,  " & vbCrLf &
                              "Re-score any of the tags and add a punch failure to the team. It is very likely that other teams will have the same problem with that punch. " & vbCrLf &
                              "If this is the only team, be suspicious. " & vbCrLf &
                              "  " & vbCrLf &
                              "Note that when you click'Results', an automatic scan is done for partially failed punches and you will get a message. " & vbCrLf &
                              "  " & vbCrLf
            ' Catches 0, negative values and anything above 2. Exit Sub skips both LoadHelpBox and
            ' the Err check below.
            Case Else
                Exit Sub
        End Select
        ' Reached only when a Case matched, so LoadHelpBox is always called with HelpMessage
        ' holding a complete page.
        Call LoadHelpBox()

        ' Err.Number can be non-zero only when trapping was on and a statement above raised an
        ' error that Resume Next stepped over. That includes an unhandled error inside
        ' LoadHelpBox, after which execution resumes here. Err holds only the most recent such
        ' error.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on editing a scored tag record. Page 1 walks through selecting the line below the
    ''' insertion point, the EDIT insert, choosing the punch and its time, and the required SAVE.
    ''' Page 2 gives the EditNNNN.txt store in the ScoredTags folder, where NNNN is the tag ID, then
    ''' the delete steps and the line colours that mark edits.
    ''' </summary>
    Private Sub InsertPunch()
        ' The routine name goes into SUBMESSAGE first, as in every topic, so it is in place before
        ' any step that could raise an error.
        SUBMESSAGE = "HelpMaster.InsertPunch"
        If ERRORTRAP Then On Error Resume Next

        ' Two pages are declared, matching the two Cases with text below.
        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Each "  " & vbCrLf adds a line of just two spaces, which shows as a blank line;
                ' adding or removing them changes only the vertical spacing of the page.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "Punch failures for normal Punches are best handled using the 'Failed Punch' method. " & vbCrLf &
                              "However in special cases, you may need to 'insert' a punch into a Tag record. " & vbCrLf &
                              "This would particularly apply to a missed FINISH or DEPART Punch. " & vbCrLf &
                              "  " & vbCrLf &
                              "Re-score the required Tag, and its record shows in the SCORE window. " & vbCrLf &
                              "Then, put the mouse cursor over the line just below where you want to insert, " & vbCrLf &
                              "and double-click. The line turns red to show it is selected. " & vbCrLf &
                              "  " & vbCrLf &
                              "Use the EDIT... Menu to INSERT a punch.  " & vbCrLf &
                              "Another window opens where you select a Punch to insert. Click 'ACCEPT' after your selection. " & vbCrLf &
                              "Find your desired Punch and click 'ACCEPT. A second window open, which allows you " & vbCrLf &
                              "  " & vbCrLf &
                              "to set the time of punching. By default, it is pre-loaded with the middle-time " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "After inserting a Punch, the line changes colour to Blue. " & vbCrLf &
                              "You MUST 'SAVE' the change. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 repeats the caption with a Page label, for example " Edits Page 2  " when
                ' the caption is Edits and PageNum is 2.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "Punch insertions are stored as 'EditNNNN.txt' in the 'ScoredTags' folder, " & vbCrLf &
                              "where NNNN is the Tag ID. " & vbCrLf &
                              "These are normally kept when you 'Delete ALL scored records' but you will be queried. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "You can use the EDIT... Menu to DELETE a punch as well. " & vbCrLf &
                              "To DELETE a Punch, select the line you want to remove, and use EDIT.. DELETE. " & vbCrLf &
                              "  " & vbCrLf &
                              "The punch is removed, and the line above it changes colour to Magenta. " & vbCrLf &
                              "Again, you MUST 'SAVE' the change. " & vbCrLf &
                              "  " & vbCrLf &
                              "If the punch you removed was an 'Inserted' one, there is no colour change " & vbCrLf &
                              "in the previous line. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Any page other than 1 or 2 leaves here without building text, and PageMax stays at
            ' the 2 set above.
            Case Else
                Exit Sub
        End Select
        ' Called only after a Case has filled HelpMessage.
        Call LoadHelpBox()

        ' Logs only an error that was stepped over while trapping was on; with trapping off, this
        ' line is never reached after an error.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page for teams that did not report but were assigned tags: mark them as Absent,
    ''' Withdrawn, DNS or No show in the spreadsheet and re-create tagnums.txt. A Case 2 also exists
    ''' and builds a page of only the caption, its Page label and blank lines.
    ''' </summary>
    Private Sub TeamNoShow()
        ' Records this routine's name before the error trap is set, as every topic does.
        SUBMESSAGE = "HelpMaster.TeamNoShow"
        If ERRORTRAP Then On Error Resume Next

        ' PageMax is set to 1 here, yet a PageNum of 2 still matches the Case 2 below.
        PageMax = 1
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' The four suggested team names are wrapped in ChrW(34) quotes inside the text.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "Teams who failed to report at registration, but had tags assigned to them, will still appear In the results, and more importantly, they will report as Missing When you click Tools...Find unscored teams.  " & vbCrLf &
                              "  " & vbCrLf &
                              "Use the spreadsheet to give them a team name Of   " & ChrW(34) & "Absent" & ChrW(34) & ",   " & ChrW(34) & "Withdrawn" & ChrW(34) & ",   " & ChrW(34) & "DNS  " & ChrW(34) & "  or  " & ChrW(34) & "No show" & ChrW(34) & ". Then re-create your tagnums.txt file With the New team names. " & vbCrLf &
                              "  " & vbCrLf &
                              "This information is also available On Page 3 Of the spreadsheet HELP menu. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Holds only the heading line and seven two-space lines; no guidance text is added
                ' for this page.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Covers every PageNum except 1 and 2; nothing is handed to LoadHelpBox.
            Case Else
                Exit Sub
        End Select
        ' Reached with either the one-page text or the heading-only Case 2 page.
        Call LoadHelpBox()

        ' Logging happens only for an error stepped over under ERRORTRAP.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages of text on teams that split up, are injured or go over the time limit. Page 1
    ''' covers scoring them anyway, re-forming with a new number and unused tags for championship
    ''' events, and withdrawing a team by typing withdrawn into the manual score box. Page 2 covers
    ''' Ignore for the members who are not continuing. A Case 3 builds a heading-only page.
    ''' </summary>
    Private Sub TeamWithDrawn()
        ' Named first so the name is in place before the error trap and the page build.
        SUBMESSAGE = "HelpMaster.TeamWithDrawn"
        ' Same trap as the other topics: skipping and logging only when ERRORTRAP is True.
        If ERRORTRAP Then On Error Resume Next

        ' PageMax is 2, while three Cases exist below; Case 3 is built only if PageNum arrives as
        ' 3.
        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 uses ChrW(34) around "Re-score>>" and "withdrawn", and says a withdrawn
                ' team scores zero and moves to the bottom of the results.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "A team who splits up, injured, or is over the time limit can still have their tags scored. " & vbCrLf &
                              "You should do this anyway, to prevent them being reported as not returned. " & vbCrLf &
                              "  " & vbCrLf &
                              "If the team has returned to Administration un-aided, their score is legitimate. " & vbCrLf &
                              "In this Case, If it is a Championship Event, the continuing people must re-form into a New team. " & vbCrLf &
                              "The New team must be given a New team number, and New, un-used Tags. " & vbCrLf &
                              "  " & vbCrLf &
                              "If the team returned With help,  for  example, a car ride, they must be 'withdrawn'. " & vbCrLf &
                              "To withdraw a team, score their tags, then open the  " & ChrW(34) & "Re-score>>  " & ChrW(34) & " extension and double-click one of their tags. " & vbCrLf &
                              "Click in the manual score box which shows 'Nil' and type  " & ChrW(34) & "withdrawn" & ChrW(34) & ". Their score will show as zero. Click  " & ChrW(34) & "SAVE" & ChrW(34) & ". They will now appear at the bottom of the Results list. " & vbCrLf &
                              "  " & vbCrLf &
                              "For non-championship events you may wish to use other options. See the next page. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 also notes that a later scoring of the same tag replaces the earlier one,
                ' so a re-read tag reflects its latest punches.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "If you want to withdraw some of the team but score the remainder, " & vbCrLf &
                              "or allow the remainder to continue as the original team, " & vbCrLf &
                              "you can choose to 'Ignore' the tags of the people who are not continuing. " & vbCrLf &
                              "  " & vbCrLf &
                              "re-score each tag of the withdrawing people and in the 'Nil' manual score box, enter 'Ignore'. " & vbCrLf &
                              "Don't forget to click 'SAVE'. " & vbCrLf &
                              "  " & vbCrLf &
                              "Note: a scored Tag can be re-read again after continuing in the event. " & vbCrLf &
                              "A later scoring will over-ride the earlier one. " & vbCrLf &
                              "  " & vbCrLf
            Case 3
                ' Holds only the heading and four two-space lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' PageNum 4 or more, or below 1, ends the routine with HelpMessage empty.
            Case Else
                Exit Sub
        End Select
        ' Called for any of the three built pages.
        Call LoadHelpBox()

        ' Only errors stepped over while trapping was on are logged.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page telling the user how to set a new finish time from the Re-score extension with a
    ''' calendar. The calendar starts at the course finish time, and the score follows each change
    ''' until SAVE. Case 2 yields a heading-only page.
    ''' </summary>
    Private Sub FinishTime()
        'Help notes for changing a team's finish time
        SUBMESSAGE = "HelpMaster.FinishTime"
        ' SUBMESSAGE is already set on the line above, so a trapped error in this routine can be
        ' traced to it.
        If ERRORTRAP Then On Error Resume Next

        ' One page declared; Case 2 below still builds a page when PageNum is 2.
        PageMax = 1
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 quotes the "Re-score>>" and "Alter finish time" labels with ChrW(34) and
                ' points to the re-scoring menu that shows the same message.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "You can correct someone's Finish time. This is useful if they forgot to use a finish punch. " & vbCrLf &
                              "  " & vbCrLf &
                              "Open the  " & ChrW(34) & "Re-score>>  " & ChrW(34) & " extension and double-click on their tag. Click  " & ChrW(34) & "Alter finish time  " & ChrW(34) & " and a calendar will show where you can set a new time. " & vbCrLf &
                              "  " & vbCrLf &
                              "The calendar initially shows the course finish time. Use the buttons to advance or retard the time. Their score will change as you do so. Click SAVE when finished. " & vbCrLf &
                              "  " & vbCrLf &
                              "The  " & ChrW(34) & "RE-SCORING... What to change...  " & ChrW(34) & " menu also shows this message. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Only the heading line and five two-space lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Anything but 1 or 2 exits before display, and PageMax remains 1.
            Case Else
                Exit Sub
        End Select
        ' Runs after either page has been built.
        Call LoadHelpBox()

        ' Runs ADDtoLOG only when Err holds a non-zero number after the skipped error.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page on adding a manual number to a tag's score. The text says the number entered in the
    ''' Nil box, which may be negative, is added to the score as it is typed and is kept only after
    ''' SAVE. Case 2 gives a heading-only page.
    ''' </summary>
    Private Sub ManualScore()
        ' The name is stored before trapping starts, in the same order as every other topic.
        SUBMESSAGE = "HelpMaster.ManualScore"
        ' The descriptive comment sits after this line, and PageMax is set after it, so the trap
        ' is already active when PageMax is assigned.
        If ERRORTRAP Then On Error Resume Next
        'Help notes for adding a manual score to a tag or team

        PageMax = 1
        ' Cleared after PageMax is set, as in every topic, so an unmatched page ends with an empty
        ' message.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 quotes the Nil label with ChrW(34) and ends with a reminder that every
                ' tag in a team may need the same correction.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "Scores are best adjusted by correcting missing punches or finish times etc., but if all else fails you can add a score to the total. Re-score the tag, and enter a number in the  " & ChrW(34) & "Nil  " & ChrW(34) & " box. Negative numbers are OK too. " & vbCrLf &
                              "  " & vbCrLf &
                              "The number you enter is added to the score as you type. Click SAVE when finished. " & vbCrLf &
                              "  " & vbCrLf &
                              "You may have to correct all tags in a team in some circumstances. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Heading line plus seven two-space lines and no further text.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' PageNum 0, a negative value or 3 and above ends here with nothing displayed.
            Case Else
                Exit Sub
        End Select
        ' Called only after Case 1 or Case 2 has filled HelpMessage.
        Call LoadHelpBox()

        ' Logs a stepped-over error, if any.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on the BRIEF punch options. Page 1 covers allowing BRIEF at tag start, which must
    ''' be on before scoring if many people skipped the punch, and the BRIEF from line choice. Page
    ''' 2 covers chain courses, which need a brief punch between courses.
    ''' </summary>
    Private Sub BriefChange()
        ' Set before the trap, like every other topic.
        SUBMESSAGE = "HelpMaster.BriefChange"
        ' Errors are skipped only when ERRORTRAP is True; otherwise they leave the routine
        ' unlogged.
        If ERRORTRAP Then On Error Resume Next
        'Help notes for using BRIEF punch option

        PageMax = 2
        ' Reset after PageMax, so no earlier topic's text survives into this one.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Unlike most topics, page 1 also carries the Page label, so it begins with "
                ' caption Page 1  " before CR LF.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "If a BRIEF punch has not been used, click  " & ChrW(34) & "BRIEF punch...allow BRIEF at tag start  " & ChrW(34) & " from the menu. For an individual tag, do this and then re-score the tag. " & vbCrLf &
                              "  " & vbCrLf &
                              "If many people have not used a brief punch, enable this option before scoring the tags. " & vbCrLf &
                              "  " & vbCrLf &
                              "Another option is to re-score a tag, and  click  " & ChrW(34) & "BRIEF punch... BRIEF from line...  " & ChrW(34) & " from the menu. A box appears saying  " & ChrW(34) & "Brief from line 1  " & ChrW(34) & " and there is an up-arrow and a down-arrow beside it.  " & vbCrLf &
                              "(Note that you must be in Re-score >  mode, and have re-scored a tag, for this menu item to appear.) " & vbCrLf &
                              "  " & vbCrLf &
                              "Adjust the brief to the line you want, and click SAVE. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 stresses that having everyone use a brief punch is better than correcting
                ' it afterwards.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "For  " & ChrW(34) & "Chain  " & ChrW(34) & " courses, a brief punch must be used between each course. If this has been overlooked, you may find this option useful.  " & vbCrLf &
                              "  " & vbCrLf &
                              "It is MUCH BETTER to make sure that everyone uses a brief punch though. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Any page outside 1 and 2 stops before LoadHelpBox and before the error check.
            Case Else
                Exit Sub
        End Select
        ' Reached only with a built page.
        Call LoadHelpBox()

        ' Calls ADDtoLOG only when a trapped error left Err.Number non-zero.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on erasing tags as they are read. Page 1 explains that the erase happens on the
    ''' tag's next punch and that unchecking the option and re-scoring undoes it. Page 2 warns not
    ''' to erase tags that are still in use, as in chain or time-limited courses.
    ''' </summary>
    Private Sub EraseTags()
        ' Name recorded ahead of the trap.
        SUBMESSAGE = "HelpMaster.EraseTags"
        ' Trap enabled only under ERRORTRAP; the Err check at the end depends on it.
        If ERRORTRAP Then On Error Resume Next
        'Help notes for erasing tags

        PageMax = 2
        ' Starts the message empty so the Case text is the whole page.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 carries the Page label like BriefChange and ends by pointing to the
                ' caution on page 2.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "Un-erased Tags are a major source of errors. " & vbCrLf &
                              "  " & vbCrLf &
                              "You can erase Tags as they are read, by checking " & ChrW(34) & "Erase Tags when read." & ChrW(34) & " from the TOOLS... Menu. " & vbCrLf &
                              "  " & vbCrLf &
                              "This triggers an auto-erase action in the Tag, the next tine it connects to a Punch. " & vbCrLf &
                              "You can still read the Tag provided it has not been punched. " & vbCrLf &
                              "You can also un-erase the Tag by un-checking the " & ChrW(34) & "Erase Tags when read." & ChrW(34) & vbCrLf &
                              " option, and re-scoring the Tag. " & vbCrLf &
                              "  " & vbCrLf &
                              "CAUTION - Read  the next page. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' The caution page ends with "Erase them ONLY at the final reading."
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "CAUTION - - -  " & vbCrLf &
                              "  " & vbCrLf &
                              "You must be careful NOT to erase if the Tags are still in use, such as in a CHAIN course, " & vbCrLf &
                              "or in a time-limited course such as a 15-in-23 course. " & vbCrLf &
                              "  " & vbCrLf &
                              "Erase them ONLY at the final reading. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' An unmatched page number leaves HelpMessage empty and skips display.
            Case Else
                Exit Sub
        End Select
        ' Always follows a matched Case.
        Call LoadHelpBox()

        ' Only a skipped error is logged.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' One page on printing a tag printout. By default a team prints only when it is fully scored;
    ''' unchecking the menu option gives one printout per tag, and any tag can be reprinted through
    ''' the SAVE button, which turns into PRINT. Case 2 is heading-only.
    ''' </summary>
    Private Sub TeamPrintouts()
        ' Stored before the trap is set.
        SUBMESSAGE = "HelpMaster.TeamPrintouts"
        ' The same trap as the other topics.
        If ERRORTRAP Then On Error Resume Next
        'Help notes for printing individual tags

        PageMax = 1
        ' Cleared after PageMax is set to 1.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 quotes the menu label with ChrW(34).
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "By default, a printout occurs only after the whole team has scored. This saves time and paper. The printout is usually for only one tag, if scores are equal. " & vbCrLf &
                              "  " & vbCrLf &
                              "Uncheck the  " & ChrW(34) & "TEAM scoring... Print only when whole team scored  " & ChrW(34) & " menu to allow a printout for each tag. " & vbCrLf &
                              "  " & vbCrLf &
                              "You can also re-score each tag, click in the Nil box to show the SAVE button, click it, then click PRINT. (The SAVE button changes to PRINT after saving.) " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Heading plus seven two-space lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Catches any PageNum other than 1 and 2.
            Case Else
                Exit Sub
        End Select
        ' Called after either Case.
        Call LoadHelpBox()

        ' Logs only under trapping, when Err is non-zero.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on printing results. Page 1 covers choosing courses and result types, the PRINT
    ''' button and the scan for partly failed punches that runs when PRINT RESULTS is clicked. Page
    ''' 2 covers the results menu and points to the printer defaults help.
    ''' </summary>
    Private Sub Results()
        'Help notes for completed scoring and results processing
        SUBMESSAGE = "HelpMaster.Results"
        ' Trap set after SUBMESSAGE, so the name is in place first.
        If ERRORTRAP Then On Error Resume Next

        ' Two pages, matching the two Cases with text.
        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Inside a string literal a doubled quote stands for one quote character, so the
                ' text shows " -to PRINTER " in quotes; this is the only routine here that uses
                ' that form rather than ChrW(34) or single quotes.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "When scoring is finished, click  " & ChrW(34) & "PRINT RESULTS" & ChrW(34) & ". A new window opens " & vbCrLf &
                              "where you select which course or courses you want, and whether you want " & vbCrLf &
                              "ALL results, or just section winners, or all results for each category. " & vbCrLf &
                              "  " & vbCrLf &
                              "Click the yellow PRINT button. " & vbCrLf &
                              "Make sure that the  "" -to PRINTER  "" box is checked. " & vbCrLf &
                              "  " & vbCrLf &
                              "Note: When you click the 'PRINT RESULTS' window, a search is made, " & vbCrLf &
                              "using the Failed Punch list, to see if any teams may have partially scored. " & vbCrLf &
                              "If some are found, you are given the option of automatically correcting them, " & vbCrLf &
                              "ignoring them and printing results anyway, or changing them yourself. " & vbCrLf &
                              "  " & vbCrLf &
                              "Automatically correcting them is the easiest option. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 says NAMES should always be included in the results.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "A menu provides options for printer setup, and what information  " & vbCrLf &
                              "is included in the results. NAMES should always be included. " & vbCrLf &
                              "  " & vbCrLf &
                              "See the 'Changing Printer defaults' help for more details on printer setup. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Exits with nothing built for any page but 1 or 2.
            Case Else
                Exit Sub
        End Select
        ' Reached only when a page matched.
        Call LoadHelpBox()

        ' Logs a trapped error, if any.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages on the search window. Page 1 covers the three modes, name, team and punch, and
    ''' notes that punch searches read scored tags rather than the punches themselves. Page 2 says
    ''' what each mode lists, and that a punch number matches every punch with that number while an
    ''' ID code matches one punch.
    ''' </summary>
    Private Sub Searching()
        'Searching for a team or person
        SUBMESSAGE = "HelpMaster.Searching"
        ' Trap enabled only when ERRORTRAP is True.
        If ERRORTRAP Then On Error Resume Next

        ' Two pages, and both Cases below have text.
        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Single quotes mark the button and menu names on this page, so no ChrW(34) is
                ' needed.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "Find a person or team by searching for a name or number. " & vbCrLf &
                              "Use the 'Tools... SEARCH menu. A window opens, where you enter search options. " & vbCrLf &
                              "Click 'For a NAME' if you know a person or team name.  " & vbCrLf &
                              "Click 'For a TEAM' if you know the team number. " & vbCrLf &
                              "Click 'For a PUNCH' if you want to find who has visited a particular Punch. " & vbCrLf &
                              "(This information is extracted from Tags which have already been scored, " & vbCrLf &
                              "NOT from actual Punches.) " & vbCrLf &
                              "  " & vbCrLf &
                              "Enter a name, part name, or number in the white box and click 'SEARCH'. " & vbCrLf &
                              "  " & vbCrLf &
                              "Preliminary results are shown in the listbox at the bottom of the window. " & vbCrLf &
                              "  " & vbCrLf &
                              "Click on an item in the list for more detailed information. " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 ends with ten two-space lines, which show as trailing blank lines.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "Searching for a NAME will show a summary of the team results, " & vbCrLf &
                              "with names, and Finish time and score for each tag. " & vbCrLf &
                              "  " & vbCrLf &
                              "Searching for a team NUMBER will show a list of the tags for that team. " & vbCrLf &
                              "Click any Tag to see its scored result file. " & vbCrLf &
                              "  " & vbCrLf &
                              "Searching for a PUNCH by ID code shows a summary of all visits to that punch. " & vbCrLf &
                              "Searching for a PUNCH by number shows visits to all punches with the same number. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' PageNum outside 1 and 2 returns without display or logging.
            Case Else
                Exit Sub
        End Select
        ' Called only after a page has been built.
        Call LoadHelpBox()

        ' Runs ADDtoLOG when a skipped error left Err set.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Five pages, the most of any topic here. They cover the four printing tasks, the single
    ''' printer, paper size and margin shared by all tasks, per-task orientation and fonts, test
    ''' prints, monospaced fonts for aligned columns, margins, and saving changes. For example,
    ''' PageNum 6 still sets PageMax to 5, then falls to Case Else with an empty message.
    ''' </summary>
    Private Sub PrinterTasks()
        'Help notes for the Printer Tasks (Tags, All results, Winners, Categories)
        SUBMESSAGE = "HelpMaster.PrinterTasks"
        ' Same trap pattern, after the name is recorded.
        If ERRORTRAP Then On Error Resume Next

        ' Five pages, matching Cases 1 to 5.
        PageMax = 5
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 has no blank line between the caption and the first sentence, unlike most
                ' other first pages.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "Use the Printer Setup window to select your Printer, paper size, and Page setup. " & vbCrLf &
                              "Defaults will be already loaded so you only need the Setup for making improvements. " & vbCrLf &
                              "Printer Setup is accessible from the MAIN Window, READTAGS, and RESULTS window menus.  " & vbCrLf &
                              "  " & vbCrLf &
                              "There are four printing tasks.  " & vbCrLf &
                              "  " & vbCrLf &
                              "READTAGS printing, which gives competitors their Tag score at the finish. " & vbCrLf &
                              "  " & vbCrLf &
                              "RESULTS printing for ALL results in score order - this shows every team, their score, and category placing. " & vbCrLf &
                              "  " & vbCrLf &
                              "RESULTS printing for WINNERS - This shows the first three teams in each category. " & vbCrLf &
                              "  " & vbCrLf &
                              "RESULTS printing by Categories. This shows all results but grouped into categories, showing the placings within that category. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 explains that orientation, font and font size can differ per task, while
                ' the printer, paper and margin are shared.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "You must choose one system printer for all four printing tasks, and one paper size and margin for that printer. " & vbCrLf &
                              "  " & vbCrLf &
                              "However, you can change the page Orientation, Font, and Fontsize for each task independently. " & vbCrLf &
                              "  " & vbCrLf &
                              "You cannot change READTAGS printing without using the Printer Settings window. " & vbCrLf &
                              "However, the RESULTS window allows you to change orientation for each task by clicking a button. " & vbCrLf &
                              "The setup for both Landscape and Portrait options is pre-defined in the PrinterChoices window, and you can have different setups for each RESULTS task. " & vbCrLf &
                              "You also choose which one of these options is the default one when the different RESULTS are started.  " & vbCrLf &
                              "  " & vbCrLf &
                              "The easiest way is to RESET EVERYTHING from the DEFAULTS... menu, and fine-tune from there. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 3
                ' Page 3 gives the defaults: Portrait for every task except OVERALL RESULTS, which
                ' is Landscape.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "Fine tuning consists primarily of selecting a font size which ensures that your printing fits on the page. " & vbCrLf &
                              "  " & vbCrLf &
                              "You can do a trial print from the PRINT.. Test page menu. " & vbCrLf &
                              "The test pages which print are representative of the print job you are testing. " & vbCrLf &
                              "  " & vbCrLf &
                              "By default, page orientation is Portrait for all tasks except OVERALL RESULTS which is Landscape. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 4
                ' Page 4 suggests a font size between 8 and 12 and lists monospaced fonts for
                ' column alignment.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "FONT family choices. " & vbCrLf &
                              "Some fonts are 'Monospaced' which means that all characters have equal widths. (like typewriters -) " & vbCrLf &
                              "This is useful if you have columns in your printouts, and you want the columns to align.  " & vbCrLf &
                              "This applies to TAG printing, and ALL RESULTS printing. " & vbCrLf &
                              "Monospaced fonts include Lucida Console, Consolas, Global Monospace, and Courier. " & vbCrLf &
                              "  " & vbCrLf &
                              "Other fonts may look nicer when you don't have to align columns. " & vbCrLf &
                              "Fonts such as Arial, Times New Roman, or Tahoma are suitable.  " & vbCrLf &
                              "Click the 'Show all fonts..' button to see available ones. There are many! " & vbCrLf &
                              "Click it again to reduce the displayed fonts to the initial small collection. " & vbCrLf &
                              "  " & vbCrLf &
                              "(HINT.. To see an example of your selected font, hold the right mouse button down over the seleted font.) " & vbCrLf &
                              "  " & vbCrLf &
                              "FONT SIZE is a compromise between readability and fitting everything into one line.  " & vbCrLf &
                              "Choose the largest size which fits comfortability. Likely to be between 8 and 12. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 5
                ' Page 5 gives the margin in millimetres, applied to all four sides, with 15 or 18
                ' suggested.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "The MARGIN setting is the distance (in mm) where printing starts from the left side of the page. " & vbCrLf &
                              "Some printers can start from the paper edge but others may not. A value of 15 or 18 is fine. " & vbCrLf &
                              "(The margin also applies to the other three sides of the paper.) " & vbCrLf &
                              "  " & vbCrLf &
                              "CHANGES. " & vbCrLf &
                              "If you make changes, a yellow 'SAVE' button shows. CLick this to save your changes. " & vbCrLf &
                              "If you close without saving, you will be asked if you wish to save. " & vbCrLf &
                              "  " & vbCrLf &
                              "(HINT... Hold the right mouse button down over the 'SAVE' button to see what you have changed.) " & vbCrLf &
                              "  " & vbCrLf &
                              "Your saved settings are preserved, and will re-load if you re-start the main window. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' Any page outside 1 to 5 exits with HelpMessage empty.
            Case Else
                Exit Sub
        End Select
        ' Called only with one of the five built pages.
        Call LoadHelpBox()

        ' Logs a stepped-over error when trapping was on.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Four pages on the printer setup window. They cover its three zones (printer, paper size and
    ''' margin for all tasks; the yellow orientation zone; the green font boxes), lines per page,
    ''' where Auto does not repeat the page header, and the DEFAULTS, PRINT and Additional Printers
    ''' menus.
    ''' </summary>
    Private Sub PrinterInstructions()
        'Help notes for the printer setup window
        SUBMESSAGE = "HelpMaster.PrinterInstructions"
        ' Trap after the name, as in every topic.
        If ERRORTRAP Then On Error Resume Next

        ' Four pages, one per Case with text.
        PageMax = 4
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 advises an 18 mm margin and says the chosen printer is used even when it
                ' is not the computer default.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "The window has three zones. " & vbCrLf &
                              "  " & vbCrLf &
                              "The top zone (above the yellow band) sets choices affecting ALL PRINTING TASKS. " & vbCrLf &
                              "Click the down-arrow in the selection box to see all of the printers installed on your computer. " & vbCrLf &
                              "(The computer default printer is shown in a message just below the selection box.) " & vbCrLf &
                              "  " & vbCrLf &
                              "Click on the printer you want to use. " & vbCrLf &
                              "Whichever printer you select will be used, even if it is not the computer default. " & vbCrLf &
                              "  " & vbCrLf &
                              "Also in the top zone, select your paper size. A4 is usual, but your printer may have options. " & vbCrLf &
                              "Click the down arrow in the 'PAPER SIZE..' box and click on the size you want. " & vbCrLf &
                              "  " & vbCrLf &
                              "Finally, set the printing MARGIN. This is the white space between the paper edge and your printing. " & vbCrLf &
                              "Some (but not all) printers can print right to the edge of the paper, and you want a margin. 18mm is good. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 gives the usual orientations: Landscape for ALL RESULTS because category
                ' places sit in columns, Portrait for the others.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "The second (YELLOW) zone allows you to choose the default paper orientation " & vbCrLf &
                              "for each of the four printing tasks. Click the down-arrow in the selection box " & vbCrLf &
                              "and click on the print task you want to set up. " & vbCrLf &
                              "  " & vbCrLf &
                              "READTAGS is usually set to Portrait. " & vbCrLf &
                              "ALL RESULTS is usually set to Landscape, because Category places are in columns across the page. " & vbCrLf &
                              "WINNERS and CATEGORIES are usually Portrait, because the lines are shorter. " & vbCrLf &
                              "  " & vbCrLf &
                              "For all of the 'RESULTS' tasks, you can set up defaults for both Portrait and Landscape modes, even though you have chosen the default orientation. " & vbCrLf &
                              "(The orientation can be changed by a button click in the RESULTS window, without changing the setup.) " & vbCrLf &
                              "  " & vbCrLf &
                              "See next page. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 3
                ' Page 3 covers the font boxes, the per-orientation settings for RESULTS tasks and
                ' the LINES per PAGE setting.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "The green boxes at the bottom allow you to set the Font family and Font size for the displayed printing task. " & vbCrLf &
                              "Click the down-arrow in the selection box to see a choice of suitable fonts, and click on the one you want.  " & vbCrLf &
                              "(Hold the right mouse-button down over the selection box to see a sample of the font.) " & vbCrLf &
                              "  " & vbCrLf &
                              "Note that you have Landscape and Portrait settings for each of the RESULTS tasks. " & vbCrLf &
                              "Click a 'Show setup for' button to see the settings for that orientation.  " & vbCrLf &
                              "  " & vbCrLf &
                              "Whenever anything is changed, a yellow 'SAVE' button shows. " & vbCrLf &
                              "  " & vbCrLf &
                              "LINES per PAGE sets the maximum number of printed lines on a page before a new page is started. " & vbCrLf &
                              "You can set this to 'Auto' which allows the Printer to decide when a page is full. " & vbCrLf &
                              "However 'Auto' does not repeat the page header at the top of each page." & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 4
                ' Page 4 notes that the Additional Printers menu appears only for the READTAGS
                ' task.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "MENUS. " & vbCrLf &
                              "DEFAULTS... allows you to restore defaults for each printing task, or for all tasks. " & vbCrLf &
                              "  " & vbCrLf &
                              "PRINT... lets you print a built-in test page, or a .txt file of your choosing. " & vbCrLf &
                              "The test page is printed with the currently-displayed settings, allowing you to see the effects of font size. " & vbCrLf &
                              "There are built-in pages which resemble TAG printouts, ALL RESULTS, WINNERS, and CATEGORY printouts. " & vbCrLf &
                              "The test page printed is a sample of the displayed Print task in the yellow zone. " & vbCrLf &
                              "  " & vbCrLf &
                              "The Additional Printers Menu is only shown for the READTAGS task. " & vbCrLf &
                              "See 'Additional settings' help for more details on multiple printers. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' PageNum 5 or more, or below 1, ends here.
            Case Else
                Exit Sub
        End Select
        ' Reached after any of the four pages.
        Call LoadHelpBox()

        ' Only a trapped error is logged.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Two pages of text: print threading, which is on by default and must be turned off again
    ''' after each restart, and multiple printers for tag printing, which are used in turn. The text
    ''' warns that a slow printer holds up the queue and that the printer at the top of the list is
    ''' the one RESULTS uses. Cases 3 and 4 build heading-only pages.
    ''' </summary>
    Private Sub PrinterOptions()
        ' Stored before trapping, like every topic.
        SUBMESSAGE = "HelpMaster.PrinterOptions"
        ' Trap enabled only under ERRORTRAP.
        If ERRORTRAP Then On Error Resume Next

        ' PageMax is 2, while Cases 3 and 4 below still build pages when PageNum arrives as 3 or
        ' 4.
        PageMax = 2
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Page 1 says only READTAGS uses multiple printers; RESULTS prints only to the
                ' selected printer.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf &
                              "  " & vbCrLf &
                              "THREADING. " & vbCrLf &
                              "By default, printing is run on a separate Thread, for speed. If you have printing problems, " & vbCrLf &
                              "go back to the main window and un-check OPTIONS.. PRINT threading.. ENABLED. " & vbCrLf &
                              "This setting is not preserved and you will need to re-do it if you restart RogaineSCORE. " & vbCrLf &
                              "  " & vbCrLf &
                              "MULTIPLE PRINTERS. " & vbCrLf &
                              "You can add more than one printer to the computer to speed up TAG printing. " & vbCrLf &
                              "All printers must be more-or-less the same speed though,  " & vbCrLf &
                              "as they are used cyclically rather than on an availability basis. " & vbCrLf &
                              "Only READTAGS uses multiple printers - RESULTS uses only your Selected Printer. " & vbCrLf &
                              "  " & vbCrLf &
                              "See next page. " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 2
                ' Page 2 says two identical printers cannot both be used when they have the same
                ' name.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "CHANGING PRINTERS and USING MULTIPLE PRINTERS. " & vbCrLf &
                              "When your displayed options are for READTAGS, a menu item 'Additional printers..' appears. " & vbCrLf &
                              "  " & vbCrLf &
                              "Clicking this shows a list of available printers on the left. (The default printer is highlighted). " & vbCrLf &
                              "The right list shows the one (or ones) which you will use. " & vbCrLf &
                              "Double-click a printer from the left to add it to the right, " & vbCrLf &
                              "and double-click one on the right to remove it. " & vbCrLf &
                              "  " & vbCrLf &
                              "Printing will step through your chosen printers cyclically. " & vbCrLf &
                              "Note: if you have one printer which is much slower than the others, it holds up the queue. " & vbCrLf &
                              "You would be better to remove it. " & vbCrLf &
                              "  " & vbCrLf &
                              "CAUTION... The printer at the top of the list is the one which RESULTS will use. " & vbCrLf &
                              "  " & vbCrLf &
                              "Unfortunately, you cannot use two identical printers if they have the same name. " & vbCrLf &
                              "  " & vbCrLf
            Case 3
                ' Heading line and three two-space lines only.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            Case 4
                ' Same heading-only content as Case 3, with its own page number in the label.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf &
                              "  " & vbCrLf
            ' PageNum 5 and above, or below 1, leaves without display.
            Case Else
                Exit Sub
        End Select
        ' Called for any of the four Cases.
        Call LoadHelpBox()

        ' Logs only a stepped-over error, as in every other topic.
        If Err.Number <> 0 Then Call ADDtoLOG()
    End Sub

#End Region


End Class
