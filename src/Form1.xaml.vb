Imports System.Windows.Controls
Imports System.Windows

Partial Public Class EventSetup
    Inherits System.Windows.Window

#Region " GUI items arranged in tab order "

#Region " Event Details "

    ' Event name
    ' Event date

#End Region

#Region " Options "


#End Region


#Region " Total Teams "
#End Region

#Region " Team Categories "
#End Region

#Region " Team Characteristic "
#End Region

#Region " Rankings and finishing positions "
#End Region

#End Region

#Region " Information "
    ' Text boxes, labels, and command button.

#End Region

#Region " ComboBox controls "
#End Region

#Region " Command buttons "

#End Region

#Region " Text boxes "

    ' 12 text boxes are used for scorecode input
#End Region

End Class
