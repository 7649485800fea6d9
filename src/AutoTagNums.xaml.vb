' A WPF window that gives each team from the loaded names data one or more tag rows in the shared
' TAGGFILE array. On load it checks each team's categories and course against lists read from
' Categories.txt and TagReader_Options.txt, and colours four status labels by the result. Clicking
' a red or yellow label opens a list panel where wrong or default values are chosen. Command1
' counts names per team, works out how many tags per team the file can give, and sorts the
' parallel team arrays (NEWNUMS, NEWNAMES, NEWCATS and the rest) by a rank derived from the team
' number. It then checks existing allocations and writes rows through MatchTeams and
' AllocateRemainingTeams, or numbers rows in order when no names data is loaded. Most helpers pass
' values through module-wide globals such as CURRENT_LINE, BYTE0, BYTE1 and TABPOS, so each must
' be set right before the call that reads it.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.IO
Imports System.Media

''' <summary>
''' Interaction logic for AutoTagNums.xaml
''' </summary>
Public Class AutoTagNums
    ''' <summary>
    ''' Holds "ONE", "TWO" or "THREE", taken from the saved settings file; each option's mouse-down
    ''' handler compares against it to decide whether Keep Existing Teams stays enabled.
    ''' </summary>
    Dim AutoTagOptionsOriginal As String
    ''' <summary>
    ''' Receives MsgBox results, which the code compares with 2 (Cancel), 6 (Yes) and 7 (No).
    ''' </summary>
    Dim Reply As Integer
    Dim KeyCode As Integer
    ''' <summary>
    ''' Button and Shift are only passed through to the mouse and key handler signatures, none of
    ''' which read them.
    ''' </summary>
    Dim Button As Integer = 0
    Dim Shift As Integer = 0
    ''' <summary>
    ''' Pointer position relative to the window, stored by each label and option mouse handler
    ''' before it forwards the call.
    ''' </summary>
    Dim X As Double
    Dim Y As Double

    ''' <summary>
    ''' TaggData is 1-based and entry K pairs with TAGGFILE(K + 3); an entry set to "" marks that
    ''' tag row as taken. CourseList and CatsList keep an empty element 0, and their valid names
    ''' start at index 1.
    ''' </summary>
    Dim TaggData(), PermTagList(), CourseList(), CatsList() As String
    ''' <summary>
    ''' One of "cats", "courses", "OneCat" or "OneCourse". It tells Command3_Click and ReplaceText
    ''' whether the list panel is fixing mismatches or choosing a default.
    ''' </summary>
    Dim CallingSource As String
    Dim FileSource As String
    ''' <summary>
    ''' The sort permutation: localIStack(p) is the original NEWNUMS index of the team that ends up
    ''' at sorted position p. Index 0 is not used.
    ''' </summary>
    Dim localIStack() As Integer
    Dim LengthOfStrip As Integer

    ''' <summary>
    ''' Teams are counted by how many names NamesCount finds in their names field; TotalPeople is
    ''' the sum of those name counts.
    ''' </summary>
    Dim TotalPeople, TeamsWith1, TeamsWith2, TeamsWith3, TeamsWith4 As Integer
    ''' <summary>
    ''' MaxPerTeam is the highest tag count that every team with at least that many names can get.
    ''' SpareTagCount is the number of tags left over after that level, which MatchTeams spends one
    ''' at a time.
    ''' </summary>
    Dim TeamsWith5, TeamsOver5, TotalTeams, MaxPerTeam, SpareTagCount As Integer
    ''' <summary>
    ''' The most extra tags, beyond the desired count, that a team may take from the spares. 0 turns
    ''' spare handing-out off.
    ''' </summary>
    Dim ExtraMax As Integer

    ''' <summary>
    ''' True once every NEWNUMS entry has been cleared, meaning every team has received its rows.
    ''' </summary>
    Dim MatchFound As Boolean

    ''' <summary>
    ''' Set when a default is picked in OneCat or OneCourse mode. They fill blank categories and
    ''' courses in AllocateRemainingTeams and in the sequential numbering of Command1_Click.
    ''' </summary>
    Dim DefaultCourse As String
    Dim DefaultCat As String
    Dim NewTagLine(), TempDump() As String

    ''' <summary>
    ''' A comma-terminated queue of wrong words still to correct, for example "Vets,Junr,".
    ''' FindNextCrookCat and FindNextCrookCourse take words from its front.
    ''' </summary>
    Dim Label6List As String
    ''' <summary>
    ''' Label colours act as state: green means OK, yellow means no data or a default is needed, and
    ''' red means a mismatch. The label mouse-down handlers choose their action by comparing against
    ''' these brushes.
    ''' </summary>
    Dim RedBrush As Brush
    Dim GreenBrush As Brush
    Dim YellowBrush As Brush
    Dim FullGreenBrush As Brush

    ''' <summary>
    ''' MyRatio is the client-area height divided by the width, captured once on load. TitleHeight
    ''' is a fixed 32 allowance for the title bar.
    ''' </summary>
    Dim MyRatio, TitleHeight As Double
    ''' <summary>
    ''' Stays False until the end of Form_Load, so sizing done during load is not forced to the
    ''' ratio.
    ''' </summary>
    Dim FormJustLoaded As Boolean

    ''' <summary>
    ''' Keeps the aspect ratio after load by deriving height from width. For example, with MyRatio
    ''' 0.6 and width 800, height becomes 0.6 × 800 + 32 = 512.
    ''' </summary>
    Private Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            Me.Height = MyRatio * Me.Width + TitleHeight
        End If
    End Sub

    Private Sub Form_Load() Handles Me.Loaded
        ' The window first grows by Q = 2, then the ratio is taken from the grown height. With
        ' height 402 and width 600, MyRatio = (402 − 32) / 600 ≈ 0.617.
        TitleHeight = 32
        Dim Q As Double = 2
        Me.Height = Me.Height + Q
        MyRatio = (Me.Height - TitleHeight) / Me.Width
        MAINMESSAGE = "AutoTagNums"
        ' With ERRORTRAP set, failing steps are skipped. Err.Number is checked at the end and any
        ' error is logged once through ADDtoLOG.
        If ERRORTRAP Then On Error Resume Next
        Label3.ToolTip = "If yellow or red, click for Category choices or corrections."
        Label4.ToolTip = "If yellow or red, click for Course choices or corrections."
        ' Each colour is built in the shared MYBRUSH and then kept in its own field. Later
        ' comparisons use these field objects or their ToString colour text.
        MYBRUSH = New SolidColorBrush(Colors.Red)
        RedBrush = MYBRUSH
        MYBRUSH = New SolidColorBrush(Colors.Yellow)
        YellowBrush = MYBRUSH
        ' GreenBrush is a custom shade (0,192,0), while FullGreenBrush is the stock Green. Their
        ' colour strings differ, so ToString comparisons can tell the two apart.
        MYBRUSH = New SolidColorBrush(Color.FromRgb(0, 192, 0))
        GreenBrush = MYBRUSH
        MYBRUSH = New SolidColorBrush(Colors.Green)
        FullGreenBrush = MYBRUSH
        ' Slot 0 receives the first team's line in Command1_Click.
        ReDim NewTagLine(0)

        ' In permanent-numbering mode all status labels and Keep Existing are hidden and Option3
        ' is disabled. Load stops here, so lists are not loaded and nothing is validated; Command1
        ' then only numbers rows.
        If TEAM_TAG_NUMBERS.MakingPermanent Then
            Label1.Visibility = Visibility.Hidden
            Label2.Visibility = Visibility.Hidden
            Label3.Visibility = Visibility.Hidden
            Label4.Visibility = Visibility.Hidden
            Check1.Visibility = Visibility.Hidden
            Option3.IsEnabled = False
            Exit Sub
        End If

        ' With no names data, Frame2 shows the team-count textbox. Keep Existing is cleared and
        ' Option3 disabled, since there are no names to count, and Label1 turns yellow.
        If TEAM_TAG_NUMBERS.DataLoaded = False Then
            Frame2.Visibility = Visibility.Visible
            If Check1.IsEnabled Then Check1.IsChecked = False
            Option3.IsEnabled = False
            Label1.Background = YellowBrush
        Else
            ' Each label turns green on its own, only when its column is known. The label text set
            ' here also serves as the flag the validation blocks below test.
            If TEAM_TAG_NUMBERS.NumberColumn <> 0 Then
                Label1.Background = GreenBrush
                Label1.Content = " Team Numbers OK."
            End If
            If TEAM_TAG_NUMBERS.NameColumn <> 0 And TEAM_TAG_NUMBERS.NamesIncluded Then
                Label2.Background = GreenBrush
                Label2.Content = " Names OK."
            End If
            If TEAM_TAG_NUMBERS.CatColumn <> "" Then
                Label3.Background = GreenBrush
                Label3.Content = " Categories OK."
                Label3.ToolTip = "Hold mouse down here to see source of Team Categories."
            End If
            If TEAM_TAG_NUMBERS.CourseColumn <> "" Then
                Label4.Background = GreenBrush
                Label4.Content = " Chosen Courses OK."
                Label4.ToolTip = "Hold mouse down here to see source of Team Courses."
            End If
        End If


        ' Both lists must be filled before the validation loops below compare against them.
        LoadCourseList()
        LoadCatsList()
        SUBMESSAGE = " UBound(NEWNUMS). "

        Dim CatsOK, CourseOK, CatOK, CourseFound As Boolean
        Dim Cat As String

        ' A team's category field may hold several comma-separated categories. StripFirstNumber
        ' puts them into BYTE0 one at a time, and the loop ends when BYTE0 comes back empty. A
        ' word matches exactly, or after UnSpaced is applied to both sides, in which case the list
        ' spelling replaces it. For example, two matching words A and B rebuild as "A,B," and then
        ' "A,B".
        If Label3.Content.ToString = " Categories OK." Then
            CatsOK = True
            For I = 1 To UBound(NEWNUMS)
                CURRENT_LINE = NEWCATS(I)
                Cat = ""
                CatOK = True

                Do
                    StripFirstNumber()
                    If BYTE0 = "" Then Exit Do
                    CatOK = False
                    For J = 1 To UBound(CatsList)
                        If BYTE0 = CatsList(J) Then
                            CatOK = True
                            Exit For
                        Else
                            If UnSpaced(BYTE0) = UnSpaced(CatsList(J)) Then
                                BYTE0 = CatsList(J)
                                CatOK = True
                                Exit For
                            End If
                        End If
                    Next
                    Cat = Cat & BYTE0 & ","
                    ' One unmatched word in any team turns the whole label red; an empty field
                    ' leaves CatOK True, so it never counts as a mismatch.
                    If CatOK = False Then CatsOK = False
                Loop
                ' Removes the trailing comma left by the join.
                If Len(Cat) > 0 Then Cat = Strings.Left(Cat, Len(Cat) - 1)
                NEWCATS(I) = Cat
                If CatOK = False Then CatsOK = False
            Next

            If CatsOK = False Then
                Label3.Background = RedBrush
                Label3.Content = " Category Mismatch."
                Label3.ToolTip = "If yellow or red, click for Category choices or corrections."
            End If
        End If

        ' Each team has a single course, tried in turn for an exact match, an equal HourEquiv
        ' value, then an equal UnSpaced form. On a match the list spelling is written back, so
        ' later exact comparisons succeed.
        If Label4.Content.ToString = " Chosen Courses OK." Then
            CourseFound = True

            For I = 1 To UBound(NEWNUMS)
                CURRENT_LINE = NEWCOURSES(I)
                Cat = ""
                CourseOK = False

                For J = 1 To UBound(CourseList)
                    If CURRENT_LINE = CourseList(J) Then
                        CourseOK = True
                        Exit For
                    Else
                        If HourEquiv(CURRENT_LINE) = HourEquiv(CourseList(J)) Then
                            CURRENT_LINE = CourseList(J)
                            CourseOK = True
                            Exit For
                        Else
                            If UnSpaced(CURRENT_LINE) = UnSpaced(CourseList(J)) Then
                                CURRENT_LINE = CourseList(J)
                                CourseOK = True
                                Exit For
                            End If
                        End If
                    End If
                Next
                NEWCOURSES(I) = CURRENT_LINE
                If CourseOK = False Then CourseFound = False
            Next

            ' If any team's course matched nothing, the label turns red and clicking it starts
            ' correction.
            If CourseFound = False Then
                Label4.Background = RedBrush
                Label4.Content = " Course Mismatch."
                Label4.ToolTip = "If yellow or red, click for Course choices or corrections."
            End If
        End If

        ' Defaults are cleared before LoadAutoSettings restores the saved checkbox and option from
        ' disk.
        DefaultCourse = ""
        DefaultCat = ""
        LoadAutoSettings()

        ' Marks the parent as having used this window; Command2_Click resets it when the user
        ' cancels.
        TEAM_TAG_NUMBERS.AutoTagsUsed = True

        If Frame2.Visibility = Visibility.Visible Then Text1.Focus()

        WINDOWMESSAGE = "AutoTagNums. "
        FormJustLoaded = True
        ' Scaling runs after FormJustLoaded is set, so the SizeChanged handler fixes the height to
        ' match the scaled width.
        Me.Width = Me.Width * SCREENMAG
        SUBMESSAGE = "AutoTagNums.Form_Load"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Close_Form() Handles Me.Closed
        CloseForm()
    End Sub

    Public Sub CloseForm()
    End Sub

    Private Sub AutoTagNums_Activated() Handles Me.Activated
        Form_Activate()
    End Sub

    ''' <summary>
    ''' MESSAGEACTIVE is raised before each message box; when the window is reactivated afterwards
    ''' the flag is cleared and focus comes back here.
    ''' </summary>
    Private Sub Form_Activate()
        If MESSAGEACTIVE Then
            MESSAGEACTIVE = False
            Me.Focus()
        End If
    End Sub

    Public Sub Command1_ClickHandler() Handles Command1.Click
        Command1_Click()
    End Sub

    ''' <summary>
    ''' Main action. It counts names per team and works out tag capacity, sorts the team arrays,
    ''' checks existing allocations against the chosen option, rebuilds TaggData and NewTagLine, and
    ''' then writes TAGGFILE rows. The order matters: NewTagLine and TaggData must be built from the
    ''' sorted arrays before MatchTeams reads them.
    ''' </summary>
    Public Sub Command1_Click()
        If ERRORTRAP Then On Error Resume Next
        Dim TEMPNEWNUMS() As String, TEMPNEWNUMS2 As String
        Dim Retry As String
        Dim Position, Msg As Integer
        Dim NumberStill, CommaPosition As Long
        Dim OptionA As Boolean = False
        Dim PermRank() As Long

        ' Permanent mode gathers the first field of each tag row from index 4 that begins with a
        ' space, then AllocatePermanent numbers them and the parent shows the result.
        If TEAM_TAG_NUMBERS.MakingPermanent Then
            SUBMESSAGE = " MakingPermanent. "
            ReDim NEWNUMS(0) : ReDim TaggData(0)
            TABPOS = 1
            If UBound(TAGGFILE) > 4 Then
                For I = 4 To UBound(TAGGFILE)
                    CURRENT_LINE = TAGGFILE(I)
                    ' Rows that do not begin with a space are skipped. TABPOS = 1 stays set across
                    ' the loop, and the value TABCOUNT leaves in BYTE0 is the one kept.
                    If Strings.Left(CURRENT_LINE, 1) <> " " Then GoTo ElseIf001
                    TABCOUNT()
                    ReDim Preserve TaggData(UBound(TaggData) + 1)
                    TaggData(UBound(TaggData)) = BYTE0
ElseIf001:
                Next
            End If
            AllocatePermanent()
            TEAM_TAG_NUMBERS.ShowTagFile()
            Me.Close()
            Exit Sub
        End If

        ' The counters are fields that persist between clicks, so they must start again from zero.
        TeamsWith1 = 0 : TeamsWith2 = 0 : TeamsWith3 = 0 : TeamsWith4 = 0
        TeamsWith5 = 0 : TeamsOver5 = 0 : TotalPeople = 0 : TotalTeams = 0

        Retry = "YES"
        ' NamesCount reads CURRENT_LINE and sets DESIREDTAGSPERTEAM to its number of names. Teams
        ' with an empty names field are not counted at all.
        For I = 1 To UBound(NEWNAMES)
            CURRENT_LINE = NEWNAMES(I)
            If CURRENT_LINE = "" Then GoTo EndLoop
            NamesCount()
            TotalPeople = TotalPeople + DESIREDTAGSPERTEAM

            Select Case DESIREDTAGSPERTEAM
                Case 1 : TeamsWith1 = TeamsWith1 + 1
                Case 2 : TeamsWith2 = TeamsWith2 + 1
                Case 3 : TeamsWith3 = TeamsWith3 + 1
                Case 4 : TeamsWith4 = TeamsWith4 + 1
                Case 5 : TeamsWith5 = TeamsWith5 + 1
                Case Else : TeamsOver5 = TeamsOver5 + 1
            End Select
EndLoop:
        Next

        TotalTeams = TeamsWith1 + TeamsWith2 + TeamsWith3 + TeamsWith4 + TeamsWith5 + TeamsOver5
        NumberStill = TotalTeams
        Dim Tester As String
        Dim SpareTagCount2 As Integer

        ' Tag rows run from index 4 to UBound − 1, so UBound(TAGGFILE) − 4 is the tag count. With
        ' fewer tags than teams the capacity cascade is skipped and SpareTagCount2 is set to 0.
        If TotalTeams > UBound(TAGGFILE) - 4 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("Stuffed eh? More teams than tags.")
            SpareTagCount2 = 0
            Retry = "NO"
            GoTo EndTest
        End If

        ' Capacity cascade. Each level needs one more tag for every team with at least that many
        ' names. Example: 20 tags; 3 one-name, 4 two-name and 3 three-name teams, so TotalTeams =
        ' 10. SpareTagCount2 = 20 − 10 − 3 = 7. Level 2 needs 4 + 3 = 7, so MaxPerTeam = 2, spares
        ' drop to 0 and NumberStill = 10 − 3 − 4 = 3. Level 3 needs 3 and stops there.
        MaxPerTeam = 1
        SpareTagCount2 = UBound(TAGGFILE) - 4 - TotalTeams - TeamsWith1

        SpareTagCount = UBound(TAGGFILE) - 4 - TotalTeams
        ' NumberStill counts teams still below their name count; each level removes the teams it
        ' has fully served.
        NumberStill = NumberStill - TeamsWith1
        If SpareTagCount2 >= TeamsWith2 + TeamsWith3 + TeamsWith4 +
            TeamsWith5 + TeamsOver5 Then
            MaxPerTeam = 2
            SpareTagCount2 = SpareTagCount2 - (TeamsWith2 + TeamsWith3 +
                TeamsWith4 + TeamsWith5 + TeamsOver5)
            NumberStill = NumberStill - TeamsWith2

            If SpareTagCount2 >= TeamsWith3 + TeamsWith4 + TeamsWith5 + TeamsOver5 Then
                MaxPerTeam = 3
                SpareTagCount2 = SpareTagCount2 - (TeamsWith3 + TeamsWith4 +
                    TeamsWith5 + TeamsOver5)
                NumberStill = NumberStill - TeamsWith3

                If SpareTagCount2 >= TeamsWith4 + TeamsWith5 + TeamsOver5 Then
                    MaxPerTeam = 4
                    SpareTagCount2 = SpareTagCount2 - (TeamsWith4 + TeamsWith5 + TeamsOver5)
                    NumberStill = NumberStill - TeamsWith4

                    If SpareTagCount2 >= TeamsWith5 + TeamsOver5 Then
                        MaxPerTeam = 5
                        SpareTagCount2 = SpareTagCount2 - (TeamsWith5 + TeamsOver5)
                        NumberStill = NumberStill - (TeamsWith5 + TeamsOver5)
                    End If
                End If
            End If
        End If
EndTest:
        ' The default warning text. For example, 12 teams with UBound 14 gives 12 − 14 + 4 = 2
        ' tags short. It is shown only when Retry becomes "NO" below.
        Tester = "You are " & TotalTeams - UBound(TAGGFILE) + 4 & " Tags short to have one Tag per team." & vbNewLine
        SpareTagCount = SpareTagCount2
        ExtraMax = 0
        If NumberStill > 0 And SpareTagCount > 0 Then

            ' CInt rounds halves to even. For example, 5 spares over 2 teams gives 2.5, which
            ' rounds to 2, so ExtraMax = 3.
            ExtraMax = 1 + CInt(SpareTagCount / NumberStill)
        End If
        ' Two tags per team needs the cascade to reach level 2. The shortfall is the number of
        ' multi-name teams minus the spares left at level 1.
        If Option2.IsChecked = True And MaxPerTeam < 2 Then
            Retry = "NO"
            Tester = "You are " & TeamsWith2 + TeamsWith3 + TeamsWith4 + TeamsWith5 +
                TeamsOver5 - SpareTagCount2 & " Tags short to have two tags per team." & vbNewLine
        End If

        ' One tag per person needs the full cascade to level 5; the shortfall is TotalPeople minus
        ' the tag count.
        If Option3.IsChecked = True And MaxPerTeam < 5 Then
            Retry = "NO"
            Tester = "You are " & TotalPeople - (UBound(TAGGFILE) - 4) &
                " Tags short to have one Tag per person." & vbNewLine
        End If

        If Check1.IsChecked <> True Then
            Tester = Tester & "The largest teams may be limited to " & MaxPerTeam & " Tags."
        Else
            Tester = Tester & "The largest new teams will be limited to " & MaxPerTeam & " Tags."
        End If

        ' The spare question is asked only after a shortage warning. No (7) sets ExtraMax to 0,
        ' and the matching routines then hand out no extra tags.
        If Retry = "NO" Then
            MESSAGEACTIVE = True
            Reply = MsgBox(Tester, MsgBoxStyle.Information, "NOT ENOUGH TAGS")
            If ExtraMax > 0 And SpareTagCount > 0 Then
                MESSAGEACTIVE = True
                Reply = MsgBox("There are " & SpareTagCount &
                    " Tags spare." & vbNewLine &
                    "Click YES to distribute these among the larger teams if possible, or NO to keep them as spares.",
                    MsgBoxStyle.YesNo, "SPARE TAG USE.")
                If Reply = 7 Then ExtraMax = 0
            End If
        End If


        ' Without Keep Existing, the parent's Command4_Click runs with KillQuestion raised only
        ' for that call and lowered straight after.
        If Check1.IsChecked <> True Then
            TEAM_TAG_NUMBERS.KillQuestion = True
            TEAM_TAG_NUMBERS.Command4_Click()
            TEAM_TAG_NUMBERS.KillQuestion = False
        End If

        ReDim PermTagList(0)
        ReDim localIStack(0)
        ReDim PermRank(0)
        ' TEMPNEWNUMS is scratch space reused to reorder each parallel array. TAGGLABELS gets one
        ' cleared entry per TAGGFILE line.
        ReDim TEMPNEWNUMS(UBound(NEWNUMS))
        ReDim TAGGLABELS(UBound(TAGGFILE))

        For I = 1 To UBound(TAGGFILE)
            TAGGLABELS(I) = ""
        Next
        ' PermRank(0) = 0 is a sentinel below every real rank, so position 0 is never chosen and
        ' sorted teams start at 1.
        PermRank(0) = 0
        ' With no teams the sort is skipped; localIStack stays at size 0, so every reorder loop
        ' below does nothing.
        If UBound(NEWNUMS) < 1 Then GoTo NewNumsDone

        SUBMESSAGE = " sorting NewNums. "
        ' Insertion sort keyed on TEAMRANK. The first slot holding a larger rank is chosen, so
        ' equal ranks keep their input order. The value at that slot is saved in NumberStill and
        ' CommaPosition, which serve here only as temporaries. It is overwritten, everything from
        ' the end is shifted up one, and the saved value is put back one slot higher. Example:
        ' [0,10,30,40] inserting 20 becomes [0,10,20,20,40] and then [0,10,20,30,40].
        For I = 1 To UBound(NEWNUMS)
            BYTE0 = NEWNUMS(I)
            ' TeamRankNumber reads the team number from BYTE0, consumes it, and leaves the result
            ' in TEAMRANK.
            TeamRankNumber()
            Position = UBound(PermRank) + 1
            For J = 0 To UBound(PermRank)
                If TEAMRANK < PermRank(J) Then
                    Position = J : NumberStill = PermRank(J) : CommaPosition = localIStack(J) : Exit For
                End If
            Next

            ReDim Preserve PermRank(UBound(PermRank) + 1)
            ReDim Preserve localIStack(UBound(localIStack) + 1)
            PermRank(Position) = TEAMRANK
            localIStack(Position) = I

            If Position < UBound(PermRank) Then
                For K = UBound(PermRank) To Position + 1 Step -1
                    PermRank(K) = PermRank(K - 1)
                    localIStack(K) = localIStack(K - 1)
                Next
                PermRank(Position + 1) = NumberStill
                localIStack(Position + 1) = CommaPosition
            End If
        Next
NewNumsDone:
        SUBMESSAGE = " sorting NEWNUMS(I). "
        ' The same permutation is applied to every parallel array, so a team's number, names,
        ' categories, course, team and caps fields stay on the same index.
        For I = 1 To UBound(localIStack)
            TEMPNEWNUMS(I) = NEWNUMS(localIStack(I))
        Next

        For I = 1 To UBound(localIStack)
            NEWNUMS(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting NEWNAMES(I). "
        ' Names, comma-names and categories also pass through NamesLineTrim, which strips a
        ' leading quote and trailing quotes or tabs.
        For I = 1 To UBound(localIStack)
            CURRENT_LINE = NEWNAMES(localIStack(I))
            NamesLineTrim()
            TEMPNEWNUMS(I) = CURRENT_LINE
        Next

        For I = 1 To UBound(localIStack)
            NEWNAMES(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting COMMANAMES(I). "
        For I = 1 To UBound(localIStack)
            CURRENT_LINE = COMMANAMES(localIStack(I))
            NamesLineTrim()
            TEMPNEWNUMS(I) = CURRENT_LINE
        Next

        For I = 1 To UBound(localIStack)
            COMMANAMES(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting NEWCATS(I). "
        For I = 1 To UBound(localIStack)
            CURRENT_LINE = NEWCATS(localIStack(I))
            NamesLineTrim()
            TEMPNEWNUMS(I) = CURRENT_LINE
        Next

        For I = 1 To UBound(localIStack)
            NEWCATS(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting NEWCOURSES(I). "
        For I = 1 To UBound(localIStack)
            TEMPNEWNUMS(I) = NEWCOURSES(localIStack(I))
        Next

        For I = 1 To UBound(localIStack)
            NEWCOURSES(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting NEWTEAMS(I). "
        For I = 1 To UBound(localIStack)
            TEMPNEWNUMS(I) = NEWTEAMS(localIStack(I))
        Next

        For I = 1 To UBound(localIStack)
            NEWTEAMS(I) = TEMPNEWNUMS(I)
        Next

        SUBMESSAGE = " sorting NEWCAPS(I). "
        For I = 1 To UBound(localIStack)
            TEMPNEWNUMS(I) = NEWCAPS(localIStack(I))
        Next

        For I = 1 To UBound(localIStack)
            NEWCAPS(I) = TEMPNEWNUMS(I)
        Next


        ' Reads each tag row's team number and counts teams by run length. A run is a block of
        ' consecutive rows whose extracted number (BYTE2) is the same, so rows of one team must be
        ' adjacent. Comparator starts as "Null", so the first row always opens a run. OptionC
        ' counts rows in the current run.
        SUBMESSAGE = " TAGGFILE discrepancies. "
        Dim Comparator As String = "Null"
        Dim Same, OnlyOne, Discrepancies As Integer
        Dim MatchingOne As Integer
        Dim MatchingTwo As Integer
        Dim MatchingMore As Integer
        Dim Heldover As Integer
        Dim MatchingA As Integer
        Dim MatchingB As Integer
        Dim JackedA, JackedB As Integer

        OnlyOne = 0
        Same = 0
        Discrepancies = 0
        MatchingOne = 0
        MatchingTwo = 0
        MatchingMore = 0
        JackedA = 0 : JackedB = 0

        Dim OptionC As Integer = 0

        If UBound(TAGGFILE) > 4 Then
            TABPOS = 1
            For I = 4 To UBound(TAGGFILE)
                CURRENT_LINE = TAGGFILE(I)
                TABCOUNT()
                TABCOUNT()
                BYTE3 = BYTE1
                ' The A or B suffix is checked on the raw field before ExtractNumber removes it.
                If Right(BYTE1, 1) = "A" Then JackedA = JackedA + 1
                If Right(BYTE1, 1) = "B" Then JackedB = JackedB + 1
                BYTE2 = ExtractNumber(BYTE1)
                GetTabDelimitedText()
                ' A run's second row moves the team from MatchingOne to MatchingTwo, and its third
                ' row moves it on to MatchingMore. Example: numbers 5, 5, 7 end with one one-tag
                ' team and one two-tag team.
                If BYTE2 = Comparator And BYTE2 <> "" Then
                    OptionC += 1
                    If OptionC = 2 Then
                        MatchingOne -= 1
                        MatchingTwo += 1
                        If Right(BYTE3, 1) = "A" Then MatchingA += 1

                        If BYTE0 <> "" Then
                            Same += 1
                        Else
                            Heldover += 1
                        End If
                    Else
                        If OptionC = 3 Then
                            MatchingTwo -= 1
                            MatchingMore += 1
                        End If

                        If BYTE0 <> "" Then
                            OnlyOne += 1
                        Else
                            Heldover += 1
                        End If
                    End If
                Else
                    Comparator = BYTE2

                    If BYTE2 <> "" Then
                        OptionC = 1
                        MatchingOne += 1

                        If BYTE0 <> "" Then
                            Discrepancies += 1
                        Else
                            Heldover += 1
                        End If

                    Else
                        MatchingB += 1
                    End If
                End If
            Next

        End If
        SUBMESSAGE = " ANALYSIS. "

        ' With Keep Existing checked, the existing runs decide which option can be kept. Mixed run
        ' sizes need one tag per person, only single tags need Option1, and only pairs need
        ' Option2. Msg records which option to force; 4 means nothing exists to keep, and it is
        ' set whatever option is checked.
        Dim Sure As String = ""
        OptionA = False
        Msg = 0
        If Check1.IsChecked Then
            If MatchingMore > 0 Or (MatchingOne > 0 And MatchingTwo > 0) Then
                If Option3.IsChecked <> True Then
                    Sure = "There are " & MatchingOne & " Teams with only one Tag," & vbNewLine &
                    "and " & MatchingTwo & " teams with two Tags," & vbNewLine &
                    "and " & MatchingMore & " teams with more than two Tags." & vbNewLine &
                    "You can only Keep Existing Teams by choosing one Tag per Person." & vbNewLine &
                    "Click OK to continue with One Tag per person."
                    Msg = 3
                End If
            Else
                If MatchingOne > 0 Then
                    If Option1.IsChecked <> True Then
                        Sure = "There are " & MatchingOne & " Teams with only one Tag," & vbNewLine &
                    "and no teams with more than one Tag." & vbNewLine &
                    "You can only Keep Existing Teams by choosing one Tag per Team." & vbNewLine &
                    "Click OK to continue with One Tag per Team."
                        Msg = 1
                    End If
                Else
                    If MatchingTwo > 0 Then
                        If Option2.IsChecked <> True Then
                            Sure = "There are " & MatchingTwo & " Teams with two Tags each," & vbNewLine &
                    "and no other teams with Tags." & vbNewLine &
                    "You can only Keep Existing Teams by choosing Two Tags per Team." & vbNewLine &
                    "Click OK to continue with Two Tags per Team."
                            Msg = 2
                        End If
                    Else
                        Sure = "There are no teams with Tags assigned." & vbNewLine &
                    "You cannot Keep Existing Teams because there are none to keep." & vbNewLine &
                    "Click OK to continue without keeping Team Numbers."
                        Msg = 4
                    End If
                End If
            End If
        End If

        ' Cancel (2) closes the window with nothing written. OK forces the matching option; for 4
        ' it clears Keep Existing and runs the same parent reset as above. DoEvents lets the
        ' changed controls repaint before the long work.
        If Msg <> 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox(Sure, MsgBoxStyle.OkCancel, "DISCREPANCIES BETWEEN EXISTING TAG FILE AND OPTIONS")

            If Reply = 2 Then
                Me.Close()
                Exit Sub
            End If

            If Msg = 1 Then Option1.IsChecked = True
            If Msg = 2 Then Option2.IsChecked = True
            If Msg = 3 Then Option3.IsChecked = True

            If Msg = 4 Then
                Check1.IsChecked = False
                TEAM_TAG_NUMBERS.KillQuestion = True
                TEAM_TAG_NUMBERS.Command4_Click()
                TEAM_TAG_NUMBERS.KillQuestion = False
            End If
            RogaineID.DoEvents()
        End If

        ' Rebuilds TaggData from the tag rows. Each entry is the tag id field plus, when keeping
        ' teams, the rest read by the second TABCOUNT; otherwise the rest becomes a single tab.
        ' TaggData(K) lines up with TAGGFILE(K + 3) only while every tag row starts with a space,
        ' and MatchTeams and AllocateRemainingTeams rely on that pairing.
        SUBMESSAGE = " Stripping TAGGFILE. "
        ReDim TaggData(0)
        TABPOS = 1
        If UBound(TAGGFILE) > 4 Then
            For I = 4 To UBound(TAGGFILE)
                CURRENT_LINE = TAGGFILE(I)
                If Strings.Left(CURRENT_LINE, 1) <> " " Then GoTo ElseIf002
                TABCOUNT()
                TEMPNEWNUMS2 = BYTE0
                Retry = ""

                If UBound(PermTagList) > 0 Then
                    For J = 1 To UBound(PermTagList)
                        If Strings.Left(PermTagList(J), 6) = TEMPNEWNUMS2 Then
                            Retry = PermTagList(J)
                            TAGGLABELS(I) = Right(PermTagList(J), Len(PermTagList(J)) - 6)
                            Exit For
                        End If
                    Next
                End If

                TABCOUNT()
                ' An empty remainder also becomes a tab, so every TaggData entry has a tab after
                ' the id.
                If Check1.IsChecked <> True Then BYTE0 = vbTab
                If BYTE0 = "" Then BYTE0 = vbTab
                If Strings.Left(BYTE0, 1) = vbTab Then
                    If TAGGLABELS(I) <> "" Then
                        If OptionA Then BYTE0 = TAGGLABELS(I) & BYTE0
                    End If
                End If

                TEMPNEWNUMS2 = TEMPNEWNUMS2 & BYTE0

                ReDim Preserve TaggData(UBound(TaggData) + 1)
                TaggData(UBound(TaggData)) = TEMPNEWNUMS2
ElseIf002:
            Next
        End If

        ' Builds one tab-joined line per sorted team: number, categories, course and names. Caps
        ' and team fields are added only when at least one of them has text.
        SUBMESSAGE = " UBound(NEWNUMS). "
        For I = 1 To UBound(NEWNUMS)
            If NEWCAPS(I) <> "" Or NEWTEAMS(I) <> "" Then
                NewTagLine(UBound(NewTagLine)) = NEWNUMS(I) & vbTab & NEWCATS(I) &
                    vbTab & NEWCOURSES(I) & vbTab & COMMANAMES(I) & vbTab & NEWCAPS(I) & vbTab & NEWTEAMS(I)
            Else
                NewTagLine(UBound(NewTagLine)) = NEWNUMS(I) & vbTab & NEWCATS(I) &
                    vbTab & NEWCOURSES(I) & vbTab & COMMANAMES(I)
            End If

            BYTE0 = NewTagLine(UBound(NewTagLine))
            ReDim Preserve NewTagLine(UBound(NewTagLine) + 1)
        Next

        ' Frame2 hidden means names data is loaded: existing teams are matched first, and any
        ' teams left over get free rows. Otherwise the rows are numbered 1 to the count typed in
        ' Text1.
        SUBMESSAGE = " matching team numbers. "
        If Frame2.Visibility = Visibility.Hidden Then
            MatchTeams() ' the main routine
            If MatchFound = False Then
                AllocateRemainingTeams()
            End If
        Else
            ' A count below 1 exits with a prompt; the window stays open and no rows change.
            If Val(Text1.Text) < 1 Then
                SPLASH(1000, "Defsound", "Enter the number of teams you want in the blue textbox.") : Exit Sub
            End If

            I = 1 : Position = 1

            Do
                If I > UBound(TAGGFILE) - 4 Then Exit Do
                If Position > Val(Text1.Text) Then Exit Do
                ' Each row keeps its first 6 characters and gets the team number. Str puts a
                ' leading space before positive numbers, which Right removes: Str(12) = " 12"
                ' becomes "12".
                TAGGFILE(I + 3) = Strings.Left(TAGGFILE(I + 3), 6) & Right(Str(Position), Len(Str(Position)) - 1)
                TAGGFILE(I + 3) = TAGGFILE(I + 3) & vbTab & DefaultCat & vbTab & DefaultCourse

                I = I + 1
                ' With two tags per team the next row gets the same number without the default
                ' category and course. Example: 3 teams and 8 tags give rows numbered 1,1,2,2,3,3
                ' and two id-only rows.
                If Option2.IsChecked = True And I <= UBound(TAGGFILE) - 4 Then
                    TAGGFILE(I + 3) = Strings.Left(TAGGFILE(I + 3), 6) & Right(Str(Position), Len(Str(Position)) - 1)
                    I = I + 1
                End If
                Position = Position + 1
            Loop

            ' Rows after the last numbered team are cut back to the tag id.
            For J = I To UBound(TAGGFILE) - 4
                TAGGFILE(J + 3) = Strings.Left(TAGGFILE(J + 3), 6)
            Next
        End If

        ' Saves the current options, flags names as created, and has the parent redisplay the tag
        ' file before closing.
        TEAM_TAG_NUMBERS.PermFile = False
        SaveAutoSettings()
        TEAM_TAG_NUMBERS.NamesCreated = True
        SUBMESSAGE = "AutoTagNums.Command1_Click"
        If Err.Number <> 0 Then ADDtoLOG()
        TEAM_TAG_NUMBERS.ShowTagFile()
        Me.Close()
    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Command2_Click()
    End Sub

    ''' <summary>
    ''' Cancel: clears the used flag set on load and closes without touching TAGGFILE.
    ''' </summary>
    Private Sub Command2_Click()
        TEAM_TAG_NUMBERS.AutoTagsUsed = False
        Me.Close()
    End Sub

    Private Sub Command3_ClickHandler() Handles Command3.Click
        Command3_Click()
    End Sub

    ''' <summary>
    ''' Applies the word chosen in List1 to every team holding the wrong word shown in Label6, then
    ''' moves on to the next wrong word. Choosing the empty entry skips replacement. If the queue is
    ''' empty it finishes the correction pass; otherwise it shows the next queued word in Label6.
    ''' </summary>
    Private Sub Command3_Click()
        If ERRORTRAP Then On Error Resume Next
        SUBMESSAGE = ""
        If List1.SelectedItem Is Nothing Then Exit Sub
        Dim CrookWord As String = List1.SelectedItem.ToString
        Dim CommaPos As Integer

        If CrookWord = "" Then
            If Label6List = "," Or Label6List = "" Then
                If CallingSource = "courses" Or CallingSource = "OneCourse" Then
                    FindNextCrookCourse()
                ElseIf CallingSource = "cats" Or CallingSource = "OneCat" Then
                    FindNextCrookCat()
                End If
                GoTo SetDefaults
            Else
                CommaPos = InStr(2, Label6List, ",")
                If CommaPos <> 0 Then
                    Label6.Content = Strings.Left(Label6List, CommaPos - 1)
                    Label6List = Right(Label6List, Len(Label6List) - CommaPos)
                End If
            End If
            Exit Sub
        End If


        ' Only courses exactly equal to the wrong word change. ReplaceText then updates the source
        ' rows in FileList1 before the next word is shown.
        If CallingSource = "courses" Or CallingSource = "OneCourse" Then
            For I = 1 To UBound(NEWNUMS)
                If NEWCOURSES(I) = Label6.Content.ToString Then
                    NEWCOURSES(I) = CrookWord
                End If
            Next

            ReplaceText()
            FindNextCrookCourse()
        ElseIf CallingSource = "cats" Or CallingSource = "OneCat" Then
            ' Categories are comma lists, so the first occurrence of the wrong word followed by a
            ' comma is replaced; if there is none, a trailing occurrence is replaced. Example:
            ' "Vet,Open" with Vet replaced by Veteran gives "" & "Veteran" & Right(…, 8 − 1 + 1 −
            ' 3 = 5) = "Veteran,Open".
            For I = 1 To UBound(NEWNUMS)
                CommaPos = InStr(1, NEWCATS(I), Label6.Content.ToString & ",")
                If CommaPos = 0 Then
                    If Right(NEWCATS(I), Len(Label6.Content)) =
                                Label6.Content.ToString Then NEWCATS(I) = Strings.Left(NEWCATS(I), Len(NEWCATS(I)) - Len(Label6.Content.ToString)) & CrookWord
                    GoTo ElseIf005
                End If

                NEWCATS(I) = Strings.Left(NEWCATS(I), CommaPos - 1) & CrookWord &
                    Right(NEWCATS(I), Len(NEWCATS(I)) - CommaPos + 1 - Len(Label6.Content))
ElseIf005:

            Next

            ReplaceText()
            FindNextCrookCat()
        End If

' In default mode the chosen word (even an empty one) becomes the default. The label turns green
' and the parent's explanatory text is set. Frame3 is hidden before ButtonUp, because ButtonUp
' restores the main controls only when Frame3 is hidden.
SetDefaults:
        If CallingSource = "OneCat" Then
            DefaultCat = CrookWord
            Frame3.Visibility = Visibility.Hidden
            Label3.Background = GreenBrush
            Label3.Content = "All teams in same Category."
            TEAM_TAG_NUMBERS.CATStext = "All Teams will be entered in Category " & CrookWord & ". "
            Label5.Text = "All Teams will be entered in Category " & CrookWord & ". "
            Label3.ToolTip = "Hold mouse down here to see source of Team Categories."
            ButtonUp()
        ElseIf CallingSource = "OneCourse" Then
            DefaultCourse = CrookWord
            Frame3.Visibility = Visibility.Hidden
            Label4.Background = GreenBrush
            Label4.Content = "All teams have a Course."
            TEAM_TAG_NUMBERS.COURSEtext = "Teams without a Course assigned will be assigned to Course " & CrookWord & ". "
            Label5.Text = "Teams without a Course assigned will be assigned to Course " & CrookWord & ". "
            Label4.ToolTip = "Hold mouse down here to see source of Team Courses."
            ButtonUp()
        End If

        SUBMESSAGE = "AutoTagNums.Command3_Click"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Command4_ClickHandler() Handles Command4.Click
        Command4_Click()
    End Sub

    ''' <summary>
    ''' Closes the list panel and brings back the main controls.
    ''' </summary>
    Private Sub Command4_Click()
        Frame3.Visibility = Visibility.Hidden
        ButtonUp()
    End Sub

    ''' <summary>
    ''' Reads the two-line file that SaveAutoSettings writes. A first line containing FALSE, in any
    ''' case, clears Keep Existing. The second line picks ONE or THREE, and anything else means TWO.
    ''' The saved texts "ONE optionbutton", "TWO optionbutton" and "THREE optionbutton" never
    ''' contain one another's keyword. A missing file leaves the controls as they are.
    ''' </summary>
    Private Sub LoadAutoSettings()
        If ERRORTRAP Then On Error Resume Next
        Dim FileNumber As Integer
        Dim Cheader As String

        If Not My.Computer.FileSystem.FileExists(PARENTPATH & "\AutoTag_Options.txt") Then Exit Sub
        FileNumber = FreeFile()

        FileOpen(FileNumber, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Input)
        Cheader = ""
        If Not EOF(FileNumber) Then Cheader = LineInput(FileNumber)

        If InStr(1, Cheader, "FALSE", vbTextCompare) <> 0 Then Check1.IsChecked = False

        ' If the file has only one line, Cheader keeps that line, which contains none of the
        ' keywords, so Option2 is chosen.
        If Not EOF(FileNumber) Then Cheader = LineInput(FileNumber)

        If InStr(1, Cheader, "ONE", vbTextCompare) <> 0 Then
            Option1.IsChecked = True : AutoTagOptionsOriginal = "ONE"
        ElseIf InStr(1, Cheader, "THREE", vbTextCompare) <> 0 Then
            Option3.IsChecked = True : AutoTagOptionsOriginal = "THREE"
        Else
            Option2.IsChecked = True : AutoTagOptionsOriginal = "TWO"
        End If

        ShowCheck1()

        FileClose(FileNumber)

        SUBMESSAGE = "AutoTagNums.LoadAutoSettings"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Returns focus to the parent window, then closes the help text window and any open window
    ''' whose Name is WPFConnect.
    ''' </summary>
    Private Sub Form_Closed() Handles Me.Closed
        TEAM_TAG_NUMBERS.Activate()
        Form_Unload()
    End Sub

    Private Sub Form_Unload()
        If TEXTVISIBLE Then TEXT_WINDOW.Close()
        For Each instance As Window In Application.Current.Windows
            If instance.Name = "WPFConnect" Then instance.Close()
        Next
    End Sub

    Private Sub Label1_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label1.MouseDown
        Label1_MouseDown()
    End Sub

    ''' <summary>
    ''' Holding the label down shows its source description in Label5 in place of the main controls;
    ''' releasing it calls ButtonUp.
    ''' </summary>
    Private Sub Label1_MouseDown()
        Label5.Text = TEAM_TAG_NUMBERS.NUMBERtext
        ButtonDown()
    End Sub

    Private Sub Label1_MouseUpHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label1.MouseUp
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label1_MouseUp(Button, Shift, X, Y)
    End Sub

    Private Sub Label1_MouseUp(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        ButtonUp()
    End Sub


    Private Sub Label2_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label2.MouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label2_MouseDown(Button, Shift, X, Y)
    End Sub

    Private Sub Label2_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        Label5.Text = TEAM_TAG_NUMBERS.NAMEStext
        ButtonDown()
    End Sub


    Private Sub Label2_MouseUpHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label2.MouseUp
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label2_MouseUp(Button, Shift, X, Y)
    End Sub

    Private Sub Label2_MouseUp(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        ButtonUp()
    End Sub

    Private Sub Label3_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label3.MouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label3_MouseDown(Button, Shift, X, Y)
    End Sub

    ''' <summary>
    ''' The label's colour picks the action. Red queues the mismatched categories and shows the
    ''' first one. Green shows where the categories came from. Yellow opens the list so a default
    ''' can be chosen. Red and green are compared by colour text, but yellow uses Equals, which for
    ''' a brush is object identity, so that case needs the YellowBrush instance itself.
    ''' </summary>
    Private Sub Label3_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        If ERRORTRAP Then On Error Resume Next
        If Label3.Background.ToString = RedBrush.ToString Then
            CallingSource = "cats"
            Label6List = ""
            FindCrookCats()
            FindNextCrookCat()
        ElseIf Label3.Background.ToString = GreenBrush.ToString Then
            Label5.Text = TEAM_TAG_NUMBERS.CATStext
            ButtonDown()
        ElseIf Label3.Background.Equals(YellowBrush) Then
            Frame1.Visibility = Visibility.Hidden
            Check1.Visibility = Visibility.Hidden
            Command1.Visibility = Visibility.Hidden
            Frame3.Visibility = Visibility.Visible
            List1.Items.Clear()
            ' This list starts at index 0, so the empty entry is offered too; choosing it sets an
            ' empty default.
            For J = 0 To UBound(CatsList)
                List1.Items.Add(CatsList(J))
            Next
            CallingSource = "OneCat"
            Label6.Content = ""
            Label8.Text = "Choose a default Category from the list below."
            Label5.Text = ""
        End If

        SUBMESSAGE = "Label3_MouseDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label3_MouseUpHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label3.MouseUp
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label3_MouseUp(Button, Shift, X, Y)
    End Sub

    Private Sub Label3_MouseUp(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        ButtonUp()
    End Sub


    Private Sub Label4_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label4.MouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label4_MouseDown(Button, Shift, X, Y)
    End Sub

    Private Sub Label4_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        If ERRORTRAP Then On Error Resume Next
        ' Same dispatch as Label3_MouseDown, for courses; this list starts at index 1, so it has
        ' no empty entry.
        If Label4.Background.ToString = RedBrush.ToString Then
            CallingSource = "courses"
            Label6List = ""
            FindCrookCourses()
            FindNextCrookCourse()
        ElseIf Label4.Background.ToString = GreenBrush.ToString Then
            Label5.Text = TEAM_TAG_NUMBERS.COURSEtext
            ButtonDown()
        ElseIf Label4.Background.Equals(YellowBrush) Then
            Frame1.Visibility = Visibility.Hidden
            Check1.Visibility = Visibility.Hidden
            Command1.Visibility = Visibility.Hidden
            Frame3.Visibility = Visibility.Visible
            List1.Items.Clear()
            For J = 1 To UBound(CourseList)
                List1.Items.Add(CourseList(J))
            Next
            CallingSource = "OneCourse"
            Label6.Content = ""
            Label8.Text = "Choose a default Course from the list below."
            Label5.Text = ""
        End If

        SUBMESSAGE = "Label4_MouseDown"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Label4_MouseUpHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Label4.MouseUp
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Label4_MouseUp(Button, Shift, X, Y)
    End Sub

    Private Sub Label4_MouseUp(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        ButtonUp()
    End Sub

    ''' <summary>
    ''' Shows Label5 over the main controls while a label is held down, and closes the list panel
    ''' first if it is open.
    ''' </summary>
    Private Sub ButtonDown()
        If Frame3.Visibility = Visibility.Visible Then Frame3.Visibility = Visibility.Hidden
        Label5.Visibility = Visibility.Visible
        Frame1.Visibility = Visibility.Hidden
        Check1.Visibility = Visibility.Hidden
        Command1.Visibility = Visibility.Hidden
        Command2.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Also fires when Label5 is released. It does nothing while the list panel is visible, so
    ''' correction in progress is not covered up.
    ''' </summary>
    Private Sub ButtonUp() Handles Label5.PreviewMouseUp
        If Frame3.Visibility = Visibility.Hidden Then
            Label5.Visibility = Visibility.Hidden
            Frame1.Visibility = Visibility.Visible
            Check1.Visibility = Visibility.Visible
            Command1.Visibility = Visibility.Visible
            Command2.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Turns the team number in BYTE0 into a sortable TEAMRANK, consuming BYTE0. The leading run of
    ''' characters of one kind (digits or not) is split off. A numeric start gives number × 100 +
    ''' (ASCII of the next character in upper case − 48): "12" → 1200, "12A" → 1217, "12B" → 1218. A
    ''' letter start gives AlphaRank(prefix) × 1000 + Val(rest). An empty value sorts last.
    ''' </summary>
    Private Sub TeamRankNumber()
        If ERRORTRAP Then On Error Resume Next
        Dim StartIsNumber As Boolean
        Dim Letter9 As String
        Dim I As Integer
        Dim Featured As Boolean
        Dim Leading As String = ""
        Dim NumberLeading As String = ""

        FIRSTRANK = Val(BYTE0)
        SECONDRANK = 0
        If BYTE0 = "" Then
            TEAMRANK = 100000000
            Exit Sub
        End If

        StartIsNumber = IsCharNumber(Strings.Left(BYTE0, 1))

        ' The loop bound is fixed from the original length while BYTE0 shrinks by one character
        ' per pass. When the kind changes, Leading keeps the string starting at the differing
        ' character: "12B" leaves "B".
        For I = 1 To Len(BYTE0)
            Letter9 = Strings.Left(BYTE0, 1)
            Leading = BYTE0
            BYTE0 = Right(BYTE0, Len(BYTE0) - 1)
            Featured = IsCharNumber(Letter9)

            If Featured And StartIsNumber Or Not Featured And Not StartIsNumber Then
                NumberLeading = NumberLeading & Letter9
                Leading = BYTE0
            Else
                Exit For
            End If
        Next

        If StartIsNumber = True Then
            FIRSTRANK = CInt(Val(NumberLeading))
            If Len(Leading) > 0 Then
                SECONDRANK = Asc(UCase(Strings.Left(Leading, 1))) - 48
            End If
            TEAMRANK = (FIRSTRANK * 100) + SECONDRANK
        Else
            FIRSTRANK = AlphaRank(NumberLeading)
            SECONDRANK = Val(Leading)
            TEAMRANK = (FIRSTRANK * 1000) + SECONDRANK
        End If

        SUBMESSAGE = "TeamRankNumber"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Matches sorted teams to tag rows. Existing rows whose team number equals a team's number are
    ''' reused first, then free rows fill each remaining team up to its desired count. It needs at
    ''' least 6 TaggData rows. ALLOCATED marks header rows 1–3 as taken and tag rows as "U".
    ''' </summary>
    Private Sub MatchTeams()
        If ERRORTRAP Then On Error Resume Next
        Dim S As Integer
        Dim LineTail As String
        Dim Matched, CompletedMix As Boolean
        If UBound(NEWNUMS) = 0 Then Exit Sub
        MatchFound = False

        If UBound(TaggData) < 6 Then Exit Sub
        ReDim ALLOCATED(UBound(TAGGFILE) - 1)
        For I = 1 To 3
            ALLOCATED(I) = "A"
        Next

        For I = 4 To UBound(ALLOCATED)
            ALLOCATED(I) = "U"
        Next
        If Option1.IsChecked = True Then DESIREDTAGSPERTEAM = 1
        If Option2.IsChecked = True Then DESIREDTAGSPERTEAM = 2
        ' One tag per person uses the capacity level worked out in Command1_Click; the else branch
        ' below recounts names per team.
        If Option3.IsChecked = True Then DESIREDTAGSPERTEAM = MaxPerTeam

        ' Existing-team pass. The second field of each stored row, with any A/B suffix removed, is
        ' compared with the team number. A match rewrites the row with the team's line after the
        ' number, taken from the NewTagLine starting with "number<tab>" in any case. That
        ' NewTagLine entry is then replaced by the BYTE1 Strip3Tabs leaves, so a later row of the
        ' same team gets the shorter text.
        If (Check1.IsChecked = True Or TEAM_TAG_NUMBERS.PermFile = True) Then
            For I = 1 To UBound(NEWNUMS)
                If Len(NEWNUMS(I)) <= 0 Then Continue For
                For J = 4 To UBound(TAGGFILE) - 1
                    CURRENT_LINE = TaggData(J - 3)
                    StripToTab()
                    StripToTab()
                    If Right(BYTE0, 1) = "A" Or Right(BYTE0, 1) = "B" Then BYTE0 = Strings.Left(BYTE0, Len(BYTE0) - 1)
                    If BYTE0 <> NEWNUMS(I) Then Continue For

                    Matched = False
                    For K = 0 To UBound(NewTagLine)
                        CURRENT_LINE = NewTagLine(K)
                        S = InStr(1, CURRENT_LINE, BYTE0 & vbTab, vbTextCompare)
                        If S = 1 Then
                            LineTail = Right(CURRENT_LINE, Len(CURRENT_LINE) - Len(BYTE0))
                            If Strings.Left(LineTail, 1) = "A" Or Strings.Left(LineTail, 1) = "B" Then LineTail = Right(LineTail, Len(LineTail) - 1)
                            Strip3Tabs()
                            NewTagLine(K) = BYTE1

                            CURRENT_LINE = TaggData(J - 3)
                            TABPOS = 2
                            TABCOUNT()

                            ' With several tags per team, the A/B suffix is dropped from the
                            ' rebuilt row start.
                            If DESIREDTAGSPERTEAM > 1 Then
                                If Right(BYTE1, 1) = "A" Or Right(BYTE1, 1) = "B" Then BYTE1 = Strings.Left(BYTE1, Len(BYTE1) - 1)
                            End If

                            TAGGFILE(J) = BYTE1 & LineTail
                            Matched = True
                            Exit For
                        End If
                    Next
                    ' Every row whose number matches is marked taken, whether or not a NewTagLine
                    ' was found for it.
                    TaggData(J - 3) = ""
                    ALLOCATED(J) = "A"
                    NEWNUMSDONE(I) = NEWNUMSDONE(I) + 1

                    ' Once the team has enough rows and this row found no line, it may take one
                    ' spare while spares remain, ExtraMax is on and its count stays within desired
                    ' + ExtraMax. Otherwise it is closed by clearing NEWNUMS(I).
                    If NEWNUMSDONE(I) >= DESIREDTAGSPERTEAM And
                    Matched = False Then

                        If SpareTagCount > 0 And ExtraMax > 0 And NEWNUMSDONE(I) <= ExtraMax + DESIREDTAGSPERTEAM Then
                            SpareTagCount = SpareTagCount - 1
                        Else
                            NEWNUMS(I) = ""
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        ' Fill pass for one or two tags per team within capacity. Teams take free rows in order;
        ' the first gets the full line and later rows get the Strip3Tabs-shortened line. For
        ' example, with Option2 a new team's first free row is full, its second is shortened, and
        ' it is then closed.
        If Option3.IsChecked <> True And DESIREDTAGSPERTEAM <= MaxPerTeam Then
            For I = 1 To UBound(NEWNUMS)
                If NEWNUMS(I) <> "" Then

                    S = 0

                    For K = 1 To UBound(TaggData)
                        If TaggData(K) <> "" Then
                            S = S + 1
                            If S > 1 Then
                                CURRENT_LINE = NewTagLine(I - 1)
                                Strip3Tabs()
                                NewTagLine(I - 1) = BYTE1
                            End If
                            TAGGFILE(K + 3) = Strings.Left(TaggData(K), 6) & NewTagLine(I - 1)
                            TaggData(K) = ""
                            NEWNUMSDONE(I) = NEWNUMSDONE(I) + 1
                        End If
                        If NEWNUMSDONE(I) >= DESIREDTAGSPERTEAM Then

                            NEWNUMS(I) = ""
                            Exit For
                        End If
                    Next
                End If
            Next
        Else
            ' Per-person pass, also used when the desired count exceeds capacity. NamesCount
            ' resets the desired count to the team's name count, capped at MaxPerTeam, and
            ' CompletedMix records the cap. The full line is written to the first row and then
            ' shortened for the rest.
            For I = 1 To UBound(NEWNUMS)
                If NEWNUMS(I) <> "" Then
                    S = 0
                    CURRENT_LINE = NEWNAMES(I)
                    NamesCount()
                    CompletedMix = False
                    If DESIREDTAGSPERTEAM > MaxPerTeam Then DESIREDTAGSPERTEAM = MaxPerTeam : CompletedMix = True

                    For K = 1 To UBound(TaggData)
                        If TaggData(K) <> "" Then
                            TAGGFILE(K + 3) = Strings.Left(TaggData(K), 6) & NewTagLine(I - 1)
                            S = S + 1
                            If S = 1 Then
                                CURRENT_LINE = NewTagLine(I - 1)
                                Strip3Tabs()
                                NewTagLine(I - 1) = BYTE1
                            End If
                            TaggData(K) = ""
                            NEWNUMSDONE(I) = NEWNUMSDONE(I) + 1
                        End If

                        If NEWNUMSDONE(I) >= DESIREDTAGSPERTEAM Then
                            ' Only capped teams may draw extra spares, and at least one spare is
                            ' always kept back (SpareTagCount > 1).
                            If SpareTagCount > 1 And ExtraMax > 0 And NEWNUMSDONE(I) < ExtraMax + DESIREDTAGSPERTEAM And CompletedMix = True Then
                                SpareTagCount = SpareTagCount - 1
                            Else
                                NEWNUMS(I) = ""
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
        End If
        MatchFound = True

        ' MatchFound ends True only when every team was closed; otherwise Command1_Click calls
        ' AllocateRemainingTeams.
        For I = 1 To UBound(NEWNUMS)
            If NEWNUMS(I) <> "" Then MatchFound = False
        Next

        ' Unused rows are cut back to the tag id when teams are not kept or when everything was
        ' matched.
        If (Check1.IsChecked <> True Or MatchFound = True) Then
            For K = 1 To UBound(TaggData)
                If TaggData(K) <> "" Then TAGGFILE(K + 3) = Strings.Left(TAGGFILE(K + 3), 6)
            Next
        End If


        SUBMESSAGE = SUBMESSAGE & "AutoTagNums.MatchTeams; Allocating. "
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Rows still marked "U" keep only their first field followed by a tab.
    ''' </summary>
    Private Sub RemoveUnallocatedNumbers()
        SUBMESSAGE = "AutoTagNums.RemoveUnallocatedNumbers"
        If ERRORTRAP Then On Error Resume Next
        For J = 4 To UBound(TAGGFILE) - 1
            If ALLOCATED(J) = "U" Then
                CURRENT_LINE = TAGGFILE(J)
                StripToTab()
                TAGGFILE(J) = BYTE0 & vbTab
            End If
            SUBMESSAGE = SUBMESSAGE & " J = " & J & ". "
        Next

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A double-click is detected on preview mouse-down through ClickCount, and acts like the
    ''' Command3 button.
    ''' </summary>
    Private Sub List1_DblClickHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles List1.PreviewMouseDown
        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then List1_DblClick()
    End Sub

    Private Sub List1_DblClick()
        Command3_Click()
    End Sub

    Private Sub MnuLINK_ClickHandler() Handles MnuLINK.Click
        MnuLINK_Click()
    End Sub

    ''' <summary>
    ''' Opens a Connect window and passes this window as its NamesCallingForm.
    ''' </summary>
    Private Sub MnuLINK_Click()
        Dim WPFConnect As New Connect
        WPFConnect.NamesCallingForm = Me
        WPFConnect.Show()
    End Sub

    ''' <summary>
    ''' Closes this window, then asks the parent to open names data.
    ''' </summary>
    Public Sub NamesReturn()
        Me.Close()
        TEAM_TAG_NUMBERS.MnuOpenNames_Click()
    End Sub

    ''' <summary>
    ''' Writes the separator help into the shared text window, creating it only when TEXTVISIBLE
    ''' shows none is open.
    ''' </summary>
    Private Sub MnuSeparatorHelp_Click() Handles MnuSeparatorHelp.Click
        SUBMESSAGE = "AutoTagNums.MnuSeparatorHelp_Click"
        If ERRORTRAP Then On Error Resume Next

        Dim Help As String

        Help = "  Your textfile may have the names of more than one person in the same cell, " &
        " for example, 'Joe Smith and May West', or perhaps 'Joe Smith & May West' " &
        " or 'Joe Smith, May West'." & vbNewLine &
        " The program must split multiple names into individuals, and it does this by recognizing the text which separates the names." & vbNewLine & vbNewLine &
        " By default, the program recognises <TAB>  <,> <&>  < and > as separators. The character <""> is automatically deleted for compatibility with some spreadsheets." & vbNewLine & vbNewLine &
        " The existing separator list = " & NAMESEPARATORS & vbNewLine &
        " You can change the separators if you wish." & vbNewLine +
          vbNewLine + " Separators are text characters or strings, with '<' before and '>' after each separator; for example <*> will use * as a separator." + vbNewLine +
        " The existing separator list = " & NAMESEPARATORS & vbNewLine & vbNewLine

        If TEXTVISIBLE = False Then
            TEXT_WINDOW = New TextWindow
            TEXT_WINDOW.LastWindow = Me : TEXT_WINDOW.Show()
            TEXTVISIBLE = True
        End If

        TEXT_WINDOW.LastWindow = Me

        TEXT_WINDOW.Text1.Text = Help
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuSeparators_ClickHandler() Handles MnuSeparators.Click
        MnuSeparators_Click()
    End Sub


    ''' <summary>
    ''' Yes (6) shows the help and opens Text2 for editing the separator list. Command1 is hidden
    ''' while editing; Enter applies the list and Escape cancels.
    ''' </summary>
    Private Sub MnuSeparators_Click()
        SUBMESSAGE = "AutoTagNums.MnuSeparators_Click"
        If ERRORTRAP Then On Error Resume Next
        Dim Help As String

        MESSAGEACTIVE = True
        Reply = MsgBox(" The existing separator list = " & NAMESEPARATORS &
        vbNewLine + " You can change the separators if you wish. Click YES to change.", MsgBoxStyle.YesNo, "LIST SEPARATOR CHARACTERS.")

        Help = " Type in your separators in the textbox shown." & vbNewLine +
        " These can be individual characters or whole words, but words should have a space before them and a space after them." & vbNewLine +
        " There should also be a space between separators. Hit <ENTER> when finished." & vbNewLine +
        " Each separator myst be preeded by < and followed by >" & vbNewLine +
        " " & vbNewLine +
        " Non-printable characters (like TAB and BEL) are automatic separators." & vbNewLine +
        " Default separator list  = <,> < and > <&>  < AND > " & vbNewLine +
        " Current separator list = " & NAMESEPARATORS & vbNewLine +
        vbNewLine + " A changed separator list is not saved, but affects the TAGS to TEAMS window until it closes. To restore the defaults, re-start the TAGS to TEAMS window." & vbNewLine +
        vbNewLine + vbNewLine


        If Reply = 6 Then
            If TEXTVISIBLE = False Then
                TEXT_WINDOW = New TextWindow
                TEXT_WINDOW.LastWindow = Me : TEXT_WINDOW.Show()
                TEXTVISIBLE = True
            End If

            TEXT_WINDOW.LastWindow = Me

            TEXT_WINDOW.Text1.Text = Help
            Text2.Text = NAMESEPARATORS
            Text2.Visibility = Visibility.Visible
            Command1.Visibility = Visibility.Hidden
        End If

        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Option1_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Option1.PreviewMouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Option1_MouseDown(Button, Shift, X, Y)
    End Sub

    ''' <summary>
    ''' Option mouse-downs fire before the selection changes. Keep Existing stays available only for
    ''' the option saved last time; choosing any other option unchecks and disables it.
    ''' </summary>
    Private Sub Option1_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        If AutoTagOptionsOriginal = "ONE" Then
            ShowCheck1()
        Else
            HideCheck1()
        End If
    End Sub

    Private Sub Option2_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Option2.PreviewMouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Option2_MouseDown(Button, Shift, X, Y)
    End Sub

    Private Sub Option2_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        If AutoTagOptionsOriginal = "TWO" Then
            ShowCheck1()
        Else
            HideCheck1()
        End If
    End Sub

    Private Sub Option3_MouseDownHandler(sender As Object, e As Input.MouseButtonEventArgs) Handles Option3.PreviewMouseDown
        X = e.GetPosition(Me).X
        Y = e.GetPosition(Me).Y
        Option3_MouseDown(Button, Shift, X, Y)
    End Sub

    Private Sub Option3_MouseDown(ByVal Button As Integer, ByVal Shift As Integer,
         ByVal X As Double, ByVal Y As Double)
        If AutoTagOptionsOriginal = "THREE" Then
            ShowCheck1()
        Else
            HideCheck1()
        End If
    End Sub

    Private Sub Text1_KeyUpHandler(sender As Object, e As KeyEventArgs) Handles Text1.KeyUp
        Shift = 0
        Text1_KeyUp(KeyCode, Shift)
    End Sub

    ''' <summary>
    ''' Replaces the text with its numeric value, so "12a" becomes "12" and "abc" becomes "0",
    ''' keeping the team count numeric.
    ''' </summary>
    Private Sub Text1_KeyUp(ByVal KeyCode As Integer, ByVal Shift As Integer)
        Text1.Text = Val(Text1.Text)
    End Sub

    ''' <summary>
    ''' Reads TagReader_Options.txt, skipping its first line. Each later line whose first tab field
    ''' is "Course #" adds its next field, since Strip1Tab takes fields off CURRENT_LINE into BYTE0
    ''' in turn. A missing file leaves the list empty silently; an empty file also shows a message.
    ''' </summary>
    Private Sub LoadCourseList()
        If ERRORTRAP Then On Error Resume Next
        ReDim CourseList(0)
        ' KILLNOFILEMESSAGE is raised only around the existence check and open, then lowered
        ' again.
        KILLNOFILEMESSAGE = True : FILEOPENED = False : READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\TagReader_Options.txt") Then FILEOPENED = True
        If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\TagReader_Options.txt", OpenMode.Input)
        KILLNOFILEMESSAGE = False
        If Not FILEOPENED Then Exit Sub
        If Not EOF(READFILENUMBER) Then
            CURRENT_LINE = LineInput(READFILENUMBER)
        Else
            FileClose(READFILENUMBER)
            MESSAGEACTIVE = True
            MsgBox("TagReader_Options file is empty. Run Event Setup.")
            Exit Sub
        End If

        Do While Not EOF(READFILENUMBER)
            CURRENT_LINE = LineInput(READFILENUMBER)
            If CURRENT_LINE <> "" Then
                Strip1Tab()
                If BYTE0 = "Course #" Then
                    Strip1Tab()
                    ReDim Preserve CourseList(UBound(CourseList) + 1)
                    CourseList(UBound(CourseList)) = BYTE0
                End If
            End If
        Loop

        FileClose(READFILENUMBER)
        SUBMESSAGE = "AutoTagNums.LoadCourseList"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Reads Categories.txt, skipping its first line. Each non-empty later line adds the text that
    ''' StripToComma leaves in BYTE0.
    ''' </summary>
    Private Sub LoadCatsList()
        If ERRORTRAP Then On Error Resume Next

        ReDim CatsList(0)
        KILLNOFILEMESSAGE = True : FILEOPENED = False : READFILENUMBER = FreeFile()
        If My.Computer.FileSystem.FileExists(PARENTPATH & "\Categories.txt") Then FILEOPENED = True
        If FILEOPENED Then FileOpen(READFILENUMBER, PARENTPATH & "\Categories.txt", OpenMode.Input)
        KILLNOFILEMESSAGE = False
        If Not FILEOPENED Then Exit Sub
        If Not EOF(READFILENUMBER) Then _
                CURRENT_LINE = LineInput(READFILENUMBER)

        Do While Not EOF(READFILENUMBER)
            CURRENT_LINE = LineInput(READFILENUMBER)
            If CURRENT_LINE <> "" Then
                StripToComma()
                ReDim Preserve CatsList(UBound(CatsList) + 1)
                CatsList(UBound(CatsList)) = BYTE0
            End If
        Loop

        FileClose(READFILENUMBER)
        SUBMESSAGE = "AutoTagNums.LoadCatsList"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Gathers, once each, every category word not exactly in CatsList into a comma-terminated
    ''' queue, with a case-insensitive duplicate check. Load-time validation has already replaced
    ''' the near matches it found, so only words still unmatched are queued.
    ''' </summary>
    Private Sub FindCrookCats()
        If ERRORTRAP Then On Error Resume Next
        If UBound(NEWNUMS) = 0 Then Exit Sub
        Label8.Text = "The word above is invalid. Choose an alternative from the list below."

        Dim LoopFinish, ok As Boolean
        Dim CrookCatsList As String = ""
        For I = 1 To UBound(NEWNUMS)
            CURRENT_LINE = NEWCATS(I)
            LoopFinish = True

            Do
                StripFirstNumber()
                If BYTE0 = "" Then Exit Do
                ok = False
                For J = 1 To UBound(CatsList)
                    If BYTE0 = CatsList(J) Then
                        ok = True
                        Exit For
                    End If
                Next

                If ok = False Then
                    LoopFinish = False
                    If InStr(1, CrookCatsList, BYTE0 & ",", vbTextCompare) = 0 Then
                        CrookCatsList = CrookCatsList & BYTE0 & ","
                    End If
                End If
            Loop

            If LoopFinish = False Then Continue For
        Next

        Label6List = CrookCatsList

        SUBMESSAGE = "AutoTagNums.FindCrookCats"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Same as FindCrookCats, for the single course of each team; blank courses are never queued.
    ''' </summary>
    Private Sub FindCrookCourses()
        If ERRORTRAP Then On Error Resume Next
        If UBound(NEWNUMS) = 0 Then Exit Sub
        Label8.Text = "The word above is invalid. Choose an alternative from the list below."

        Dim ok As Boolean
        Dim CrookCourseList As String = ""


        For I = 1 To UBound(NEWNUMS)
            CURRENT_LINE = NEWCOURSES(I)

            If CURRENT_LINE <> "" Then
                ok = False
                For J = 1 To UBound(CourseList)
                    If CURRENT_LINE = CourseList(J) Then
                        ok = True
                        Exit For
                    End If
                Next
                If ok = False Then
                    If InStr(1, CrookCourseList, NEWCOURSES(I) & ",", vbTextCompare) = 0 Then
                        CrookCourseList = CrookCourseList & NEWCOURSES(I) & ","
                    End If
                End If
            End If
        Next

        Label6List = CrookCourseList

        SUBMESSAGE = "AutoTagNums.FindCrookCourses"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' A tab is added to each row so the last field is also tab-bounded and only whole fields
    ''' match. It is removed again from every row afterwards.
    ''' </summary>
    Private Sub ReplaceText()
        If ERRORTRAP Then On Error Resume Next
        If CallingSource = "courses" Then
            ' TABPOS is the source column number minus one, read from the parent, so TABCOUNT
            ' below splits each row just before the category or course column.
            TABPOS = CInt(Val(TEAM_TAG_NUMBERS.CourseColumn)) - 1
        ElseIf CallingSource = "cats" Then
            TABPOS = CInt(Val(TEAM_TAG_NUMBERS.CatColumn)) - 1
        End If

        If UBound(FileList1) > 0 Then
            Dim TabLoc As Integer

            For I = 1 To UBound(FileList1)
                FileList1(I) = FileList1(I) & vbTab
                ' The case-insensitive search only finds candidate rows. The row changes only when
                ' the field at the column equals the word exactly; the part before the column,
                ' kept in BYTE2, is then rejoined with the selected item and the rest of the row.
                TabLoc = InStr(1, FileList1(I), vbTab & Label6.Content.ToString & vbTab, vbTextCompare)
                If TabLoc <> 0 Then
                    CURRENT_LINE = FileList1(I)
                    TABCOUNT()
                    BYTE2 = BYTE0
                    StripToTab()
                    If BYTE0 = Label6.Content.ToString Then _
                        FileList1(I) = BYTE2 & List1.SelectedItem.ToString & vbTab & CURRENT_LINE
                End If
                FileList1(I) = Strings.Left(FileList1(I), Len(FileList1(I)) - 1)
            Next
        End If
        SUBMESSAGE = "AutoTagNums.ReplaceText"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Unchecks and disables Keep Existing and restyles it to show it is cancelled.
    ''' </summary>
    Private Sub HideCheck1()
        Check1.IsChecked = False
        Check1.Content = "Existing Teams CANCELLED."
        Check1Background.Fill = New SolidColorBrush(Color.FromRgb(0, 255, 255))

        Check1.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 255))
        Check1.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Re-enables Keep Existing with its normal text and colours, but leaves the checked state
    ''' alone.
    ''' </summary>
    Private Sub ShowCheck1()
        Check1.Content = "Keep Existing Teams"
        Check1Background.Fill = New SolidColorBrush(Color.FromRgb(128, 128, 128))
        Check1.Foreground = New SolidColorBrush(Colors.White)
        Check1.Height = 32
        Check1.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Writes the two lines LoadAutoSettings reads back; when neither Option1 nor Option2 is
    ''' checked, THREE is saved.
    ''' </summary>
    Private Sub SaveAutoSettings()
        Dim FileNumber As Integer
        FileNumber = FreeFile()

        FileOpen(FileNumber, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)
        If Check1.IsChecked = True Then
            Print(FileNumber, "Keep Existing = TRUE" & vbNewLine)
        Else
            Print(FileNumber, "Keep Existing = FALSE" & vbNewLine)
        End If

        If Option1.IsChecked = True Then
            Print(FileNumber, "ONE optionbutton" & vbNewLine)
        Else
            If Option2.IsChecked = True Then
                Print(FileNumber, "TWO optionbutton" & vbNewLine)
            Else
                Print(FileNumber, "THREE optionbutton" & vbNewLine)
            End If
        End If

        FileClose(FileNumber)
    End Sub

    ''' <summary>
    ''' Places teams that MatchTeams left open. Blank categories and courses take the defaults. Each
    ''' team takes the first free row: the id cut to 5 characters, then number, categories, course,
    ''' names, team and caps. With no teams at all, rows are numbered in order instead. A shortage
    ''' message follows.
    ''' </summary>
    Private Sub AllocateRemainingTeams()
        Dim S, TEAMRANKS, PreviousteamRank, MandK, TagsShort As Integer
        If ERRORTRAP Then On Error Resume Next
        If UBound(TaggData) < 6 Then
            Exit Sub
        End If

        ReDim ALLOCATED(UBound(TAGGFILE) - 1)
        For I = 1 To 3
            ALLOCATED(I) = "A"
        Next

        For I = 4 To UBound(ALLOCATED)
            ALLOCATED(I) = "U"
        Next
        If UBound(NEWNUMS) > 0 Then
            SUBMESSAGE = SUBMESSAGE & "; UBound(NEWNUMS). J = " & J & ", I = " & I & ". "
            For I = 1 To UBound(NEWNUMS)
                If Len(NEWNUMS(I)) > 0 Then
                    If NEWCATS(I) = "" Then NEWCATS(I) = DefaultCat
                    If NEWCOURSES(I) = "" Then NEWCOURSES(I) = DefaultCourse

                    For J = 4 To UBound(TAGGFILE) - 1
                        CURRENT_LINE = TaggData(J - 3)
                        If CURRENT_LINE <> "" Then
                            StripToTab()
                            TaggData(J - 3) = Strings.Left(TaggData(J - 3), 5)
                            CURRENT_LINE = TAGGLABELS(J)
                            If Option2.IsChecked Then
                                BYTE0 = CStr(Val(CURRENT_LINE))
                            Else
                                StripToTab()
                            End If
                            If BYTE0 = "0" Then BYTE0 = ""
                            TAGGFILE(J) = TaggData(J - 3) & vbTab & NEWNUMS(I) & vbTab & NEWCATS(I) &
                                vbTab & NEWCOURSES(I) & vbTab & COMMANAMES(I) & vbTab & NEWTEAMS(I) & vbTab & NEWCAPS(I)
                            TaggData(J - 3) = ""
                            ALLOCATED(J) = "A"

                            ' Two tags per team: the next row gets the same number with only
                            ' category and course. If that row is already taken (its TaggData
                            ' is emptied, here or by MatchTeams) or is the END: line, the team
                            ' stays open and the scan moves on to the next free row.
                            If Option2.IsChecked Then
                                If J + 1 < UBound(TAGGFILE) AndAlso TaggData(J - 2) <> "" Then
                                    CURRENT_LINE = TAGGFILE(J + 1)

                                    TABPOS = 1 : TABCOUNT()
                                    BYTE0 = ""
                                    If NEWCATS(I) <> "" Then BYTE0 = BYTE0 & vbTab & NEWCATS(I)
                                    If NEWCOURSES(I) <> "" Then BYTE0 = BYTE0 & vbTab & NEWCOURSES(I)

                                    TAGGFILE(J + 1) = BYTE1 & vbTab & NEWNUMS(I) & BYTE0
                                    TaggData(J - 2) = Strings.Left(TaggData(J - 2), 5)

                                    NEWNUMS(I) = "" : TaggData(J - 2) = "" : ALLOCATED(J + 1) = "A"
                                    Exit For
                                Else
                                    TAGGFILE(J) = Strings.Left(TAGGFILE(J), 5) & vbTab & NEWNUMS(I) & vbTab & NEWCATS(I) &
                                         vbTab & NEWCOURSES(I) & vbTab & COMMANAMES(I) & vbTab & NEWTEAMS(I) & vbTab & NEWCAPS(I)

                                End If
                            Else
                                NEWNUMS(I) = ""
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next

            ' PreviousteamRank ends as the number of teams still without a row, and it triggers
            ' the shortage message.
            MatchFound = True : PreviousteamRank = 0


            For I = 1 To UBound(NEWNUMS)
                If NEWNUMS(I) <> "" Then
                    MatchFound = False
                    PreviousteamRank = PreviousteamRank + 1

                End If
            Next

        Else
            SUBMESSAGE = SUBMESSAGE & "; UBound(TAGGFILE). "

            ' Numbering without teams: each free row gets its position, halved for pairs. Fix((n +
            ' 1) / 2) maps rows 1–6 to 1,1,2,2,3,3.
            For I = 4 To UBound(TAGGFILE) - 1
                CURRENT_LINE = TaggData(I - 3)

                If CURRENT_LINE <> "" Then
                    StripToTab()
                    TEAMRANKS = I - 3
                    If Option2.IsChecked = True Then TEAMRANKS = Fix((CDbl(TEAMRANKS) + 1) / 2)
                    TAGGFILE(I) = BYTE0 & vbTab & CStr(TEAMRANKS)
                End If
            Next
        End If

        ' S counts unused tag rows and MandK counts taken ones.
        S = 0 : MandK = 0
        SUBMESSAGE = SUBMESSAGE & " TaggData. "
        For J = 1 To UBound(TaggData)
            If TaggData(J) <> "" Then
                S = S + 1
            Else
                MandK = MandK + 1
            End If
        Next

        ' Estimates the extra tags needed. With Option2 the team count is added again. For
        ' example, 10 teams and 15 tags give 10 − 15 + 10 = 5, so the message asks for 15 + 5 = 20
        ' tags.
        TagsShort = UBound(NEWNUMS) - UBound(TaggData)
        If Option2.IsChecked = True Then TagsShort = TagsShort + UBound(NEWNUMS)
        If Option3.IsChecked = True Then TagsShort = TotalPeople - UBound(TaggData)
        If PreviousteamRank > 0 Then
            MESSAGEACTIVE = True
            Reply = MsgBox("There are " & PreviousteamRank & " Teams without Tags assigned, " & vbNewLine &
            "and there are " & S & " Tags unused." & vbNewLine &
            "In total, you have " & UBound(NEWNUMS) & " Teams and " & UBound(TaggData) & " Tags." & vbNewLine &
            "You need " & UBound(TaggData) + TagsShort & " Tags in your system.", MsgBoxStyle.Critical, "Insufficient Tags in Tag File.")
        End If
        SUBMESSAGE = "AutoTagNums.AllocateRemainingTeams"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub


    Private Sub AllocatePermanent()
        If ERRORTRAP Then On Error Resume Next
        Dim M, N As Integer

        M = 2 : If Option1.IsChecked = True Then M = 1
        N = 1

        For I = 1 To UBound(TaggData)
            TaggData(I) = TaggData(I) & CStr(N)
            TAGGFILE(I + 3) = TaggData(I)

            If M = 2 Then
                BYTE8 = TAGGFILE(I + 3)
                I = I + 1
                If I > UBound(TaggData) Then Exit For
                TaggData(I) = TaggData(I) & CStr(N)
                TAGGFILE(I + 3) = TaggData(I)
            End If
            N = N + 1
        Next

        SUBMESSAGE = "AutoTagNums.AllocatePermanent"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Edits CURRENT_LINE in place: drops one leading double quote and every trailing quote or tab,
    ''' so a quoted cell "Joe, May" followed by a tab becomes Joe, May.
    ''' </summary>
    Private Sub NamesLineTrim()
        If CURRENT_LINE = "" Then Exit Sub

        If Strings.Left(CURRENT_LINE, 1) = Chr(34) Then CURRENT_LINE = Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)

        Do
            If Len(CURRENT_LINE) = 0 Then Exit Do
            Select Case Right(CURRENT_LINE, 1)
                Case Chr(34), vbTab : CURRENT_LINE = Strings.Left(CURRENT_LINE, Len(CURRENT_LINE) - 1)
                Case Else : Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Takes the first word off Label6List; a lone comma counts as empty. With a word, the list
    ''' panel shows it, and Command3's colour flips between full green and yellow so each new word
    ''' is visibly different. With none left, correction ends, the label turns green and the main
    ''' controls return.
    ''' </summary>
    Private Sub FindNextCrookCat()
        If ERRORTRAP Then On Error Resume Next
        Dim CrookWord As String = ""

        Dim CommaPos As Integer = InStr(1, Label6List, ",")
        If CommaPos <> 0 And Len(Label6List) > 1 Then
            CrookWord = Strings.Left(Label6List, CommaPos - 1)
            Label6List = Right(Label6List, Len(Label6List) - CommaPos)
        Else
            Label6List = ""
        End If

        SUBMESSAGE = SUBMESSAGE & "mis-match. "
        If CrookWord <> "" Then
            Frame1.Visibility = Visibility.Hidden
            Check1.Visibility = Visibility.Hidden
            Command1.Visibility = Visibility.Hidden
            Frame3.Visibility = Visibility.Visible
            List1.Items.Clear()
            For J = 1 To UBound(CatsList)
                BYTE8 = CatsList(J)
                List1.Items.Add(CatsList(J))
            Next
            Label6.Content = CrookWord
            If Command3.Background.ToString = FullGreenBrush.ToString Then
                Command3.Background = YellowBrush
            Else
                Command3.Background = FullGreenBrush
            End If
        Else
            Label3.Background = GreenBrush
            Label3.Content = " Categories OK."
            Frame3.Visibility = Visibility.Hidden
            Command3.Background = FullGreenBrush
            Label3.ToolTip = "Hold mouse down here to see source of Team Categories."
            ButtonUp()
        End If

        SUBMESSAGE = "AutoTagNums.FindNextCrookCat"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Course version of FindNextCrookCat, without the Command3 colour reset when it finishes.
    ''' </summary>
    Private Sub FindNextCrookCourse()
        If ERRORTRAP Then On Error Resume Next
        Dim CrookWord As String = ""

        Dim CommaPos As Integer = InStr(1, Label6List, ",")
        If CommaPos <> 0 And Len(Label6List) > 1 Then
            CrookWord = Strings.Left(Label6List, CommaPos - 1)
            Label6List = Right(Label6List, Len(Label6List) - CommaPos)
        Else
            Label6List = ""
        End If

        If CrookWord <> "" Then
            Frame1.Visibility = Visibility.Hidden
            Check1.Visibility = Visibility.Hidden
            Command1.Visibility = Visibility.Hidden
            Frame3.Visibility = Visibility.Visible
            List1.Items.Clear()
            For J = 1 To UBound(CourseList)
                List1.Items.Add(CourseList(J))
            Next
            Label6.Content = CrookWord
            If Command3.Background.ToString = FullGreenBrush.ToString Then
                Command3.Background = YellowBrush
            Else
                Command3.Background = FullGreenBrush
            End If
        Else
            Label4.Background = GreenBrush
            Label4.Content = " Chosen Courses OK."
            Label4.ToolTip = "Hold mouse down here to see source of Team Courses."
            Frame3.Visibility = Visibility.Hidden
            ButtonUp()
        End If

        SUBMESSAGE = "AutoTagNums.FindNextCrookCourse"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub StartReader()

    End Sub

    ''' <summary>
    ''' Counts names in CURRENT_LINE into DESIREDTAGSPERTEAM. Each &lt;…&gt; separator in
    ''' NAMESEPARATORS is replaced by Chr(2) with a case-sensitive replace, and then the Chr(2)
    ''' marks are counted plus one. Example: "Joe, May &amp; Ann" with &lt;,&gt; and &lt;&amp;&gt;
    ''' gives 3, and an empty line gives 1. Two adjacent separators each count.
    ''' </summary>
    Private Sub NamesCount()
        If ERRORTRAP Then On Error Resume Next
        Dim TeamName, Separators, SeparatorWord As String
        Dim StartPos As Integer
        Dim SpecialChar As String = ""
        TeamName = CURRENT_LINE

        DESIREDTAGSPERTEAM = 1 : If Len(TeamName) = 0 Then Exit Sub

        Separators = NAMESEPARATORS

        Do
            StartPos = InStr(1, Separators, "<")
            If StartPos = 0 Then Exit Do

            Separators = Right(Separators, Len(Separators) - StartPos)
            StartPos = InStr(1, Separators, ">")
            If StartPos = 0 Then Exit Do

            SeparatorWord = Strings.Left(Separators, StartPos - 1)
            If Len(TeamName) = 0 Then Exit Do

            SpecialChar = Chr(2)
            TeamName = Replace(TeamName, SeparatorWord, SpecialChar)
        Loop

        Do
            StartPos = InStr(1, TeamName, SpecialChar)
            If StartPos = 0 Then Exit Do

            DESIREDTAGSPERTEAM = DESIREDTAGSPERTEAM + 1
            TeamName = Right(TeamName, Len(TeamName) - StartPos)
        Loop
        SUBMESSAGE = "AutoTagNums.NamesCount"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    ''' <summary>
    ''' Enter applies the edited separators. Escape closes the help window and hides the editor,
    ''' leaving NAMESEPARATORS unchanged.
    ''' </summary>
    Private Sub Text2_KeyUpHandler(sender As Object, e As Input.KeyEventArgs) Handles Text2.KeyUp
        If e.Key = Input.Key.Enter Then Text2_KeyUp()

        If e.Key = Input.Key.Escape Then
            TEXT_WINDOW.Close()
            Text2.Visibility = Visibility.Hidden
            Command1.Visibility = Visibility.Visible
        End If
    End Sub


    ''' <summary>
    ''' A closing "&gt;" is added when missing, so NamesCount can still read the last separator. The
    ''' parent reloads its names options with its called flag reset first.
    ''' </summary>
    Private Sub Text2_KeyUp()
        NAMESEPARATORS = Text2.Text

        If Right(NAMESEPARATORS, 1) <> ">" Then NAMESEPARATORS = NAMESEPARATORS + ">"


        Text2.Visibility = Visibility.Hidden
        Command1.Visibility = Visibility.Visible
        TEAM_TAG_NUMBERS.NamesOptionsCalled = False
        TEAM_TAG_NUMBERS.LoadNamesOptions()

    End Sub

    ''' <summary>
    ''' Double-clicking the window background while editing separators cancels the edit the same way
    ''' Escape does.
    ''' </summary>
    Private Sub Text2_LostFocus(sender As Object, e As Input.MouseButtonEventArgs) Handles BackCanvas.PreviewMouseDown
        If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then
            If Text2.Visibility = Visibility.Visible Then
                TEXT_WINDOW.Close()
                Text2.Visibility = Visibility.Hidden
                Command1.Visibility = Visibility.Visible
            End If
        End If
    End Sub

End Class
