' Date parsing, file comparison and token scanning helpers that pass data through shared module
' fields instead of parameters. StringToDate reads CURRENT_LINE and writes AUSDATE, AreFilesSame
' takes its paths from BYTE3 and BYTE4 and sets FILESARESAME, and GetNextAlphanumeric consumes
' CURRENT_LINE and leaves its token in BYTE0. MyDate is the only routine that takes an argument
' and returns its result. Callers must set the shared fields before each call and read the results
' afterwards.
Partial Module Code

Sub StringToDate()
    'from CURRENT_LINE to AUSDATE
    Dim DAY1 As Integer
    Dim MONTH1 As Integer
    Dim YEAR1 As Integer
    Dim HOUR1 As Integer
    Dim MINUTE1 As Integer
    Dim SECOND1 As Integer
    Dim PM As Boolean = False
    ' The " | n." markers appended below record which parsing branch ran, so the SUBMESSAGE built
    ' at the end shows how far parsing got.
    Dim CALLEDFROM As String = "Sub StringToDate " & CURRENT_LINE & "."
    On Error GoTo 0
    ' BYTE8 keeps the original text so CURRENT_LINE can be restored after parsing, and callers see
    ' it unchanged.
    BYTE8 = CURRENT_LINE
    Dim I As Integer
    I = InStr(CURRENT_LINE, "/")
    DAY1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
    CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I)

    I = InStr(CURRENT_LINE, "/")
    MONTH1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
    CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 0)

    I = InStr(CURRENT_LINE, " ")
    If I = 0 Then
        YEAR1 = Val(CURRENT_LINE)
        HOUR1 = 0
        MINUTE1 = 0
        SECOND1 = 0
        CALLEDFROM = CALLEDFROM & " | 1."
    Else
        YEAR1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
        CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 0)

        I = InStr(CURRENT_LINE, ":")
        If I = 0 Then
            HOUR1 = 0
            MINUTE1 = 0
            SECOND1 = 0
            CALLEDFROM = CALLEDFROM & " | 2."
        Else
            HOUR1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 0)

            I = InStr(CURRENT_LINE, ":")
            If I = 0 Then
                I = InStr(CURRENT_LINE & " ", " ")
                CURRENT_LINE = Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1) & ":0" & Microsoft.VisualBasic.Mid(CURRENT_LINE, I)
            End If
            MINUTE1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 0)

            I = InStr(CURRENT_LINE, " ")
            If I = 0 Then
                SECOND1 = Val(CURRENT_LINE)
                CALLEDFROM = CALLEDFROM & " | 3."
            Else
                CALLEDFROM = CALLEDFROM & " | 4."
                SECOND1 = Val(Microsoft.VisualBasic.Left(CURRENT_LINE, I - 1))
                CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - I - 0)

                ' Only the first letter of the suffix counts. 12 AM becomes hour 0 here, while PM
                ' adds 12 hours after construction except at 12, so "5/3/2021 2:07 PM" yields
                ' 14:07:00.
                If UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 1)) = "P" Then PM = True
                If UCase(Microsoft.VisualBasic.Left(CURRENT_LINE, 1)) = "A" And HOUR1 = 12 Then HOUR1 = 0
            End If
        End If
    End If
    CALLEDFROM = CALLEDFROM & " | 5."
    ' DateTime throws for impossible parts, such as day 31 with month 4.
    AUSDATE = New DateTime(YEAR1, MONTH1, DAY1, HOUR1, MINUTE1, SECOND1)
    If PM And HOUR1 <> 12 Then AUSDATE = DateAdd(DateInterval.Hour, 12, AUSDATE)
    CURRENT_LINE = BYTE8


    SUBMESSAGE = "Code.StringToDate" & CALLEDFROM
    If Err.Number <> 0 Then ADDtoLOG()

End Sub

Sub AreFilesSame()
    'RETURNS
    '        FILESARESAME = true 
    '        FILESARESAME = False
    FILESARESAME = False

    ' Index 0 of each array stays an empty placeholder, so line n of a file sits at index n.
    ReDim File1(0)
    ReDim File2(0)

    ' If either file is missing, FILESARESAME stays False and both arrays hold only the
    ' placeholder.
    If FileIO.FileSystem.FileExists(BYTE3) = False Then Exit Sub
    If FileIO.FileSystem.FileExists(BYTE4) = False Then Exit Sub

    ' ****************************************
    '              READ FILE1
    ' ****************************************

    Dim INFILE1 As Integer
    INFILE1 = FreeFile()
    FileOpen(INFILE1, BYTE3, OpenMode.Input)

    Dim i As Integer
    Dim CURRENT_LINE1 As String
    Do While Not EOF(INFILE1)
        CURRENT_LINE1 = LineInput(INFILE1)
        ReDim Preserve File1(UBound(File1) + 1)
        File1(UBound(File1)) = CURRENT_LINE1
    Loop
    FileClose(INFILE1)

    ' ****************************************
    '              READ FILE2
    ' ****************************************

    Dim INFILE2 As Integer
    INFILE2 = FreeFile()
    FileOpen(INFILE2, BYTE4, OpenMode.Input)

    Dim CURRENT_LINE2 As String
    Do While Not EOF(INFILE2)
        CURRENT_LINE2 = LineInput(INFILE2)
        ReDim Preserve File2(UBound(File2) + 1)
        File2(UBound(File2)) = CURRENT_LINE2
    Loop
    FileClose(INFILE2)

    ' ****************************************
    '              TEST IF SAME 
    ' ****************************************
    If UBound(File1) <> UBound(File2) Then Exit Sub
    For i = 1 To UBound(File1)
        If File1(i) <> File2(i) Then Exit Sub
    Next

    FILESARESAME = True

End Sub

Public Function MyDate(textIn As String) As DateTime
    SUBMESSAGE = "MyDate " & textIn & "."
    If ERRORTRAP Then On Error GoTo 0
    Dim VALID_COMPARE As Boolean = True
    Dim VALID_RESULT As Boolean = True
    Dim VALID_LENGTH As Boolean = True
    Dim VALID_CHARS As Boolean = True

    ' Text that IsDate rejects returns Nothing, which is the default DateTime at midnight of
    ' 1/1/0001.
    If Not IsDate(textIn) Then Return Nothing

    Dim DATE0 As Date
    Dim TIME7 As Date
    Dim DATETIME1 As Date
    DATE0 = DateValue(textIn)
    Dim HOUR8, MINUTE9, SECOND10 As Integer
    HOUR8 = DateAndTime.Hour(textIn)
    MINUTE9 = DateAndTime.Minute(textIn)
    SECOND10 = DateAndTime.Second(textIn)
    ' The result is rebuilt as the date part plus the time in seconds. For "3/4/2020 1:02:03",
    ' 1*3600+2*60+3 = 3723 seconds are added.
    DATETIME1 = DateAdd(DateInterval.Second, HOUR8 * 3600 + MINUTE9 * 60 + SECOND10, DATE0)

    MyDate = DATETIME1
    If Err.Number <> 0 Then ADDtoLOG()
End Function

''' <summary>
''' Skips leading characters that IsCharNumber and IsCharLetter both reject, then moves the
''' following run of accepted characters into BYTE0. For "  ab1, c", BYTE0 becomes "ab1" and
''' CURRENT_LINE becomes ", c". Empty or all-delimiter input leaves BYTE0 empty.
''' </summary>
Public Sub GetNextAlphanumeric()
    BYTE0 = ""
    If Len(CURRENT_LINE) = 0 Then Exit Sub
    Dim TESTCHAR As String

    Do
        TESTCHAR = Microsoft.VisualBasic.Left(CURRENT_LINE, 1)
        If IsCharNumber(TESTCHAR) = False And IsCharLetter(TESTCHAR) = False Then
            CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        Else
            Exit Do
        End If
        If Len(CURRENT_LINE) = 0 Then Exit Sub
    Loop

    Dim TCHR As String
    Do
        TCHR = Microsoft.VisualBasic.Left(CURRENT_LINE, 1)
        BYTE0 = BYTE0 + TCHR
        CURRENT_LINE = Microsoft.VisualBasic.Right(CURRENT_LINE, Len(CURRENT_LINE) - 1)
        If Len(CURRENT_LINE) = 0 Then Exit Do
        TESTCHAR = Microsoft.VisualBasic.Left(CURRENT_LINE, 1)
    Loop Until Not IsCharNumber(TESTCHAR) And Not IsCharLetter(TESTCHAR)

End Sub

End Module
