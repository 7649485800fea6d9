Imports System.IO
Imports System.Windows.Input

Partial Public Class TeamTagNumbers
    Inherits System.Windows.Window

#Region "Fields"
#End Region

    Private Sub NewTeamForLiveRegistration()
        'CALLED FROM  (a) KeyUp ****** (b) FIRST LOAD 

        'IF BACKGROUND MERGE ACTIVE THE STRING MUST ALREADY BE CLEANED BEFORE EXECUTING 
        'IF BACKGROUND NOT ACTIVE THESE STRINGS HAVE ONLY BEEN PRESCREENED.

        'ON FIRST LOAD -----  GET SCREEN READY FOR LIVE REGISTRATION. 
        'PRESCREEN FOR STRING LENGTH, PAPERPUNCH AND MORE THAN ONE BAD CHAR IN CAT AND NUM . THEN CALL THIS

        'THEN BACKGROUND MERGE ACTIVE... CLEAN THEN CHECK VIA BACKGROUND MERGER

        'CAT MUST BE IN CATEGORY FILE             valid word in "Categories.txt" 
        'TEAMNUM MUST BE ONLY ONE CHAR NOT f4 .   valid (a) paperpunch (c) barcode (d) autotag  

        If ERRORTRAP Then On Error Resume Next

        Dim Nxt As Integer
        Dim f As Boolean
        Dim I As Integer, NC As Integer
        Dim AA As Integer
        Dim wordc As String
        Dim CATFOUND As Boolean

        For Nxt = 1 To UBound(NEWNUMS) - 1											'WorkingOnPunch = CATS AND NUMS
            If NEWNUMS(Nxt) = Text6.Text Then f = False											'ONLY SCAN CATS AND DIVISIONS AND OTHER CURRENT NAME IF TEAM = WHAT IS SHOWING ON SCREEN				
            CatsWord = NEWCATS(Nxt)											'CHECK ALL CATS ON LINE IN CASE MANY CATS ON A TEAM LINE	
            ' With a limit of 6, anything after the fifth comma stays joined in the last piece and
            ' is checked as one category.
            SplitList = Split(CatsWord, ",", 6, CompareMethod.Text)
            NC = UBound(SplitList)
            CATFOUND = False
            ' The end value NC is read once when this loop starts, so the InStr result later
            ' stored in NC does not change how many categories are checked.
            For I = 0 To NC
                CATFOUND = False
                BYTE2 = SplitList(I)
                If UBound(CategoryFile) > 0 Then												'SEEK IN MAIN EVENT CAT FILE
                    For AA = 1 To UBound(CategoryFile)
                        ' Wrapping both sides in commas makes only a whole comma-separated entry
                        ' match, so "M" does not match inside "MV". CompareMethod.Text ignores
                        ' case.
                        wordc = "," + CategoryFile(AA) + ","
                        NC = InStr(1, wordc, "," + BYTE2 + ",", CompareMethod.Text)
                        If NC Then CATFOUND = True : Exit For
                    Next AA
                End If
                If Not CATFOUND Then															 'SEEK IN CAT MATCH ARRAY
                    If UBound(CatMatches) > 0 Then
                        For AA = 1 To UBound(CatMatches)
                            NC = Len(BYTE2) + 1
                            ' A CatMatches entry is "old,new". With BYTE2 = "XV" and entry
                            ' "XV,MV", the first 3 characters "XV," match and Right(entry, 5 - 3)
                            ' gives "MV".
                            If Strings.Left(CatMatches(AA), Len(BYTE2) + 1) = BYTE2 + "," Then
                                BYTE2 = Right(CatMatches(AA), Len(CatMatches(AA)) - NC)
                                CATFOUND = True : Exit For
                            End If
                        Next AA
                    End If
                End If
                If Not CATFOUND Then Exit For										  'FIRST BAD CAT BREAKS OUT OF I-LOOP and SUBSTITUTES
            Next I
            If Not CATFOUND Then
                ' With no Categories.txt and an empty category name, the sub returns without
                ' showing the substitute panel.
                If Not _
My.Computer.FileSystem.FileExists(PARENTPATH + "\Categories.txt") _
And BYTE2 = "" Then Exit Sub
                BYTE3 = BYTE2
                CatCourseChoice = "CAT"
                FitNamesCaseControl = 3
                SplitIndex = I										'if one fixed course has been substituted. No need to recheck it.
                CatSubstitute()
                ' Only the first missing category is offered per call. The course check and the
                ' team label below are skipped.
                Exit Sub
            End If
        Next Nxt

        ' Courses are checked only once every category was found. A course must equal a CourseFile
        ' entry exactly, with no comma wrapping.
        For Nxt = 1 To UBound(NEWCOURSES) - 1										 'working on punch = course
            f = False : BYTE2 = NEWCOURSES(Nxt)											'only need to find at least one matching course when all cat OK.			
            ' An empty course is never sent for substitution.
            If BYTE2 <> "" Then
                If UBound(CourseFile) > 0 Then													'SEEK IN MAIN EVENT COURSE FILE
                    For AA = 1 To UBound(CourseFile)
                        If CourseFile(AA) = BYTE2 Then f = True : Exit For
                    Next AA
                End If
                If Not f Then																	 'SEEK IN COURSE MATCH ARRAY
                    If UBound(CourseMatches) > 0 Then
                        For AA = 1 To UBound(CourseMatches)
                            NC = Len(BYTE2) + 1
                            If Strings.Left(CourseMatches(AA), Len(BYTE2) + 1) = BYTE2 + "," Then
                                BYTE2 = Right(CourseMatches(AA), Len(CourseMatches(AA)) - NC)
                                f = True : Exit For
                            End If
                        Next AA
                    End If
                End If

                If Not f Then
                    BYTE3 = BYTE2
                    CatCourseChoice = "COURSE"
                    SplitIndex = I
                    CatSubstitute()
                    Exit Sub
                End If
            End If
        Next Nxt

        ThisPerson = ""
        If MnuONETagPerPerson.IsChecked = True Then
            Label8.Visibility = Windows.Visibility.Visible
            ' Example: "Team 12, 1/3" means one tag allocated for three names.
            Label8.Content = "Team " + NEWNUMS(CurrentCount) + ", " & TagsCount & "/" & NamesCount

            Label9.Visibility = Windows.Visibility.Visible
            Label9.Content = ThisPerson
        ElseIf MnuTWOTagsPerTeam.IsChecked Then
            Label8.Visibility = Windows.Visibility.Visible
            Label8.Content = "Team " + NEWNUMS(CurrentCount)
        Else
            Label8.Visibility = Windows.Visibility.Visible
            Label9.Visibility = Windows.Visibility.Hidden
        End If

        ShowTagFile()

        SUBMESSAGE = "TeamTagNumbers.NewTeamForLiveRegistration."
        ' With ERRORTRAP on, errors do not stop the sub, and any error number left at the end is
        ' logged under SUBMESSAGE.
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Text6_Change() Handles Text6.KeyUp

        If ERRORTRAP Then On Error Resume Next
        ' BYTE9 keeps the team being left, so the message names it even after Text6 is reverted.
        BYTE9 = LastText6                                                             'CALLED BY TEXT1...... SHOULD BE OK TO WARN IMMEDIATELY
        ' No warning on the first entry or when the box is cleared. Both the new and the previous
        ' value must be non-empty.
        If Text6.Text <> "" And LastText6 <> "" Then
            ' DesiredCount 2 needs exactly two tags and 3 needs one tag per name. 0 and 1 never
            ' warn.
            If DesiredCount = 2 Then
                If TagsCount <> 2 Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("You have not allocated two Tags to team " + BYTE9 +
                         ". Do you want to revert to that team now?", MsgBoxStyle.YesNo, "INSUFFICIENT TAGS ALLOCATED")
                    If Reply = vbYes Then
                        Text6.Text = LastText6
                    End If
                End If
            ElseIf DesiredCount = 3 Then
                If TagsCount <> NamesCount Then
                    MESSAGEACTIVE = True
                    Reply = MsgBox("You have not allocated enough Tags to team " + BYTE9 +
                         ". Do you want to revert to that team now?", MsgBoxStyle.YesNo, "INSUFFICIENT TAGS ALLOCATED")
                    If Reply = vbYes Then
                        Text6.Text = LastText6
                    End If
                End If
            End If
        End If
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.Text6_Change."
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub CatSubstitute()
        ' CALLED AFTER CATCOURSE has ALREADY SET CAT = BYTE3----------COURSE = BYTE2 ------------------- CATCOURSE CHOICE is CAT OR COURSE
        ' SEEKS OUT MISSING CAT OR MISSING COURSE
        ' LETS USER PICK NEW CAT OR NEW COURSE TO LOAD ALL TAGS   ----- if the user leaves this then the bad cat or course  will be caught in livescore

        If ERRORTRAP Then On Error Resume Next
        Dim Nxt As Integer
        Dim I As Integer
        Dim CatWord As String
        List3.Items.Clear()
        ' Item 0 is "No change", so list indexes are one past the CategoryFile and CourseFile
        ' indexes.
        List3.Items.Add("No change")
        If CatCourseChoice = "CAT" Then
            For Nxt = 1 To UBound(CategoryFile)
                CatWord = CategoryFile(Nxt)
                I = InStr(CatWord, ",", CompareMethod.Binary)
                ' Only the first comma-separated word of each category line is listed.
                If I <> 0 Then CatWord = Strings.Left(CatWord, I - 1)
                List3.Items.Add(CatWord)
            Next
            Label5.Content = " " + BYTE3
            Label6.Content = "EVENT SETUP does not have this Category -"
        Else
            For Nxt = 1 To UBound(CourseFile)								   'COURSE BYTE2
                List3.Items.Add(CourseFile(Nxt))
            Next
            Label5.Content = " " + BYTE3
            Label6.Content = "EVENT SETUP does not have this Course -"
        End If
        Frame3.Visibility = Windows.Visibility.Visible
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.CatSubstitute"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Public Sub ReturnFromHelpDialog()						 'FRMHELPDIALOG CALLS ME if FF came from TAGNUMBERS ON FORM RESIZE
    End Sub

    Private Sub TestForNameChange()
        ' WHEN A BACKSPACE OR DELETE CAUSES A TEAM NAME TO CHANGE THIS SUB IS CALLED TO CHECK FOR DUPLICATE NUMBERS

        If ERRORTRAP Then On Error Resume Next
        'TEAM NAME HAS CHANGED DUE TO DELETING TAG OR CHANGE DUE TO SEARCHING WITH LIVE SCORING
        'CHECK FOR A TEAM WITH THE NEW IDENTITY   -  IF THERE IS ONE THEN ALERT AND OFFER TO ALLOCATE THE NAMES UNDER 1 NAME
        'AND TO DELETE THE REST OF THE NAME LINES. NOT GOOD IDEA UNTIL THE END
        'IF WE HAVE RE-ALLOCATED A TAG THEN THERE WILL NEVER BE TWO NUMBERS for the ONE TEAM

        'NEED TO KNOW THE TEAM NUMBER OF THIS BLOKE - THE COUNT AND THE CAT - AND THEN ITS CHANGED
        'THEN CHECK AROUND TO SET UP THE OTHER (TARGET) TEAM
        'order. 1st, 2nd, rego, 1xcat, 2xcat,name, 1xbarcode, 2xbarcode, 1xPPchip , 2 x PPchip

        'CHECK WHAT HAS CHANGED ON TEAMNUM APPEARANCE COUNT OR THE CATEGORY . FOR PARTICULAR ORIGLINE. Compare the 2 colons.
        'NO NEED TO DO THE REVERSE.

        Dim Nxt As Integer
        Dim R As Integer, nextop As Integer, lastop As Integer, TG As Integer
        Dim lineN As String, RNM As String, TEAMTAG As String
        Dim OLDTEAM As String = "AAAA"


        ' Nothing to do if the row is unchanged since it was picked up.
        If TAGGFILE(OrigIndex) = OrigLine Then Exit Sub								'ORIGLINE COULD HAVE CHANGED IF WE PICKED UP A BARCODE
        ' Counting StripToTab calls, OLDTEAM, BYTE5, BYTE7 and BYTE8 are fields 1 to 4 of the row
        ' as it is now, and BYTE4 and BYTE3 are fields 1 and 2 of OrigLine. So BYTE5 is the team
        ' the row now has and BYTE3 the team it had.
        CURRENT_LINE = TAGGFILE(OrigIndex) : StripToTab() : OLDTEAM = BYTE0
        StripToTab() : BYTE5 = BYTE0 : StripToTab() : BYTE7 = BYTE0 : StripToTab() : BYTE8 = BYTE0
        CURRENT_LINE = OrigLine : StripToTab() : BYTE4 = BYTE0 : StripToTab() : BYTE3 = BYTE0

        If BYTE3 = BYTE5 Then Exit Sub
        If BYTE3 = "" Then Exit Sub 											'This cope if new line with no team

        ' lineN is field 5 of OrigLine, the names. BYTEB and BYTEC are fields 6 and 7.
        StripToTab() : StripToTab() : StripToTab() : lineN = BYTE0 : StripToTab() : BYTEB = BYTE0
        StripToTab() : BYTEC = BYTE0 							     'form the key from cat, baud, compy and barcodes

        nextop = OrigIndex : lastop = OrigIndex
        ' With no names on this row, walk up through the rows directly above that carry the old
        ' team. lineN and lastop end at the topmost of them, and the walk stops at row 1.
        If lineN = "" Then    										   'FIND VACANT ROW FOR POSSIBLY DISPLACED TAG
            Do
                nextop = nextop - 1
                If nextop < 1 Then Exit Do
                CURRENT_LINE = TAGGFILE(nextop) : StripToTab() : StripToTab()
                BYTE2 = BYTE0 : StripToTab() : StripToTab() : StripToTab()
                If BYTE3 = BYTE2 Then
                    lineN = BYTE0       ' empty row
                    lastop = nextop
                    StripToTab() : BYTEB = BYTE0 : StripToTab() : BYTEC = BYTE0
                Else
                    Exit Do
                End If
            Loop
        Else
            CURRENT_LINE = TAGGFILE(nextop + 1) : StripToTab() : StripToTab()
            ' lastop differs from nextop only when the old team continues on the next row. lastop
            ' = nextop later means one row, and its whole names field is taken as a single name.
            If BYTE0 = BYTE3 Then lastop = nextop + 1
        End If
        BYTE9 = ""															'CHECK IF TEAM ALREADY OCCUPIES TARGET ROW
        Dim NAMESHOLDER As String
        Dim FOUND As Integer = 0
        If UBound(TAGGFILE) < 1 Then Exit Sub
        Dim TEMP As Integer = 0
        Dim TARGETLINE As String
        Dim STAYIN As Boolean
        For Nxt = 1 To UBound(TAGGFILE)											'first seek the ordinary line TEAM
            CURRENT_LINE = TAGGFILE(Nxt) : StripToTab() : TEAMTAG = BYTE0
            StripToTab()
            ' The first other row already carrying the new team becomes the target, and the edited
            ' row is cut back to its first four fields.
            If BYTE0 = BYTE5 And Nxt <> OrigIndex Then
                OLDTEAM = TEAMTAG : StripToTab()
                BYTE7 = BYTE0 : StripToTab() : BYTE8 = BYTE0 : StripToTab() : BYTE9 = BYTE0 : BYTEA = CURRENT_LINE
                TAGGFILE(OrigIndex) = BYTE4 & vbTab & BYTE5 & vbTab & BYTE7 & vbTab & BYTE8
                FOUND = Nxt : Exit For

            End If
            ' TEMP ends one past the last row scanned whose team number is below the new team's.
            ' Example: new team 12, teams 5 and 9 on rows 3 and 4, gives TEMP = 5.
            If Val(BYTE0) > 0 And Val(BYTE0) < Val(BYTE5) Then TEMP = Nxt + 1
        Next Nxt

        R = 1											   'now seek out plain names (The old vaccant line has left it TEAM blank)
        ' R = 0 when no other row has the new team, so TARGETLINE goes at TG instead of after it.
        If FOUND = 0 Then FOUND = OrigIndex : R = 0

        CURRENT_LINE = lineN : STAYIN = False : BYTE6 = ""
        If lineN = "" Then Exit Sub

        Do While CURRENT_LINE <> ""
            If lastop = nextop Then            								'only one single namename					
                BYTE0 = lineN
                CURRENT_LINE = ""
            Else
                StripToComma()
            End If
            If BYTE0 = "" Then Exit Do											'there have been no ordinary name lines.		
            MESSAGEACTIVE = True
            Reply = MsgBox("Team " + BYTE3 + " has these names - " + vbCrLf + lineN + vbCrLf + vbCrLf +
                      " Choose in sequence which name to remove from team " + BYTE3 + vbCrLf +
                      vbCrLf + "Do you want to remove " + BYTE0, MsgBoxStyle.YesNoCancel,
                      "CHOOSE A PERSON TO REMOVE.")
            If Reply = vbCancel Then														 'IF USER CHOOSES CANCEL ->> CANCEL OF THE WHOLE THING
                TAGGFILE(OrigIndex) = OrigLine
                ' Setting VScroll1.Value to the value it already has raises no change, so the
                ' table is redrawn directly.
                If VScroll1.Value = OrigIndex Then
                    ShowTagFile()
                Else
                    VScroll1.Value = OrigIndex
                End If
                Text1HotNumber = Text1.Text
                LastText1 = Text1.Text
                Text1.Focus() : Exit Sub
            End If

            If Reply = vbYes Then  														 'THERE IS ONLY THE ORDINARY NAMES IN THE TARGET LINE
                                                           'NOW ADD NEW NAME TO TARGET TEAM AND DELETE NAME ROWS IN THE OLD TEAM	
                NAMESHOLDER = Trim(BYTE0)														  'SO NO NEED TO MESS AROUND WITH KEY1 AND KEY2
                ' BYTE6 collects the names that stay: those declined earlier plus those not yet
                ' asked. The chosen name is left out.
                BYTE6 = BYTE6 & "," & CURRENT_LINE : STAYIN = True

                If Strings.Left(BYTE6, 1) = "," Then BYTE6 = Right(BYTE6, Len(BYTE6) - 1)         'TRASH LEADING COMMA
                If Right(BYTE6, 1) = "," Then BYTE6 = Strings.Left(BYTE6, Len(BYTE6) - 1)

                TABPOS = 3 : CURRENT_LINE = TAGGFILE(lastop)						    'retain the first actual name
                TABCOUNT() : TAGGFILE(lastop) = BYTE0 : StripToTab() : RNM = BYTE0
                StripToTab() : TAGGFILE(lastop) = TAGGFILE(lastop) & RNM & vbTab & Trim(BYTE6) & vbTab & BYTEB & vbTab & BYTEC

                MESSAGEACTIVE = True
                Reply = MsgBox("Do you want to add " & NAMESHOLDER & " to team " + BYTE5 + " ?" & vbCrLf &
                    "with these names- " + BYTE9 + vbCrLf & "", MsgBoxStyle.YesNo,
                    "ADD THIS NAME.")

                If Reply = vbYes Then
                    If BYTE9 <> "" Then
                        BYTE9 = BYTE9 + ", "  							'NUMBER is already in FILE
                        TAGGFILE(FOUND) = OLDTEAM & vbTab & BYTE5 & vbTab & BYTE7 & vbTab & BYTE8 & vbTab & BYTE9 & NAMESHOLDER & vbTab & BYTEA
                    Else
                        TAGGFILE(FOUND) = OLDTEAM & vbTab & BYTE5 & vbTab & BYTE7 & vbTab & BYTE8 & vbTab & BYTE9 & NAMESHOLDER
                    End If
                End If
                ' Only one name is moved per call.
                Exit Do
            End If
            BYTE6 = BYTE6 + "," & BYTE0
        Loop


        ' If no name was chosen, the edited row is put back as it was.
        If STAYIN = False Then
            TAGGFILE(OrigIndex) = OrigLine
            ShowTagFile()
        Else
            If BYTE9 <> "" Then									   'BYTE9 HAS NEW NAME    'build target line
                TARGETLINE = BYTE4 + vbTab + BYTE5 + vbTab + BYTE7 + vbTab + BYTE8
            Else
                                                         'NO EXTRA PERSON ON KEY LINE IS NEEDED
                TARGETLINE = TAGGFILE(FOUND)
                FOUND = TEMP
            End If

            ' Shifting up removes the row at OrigIndex, and the array keeps its size.
            For Nxt = OrigIndex To UBound(TAGGFILE) - 1								'delete row of old name and write new key rows
                TAGGFILE(Nxt) = TAGGFILE(Nxt + 1)
            Next Nxt
            ' Rows after OrigIndex moved up one, so FOUND follows them.
            If FOUND > OrigIndex Then FOUND = FOUND - 1						   'borrowed from new team hauled down and up to make way.

            ' Walk down to the last row of the target team, shift the rest down one to open a gap,
            ' and place TARGETLINE there.
            For TG = FOUND To UBound(TAGGFILE) - 1								 'firstly go down until we get past the target team
                CURRENT_LINE = TAGGFILE(TG + 1) : StripToTab() : StripToTab()
                If BYTE0 <> BYTE5 Then        										  'gone down until we are past target team
                    For Nxt = UBound(TAGGFILE) To TG + 1 Step -1
                        TAGGFILE(Nxt) = TAGGFILE(Nxt - 1)
                    Next
                    TAGGFILE(TG + R) = TARGETLINE : ShowTagFile() : Exit For
                End If
            Next TG
        End If
        ShowSave()

        SUBMESSAGE = "TeamTagNumbers.TestForNameChange"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub Timer1_Tick()
        Command5.Visibility = Windows.Visibility.Visible
        Label3.Visibility = Windows.Visibility.Hidden 'TIMER SWITCHES OFF CONCEALING RECTANGLEs IN combo1 but with late code in csv info it still repainted cats on screen
        ' The timer is one-shot and turns itself off after the first tick.
        Timer1.IsEnabled = False
    End Sub
    ' AT START- when showing tagfile with TAGDISPANO NOTHING is coming back! and the TOP tag goes to tag 1 but the vscroll value is ZERO.
    'BY THE end of the comma count, the good tagline has arrived, the vscroll and the for next index is nothing. Best figures are minimum.
    'BUT IF YOU CLICK OR PRESS ARROWS THEN IT WORKS THEREAFTER
    Private Sub Mouse_scroll(sender As Object, e As MouseWheelEventArgs) Handles Me.MouseWheel
        a1 = e.Delta
        ' Value is a Double, and rounding it keeps the one-step moves on whole rows.
        VScroll1.Value = CInt(VScroll1.Value)
        If a1 > 0 Then
            ' A positive Delta is the wheel turned away from the user and moves up. Value stays
            ' within Minimum to Maximum - 1.
            If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value = VScroll1.Value - 1 'Cause the index to go down
        Else
            If VScroll1.Value < VScroll1.Maximum - 1 Then VScroll1.Value = VScroll1.Value + 1 'Cause the index to go up
        End If
        Text5.Focus() : Text1.Focus() : ShowSave()
    End Sub

    Private Sub Text1_Keyup(sender As Object, e As KeyEventArgs) Handles Text1.KeyUp
        LastText1 = Text1.Text							   'Redundant - has been handled in Key2Ascii from preview key down signal
        Key2Ascii.KeyUpValue = e.Key
        ArrowKey()
        UpdateLine()
    End Sub

    Private Sub Text2_Keyup(sender As Object, e As KeyEventArgs) Handles Text2.KeyUp
        Key2Ascii.KeyUpValue = e.Key
        ArrowKey()
    End Sub

    Private Sub Text3_Keyup(sender As Object, e As KeyEventArgs) Handles Text3.KeyUp
        Key2Ascii.KeyUpValue = e.Key
        ArrowKey()
        List2.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Down moves one row on and Up one row back, within the same bounds as the mouse wheel.
    ''' </summary>
    Private Sub ArrowKey()
        If Key2Ascii.KeyUpValue = Key.Down Then
            If VScroll1.Value < VScroll1.Maximum - 1 Then VScroll1.Value = VScroll1.Value + 1
        ElseIf Key2Ascii.KeyUpValue = Key.Up Then
            If VScroll1.Value > VScroll1.Minimum Then VScroll1.Value = VScroll1.Value - 1
        End If
        If Key2Ascii.KeyUpValue = Key.Up Or Key2Ascii.KeyUpValue = Key.Down Then Text5.Focus() : Text1.Focus()
        ShowSave()
    End Sub

    Private Sub MnuONETagPerTeam_Click(sender As Object, e As EventArgs) Handles MnuONETagPerTeam.Click
        ONETagPerTeam()
    End Sub

    Private Sub ONETagPerTeam()

        If ERRORTRAP Then On Error Resume Next
        MnuONETagPerTeam.IsChecked = True
        MnuTWOTagsPerTeam.IsChecked = False
        MnuONETagPerPerson.IsChecked = False
        MnuDontCount.IsChecked = False
        ' DesiredCount codes: 0 no counting, 1 one tag per team, 2 two per team, 3 one tag per
        ' person.
        DesiredCount = 1
        Dim F As Integer
        F = FreeFile()
        ' OpenMode.Output replaces the whole file, so it holds only the current choice.
        ' "LiveRegistration" is written only during live registration.
        FileOpen(F, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)		   'RECORD ARRANGEMENTS IN TEXT FILE
        Print(F, "Keep Existing = TRUE" + vbCrLf)
        Print(F, "ONE optionbutton" + vbCrLf)
        If LiveRegistration = True Then Print(F, "LiveRegistration" + vbCrLf)
        FileClose(F)
        If LiveRegistration = False Then MnuTagsDirect_Click() 'OFF FOR LIVE REGISTRATION
        ExtraHeight = 59
        Me_Sizechanged()

        SUBMESSAGE = "TeamTagNumbers.ONETagPerTeam."
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuTWOTagsPerTeam_Click(sender As Object, e As EventArgs) Handles MnuTWOTagsPerTeam.Click
        TWOTagsPerTeam()
    End Sub

    Private Sub TWOTagsPerTeam()
        If ERRORTRAP Then On Error Resume Next

        MnuONETagPerTeam.IsChecked = False
        MnuTWOTagsPerTeam.IsChecked = True
        MnuONETagPerPerson.IsChecked = False
        MnuDontCount.IsChecked = False
        DesiredCount = 2

        Dim F As Integer
        F = FreeFile()
        ' Same file and layout as ONETagPerTeam, with the TWO option line.
        FileOpen(F, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)		   'RECORD ARRANGEMENTS IN TEXT FILE
        Print(F, "Keep Existing = TRUE" + vbCrLf)
        Print(F, "TWO optionbutton" + vbCrLf)
        If LiveRegistration = True Then Print(F, "LiveRegistration" + vbCrLf)
        FileClose(F)
        If LiveRegistration = False Then MnuTagsDirect_Click() 'OFF FOR LIVE REGISTRATION
        ExtraHeight = 59
        Me_Sizechanged()

        SUBMESSAGE = "TeamTagNumbers.TWOTagsPerTeam."
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuONETagPerPerson_Click(sender As Object, e As EventArgs) Handles MnuONETagPerPerson.Click
        OneTagPerPerson()
    End Sub

    Private Sub OneTagPerPerson()

        If ERRORTRAP Then On Error Resume Next
        MnuONETagPerTeam.IsChecked = False
        MnuTWOTagsPerTeam.IsChecked = False
        MnuONETagPerPerson.IsChecked = True
        MnuDontCount.IsChecked = False
        DesiredCount = 3
        Dim F As Integer
        F = FreeFile()
        ' Same file and layout as ONETagPerTeam, with the THREE option line.
        FileOpen(F, PARENTPATH & "\AutoTag_Options.txt", OpenMode.Output)		   'RECORD ARRANGEMENTS IN TEXT FILE
        Print(F, "Keep Existing = TRUE" + vbCrLf)
        Print(F, "THREE optionbutton" + vbCrLf)
        If LiveRegistration Then Print(F, "LiveRegistration" + vbCrLf)
        FileClose(F)
        If LiveRegistration = False Then MnuTagsDirect_Click() 'OFF FOR LIVE REGISTRATION
        ExtraHeight = 59
        Me_Sizechanged()

        SUBMESSAGE = "TeamTagNumbers.OneTagPerPerson."
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

    Private Sub MnuDontCount_Click(sender As Object, e As EventArgs) Handles MnuDontCount.Click
        DontCount_Click()
    End Sub

    Private Sub DontCount_Click()
        If ERRORTRAP Then On Error Resume Next

        Dim FS As String
        Dim PuncherOpTxt As String = PARENTPATH + "\AutoTag_Options.txt"
        ' Acts only when Don't Count is not already checked.
        If Not MnuDontCount.IsChecked Then
            MnuONETagPerTeam.IsChecked = False
            MnuTWOTagsPerTeam.IsChecked = False
            MnuONETagPerPerson.IsChecked = False
            MnuDontCount.IsChecked = True
            DesiredCount = 0                 'need a direct trigger of dept by variable DesiredCout

            FS = Dir(PuncherOpTxt)
            ' Once the options file is deleted, no tags-per-team choice is stored.
            If FS = "AutoTag_Options.txt" Then FileIO.FileSystem.DeleteFile(PuncherOpTxt)
            If Not LiveRegistration Then MnuTagsDirect_Click() 'Even if Tag per Team not selected in AUTOTAG OP - NEED DIRECT ENTRY VARIABLE TO CALL TAGTEAMCOUNT
        End If

        SUBMESSAGE = "TeamTagNumbers.DontCount_Click."
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
