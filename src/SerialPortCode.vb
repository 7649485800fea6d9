''' <summary>
''' Holds serial-port state in module-level globals shared with other code, sends text through
''' RogaineID.PutChar, and stores port settings in ComPort_Options.txt under PARENTPATH.
''' ComPortOptionSave writes three "key = value" lines in a fixed order, and ComportOptionLoad reads
''' them back by position in that same order. Both file routines reuse OUTPUT_LINE as scratch, so it
''' holds file text after either one runs.
''' </summary>
Module SerialPortCode
    Public THISCHAR As String

    Public BUFFER As String

    Public OUTPUT_LINE As String
    Public XX As String

    Public PORT As Integer

    Public PORTWAITTIME As Integer

    Public SAVEDPORTNAME As String
    Public COMMSTATUS As Integer
    Public EXPECTDISCONNECT As Boolean

    Public COMMSPAUSED As Boolean
    
    Public INTERFACEFOUND As Boolean
    Public COMCONNECTED As Boolean
    Public RX_ERRORMESSAGE As String
    Public BUFFLEN As Integer

    Public GETLENGTH As Integer

    Public BAUD As Integer

    Public READWRITEBUFFER() As String
    Public COMMONITOR As Boolean

    Public RESTARTFORM As String

    Public Sub SendLineLF()
        ' OUTPUT_LINE is changed in place, so each call adds another CRLF to whatever it already
        ' holds.
        OUTPUT_LINE = OUTPUT_LINE & vbCrLf
        SendLine()
    End Sub

    Public Sub SendLine()
        'Error trapping in case dev is unplugged
        On Error Resume Next

        ' With Resume Next, any error raised by PutChar is ignored and the sub returns normally.
        RogaineID.PutChar()

    End Sub


    Public Sub ComPortOptionSave()
        Dim PORTno As String
        Dim FF As Integer

        PORTno = Trim(CStr(PORT))

        FF = FreeFile()
        FileOpen(FF, PARENTPATH & "\ComPort_Options.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default)

        OUTPUT_LINE = "PORT = " & PORTno & vbCrLf
        Print(FF, OUTPUT_LINE)

        ' The baud is always written as 19200, whatever BAUD holds.
        OUTPUT_LINE = "BAUD = 19200" & vbCrLf
        Print(FF, OUTPUT_LINE)

        OUTPUT_LINE = "MaxPortNumber = " & CStr(RogaineID.MaxPortNumber) & vbCrLf
        Print(FF, OUTPUT_LINE)


        FileClose(FF)

    End Sub

    Public Sub ComportOptionLoad()
        Dim FF As Integer, InputString As String
        Dim ST As String, TEMP As String, VALUE As Integer
        Dim ERRNO As Integer

        If ERRORTRAP Then
            'turn off error trapping in case the com port errors
            On Error Resume Next
        End If

        ERRNO = Err.Number

        If Not ERRNO = 0 Then ADDtoLOG()

        'The default
        BAUD = 0

        ' These defaults remain in effect if the options file is missing.
        SAVEDPORTNAME = ""

        On Error Resume Next

        'IF THE FILE DOESN'T EXIST...THEN NOT SELECTED
        OUTPUT_LINE = Dir$(PARENTPATH & "\ComPort_Options.txt", FileAttribute.Normal)
        ' Dir$ returns an empty string when the file is not found, so PORT and MaxPortNumber keep
        ' their current values.
        If OUTPUT_LINE = "" Then
            Exit Sub
        End If

        FF = FreeFile()
        FileOpen(FF, PARENTPATH & "\ComPort_Options.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)

        'Get PortNumber
        InputString = LineInput(FF)
        ST = InStr(InputString, "PORT =", CompareMethod.Text)
        ' For "PORT = 12", ST is 1 and the length is 9-1-6 = 2, which gives "12".
        TEMP = Strings.Right(InputString, (Len(InputString) - ST - 6))
        VALUE = Val(Trim(TEMP))
        PORT = VALUE
        RogaineID.MyPort.PortName = "COM" & Trim(Str(VALUE))
        SAVEDPORTNAME = "COM" & Trim(Str(VALUE))

        'Get Baud Rate
        If EOF(FF) = False Then
            InputString = LineInput(FF)
            ST = InStr(InputString, "=", CompareMethod.Text)
            ' For "BAUD = 19200", "=" is at 6 and the length is 12-6-1 = 5, which gives "19200".
            TEMP = Strings.Right(InputString, (Len(InputString) - ST - 1))
            BAUD = Val(TEMP)
        End If

        'Get highest port number
        If EOF(FF) = False Then
            InputString = LineInput(FF)
            ST = InStr(InputString, "=", CompareMethod.Text)
            TEMP = Strings.Right(InputString, (Len(InputString) - ST - 1))
            RogaineID.MaxPortNumber = Val(TEMP)
        End If

        FileClose(FF)
        SUBMESSAGE = "SerialCode.ComportOptionLoad"
        'subroutine error handler
        ERRNO = Err.Number
        ' Resume Next lets execution run past any failure, so the error number is checked only
        ' once, here at the end.
        If Not ERRNO = 0 Then ADDtoLOG()


    End Sub

End Module
