''' <summary>
''' Each test opens Form1 on saved settings of its own, in the HOME the test command gives, and drives it
''' through its menus and the stand-in phone.
''' </summary>
<TestFixture, SingleThreaded>
Public Class Form1Tests
    Private form As SpeakerPhone.Form1

    ''' <summary>
    ''' Resets the static state that outlives each test: SetValue keeps values in a shared
    ''' dictionary and MobileDevice keeps the speaker flag in a shared field, so a cradle, charge or
    ''' speaker value left by one test would otherwise be read by the next.
    ''' </summary>
    <SetUp>
    Public Sub Idle()
        ' Cradle absent and battery Normal together are the away-from-power state that the
        ' USB-only tests begin from.
        SystemState.SetValue(SystemProperty.CradlePresent, False)
        SystemState.SetValue(SystemProperty.PowerBatteryState, BatteryState.Normal)
        MobileDevice.SpeakerPhone = False
    End Sub

    <TearDown>
    Public Sub CloseForm()
        ' A disposed form's SystemStates would go on answering the phone in later tests: let them go.
        For Each name As String In {"IncomingCall", "OutgoingCall", "EndCall"}
            ' SetValue raises Changed on every SystemState in its shared list, including those
            ' made for a form already disposed, so each of these properties is cleared by
            ' reflection first.
            Member(name).SetValue(form, Nothing)
        Next
        form.Dispose()
    End Sub

    ''' <summary>
    ''' CreateSubKey opens the key when it exists and creates it otherwise, so no test needs to
    ''' prepare the registry.
    ''' </summary>
    Private Shared Function Key() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\SpeakerPhone")
    End Function

    ''' <summary>
    ''' Settings are written as strings before Form1 is built, so the new form starts from them; the
    ''' delay default of 10000 means a test that doesn't pick one still has a saved delay.
    ''' </summary>
    Private Sub Open(Optional ByVal auto As String = "0", Optional ByVal usb As String = "0", Optional ByVal delay As String = "10000")
        Key().SetValue("Auto", auto)
        Key().SetValue("USB", usb)
        Key().SetValue("Delay", delay)
        form = New SpeakerPhone.Form1()
        form.Show()
        ' The start test expects the form to hide itself after Show, so every test begins from the
        ' tray state; if it never hides, Pump gives up after ten seconds and the test goes on.
        Pump(Function() Not form.Visible)
    End Sub

    ''' <summary>
    ''' Runs the message loop on this thread until done returns True or ten seconds pass, so timer
    ''' ticks and queued window messages are handled; on timeout it returns quietly and leaves the
    ''' failure to the next assertion.
    ''' </summary>
    Private Shared Sub Pump(ByVal done As Func(Of Boolean))
        Dim timeout As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > timeout
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' GetProperty returns Nothing when Form1 has no non-public instance property of that name,
    ''' which then fails as a NullReferenceException at the caller.
    ''' </summary>
    Private Shared Function Member(ByVal name As String) As Reflection.PropertyInfo
        Return GetType(SpeakerPhone.Form1).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' The field is read as Static with GetValue(Nothing), so the icon belongs to the Form1 type
    ''' rather than to one form.
    ''' </summary>
    Private Shared Function TrayIcon() As OpenNETCF.Windows.Forms.NotifyIcon
        Return GetType(SpeakerPhone.Form1).GetField("notifyIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    ''' <summary>
    ''' Goes down one menu level per text, e.g. Item("Menu", "Delay", "60 sec") takes Menu, then its
    ''' Delay submenu, then the 60 sec entry; Single throws when a level has no match or more than
    ''' one.
    ''' </summary>
    Private Function Item(ByVal ParamArray path As String()) As MenuItem
        Dim found As Menu = form.Menu
        For Each text As String In path
            found = found.MenuItems.Cast(Of MenuItem).Single(Function(i) i.Text = text)
        Next
        Return found
    End Function

    ''' <summary>
    ''' Comparing this to a one-element array asserts that exactly one delay is ticked.
    ''' </summary>
    Private Function TickedDelays() As IEnumerable(Of String)
        Return Item("Menu", "Delay").MenuItems.Cast(Of MenuItem).Where(Function(i) i.Checked).Select(Function(i) i.Text)
    End Function

    <Test>
    Public Sub StartTicksSavedSettingsAndHidesToTray()
        Open(auto:="1", usb:="1", delay:="30000")
        Assert.That(Item("Menu", "Auto Answer").Checked)
        Assert.That(Item("Menu", "USB only").Checked)
        Assert.That(TickedDelays(), [Is].EqualTo({"30 sec"}))
        Assert.That(TrayIcon().Visible)
        Assert.That(form.Visible, [Is].False)
    End Sub

    <Test>
    Public Sub AutoAnswerSavesAndTakesTheSavedDelay()
        Open()
        ' Changed after the form opened, so an interval of 5000 rather than 10000 shows that
        ' turning Auto Answer on rereads the saved delay.
        Key().SetValue("Delay", "5000")
        Item("Menu", "Auto Answer").PerformClick()
        Assert.That(Item("Menu", "Auto Answer").Checked)
        Assert.That(Key().GetValue("Auto"), [Is].EqualTo("1"))
        Assert.That(DirectCast(Member("Timer1").GetValue(form), Timer).Interval, [Is].EqualTo(5000))
        Item("Menu", "Auto Answer").PerformClick()
        Assert.That(Item("Menu", "Auto Answer").Checked, [Is].False)
        Assert.That(Key().GetValue("Auto"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub DelaySavesItsMillisecondsAndIsTheOnlyOneTicked()
        Open()
        Item("Menu", "Delay", "60 sec").PerformClick()
        Assert.That(Key().GetValue("Delay"), [Is].EqualTo("60000"))
        Assert.That(TickedDelays(), [Is].EqualTo({"60 sec"}))
    End Sub

    <Test>
    Public Sub UsbOnlySaves()
        Open()
        Item("Menu", "USB only").PerformClick()
        Assert.That(Item("Menu", "USB only").Checked)
        Assert.That(Key().GetValue("USB"), [Is].EqualTo("1"))
        Item("Menu", "USB only").PerformClick()
        Assert.That(Key().GetValue("USB"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub HideGoesToTheTray()
        Open()
        ' Hiding the icon first means the later assertion shows that Hide made it visible, not the
        ' start-up.
        TrayIcon().Visible = False
        form.Show()
        Item("Menu", "Hide").PerformClick()
        Assert.That(TrayIcon().Visible)
        Assert.That(form.Visible, [Is].False)
    End Sub

    <Test>
    Public Sub IncomingCallTurnsTheSpeakerOn()
        Open()
        ' Changed is raised on the calling thread, so the form has reacted by the next line
        ' without pumping.
        SystemState.SetValue(SystemProperty.PhoneIncomingCall, True)
        Assert.That(MobileDevice.SpeakerPhone)
    End Sub

    <Test>
    Public Sub AutoAnswerTurnsTheSpeakerOnAfterTheDelay()
        ' A 300 ms delay keeps the wait short; the speaker must still be off straight after
        ' ringing, then Pump lets Timer1 tick.
        Open(auto:="1", delay:="300")
        SystemState.SetValue(SystemProperty.PhoneIncomingCall, True)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
        Pump(Function() MobileDevice.SpeakerPhone)
        Assert.That(MobileDevice.SpeakerPhone)
        ' The answered call stops ringing: no second press of the Talk key is left pending.
        SystemState.SetValue(SystemProperty.PhoneIncomingCall, False)
        Assert.That(DirectCast(Member("Timer1").GetValue(form), Timer).Enabled, [Is].False)
    End Sub

    <Test>
    Public Sub OutgoingCallTurnsTheSpeakerOn()
        Open()
        SystemState.SetValue(SystemProperty.PhoneCallCalling, True)
        Assert.That(MobileDevice.SpeakerPhone)
    End Sub

    <Test>
    Public Sub CallEndTurnsTheSpeakerOff()
        Open()
        MobileDevice.SpeakerPhone = True
        ' Talking going true and then false is a call that ends after being talked on.
        SystemState.SetValue(SystemProperty.PhoneCallTalking, True)
        SystemState.SetValue(SystemProperty.PhoneCallTalking, False)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
    End Sub

    <Test>
    Public Sub ExitTurnsTheSpeakerOffAndCloses()
        Open()
        MobileDevice.SpeakerPhone = True
        Item("Exit").PerformClick()
        ' The form is disposed only once the message loop has run, hence the Pump.
        Pump(Function() form.IsDisposed)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
        Assert.That(form.IsDisposed)
    End Sub

    <Test>
    Public Sub UsbOnlyAwayFromPowerTurnsTheSpeakerOff()
        ' With USB only on and SetUp leaving cradle and charging off, both incoming and outgoing
        ' calls must leave the speaker off even when it was on.
        Open(usb:="1")
        MobileDevice.SpeakerPhone = True
        SystemState.SetValue(SystemProperty.PhoneIncomingCall, True)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
        MobileDevice.SpeakerPhone = True
        SystemState.SetValue(SystemProperty.PhoneCallCalling, True)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
    End Sub

    <Test>
    Public Sub UsbOnlyCradledOrChargingActsAsWithout()
        Open(usb:="1")
        SystemState.SetValue(SystemProperty.CradlePresent, True)
        SystemState.SetValue(SystemProperty.PhoneIncomingCall, True)
        Assert.That(MobileDevice.SpeakerPhone)
        SystemState.SetValue(SystemProperty.CradlePresent, False)
        SystemState.SetValue(SystemProperty.PowerBatteryState, BatteryState.Charging)
        MobileDevice.SpeakerPhone = False
        SystemState.SetValue(SystemProperty.PhoneCallCalling, True)
        Assert.That(MobileDevice.SpeakerPhone)
    End Sub

    <Test>
    Public Sub DiallingEndLeavesTheSpeakerAsItIs()
        Open()
        ' With no call begun, dialling ending must leave the speaker off as SetUp left it.
        SystemState.SetValue(SystemProperty.PhoneCallCalling, False)
        Assert.That(MobileDevice.SpeakerPhone, [Is].False)
    End Sub
End Class
