' Shows the application name and a "Loading..." status, then closes itself one second after
' loading by means of a DispatcherTimer.
Imports System.Windows
Imports System.Windows.Threading

Public Class frmSplashScreen

    Dim WithEvents tmrClose As New DispatcherTimer
    Sub New(ByVal AppName As String)
        ' This call is required by the designer.
        InitializeComponent()
        Me.lblAppName.Content = AppName
    End Sub

    Private Sub frmSplashScreen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.lblStatus.Content = "Loading..."
        tmrClose.Interval = New TimeSpan(0, 0, 1)
        tmrClose.Start()
    End Sub

    Private Sub tmrClose_Tick(sender As Object, e As EventArgs) Handles tmrClose.Tick

        ' The timer is stopped before closing so that it fires only once.
        tmrClose.Stop()
        Me.Close()
    End Sub
End Class
