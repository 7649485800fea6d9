Imports System.Windows.Controls
Imports System.Windows

Partial Public Class EventSetup
    Inherits System.Windows.Window

#Region " GUI items arranged in tab order "

#Region " Event Details "

    ' Event name
    Friend WithEvents Label19 As System.Windows.Controls.Label
    ' Event date
    Friend WithEvents Label20 As System.Windows.Controls.Label
    ''' <summary>
    ''' WithEvents lets Handles clauses in the other part of this partial class bind to these
    ''' fields. Assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents Text4 As System.Windows.Controls.TextBox

#End Region

#Region " Options "

    Friend WithEvents Label16 As System.Windows.Controls.Label
    Friend WithEvents Label17 As System.Windows.Controls.Label

#End Region

    Friend WithEvents Command6 As System.Windows.Controls.Button
    Friend WithEvents Frame6 As System.Windows.Controls.Frame
    Friend WithEvents Frame6Text As System.Windows.Controls.Label
    ''' <summary>
    ''' Without a GroupName, WPF radio buttons exclude each other only within one parent panel, so
    ''' Option3 and Option4 must share a parent to act as a pair.
    ''' </summary>
    Friend WithEvents Option3 As System.Windows.Controls.RadioButton
    Friend WithEvents Option4 As System.Windows.Controls.RadioButton

#Region " Total Teams "
    Friend WithEvents Frame7 As System.Windows.Controls.Frame
    Friend WithEvents Frame7Text As System.Windows.Controls.Label
    Friend WithEvents Label2 As System.Windows.Controls.TextBlock
    Friend WithEvents Label5 As System.Windows.Controls.TextBlock
    Friend WithEvents Text2 As System.Windows.Controls.TextBox
    Friend WithEvents Text7 As System.Windows.Controls.TextBox
#End Region

#Region " Team Categories "
    ''' <summary>
    ''' Children of a Canvas sit at fixed coordinates and are not laid out again when the window
    ''' resizes.
    ''' </summary>
    Friend WithEvents Frame1 As System.Windows.Controls.Canvas
    Friend WithEvents Frame1Text As System.Windows.Controls.Label
    Friend WithEvents Label6 As System.Windows.Controls.TextBlock
    Friend WithEvents Text1 As System.Windows.Controls.TextBox
    Friend WithEvents Command9 As System.Windows.Controls.Button
    Friend WithEvents Command10 As System.Windows.Controls.Button
    Friend WithEvents Command11 As System.Windows.Controls.Button
    Friend WithEvents Command12 As System.Windows.Controls.Button
    Friend WithEvents Check3 As System.Windows.Controls.CheckBox
#End Region

#Region " Team Characteristic "
    Friend WithEvents Frame8 As System.Windows.Controls.Canvas
    Friend WithEvents Label11 As System.Windows.Controls.Label
    Friend WithEvents Label12 As System.Windows.Controls.Label
    Friend WithEvents List1 As System.Windows.Controls.ListBox
    Friend WithEvents List2 As System.Windows.Controls.ListBox
    Friend WithEvents Check5 As System.Windows.Controls.CheckBox
#End Region

#Region " Rankings and finishing positions "
    Friend WithEvents Frame12 As System.Windows.Controls.Canvas
    Friend WithEvents Frame12_1 As System.Windows.Controls.Label
    Friend WithEvents Option5 As System.Windows.Controls.RadioButton
    Friend WithEvents Option6 As System.Windows.Controls.RadioButton
#End Region

#End Region

#Region " Information "
    ' Text boxes, labels, and command button.

    Friend WithEvents Information As System.Windows.Controls.TextBlock
#End Region

#Region " ComboBox controls "
    Friend WithEvents Command1 As System.Windows.Controls.Button
#End Region

#Region " Command buttons "

    Friend WithEvents Command15 As System.Windows.Controls.Button
    Friend WithEvents EXITCommand As System.Windows.Controls.Button
#End Region

#Region " Text boxes "

    ' 12 text boxes are used for scorecode input
    Friend WithEvents Text_0 As System.Windows.Controls.TextBox
    Friend WithEvents Text_1 As System.Windows.Controls.TextBox
    Friend WithEvents Text_2 As System.Windows.Controls.TextBox
    Friend WithEvents Text_3 As System.Windows.Controls.TextBox
    Friend WithEvents Text_4 As System.Windows.Controls.TextBox
    Friend WithEvents Text_5 As System.Windows.Controls.TextBox
    Friend WithEvents Text_6 As System.Windows.Controls.TextBox
    Friend WithEvents Text_7 As System.Windows.Controls.TextBox
    Friend WithEvents Text_8 As System.Windows.Controls.TextBox
    Friend WithEvents Text_9 As System.Windows.Controls.TextBox
    Friend WithEvents Text_10 As System.Windows.Controls.TextBox
    Friend WithEvents Text_11 As System.Windows.Controls.TextBox
#End Region

End Class
