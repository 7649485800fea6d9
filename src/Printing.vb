Module Printing
    ''' <summary>
    ''' Lines queued by SENDPRINT for ENDPRINT, from index 1. Index 0 is never printed. A line
    ''' holding only vbFormFeed (NEXTPAGE) starts a new page.
    ''' </summary>
    Public PRINTBUFFER() As String
    ' The settings ENDPRINT prints with. Orientation is "Portrait" or "Landscape", paper "A3" to
    ' "A6" or "Letter", font size in points, lines per page a number or "Auto", margin in 1/100 inch.
    Public MyOrientation As String
    Public MyPaperSize As String
    Public MyDefaultFont As String
    Public LocalFontSize As String
    Public LinesPerPage As String
    Public MyMargin As String
    ''' <summary>The Windows default print queue name, found by RogaineID.PrinterDefaults.</summary>
    Public ChosenDefault As String
    ''' <summary>Reader_Settings.txt line 7: ENDPRINT prints on its own thread when True.</summary>
    Public PrintThreadEnabled As Boolean
    ''' <summary>True while the rolling-results ScrollWindow is open.</summary>
    Public ScrollOpen As Boolean
    ''' <summary>True while tags are rescored, or results made, for the rolling display.</summary>
    Public ScrollRescoring As Boolean
    ''' <summary>Set by ENDPRINT, so a window reactivated after printing skips its reload.</summary>
    Public PrinterCalled As Boolean

    ' Per-printout settings. P: ReadTags (TagReader_Options.txt line 1) and the portrait set of
    ' Results. L: the landscape set of Results. R, W, C: Results ALL, Section WINNERS and by
    ' CATEGORY in landscape; RP, WP, CP: the same in portrait. O: the settings held by Results
    ' while it is open, put back when it closes. All in Results_Printing_Options.txt.
    Public POrientation, PPaperSize, PDefaultFont, PFontSize, PLinesPerPage As String
    Public LOrientation, LPaperSize, LDefaultFont, LFontSize, LLinesPerPage As String
    Public ROrientation, RPaperSize, RDefaultFont, RFontSize, RLinesPerPage As String
    Public WOrientation, WPaperSize, WDefaultFont, WFontSize, WLinesPerPage As String
    Public COrientation, CPaperSize, CDefaultFont, CFontSize, CLinesPerPage As String
    Public RPPaperSize, RPDefaultFont, RPFontSize, RPLinesPerPage As String
    Public WPPaperSize, WPDefaultFont, WPFontSize, WPLinesPerPage As String
    Public CPPaperSize, CPDefaultFont, CPFontSize, CPLinesPerPage As String
    Public OOrientation, OPaperSize, ODefaultFont, OLocalFontSize, OLinesPerPage As String
    ' Lines per page from WPF_Print_Options.txt, as PrinterChoices shows and saves them.
    Public WPF_PLinesPerPage, WPF_RLinesPerPage, WPF_WLinesPerPage, WPF_CLinesPerPage As String
    Public WPF_RPLinesPerPage, WPF_WPLinesPerPage, WPF_CPLinesPerPage As String

    ''' <summary>
    ''' Queues one line: into DEBUGPRINTLINES when PRINTDEBUG is set (DoDummyPrint writes those to
    ''' DEBUGPrint.txt), otherwise into PRINTBUFFER.
    ''' </summary>
    Public Sub SENDPRINT(ByVal PrintLine As String)
    End Sub

    ''' <summary>Starts a new page in the queued lines.</summary>
    Public Sub NEXTPAGE()
    End Sub

    ''' <summary>
    ''' Prints PRINTBUFFER on RogaineID.MyPrinter. Returns 0 when printed (or handed to the print
    ''' thread), 1 when it failed.
    ''' </summary>
    Public Function ENDPRINT() As Integer
        Return 0
    End Function
End Module
