' Stand-in for Microsoft.WindowsMobile.Status, the phone's state broker, which no registry serves. It keeps
' each property's current value; SetValue is the device side, with which a test or a person running the
' program rings, dials, talks, hangs up, cradles and charges the stand-in phone.
Namespace Microsoft.WindowsMobile.Status

    Public Enum SystemProperty
        PhoneIncomingCall
        PhoneCallCalling
        PhoneCallTalking
        CradlePresent
        PowerBatteryState
    End Enum

    Public Enum BatteryState
        Normal
        Charging
    End Enum

    Public Class ChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class SystemState
        Private Shared ReadOnly values As New Dictionary(Of SystemProperty, Object)
        Private Shared ReadOnly states As New List(Of SystemState)
        Private ReadOnly watched As SystemProperty

        Public Event Changed(ByVal sender As Object, ByVal args As ChangeEventArgs)

        Public Sub New(ByVal watched As SystemProperty)
            Me.watched = watched
            states.Add(Me)
        End Sub

        Public Shared ReadOnly Property CradlePresent As Boolean
            Get
                Return Read(Of Boolean)(SystemProperty.CradlePresent)
            End Get
        End Property

        Public Shared ReadOnly Property PhoneIncomingCall As Boolean
            Get
                Return Read(Of Boolean)(SystemProperty.PhoneIncomingCall)
            End Get
        End Property

        Public Shared ReadOnly Property PhoneCallCalling As Boolean
            Get
                Return Read(Of Boolean)(SystemProperty.PhoneCallCalling)
            End Get
        End Property

        Public Shared ReadOnly Property PhoneCallTalking As Boolean
            Get
                Return Read(Of Boolean)(SystemProperty.PhoneCallTalking)
            End Get
        End Property

        Public Shared ReadOnly Property PowerBatteryState As BatteryState
            Get
                Return Read(Of BatteryState)(SystemProperty.PowerBatteryState)
            End Get
        End Property

        ''' <summary>
        ''' Sets a property's value and raises Changed, on the calling thread, on every SystemState made for it.
        ''' </summary>
        Public Shared Sub SetValue(ByVal prop As SystemProperty, ByVal value As Object)
            values(prop) = value
            For Each state As SystemState In states.ToArray()
                If state.watched = prop Then state.OnChanged()
            Next
        End Sub

        Private Sub OnChanged()
            RaiseEvent Changed(Me, New ChangeEventArgs())
        End Sub

        Private Shared Function Read(Of T)(ByVal prop As SystemProperty) As T
            Dim value As Object = Nothing
            If values.TryGetValue(prop, value) Then Return DirectCast(value, T)
            Return Nothing
        End Function
    End Class
End Namespace
