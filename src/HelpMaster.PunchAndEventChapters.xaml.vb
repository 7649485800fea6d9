Imports System.Windows.Threading

Partial Public Class HelpMaster
    Inherits System.Windows.Window

    Dim X As Single
    '************************************************************************************************************************** Networking4
    Private Sub Networking4()
        ' Five-page topic. Every routine in this class follows the same order: name the routine,
        ' choose the error mode, record the page count, clear and rebuild the one requested page,
        ' show it, then log any error. SUBMESSAGE is set first so it already names this routine if
        ' any later step fails.
        SUBMESSAGE = "HelpMaster.Networking4"
        ' With ERRORTRAP set, a failing statement is skipped and the routine carries on, leaving
        ' the error in Err for the check at the end. With it clear, an error goes straight back to
        ' the caller, and the final check is never reached.
        If ERRORTRAP Then On Error Resume Next
        ' Recorded before the page is looked up, so it is updated even when PageNum falls outside
        ' 1 to 5.
        PageMax = 5
        ' Cleared first because every line below appends to it. Without this, the previous page's
        ' text would sit above the new page. It also means an out-of-range PageNum leaves
        ' HelpMessage empty.
        HelpMessage = ""
        ' Only the one selected page is assembled. Other pages are rebuilt from scratch when
        ' PageNum changes and this routine is called again.
        Select Case PageNum
            ' The Case values 1 to 5 match PageMax above. A page added here also needs PageMax
            ' raised, or PageMax will still report five pages.
            Case 1
                ' Page 1's heading is the caption alone. Later pages add the page number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                ' Every spacer line in this class is two spaces followed by CR LF, so a
                ' blank-looking line in the box still holds characters. Nine of them follow the
                ' heading on page 1.
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 2
                ' From page 2 on, the heading carries the page number. For example, with
                ' HelpCaption "Courses" and PageNum 2, this line is " Courses Page 2  " followed
                ' by CR LF.
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                ' Page 2 has ten spacer lines after its heading, and pages 3 to 5 have more. The
                ' box receives whatever line count is built here, so the pages need not match in
                ' length.
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' The & operator turns PageNum into its digits. With PageNum 3 the heading becomes a
            ' space, the caption, " Page 3" and two trailing spaces, then CR LF.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 4's heading follows the same numbered pattern. Like page 5, it is followed by
            ' twelve spacer lines.
            Case 4
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 5 is the highest case. A PageNum of 6 or more, or of 0 or less, matches none of
            ' the cases above and falls through to Case Else.
            Case 5
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' No such page: leave without loading the help box or checking Err.
                Exit Sub
        End Select
        ' Called once, after the whole page is assembled, so the box never receives a partial
        ' page.
        LoadHelpBox()
        ' Err still holds any error skipped under Resume Next, including one raised inside
        ' LoadHelpBox and not handled there. A nonzero value is logged once here, not at the
        ' failing line.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '************************************************************************************************************************
    Private Sub PunchGeneral()
        ' Help on what the punch-reading window shows, and where its contents come from.
        SUBMESSAGE = "HelpMaster.PunchGeneral"
        ' Same error mode as Networking4: skip and log at the end when ERRORTRAP is set, otherwise
        ' raise to the caller.
        If ERRORTRAP Then On Error Resume Next
        ' One page is recorded, but the Select below tests PageNum on its own and never compares
        ' it with PageMax. A PageNum of 2 therefore still reaches the Case 2 page.
        PageMax = 1
        ' Emptied before appending, as in every topic.
        HelpMessage = ""
        Select Case PageNum
            ' Page 1 has the caption-only heading, then three short paragraphs separated by spacer
            ' lines.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Each of the two sources named here has its own topic in this class. Reading
                ' punches directly is covered by PunchActual, and extracting from scored tag
                ' records by PunchFindTeams and PunchFindAll.
                HelpMessage = HelpMessage & "This window shows the contents of Punches. " & vbCrLf
                HelpMessage = HelpMessage & "These contents can be found by reading actual punches, " & vbCrLf
                HelpMessage = HelpMessage & "or by extracting data from the records of tags which have been scored. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The BRIEF punches named here are covered in detail by the PunchBrief topic and
                ' by page 2 of PunchValue. If the term changes, the wording needs changing in all
                ' three places.
                HelpMessage = HelpMessage & "Reading punches directly is useful for BRIEFing punches, " & vbCrLf
                HelpMessage = HelpMessage & "or if you are out on the course looking for a lost team. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Checking a suspect punch is the same procedure PunchActual describes: a Tag ID
                ' is entered, then the punch is presented to the reader.
                HelpMessage = HelpMessage & "Another use is if you think a punch has failed, " & vbCrLf
                HelpMessage = HelpMessage & "and you want to see if any Tags have registered on it.  " & vbCrLf
            ' This page holds only a numbered heading and seven spacer lines. It is built only
            ' when PageNum is exactly 2.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' An unknown page returns with HelpMessage empty and the help box untouched.
                Exit Sub
        End Select
        ' Shown only after the page text is complete.
        LoadHelpBox()
        ' Reached only when a page was built. Any error skipped above is logged here.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '************************************************************************************************************************ PunchBrief
    Private Sub PunchBrief()
        ' Two-page topic on checking, at briefing, that every team has cleared its Tags with a
        ' BRIEF punch.
        SUBMESSAGE = "HelpMaster.PunchBrief"
        ' Error mode chosen once for the whole routine, so it covers LoadHelpBox as well.
        If ERRORTRAP Then On Error Resume Next

        ' Pages 1 and 2. PageMax is set before PageNum is tested.
        PageMax = 2
        ' Reset before the Select, so the previous page's text is gone from HelpMessage even when
        ' PageNum turns out to be out of range.
        HelpMessage = ""
        Select Case PageNum
            ' Page 1 tells the user to present each BRIEF punch to the reader. The list of unread
            ' punches and uncleared teams it mentions comes from another window, not from this
            ' routine.
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The check before the start described here is the same one page 2 of PunchValue
                ' mentions, where reading all the BRIEF punches gives a list of missed tags.
                HelpMessage = HelpMessage & "When all teams have entered the briefing area shortly before the start, " & vbCrLf
                HelpMessage = HelpMessage & "you can check that they have all cleared their Tags with a BRIEF punch. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Present each Punch in turn to the reader. " & vbCrLf
                HelpMessage = HelpMessage & "As each Brief punch is read, a window shows which BRIEF punches have not been read, " & vbCrLf
                HelpMessage = HelpMessage & "and which teams have not yet cleared their Tags. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 1 ends by pointing to page 2. Keep this in step with PageMax if pages are
                ' added or removed.
                HelpMessage = HelpMessage & "More >> " & vbCrLf
                ' The page ends with a spacer, so the More marker is not the last line in the box.
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' With PageNum 2 the heading is a space, the caption, " Page 2" and two trailing
            ' spaces. This is the same numbered heading format used on the other numbered pages in
            ' this class.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 2 covers reading the BRIEF punches again after more teams clear their Tags.
                ' Each re-read is described as producing its own screen message, which is why the
                ' user is told to read every punch again.
                HelpMessage = HelpMessage & "If more teams subsequently have their tags cleared, " & vbCrLf
                HelpMessage = HelpMessage & "re-present the brief punch or punches again. " & vbCrLf
                HelpMessage = HelpMessage & "You will get a screen message after each punch,  " & vbCrLf
                HelpMessage = HelpMessage & "so ensure that you read each one again. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The printout this line mentions comes from the display screen, not from the help
                ' box this routine fills.
                HelpMessage = HelpMessage & "You can get a printout from the display screen. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' No page beyond 2: return without loading the help box.
                Exit Sub
        End Select
        ' Loaded once, after the chosen page is fully built.
        LoadHelpBox()
        ' Logs any error left by the statements above. The check is skipped when no page was
        ' built.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '****************************************************************************************************** PunchFindTeams
    Private Sub PunchFindTeams()
        ' Two-page topic on finding which teams visited a given punch, using the scored tag
        ' records.
        SUBMESSAGE = "HelpMaster.PunchFindTeams"
        ' Errors are skipped and logged at the end only while ERRORTRAP is set.
        If ERRORTRAP Then On Error Resume Next
        ' Pages 1 and 2.
        PageMax = 2
        ' Reset before the page is chosen, because every line in both cases appends to it starting
        ' from empty.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Caption-only heading for page 1. Page 2 adds " Page 2" and two trailing spaces.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The menu path is quoted with single quotes. Inside a VB string literal a double
                ' quote would have to be doubled, so single quotes keep the literal simple.
                HelpMessage = HelpMessage & "If you want to see which teams have visited a given Punch,  " & vbCrLf
                HelpMessage = HelpMessage & "use the 'SOURCE... TAG records... For Punch Number below' menu. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The example punch number 56 exists only as text in the message. Nothing in this
                ' routine reads or checks it.
                HelpMessage = HelpMessage & "Enter the punch number (eg. 56) in the white box and click OK. " & vbCrLf
                HelpMessage = HelpMessage & "The Display screen will show you the time and tag of every punching. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The limit stated here, that unscored tags do not show, matches PunchGeneral's
                ' statement that punch contents can be extracted from the records of scored tags.
                HelpMessage = HelpMessage & "Note that this information is extracted from scored tag records, " & vbCrLf
                HelpMessage = HelpMessage & "so if any tags have not yet been scored they will not show. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' An out-of-range page exits before LoadHelpBox, so the previous text stays
                ' visible.
                Exit Sub
        End Select
        ' Shown only after the page is complete.
        LoadHelpBox()
        ' A single log entry covers any number of skipped errors, because Err keeps the last one.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '************************************************************************************************************* PunchFindAll
    Private Sub PunchFindAll()
        ' Help on writing one text file per punch from the scored tag records.
        SUBMESSAGE = "HelpMaster.PunchFindAll"
        ' Error mode as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' One page is recorded. As in PunchGeneral, the Select tests PageNum alone, so the Case 2
        ' page below is still built when PageNum is 2.
        PageMax = 1
        ' Cleared so that no text from the previous topic or page carries over.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The menu path shares the 'SOURCE... TAG records...' prefix with PunchFindTeams
                ' and differs only in its last item. Both texts must be edited together if that
                ' menu is renamed.
                HelpMessage = HelpMessage & "To get a text file showing the records for all punches,  " & vbCrLf
                HelpMessage = HelpMessage & "use the 'SOURCE... TAG records... For ALL Punches' menu. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The warning about the time a big event takes is plain text. This routine only
                ' shows help and does not start the export it describes.
                HelpMessage = HelpMessage & "Click OK. It will take some time for a big event. " & vbCrLf
                ' PunchFromTags appears here only as a literal inside the help text. Renaming the
                ' real folder leaves this line unchanged until it is edited by hand.
                HelpMessage = HelpMessage & "The file for each punch will be saved in a folder called PunchFromTags.  " & vbCrLf
                HelpMessage = HelpMessage & "This folder is located in your event folder. " & vbCrLf
            ' Reached only with PageNum 2. It builds a numbered heading followed by seven spacer
            ' lines.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' Unknown page: return before LoadHelpBox and the error check.
                Exit Sub
        End Select
        ' Loaded once, after the page text is complete.
        LoadHelpBox()
        ' Logs any error skipped under Resume Next.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '******************************************************************************************************** PunchActual
    Private Sub PunchActual()
        ' Help on reading a punch directly to see whether a given team's Tag registered on it.
        SUBMESSAGE = "HelpMaster.PunchActual"
        ' Error mode as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' One page is recorded. The Case 2 page below is still selected by a PageNum of 2, because
        ' the Select does not consult PageMax.
        PageMax = 1
        ' Emptied before the page is rebuilt by appending.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The two situations named here, retrieved punches and a lost team, are the same
                ' uses PunchGeneral lists for reading punches directly.
                HelpMessage = HelpMessage & "If you have retrieved the punches, or are searching for a lost team " & vbCrLf
                HelpMessage = HelpMessage & "and want to interrogate a punch to see if the team was there, " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' READ PUNCHES names the same window that PunchBrief and page 2 of PunchValue
                ' refer to. A change to that window's name means editing each of these texts.
                HelpMessage = HelpMessage & "Re-open the READ PUNCHES window, " & vbCrLf
                ' The Tag ID is given as a 4-letter code, while PunchValue describes a punch's
                ' built-in CPID as a 3-letter code. The two are different identifiers and should
                ' not be merged in the wording.
                HelpMessage = HelpMessage & "enter the Tag ID (4-letter code) of one of the team's Tags in the white box, " & vbCrLf
                HelpMessage = HelpMessage & "and present the Punch to the Reader. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' Unknown page: the help box is not touched.
                Exit Sub
        End Select
        ' Shown once, after the page is built.
        LoadHelpBox()
        ' Logs any error skipped above.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '******************************************************************************************************************** 
    Private Sub RefTime()
        ' Three-page topic on setting the event reference time and the punch options shown with
        ' it.
        SUBMESSAGE = "HelpMaster.RefTime"
        ' With ERRORTRAP set, errors are deferred to the log call at the end.
        If ERRORTRAP Then On Error Resume Next
        ' Pages 1 to 3. Recorded before the page lookup.
        PageMax = 3
        ' Cleared because every page line appends.
        HelpMessage = ""
        Select Case PageNum
            Case 1
                ' Caption-only heading for page 1. Pages 2 and 3 append " Page " and the number.
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 1 walks through the reference time dialog in the order the user meets it:
                ' button, calendar, time of day, AM PM, typed entry, then ACCEPT and SAVE.
                HelpMessage = HelpMessage & "Click the yellow 'REFERENCE TIME' button. " & vbCrLf
                HelpMessage = HelpMessage & "A bluish box shows, with a date and time shown in a white box. " & vbCrLf
                HelpMessage = HelpMessage & "A Calendar window called 'DatePick' appears above it, pre-loaded with the current value. " & vbCrLf
                HelpMessage = HelpMessage & "From the calendar, use the left and right arrows to choose your year and month,  " & vbCrLf
                HelpMessage = HelpMessage & "and then click the calendar on the day of your event. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Then you can choose the time of day from the up and down arrows,  " & vbCrLf
                HelpMessage = HelpMessage & "or by using the hour and minute buttons in the bluish box. " & vbCrLf
                ' Page 1 advises two hours before the event start, while page 2 advises 2 to 3
                ' hours before the first course. A change to one figure should be matched in the
                ' other.
                HelpMessage = HelpMessage & "Hold a button down to index quickly. Set the time to two hours before your event start. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Click the 'AM PM' button to toggle between morning and afternoon. " & vbCrLf
                HelpMessage = HelpMessage & "(Midnight is 12:00 AM and midday is 12:00 PM) " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You can also type the time of day directly into the white box and click <Enter>. " & vbCrLf
                HelpMessage = HelpMessage & "A wide range of formats are acceptable so play around a bit. " & vbCrLf
                ' By this text, ACCEPT keeps the new value and CANCEL restores the original. SAVE,
                ' named two lines below, is a separate step, much as the Courses topic separates
                ' OK from SAVE.
                HelpMessage = HelpMessage & "When the time is set, click 'ACCEPT' in the calendar. CANCEL reverts to the original value. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "DON'T FORGET TO 'SAVE'. " & vbCrLf
            ' With PageNum 2 the heading reads a space, the caption, " Page 2" and two trailing
            ' spaces, then CR LF.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "The Reference time should be set for 2-3 hours before your first course starts. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "For more information, click GENERAL HELP from the HELP... Menu,  " & vbCrLf
                HelpMessage = HelpMessage & "and drag the mouse over the yellow REFERENCE TIME label. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Pages 2 and 3 move on to the PUNCH options box shown in the same setup. Page 2
                ' covers the pre-event flash, and page 3 covers the post-event flash and Immediate
                ' Timestamps.
                HelpMessage = HelpMessage & "In the EVENT REFERENCE setup, another box called PUNCH options also shows. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Both flash descriptions are tied to the Reference Time. The pre-event flash
                ' stops at it, and on page 3 the post-event flash starts about 30 hours after it.
                HelpMessage = HelpMessage & "The Pre-event flash is a small punch flash emmitted about every 16 seconds, " & vbCrLf
                HelpMessage = HelpMessage & "to confirm that the punch is working. It stops at the Reference Time. " & vbCrLf
                HelpMessage = HelpMessage & "This flash is normally enabled (ON) but some users turn it off; " & vbCrLf
                HelpMessage = HelpMessage & "particularly for urban events where attracting attention is undesirable. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "The Post-event flash starts about 30 hours after the Reference Time,  " & vbCrLf
                HelpMessage = HelpMessage & "and is brighter than the pre-event flash. " & vbCrLf
                HelpMessage = HelpMessage & "Its purpose is to assist check-point collectors to find it in the dark. " & vbCrLf
                HelpMessage = HelpMessage & "It is probably not needed but tells you that the punch is still working. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Immediate Timestamps controls the resolution of time recorded in the Punches " & vbCrLf
                HelpMessage = HelpMessage & "but does not affect the 1 second resolution recorded in the tags. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' By the figures in this text, punches record time in 8-minute steps, or 1-second
                ' steps with the checkbox, while tags keep 1 second either way. The 75% and
                ' 400-tag figures describe the storage effect of the finer setting.
                HelpMessage = HelpMessage & "Resolution is 8 minutes but increases to 1 second if you enable this checkbox. " & vbCrLf
                HelpMessage = HelpMessage & "Using it reduces Punch storage by about 75%. OK for under 400 Tags. " & vbCrLf
                HelpMessage = HelpMessage & "It's only use is if you want better accuracy in reading the punches after the event, " & vbCrLf
                HelpMessage = HelpMessage & "not usually done or required. All the data is held in the Tag records anyway. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' No page beyond 3: return with the help box unchanged.
                Exit Sub
        End Select
        ' Loaded once, after the full page is assembled.
        LoadHelpBox()
        ' Logs any error skipped under Resume Next.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '******************************************************************************************************************** 
    Private Sub Courses()
        ' Six-page topic on courses, their start and finish times, team scoring options and the
        ' on-course time limit.
        SUBMESSAGE = "HelpMaster.Courses"
        ' Error mode as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' Pages 1 to 6. Recorded even when PageNum turns out to be out of range.
        PageMax = 6
        ' Rebuilt from empty on every call.
        HelpMessage = ""
        ' PageNum 1 to 6 each build a page. Page 6's heading is the caption alone, like page 1's,
        ' while pages 2 to 5 carry their number.
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 1 introduces Default Course 0 and the New entry before the detailed steps
                ' on pages 2 to 4.
                HelpMessage = HelpMessage & "Click the yellow 'COURSE data-' button. " & vbCrLf
                HelpMessage = HelpMessage & "A white 'Course' box shows with at least two courses - Default Course 0 and New. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The Default Course 0 text says it starts at the Reference time and runs 24
                ' hours, which ties this topic to the RefTime help. Wording on either side should
                ' stay consistent.
                HelpMessage = HelpMessage & "The Default Course 0 always exists and is the course used for scoring tags " & vbCrLf
                HelpMessage = HelpMessage & "which have not been assigned to any course. This should not happen. " & vbCrLf
                HelpMessage = HelpMessage & "It initially has a start time equal to the Reference time, and a finish time set 24 hours later. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You should set the Start and Finish times to match your biggest course, " & vbCrLf
                HelpMessage = HelpMessage & "using the method desribed on the next page. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "To create a new course, click 'New' and type a name in the Course name box. " & vbCrLf
                ' This line and page 1's "next page" reference tie the text to the page order
                ' below. Reordering the cases means updating them.
                HelpMessage = HelpMessage & "More information is given on Page 4. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Start and finish time setting is covered on this page. The duration alternative
            ' continues on page 3.
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Setting the start and finish times - -  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The blue highlight on the selected time box is referred to again on page 3,
                ' where DURATION is enabled only while the Finish time box is blue.
                HelpMessage = HelpMessage & "Click the 'Start time' box in the bottom grey frame. It changes colour to blue. " & vbCrLf
                HelpMessage = HelpMessage & "Then use the calendar above the window (or buttons in the grey box) to set the time. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "This sets the start time in the same way that you set the 'Event reference Time'. " & vbCrLf
                HelpMessage = HelpMessage & "The blue box tracks the time as you change it. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Click the 'Finish time' box to set the finish time in the same manner. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Two saves are described: OK keeps the course in memory, and SAVE writes it to
                ' file. The same distinction applies to every course added by the steps on page 4.
                HelpMessage = HelpMessage & "Note that a green 'OK' button appears whenever course information changes. " & vbCrLf
                HelpMessage = HelpMessage & "Click 'OK' to save it before doing another course. This only saves it to memory; " & vbCrLf
                HelpMessage = HelpMessage & "you have to click the bigger grey 'SAVE' button to save to file. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' With PageNum 3 the heading becomes a space, the caption, " Page 3" and two trailing
            ' spaces.
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "An alternative to setting the finish time is to adjust " & vbCrLf
                HelpMessage = HelpMessage & "the course duration from the 'DURATION' box on the right. " & vbCrLf
                HelpMessage = HelpMessage & "The 'DURATION' box is enabled when the Finish time box is blue. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Creating another course - -  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You should create a specific name for each course in your event, " & vbCrLf
                ' The example names and the 8-character guidance are advice in the text, not
                ' limits checked here. The Categories topic gives a separate limit of fewer than 7
                ' characters for class symbols.
                HelpMessage = HelpMessage & "Typical names might be '12Hr' and '6Hr', or Champs and 12Hr. " & vbCrLf
                HelpMessage = HelpMessage & "Course names can have any alphanumeric characters and spaces, " & vbCrLf
                HelpMessage = HelpMessage & "but it helps the results formatting to keep them under 8 characters long. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 4 repeats the New course steps from page 1 in full, and adds what the Course
            ' list shows after OK is clicked.
            Case 4
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "To create a course, click the 'New' course in the white box. " & vbCrLf
                HelpMessage = HelpMessage & "'New' appears in the    'Course on display - - -'    frame. " & vbCrLf
                HelpMessage = HelpMessage & "Select the word 'New' and type in your course name. " & vbCrLf
                HelpMessage = HelpMessage & "Then select the start and finish times for that course. Click 'OK' " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "When you click OK, the new Course appears in the white 'Course' box, " & vbCrLf
                HelpMessage = HelpMessage & "and 'New' appears below it. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Repeat the process for all of the courses in your event. " & vbCrLf
                HelpMessage = HelpMessage & "You can add, delete, or alter courses at a future date. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 5 covers team scoring options: which tag score counts for a team, the penalty
            ' rate, and the minutes to closure.
            Case 5
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Setting TEAM SCORING OPTIONS - - " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "By default, all tags in a team must be scored. " & vbCrLf
                HelpMessage = HelpMessage & "If their scores differ (perhaps a missed punch or a late finish time) " & vbCrLf
                HelpMessage = HelpMessage & "you have the option of using the minimum or maximum score. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You can also set the penalty points per minute  " & vbCrLf
                HelpMessage = HelpMessage & "and the minutes to course closure. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' By the defaults in this text, a team finishing 5 minutes late is charged 5 × 10
                ' = 50 points, and one more than 30 minutes late reaches disqualification.
                HelpMessage = HelpMessage & "The defaults are MINIMUM score, 10 points per minute,  " & vbCrLf
                HelpMessage = HelpMessage & "and 30 minutes to disqualification. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Unlike pages 2 to 5, this page's heading has no page number, so it reads the same as
            ' page 1's heading.
            Case 6
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The ON COURSE limit described here corresponds to the duration-limited courses
                ' that page 3 of PunchValue explains with START and DEPART punches.
                HelpMessage = HelpMessage & "The ON COURSE time limit is only used for courses " & vbCrLf
                HelpMessage = HelpMessage & "where teams can be on-course for say 12 hours maximum, " & vbCrLf
                HelpMessage = HelpMessage & "but they can choose their hours within a greater time period; " & vbCrLf
                HelpMessage = HelpMessage & "perhaps 24 hours. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Click 'Apply Limit' and use the Hr and Min buttons which appear, " & vbCrLf
                HelpMessage = HelpMessage & "to set the allowed time on course. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' Unknown page: leave before loading the help box.
                Exit Sub
        End Select
        ' Shown only after the page is complete.
        LoadHelpBox()
        ' Logs any error left in Err.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    '****************************************************************************************************************** 
    Private Sub Categories()
        ' Four-page topic on competitor classes and their "also-eligible" classes.
        SUBMESSAGE = "HelpMaster.Categories"
        ' Error mode as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' Pages 1 to 4.
        PageMax = 4
        ' Cleared before appending.
        HelpMessage = ""
        ' The four pages run: page 1 the two columns, page 2 the also-eligible column, page 3 a
        ' case the columns cannot express, and page 4 symbol length and extra lines.
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 1 sends the user to GENERAL HELP first, the same cross-reference that page
                ' 2 of RefTime makes for the reference time label.
                HelpMessage = HelpMessage & "This topic is well covered in the GENERAL HELP menu. " & vbCrLf
                HelpMessage = HelpMessage & "Click 'HELP... GENERAL HELP.. and hover your mouse over the yellow " & vbCrLf
                HelpMessage = HelpMessage & "'Competitor Classes ' button. This will give you a guide. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Click the yellow  'Competitor classes'  button. " & vbCrLf
                HelpMessage = HelpMessage & "There are two columns of boxes. The first column has all the categories in it. " & vbCrLf
                ' The class symbols given as examples (M, W, X, and later MV, MSV, J and F) are
                ' text only. The real list is whatever the classes window holds.
                HelpMessage = HelpMessage & "These are typically M (for men), W (for women), and X (for mixed teams). " & vbCrLf
                HelpMessage = HelpMessage & "These are open categories; there is no age restriction. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Then there are age-restricted classes such as Mens Vets and Mens Supervets (MV,MSV) " & vbCrLf
                HelpMessage = HelpMessage & "From the Menu bar, 'LOAD DEFAULTS' will show you a typical setup. " & vbCrLf
                HelpMessage = HelpMessage & "This includes J (Juniors) and F (Families). You might not want these. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Usually people in older age categories are also competing in the open grade, " & vbCrLf
                HelpMessage = HelpMessage & "and these 'also-eligible' categories are entered in the right hand column on the same line. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' As a worked example from the text, the row WSV with WV,W in the right column
                ' makes Women Supervets also eligible for Women Vets and Women Open, so one team
                ' can appear in three classes.
                HelpMessage = HelpMessage & "For example, 'WSV' in the left column and 'WV,W' in the right column, " & vbCrLf
                HelpMessage = HelpMessage & "meaning that Women Supervets are also competing in Women Vets and Women Open classes. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "The easiest way of creating the 'also-eligible' list " & vbCrLf
                HelpMessage = HelpMessage & "is to drag and drop each appropriate one from the left to the right column. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Don't be scared to experiment. Nothing is permanent until you click 'SAVE'. " & vbCrLf
                HelpMessage = HelpMessage & "You can also re-load the last saved one by clicking 'RELOAD' " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Sometimes you cannot do everything here. " & vbCrLf
                HelpMessage = HelpMessage & "For example, one Junior team might be all Men while another might be all women. " & vbCrLf
                HelpMessage = HelpMessage & "One team will be eligible for M and the other for W. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' This page explains why a class-wide also-eligible entry fails when teams in one
                ' class differ by gender. It moves that choice to each team, with entries such as
                ' J,W or J,M.
                HelpMessage = HelpMessage & "If you drag 'W' into the 'J' class, it means the male Junior team will also score in Womens. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "This can be handled in the Tags to Teams window, or in your spreadsheet, " & vbCrLf
                HelpMessage = HelpMessage & "by entering the class a 'J,W'  or 'J,M' for each team as appropriate. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Note that when you drag and drop, the selected major class changes colour temporarily. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 4
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You can choose any symbols you like for the classes, " & vbCrLf
                ' Shorter than 7 characters means at most 6. For example, MSV fits, and a
                ' 7-character symbol does not.
                HelpMessage = HelpMessage & "but they must be shorter than 7 characters. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You are not restricted to the number of lines shown, " & vbCrLf
                HelpMessage = HelpMessage & "From the Menu bar you can insert extra lines. A scoll bar appears. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case Else
                ' No page beyond 4: the help box keeps its previous text.
                Exit Sub
        End Select
        ' Loaded once, after the page text is complete.
        LoadHelpBox()
        ' Logs any error skipped above.
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub
    '**************************************************************************************************** PunchValue
    Private Sub PunchValue()
        ' Eight-page topic, the longest here, on punch parameters, each punch STATUS, and editing,
        ' renaming, adding and deleting punches.
        SUBMESSAGE = "HelpMaster.PunchValue"
        ' Error mode as in the other topics.
        If ERRORTRAP Then On Error Resume Next
        ' Pages 1 to 8. Recorded before the page lookup.
        PageMax = 8
        ' Rebuilt from empty on every call.
        HelpMessage = ""
        ' PageNum 1 to 8 each build a page. Pages 6, 7 and 8 use the same caption-only heading as
        ' page 1, while pages 2 to 5 carry their number.
        Select Case PageNum
            Case 1
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Setting PUNCH values - -  " & vbCrLf
                HelpMessage = HelpMessage & "Clicking this yellow button opens another window which shows the information " & vbCrLf
                HelpMessage = HelpMessage & "known about each punch in your set. There are four parameters. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The four parameters are listed in order: CPID, label number, points value, and
                ' STATUS on the following lines.
                HelpMessage = HelpMessage & "There is a 3-letter IDcode (CPID) which is built into the hardware of each punch, " & vbCrLf
                HelpMessage = HelpMessage & "then its label number (which should match the map number) and its points value. " & vbCrLf
                HelpMessage = HelpMessage & "The fourth parameter is for any particular STATUS assigned to that punch. " & vbCrLf
                ' The single letters match the statuses by first letter: b BRIEF, s START, f
                ' FINISH, d DEPART, t TEST, g GROUP and l LAP, with a space clearing the status.
                ' This line has no trailing space before CR LF.
                HelpMessage = HelpMessage & "Use the up-and-down arrows beside it to see the options. You can also type the first letter of your desired Status; b,s,f,d,t,g,l, or <space> to clear." & vbCrLf
                ' Typing g21 is the shortcut for the GROUP procedure on page 5, where punch 67 is
                ' grouped to punch 21.
                HelpMessage = HelpMessage & "For Group punches you can type G folowed by the punch you want to group to, for example g21 " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You can scroll through the punch list with the mouse scrollwheel, or by using " & vbCrLf
                HelpMessage = HelpMessage & "the scrollbar on the left, or by clicking above or below the displayed line. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Page 1 lists every status. Pages 2 to 6 then cover them in this order, so adding
                ' a status here means adding its page and raising PageMax.
                HelpMessage = HelpMessage & "A Punch can have a STATUS of BRIEF, START, DEPART, FINISH, TEST, GROUP, LAP. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 2
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' This note applies to every status covered on pages 2 to 6: a punch with any
                ' STATUS adds nothing to a tag's score.
                HelpMessage = HelpMessage & "(Note that any punch with a STATUS will not add to the score of a tag. " & vbCrLf
                HelpMessage = HelpMessage & "You do not need to change its value.) " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "BRIEF status means the punch will be used for activating Tags in the minutes " & vbCrLf
                HelpMessage = HelpMessage & "before the start. Without this, the tags lose the first several checkpoints. " & vbCrLf
                HelpMessage = HelpMessage & "You will want several BRIEF punches. If you open the READ PUNCHES window " & vbCrLf
                HelpMessage = HelpMessage & "and read ALL the BRIEF punches before starting, you get a list of missed tags. " & vbCrLf
                HelpMessage = HelpMessage & "If you don't use a BRIEF punch, you can fix this at scoring, by clicking the menu " & vbCrLf
                ' The menu name is quoted inside the text. Nothing links it to the real scoring
                ' menu, so the two must be kept matching by hand.
                HelpMessage = HelpMessage & "'BRIEF Punch... Allow BRIEF at tag start'. However - expect trouble - " & vbCrLf
                HelpMessage = HelpMessage & "- if tags are not erased you must manually brief each Tag after scoring. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Using a BRIEF punch ensures that teams do not sneak out on the course early, " & vbCrLf
                HelpMessage = HelpMessage & "to get an advantage. (Cheating -). It also protects against un-erased tags. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 3
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "START and DEPART punches are only required if you have " & vbCrLf
                HelpMessage = HelpMessage & "a duration-limited course such as 15 hours in a 24 hour period. " & vbCrLf
                ' As a worked example of the rule stated here, START at 10:00, FINISH at 14:00,
                ' DEPART at 15:00 and FINISH at 17:00 give 4 + 2 = 6 hours on course.
                HelpMessage = HelpMessage & "For these courses, the time spent on course is the time between a START " & vbCrLf
                HelpMessage = HelpMessage & "and a FINISH punch plus times between DEPART and FINISH punches. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "Thus someone can start an hour or two after the course opens, " & vbCrLf
                HelpMessage = HelpMessage & "and use a START punch. When they return, they use a FINISH punch. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "If they resume on the course, use a DEPART punch as they leave, " & vbCrLf
                HelpMessage = HelpMessage & "and again, a FINISH when they return. This can be repeated. " & vbCrLf
                HelpMessage = HelpMessage & "The sequenct is START -FINISH - DEPART -FINISH -DEPART -FINISH etc. " & vbCrLf
                ' Per this text, without a START punch the course start time counts as the start.
                ' A team leaving when the course opens needs only its FINISH punches.
                HelpMessage = HelpMessage & "If they leave at the course start time, you do not need to use a START punch - " & vbCrLf
                HelpMessage = HelpMessage & "- the course start time is the default. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 4
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "FINISH punches are essential. " & vbCrLf
                HelpMessage = HelpMessage & "These register the time that each Tag finishes the course. " & vbCrLf
                HelpMessage = HelpMessage & "People can resume the course after using a finish punch but must use one again " & vbCrLf
                HelpMessage = HelpMessage & "when they return. You do not need a DEPART punch for normal courses. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' PROGRAM PUNCHES is named only on this page of the topic, as the place where
                ' FINISH punch clocks are re-checked and corrected.
                HelpMessage = HelpMessage & "NOTE: Since finish time can be critical, you need to re-confirm " & vbCrLf
                HelpMessage = HelpMessage & "the FINISH punches on event day, from the PROGRAM PUNCHES button. " & vbCrLf
                HelpMessage = HelpMessage & "This will show if the punch clock is in error, " & vbCrLf
                HelpMessage = HelpMessage & "and allows you to correct it. Thus all the FINISH punches are synchronised. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' TEST is described as not affecting scoring, which agrees with the page 2 note
                ' that no status adds to a score.
                HelpMessage = HelpMessage & "A TEST punch does nothing that affects scoring. It can be used at any time " & vbCrLf
                HelpMessage = HelpMessage & "as a demonstration to show people how the tag/punch connection works. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 5
                HelpMessage = HelpMessage & " " & HelpCaption & " Page " & PageNum & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "GROUP- status is used when you expect a crowded checkpoint, " & vbCrLf
                HelpMessage = HelpMessage & "and you want to hang more than one punch. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "For example, if you have a punch number 21, " & vbCrLf
                HelpMessage = HelpMessage & "you can hang another unused punch at that point. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' As a worked example, punch 67 given GROUP status with 21 entered in the box
                ' serves as a second punch at checkpoint 21. Typing g21 in the STATUS box gives
                ' the same result.
                HelpMessage = HelpMessage & "Choose the second punch, eg. 67, select GROUP_ status for 67, " & vbCrLf
                HelpMessage = HelpMessage & "and a white box opens on the right side. Enter 21 in the box. (You can also type g21 in the STATUS box)." & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' This note covers a second punch set, where another punch already numbered 21
                ' needs no grouping. The punchnums.txt name appears only as text here.
                HelpMessage = HelpMessage & "NOTE. If you have another punch set, hang the other 21 punch without grouping. " & vbCrLf
                HelpMessage = HelpMessage & "(Make sure that the two punchnums.txt files are combined.) " & vbCrLf
                HelpMessage = HelpMessage & "(See the FUNCTION...OTHER Punch sets... menu.)   " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 6's heading is the caption alone, as on pages 7 and 8, so the box does not show
            ' which of the eight pages is open.
            Case 6
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "LAP punches are used to re-enable checkpoints. " & vbCrLf
                HelpMessage = HelpMessage & "You may have a mountain bike course with several laps which can be re-used. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "On each lap you may have a punch at mid-point " & vbCrLf
                HelpMessage = HelpMessage & "with a score value reflecting the length or difficulty of the lap. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' The LAP rule: after a LAP punch, the punches on that lap can score again. A
                ' mid-point punch therefore scores once for each lap completed.
                HelpMessage = HelpMessage & "When people finish any lap, they use a LAP punch " & vbCrLf
                HelpMessage = HelpMessage & "which will enable them to do that lap again and get more points. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            ' Page 7's heading is caption-only, like those of pages 6 and 8.
            Case 7
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' By the text, editing values here, and on page 8 changing names and adding or
                ' deleting punches, are all reached from the FUNCTION menu.
                HelpMessage = HelpMessage & "EDITING PUNCH VALUES - from the FUNCTION menu. " & vbCrLf
                HelpMessage = HelpMessage & "This allows you to change the points value of any punch. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "You should not normally do this but you might decide to  " & vbCrLf
                HelpMessage = HelpMessage & "after the punches are placed on course. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' This warning ties the punch number to the map number, which page 1 also states
                ' for the label number.
                HelpMessage = HelpMessage & "BE AWARE though, that the punch number MUST match the number on the map, " & vbCrLf
                HelpMessage = HelpMessage & "even if you change its value. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
            Case 8
                HelpMessage = HelpMessage & " " & HelpCaption & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "CHANGING a PUNCH NAME - from the FUNCTION menu. " & vbCrLf
                HelpMessage = HelpMessage & "Beware of this. Do so only if a punch has been placed at a checkpoint " & vbCrLf
                HelpMessage = HelpMessage & "and the punch number does not match the map number. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Renaming changes the number only, so a renamed punch keeps its old points value
                ' until it is edited as page 7 describes.
                HelpMessage = HelpMessage & "It enables you to change the punch number only; " & vbCrLf
                HelpMessage = HelpMessage & "not its points value. You will probably want to change the value afterwards. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "ADDING PUNCHES -To ADD a new Punch, or several,  " & vbCrLf
                HelpMessage = HelpMessage & "use the same Menu and insert each punch into the Reader. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                HelpMessage = HelpMessage & "As you read each punch, a new line forms. " & vbCrLf
                ' Per this text, a new punch gets its points value from the CP number entered, not
                ' from a typed value.
                HelpMessage = HelpMessage & "Then enter its CP number, and its points value will be automatically assigned. " & vbCrLf
                HelpMessage = HelpMessage & "  " & vbCrLf
                ' Deleting a punch depends on first opening ADD NEW PUNCHES. These are the last
                ' lines of the topic, with no spacer after them.
                HelpMessage = HelpMessage & "To DELETE a punch, you must first use the ADD NEW PUNCHES menu. " & vbCrLf
                HelpMessage = HelpMessage & "This allows you to click the  'DELETE this Punch'  menu. " & vbCrLf
            Case Else
                ' No page beyond 8: return without loading the help box.
                Exit Sub
        End Select
        ' Shown once, after the page is assembled.
        LoadHelpBox()
        ' Logs any error skipped under Resume Next. The check is skipped when no page was built.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
End Class
