' Holds the program's shared state as public module-level fields that the windows read and write
' between them, plus two routines that act on the running application. CALLINGFORMCLEAR points
' CALLINGFORM at the open window named WPFRogaineID. DeleteEvent removes an event's working
' subfolders and some loose files under PARENTPATH. When ERRORTRAP is set, it counts file-system
' errors instead of stopping, and it warns once at the end if any were counted. A value one caller
' stores in these fields stays there for every other caller until something assigns it again.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Reflection
Imports System.Windows.Media
Imports System.IO
Imports System.Security.AccessControl
Imports System.EventArgs
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Ink

Partial Module Code
    ''' <summary>
    ''' Module fields start at their type defaults (0, False or Nothing) until some caller assigns
    ''' them, so a reader that runs before the writer sees those defaults.
    ''' </summary>
    Public SCREENMAG As Double
    ''' <summary>
    ''' An array declared with bound 7 has indexes 0 to 7, which gives eight elements.
    ''' </summary>
    Public CellContents(7) As String
    Public DATEPICKWIDTH As Double
    Public DATEWINDOW As DatePick
    Public MYBRUSH As SolidColorBrush
    ''' <summary>
    ''' BYTERECORD, BYTEBACKUP and BYTERECORDSTATUS all have upper bound 15, giving 16 slots each,
    ''' so one index from 0 to 15 addresses the matching entry in all three.
    ''' </summary>
    Public BYTERECORD(15) As String
    Public BYTEBACKUP(15) As String
    Public BYTERECORDSTATUS(15) As Boolean
    ''' <summary>
    ''' Declared As Object, so member calls on it are bound late and resolved only at run time; a
    ''' misspelt member fails when the call runs, not when the code compiles.
    ''' </summary>
    Public ROGAINEIDOBJECT As Object
    Public DISPLAYOBJECT As Object
    Public MESSAGE_FLASH As MessageFlash
    Public TEAM_TAG_NUMBERS As TeamTagNumbers
    Public BASIC_READER As BasicReader
    Public ROGAINE_ID As RogaineID
    Public TEXT_WINDOW As TextWindow
    Public RESULT_S As Results
    Public READ_TAGS As ReadTags
    Public READ_PUNCHES As ReadPunches
    Public MESSAGE_WINDOW As Object
    Public AUTO_TAG_NUMS As AutoTagNums
    Public HELP_DIALOG As HelpDialog
    ''' <summary>
    ''' Rolling and background results, shared by ReadTags, Results, ScrollWindow and BasicReader.
    ''' </summary>
    Public ROLLINGDISPLAY As Boolean
    Public BackGroundResults As Boolean
    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until they are ReDim'd or assigned, and UBound
    ''' or For Each on them throws before then.
    ''' </summary>
    Public CoursesToSearch() As String
    Public SCROLLHEADER As String
    Public SCROLLHEADER1 As String
    Public PrintfileName As String
    Public CategoryFile() As String
    ''' <summary>
    ''' The Results window's choices, which ReadTags sets for the rolling results.
    ''' </summary>
    Public mnuAllResults_Checked As Boolean
    Public mnuCatResults_Checked As Boolean
    Public mnuWinners_Checked As Boolean
    Public mnuFinishTime_Checked As Boolean
    Public mnuGROSS_Checked As Boolean
    Public mnuNAMES_Checked As Boolean
    Public mnuHideUnscored_Checked As Boolean
    Public Check2_Checked As Boolean
    Public Check4_Checked As Boolean
    ''' <summary>
    ''' Each channel is a Byte, so each holds 0 to 255.
    ''' </summary>
    Public COLORA As Byte
    Public COLORR As Byte
    Public COLORG As Byte
    Public COLORB As Byte
    Public ALLOWDISPLAYEDIT As Boolean
    Public SIMFLAG As Boolean
    Public WINDOWLEFT As Integer
    Public WINDOWTOP As Integer
    Public WINDOWWIDTH As Integer
    Public WINDOWHEIGHT As Integer
    Public BUTTONLEFT As Integer
    Public BUTTONTOP As Integer
    Public BUTTONWIDTH As Integer
    Public BUTTONHEIGHT As Integer
    ''' <summary>
    ''' Windows.Point here resolves to System.Windows.Point, the WPF point with Double coordinates.
    ''' </summary>
    Public MOUSEPOINT1 As Windows.Point
    Public MOUSEPOINT2 As Windows.Point
    Public MOUSEPOINT3 As Windows.Point
    Public SAVE_AS_DIR As String
    Public FULLLABEL As String
    Public CORRECTEDPUNCHES() As String
    Public CurrentPrintJob As String
    Public CurrentPrintOrientation As String
    Public DEBUGLINES() As String
    Public INPUTLINES() As String
    Public Address As String
    Public INPUTLINEPOINTER As Integer
    Public LINEPTR As Integer
    Public STARTLINE As Integer
    Public HEXERROR As Boolean
    ''' <summary>
    ''' CALLINGFORMCLEAR is the only code shown that writes this field. It holds whatever window
    ''' object was last found under the name WPFRogaineID.
    ''' </summary>
    Public CALLINGFORM As Object
    ''' <summary>
    ''' Dim at module level makes these fields private to module Code, so only code inside this
    ''' module, including its other Partial parts, can reach them.
    ''' </summary>
    Dim LastTime As String
    Dim NextTime As String
    Dim LastDay As String
    Dim NextDay As String
    Dim PunchDay As String
    Dim PunchTime As String
    Dim localFile As String
    Dim ThisRecord As String
    Dim DaysOver As Integer
    Dim SecondsFromStart As Long
    Dim AddedTimes As Date
    Dim PunchedTime As String
    Public NEWRAWFILE As String
    Public a1 As Integer
    ''' <summary>
    ''' Brush here is the WPF System.Windows.Media.Brush from the Imports above, so these can be
    ''' assigned to WPF control properties such as Foreground or Background.
    ''' </summary>
    Public SCORECOLOURS() As Brush
    Public SOUND_OPTIONS As Integer
    Public reply As Integer
    Public SCORESELECTED As String
    Public EDITTAGLINES() As String
    Public CHOSENLINE As String
    Public CHOOSESOURCE() As String
    Public CHARACTERPOINTER As Long
    Public QUERYPUNCH As String
    Public RETURNDATE As Date
    Public DATEPICKCANCELLED As Boolean
    Public DEBUGCOUNT As Long
    Public I As Integer
    Public J As Integer
    Public K As Integer
    Public L As Integer
    Public Media As Integer
    Public N As Integer
    Public MESSAGE1 As String
    Public MESSAGE2 As String
    Public MESSAGE3 As String
    Public MESSAGE4 As String
    Public READFILEMESSAGE As String
    Public WRITE_LINE As String
    Public NEWLINE As String
    Public DUMMYLINE As String
    Public OLDLINE As String
    Public LINEtoDISPLAY As String
    Public LINESTART As String
    Public LINECONTENTS As String
    Public BASEID As String
    Public BASEIDALPHA As String
    Public TAGID As String
    Public TAGIDALPHA As String
    Public TAGTEAMNUMBER As String
    Public LASTLINETAG As String
    Public INPUT_LINE As String
    Public COMMAND_LINE As String
    Public E2ROMADDRESS As String
    Public VOLTSTEXT As String
    Public RECORDTEXT As String
    Public RECORDLINE As String
    Public ONETAGRECORD As String
    Public EVENTTIME As Date
    Public MANUALFINISHTIME As Date
    Public RECOGNISEDFINISHTIME As Date
    Public EVENTTIMESTRING As String
    Public MANUALFINISHTIMESTRING As String
    Public RECOGNISEDFINISHTIMESTRING As String
    Public DEFAULTFINISHTIME As String
    Public TEAMRANK As Long
    Public INDEX1() As Long
    Public INDEX2() As Long
    Public LINERANK1 As Long
    Public LINERANK2 As Long
    Public LINERANK3 As Long
    Public LINERANK4 As Long
    Public LINERANK5 As Long
    Public LASTRANK1 As Long
    Public LASTRANK2 As Long
    Public LASTRANK3 As Long
    Public LASTRANK4 As Long
    Public LASTRANK5 As Long
    Public MAINTIMER As Long
    Public PUNCHTIMER As Long
    Public TAGTIMER As Long
    Public OLDPOINTTIMER As Long
    Public WHENMESSAGESENT As Long
    Public PUNCHREADTIME As Long
    Public SECONDSINDAY As Long
    Public TIMEONCOURSE As Long
    Public OVERCOURSETIME As Long
    Public CLOCKERROR As Long
    Public CORRECTIONFUDGE As Long
    Public SYNCHPART As Long
    Public TIMELEFT As Long
    Public ERROR1 As Boolean
    Public ERROR2 As Boolean
    Public NOTSAVED As Boolean
    Public BYTE2 As String
    Public BYTE4 As String
    Public BYTE5 As String
    Public BYTE6 As String
    Public BYTE7 As String
    Public BYTE8 As String
    Public BYTE9 As String
    Public BYTEA As String
    Public BYTEB As String
    Public BYTEC As String
    Public BYTED As String
    Public BYTEE As String
    Public BYTEF As String
    Public BYTE10 As String
    Public PUNCHRECORD() As String
    Public SECURESUMSTRING As String
    Public DISPLAYTIME As String
    Public CheckSum As Long
    Public SECURECHECK As Long
    Public SECURESUM As Long
    Public DECOUT As Long
    Public SORT1 As Long
    Public SORT2 As Long
    Public SECONDS As Long
    Public MINUTES As Long
    Public HOURS As Long
    Public DAYS As Long
    Public MONTHS As Long
    Public EIGHTHSOFSECONDS As Long
    Public PUNCHEIGHTHS As Long
    Public PUNCHREFERENCETIME As Date
    Public EVENTSTARTTIME As Date
    Public READFILENUMBER As Integer
    Public DEPARTTIME As Date
    Public TIMEFROMPUNCH As Date
    Public LASTREADING As Date
    Public WINDOWPICKER As Date
    Public NEGATIVE As Boolean
    Public FLASHWARNING As Boolean
    Public TIMEWARNING As Boolean
    Public BATTERYWARNING As Boolean
    Public COURSEWARNING As Boolean
    Public STARTTIMEWARNING As Boolean
    Public RECORDWARNING As Boolean
    Public EVENTDATE As String
    Public EVENTMONTH As String
    Public EVENTYEAR As String
    Public EVENTHOURS As String
    Public EVENTMINUTES As String
    Public CLOCKERRORTEXT As String
    Public TIMEINTEXT As String
    Public LONGTIME As String
    Public PUNCHREADTIMEFRACTION As Long
    Public CLOCKMARGIN As Long
    Public NETSCORE As Long
    Public TAGSORTOPTION As Long
    Public BATTERYMARGIN As String
    Public PUNCHNUM As String
    Public PUNCHDECIMAL As String
    Public TAGNUM As String
    Public OLDTAGDECIMAL As String
    Public PORTABORT As Boolean
    Public FILEOPENED As Boolean
    Public NEWFILE As Boolean
    Public PRINTED As Boolean
    Public STARTTIMEKNOWN As Boolean
    Public STRINGSTRIPPED As Boolean
    Public ONTAGCOURSE As String
    Public LASTFINISH As String
    Public LOCALTAG As String
    Public LOCALTIME As String
    Public FILE_LINE() As String ' an array with all the names and ID numbers
    Public PUNCHLINES() As String
    Public TAGLINES() As String
    Public TAGSTRINGS() As String
    Public TAGFILE() As String
    Public SOURCETAGLINES() As String
    Public COURSELINES() As String
    Public PUNCHRAMFILE() As String
    Public TAGRAMFILE() As String
    Public SCORERAMFILE() As String
    Public DISPLAYLINES() As String
    Public PUNCHORIGINAL() As String
    Public WRITEFILE() As String
    Public SCOREFILE() As String
    Public CONDENSED As String
    Public SHORTCONDENSED As String
    Public TEMPCONDENSED As String
    Public TEAMRAMFILE() As String
    Public TEAMSOURCESTRING As String
    Public SOURCELINETAG As String
    Public TEAMLINETAGS As String
    Public THISFILENAME As String
    Public LASTLINESENT As String
    Public SEQUENCESCOREFILE() As String
    Public SEQUENCERAMFILE() As String
    Public KILLNOFILEMESSAGE As Boolean
    Public STATECOUNTER As Long
    Public ENDLINE As Long
    Public PUNCHHUNT As Long
    Public COLOR1 As Brush
    Public COLOR2 As Brush
    Public COLOR3 As Brush
    Public TAGINSERTED As Boolean
    Public ADVANCEDLOADED As Boolean
    Public RESCORE As Boolean
    Public EXPANDED As Boolean
    Public LabelText As String
    Public TEMPSTRING As String
    Public LABELTEXT1 As String
    Public LABELTEXT2 As String
    Public ALPHAIN As String
    Public FLAGS0 As String
    Public FLAGS1 As String
    Public FINISHEDSECONDS As Long
    Public SCHEDULEDSECONDS As Long
    Public LATENESS As Long
    Public OVERCOURSE As Long
    Public LABELCOLOR As Brush
    Public NORMALCOLOR As Brush
    Public RECORDCOLOR As Brush
    Public INDEXINPUNCHFILE As Long
    Public INDEXINTAGFILE As Long
    Public SHIFTS As Long
    Public TIMEUPDATED As Boolean
    Public FIRSTTIMER As Boolean
    Public PUNCHTIMERDONE As Boolean
    Public TIMEROFFSET As Long
    Public DURATIONSECONDS As Long
    Public ODD As Boolean
    Public TIMEADJUST As Boolean
    Public INPUNCHLOOP As Boolean
    Public INCALIBRATION As Boolean
    Public SPOKEN As Boolean
    Public TEAMANDTAG As String
    Public TEAMONLY As String
    Public TAGONLY As String
    Public TEAMDISCREPANCIES() As String
    Public NAMESEPARATORS As String
    Public TEAMSCORESUNEQUAL As Boolean
    Public USEMAXSCORE As Boolean
    Public GLOBALDEBUG As Boolean
    Public PRINTDEBUG As Boolean
    Public CALLINGWINDOW As Object
    Public TEAMNUMBERCOLUMN() As String
    Public TEAMNAMECOLUMN() As String
    Public UNSCOREDTAGS() As String
    Public EVENTNAME As String
    Public LOADSAVE As String
    Public FORMINUSE As String
    Public READERIDENTITY As String
    Public TAGDATA() As String
    Public DEBUGPRINTLINES() As String
    Public TABPOS As Integer
    Public COLUMN As Integer
    Public TABCOUNTER As Integer
    Public HOMEDIRECTORY As String
    Public DISPLAYCHOICE As String
    Public NAMESFILE As String
    Public PUNCHRECORDLINES As Long
    Public PUNCHRECORDSIZE As Long
    Public TIMESHIFT As Long
    Public PRINT_DISPLAY_all As String
    Public PRINT_DISPLAY_Sect As String
    Public PRINT_InclGr As String
    Public PRINT_InclFin As String
    Public PRINT_InclName As String
    Public PRINT_OptRank As String
    Public PRINT_OptHide As String
    Public PRINT_2_PRINT As String
    Public PRINTERLIST() As String
    Public DEFAULTPRINTER As String
    Public ENGLISH As String
    Public PRINTERINDEX As Integer
    Public MAXnumNAMES As Integer
    Public NAMESinLINE As Integer
    Public NAMESLefT As Integer
    Public MAXLineLENGTH As Integer

    Public NAMESOPENED As Boolean
    Public NAMESCANCELLED As Boolean

    Public COLUMN1() As String
    Public COLUMN2() As String
    Public COLUMN3() As String
    Public COLUMN4() As String
    Public COLUMN5() As String
    Public COLUMN6() As String
    Public COLUMN7() As String
    Public STACKCOLUMN1() As String
    Public STACKCOLUMN2() As String
    Public STACKCOLUMN3() As String
    Public NEWNUMS() As String
    Public NEWNAMES() As String
    Public COMMANAMES() As String
    Public NEWCATS() As String
    Public NEWCOURSES() As String
    Public NEWTEAMS() As String
    Public NEWCAPS() As String
    Public TAGGFILE() As String
    Public ORIGTAGFILE() As String
    Public NEWTAGGFILE() As String
    Public TAGGLABELS() As String
    Public ALLOCATED() As String
    Public FileList1() As String
    Public RECORDLENGTH As Double
    Public NEWNUMSDONE() As Integer ' to detect if a scored team appears in the NEWNUMS list or was scored with a numeric tag
    Public MISSINGPUNCHCOUNT As Integer
    Public PUNCHTOADD As Integer
    Public PUNCHSCORE As Integer
    Public amPm As String
    Public SCOREDDIRECTORYFILENAMES() As String
    Public SPLASHTIME As String
    Public SPLASHTONE As String
    Public SPLASHMESSAGE As String
    Public LASTSPLASHMESSAGE As String
    Public NEWMISSINGPUNCH As String
    Public MISSINGPUNCHLIST As String
    Public WINDOWMESSAGE As String
    Public MAINMESSAGE As String
    Public SUBMESSAGE As String
    Public ERRLOG() As String
    Public WINDOWMESSAGEhold As String
    Public MAINMESSAGEhold As String

    Public noTeams As Boolean
    Public RESCOREALL As Boolean
    Public PRINTRESCORE As Boolean
    Public SPLASHINUSE As Boolean
    Public ERRORTRAP As Boolean
    Public ComboON As Boolean
    Public COMBORESULTS As Boolean

    Public DESIREDTAGSPERTEAM As Integer

    Public WRITEFILENUMBER As Integer
    Public COMBOCOURSENAME As String
    Public CURRENTCOURSE As String
    Public COMBOLINKS() As String
    Public TAGCOURSEPAIRS() As String
    Public ExtraWidth As Long
    Public ENVIRLIST() As String
    Public MYDOCSPATH As String
    Public HELPTEXT As String
    Public EASYTUTORIAL As Boolean
    Public BASICFORM As Boolean
    Public TEXTVISIBLE As Boolean
    Public TEXTHOT As Boolean
    Public AUTOERASE As Boolean
    Public FIELDOPEN As Boolean
    Public UNITEDCOURSEMEMBERS() As String
    Public SOURCEPATH As String
    Public LATESTNAMESDATE As String
    Public OPENFILESTRING As String
    Public EXECURDIR As String
    Public SORTRAMFILE() As String
    Public HUNTRAMFILE() As String

    Public TEMPSTORE() As String
    Public SORTLINE As String
    Public SORTINGORDER As String
    Public SORTOPTION As Integer
    Public SORTINDEX() As Integer
    Public SUBSTITUTELISTPOINTER As Integer
    Public FIRSTSORT() As Long
    Public SECONDSORT() As Long
    Public THIRDSORT() As Long
    Public SCANNERSEARCH() As String
    Public SCANNERTAGS() As String
    Public TAGLISTLINES() As String
    Public SCANNERFRAME As String
    Public SUBSTITUTION As String
    Public FinalSortIndex() As Integer
    Public NETWORKPATHS() As String
    Public BIT0 As Boolean
    Public BIT1 As Boolean
    Public BIT2 As Boolean
    Public BIT3 As Boolean
    Public HELPFORMUSED As Boolean
    Public ALLOWMAXSCORE As Boolean
    Public PUNCHRC As String
    Public PUNCHVREF As String
    Public LOGWRITE As String
    Public LOGREAD As String
    Public LOGFILE() As String
    Public SearchListInScanner() As String
    Public TagsInScanner() As String
    Public TAGTEAMLIST() As String
    Public BUTTONS As Integer
    Public TITLE As String
    Public MESSAGEACTIVE As Boolean
    Public VOLTSSTUCK As Boolean
    Public DISPLAYMAXCHARS As Integer
    Public DISPLAYLINEINDEX As Integer
    Public DISPLAYLINELENGTH As Integer
    Public LISTSIZE As Integer
    Public CLICKLINE As Integer
    Public AUSDATE As Date
    Public PUNCHNUMSSHOW As Boolean
    Public FILESARESAME As Boolean
    Public HIDE_DISCREPANCIES As Boolean
    Public File1() As String
    Public File2() As String
    Public D_Hours As String
    Public D_Minutes As String
    Public CHANGEDATE As String
    Public PUNCHFILE() As String
    Public CLICKEDLINE As String
    Public DAYLIGHTHOURSMESSAGE As String
    Public SUGGESTEDDATE As String
    Public SUGGESTEDSHIFT As String
    Public FINALFINISHTIME As String
    Public EARLIESTPUNCH As String
    Public DAYSAVEDONE As Boolean
    Public DAYSAVINGWARNING As Boolean
    Public NAMESOPTIONSEXISTS As Boolean
    Public STORERESULTS As Boolean
    Public DirSearchTimeout As Boolean
    Public PUNCHCORRECTIONS() As String
    Public ScrollLines As Integer
    Public ScrollPause As Integer
    Public LineLength As Integer
    Public ScrollChoice As Integer
    Public PUNCHLABEL6TEXT As String
    Public PUNCHCALLINGFORM As String
    Public PUNCHHISTORY() As String
    Public PUNCHTOFIND As String

    ''' <summary>
    ''' Walks every window in the WPF application and keeps the one whose Name is WPFRogaineID.
    ''' There is no Exit For, so if two windows share that name, the later one in collection order
    ''' wins. If none matches, CALLINGFORM keeps its previous value; this routine never sets it to
    ''' Nothing.
    ''' </summary>
    Public Sub CALLINGFORMCLEAR()
        ' The items come back typed as Object, so item.Name is a late-bound lookup on each window.
        For Each item In Application.Current.Windows
            If item.Name = "WPFRogaineID" Then

                CALLINGFORM = item

            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes one level of event subfolders under PARENTPATH by name prefix, then certain files
    ''' directly in PARENTPATH. While it does this, any visible Save As window is told which folder
    ''' is being handled. Folders and files that match no rule are left in place.
    ''' </summary>
    Public Sub DeleteEvent()
        Dim TESTFILE As String
        Dim ErrCounter As Integer = 0
        Dim AtPos As Integer
        Dim Filelist() As String
        Dim TEMPFILE As String
        ' With ERRORTRAP off, no handler is installed, so the first file-system exception leaves
        ' the sub at once: later folders are not touched and no warning box is shown. With it on,
        ' execution carries on after each failing statement.
        If ERRORTRAP Then
            On Error Resume Next
        End If
        Dir(PARENTPATH & "\", vbDirectory)
        ' GetDirectories returns only the immediate subfolders of PARENTPATH, not deeper ones, so
        ' the prefix test below sees only first-level folder names.
        For Each Dir1 As String In My.Computer.FileSystem.GetDirectories(PARENTPATH)
            ' This takes the last path component and uppercases it. For example, for
            ' PARENTPATH\RawTags2, AtPos lands on the last backslash and TESTFILE becomes
            ' RAWTAGS2, which the RAWTAGS rule then matches.
            AtPos = InStrRev(Dir1, "\")
            TESTFILE = UCase(Right(Dir1, Len(Dir1) - AtPos))
            ' Looks for the first window named WPFSave_As. If it is visible, the folder name is
            ' handed to it through SAVE_AS_DIR and its late-bound LabelDelete property. Exit For
            ' stops at that first window whether it was visible or not.
            For Each item In Application.Current.Windows
                If item.Name = "WPFSave_As" Then
                    If item.visibility = Visibility.Visible Then
                        SAVE_AS_DIR = TESTFILE
                        item.LabelDelete = True
                    End If
                    RogaineID.DoEvents()
                    Exit For
                End If
            Next
            ' Errors raised while updating the window are counted and cleared here, so they are
            ' not confused with deletion errors. Each checkpoint adds at most one to ErrCounter,
            ' however many statements failed since the last one, because Err keeps only the latest
            ' error.
            If Err.Number <> 0 Then
                ErrCounter = ErrCounter + 1
                Err.Clear()
            End If
            ' The match is on a prefix of the uppercased name, so COURSE also catches COURSES or
            ' COURSE3. The six prefixes tested below do not overlap, so each folder is removed by
            ' at most one block.
            If Left(TESTFILE, 6) = "COURSE" Then
                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    ' Attributes are reset to Normal first, so that a read-only attribute does not
                    ' block the delete. This only covers files directly in the folder, because
                    ' GetFiles does not recurse.
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                ' DeleteAllContents then takes out nested subfolders and anything left behind.
                ' Under Resume Next, this still runs if a single-file delete above failed.
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                ' SPEAK is called once per removed folder, or once per removed file in the
                ' parent-folder pass, with the same argument each time.
                SPEAK("Start")
            End If
            If Left(TESTFILE, 10) = "SCOREDTAGS" Then
                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                SPEAK("Start")
            End If
            If Left(TESTFILE, 7) = "RAWTAGS" Then
                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                SPEAK("Start")
            End If
            If Left(TESTFILE, 10) = "RAWPUNCHES" Then
                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                SPEAK("Start")
            End If

            If Left(TESTFILE, 8) = "TEAMDATA" Then
                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                SPEAK("Start")
            End If

            If Left(TESTFILE, 8) = "PUNCHFRO" Then

                Filelist = Directory.GetFiles(Dir1)
                For Each TEMPFILE In Filelist
                    File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                    My.Computer.FileSystem.DeleteFile(TEMPFILE)
                Next
                My.Computer.FileSystem.DeleteDirectory(Dir1, FileIO.DeleteDirectoryOption.DeleteAllContents)
                SPEAK("Start")

            End If
            ' This is the second checkpoint for the folder. It catches any failure from the delete
            ' blocks above before the next folder is processed.
            If Err.Number <> 0 Then
                ErrCounter = ErrCounter + 1
                Err.Clear()
            End If
        Next


        'NOW DEAL WITH FILES IN PARENT DIRECTORY

        Dir(PARENTPATH & "\", vbDirectory)
        ' The second pass looks only at files sitting directly in PARENTPATH. Files inside
        ' surviving subfolders are not examined.
        Filelist = Directory.GetFiles(PARENTPATH)

        For Each TEMPFILE In Filelist
            AtPos = InStrRev(TEMPFILE, "\")
            ' This uses the same last-component extraction as for folders, so TESTFILE holds the
            ' uppercased bare file name.
            TESTFILE = UCase(Right(TEMPFILE, Len(TEMPFILE) - AtPos))

            ' A file is removed if its name ends in OPTIONS.TXT or _LOG.TXT, or starts with two
            ' underscores. For example, EVENT_LOG.TXT matches, but LOG.TXT does not: Right of 8 on
            ' a 7-character name returns the whole "LOG.TXT", which is not equal to "_LOG.TXT".
            ' Or, unlike OrElse, evaluates all three tests every time.
            If UCase(Right(TESTFILE, 11)) = "OPTIONS.TXT" Or
                        UCase(Right(TESTFILE, 8)) = "_LOG.TXT" Or
                        Left(TESTFILE, 2) = "__" Then

                File.SetAttributes(TEMPFILE, FileAttributes.Normal)
                My.Computer.FileSystem.DeleteFile(TEMPFILE)
                SPEAK("Start")

            End If

            ' This checkpoint is per file, so one failed delete adds one to the count and the loop
            ' moves on to the next file.
            If Err.Number <> 0 Then
                ErrCounter = ErrCounter + 1
                Err.Clear()
            End If

        Next

        Dir(PARENTPATH & "\", vbDirectory)
        ' Errors from both loops were cleared after being counted, so a nonzero count or an error
        ' still set at this point brings up the warning.
        If Err.Number <> 0 Or ErrCounter > 0 Then
            MESSAGEACTIVE = True
            ' When errors were only counted, Err was already cleared and Err.Description is empty,
            ' so the text ends after the line break. MESSAGEACTIVE is set to True before the box
            ' is shown and is not set back here; reply receives the button result.
            reply = MsgBox("Could not remove old event properly. You may have a file opened from one of the sub-folders." & Chr(13) & Chr(10) & Err.Description, MsgBoxStyle.Exclamation, "FILE SYSTEM ERROR")
            Exit Sub
        End If

    End Sub



End Module
