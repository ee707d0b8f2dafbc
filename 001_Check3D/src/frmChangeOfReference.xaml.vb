' Lets the user digitise three reference points in a left and a right stereo viewer, and on OK
' turns them into a change of reference on the supplied stereo calibration, which is then saved.
' Radio buttons choose which of the three points both viewers are placing (origin, X axis, Y axis)
' and whether markers draw as crosshairs or circles. The zoom buttons and the A/Z keys adjust both
' viewers together. A flag stops the radio handlers from acting while the designer sets up the
' controls.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Check3Dcore

Public Class frmChangeOfReference

    ''' <summary>
    ''' Stays True until the constructor finishes, so Checked events raised from XAML defaults
    ''' during InitializeComponent never reach the viewers.
    ''' </summary>
    Dim IsCodeGeneratedEvent As Boolean = True
    Dim _Zoom As Single = 1.0

    ''' <summary>
    ''' Reference to the current stereo image
    ''' </summary>
    Private StereoCalibration As clsStereoCalibration


    Public Sub New(StereoCalibration As clsStereoCalibration)

        ' This call is required by the designer.
        InitializeComponent()
        Me.StereoCalibration = StereoCalibration
        ' Add any initialization after the InitializeComponent() call.
        IsCodeGeneratedEvent = False
    End Sub


#Region "Screen Updating"
    Private Sub radOption_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radCrosshairs.Checked, radCircle.Checked
        If IsCodeGeneratedEvent = True Then Exit Sub

        If radCrosshairs.IsChecked = True Then
            LeftViewer.MarkerType = clsMarkerConfig.MARKER_TYPE.crosshair
            RightViewer.MarkerType = clsMarkerConfig.MARKER_TYPE.crosshair
        Else
            LeftViewer.MarkerType = clsMarkerConfig.MARKER_TYPE.circle
            RightViewer.MarkerType = clsMarkerConfig.MARKER_TYPE.circle
        End If

    End Sub


    Private Sub cmdOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdOK.Click

        'Calculate the change of reference.

        Dim LeftPoints = Me.LeftViewer.DigitisedPoints
        Dim RightPoints = Me.RightViewer.DigitisedPoints

        ' Exactly three points per side are needed, in the origin, X axis, Y axis order of
        ' radPositions. Any other count leaves the dialog open and the calibration untouched.
        If LeftPoints.Count <> 3 OrElse RightPoints.Count <> 3 Then
            MsgBox("Incorrect number of points", vbOKOnly, "Error")
            Exit Sub
        End If

        'Calculate change of reference from points.
        StereoCalibration.CalculateChangeOfReference(LeftPoints, RightPoints)
        ' If the calculation or the save throws, DialogResult is never set and the dialog stays
        ' open.
        StereoCalibration.SaveXML(CalibrationFolder, "")
        Me.DialogResult = True
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdCancel.Click

        Me.DialogResult = (False)
    End Sub

#End Region

#Region "Zoom"
    Private Sub cmdZoomIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdZoomIn.Click
        ZoomChange(0.25)
    End Sub

    Private Sub cmdZoomOut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdZoomOut.Click
        ZoomChange(-0.25)
    End Sub

    Public Sub ZoomChange(ByVal Change As Single)
        ' Both viewers always share one zoom value, never below 0.25. Starting from 1.0, two
        ' zoom-ins give 1.5.
        _Zoom = Math.Max(0.25, _Zoom + Change)
        LeftViewer.Zoom = _Zoom
        RightViewer.Zoom = _Zoom
    End Sub

#End Region

    Private Sub frmChangeOfReference_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Dim Change As Single = 0.0
        ' A grows and Z shrinks the markers in both viewers by one step. Other keys leave Change
        ' at zero and are ignored.
        If e.Key = Key.A Then
            Change = 1.0
        ElseIf e.Key = Key.Z Then
            Change = -1.0
        End If

        If Change <> 0 Then

            LeftViewer.MarkerSizeChange = CInt(Change)
            RightViewer.MarkerSizeChange = CInt(Change)
        End If
    End Sub


#Region "Properties"

    ''' <summary>
    ''' The list index becomes the viewers' CurrentMarkerIndex, so the order matters: origin is 0, X
    ''' axis 1, Y axis 2. Each read builds a new list.
    ''' </summary>
    Public ReadOnly Property radPositions As List(Of RadioButton)
        Get
            Dim Output As New List(Of RadioButton)
            Output.Add(radOrigin)
            Output.Add(radXaxis)
            Output.Add(radYaxis)
            Return Output
        End Get
    End Property

    Private Sub radPosition_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radYaxis.Checked, radXaxis.Checked, radOrigin.Checked
        If IsCodeGeneratedEvent = True Then Exit Sub

        Dim CheckedButton As RadioButton
        ' Finds the sender's index in radPositions. For example, checking radYaxis matches at i =
        ' 2, so both viewers place their next point as marker 2.
        For i = 0 To 2
            CheckedButton = CType(sender, RadioButton)
            If CheckedButton Is radPositions(i) Then
                LeftViewer.CurrentMarkerIndex = i
                RightViewer.CurrentMarkerIndex = i
                Exit For
            End If
        Next


    End Sub


#End Region


End Class
