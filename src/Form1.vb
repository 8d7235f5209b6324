' Switches the phone's speaker on and off around calls, driven by three SystemState watchers for
' ringing, dialling and talking. When a call rings, the speaker is switched on at once, or, if
' MenuItem3 (saved as "Auto") is checked, Timer1 is started; its tick presses F3 and then switches
' the speaker on. If MenuItem9 (saved as "USB") is checked, the speaker is only enabled while the
' device is cradled or charging. Settings live under the SOFTWARE\SpeakerPhone registry key:
' Form1_Load reads Delay, Auto and USB, and the menu handlers write them back as strings. On the
' first activation after loading, the form hides itself behind a tray icon, and clicking that icon
' restores it.
Imports System.Runtime.InteropServices

Public Class Form1

    Private Const VK_F4 As Integer = &H73
    ''' <summary>
    ''' Timer1_Tick sends this key, in the same step that turns the speaker on, to answer a ringing
    ''' call.
    ''' </summary>
    Private Const VK_F3 As Integer = &H72
    ''' <summary>
    ''' Makes keybd_event send a key release instead of a press; EndCallStatus uses it to release
    ''' the F3 pressed in Timer1_Tick.
    ''' </summary>
    Private Const KEYEVENTF_KEYUP As Integer = &H2
    Public Declare Sub keybd_event Lib "coredll.dll" _
        (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    <DllImport("coredll.dll", EntryPoint:="FindWindow")> _
    Private Shared Function FindWindow(ByVal ClassName As String, ByVal WindowName As String) As IntPtr
    End Function
    <DllImport("coredll.dll", EntryPoint:="ShowWindow")> _
    Private Shared Function ShowWindow(ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    End Function
    <DllImport("coredll.dll", EntryPoint:="GetForegroundWindow", SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("coredll.dll", EntryPoint:="SetForegroundWindow")> _
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function
    <DllImport("coredll.dll", EntryPoint:="EnableWindow")> _
    Private Shared Function EnableWindow(ByVal hwnd As IntPtr, ByVal bEnable As Boolean) As Boolean
    End Function
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to each watcher's Changed event; every change
    ''' of the watched property raises it, whichever way it goes.
    ''' </summary>
    Dim WithEvents OutgoingCall As Microsoft.WindowsMobile.Status.SystemState = New Microsoft.WindowsMobile.Status.SystemState(Microsoft.WindowsMobile.Status.SystemProperty.PhoneCallCalling)
    Dim WithEvents IncomingCall As Microsoft.WindowsMobile.Status.SystemState = New Microsoft.WindowsMobile.Status.SystemState(Microsoft.WindowsMobile.Status.SystemProperty.PhoneIncomingCall)
    ''' <summary>
    ''' Despite its name, this watches PhoneCallTalking, and its handler acts only when talking
    ''' turns false.
    ''' </summary>
    Dim WithEvents EndCall As Microsoft.WindowsMobile.Status.SystemState = New Microsoft.WindowsMobile.Status.SystemState(Microsoft.WindowsMobile.Status.SystemProperty.PhoneCallTalking)

    ''' <summary>
    ''' Opened writable when the form is built and shared by every handler; the Try blocks in
    ''' Form1_Load swallow read failures, leaving the designer defaults.
    ''' </summary>
    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\SpeakerPhone", True)
    ''' <summary>
    ''' Set to 1 at the end of Form1_Load and cleared on the first Activated event, so the tray
    ''' setup runs once.
    ''' </summary>
    Dim firstActivation As Integer

    ''' <summary>
    ''' Shared so that the Shared notifyIcon_Click can reach it; Form1_Activate and MenuItem10_Click
    ''' both replace it.
    ''' </summary>
    Private Shared notifyIcon As OpenNETCF.Windows.Forms.NotifyIcon
    Private Sub MenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem1.Click
        ' Turns the speaker off before exiting, so the setting does not outlive the program.
        InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = False
        Application.Exit()
    End Sub

    Private Sub CheckCallStatus(ByVal Sender As Object, ByVal Args As Microsoft.WindowsMobile.Status.ChangeEventArgs) Handles IncomingCall.Changed
        ' Changed is raised both when ringing starts and when it stops; once it stops, an answer
        ' still pending in Timer1 is dropped.
        If Not Microsoft.WindowsMobile.Status.SystemState.PhoneIncomingCall Then
            Timer1.Enabled = False
            Exit Sub
        End If
        ' With MenuItem9 checked, the speaker is forced off unless the device is docked or
        ' charging; for example, on battery with no cradle, SpeakerPhone becomes False and Timer1
        ' is not started.
        If MenuItem9.Checked Then

            ' Or does not short-circuit, so both states are read; either one being true is enough.
            If Microsoft.WindowsMobile.Status.SystemState.CradlePresent Or Microsoft.WindowsMobile.Status.SystemState.PowerBatteryState = Microsoft.WindowsMobile.Status.BatteryState.Charging Then

                ' A deferred answer fires Interval ms after ringing starts, for example 10 s when
                ' the Delay value is 10000.
                If MenuItem3.Checked = True Then
                    Timer1.Enabled = True
                Else
                    InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = True
                End If
            Else
                InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = False
            End If
        Else
            If MenuItem3.Checked = True Then
                Timer1.Enabled = True
            Else
                InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = True
            End If
        End If


    End Sub
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        ' Disabled first so the tick runs once per ring instead of repeating every Interval.
        Timer1.Enabled = False
        ' Flags 0 sends only the key press; the release comes from EndCallStatus once talking
        ' ends.
        keybd_event(VK_F3, 0, 0, 0)
        InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = True
    End Sub


    Private Sub CheckOutgoingCallStatus(ByVal Sender As Object, ByVal Args As Microsoft.WindowsMobile.Status.ChangeEventArgs) Handles OutgoingCall.Changed

        ' Acts only when dialling starts; when PhoneCallCalling turns false nothing changes here,
        ' so the speaker stays as set until EndCallStatus.
        If Microsoft.WindowsMobile.Status.SystemState.PhoneCallCalling Then


            If MenuItem9.Checked Then
                If Microsoft.WindowsMobile.Status.SystemState.CradlePresent Or Microsoft.WindowsMobile.Status.SystemState.PowerBatteryState = Microsoft.WindowsMobile.Status.BatteryState.Charging Then

                    InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = True
                Else
                    InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = False
                End If
            Else
                InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = True
            End If

        End If
    End Sub
    Private Sub EndCallStatus(ByVal Sender As Object, ByVal Args As Microsoft.WindowsMobile.Status.ChangeEventArgs) Handles EndCall.Changed
        ' Talking has ended, so the speaker is switched off whatever the settings are.
        If Not Microsoft.WindowsMobile.Status.SystemState.PhoneCallTalking Then
            ' The release is sent only when auto-answer is on, which pairs it with the press sent
            ' by Timer1_Tick.
            If MenuItem3.Checked Then

                keybd_event(VK_F3, 0, KEYEVENTF_KEYUP, 0)

            End If
            InTheHand.WindowsMobile.Forms.MobileDevice.SpeakerPhone = False
        End If

    End Sub


    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Stretches the label over the whole form.
        Label1.Width = Me.Width
        Label1.Height = Me.Height
        Try
            ' Delay is stored as text in milliseconds, such as "30000"; any exception here skips
            ' the rest of this block, leaving no delay item checked.
            Timer1.Interval = CInt(key.GetValue("Delay"))


            ' Only these four strings check a menu item; any other numeric value still sets the
            ' interval but leaves all four unchecked.
            If key.GetValue("Delay") = "5000" Then
                MenuItem5.Checked = True
            ElseIf key.GetValue("Delay") = "10000" Then
                MenuItem6.Checked = True
            ElseIf key.GetValue("Delay") = "30000" Then
                MenuItem7.Checked = True
            ElseIf key.GetValue("Delay") = "60000" Then
                MenuItem8.Checked = True
            End If
        Catch ex As Exception
        End Try

        ' A separate Try block, so a failed Delay read does not stop Auto and USB from loading.
        Try
            ' The values are saved as the strings "1" and "0"; this loose comparison with the
            ' number 1 converts them, so "1" matches.
            If key.GetValue("Auto") = 1 Then
                MenuItem3.Checked = True
            Else
                MenuItem3.Checked = False
            End If

            If key.GetValue("USB") = 1 Then
                MenuItem9.Checked = True
            Else
                MenuItem9.Checked = False
            End If

        Catch ex As Exception
        End Try
        ' Set last, so the tray setup in Form1_Activate runs only after the settings are loaded.
        firstActivation = 1
    End Sub
    Private Sub Form1_Activate(sender As System.Object, e As System.EventArgs) Handles MyBase.Activated

        If firstActivation = 1 Then
            firstActivation = 0
            notifyIcon = New OpenNETCF.Windows.Forms.NotifyIcon()
            If Not notifyIcon.Visible Then
                ' The icon path is fixed; if the file is absent, the FileStream constructor throws
                ' before any icon is shown.
                Dim iconFile As System.IO.FileStream = New System.IO.FileStream("\Storage Card\Program Files\SpeakerPhone\Speakerphone.ico", System.IO.FileMode.Open, System.IO.FileAccess.Read)
                notifyIcon = New OpenNETCF.Windows.Forms.NotifyIcon()
                AddHandler notifyIcon.Click, AddressOf notifyIcon_Click
                notifyIcon.Icon = New System.Drawing.Icon(iconFile, 16, 16)
                iconFile.Close()
                notifyIcon.Visible = True

                Cursor.Current = Cursors.Default

                Dim hwnd As System.IntPtr
                ' At this moment the foreground window is expected to be this form; ShowWindow 0
                ' (SW_HIDE) and EnableWindow False hide it, and notifyIcon_Click reverses both.
                hwnd = GetForegroundWindow()

                ShowWindow(CType(hwnd, Integer), 0)
                EnableWindow(hwnd, False)
                Me.Hide()

            End If
        End If
    End Sub


    Private Sub MenuItem3_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem3.Click
        If MenuItem3.Checked = True Then
            MenuItem3.Checked = False
            ' Written as a string, which the numeric comparison in Form1_Load accepts on the next
            ' start.
            key.SetValue("Auto", "0")
        Else
            MenuItem3.Checked = True
            key.SetValue("Auto", "1")
            ' The delay items set Timer1 as well; this takes the saved delay as on load.
            Timer1.Interval = CInt(key.GetValue("Delay"))
        End If
    End Sub

    ''' <summary>
    ''' Each delay item saves its value, applies it to Timer1 immediately and checks only itself,
    ''' keeping exactly one of MenuItem5 to MenuItem8 checked.
    ''' </summary>
    Private Sub MenuItem5_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem5.Click
        key.SetValue("Delay", "5000")
        Timer1.Interval = 5000
        MenuItem5.Checked = True
        MenuItem6.Checked = False
        MenuItem7.Checked = False
        MenuItem8.Checked = False
    End Sub

    Private Sub MenuItem6_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem6.Click
        ' 10000 ms is 10 s; the pattern is the same as in MenuItem5_Click.
        key.SetValue("Delay", "10000")
        Timer1.Interval = 10000
        MenuItem5.Checked = False
        MenuItem6.Checked = True
        MenuItem7.Checked = False
        MenuItem8.Checked = False
    End Sub

    Private Sub MenuItem7_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem7.Click
        key.SetValue("Delay", "30000")
        Timer1.Interval = 30000
        MenuItem5.Checked = False
        MenuItem6.Checked = False
        MenuItem7.Checked = True
        MenuItem8.Checked = False
    End Sub

    Private Sub MenuItem8_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem8.Click
        ' 60000 ms is one minute, the longest delay offered.
        key.SetValue("Delay", "60000")
        Timer1.Interval = 60000
        MenuItem5.Checked = False
        MenuItem6.Checked = False
        MenuItem7.Checked = False
        MenuItem8.Checked = True
    End Sub

    Private Sub MenuItem9_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem9.Click
        ' Toggles the cradle-or-charging restriction that CheckCallStatus and
        ' CheckOutgoingCallStatus consult.
        If MenuItem9.Checked = True Then
            MenuItem9.Checked = False
            key.SetValue("USB", "0")
        Else
            MenuItem9.Checked = True
            key.SetValue("USB", "1")
        End If
    End Sub

    Private Sub MenuItem10_Click(sender As System.Object, e As System.EventArgs) Handles MenuItem10.Click

        Dim iconFile As System.IO.FileStream = New System.IO.FileStream("\Storage Card\Program Files\SpeakerPhone\Speakerphone.ico", System.IO.FileMode.Open, System.IO.FileAccess.Read)
        ' The old icon is disposed before the new one is made, so only one tray icon is shown.
        notifyIcon.Dispose()
        notifyIcon = New OpenNETCF.Windows.Forms.NotifyIcon()
        AddHandler notifyIcon.Click, AddressOf notifyIcon_Click
        notifyIcon.Icon = New System.Drawing.Icon(iconFile, 16, 16)
        iconFile.Close()
        notifyIcon.Visible = True

        Cursor.Current = Cursors.Default
        Me.Hide()


    End Sub

    Private Shared Sub notifyIcon_Click(sender As Object, e As EventArgs)
        notifyIcon.Visible = False
        ' ShowWindow 5 (SW_SHOW) and EnableWindow True undo the hide done on activation; the form
        ' is reached through its My.Forms default instance because this method is Shared.
        ShowWindow(CType(My.Forms.Form1.Handle, Integer), 5)
        EnableWindow(My.Forms.Form1.Handle, True)
        My.Forms.Form1.Show()
    End Sub
End Class
