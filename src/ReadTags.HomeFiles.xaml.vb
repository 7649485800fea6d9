Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private Sub WriteRamAndFile()
        'used in ReScoreTag to save corrected punching times
        'get existing files containing tags
        Dim NETCOURSEPATH As String
        Dim I2, J2, P1, P2 As Integer
        Dim FOUNDFILENAME As Boolean

        ' With ERRORTRAP set, failing steps are skipped and the first error is logged at the end.
        If ERRORTRAP Then On Error Resume Next
        NETCOURSEPATH = ""
        BYTE7 = CONDENSED & ".txt"        'shortfilename to write
        P1 = InStr(THISFILENAME, "\", vbTextCompare)     'where the marker is in a short name (2093.txt)
        BYTE5 = ""
        ' The course name is the text before the first backslash, e.g. "Course1\2093.txt" gives
        ' "Course1". With no backslash it stays empty.
        If P1 <> 0 Then BYTE5 = Strings.Left(THISFILENAME, P1 - 1) 'present coursename
        BYTEB = FileIO.FileSystem.GetFileInfo(THISFILENAME).LastWriteTime.ToString 'present lastsavedtime
        If InStr(THISFILENAME, "ScoredTags\", vbTextCompare) <> 0 Then
            'is a save to "ScoredTags"
            I2 = 0
            BYTE7 = CONDENSED & ".txt"        'shortfilename to write
            FOUNDFILENAME = False
            ' Slot 0 of SavedScored is never checked, so a match index I2 of 0 always means "not
            ' found".
            For J2 = 1 To UBound(SavedScored)      'check every file in memory
                BYTE8 = SavedScored(J2).FileName 'saved filename
                BYTE9 = SavedScored(J2).FileTime 'saved lastsavedtime
                If BYTE8 = BYTE7 And BYTE9 = BYTEB Then 'found a match
                    I2 = J2                       'point to the match slot
                    If UBound(PrintTagLines) - 1 <> UBound(SavedScored(J2).FileLines) Then Exit For 'different numbers of punches in file
                    For P2 = 1 To UBound(SavedScored(J2).FileLines)
                        BYTE9 = SavedScored(J2).FileLines(P2)
                        BYTEA = PrintTagLines(P2)
                        ' Leaving here keeps FOUNDFILENAME False but I2 on the matching slot, so
                        ' the file is rewritten and its slot refreshed.
                        If BYTE9 <> BYTEA Then GoTo ENDJ2     'at least one different line
                    Next P2
                    FOUNDFILENAME = True
                End If 'timename and filename don't match
            Next J2
ENDJ2:
            ' The write is skipped only when name, time and every line match and the file is still
            ' on disk.
            If FOUNDFILENAME Then 'a match is already there
                If My.Computer.FileSystem.FileExists(THISFILENAME) Then
                    Exit Sub
                End If
            End If
        Else
            'not a save to "ScoredTags"
            P1 = InStr(THISFILENAME, "\", vbTextCompare)     'where the marker is in a short name (2093.txt)
            If P1 = 0 Then 'don't know what the filename is
            Else
                NETCOURSEPATH = Strings.Left(THISFILENAME, P1 - 1)   'coursename
                I2 = 0
                FOUNDFILENAME = False
                For J2 = 1 To UBound(SavedCourse)                 'check every file in memory
                    BYTE8 = SavedCourse(J2).FileName         'saved filename
                    BYTE6 = SavedCourse(J2).FileCourse       'saved coursename
                    BYTE9 = SavedCourse(J2).FileTime         'saved lastsavedtime
                    If BYTE8 = BYTE7 And BYTE5 = BYTE6 And BYTE9 = BYTEB Then 'found a match
                        I2 = J2
                        If UBound(PrintTagLines) - 1 <> UBound(SavedCourse(J2).FileLines) Then Exit For 'different numbers of punches in file
                        For P2 = 1 To UBound(SavedCourse(J2).FileLines)
                            BYTE9 = SavedCourse(J2).FileLines(P2)
                            BYTEA = PrintTagLines(P2)
                            If BYTE9 <> BYTEA Then GoTo ENDJ1     'at least one different line
                        Next P2
                        FOUNDFILENAME = True
                    End If 'timename and filename don't match
                Next J2
ENDJ1:
                If FOUNDFILENAME Then 'a match is already there
                    If My.Computer.FileSystem.FileExists(THISFILENAME) Then
                        Exit Sub
                    Else 'file is missing, write a new one
                        'fall through to write file and ram
                    End If
                Else 'nomatch, write a new file
                    '    fall through to write file and ram
                End If
            End If
        End If
        BYTE8 = FileIO.FileSystem.GetFileInfo(THISFILENAME).LastWriteTime.ToString 'present lastsavedtime

        WRITEFILENUMBER = FreeFile()                 'prepare to save
        ' Output mode replaces any existing file.
        FileOpen(WRITEFILENUMBER, PARENTPATH & "\" & THISFILENAME, OpenMode.Output)
        ' The last element of PrintTagLines is never written or stored.
        For I = 1 To UBound(PrintTagLines) - 1
            Print(WRITEFILENUMBER, PrintTagLines(I) & vbCrLf)
        Next I
        FileClose(WRITEFILENUMBER)             'now save this corrected data in the saved data structures
        BYTE9 = FileIO.FileSystem.GetFileInfo(THISFILENAME).LastWriteTime.ToString 'present lastsavedtime
        ' NETCOURSEPATH is also empty when the name has no backslash, so such files are stored in
        ' SavedScored too.
        If NETCOURSEPATH = "" Then                          'it's a "ScoredTags file"
            If I2 = 0 Then
                ' No matching slot was found, so a new one is added at the end.
                ReDim Preserve SavedScored(UBound(SavedScored) + 1)
                I2 = UBound(SavedScored)
            End If
            ' ReDim without Preserve drops the old lines. Index 0 stays empty so the lines sit at
            ' 1..n, the range the compare loops read.
            ReDim SavedScored(I2).FileLines(0)
            SavedScored(I2).FileName = CONDENSED & ".txt"       'filename is same everywhere
            ' BYTE8 is the file time before the write and BYTE9 after it. When they are equal, a
            ' fixed time is stored, which will not match the file's real time on the next call, so
            ' that call writes again.
            If BYTE8 = BYTE9 Then   'added cause freshly saved files have the same lastsaved time
                SavedScored(I2).FileTime = "1/01/1900 11:00:00 AM"
            Else
                SavedScored(I2).FileTime = BYTE9
            End If
            SavedScored(I2).FileCourse = BYTE5
            For J = 1 To UBound(PrintTagLines) - 1
                BYTE8 = PrintTagLines(J)                          'BYTE8,BYTE9 is "filename space space time space space number space(s) code number"
                ReDim Preserve SavedScored(I2).FileLines(UBound(SavedScored(I2).FileLines) + 1)                                         'add the line in 
                SavedScored(I2).FileLines(UBound(SavedScored(I2).FileLines)) = BYTE8
            Next J
        Else   'it's in a course folder
            If I2 = 0 Then
                ReDim Preserve SavedCourse(UBound(SavedCourse) + 1)
                I2 = UBound(SavedCourse)
            End If
            ReDim SavedCourse(I2).FileLines(0)
            SavedCourse(I2).FileName = CONDENSED & ".txt"       'filename is same everywhere
            ' When the new time equals the stored one, the time is blanked, so the next lookup
            ' cannot match this slot and the file is rewritten.
            If SavedCourse(I2).FileTime = BYTE9 Then
                SavedCourse(I2).FileTime = ""
            Else
                SavedCourse(I2).FileTime = BYTE9
            End If
            SavedCourse(I2).FileCourse = BYTE5          'coursename
            For J = 1 To UBound(PrintTagLines) - 1
                BYTE8 = PrintTagLines(J)                          'BYTE8,BYTE9 is "filename space space time space space number space(s) code number"
                ReDim Preserve SavedCourse(I2).FileLines(UBound(SavedCourse(I2).FileLines) + 1)                                         'add the line in 
                SavedCourse(I2).FileLines(UBound(SavedCourse(I2).FileLines)) = BYTE8
            Next J
        End If
        SUBMESSAGE = "ReadTags.WriteRamAndFile"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
    End Sub
    Private Sub ShowHomeFiles()
        'used to correct software
        Dim I, J, MAXFILE As Integer
        Dim WHICHFILE, BYTE4, BYTEC, BYTED, BYTE9, BYTEA As Object
        If ERRORTRAP Then On Error Resume Next
        'if a local file name is being used, find all the files in updates and offer the option to change
        For I = 1 To UBound(HomeFiles)
            WHICHFILE = HomeFiles(I).FileName
            BYTE4 = HomeFiles(I).CompName
            BYTEC = HomeFiles(I).SiteNumber      'HOME folder
            BYTED = HomeFiles(I).COURSENUM  'COURSE folder
            MAXFILE = UBound(HomeFiles(I).FilesOnNet)
            For J = 1 To MAXFILE - 0
                BYTEE = HomeFiles(I).FilesOnNet(J).ShortPath
                BYTEF = HomeFiles(I).FilesOnNet(J).NetPath

                BYTE9 = HomeFiles(I).FilesOnNet(J).name
                BYTEA = HomeFiles(I).FilesOnNet(J).time
            Next J
        Next I
        SUBMESSAGE = "ReadTags.ShowHomeFiles"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
    End Sub
    Private Sub ShowLocalFiles()
        'used to compare filenames in ScoredTags\Filename
        Dim I As Integer
        Dim BYTE7, BYTE8 As String
        If ERRORTRAP Then On Error Resume Next
        'if a local or home file name is being used, find all the files in updates and offer the option to change
        For I = 1 To UBound(LocalFiles, 2)
            BYTE7 = LocalFiles(0, I)
            BYTE8 = LocalFiles(1, I)
        Next I
        SUBMESSAGE = "ReadTags.ShowLocalFiles"
        If Err.Number <> 0 Then ADDtoLOG()
        Exit Sub
    End Sub

    Private Sub MnuDaylight_Click(sender As Object, e As EventArgs) Handles MnuDaylight.Click
        Dim win As Window
        ' Any open daylight window is closed first, so only one is shown.
        For Each win In System.Windows.Application.Current.Windows
            If win.Name = "WPFDaylight" Then win.Close()
        Next
        Dim NewDaylightForm As New Daylight
        NewDaylightForm.Show()
    End Sub
    Public Sub ReturnFromSubstitute()
        ' Command7_Click is rerun only when SUBSTITUTELISTPOINTER is nonzero.
        If SUBSTITUTELISTPOINTER <> 0 Then
            Command7_Click()
        End If
    End Sub
    Private Sub Timer8_Tick()
        'a "simultags" file has arrived from the net, so...
        If ERRORTRAP Then On Error Resume Next
        Dim NETSIMULTAGPATH, NETRAWTAGPATH, LONGFILE, SIMULFILE As String
        Dim WINNEWtoHOMEEXISTS As Boolean
        Dim SimulFiles As Array
        Dim P1 As Integer
        NETSIMULTAGPATH = PARENTPATH & "\SimulTags"
        NETRAWTAGPATH = PARENTPATH & "\RawTags"
        WINNEWtoHOMEEXISTS = My.Computer.FileSystem.DirectoryExists(NETSIMULTAGPATH)
        ' Nothing happens until the SimulTags folder exists. RawTags is created on demand.
        If WINNEWtoHOMEEXISTS = False Then Exit Sub
        WINNEWtoHOMEEXISTS = My.Computer.FileSystem.DirectoryExists(NETRAWTAGPATH)
        If WINNEWtoHOMEEXISTS = False Then FileIO.FileSystem.CreateDirectory(NETRAWTAGPATH)
        SimulFiles = System.IO.Directory.GetFiles(NETSIMULTAGPATH)
        LONGFILE = ""
        For Each SIMULFILE In SimulFiles
            ' The match is case-insensitive, and only the first matching file is handled per tick.
            ' Others wait for later ticks.
            If InStr(1, UCase(SIMULFILE), ".RAW") <> 0 Then
                LONGFILE = SIMULFILE
                Exit For
            End If
        Next
        If LONGFILE = "" Then Exit Sub
        P1 = InStrRev(LONGFILE, "\")
        ' Keeps the text after the last backslash, e.g. "C:\Event\SimulTags\2093.raw" gives
        ' "2093.raw".
        ShortFile = Right(LONGFILE, Len(LONGFILE) - P1)
        Dim NEWRAWFILE As String = NETRAWTAGPATH & "\" & ShortFile
        SimulFiles = System.IO.Directory.GetFiles(NETRAWTAGPATH)
        For Each SIMULFILE In SimulFiles
            P1 = InStrRev(SIMULFILE, "\")
            Dim OLDRAWFILE As String = Right(SIMULFILE, Len(SIMULFILE) - P1)
            ' The comparison ignores case. The old file is removed first because CopyFile without
            ' overwrite fails when the target exists. Its attributes are reset so a read-only copy
            ' can still be deleted.
            If UCase(OLDRAWFILE) = UCase(ShortFile) Then   'delete the old rawtag file of the same name
                File.SetAttributes(SIMULFILE, FileAttributes.Normal)
                FileIO.FileSystem.DeleteFile(SIMULFILE)    'dont want to double up files
                Exit For
            End If
        Next

        FileIO.FileSystem.CopyFile(LONGFILE, NEWRAWFILE)        'put the rawfile into the rawtags directory Ready to score
        ' The source is deleted only after the copy, so the file leaves SimulTags once it is in
        ' RawTags.
        If Err.Number = 0 Then FileIO.FileSystem.DeleteFile(LONGFILE)
        ' The timer is off while scoring runs and is turned back on at the end of ScoreSimulTag,
        ' so ticks cannot start a second scoring run in between.
        Timer8.IsEnabled = False
        ScoreSimulTag()
        SUBMESSAGE = "ReadTags.Timer8_Tick"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub
    Private Sub ScoreSimulTag()
        'as for menutagdownload_click
        'called only from timer8 == new file has arrived in SimulTags from the net
        'get the data from the file 
        'score the data
        'write the data
        If ERRORTRAP Then On Error Resume Next
        Dim MYFILE As String
        LoadList1()             'loads all the raw tag names to List1
        ComboON = False
        ' The comparison here is case-sensitive. If no item matches, nothing is scored, but Timer8
        ' is still re-enabled.
        For N = 0 To List1.Items.Count - 1 'find the index in List1 for the shortfilename
            MYFILE = List1.Items(N).ToString
            If MYFILE = ShortFile Then
                ' The item is selected before ReScoreTag, SaveScoredTag and ComboDoSummaryFiles
                ' run, in that order.
                List1.SelectedItems.Add(List1.Items(N))
                ReScoreTag()
                SaveScoredTag()
                ComboDoSummaryFiles()
                Timer6.IsEnabled = True
                Timer6.Start()
                Exit For
            End If
        Next
        'timer8's function is to continue to score while each simultag arrives
        Timer8.IsEnabled = True
        SUBMESSAGE = "ReadTags.ScoreSimulTag"
        If Err.Number <> 0 Then ADDtoLOG()
    End Sub

End Class
