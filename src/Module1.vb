Imports Agilent.Agilent546XX.Interop

Module Module1

    Sub Main()
        '
        ' Create and initialize instrument session.
        ' Represents the physical instrument connection.
        ' Acquire Resources
        '
        Dim agDrvr As Agilent546XX = New Agilent546XXClass

        ' This try statement groups program instructions into a "try block".
        ' If an error occurs, program exection jumps to the "catch" block.
        Try

            ' Read and display driver identity
            Console.Write("Identifier:  " & agDrvr.Identity.Identifier)
            Console.WriteLine("  Revision: " & agDrvr.Identity.Revision)

            Console.WriteLine("Description: " & agDrvr.Identity.Description)

            ' Initialize the driver.  See driver help topic "Initializing the IVI-COM Driver" for additional information.
            agDrvr.Initialize("GPIB0::7::INSTR", False, False, "QueryInstrStatus=true, Simulate=true")

            ' Read and display driver instrument identity
            Console.Write("InstrumentModel: " & agDrvr.Identity.InstrumentModel)
            Console.Write("  FirmwareRevision: " & agDrvr.Identity.InstrumentFirmwareRevision)
            Console.WriteLine("  Serial#: " & agDrvr.System.SerialNumber)

            ' Reset the instrument
            agDrvr.Utility.Reset()

            AgilentScopeReadWfm(agDrvr, "UserChannel1")

            ' Read and Write to instrument

            If Not agDrvr.DriverOperation.Simulate Then

                Dim io As Ivi.Visa.Interop.IFormattedIO488 = agDrvr.System.IO
                io.WriteString("*OPT?", True)
                Console.WriteLine()
                Console.WriteLine("*OPT? = " & io.ReadString())

            End If

            ' The error queue is read last, so it also reports errors raised by the reset and
            ' the waveform read.
            ReadInstruemtError(agDrvr)

        Catch ex As Exception
            Console.WriteLine()
            Console.WriteLine("Exception Error:")
            Console.WriteLine("  " & ex.Message)

        End Try

        ' This runs after the Try block, so the session is closed even when an exception was
        ' caught, but only if Initialize succeeded.
        If agDrvr.Initialized Then

            Console.WriteLine()
            Console.WriteLine("Closing initialized driver...")
            agDrvr.Close()

        End If

        Console.WriteLine()
        Console.Write("Done - Press Enter to Exit ")

        ' Waits for Enter so the console output stays visible.
        Console.ReadLine()

    End Sub

    Public Sub ReadInstruemtError(ByVal agDrvr As Agilent546XX)
        Dim code As Object
        Dim message As Object

        ' 
        ' Clear instrument error list by reading until "No error" is returned. 
        ' 
        code = 999
        message = Nothing

        Console.WriteLine()

        ' The loop ends only when ErrorQuery returns code 0; starting code at 999 makes the
        ' first query always run.
        While code <> 0

            agDrvr.Utility.ErrorQuery(code, message)
            Console.WriteLine("ErrorQuery: {0}, {1}", code, message)

        End While
    End Sub


    ''' <summary>
    ''' measSource must name a measurement known to the driver, such as "UserChannel1".
    ''' </summary>
    Public Sub AgilentScopeReadWfm(ByVal pScope As Agilent546XX, _
                              ByVal measSource As String)
        'Add lines from program begin to here for a working example
        Dim xOrigin As Double
        Dim dataArray As Double()
        Dim xIncrementUnused As Double

        With pScope.Measurements.Item(measSource)
            Console.WriteLine()
            Console.WriteLine("Measuring Waveform...  ")
            ' ReadWaveform fills dataArray and the other two arguments by reference.
            .ReadWaveform(Agilent546XXTimeOutEnum.Agilent546XXTimeOutLonger, _
                dataArray, xIncrementUnused, xOrigin)
        End With

        Console.WriteLine("Data points read: {0}", dataArray.GetLength(0))
        Console.Write("First 4 points:  ")

        Dim n As Integer
        ' At most the first four points are printed; a shorter array prints fewer.
        For n = 0 To dataArray.GetLength(0) - 1
            If (n < 4) Then
                Console.Write("{0}  ", dataArray(n))
            End If
        Next n

        Console.WriteLine()

    End Sub

End Module
