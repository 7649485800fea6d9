' Builds the list of help topics shown in this window from the name of the screen that opened it.
' LoadData compares HelpCallingName with a fixed set of caller names. For the one that matches, it
' appends chapter titles to Chapters and, in step, a topic key to ChapterSubroutines, so the same
' index in both arrays describes one topic. It then adds a blank end marker to Chapters and copies
' every non-empty title from index 1 upward into List1 in array order. Finally it records the
' caller in SUBMESSAGE and calls ADDtoLOG if Err holds an error. HelpCallingName must be set, and
' Chapters allocated, before LoadData runs, because UBound is taken on Chapters on every path.
Partial Public Class HelpMaster
    Inherits System.Windows.Window

    ''' <summary>
    ''' Appends topics for the current caller rather than rebuilding the lists. ReDim Preserve keeps
    ''' whatever the arrays already hold, so any earlier entries stay in place and are listed again
    ''' along with the new ones. Each If block compares HelpCallingName with a different literal, so
    ''' at most one block runs per call. A name that matches none adds no topics, only the blank
    ''' marker, and List1 then receives only what Chapters already held.
    ''' </summary>
    Private Sub LoadData()
        ' The % suffix makes this an Integer. It is read from UBound after the blank marker is
        ' added, so it counts that marker as the last index.
        Dim f1% ' ending index to Chapters

        ' Five topics. Each pair of statements grows one array by a slot with ReDim Preserve and
        ' then writes the new last slot. For example, if both arrays start with upper bound 0, "
        ' Introduction." lands in Chapters(1) and "TeamTagIntro" in ChapterSubroutines(1). A title
        ' and its key must always be added together, or every later title would line up with the
        ' wrong key.
        If HelpCallingName = "TeamTagNumbers" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Introduction."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamTagIntro"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Automatic assignment from a spreadsheet."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamTagAuto"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating from a spreadsheet, using Tags."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamTagTags"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Manual creation."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamTagManual"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Editing an existing file."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamTagEdit"
        End If

        ' Three printer topics, added with the same append-a-title-then-its-key pattern, so both
        ' upper bounds rise by three after this block.
        If HelpCallingName = "PrinterChoices" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " PRINTER control."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PrinterTasks"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Using the Printer Settings Window."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PrinterInstructions"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Additional settings."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PrinterOptions"
        End If

        ' The largest set: 23 topics, appended in the order they will appear in List1. Inserting a
        ' topic anywhere here moves the index of every topic after it. Both arrays only move
        ' together if the new title and key are added as a pair in the same place.
        If HelpCallingName = "ReadTags" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Normal scoring."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "NormalScoring"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Changes to Teams."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamChanges"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Event setup changes."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "EventChanges"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Changes to Punch values or status."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchChanges"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " How to re-score a tag or team."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "ReScoring"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Reading a Tag for time-on-course"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagScanning"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " If a Punch fails or is lost."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchFail"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " If a Tag fails or is lost."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagFail"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Inserting a Punch into a Tag record."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "InsertPunch"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " If a team does not start."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamNoShow"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " If a team splits, is injured, or withdraws."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamWithDrawn"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Changing the finish time of a tag."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "FinishTime"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Manual changes to scores."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "ManualScore"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " If a BRIEF punch has not been used."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "BriefChange"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Erasing Tags as they are read."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "EraseTags"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Getting more team printouts."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TeamPrintouts"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Printing results."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Results"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Changing Printer defaults."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PrinterDefaults"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Using BRIEF punches"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "BriefPunches"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " SEARCH..."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Searching"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            ' "RollingResults" is also the key that the ScrollSetup block appends, so the same
            ' topic is reachable from both screens, under a different title on each.
            Chapters(UBound(Chapters)) = " Showing a rolling RESULTS display."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "RollingResults"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Background scoring."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "BackGround"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            ' "Networking1" is only appended here. The Network block further down uses the keys
            ' "Networking1a", "Networking2" and "Networking3", so it does not include this topic.
            Chapters(UBound(Chapters)) = " Networking."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Networking1"
        End If

        ' Three topics. The first key is the caller name itself, and the next two add the suffixes
        ' 1 and 2 in the same order as their titles.
        If HelpCallingName = "SCOREdisplay" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " When to use inserted Punches."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "SCOREdisplay"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " How to 'Insert' or 'Delete' a Punch"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "SCOREdisplay1"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Where the changes are stored."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "SCOREdisplay2"
        End If


        ' Five punch-reading topics. The first title holds only dashes after "General" but is
        ' still listed, because the loop below skips only strings that are exactly empty.
        If HelpCallingName = "ReadPunches" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " General - - ."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchGeneral"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Checking BRIEF Punches."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchBrief"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Find teams who used one Punch."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchFindTeams"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Create records for ALL punches."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchFindAll"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Search for a Tag in an actual Punch."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchActual"
        End If


        ' Nine event setup topics. The last three titles cover the course types chain, total and
        ' time-on-course, and each has its own key.
        If HelpCallingName = "EventSetup" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Setting the EVENT REFERENCE TIME."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "RefTime"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating new Courses."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Courses"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating age and gender classes."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Categories"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Setting PUNCH status and value."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchValue"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Entering new TAGS into your system."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "NewTags"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Entering new PUNCHES into your system.."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "NewPunches"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " CHAIN courses."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Chains"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " TOTAL courses."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Totals"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Time-On-Course courses."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Duration"
        End If

        ' Two topics whose keys are built from dotted numbers, with underscores in place of the
        ' dots.
        If HelpCallingName = "RogaineRevisions" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Version 4.9.13"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Rev4_9_13"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Version 4.9.13 to 5.0.0"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Rev5_0_0"
        End If


        ' Five topics, listed in the order written here rather than sorted by the numbers in their
        ' titles. Each key begins with "Debug", while its title begins with "Development" or
        ' "Simulation".
        If HelpCallingName = "DevHistory" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Development 4.11 to 4.14"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Debug 4.11 to 4.14"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Development 4.0 to 4.2"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Debug 4.0 to 4.2"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Simulation 4.2 to 4.7"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Debug 4.2 to 4.7"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Development 3.0 to 3.1"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Debug 3.0 to 3.1"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Development 3.1 to 3.2"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Debug 3.1 to 3.2"
        End If


        ' Three networking topics for the Network caller, keyed "Networking1a" through
        ' "Networking3" in title order.
        If HelpCallingName = "Network" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Which Network connections do I need?."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Networking1a"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating and maintaining Net connections."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Networking2"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Errors in connecting or VALIDATING."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Networking3"
        End If


        ' Five punch setup topics. The last one, "PunchCalibration", is also appended by the
        ' SetupPunchesAdvanced block with the same title, so both screens lead to one shared
        ' topic.
        If HelpCallingName = "SetupPunches" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Reading punches without warnings."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchDataOnly"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Sorting Punches into different sets."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchSortOnly"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Loading REF TIME only."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchRefOnly"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating or adding to 'Punchnums.txt'."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchAdd"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Calibrating Punch clocks."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchCalibration"
        End If

        ' Five advanced punch topics. Only the final calibration entry overlaps with the
        ' SetupPunches block above.
        If HelpCallingName = "SetupPunchesAdvanced" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Warning tolerances."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Tolerances"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Event Flashes."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Flashes"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Immediate Timestamps."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Timestamps"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Course restrictions."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "Restrictions"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Calibrating Punch clocks."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchCalibration"
        End If

        ' Four tag topics. Two of them deal with restrictions, one explaining course numbers and
        ' one restricting tags to courses.
        If HelpCallingName = "TagGeneral" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Choosing the Options buttons."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagOptions"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Sorting Tags into different sets."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagSortOnly"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " About Restrictions and Course numbers -"
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagCourseNums"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Restricting Tags to courses."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "TagRestrict"
        End If

        ' A single topic, so each array grows by exactly one here. It reuses the "RollingResults"
        ' key from the ReadTags list, under the title " Creating a rolling RESULTS display.".
        If HelpCallingName = "ScrollSetup" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Creating a rolling RESULTS display."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "RollingResults"
        End If

        ' Four topics keyed "PunchNums1" through "PunchNums4" in the same order as their titles,
        ' so the digit in each key matches its position within this block.
        If HelpCallingName = "PunchValues" Then
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Setting or altering a punch STATUS."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchNums1"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Altering a punch SCORE value."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchNums2"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Changing the Name (Punch number) of a Punch."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchNums3"
            ReDim Preserve Chapters(UBound(Chapters) + 1)
            Chapters(UBound(Chapters)) = " Adding or deleting Punches."
            ReDim Preserve ChapterSubroutines(UBound(ChapterSubroutines) + 1)
            ChapterSubroutines(UBound(ChapterSubroutines)) = "PunchNums4"
        End If

        ' The blank marker is appended on every path, whichever block ran or if none did. Only
        ' Chapters gets it, so afterwards Chapters has one more slot than ChapterSubroutines when
        ' both started with equal bounds. For example, starting from upper bound 0, the five
        ' TeamTagNumbers topics leave Chapters ending at 6 and ChapterSubroutines at 5.
        ReDim Preserve Chapters(UBound(Chapters) + 1)
        Chapters(UBound(Chapters)) = ""

        ' f1 points at the blank marker just added. The loop below therefore reaches the marker,
        ' and the emptiness test keeps it out of the list.
        f1 = UBound(Chapters)

        ' ADD ALL OF THE SECTIONS TO A LIST BOX IN THE MAIN CODE BLOCK
        For I = 1 To f1
            ' Starting at 1 means Chapters(0) is never listed. Titles are added in array order,
            ' and each keeps its leading space. With nothing but this call's topics in the array,
            ' list position n (counting from 0) holds Chapters(n + 1). For TeamTagNumbers from
            ' upper bound 0, item 0 is " Introduction.", item 4 is " Editing an existing file.",
            ' and the marker at index 6 is skipped.
            If Chapters(I) <> "" Then List1.Items.Add(Chapters(I))
        Next

        ' SUBMESSAGE is assigned on every call, whether or not an error occurred. Setting it
        ' before the error test means it already names the calling screen whenever ADDtoLOG runs.
        SUBMESSAGE = "HelpMaster, called from " + HelpCallingName
        ' ADDtoLOG runs only when Err.Number is nonzero. If no error is recorded, the method ends
        ' here without logging.
        If Err.Number <> 0 Then ADDtoLOG()

    End Sub

End Class
