' Groups private value structures used by the ReadTags window: HomeFileData carries its own array
' of NetDiff entries, while RawFileIndex and Files each hold one file's name, time and other
' details.
Partial Public Class ReadTags
    Inherits System.Windows.Window

    Private Structure HomeFileData
        Public MyName As String
        Public MyPath As String
        Public Used As Boolean
        Public MyDate As String
        ''' <summary>
        ''' Starts as Nothing, so it must be sized with ReDim before any element is assigned.
        ''' </summary>
        Public FilesOnNet() As NetDiff
        Public FileName As String
        Public CompName As String
        Public SiteNumber As String
        Public COURSENUM As String
    End Structure

    Private Structure RawFileIndex
        Public RawFileName As String
        Public FileTime As Long
        Public fileDate As Date
    End Structure

    Private Structure NetDiff
        Public NetSeconds As Long
        Public NetPath As String
        Public ShortPath As String
        Public Same As Boolean
        Public name As String
        Public time As String
    End Structure


    Private Structure Files
        Public FileName As String
        ''' <summary>
        ''' Stored as text, unlike the Long FileTime in RawFileIndex, so moving values between the
        ''' two needs a conversion.
        ''' </summary>
        Public FileTime As String
        Public FileCourse As String
        Public FileLines() As String
    End Structure


End Class
