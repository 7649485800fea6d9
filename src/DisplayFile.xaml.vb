Imports System.IO
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls

Partial Public Class DisplayFile
    Private Shared Function ApplicationPath() As String
        ' CodeBase is a URI, so the result keeps its file: prefix.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().GetName().CodeBase)
    End Function
End Class
