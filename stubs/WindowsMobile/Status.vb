' Stand-in for the device's Microsoft.WindowsMobile.Status: the phone's count of missed calls is
' read from the environment variable PHONE_MISSED_CALLS, 0 when it is unset.
Namespace Status

    Public Class SystemState
        Public Shared ReadOnly Property PhoneMissedCalls() As Integer
            Get
                Dim Count As Integer
                Integer.TryParse(Environment.GetEnvironmentVariable("PHONE_MISSED_CALLS"), Count)
                Return Count
            End Get
        End Property
    End Class

End Namespace
