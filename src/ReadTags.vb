' Holds the state of a WPF window class declared Partial, so its members are merged with every
' other declaration of ReadTags into one class. Everything below is a field, with no logic. Each
' field starts at its language default until other code assigns it: Nothing for strings, arrays,
' brushes and window references, False for Booleans, zero for numbers, and midnight on 1/1/0001
' for Date. Code that reads a field must be ready for that default. The DispatcherTimer and Brush
' types below resolve through these Imports, which apply only to the file that contains them.
Imports System.Printing
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Xps.Packaging

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private List1SingleName As String
    Private List1Calling As Boolean
    ''' <summary>
    ''' Eight DispatcherTimer references. A DispatcherTimer raises Tick on the dispatcher thread
    ''' that created it, so its handlers can touch window controls directly. Each timer is Nothing
    ''' until constructed, and it ticks only after Start is called.
    ''' </summary>
    Private Timer1 As DispatcherTimer
    Private Timer2 As DispatcherTimer
    Private Timer3 As DispatcherTimer
    Private Timer4 As DispatcherTimer
    Private Timer5 As DispatcherTimer
    Private Timer6 As DispatcherTimer
    Private Timer7 As DispatcherTimer
    Private Timer8 As DispatcherTimer
    Private Check5 As Boolean
    Private KillEraseMenu As Boolean
    Private ShiftKey As Boolean
    Private ControlKey As Boolean
    ''' <summary>
    ''' References to other window classes. Each stays Nothing until it is created or assigned, so
    ''' code must check or create the window before using it.
    ''' </summary>
    Private Scroll_Window As ScrollWindow
    Private Text_Window As TextWindow
    Private Lost_Punch As LostPunch
    Private Line_Pick As LinePick
    Private Field_Window As Field
    Private Date_Pick As DatePick
    ''' <summary>
    ''' Declared as Date, so it holds a date value and not a control. Until it is set it equals
    ''' Date.MinValue.
    ''' </summary>
    Private DTPicker2 As Date
    Private FailedClockCount As Integer
    Private FailedClockFlag As Boolean
    Private FailedClockWarningIssued As Boolean
    ''' <summary>
    ''' Shared, so one value is seen by every ReadTags instance and by any class through
    ''' ReadTags.DisplayCalled. It keeps its value after a window closes.
    ''' </summary>
    Public Shared DisplayCalled As Boolean
    Private Reply As Integer
    Private KeyCode As Integer
    Private ClickedIndex As Integer
    ''' <summary>
    ''' Single-precision coordinates, both 0 until assigned.
    ''' </summary>
    Private X As Single
    Private Y As Single
    Private MessageinFormLoad As Boolean
    Private CourseIndex As Integer
    Private PresentHours As String
    Private PresentMinutes As String
    Private ManualScoreText As String
    Private DEBUGtext As String
    Private SearchPath As String
    Private NetworkPath As String
    ''' <summary>
    ''' Shared text that any class can reach as ReadTags.FirstTeamNum. It is Nothing, not an empty
    ''' string, until set.
    ''' </summary>
    Public Shared FirstTeamNum As String
    ''' <summary>
    ''' These score and duration values are Long, which holds up to 9,223,372,036,854,775,807.
    ''' Integer would stop at 2,147,483,647.
    ''' </summary>
    Private Score As Long
    Private FinishScore As Long
    Private ManualScore As Long
    Private DurationMinutes As Long
    Private Deduction As Long
    Private AfterFinishScore As Long
    ''' <summary>
    ''' Limits and times kept as text, not numbers. Any arithmetic on them needs a conversion, such
    ''' as CInt or Long.Parse, that copes with text that is not a number.
    ''' </summary>
    Private AllowedHours As String
    Private AllowedMinutes As String
    Private PunchStatus As String
    Private LateMessage As String
    Private LateMessage1 As String
    Private LateMessage2 As String
    ''' <summary>
    ''' Dynamic arrays declared without bounds. They are Nothing until a ReDim or an assignment.
    ''' Calling UBound, reading Length or looping with For Each before that raises an exception.
    ''' </summary>
    Private CourseInfo() As String
    Private CourseInfoOld() As String
    Private RawFile() As String
    Private FailedPunches() As String
    Private Over1Day As Boolean
    Private DoingManual As Boolean
    Private Flag1 As Boolean
    Private MessageFlash As Boolean
    Private MessageFlashOn As Boolean
    Private OnCourse As Boolean
    Private FirstTagDone As Boolean
    Private ScoreFlag As Boolean
    Private FindingBriefPunch As Boolean
    Private ManualTimeDone As Boolean
    Private NewLastFinish As Boolean
    Private OldMessage As String
    Private Message As String
    Private DurationStore As Long
    Private MessageStartTime As Long
    ''' <summary>
    ''' Two pairs of Brush references, with Back and Fore in the names. Because the type is the
    ''' Brush base class, any brush kind, such as a SolidColorBrush, fits.
    ''' </summary>
    Private OldMessageBack As Brush
    Private OldMessageFore As Brush
    Private MessageBack As Brush
    Private MessageFore As Brush
    Private LateScore1 As Long
    Private LateScore2 As Long
    Private LineCount As Long
    Private PageCount As Long
    Private HeaderLine As String
    Private BasisLine As String
    Private ThisTeamNum As String
    Private TagTeamPairs() As String
    ''' <summary>
    ''' Date fields default to 1/1/0001 at midnight. An unset one therefore compares as earlier than
    ''' any real clock time, for example CourseStartTime &lt; Now is True before it is assigned.
    ''' </summary>
    Private CourseStartTime As Date
    Private CourseFinishTime As Date
    Private TimeAfterStart As Date
    Private LastScoredTime As Date
    Private PickerSave As Date
    Private RecognisedFinish As Date
    Private Disqualified As Boolean
    Private CheckSumError As Boolean
    Private NoBrief As Boolean
    Private NoFinish As Boolean
    Private CancelManual As Boolean
    ''' <summary>
    ''' Integer counters and pointers, all 0 until set. A 0 cannot be told apart from a value that
    ''' was really computed as 0.
    ''' </summary>
    Private Do_Tag_Pointer As Integer
    Private AddedPunchScore As Integer
    Private MinutesToOnCourse As Integer
    Private SkipSecurity As Boolean
    Private ReWriteSecurity As Boolean
    Private DurationMax As String
    Private DurationPenalty As String
    Private NormalPenalty As String
    Private TimeLimit As String
    Private DisqualMinutes As String
    Private OrigPrintOptions As String
    Private FileToView As String
    Private SavedGross As String
    Private SavedPenalty As String
    Private SavedNet As String
    Private PunchesAdded() As String
    Private TeamTagString() As String
    Private LocalTeam As String
    Private TagsScored() As String
    Private ModsFound As Boolean
    Private UseRawFile As Boolean
    Private BriefBypass As Boolean
    Private ByPassFound As Boolean
    Private LowestLine As String
    Private HighestLine As String
    Private LowestTime As String
    Private HighestTime As String
    Private TitleLine As String
    Private FileLine As String
    Private PartScored() As String
    Private NotScored() As String
    Private FileScored() As String
    Private PermitFile() As String
    Private PermitText As String
    Private ReaderCodes() As String
    Private ExtraLicense As Boolean
    Private LicenseExpired As Boolean
    Private TagDumpOn As Boolean
    Private ProgressBarOK As Boolean
    Private DelayedRead As Boolean
    Private FinishTimeFound As Boolean
    Private ApplyLimit As Boolean
    Private UnScoredTagList As String
    Private ScoredTagList As String
    Private CheckFiveValue As String
    Private LastBriefLine As Integer
    Private ThisCourse As String
    ''' <summary>
    ''' More unbounded string arrays with the same Nothing-until-dimensioned rule as the arrays
    ''' above.
    ''' </summary>
    Private Tagid_Names() As String
    Private PointerA() As String
    Private WindowPunchesAdded As Boolean
    Private NoBriefLineFound As Boolean
    Private NoFinishPunchFound As Boolean
    Private RepeatingTag As Boolean
    ''' <summary>
    ''' Public Shared strings, reachable from any class as ReadTags.FilesToRescore,
    ''' ReadTags.LastMessage and so on. One copy exists for the whole program, not one per window.
    ''' </summary>
    Public Shared FilesToRescore As String
    Public Shared TeamNameString As String
    Public Shared LastMessage As String
    Public Shared LastMessageTitle As String
    Private ReadTagsDebug As Boolean
    Private ReadTagsChanged As Boolean
    Private BonusFiles() As String
    Private BonusFileName As String
    Private BonusLines() As String
    Private AlreadyScored() As String
    Private KillBeforeBrief As Boolean
    Private Brief_OverRide As Boolean
    Private PrintChecked As Boolean
    Private DisplayChecked As Boolean
    Private ComboExclusive As Boolean
    Private FirstTagPrintLine As Integer
    Private ManualBriefLine As Integer
    Private SavedBriefLine As Integer
    Private ComboCount As Integer
    Private ComboTagEndLine As Integer
    Private LastTagStartLine As Integer
    Private LastTagEndLine As Integer
    Private PrintTagLines() As String
    Private ComboCourses() As String
    Private ComboCourseTimes() As String
    Private SummaryLine As String
    Private ComboScoredFiles() As String
    Private TeamTagPairs() As String
    Private BeenScored() As String
    Private TeamPartScored() As String
    Private TeamNotScored() As String
    Private FilePath1 As String
    Private ThisFile As String
    Private FNQprintfile As String
    Private TagOverlapMessage As String
    Private StatusPunches() As String
    Private GroupPunches() As String
    Private OverlapActive As Boolean
    Private EarlyComboActive As Boolean
    Private RemoveManual As Boolean
    Private InExpanded As Boolean
    Private WithDrawn As Boolean
    Private TempFormFlag As Boolean
    Private AlreadyScoredFlag As Boolean
    Private TeamHandiPairs() As String
    Private TeamNumber As String
    Private FirstTagScoreLine As Integer
    Private FileTimeDifference As Long
    Public Shared WithNoScore As String
    Public Shared WithSomeScore As String
    Public Shared FailedPunchThisCourse As String
    Private ScoredTagsIndex As Integer
    Private RawNumber As Integer
    ''' <summary>
    ''' Shared like the strings above, so every ReadTags window reads and writes the same FormName.
    ''' </summary>
    Public Shared FormName As String
    Private ScoredTagsDirList() As String
    Private ScoreForStorage() As String
    Private TeamCompoundLines() As String
    Private ReturnedCompoundLine As String
    Private UnCommonPunches() As String
    Private TeamAddedPunches() As String
    Private AfterFinishPunches As String
    Private OtherTagsInThisTeam As String
    Private AddedPunchHistory() As String
    Private TagsWithScores() As String
    Private TagCourseRecord As String
    Private mnuExcludeUsed As Boolean
    Private ManualBriefWarning As Boolean
    Public Shared DeletingAddedTags As Boolean
    Public Shared NetworkEnabled As Boolean
    Public Shared AddedTagsOpen As Boolean
    Private TagRecordCountLine As String
    Private ReceivedLine As String
    Private CoursesList() As String
    Private CourseSubstitute() As String
    Private ScannerFound As Boolean
    Private NetworkMessageGiven As Boolean
    Private HaltDebug As Boolean
    Private LAPactive As Boolean
    Private ChangingTime As Boolean
    Private ScannerCount As Integer
    Private ValidTagCount As Integer
    Private SearchTagCount As Integer
    Private ExtraLines As Integer
    Private TotalPages As Integer
    Private RootFileCount As Integer
    ''' <summary>
    ''' Two-dimensional string arrays with no bounds given. ReDim sets both dimensions. ReDim
    ''' Preserve can change only the last dimension while keeping existing contents, so only that
    ''' index can grow without losing data.
    ''' </summary>
    Private NetFiles(,) As String
    Private LocalFiles(,) As String
    Private NetRootFiles(,) As String
    Private LocalRootFiles(,) As String
    Private LoadedRootFiles(,) As String
    ''' <summary>
    ''' Path and file-name text, Nothing until assigned. Joining it with other text treats Nothing
    ''' as an empty string.
    ''' </summary>
    Private DebugRawTagsPath As String
    Private DebugRawTagFile As String
    Private RootFilesOnNetwork As String
    Private TeamsWithDiffs As String
    Private UnusualPunches As String
    Private DifferentFiles() As String
    Private MESSAGEACTIVE As Boolean
    Private UpdateME As Boolean
    Private ScoreAll As Boolean
    Private RemovingManual As Boolean
    Private ShowFailedList As Boolean
    Private PrintTheTeam As Boolean
    Private CancelPunchSearch As Boolean
    Private Found As String
    Private NotFound As String
    Private MissingPunch As String
    Private StoredLines() As String
    Private ScoredRamLines() As String
    Private ChainCourse As String
    Private KeepHomeFile As Boolean
    Private PathIsOffLine As Boolean
    Private ManualScoreWarning As Boolean
    Private PermanentManualCancel As Boolean
    Private Label8Clicked As Boolean
    Private HomeFilePath As String
    Private NetFilePath As String
    Private ShortNetName As String
    Private TransferFileName As String
    Private HomeContents() As String
    Private NetContents() As String
    Private NetWorkHold() As String
    Public Shared NetSourcePath As String
    Public Shared HoldPath As String
    Private RollTag As String
    Private SourceLines() As String
    Private TimeScroll As String
    Private CourseCounter As Integer
    Private CatString As String
    Private EditFile As String
    Private TagFileRaw() As String
    Private EditLinesRaw() As String
    Private ScanFlag As Boolean
    Private DebugRawStart As Boolean
    Private SearchBoxKilled As Boolean
    Private ManualPrint As Boolean
    Private SameRawTagExists As Boolean
    Private RawTagDates() As String
    ''' <summary>
    ''' Arrays of Files, HomeFileData and RawFileIndex elements. Each array is Nothing until
    ''' dimensioned.
    ''' </summary>
    Private SavedScored() As Files
    Private SavedRaw() As Files
    Private SavedCourse() As Files
    Private HomeFiles() As HomeFileData
    Private RawDebugFiles() As RawFileIndex
    Private RawFiles() As RawFileIndex
    Private RawSortFile() As String
    Private RawCopyFile() As String
    ''' <summary>
    ''' Long entries, one per sorted item if filled in parallel with RawSortFile. New slots from
    ''' ReDim start at 0.
    ''' </summary>
    Private RawSortIndex() As Long
    Private RawRank As Long
    Private RawString As String
    Private IgnoredQueryPunch As String
    Private ReadingTagID As String
    ''' <summary>
    ''' Width values as Double, 0.0 until set. A division by one of them before it is set gives
    ''' Infinity or NaN rather than an exception.
    ''' </summary>
    Private ReScoreWidth As Double
    Private RawTagsWidth As Double
    Private NormalWidth As Double
    Private OverRideMIN As Boolean
    Private BriefNotFound As Boolean
    ''' <summary>
    ''' Public Shared page and font settings held as text. Any numeric use, such as a line count or
    ''' font size, needs a conversion first, and every window shares the same values.
    ''' </summary>
    Public Shared FormPaperSize As String
    Public Shared FormOrientation As String
    Public Shared FormLinesPerPage As String
    Public Shared FormDefaultFont As String
    Public Shared FormFontSize As String
    Private TeamGross As Long
    Private TeamPenalty As Long
    Private TeamNet As Long
    Private teamTags As String
    Private RawTagsDirList() As String
    Private RawTagsDirList2() As String
    Private OnePunchLine As String
    Private EditedLines As String
    Private LocalScore As Integer
    Private ComboEditCount As Integer
    Private EditedLineCount As Integer
    Private KillDTPicker As Boolean
    Private StartingForm As Boolean
    Private ThisReferenceTime As Date
    Private LineTime As Date
    Private TagFileID() As String
    Private LinePunchID As String
    Private InsertedLine As String
    Private LinesEdited As Boolean
    Private DeleteNetworkEdit As Boolean
    Private StartNextCourse As Long
    Private EndThisCourse As Long
    Private StartThisCourse As Long
    Private InsertTagSeconds As Long
    Private ShortFile As String
    ''' <summary>
    ''' Ratios and sizes as Double. A multiplication by an unset ratio yields 0, so a size computed
    ''' from it collapses to zero until the ratio is assigned.
    ''' </summary>
    Private MyRatio As Double
    Private ExpandedRatio As Double
    Private ExpandedRatio2 As Double
    Private TitleHeight As Double
    Private ExtraHeight As Double
    Private ExtraWidth As Double
    Private FirstWidth As Double
    Private FirstHeight As Double
    Private Magnification As Double
    ''' <summary>
    ''' System.Windows.Point is a structure. It holds (0,0) by default instead of Nothing, and
    ''' assigning it to another variable copies both coordinates.
    ''' </summary>
    Private DatePoint As Windows.Point
    Private DateWidth As Double
    Private DateHeight As Double
    ''' <summary>
    ''' Public but not Shared, so other code reaches it only through a particular ReadTags instance,
    ''' unlike the Public Shared fields.
    ''' </summary>
    Public DateShown As Boolean
    Private FormJustLoaded As Boolean
    ''' <summary>
    ''' Text field whose all-capital name does not make it a constant. It is an ordinary variable
    ''' and is Nothing until assigned.
    ''' </summary>
    Private RESCORETAGS As String
    Private ScoredFileDate() As String
    Private PrintCourseTitle As String
    Private StartTimeOfDirname As String
    Private TagSectorLineCount As Integer
    ''' <summary>
    ''' Shared Booleans, False at program start. Because they are shared, a value set from one
    ''' window stays in effect for every later window.
    ''' </summary>
    Public Shared ShowPrintSpeed As Boolean
    Public Shared ThreadWarningKilled As Boolean
End Class
