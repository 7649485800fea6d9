' Adds to this window a help-menu handler that opens one help window, a pair of routines that show
' or hide the flash-option controls as a group, and a toggle for extra vertical height.
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class SetupPunches
    Inherits System.Windows.Window

    Private Sub MnuADVANCEDHelp_Click(sender As Object, e As EventArgs) Handles MnuAdvancedHelp.Click
        ' Any open window named WPFHelpMaster is closed before a new help window is created.
        For Each myWindow As Window In Application.Current.Windows
            If myWindow.Name = "WPFHelpMaster" Then
                myWindow.Close()
            End If
        Next
        Dim HelpWin As New HelpMaster
        HelpWin.HelpCallingName = "SetupPunchesAdvanced"
        HelpWin.HelpCallingForm = Me
        HelpWin.Show()
    End Sub

    Private Function ShowFlashOptions() As Boolean
        ShowFlashOptions = True
        Check2.Visibility = Windows.Visibility.Visible
        Check13.Visibility = Windows.Visibility.Visible
        Check4.Visibility = Windows.Visibility.Visible
        FlashOptionsBackground.Visibility = Windows.Visibility.Visible
    End Function

    Private Function HideFlashOptions() As Boolean
        HideFlashOptions = True
        ' Hidden, unlike Collapsed, keeps the controls' layout space reserved.
        Check2.Visibility = Windows.Visibility.Hidden
        Check13.Visibility = Windows.Visibility.Hidden
        Check4.Visibility = Windows.Visibility.Hidden
        FlashOptionsBackground.Visibility = Windows.Visibility.Hidden
    End Function

    Private Sub VerticalExpansionExample()
        ' Acts as a toggle: a positive height goes back to 0, and anything else becomes 100 *
        ' SCREENMAG (150 when SCREENMAG is 1.5).
        If ExtraHeight > 0 Then
            ExtraHeight = 0 * SCREENMAG
        Else
            ExtraHeight = 100 * SCREENMAG
        End If
        Me_Sizechanged()
    End Sub

End Class
