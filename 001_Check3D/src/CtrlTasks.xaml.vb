''' <summary>
''' Turns clicks on the calibrate and export buttons into parameterless events, so a host can react
''' without reaching into the buttons themselves.
''' </summary>
Class ctrlTasks
    Public Event _CalibrationRequested As SimpleDelegate
    Public Event _ExportRequested As SimpleDelegate

    Private Sub cmdCalibrate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdCalibrate.Click
        RaiseEvent _CalibrationRequested()
    End Sub

    Private Sub cmdExport_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdExport.Click
        RaiseEvent _ExportRequested()
    End Sub

    Public Delegate Sub SimpleDelegate()

End Class
