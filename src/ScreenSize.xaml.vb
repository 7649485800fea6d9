' Keeps this window at the shape of a 360 by 300 area plus a 30 unit title strip, scaled by the
' shared SCREENMAG, and lets the user choose a new magnification. Loading sets the base size and
' ratio, then turns on the size handler. Accepting a value checks it, saves it to
' Screen_Options.txt, updates SCREENMAG and calls back into ROGAINE_ID before closing.
Option Strict Off
Option Explicit On

Public Class ScreenSize

    Dim MyRatio As Double
    Dim TitleHeight As Double
    Dim FormJustLoaded As Boolean

    Public Sub Me_Sizechanged() Handles Me.SizeChanged
        If FormJustLoaded Then
            ' Runs only after Form_Load has set MyRatio, so height follows width. With SCREENMAG
            ' 1.5, Width 540 gives Height (300 / 360) * 540 + 30 = 480.
            Height = MyRatio * Width + TitleHeight
        End If
    End Sub
    Private Sub Form_LoadHandler() Handles Me.Loaded

        Form_Load()
    End Sub
    Private Sub Form_Load()

        Const FORMHEIGHT As Double = 300
        Const FORMWIDTH As Double = 360
        TitleHeight = 30

        Height = FORMHEIGHT + TitleHeight
        Width = FORMWIDTH
        ' 300 / 360, about 0.833.
        MyRatio = FORMHEIGHT / FORMWIDTH
        ' The flag must be set before the width changes, or the size handler would skip the height
        ' update.
        FormJustLoaded = True
        Width *= SCREENMAG
        ' Called directly because with SCREENMAG 1 the width does not change and no SizeChanged
        ' event fires.
        Me_Sizechanged()
        Me.Text1.Focus()
    End Sub

    Private Sub AcceptValue() Handles Command1.Click

        Dim K As Double
        Dim MAXWIDTH As Double

        ' Largest factor at which 415 units per step plus a 90 margin fits the working area, for
        ' example (1920 - 90) / 415 gives about 4.41.
        MAXWIDTH = (My.Computer.Screen.WorkingArea.Width - 90) / 415
        ' Text that is not numeric becomes 0, so it takes the invalid number branch.
        If IsNumeric(Text1.Text) Then
            K = CDbl(Text1.Text)
        Else
            K = 0
        End If
        If K = 0 Then
            'not an acceptable value for a factor
            reply = MsgBox("Your entry of " & Text1.Text & " is not a valid number." & vbNewLine & "Try entering a numeric value", MsgBoxStyle.Exclamation, "WARNING")
            Exit Sub
        ElseIf K > MAXWIDTH Then
            'not an acceptable value for a factor
            reply = MsgBox("Your factor of " & Text1.Text & " is too high. Your home screen will not fit." & vbNewLine & "CLick 'OK' if you really want this value, or 'Cancel' to try another value.", MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, "WARNING")
            If reply = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        ElseIf K < 0.5 And K >= 0.2 Then
            'not an acceptable value for a factor
            reply = MsgBox("Your factor of " & Text1.Text & " is quite low. Do you really want this?" & vbNewLine & "CLick 'OK' if you really want this value, or 'Cancel' to try another value.", MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, "WARNING")
            If reply = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        ElseIf K < 0.2 Then
            'not an acceptable value for a factor
            reply = MsgBox("Your factor of " & Text1.Text & " is too low." & vbNewLine & "Try entering a higher value", MsgBoxStyle.Exclamation, "WARNING")
            Exit Sub
        End If
        Dim OptionsPath As String = PARENTPATH & "\Screen_Options.txt"
        Dim FreeFileNumber As Integer = FreeFile()
        ' Output mode replaces any earlier contents of the options file.
        FileOpen(FreeFileNumber, OptionsPath, OpenMode.Output)
        Print(FreeFileNumber, "ScreenMag=" & Text1.Text & vbNewLine)
        Print(FreeFileNumber, "Your recommended default value is " & ROGAINE_ID.DefaultScreenMag & vbNewLine)
        FileClose(FreeFileNumber)
        ' SCREENMAG is updated before ROGAINE_ID.ReturnFromScreenSize runs, so that call sees the
        ' new value.
        SCREENMAG = CDbl(Text1.Text)
        SPEAK("DING")
        ROGAINE_ID.ReturnFromScreenSize()
        Me.Close()

    End Sub

    Private Sub Command2_ClickHandler() Handles Command2.Click
        Me.Close()
    End Sub

    Private Sub Form_ActivateHandler() Handles MyBase.Activated
        If MESSAGEACTIVE Then MESSAGEACTIVE = False
    End Sub

    Public Sub CloseForm()
        Me.Close()
    End Sub
End Class
