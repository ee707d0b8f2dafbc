Imports System.Windows.Controls
Imports Check3Dcore

''' <summary>
''' One radio button per calibration file of the library; the button's Tag holds the loaded
''' calibration. Buttons share one parent, so at most one is checked.
''' </summary>
Public Class ctrlCalibrationList

    Public Delegate Sub CheckedChangedDelegate(CameraCalibration As clsStereoCalibration)
    Public Event _CheckedChanged As CheckedChangedDelegate

    ''' <summary>
    ''' Set while the code itself checks a button, so rad_Checked raises no _CheckedChanged.
    ''' </summary>
    Private IsCodeGeneratedEvent As Boolean = False

    ''' <summary>
    ''' Reloads every *.ck3d file of the calibration folder. Files that fail to load are left out.
    ''' The chosen calibration stays chosen if its file is still there.
    ''' </summary>
    Public Sub PopulateMe()
        Dim PreviousID As String = CameraCalibrationUniqueID

        stpContainer.Children.Clear()
        For Each f As String In IO.Directory.GetFiles(modGlobal.CalibrationFolder, "*.ck3d").OrderBy(Function(s) s)
            Dim calib As clsStereoCalibration = clsStereoCalibration.LoadXML(f)
            If calib Is Nothing Then Continue For

            Dim rad As New RadioButton()
            rad.Content = calib.UniqueID & "  (" & calib.dateCreated.ToString("g") & ")"
            rad.Tag = calib
            AddHandler rad.Checked, AddressOf rad_Checked
            stpContainer.Children.Add(rad)
        Next

        CameraCalibrationUniqueID = PreviousID
    End Sub

    ''' <summary>
    ''' The calibration of the checked button, Nothing when none is checked.
    ''' </summary>
    Public ReadOnly Property CurrentCalibration As clsStereoCalibration
        Get
            For Each rad As RadioButton In stpContainer.Children
                If rad.IsChecked Then Return rad.Tag
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Setting checks the entry with that ID without raising _CheckedChanged; an ID not in the
    ''' list (or Nothing) leaves no entry checked.
    ''' </summary>
    Public Property CameraCalibrationUniqueID As String
        Get
            If CurrentCalibration Is Nothing Then Return Nothing
            Return CurrentCalibration.UniqueID
        End Get
        Set(value As String)
            IsCodeGeneratedEvent = True
            For Each rad As RadioButton In stpContainer.Children
                Dim calib As clsStereoCalibration = rad.Tag
                rad.IsChecked = (value IsNot Nothing AndAlso calib.UniqueID = value)
            Next
            IsCodeGeneratedEvent = False
        End Set
    End Property

    ''' <summary>
    ''' Only the newly checked button raises Checked.
    ''' </summary>
    Private Sub rad_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        If IsCodeGeneratedEvent Then Exit Sub
        RaiseEvent _CheckedChanged(CType(sender, RadioButton).Tag)
    End Sub

End Class
