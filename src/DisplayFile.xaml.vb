Imports System.IO
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls

Partial Public Class DisplayFile
    Private Shared Function ApplicationPath() As String
        ' CodeBase is a URI, so it is converted to a local path first.
        Return System.IO.Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetEntryAssembly().GetName().CodeBase).LocalPath)
    End Function
End Class
