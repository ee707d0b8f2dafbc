' Shows one radio button per marker of a clsMarkerConfig and reports which marker is chosen.
' PopulateMe rebuilds the buttons in marker order, so a button's index in stpContainer is also its
' marker's index; CurrentMarkerID and SelectedIndex rely on that. Checking any button raises
' _RadioButtonCheckedChanged. ChangeMarkerIndex moves the choice forward or back and wraps at the
' ends.
Imports System.Windows.Controls

Public Class ctrlMarkerList

    Private _MarkerConfig As clsMarkerConfig = Nothing

    Public ReadOnly Property CurrentMarkerID As Integer
        Get

            ' Returns 0 when there are no markers, and also when no button is checked.
            If _MarkerConfig Is Nothing OrElse _MarkerConfig.MarkerCount = 0 Then Return 0

            Dim r As RadioButton
            For i As Integer = 0 To stpContainer.Children.Count - 1
                ' Every child is taken to be a RadioButton, since only PopulateMe adds children.
                r = stpContainer.Children(i)
                If r.IsChecked Then
                    Dim m As clsMarkerConfig.MARKER = _MarkerConfig.Markers(i)
                    Return m.ID
                End If
            Next
            Return 0
        End Get
    End Property

    Public Sub PopulateMe(ByVal MarkerConfig As clsMarkerConfig)

        Me._MarkerConfig = MarkerConfig

        stpContainer.Children.Clear()
        If MarkerConfig Is Nothing OrElse MarkerConfig.MarkerCount = 0 Then Return

        Dim rad As RadioButton
        For i As Integer = 0 To MarkerConfig.MarkerCount - 1
            rad = New RadioButton()
            rad.Name = "rad" & i
            rad.Tag = i
            rad.Content = MarkerConfig.Markers(i).Summary

            AddHandler rad.Checked, AddressOf rad_Checked

            stpContainer.Children.Add(rad)
        Next

        ' The handler is already attached, so checking the first button here raises
        ' _RadioButtonCheckedChanged during PopulateMe.
        rad = stpContainer.Children(0)
        rad.IsChecked = True

    End Sub

    Public Event _RadioButtonCheckedChanged As RadioButtonCheckedChangedDelegate

    Private Sub rad_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent _RadioButtonCheckedChanged()
    End Sub

    ''' <summary>
    ''' Nothing means there are no markers or no button is checked.
    ''' </summary>
    Private Property SelectedIndex As Integer?
        Get
            If _MarkerConfig Is Nothing OrElse _MarkerConfig.MarkerCount = 0 Then Return Nothing

            Dim rad As RadioButton
            For i As Integer = 0 To stpContainer.Children.Count - 1
                rad = stpContainer.Children(i)
                If rad.IsChecked Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
        Set(value As Integer?)
            If value Is Nothing Then Exit Property

            Dim rad As RadioButton
            ' The value must lie between 0 and the child count minus one.
            rad = stpContainer.Children(value)
            rad.IsChecked = True
        End Set
    End Property

    Public Sub ChangeMarkerIndex(ByVal Change As Integer)

        If _MarkerConfig Is Nothing OrElse _MarkerConfig.MarkerCount = 0 Then Return

        Dim NewIndex As Integer
        If SelectedIndex Is Nothing Then Exit Sub
        ' With 3 markers, stepping -1 from index 0 gives -1, which becomes 2, and stepping +1 from
        ' index 2 gives 3, which becomes 0. A step that overshoots lands on the far end rather
        ' than wrapping by remainder: +5 from index 0 gives 5, which becomes 0.
        NewIndex = SelectedIndex + Change
        If NewIndex < 0 Then NewIndex = _MarkerConfig.MarkerCount - 1
        If NewIndex >= _MarkerConfig.MarkerCount Then NewIndex = 0

        SelectedIndex = NewIndex

    End Sub

    Public Delegate Sub RadioButtonCheckedChangedDelegate()

End Class
