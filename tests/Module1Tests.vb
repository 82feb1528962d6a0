' Both tests redirect Console, so they stay in one class and never run in parallel.
Public Class Module1Tests

    ''' <summary>
    ''' Replaces Console's writer with a fresh StringWriter and returns it, so everything written
    ''' afterwards can be read back as text.
    ''' </summary>
    Private Shared Function CaptureOutput() As IO.StringWriter
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        Return output
    End Function

    <Fact>
    Public Sub MainReadsWaveformEmptiesErrorQueueAndCloses()
        Dim output = CaptureOutput()
        ' Gives Console one empty line of input, so a line read by Main returns at once instead of
        ' waiting.
        Console.SetIn(New IO.StringReader(Environment.NewLine))

        Module1.Main()

        Dim text = output.ToString()
        Assert.Contains("Data points read: 1000", text)
        ' Requires the label to be followed by exactly four whitespace-separated numbers before
        ' the line break, each allowing a sign, decimals and an exponent.
        Assert.Matches("First 4 points:(\s+-?[\d.E+-]+){4}\s*\r?\n", text)
        Assert.Contains("ErrorQuery: 0, No error", text)
        Assert.Contains("Closing initialized driver...", text)
        Assert.DoesNotContain("Exception Error", text)
    End Sub

    <Fact>
    Public Sub ReadInstruemtErrorReportsUnknownMeasurementThenNoError()
        Dim driver As New Agilent546XXClass()
        ' Opens a simulated session first, because the stub's Initialize throws without
        ' Simulate=true.
        driver.Initialize("GPIB0::7::INSTR", False, False, "Simulate=true")
        Dim output = CaptureOutput()

        ' An unknown channel name makes the stub queue error -224 before throwing. The error read
        ' should then print that entry followed by the empty-queue result (0, No error), which the
        ' final assertion checks in order.
        Assert.ThrowsAny(Of Exception)(Sub() Module1.AgilentScopeReadWfm(driver, "UserChannel9"))
        Module1.ReadInstruemtError(driver)

        Assert.EndsWith("ErrorQuery: -224, Illegal parameter value" & Environment.NewLine &
                        "ErrorQuery: 0, No error" & Environment.NewLine, output.ToString())
    End Sub

End Class
