' Shows a list of text lines and lets the user pick one. On load, List1 and the ListItems array
' are filled from one of three sources: the lines of a text file, the file names in a folder, or
' the entries of CHOOSESOURCE. Typing in Text9 selects the matching lines and moves them to the
' top, and SORT orders lines by their leading number and can be undone. Clicking a line sets
' CHOSENLINE, while double-click or OK calls CallingForm.LineChosen and closes the window. Cancel
' clears CHOSENLINE before closing.
Imports System.Windows
Imports System.Windows.Controls

Public Class LinePick
   ' repository = object (form)
   Public CallingForm As Object
   ''' <summary>
   ''' Holds the loaded lines in their original order from index 1, with element 0 unused, so that
   ''' SORT can be undone.
   ''' </summary>
   Private ListItems() As String
   ''' <summary>
   ''' Records the window size once loading is done; resizing shifts the controls by the difference
   ''' from these values.
   ''' </summary>
   Private FirstHeight, FirstWidth As Double
   ''' <summary>
   ''' Stays False until load has recorded FirstHeight and FirstWidth, so SizeChanged events before
   ''' then do nothing.
   ''' </summary>
   Private FormJustLoaded As Boolean

   Private Sub List1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
      List1_Resize()
   End Sub

   ''' <summary>
   ''' For example, if the window grows 40 taller, the buttons' top margins become 40, and OK moves
   ''' right by half of any growth in width. On Error Resume Next lets the later assignments run
   ''' even if one of them fails.
   ''' </summary>
   Private Sub List1_Resize()
      If FormJustLoaded = False Then Return
      On Error Resume Next

      List1.Width = Me.Width - 67
      List1.Height = Me.Height - 176
      Label1.Width = Me.Width - 28
      Frame2.Margin = New Thickness(0, Me.Height - FirstHeight, 0, 0)
      SORTbutton.Margin = New Thickness(0, Me.Height - FirstHeight, 0, 0)
      OKButton.Margin = New Thickness((Me.Width - FirstWidth) / 2, Me.Height - FirstHeight, 0, 0)
      CancelMe.Margin = New Thickness(Me.Width - FirstWidth, Me.Height - FirstHeight, 0, 0)
   End Sub


   Private Sub SortButton_clicked() Handles SORTbutton.Click
      List1_Sort()
   End Sub

   ''' <summary>
   ''' Works as a toggle. When the button reads "Undo SORT", the list is rebuilt from ListItems in
   ''' its original order. Otherwise the list is rebuilt in ascending order of leading number.
   ''' </summary>
   Private Sub List1_Sort()
      If ERRORTRAP = True Then On Error Resume Next
      List1.Items.Clear()

      Dim I, POSITION, X1, X2, MIDDLE, NUMBERED As Integer
      Dim TEMP5 As String
      Dim BYTES8 As String
      Dim TEMP3 As Long

      If SORTbutton.Content = "Undo SORT" Then 'if already sorted then unsort
         For I = 1 To UBound(ListItems)
            BYTES8 = ListItems(I)
            List1.Items.Add(BYTES8)
         Next
         SORTbutton.Content = "SORT"
         Return
      Else
         SORTbutton.Content = "Undo SORT"
      End If

      ' The lines with a number are kept in positions 0 to NUMBERED-1. Lines without a number are
      ' appended after them, in their original order.
      For I = 1 To UBound(ListItems)
         BYTES8 = ListItems(I)
         ' Val reads only a leading number: "123 Smith" gives 123, and "Smith" or "0 x" gives 0.
         TEMP3 = Val(BYTES8) 'sort by REGO number or RACE number
         POSITION = List1.Items.Count

         If TEMP3 = 0 Then
            List1.Items.Add(BYTES8)
            Continue For
         End If

         X1 = 0
         X2 = NUMBERED
         ' This binary search looks among the numbered lines already placed. For example,
         ' inserting 7 into 5,9: MIDDLE=1 holds 9, so X2=1. Then MIDDLE=0 holds 5, so X1=1, and 7
         ' is inserted at 1.
         Do Until X1 >= X2
            MIDDLE = Fix((X1 + X2) / 2)
            TEMP5 = List1.Items(MIDDLE)
            Dim TEMP4 As Long = Val(TEMP5)
            If TEMP4 >= TEMP3 Then X2 = MIDDLE 'cuts upper end of range
            If TEMP4 <= TEMP3 Then
               If X1 = MIDDLE Then
                  X1 = X1 + 1
               Else
                  X1 = MIDDLE
               End If
            End If
         Loop

         If X1 >= X2 Then
            List1.Items.Insert(X1, BYTES8)
         Else
            List1.Items.Insert(X1, BYTES8)
         End If
         NUMBERED = NUMBERED + 1

      Next

      SUBMESSAGE = "LinePick.List1_Sort"
      If Err.Number <> 0 Then ADDtoLOG()

   End Sub

   ''' <summary>
   ''' Moves the lines currently selected in List1 to the top, keeping the relative order within
   ''' each group. Lines are matched by text, so if one copy of a duplicate line is selected, every
   ''' copy counts as selected.
   ''' </summary>
   Private Sub List1_SortSelected()
      If ERRORTRAP = True Then On Error Resume Next

      SORTbutton.Content = "Undo SORT"

      Dim I, J, K As Integer
      Dim XL As String
      Dim TEMP As String
      Dim ITEMS2(), ITSELECTED() As String
      ReDim ITSELECTED(0)
      ReDim ITEMS2(0)

      J = 0 'J used to count number of selected items
      For I = 0 To List1.Items.Count - 1
         XL = List1.Items(I).ToString
         TEMP = ""
         Dim ITSL As Boolean = False
         For K = 0 To List1.SelectedItems.Count - 1
            TEMP = List1.SelectedItems(K).ToString
            If TEMP = XL Then ITSL = True
         Next
         If ITSL = True Then
            ReDim Preserve ITSELECTED(UBound(ITSELECTED) + 1)
            ITSELECTED(UBound(ITSELECTED)) = XL
            J = J + 1
         Else
            ReDim Preserve ITEMS2(UBound(ITEMS2) + 1)
            ITEMS2(UBound(ITEMS2)) = XL
         End If
      Next

      If J > 0 Then
         ' For example, with 3 unselected lines and J=2, the array grows to 5. Entries 3 to 5 take
         ' old entries 1 to 3, and slots 1 and 2 get the selected lines.
         ReDim Preserve ITEMS2(UBound(ITEMS2) + J) 'redimension items 2 so there's room for J items
         'shift upper items up J
         For I = UBound(ITEMS2) To J + 1 Step -1
            ITEMS2(I) = ITEMS2(I - J)
         Next
         'put selected items in blank spots
         For I = 1 To J
            ITEMS2(I) = ITSELECTED(I)
         Next
      End If
      List1.Items.Clear()
      For I = 1 To UBound(ITEMS2)
         BYTE8 = ITEMS2(I)
         List1.Items.Add(ITEMS2(I))
      Next
      ' After a filter, this selects the first match, if any line matched.
      List1.SelectedIndex = 0
      SUBMESSAGE = "LinePick.List1_SortSelected"
      If Err.Number <> 0 Then ADDtoLOG()

   End Sub

   Private Sub LineClicked() Handles List1.PreviewMouseUp
      LineSelected()
   End Sub

   ''' <summary>
   ''' Sets CHOSENLINE to the first selected line, or to "" when nothing is selected.
   ''' </summary>
   Private Sub LineSelected()

      If ERRORTRAP = True Then On Error Resume Next


      CHOSENLINE = ""
      If List1.SelectedItems.Count > 0 Then CHOSENLINE = List1.SelectedItems(0).ToString

      SUBMESSAGE = "LinePick.LineSelected"
      If Err.Number <> 0 Then ADDtoLOG()


   End Sub

   ''' <summary>
   ''' A blank selection does nothing. If LineChosen throws, the window still closes.
   ''' </summary>
   Private Sub LineDouble() Handles List1.PreviewMouseDoubleClick
      Try
         LineSelected()
         If CHOSENLINE = "" Then Exit Sub
         CallingForm.LineChosen()
         Close()
      Catch ex As Exception
         Close()
      End Try


   End Sub


   Private Sub Text9_ChangeHandler() Handles Text9.TextChanged
      Text9_Change()
   End Sub

   ''' <summary>
   ''' Switches to multiple selection so that every line containing the typed text, ignoring case,
   ''' can be selected. The matches are then moved to the top and single selection is restored. For
   ''' example, typing "ab" over "x","Cab","ab1" gives "Cab","ab1","x". Empty text selects nothing,
   ''' so the order stays the same.
   ''' </summary>
   Private Sub Text9_Change()
      If ERRORTRAP = True Then On Error Resume Next
      Dim I As Integer
      Dim RANKED_LINE As String

      List1.SelectionMode = SelectionMode.Multiple
      List1.SelectedItems.Clear()
      For I = 0 To List1.Items.Count - 1
         RANKED_LINE = List1.Items(I).ToString


         If Text9.Text <> "" Then
            If InStr(RANKED_LINE, Text9.Text, CompareMethod.Text) <> 0 Then _
                               List1.SelectedItems.Add(List1.Items(I))
            InStr(1, RANKED_LINE, "_", CompareMethod.Text)

         End If

      Next


      List1_SortSelected()
      List1.SelectionMode = SelectionMode.Single

      SUBMESSAGE = "LinePick.Text9_Change"
      If Err.Number <> 0 Then ADDtoLOG()

   End Sub

   ''' <summary>
   ''' CHOOSESOURCE is read from index 1. An upper bound below 2 means a single path: a path
   ''' containing ".txt" is read line by line, and any other path is listed as a folder. The window
   ''' closes if CHOOSESOURCE is Nothing or the path does not exist.
   ''' </summary>
   Private Sub LinePick_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Loaded


      If ERRORTRAP = True Then On Error Resume Next
      Dim DIRLINE As Boolean = False
      Dim LINE2 As String
      Dim I, FILENO, POSITION As Integer
      Dim LINE As String


      ReDim ListItems(0)

      CHOSENLINE = ""
      If CHOOSESOURCE Is Nothing Then
         Close()
         Return
      End If

      ReDim ListItems(0)
      If UBound(CHOOSESOURCE) < 2 Then 'a single filename sent
         LINE = CHOOSESOURCE(1)
         If InStr(LINE, ".txt") <> 0 Then
            DIRLINE = My.Computer.FileSystem.FileExists(LINE)
            If DIRLINE = False Then
               Me.Close()
               Return
            End If
            FILENO = FreeFile()
            FileOpen(FILENO, LINE, OpenMode.Input)
            Do Until EOF(FILENO)
               LINE = LineInput(FILENO)
               List1.Items.Add(LINE)
               ReDim Preserve ListItems(UBound(ListItems) + 1)
               ListItems(UBound(ListItems)) = LINE
            Loop
            FileClose(FILENO)
         Else ' its a file of FILES
            DIRLINE = My.Computer.FileSystem.DirectoryExists(LINE)
            If DIRLINE = False Then
               Me.Close()
               Return
            End If
            For Each foundFile As String In System.IO.Directory.GetFiles(LINE)
               LINE2 = foundFile
               ' Keeps only the text after the last backslash; for example "dir\a.csv" becomes
               ' "a.csv".
               POSITION = InStrRev(foundFile, "\")
               Dim LINE3 As String = Right(foundFile, Len(foundFile) - POSITION)
               List1.Items.Add(LINE3)
               ReDim Preserve ListItems(UBound(ListItems) + 1)
               ListItems(UBound(ListItems)) = LINE3
            Next
         End If
      Else     ' a list of items sent
         For I = 1 To UBound(CHOOSESOURCE)
            LINE = CHOOSESOURCE(I)
            List1.Items.Add(LINE)
            ReDim Preserve ListItems(UBound(ListItems) + 1)
            ListItems(UBound(ListItems)) = LINE
         Next
      End If

      ' The sizes are recorded only after the list is filled. FormJustLoaded is set last, so
      ' resize handling starts only once these baselines exist.
      FirstHeight = Me.Height
      FirstWidth = Me.Width
      FormJustLoaded = True

      SUBMESSAGE = "LinePick.LinePick_Load"
      If Err.Number <> 0 Then ADDtoLOG()


   End Sub

   ''' <summary>
   ''' Unlike double-click, OK calls LineChosen even when no line is selected, with CHOSENLINE left
   ''' as "".
   ''' </summary>
   Private Sub OKButton_Click(sender As Object, e As System.EventArgs) Handles OKButton.Click
      LineSelected()
      CallingForm.LineChosen()
      Close()
   End Sub

   Private Sub CancelButton_Click(sender As Object, e As System.EventArgs) Handles CancelMe.Click
      CHOSENLINE = ""
      Close()
   End Sub

   Private Sub LinePick_Activated() Handles Me.Activated
      ' The Static counter makes focus move to Text9 only on the first activation, not each time
      ' the window is reactivated.
      Static ITCOUNT As Integer = 0
      If ITCOUNT <> 0 Then Return
      ITCOUNT = 1
      Text9.Focus()
   End Sub

End Class
