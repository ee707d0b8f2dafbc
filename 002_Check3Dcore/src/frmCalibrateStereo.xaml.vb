Imports System.Windows

''' <summary>
''' Stereo step of the calibration wizard: the pose of the right camera from photo pairs of the
''' board, with each camera's intrinsic calibration (calib.xml in its folder) kept.
''' </summary>
Class frmCalibrateStereo
    ''' <summary>
    ''' Index 0 holds the left camera's photos and index 1 the right's. Photos pair up by position,
    ''' so the n-th left file goes with the n-th right file.
    ''' </summary>
    Private Files(1) As List(Of String)
    ''' <summary>
    ''' Stays Nothing when either calib.xml fails to load. In that case the StereoCalibration
    ''' property also returns Nothing.
    ''' </summary>
    Private _StereoCalibration As clsStereoCalibration

    Public Sub New(LeftFolder As String, RightFolder As String, FileExtension As String, IsWizardMode As Boolean)
        InitializeComponent()

        Dim Folders() As String = {LeftFolder, RightFolder}
        Dim Cameras(1) As clsCameraCalibrationParameters
        For side As Integer = 0 To 1
            ' Photos are paired in file-name order.
            Files(side) = System.IO.Directory.GetFiles(Folders(side), "*." & FileExtension).OrderBy(Function(f) f).ToList()
            Cameras(side) = clsCameraCalibrationParameters.LoadXML(System.IO.Path.Combine(Folders(side), "calib.xml"))
        Next

        ' When either LoadXML gives Nothing, calibration is switched off. cmdCalibrate_Click can
        ' then never reach the Nothing _StereoCalibration.
        If Cameras(0) Is Nothing OrElse Cameras(1) Is Nothing Then
            lblStatus.Text = "Each folder needs the intrinsic calibration (calib.xml) of its camera."
            cmdCalibrate.IsEnabled = False
        Else
            _StereoCalibration = New clsStereoCalibration(Cameras(0), Cameras(1))
            lblStatus.Text = Files(0).Count & " left and " & Files(1).Count & " right photos."
        End If

        ' Only the caption changes. OK still sets DialogResult to True.
        If IsWizardMode Then cmdOK.Content = "Next"
    End Sub

    Public ReadOnly Property StereoCalibration As clsStereoCalibration
        Get
            Return _StereoCalibration
        End Get
    End Property

    Public Function SaveStereoCalib(folder As String, name As String) As Boolean
        Return _StereoCalibration.SaveXML(folder, name)
    End Function

    Private Sub cmdCalibrate_Click(sender As Object, e As RoutedEventArgs) Handles cmdCalibrate.Click
        ' Disabling the button first stops a second click from starting another run while DoEvents
        ' lets the status text repaint.
        cmdCalibrate.IsEnabled = False
        lblStatus.Text = "Extracting corners and calibrating..."
        DoEvents()

        Dim PairCount As Integer = _StereoCalibration.RunStereoCalibration(Files(0), Files(1))
        If PairCount = 0 Then
            lblStatus.Text = "The board was not found in both photos of any pair."
        Else
            ' Math.Round with 3 digits shows, for example, an error of 0.41237 as "0.412".
            lblStatus.Text = PairCount & " photo pairs used.  Error = " & Math.Round(_StereoCalibration.ProjError, 3) & " pixels."
            cmdOK.IsEnabled = True
        End If
        cmdCalibrate.IsEnabled = True
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ' In WPF, setting DialogResult closes a window opened with ShowDialog and returns this
        ' value to the caller.
        Me.DialogResult = True
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.DialogResult = False
    End Sub

End Class
