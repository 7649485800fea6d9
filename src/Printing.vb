Module Printing
    ''' <summary>
    ''' Lines queued by SENDPRINT for ENDPRINT, from index 1. Index 0 is never printed. A line
    ''' holding only vbFormFeed (NEXTPAGE) starts a new page.
    ''' </summary>
    Public PRINTBUFFER(0) As String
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
    ''' <summary>
    ''' Reader_Settings.txt line 7: ENDPRINT prints on its own thread when True. True is the
    ''' default that RogaineID writes to that file.
    ''' </summary>
    Public PrintThreadEnabled As Boolean = True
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
        If PRINTDEBUG Then
            ReDim Preserve DEBUGPRINTLINES(UBound(DEBUGPRINTLINES) + 1)
            DEBUGPRINTLINES(UBound(DEBUGPRINTLINES)) = PrintLine
        Else
            ReDim Preserve PRINTBUFFER(UBound(PRINTBUFFER) + 1)
            PRINTBUFFER(UBound(PRINTBUFFER)) = PrintLine
        End If
    End Sub

    ''' <summary>Starts a new page in the queued lines.</summary>
    Public Sub NEXTPAGE()
        SENDPRINT(vbFormFeed)
    End Sub

    ''' <summary>
    ''' Prints PRINTBUFFER on RogaineID.MyPrinter (the Windows default printer when empty) with
    ''' MyOrientation, MyPaperSize, MyDefaultFont, LocalFontSize, MyMargin and LinesPerPage, then
    ''' empties it. Tabs step 8 characters. A page ends after LinesPerPage lines ("Auto" fills the
    ''' page), when the page is full, or at NEXTPAGE. With PrintThreadEnabled the job runs on its
    ''' own thread with copies of the lines and settings, so callers can refill the buffer at once.
    ''' A queued string that holds line breaks prints as one line for each. With ReadTags'
    ''' ShowPrintSpeed the time the job took is written to PrintSpeed.txt in the event folder.
    ''' Returns 0 when printed or handed to the print thread, 1 when printing failed.
    ''' </summary>
    Public Function ENDPRINT() As Integer
        PrinterCalled = True
        ' A dummy print (PRINTDEBUG) leaves nothing here: DoDummyPrint writes its lines instead.
        If UBound(PRINTBUFFER) < 1 Then Return 0
        Dim Lines() As String = Split(Replace(Replace(Join(PRINTBUFFER, vbLf), vbCrLf, vbLf), vbCr, vbLf), vbLf)
        ReDim PRINTBUFFER(0)
        Dim PrinterName As String = RogaineID.MyPrinter
        Dim Landscape As Boolean = (MyOrientation = "Landscape")
        Dim Paper As String = MyPaperSize
        Dim FontName As String = MyDefaultFont
        If FontName = "" Then FontName = "Lucida Console"
        Dim FontSize As Single = CSng(Val(LocalFontSize))
        If FontSize <= 0 Then FontSize = 10
        ' 12 is the WPFMargin that RogaineID.PrinterDefaults writes to WPF_Print_Options.txt.
        Dim Margin As Integer = 12
        If MyMargin <> "" Then Margin = CInt(Val(MyMargin))
        Dim PageLines As Integer = CInt(Val(LinesPerPage))
        Dim SpeedFile As String = ""
        If ReadTags.ShowPrintSpeed Then SpeedFile = PARENTPATH & "\PrintSpeed.txt"
        Dim PrintJob As Action =
            Sub()
                Dim Watch As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
                Using Doc As New System.Drawing.Printing.PrintDocument(), PrintFont As New System.Drawing.Font(FontName, FontSize)
                    Doc.DocumentName = "RogaineSCORE"
                    If PrinterName <> "" Then Doc.PrinterSettings.PrinterName = PrinterName
                    Doc.DefaultPageSettings.Landscape = Landscape
                    For Each Size As System.Drawing.Printing.PaperSize In Doc.PrinterSettings.PaperSizes
                        If Size.Kind.ToString = Paper Then Doc.DefaultPageSettings.PaperSize = Size : Exit For
                    Next
                    Doc.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(Margin, Margin, Margin, Margin)
                    Doc.OriginAtMargins = True
                    Dim Index As Integer = 1
                    AddHandler Doc.PrintPage,
                        Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                            Dim Format As System.Drawing.StringFormat = CType(System.Drawing.StringFormat.GenericTypographic.Clone(), System.Drawing.StringFormat)
                            Format.SetTabStops(0, {e.Graphics.MeasureString("00000000", PrintFont, 1000, Format).Width})
                            Dim LineHeight As Single = PrintFont.GetHeight(e.Graphics)
                            Dim PageFits As Integer = Math.Max(1, CInt(Int(e.MarginBounds.Height / LineHeight)))
                            If PageLines > 0 And PageLines < PageFits Then PageFits = PageLines
                            Dim Count As Integer = 0
                            Do While Index <= UBound(Lines) And Count < PageFits
                                Index += 1
                                If Lines(Index - 1) = vbFormFeed Then
                                    If Count > 0 Then Exit Do
                                Else
                                    e.Graphics.DrawString(Lines(Index - 1) & "", PrintFont, System.Drawing.Brushes.Black, 0, Count * LineHeight, Format)
                                    Count += 1
                                End If
                            Loop
                            ' Page breaks left at the end print no empty page.
                            Do While Index <= UBound(Lines) AndAlso Lines(Index) = vbFormFeed
                                Index += 1
                            Loop
                            e.HasMorePages = Index <= UBound(Lines)
                        End Sub
                    Doc.Print()
                End Using
                If SpeedFile <> "" Then System.IO.File.WriteAllText(SpeedFile, "Elapsed time to print the last file: " & Watch.Elapsed.TotalSeconds.ToString("0.00") & " seconds" & vbCrLf)
            End Sub

        If PrintThreadEnabled Then
            Dim PrintThread As New System.Threading.Thread(
                Sub()
                    Try
                        PrintJob()
                    Catch ex As Exception
                        ' The error log belongs to the window thread.
                        System.Windows.Application.Current?.Dispatcher.BeginInvoke(New Action(
                            Sub()
                                SUBMESSAGE = "Printing.ENDPRINT print thread: " & ex.Message
                                ADDtoLOG()
                            End Sub))
                    End Try
                End Sub)
            PrintThread.Start()
            Return 0
        End If
        Try
            PrintJob()
            Return 0
        Catch ex As Exception
            SUBMESSAGE = "Printing.ENDPRINT"
            ADDtoLOG()
            Return 1
        End Try
    End Function
End Module
