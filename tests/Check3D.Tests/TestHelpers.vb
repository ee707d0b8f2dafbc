Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Check3Dcore

''' <summary>
''' A pinhole camera (no lens distortion) at a known pose: it projects points and draws the
''' checkerboard photos the tests calibrate from. Poses map world points X to camera points R X + T.
''' </summary>
Public Class PinholeCamera
    Public fx As Double = 800, fy As Double = 800, cx As Double = 320, cy As Double = 240
    Public Width As Integer = 640, Height As Integer = 480
    Public R() As Double = {1, 0, 0, 0, 1, 0, 0, 0, 1}
    Public T() As Double = {0, 0, 0}

    Public Function Project(ByVal X() As Double) As System.Windows.Point
        Dim c = Transform(R, T, X)
        Return New System.Windows.Point(fx * c(0) / c(2) + cx, fy * c(1) / c(2) + cy)
    End Function

    ''' <summary>
    ''' A photo of a board of SquareCount squares each way, with a white margin of one square, on
    ''' grey. The board's first inner corner is its origin; BoardR, BoardT map board to world.
    ''' </summary>
    Public Function DrawBoard(ByVal BoardR() As Double, ByVal BoardT() As Double, ByVal SquareCount As Integer, ByVal SquareSize As Double) As Bitmap
        ' Board to camera, then the inverse of the homography K [r1 r2 t].
        Dim Rc = Multiply(R, BoardR)
        Dim tc = Transform(R, T, BoardT)
        Dim H() As Double = {fx * Rc(0) + cx * Rc(6), fx * Rc(1) + cx * Rc(7), fx * tc(0) + cx * tc(2),
                             fy * Rc(3) + cy * Rc(6), fy * Rc(4) + cy * Rc(7), fy * tc(1) + cy * tc(2),
                             Rc(6), Rc(7), tc(2)}
        Dim Hi = Inverse(H)
        Dim pixels(Width * Height * 3 - 1) As Byte
        For v As Integer = 0 To Height - 1
            For u As Integer = 0 To Width - 1
                Dim sum As Integer = 0
                For sv As Integer = -1 To 1
                    For su As Integer = -1 To 1
                        Dim pu As Double = u + su / 3.0, pv As Double = v + sv / 3.0
                        Dim w As Double = Hi(6) * pu + Hi(7) * pv + Hi(8)
                        Dim i As Integer = Math.Floor((Hi(0) * pu + Hi(1) * pv + Hi(2)) / w / SquareSize)
                        Dim j As Integer = Math.Floor((Hi(3) * pu + Hi(4) * pv + Hi(5)) / w / SquareSize)
                        If i >= -1 AndAlso i <= SquareCount - 2 AndAlso j >= -1 AndAlso j <= SquareCount - 2 Then
                            sum += If((i + j) Mod 2 = 0, 0, 255)
                        ElseIf i >= -2 AndAlso i <= SquareCount - 1 AndAlso j >= -2 AndAlso j <= SquareCount - 1 Then
                            sum += 255
                        Else
                            sum += 150
                        End If
                    Next
                Next
                For k As Integer = 0 To 2
                    pixels((v * Width + u) * 3 + k) = CByte(sum \ 9)
                Next
            Next
        Next
        Return ToBitmap(pixels, Width, Height)
    End Function

    ''' <summary>
    ''' The camera's known intrinsic calibration, as frmCalibrateCamera would save it.
    ''' </summary>
    Public Function KnownCalibration(ByVal SquareSize As Single, ByVal SquareCount As Single) As clsCameraCalibrationParameters
        Dim cal As New clsCameraCalibrationParameters(SquareSize, SquareCount)
        cal.IntrinsicParams = New Emgu.CV.IntrinsicCameraParameters
        cal.IntrinsicParams.IntrinsicMatrix(0, 0) = fx
        cal.IntrinsicParams.IntrinsicMatrix(1, 1) = fy
        cal.IntrinsicParams.IntrinsicMatrix(0, 2) = cx
        cal.IntrinsicParams.IntrinsicMatrix(1, 2) = cy
        cal.fc = New System.Windows.Point(fx, fy)
        cal.cc = New System.Windows.Point(cx, cy)
        cal.ImageSize = New System.Windows.Size(Width, Height)
        Return cal
    End Function

    Public Shared Function ToBitmap(ByVal pixels() As Byte, ByVal Width As Integer, ByVal Height As Integer) As Bitmap
        Dim bmp As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
        Dim data = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        For v As Integer = 0 To Height - 1
            Marshal.Copy(pixels, v * Width * 3, data.Scan0 + v * data.Stride, Width * 3)
        Next
        bmp.UnlockBits(data)
        Return bmp
    End Function

    Public Shared Function Transform(ByVal R() As Double, ByVal T() As Double, ByVal X() As Double) As Double()
        Return {R(0) * X(0) + R(1) * X(1) + R(2) * X(2) + T(0), R(3) * X(0) + R(4) * X(1) + R(5) * X(2) + T(1), R(6) * X(0) + R(7) * X(1) + R(8) * X(2) + T(2)}
    End Function

    Public Shared Function Multiply(ByVal A() As Double, ByVal B() As Double) As Double()
        Dim C(8) As Double
        For r As Integer = 0 To 2
            For k As Integer = 0 To 2
                C(r * 3 + k) = A(r * 3) * B(k) + A(r * 3 + 1) * B(3 + k) + A(r * 3 + 2) * B(6 + k)
            Next
        Next
        Return C
    End Function

    Private Shared Function Inverse(ByVal m() As Double) As Double()
        Dim c() As Double = {m(4) * m(8) - m(5) * m(7), m(2) * m(7) - m(1) * m(8), m(1) * m(5) - m(2) * m(4),
                             m(5) * m(6) - m(3) * m(8), m(0) * m(8) - m(2) * m(6), m(2) * m(3) - m(0) * m(5),
                             m(3) * m(7) - m(4) * m(6), m(1) * m(6) - m(0) * m(7), m(0) * m(4) - m(1) * m(3)}
        Dim det As Double = m(0) * c(0) + m(1) * c(3) + m(2) * c(6)
        Return c.Select(Function(x) x / det).ToArray()
    End Function

    ''' <summary>Rotation by angles (degrees) about X, then Y, then Z.</summary>
    Public Shared Function Rotation(ByVal ax As Double, ByVal ay As Double, ByVal az As Double) As Double()
        Dim a = ax * Math.PI / 180, b = ay * Math.PI / 180, g = az * Math.PI / 180
        Dim Rx() As Double = {1, 0, 0, 0, Math.Cos(a), -Math.Sin(a), 0, Math.Sin(a), Math.Cos(a)}
        Dim Ry() As Double = {Math.Cos(b), 0, Math.Sin(b), 0, 1, 0, -Math.Sin(b), 0, Math.Cos(b)}
        Dim Rz() As Double = {Math.Cos(g), -Math.Sin(g), 0, Math.Sin(g), Math.Cos(g), 0, 0, 0, 1}
        Return Multiply(Rz, Multiply(Ry, Rx))
    End Function
End Class

Public Module TestHelpers

    ''' <summary>
    ''' Board pose in world (left-camera) coordinates: tilted by the angles, its centre at
    ''' (0, 0, Distance). Returns {R, T}.
    ''' </summary>
    Public Function BoardPose(ByVal ax As Double, ByVal ay As Double, ByVal az As Double, ByVal Distance As Double, ByVal SquareCount As Integer, ByVal SquareSize As Double) As Double()()
        Dim R = PinholeCamera.Rotation(ax, ay, az)
        Dim half As Double = (SquareCount - 2) * SquareSize / 2
        Dim centre = PinholeCamera.Transform(R, {0, 0, 0}, {half, half, 0})
        Return New Double()() {R, New Double() {-centre(0), -centre(1), Distance - centre(2)}}
    End Function

    ''' <summary>
    ''' The left camera at the world origin and the right one Baseline to its right, turned to look
    ''' at the point (0, 0, 600).
    ''' </summary>
    Public Function StereoRig(Optional ByVal Baseline As Double = 150) As PinholeCamera()
        Dim right As New PinholeCamera
        right.R = PinholeCamera.Rotation(0, Math.Atan2(Baseline, 600) * 180 / Math.PI, 0)
        right.T = PinholeCamera.Transform(right.R, {0, 0, 0}, {-Baseline, 0, 0})
        Return {New PinholeCamera, right}
    End Function

    ''' <summary>
    ''' The rig's known stereo calibration, as frmCalibrateStereo would make it.
    ''' </summary>
    Public Function KnownStereoCalibration(ByVal rig() As PinholeCamera, ByVal SquareSize As Single, ByVal SquareCount As Single) As clsStereoCalibration
        Dim calib As New clsStereoCalibration(rig(0).KnownCalibration(SquareSize, SquareCount), rig(1).KnownCalibration(SquareSize, SquareCount))
        calib.Rotation = rig(1).R
        calib.Translation = rig(1).T
        Return calib
    End Function

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Function TempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "check3d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

End Module
