' Edits one marker's settings as a WPF user control. The CurrentMarker property loads a marker
' into the name, size, shape and colour inputs, and builds a new marker from whatever those inputs
' hold when it is read. Any edit re-enables the Save button. Pressing Save raises _SaveRequested
' so the host can read CurrentMarker and store it.
Imports System.Windows
Imports System.Windows.Controls

Public Class ctrlMarker

    ''' <summary>
    ''' Holds the loaded marker's ID so it is carried back into the rebuilt marker; no input shows
    ''' or edits it.
    ''' </summary>
    Dim _ID As integer

    Public Sub PopulateMe()
        ColourSelection.PopulateMe
    End Sub

    Public Property CurrentMarker As clsMarkerConfig.MARKER
        Get
            Return New clsMarkerConfig.MARKER(_ID, _Name, _Type, _Size(0), _Size(1), ColourSelection.ColorName)
        End Get
        Set(ByVal value As clsMarkerConfig.MARKER)
            ' Filling the inputs fires the text and radio change handlers below, which enable
            ' Save, so Save is disabled only after all fields are set.
            _ID = value.ID
            _Name = value.label
            _Type = value.markerType
            _Size(0) = value.markerSizeLeft
            _Size(1) = value.markerSizeRight
            ColourSelection.ColorName = value.ColorName
            ' Disable the save button.
            cmdSave.IsEnabled = False
        End Set
    End Property

    Private Property _Name As string
        Get
            Return txtName.Text
        End Get
        Set(value As string)
            txtName.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Index 0 is the left text box and any other index the right one; Val reads the leading
    ''' number, so "2.5mm" gives 2.5 and an empty box gives 0.
    ''' </summary>
    Private Property _Size(CameraIndex As Integer) As Single
        Get
            If CameraIndex =0 Then
                Return Val(txtSizeLeft.Text)
            Else
                Return Val(txtSizeRight.Text)
            End If
        End Get
        Set(value As Single)
            If CameraIndex = 0 Then
                txtSizeLeft.Text = value
            Else
                txtSizeRight.Text = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Any type other than circle is shown as crosshairs, and a circle button that is not checked
    ''' reads back as crosshair.
    ''' </summary>
    Private Property _Type As clsMarkerConfig.MARKER_TYPE
        Get
            If radCircle.IsChecked Then
                Return clsMarkerConfig.MARKER_TYPE.circle
            Else
                Return clsMarkerConfig.MARKER_TYPE.crosshair
            End If
        End Get
        Set(value As clsMarkerConfig.MARKER_TYPE)
            If value = clsMarkerConfig.MARKER_TYPE.circle Then
                radCircle.IsChecked = True
            Else
                radCrosshairs.IsChecked = True
            End If
        End Set
    End Property

    Public Delegate Sub SaveRequestedDelegate()
    Public Event _SaveRequested As SaveRequestedDelegate
    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs) Handles cmdSave.Click
        RaiseEvent _SaveRequested()
    End Sub
    Private Sub radCheckedChanged(sender As Object, e As RoutedEventArgs) Handles radCrosshairs.Checked, radCircle.Checked
        ' Radiobutton list "checked changed" collective event handler calls here.
        cmdSave.IsEnabled = True
    End Sub
    Private Sub txtNameSize_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtName.TextChanged, txtSizeLeft.TextChanged, txtSizeRight.TextChanged
        ' Name or X/Y sizes have been changed.
        cmdSave.IsEnabled = True
    End Sub
    Private Sub ColourSelection__ColorChanged() Handles ColourSelection._ColorChanged
        ' The colour selection control registered a change.
        ' (Not necessarily actually changed if user switches back to old colour, but who cares? isn't important.)
        cmdSave.IsEnabled = True

    End Sub


End Class
