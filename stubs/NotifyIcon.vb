' Stand-in for OpenNETCF.Windows.Forms.NotifyIcon, the phone's tray icon, which no registry serves. It hands
' on to System.Windows.Forms.NotifyIcon, so the icon shows in the desktop's system tray.
Namespace OpenNETCF.Windows.Forms

    Public Class NotifyIcon
        Implements IDisposable

        Private ReadOnly trayIcon As New Global.System.Windows.Forms.NotifyIcon()

        Public Event Click As EventHandler

        Public Sub New()
            AddHandler trayIcon.Click, Sub(sender, e) RaiseEvent Click(Me, e)
        End Sub

        Public Property Icon As Global.System.Drawing.Icon
            Get
                Return trayIcon.Icon
            End Get
            Set(ByVal value As Global.System.Drawing.Icon)
                trayIcon.Icon = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return trayIcon.Visible
            End Get
            Set(ByVal value As Boolean)
                trayIcon.Visible = value
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            trayIcon.Dispose()
        End Sub
    End Class
End Namespace
