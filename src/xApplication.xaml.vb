''' <summary>
''' The startup window, RogaineID.xaml, is set in the XAML.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and so on,
    ' can be handled in this file.

End Class
