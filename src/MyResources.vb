' My.Resources for the sounds that SPEAK plays and the sample texts PrinterChoices prints.
' The sounds in Resources\ are short silent placeholders; the print samples are short plain samples of each printout.
Namespace My.Resources

    Friend Module Resources

        ''' <summary>
        ''' GetManifestResourceStream matches the exact, case-sensitive embedded name and returns
        ''' Nothing when none matches, so each file must be embedded under these bare names.
        ''' </summary>
        Private Function Resource(name As String) As System.IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream(name)
        End Function

        ''' <summary>
        ''' Disposing the reader also closes the stream from Resource, so every call reads the whole
        ''' text afresh; a missing resource makes the StreamReader constructor throw.
        ''' </summary>
        Private Function Text(name As String) As String
            Using reader As New System.IO.StreamReader(Resource(name))
                Return reader.ReadToEnd()
            End Using
        End Function

        ''' <summary>
        ''' Each sound property opens a new stream on every read, so the caller owns it and must
        ''' dispose it.
        ''' </summary>
        Friend ReadOnly Property DING As System.IO.Stream
            Get
                Return Resource("DING.wav")
            End Get
        End Property

        Friend ReadOnly Property CHORD As System.IO.Stream
            Get
                Return Resource("CHORD.wav")
            End Get
        End Property

        Friend ReadOnly Property RINGIN As System.IO.Stream
            Get
                Return Resource("RINGIN.wav")
            End Get
        End Property

        Friend ReadOnly Property START As System.IO.Stream
            Get
                Return Resource("START.wav")
            End Get
        End Property

        Friend ReadOnly Property Insert As System.IO.Stream
            Get
                Return Resource("Insert.wav")
            End Get
        End Property

        ''' <summary>
        ''' The print-sample properties are reread from the assembly on every access; nothing is
        ''' cached.
        ''' </summary>
        Friend ReadOnly Property PrintSampleREADTAGS As String
            Get
                Return Text("PrintSampleREADTAGS.txt")
            End Get
        End Property

        Friend ReadOnly Property PrintSampleAll As String
            Get
                Return Text("PrintSampleAll.txt")
            End Get
        End Property

        Friend ReadOnly Property PrintSampleWinners As String
            Get
                Return Text("PrintSampleWinners.txt")
            End Get
        End Property

        Friend ReadOnly Property PrintSample_Categories As String
            Get
                Return Text("PrintSample_Categories.txt")
            End Get
        End Property

    End Module

End Namespace
