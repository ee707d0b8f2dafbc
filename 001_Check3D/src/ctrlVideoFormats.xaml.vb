Public Class ctrlVideoFormats

    ''' <summary>
    ''' Starts True so that Checked events raised while the control is being set up are ignored
    ''' until PopulateMe runs.
    ''' </summary>
    Dim IsCodeGeneratedEvent As Boolean = True
    Public Delegate Sub SimpleDelegate()

    Public Event _FileFormatChanged As SimpleDelegate

    ''' <summary>
    ''' Finalises the population of this control
    ''' </summary>
    Public Sub PopulateMe()
        'Stop Any Events Occurring Before Control is Fully Operational
        IsCodeGeneratedEvent = False
    End Sub

    ''' <summary>
    ''' Returns the file extension that the RadioButtons are most likely to be selected.
    ''' </summary>
    ReadOnly Property FileExtension() As String
        Get
            If radcci.IsChecked Then Return "cci"
            If radcine.IsChecked Then Return "cine"
            If radcin.IsChecked Then Return "cin"
            ' Returns an empty string when no button is checked.
            Return ""
        End Get
    End Property

    Private Sub radFileFormats_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles radcci.Checked, radcine.Checked, radcin.Checked
        If IsCodeGeneratedEvent Then Exit Sub
        RaiseEvent _FileFormatChanged()
    End Sub


End Class
