''' <summary>
''' Holds a shared version string, which stays Nothing until LoadVersion assigns it.
''' </summary>
Public Module A_Version

    Public THISVERSION As String

    Public Sub LoadVersion()
        THISVERSION = "WPF Version 5.0.0 (2018)"
    End Sub

End Module
