' Stand-in for Emgu CV 2.x (not served): the calibration functions Check3D calls, handed on to
' OpenCvSharp4.

Imports OpenCvSharp
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Public NotInheritable Class CameraCalibration

    Private Sub New()
    End Sub

    Private Shared Function ToCv(points As PointF()) As Point2f()
        Return points.Select(Function(pt) New Point2f(pt.X, pt.Y)).ToArray()
    End Function

    Private Shared Function ToCv(points As MCvPoint3D32f()) As Point3f()
        Return points.Select(Function(pt) New Point3f(pt.x, pt.y, pt.z)).ToArray()
    End Function

    ''' <summary>Inner corners, row by row; Nothing when the board is not found.</summary>
    Public Shared Function FindChessboardCorners(image As Image(Of Gray, Byte), patternSize As System.Drawing.Size, flags As CALIB_CB_TYPE) As PointF()
        Dim corners As Point2f() = Nothing
        If Not Cv2.FindChessboardCorners(image.Mat, New OpenCvSharp.Size(patternSize.Width, patternSize.Height), corners, CType(flags, ChessboardFlags)) Then Return Nothing
        Return corners.Select(Function(pt) New PointF(pt.X, pt.Y)).ToArray()
    End Function

    ''' <summary>
    ''' Fits intrinsicParam to the views and gives the pose of the board in each; returns the RMS
    ''' reprojection error in pixels.
    ''' </summary>
    Public Shared Function CalibrateCamera(objectPoints As MCvPoint3D32f()(), imagePoints As PointF()(), imageSize As System.Drawing.Size, intrinsicParam As IntrinsicCameraParameters, flags As CALIB_TYPE, ByRef extrinsicParams As ExtrinsicCameraParameters()) As Double
        Dim K As Double(,) = intrinsicParam.IntrinsicMatrix.ToDoubles()
        Dim D As Double() = intrinsicParam.Coefficients()
        Dim rvecs As Vec3d() = Nothing
        Dim tvecs As Vec3d() = Nothing
        Dim rms As Double = Cv2.CalibrateCamera(objectPoints.Select(AddressOf ToCv), imagePoints.Select(AddressOf ToCv), New OpenCvSharp.Size(imageSize.Width, imageSize.Height), K, D, rvecs, tvecs, CType(flags, CalibrationFlags), Nothing)
        intrinsicParam.IntrinsicMatrix.SetDoubles(K)
        intrinsicParam.SetCoefficients(D)
        extrinsicParams = Enumerable.Range(0, rvecs.Length).Select(Function(i) New ExtrinsicCameraParameters({rvecs(i).Item0, rvecs(i).Item1, rvecs(i).Item2}, {tvecs(i).Item0, tvecs(i).Item1, tvecs(i).Item2})).ToArray()
        Return rms
    End Function

    ''' <summary>
    ''' Calibrates the pose of camera 2 relative to camera 1 with both cameras' intrinsics kept as
    ''' given (unless flags free them). extrinsicParams maps camera-1 coordinates to camera 2.
    ''' Returns the RMS reprojection error in pixels.
    ''' </summary>
    Public Shared Function StereoCalibrate(objectPoints As MCvPoint3D32f()(), imagePoints1 As PointF()(), imagePoints2 As PointF()(), intrinsicParam1 As IntrinsicCameraParameters, intrinsicParam2 As IntrinsicCameraParameters, imageSize As System.Drawing.Size, flags As CALIB_TYPE, termCrit As MCvTermCriteria, ByRef extrinsicParams As ExtrinsicCameraParameters, ByRef foundamentalMatrix As Matrix(Of Double), ByRef essentialMatrix As Matrix(Of Double)) As Double
        Dim K1 = intrinsicParam1.IntrinsicMatrix.ToDoubles(), K2 = intrinsicParam2.IntrinsicMatrix.ToDoubles()
        Dim D1 = intrinsicParam1.Coefficients(), D2 = intrinsicParam2.Coefficients()
        Using R As New Mat(), T As New Mat(), E As New Mat(), F As New Mat()
            Dim rms As Double = Cv2.StereoCalibrate(objectPoints.Select(AddressOf ToCv), imagePoints1.Select(AddressOf ToCv), imagePoints2.Select(AddressOf ToCv),
                                                    K1, D1, K2, D2, New OpenCvSharp.Size(imageSize.Width, imageSize.Height), R, T, E, F, CType(flags, CalibrationFlags),
                                                    New TermCriteria(CriteriaTypes.Count Or CriteriaTypes.Eps, termCrit.max_iter, 0.000001))
            Dim rotation(2, 2) As Double
            For i = 0 To 2
                For j = 0 To 2
                    rotation(i, j) = R.Get(Of Double)(i, j)
                Next
            Next
            Dim rvec As Double() = Nothing
            Dim jacobian As Double(,) = Nothing
            Cv2.Rodrigues(rotation, rvec, jacobian)
            extrinsicParams = New ExtrinsicCameraParameters(rvec, {T.Get(Of Double)(0), T.Get(Of Double)(1), T.Get(Of Double)(2)})
            foundamentalMatrix = ToMatrix(F)
            essentialMatrix = ToMatrix(E)
            Return rms
        End Using
    End Function

    Private Shared Function ToMatrix(m As Mat) As Matrix(Of Double)
        Dim result As New Matrix(Of Double)(m.Rows, m.Cols)
        For i = 0 To m.Rows - 1
            For j = 0 To m.Cols - 1
                result(i, j) = m.Get(Of Double)(i, j)
            Next
        Next
        Return result
    End Function

    ''' <summary>Pose of the board from one view with known intrinsics.</summary>
    Public Shared Function FindExtrinsicCameraParams2(objectPoints As MCvPoint3D32f(), imagePoints As PointF(), intrin As IntrinsicCameraParameters) As ExtrinsicCameraParameters
        Dim rvec(2) As Double, tvec(2) As Double
        Cv2.SolvePnP(ToCv(objectPoints), ToCv(imagePoints), intrin.IntrinsicMatrix.ToDoubles(), intrin.Coefficients(), rvec, tvec, False, SolvePnPMethod.Iterative)
        Return New ExtrinsicCameraParameters(rvec, tvec)
    End Function

    ''' <summary>Pixel positions of the points seen from the pose; mats (Jacobians) are not filled.</summary>
    Public Shared Function ProjectPoints(objectPoints As MCvPoint3D32f(), extrin As ExtrinsicCameraParameters, intrin As IntrinsicCameraParameters, ParamArray mats As Matrix(Of Single)()) As PointF()
        Dim projected As Point2f() = Nothing
        Dim jacobian As Double(,) = Nothing
        Cv2.ProjectPoints(ToCv(objectPoints), extrin.RotationVector, extrin.Translation, intrin.IntrinsicMatrix.ToDoubles(), intrin.Coefficients(), projected, jacobian, 0)
        Return projected.Select(Function(pt) New PointF(pt.X, pt.Y)).ToArray()
    End Function

End Class
