' Stand-in for InTheHand.WindowsMobile.Forms.MobileDevice, the phone's speaker, which no registry serves. It
' keeps the value and writes each set to standard output, so a run shows what the program did.
Namespace InTheHand.WindowsMobile.Forms

    Public NotInheritable Class MobileDevice
        Private Shared speakerOn As Boolean

        Public Shared Property SpeakerPhone As Boolean
            Get
                Return speakerOn
            End Get
            Set(ByVal value As Boolean)
                speakerOn = value
                Console.WriteLine("SpeakerPhone: " & If(value, "on", "off"))
            End Set
        End Property
    End Class
End Namespace
