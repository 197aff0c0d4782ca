' Stand-in for the device's Microsoft.WindowsMobile.Telephony: the phone is a device, so Talk only
' writes the number it was asked to dial on the console.
Namespace Telephony

    Public Class Phone
        Public Sub Talk(ByVal PhoneNumber As String, ByVal ShowPrompt As Boolean)
            Console.WriteLine("Phone: dialling " & PhoneNumber)
        End Sub
    End Class

End Namespace
