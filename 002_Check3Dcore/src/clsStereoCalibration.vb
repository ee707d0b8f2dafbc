Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

''' <summary>
''' A calibrated pair of cameras: each camera's intrinsic calibration, the pose of the right
''' camera relative to the left, and the reference frame that 3D points are given in. Saved with
''' XmlSerializer as a .ck3d file named by UniqueID.
''' </summary>
Public Class clsStereoCalibration

    Public Structure POINT_3D
        Public x, y, z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
    End Structure

    ''' <summary>
    ''' Made when the calibration is made; trials store it.
    ''' </summary>
    Public UniqueID As String
    Public dateCreated As Date

    ''' <summary>
    ''' Left (0) and right (1) cameras.
    ''' </summary>
    Public Cameras(1) As clsCameraCalibrationParameters

    ''' <summary>
    ''' Pose of the right camera, row by row: a point X in left-camera coordinates is Rotation X +
    ''' Translation in right-camera coordinates (board units).
    ''' </summary>
    Public Rotation() As Double = {1, 0, 0, 0, 1, 0, 0, 0, 1}
    Public Translation() As Double = {0, 0, 0}

    ''' <summary>
    ''' Reference frame in left-camera coordinates: its origin, and its X, Y and Z axes as rows.
    ''' </summary>
    Public ReferenceOrigin() As Double = {0, 0, 0}
    Public ReferenceAxes() As Double = {1, 0, 0, 0, 1, 0, 0, 0, 1}

    ''' <summary>
    ''' RMS reprojection error (pixels) of the stereo calibration and the photo pairs it used.
    ''' </summary>
    Public ProjError As Double
    Public PairCount As Integer

    Private Shared serialize As New XmlSerializer(GetType(clsStereoCalibration))

    ''' <summary>
    ''' For XmlSerializer.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal LeftCamera As clsCameraCalibrationParameters, ByVal RightCamera As clsCameraCalibrationParameters)
        UniqueID = RandomString(16, False)
        dateCreated = Now
        Cameras(0) = LeftCamera
        Cameras(1) = RightCamera
    End Sub

    ''' <summary>
    ''' Pairs the photos in list order, finds the board in both photos of each pair and calibrates
    ''' the pose of the right camera with both cameras' intrinsics kept. Returns the pairs used.
    ''' </summary>
    Public Function RunStereoCalibration(ByVal LeftFiles As List(Of String), ByVal RightFiles As List(Of String)) As Integer
        Dim objectPoints As New List(Of MCvPoint3D32f())
        Dim imagePoints() As List(Of PointF()) = {New List(Of PointF()), New List(Of PointF())}
        Dim Files() As List(Of String) = {LeftFiles, RightFiles}

        For i As Integer = 0 To Math.Min(LeftFiles.Count, RightFiles.Count) - 1
            Dim corners(1) As List(Of System.Windows.Point)
            For side As Integer = 0 To 1
                Dim bmp As Bitmap = clsImageUtilities.LoadPhoto(Files(side)(i))
                If bmp IsNot Nothing Then corners(side) = clsCameraCalibrationParameters.ExtractCorners(bmp, i, Cameras(side).SquareCount.Width)
            Next
            If corners(0) Is Nothing OrElse corners(1) Is Nothing Then Continue For

            objectPoints.Add(Cameras(0).ObjPoints)
            For side As Integer = 0 To 1
                imagePoints(side).Add(corners(side).Select(Function(pt) New PointF(pt.X, pt.Y)).ToArray())
            Next
        Next

        PairCount = objectPoints.Count
        If PairCount = 0 Then Return 0

        Dim pose As ExtrinsicCameraParameters = Nothing
        Dim fundamental As Matrix(Of Double) = Nothing
        Dim essential As Matrix(Of Double) = Nothing
        Dim ImageSize As New System.Drawing.Size(Cameras(0).ImageSize.Width, Cameras(0).ImageSize.Height)
        ProjError = CameraCalibration.StereoCalibrate(objectPoints.ToArray(), imagePoints(0).ToArray(), imagePoints(1).ToArray(),
                                                      Cameras(0).IntrinsicParams, Cameras(1).IntrinsicParams, ImageSize,
                                                      CALIB_TYPE.CV_CALIB_FIX_INTRINSIC, New MCvTermCriteria(100), pose, fundamental, essential)
        Dim RT As Matrix(Of Double) = pose.ExtrinsicMatrix
        For r As Integer = 0 To 2
            For c As Integer = 0 To 2
                Rotation(r * 3 + c) = RT(r, c)
            Next
            Translation(r) = RT(r, 3)
        Next
        Return PairCount
    End Function

    ''' <summary>
    ''' 3D points from pixel points clicked in the left and right photos, pairwise, in the
    ''' reference frame. Nothing when either list is Nothing.
    ''' </summary>
    Public Function Return3DCoords(ByVal LeftPoints As List(Of System.Windows.Point), ByVal RightPoints As List(Of System.Windows.Point)) As List(Of POINT_3D)
        If LeftPoints Is Nothing OrElse RightPoints Is Nothing Then Return Nothing

        Dim Output As New List(Of POINT_3D)
        For Each p As Double() In Triangulate(LeftPoints, RightPoints)
            Dim d() As Double = {p(0) - ReferenceOrigin(0), p(1) - ReferenceOrigin(1), p(2) - ReferenceOrigin(2)}
            Output.Add(New POINT_3D(Dot(ReferenceAxes, 0, d), Dot(ReferenceAxes, 3, d), Dot(ReferenceAxes, 6, d)))
        Next
        Return Output
    End Function

    ''' <summary>
    ''' Sets the reference frame from three points in each view, in the order origin, X axis, Y
    ''' axis: X towards the second point, the XY plane through the third, Z by the right-hand rule.
    ''' </summary>
    Public Sub CalculateChangeOfReference(ByVal LeftPoints As List(Of System.Windows.Point), ByVal RightPoints As List(Of System.Windows.Point))
        Dim p As List(Of Double()) = Triangulate(LeftPoints, RightPoints)
        Dim XAxis() As Double = Unit(Subtract(p(1), p(0)))
        Dim ZAxis() As Double = Unit(Cross(XAxis, Subtract(p(2), p(0))))
        Dim YAxis() As Double = Cross(ZAxis, XAxis)
        ReferenceOrigin = p(0)
        ReferenceAxes = XAxis.Concat(YAxis).Concat(ZAxis).ToArray()
    End Sub

    ''' <summary>
    ''' Left-camera coordinates of each pair: the midpoint of the shortest segment between the two
    ''' rays through the undistorted points.
    ''' </summary>
    Private Function Triangulate(ByVal LeftPoints As List(Of System.Windows.Point), ByVal RightPoints As List(Of System.Windows.Point)) As List(Of Double())
        Dim Normalised(1)() As PointF
        Dim Points() As List(Of System.Windows.Point) = {LeftPoints, RightPoints}
        For side As Integer = 0 To 1
            Dim pixels() As PointF = Points(side).Select(Function(pt) New PointF(pt.X, pt.Y)).ToArray()
            Normalised(side) = If(pixels.Length = 0, pixels, Cameras(side).IntrinsicParams.Undistort(pixels, Nothing, Nothing))
        Next

        ' Right camera centre C = -R'T, and a right ray direction d becomes R'd, in left coordinates.
        Dim Centre() As Double = {0, 0, 0}
        For k As Integer = 0 To 2
            Centre(k) = -(Rotation(k) * Translation(0) + Rotation(3 + k) * Translation(1) + Rotation(6 + k) * Translation(2))
        Next

        Dim Output As New List(Of Double())
        For i As Integer = 0 To Math.Min(Normalised(0).Length, Normalised(1).Length) - 1
            Dim d1() As Double = {Normalised(0)(i).X, Normalised(0)(i).Y, 1}
            Dim r() As Double = {Normalised(1)(i).X, Normalised(1)(i).Y, 1}
            Dim d2() As Double = {0, 0, 0}
            For k As Integer = 0 To 2
                d2(k) = Rotation(k) * r(0) + Rotation(3 + k) * r(1) + Rotation(6 + k) * r(2)
            Next
            ' Minimises |s d1 - (C + t d2)|.
            Dim a As Double = Dot(d1, 0, d1), b As Double = Dot(d1, 0, d2), c As Double = Dot(d2, 0, d2)
            Dim d As Double = -Dot(d1, 0, Centre), e As Double = -Dot(d2, 0, Centre)
            Dim denominator As Double = a * c - b * b
            Dim s As Double = (b * e - c * d) / denominator
            Dim t As Double = (a * e - b * d) / denominator
            Output.Add({(s * d1(0) + Centre(0) + t * d2(0)) / 2, (s * d1(1) + Centre(1) + t * d2(1)) / 2, (s * d1(2) + Centre(2) + t * d2(2)) / 2})
        Next
        Return Output
    End Function

    Private Shared Function Dot(ByVal a() As Double, ByVal offset As Integer, ByVal b() As Double) As Double
        Return a(offset) * b(0) + a(offset + 1) * b(1) + a(offset + 2) * b(2)
    End Function

    Private Shared Function Subtract(ByVal a() As Double, ByVal b() As Double) As Double()
        Return {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
    End Function

    Private Shared Function Cross(ByVal a() As Double, ByVal b() As Double) As Double()
        Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
    End Function

    Private Shared Function Unit(ByVal a() As Double) As Double()
        Dim length As Double = Math.Sqrt(Dot(a, 0, a))
        Return {a(0) / length, a(1) / length, a(2) / length}
    End Function

#Region "Files"

    ''' <summary>
    ''' The path of this calibration's own file in a folder.
    ''' </summary>
    Public Function filename(ByVal folder As String) As String
        Return Path.Combine(folder, UniqueID & ".ck3d")
    End Function

    ''' <summary>
    ''' Writes the calibration into the folder as name.ck3d, or under its own name when name is "".
    ''' An existing file is replaced.
    ''' </summary>
    Public Function SaveXML(ByVal folder As String, ByVal name As String) As Boolean
        Dim outputFile As String = If(name = "", filename(folder), Path.Combine(folder, name & ".ck3d"))
        Try
            Using stream As New FileStream(outputFile, FileMode.Create)
                serialize.Serialize(stream, Me)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Nothing when the file cannot be read.
    ''' </summary>
    Public Shared Function LoadXML(ByVal file As String) As clsStereoCalibration
        Try
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                Dim reader As XmlReader = XmlReader.Create(stream, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                Return CType(serialize.Deserialize(reader), clsStereoCalibration)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub DeleteCalibration(ByVal folder As String)
        File.Delete(filename(folder))
    End Sub

#End Region

End Class
