' Stand-in for the oscilloscope's IVI-COM driver, the two-channel oscilloscope it simulates and
' VISA's formatted I/O, which can't be had here: only the members Module1 calls.

Namespace Ivi.Visa.Interop

    Public Interface IFormattedIO488
        Sub WriteString(ByVal data As String, ByVal flushAndEND As Boolean)
        Function ReadString() As String
    End Interface

End Namespace

Namespace Agilent.Agilent546XX.Interop

    Public Enum Agilent546XXTimeOutEnum
        Agilent546XXTimeOutLonger
    End Enum

    Public Class Agilent546XX
        Public ReadOnly Property Initialized As Boolean
        Public ReadOnly Property DriverOperation As New Agilent546XXDriverOperation
        Public ReadOnly Property Identity As New Agilent546XXIdentity
        Public ReadOnly Property System As New Agilent546XXSystem
        Public ReadOnly Property Utility As New Agilent546XXUtility With {.Driver = Me}
        Public ReadOnly Property Measurements As New Agilent546XXMeasurements With {.Utility = Utility}

        Public Sub Initialize(ByVal resourceName As String, ByVal idQuery As Boolean, ByVal reset As Boolean, ByVal optionString As String)
            For Each pair As String In optionString.Split(","c)
                Dim nameValue As String() = pair.Split("="c)
                If nameValue(0).Trim().Equals("Simulate", StringComparison.OrdinalIgnoreCase) Then
                    DriverOperation.Simulate = nameValue(1).Trim().Equals("true", StringComparison.OrdinalIgnoreCase)
                End If
            Next
            If Not DriverOperation.Simulate Then
                ' Without Simulate=true this stub always throws, whereas the real IVI-COM driver
                ' opens a session to the named instrument resource.
                Throw New Exception("No instrument at " & resourceName & " here; use Simulate=true.")
            End If
            _Initialized = True
        End Sub

        Public Sub Close()
            _Initialized = False
        End Sub
    End Class

    Public Class Agilent546XXClass
        Inherits Agilent546XX
    End Class

    Public Class Agilent546XXDriverOperation
        Public Property Simulate As Boolean
    End Class

    Public Class Agilent546XXIdentity
        ''' <summary>
        ''' These identity strings are fixed here, whereas the real driver reports values from the
        ''' driver and the connected instrument.
        ''' </summary>
        Public ReadOnly Property Identifier As String = "Example1.Stand-in"
        Public ReadOnly Property Revision As String = "1.0"
        Public ReadOnly Property Description As String = "Stand-in driver, simulation only"
        Public ReadOnly Property InstrumentModel As String = "Simulated 2-channel oscilloscope"
        Public ReadOnly Property InstrumentFirmwareRevision As String = "SIM 1.0"
    End Class

    Public Class Agilent546XXSystem
        Public ReadOnly Property SerialNumber As String = "SIM00001"
        Public ReadOnly Property IO As Ivi.Visa.Interop.IFormattedIO488 ' Nothing: a simulation has no I/O session
    End Class

    Public Class Agilent546XXUtility
        Friend Driver As Agilent546XX
        Friend ReadOnly Errors As New Queue(Of (Code As Integer, Message As String))

        Public Sub Reset()
            ' Reset here only checks that a session is open and changes nothing, whereas the real
            ' driver resets the instrument to its default setup.
            If Not Driver.Initialized Then Throw New Exception("No session is open.")
        End Sub

        Public Sub ErrorQuery(ByRef code As Integer, ByRef message As String)
            Dim entry = If(Errors.Count = 0, (Code:=0, Message:="No error"), Errors.Dequeue())
            code = entry.Code
            message = entry.Message
        End Sub
    End Class

    Public Class Agilent546XXMeasurements
        Friend Utility As Agilent546XXUtility

        Public Function Item(ByVal name As String) As Agilent546XXMeasurement
            Dim channel As Integer = Array.IndexOf({"UserChannel1", "UserChannel2"}, name) + 1
            If channel = 0 Then
                Utility.Errors.Enqueue((-224, "Illegal parameter value"))
                Throw New ArgumentException("Unknown measurement: " & name)
            End If
            Return New Agilent546XXMeasurement With {.Channel = channel}
        End Function
    End Class

    Public Class Agilent546XXMeasurement
        Friend Channel As Integer

        ' The simulation acquires at once, so the timeout is not waited on: 1,000 points of a
        ' 1 kHz sine at 100 kSa/s, whose amplitude in volts is the channel's number.
        Public Sub ReadWaveform(ByVal timeout As Agilent546XXTimeOutEnum, ByRef data As Double(), ByRef xIncrement As Double, ByRef xOrigin As Double)
            xIncrement = 0.00001
            xOrigin = 0
            ReDim data(999)
            For n As Integer = 0 To data.Length - 1
                data(n) = Channel * Math.Sin(2 * Math.PI * 1000 * (xOrigin + n * xIncrement))
            Next
        End Sub
    End Class

End Namespace
