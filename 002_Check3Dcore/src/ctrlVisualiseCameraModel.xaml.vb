' A WPF control that shows a calibration image scaled so its longer side is 320 pixels. It
' overlays crosshairs and a "cc" label at the principal point, and a circle at the geometric image
' centre. PopulateMe must run first: it resets the canvas, then sets ImageSize, which computes
' _Zoom and resizes the canvas before any overlay is drawn, and finally creates _lens. Mouse moves
' map canvas positions back to image pixels and show the lens distortion there. Moves are ignored
' until _lens exists.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Public Class ctrlVisualiseCameraModel

    Dim _lens As clsLensDistortions
    Dim _Zoom As Single
    Dim _ImageSize As Size
    Const MaxDisplayDimensionPixels As Integer = 320

    Private WriteOnly Property ImageSize() As Size
        Set(ByVal value As Size)

            _ImageSize = value

            If _ImageSize.Width > _ImageSize.Height Then

                ' The longer side sets the scale; a 640x480 image gives _Zoom 0.5 and a 320x240
                ' canvas.
                _Zoom = MaxDisplayDimensionPixels / _ImageSize.Width
            Else

                _Zoom = MaxDisplayDimensionPixels / _ImageSize.Height

            End If

            cnvMain.Width = (_ImageSize.Width * _Zoom)
            imgBackground.Width = (_ImageSize.Width * _Zoom)

            cnvMain.Height = (_ImageSize.Height * _Zoom)
            imgBackground.Height = (_ImageSize.Height * _Zoom)

        End Set
    End Property

    Public WriteOnly Property PrincipalPoint() As Point
        Set(ByVal value As Point)

        End Set
    End Property

    Public Sub PopulateMe(ByVal CameraCalibration As clsCameraCalibrationParameters, ByVal ImageFilename As String)

        ' Clearing also removes imgBackground, so it is re-added first and the overlays drawn
        ' after it sit on top.
        cnvMain.Children.Clear()
        cnvMain.Children.Add(imgBackground)

        imgBackground.Source = clsImageUtilities.LoadBitmapImage(ImageFilename)

        ' This must come before the drawing calls, because they read _Zoom, which is computed
        ' here.
        ImageSize = CameraCalibration.ImageSize

        Dim ptCOM As Point = CameraCalibration.cc
        clsDrawingUtilities.DrawCrosshairs(ptCOM, 20, System.Windows.Media.Colors.Red, _
                                           cnvMain, _Zoom)

        clsDrawingUtilities.DrawText("cc", _
                                     New System.Windows.Point(ptCOM.X, ptCOM.Y - 5), _
                                     cnvMain, _Zoom, 14, New Point(0, 0), System.Windows.Media.Colors.Red)

        ' For a 640x480 image the centre is taken as (319, 239).
        Dim ptImageCentre As New System.Windows.Point(CameraCalibration.ImageSize.Width / 2 - 1, CameraCalibration.ImageSize.Height / 2 - 1)

        clsDrawingUtilities.DrawCircle(ptImageCentre, 10, System.Windows.Media.Colors.Red, _
                                       cnvMain, _Zoom)

        _lens = New clsLensDistortions(CameraCalibration.IntrinsicParams)
    End Sub

    Private Sub imgBackground_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles imgBackground.PreviewMouseMove

        If _lens Is Nothing Then Exit Sub

        Dim ptOnImage As New Point
        Dim ptOnCanvas As Point = e.GetPosition(cnvMain)
        ' Dividing by _Zoom undoes the display scaling; at zoom 0.5, canvas x 160 becomes image x
        ' 320.
        ptOnImage.X = ptOnCanvas.X / _Zoom
        ptOnImage.Y = ptOnCanvas.Y / _Zoom

        lblDistortion.Content = "Distortion =" & Math.Round(_lens.CalculateDistortion(ptOnImage, True, True), 1) & " at (" & Math.Round(ptOnImage.X, 0) & "," & Math.Round(ptOnImage.Y, 0) & ")"

    End Sub


End Class
