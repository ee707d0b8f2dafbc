Imports Check3Dcore

''' <summary>
''' Runs stereo calibration, 3D reconstruction and a change of reference frame against a rig of two
''' distortion-free pinhole cameras 150 units apart, whose true pose and intrinsics are known. It
''' also checks a calibration file round trip. Each test gets its own temporary folder from the
''' field initialiser, which Dispose removes with its contents.
''' </summary>
Public Class StereoCalibrationTests
    Implements IDisposable

    Private ReadOnly folder As String = TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Gives the Euclidean distance between two reconstructed points, used to measure board
    ''' squares.
    ''' </summary>
    Private Shared Function Distance(ByVal a As clsStereoCalibration.POINT_3D, ByVal b As clsStereoCalibration.POINT_3D) As Double
        Return Math.Sqrt((a.x - b.x) ^ 2 + (a.y - b.y) ^ 2 + (a.z - b.z) ^ 2)
    End Function

    <Fact>
    Public Sub StereoCalibrationOfPhotoPairsGivesTheBaselineAndTheBoardSize()
        Dim rig = StereoRig(150)
        Dim known = KnownStereoCalibration(rig, 30, 8)
        ' The calibration is built from the known intrinsics only, so Rotation and Translation
        ' must be estimated from the photo pairs.
        Dim calib As New clsStereoCalibration(known.Cameras(0), known.Cameras(1))
        Dim angles(,) As Double = {{0, 0, 0}, {30, 0, 0}, {-30, 0, 15}, {0, 25, 0}, {20, -20, -10}}
        Dim files() As List(Of String) = {New List(Of String), New List(Of String)}
        For i As Integer = 0 To angles.GetLength(0) - 1
            Dim pose = BoardPose(angles(i, 0), angles(i, 1), angles(i, 2), 600, 8, 30)
            For side As Integer = 0 To 1
                files(side).Add(Path.Combine(folder, side & "_" & i & ".bmp"))
                rig(side).DrawBoard(pose(0), pose(1), 8, 30).Save(files(side)(i), Imaging.ImageFormat.Bmp)
            Next
        Next

        ' All five pairs show the board, so all five are expected to be used.
        Assert.Equal(5, calib.RunStereoCalibration(files(0), files(1)))
        Assert.InRange(calib.ProjError, 0, 0.5)
        ' The right camera's T is its rotation applied to (-150, 0, 0); a rotation keeps length,
        ' so the length of T is 150, and the range 148 to 152 allows 2 units either way.
        Assert.InRange(Math.Sqrt(calib.Translation.Sum(Function(t) t * t)), 148, 152)

        ' These are corners from pair 1, whose board is tilted 30 degrees about X, with one list
        ' per camera.
        Dim corners = files.Select(Function(f) clsCameraCalibrationParameters.ExtractCorners(clsImageUtilities.LoadPhoto(f(1)), 1, 8)).ToList()
        Dim points = calib.Return3DCoords(corners(0), corners(1))
        ' An 8-square board has 7 x 7 = 49 inner corners.
        Assert.Equal(49, points.Count)
        For row As Integer = 0 To 6
            For col As Integer = 0 To 5
                ' Neighbours within each row of 7 must lie one 30-unit square apart, within 1
                ' percent.
                Assert.InRange(Distance(points(row * 7 + col), points(row * 7 + col + 1)), 29.7, 30.3)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ChangeOfReferencePutsTheOriginAndAxesOnTheClickedPoints()
        Dim rig = StereoRig(150)
        Dim calib = KnownStereoCalibration(rig, 30, 8)
        Dim O() As Double = {-50, 20, 650}
        ' XPoint lies 100 units from O in the X-Z plane at 0.3 radians. YPoint is not
        ' perpendicular to that direction, so the test also covers a Y click lying off the true Y
        ' axis.
        Dim XPoint() As Double = {O(0) + 100 * Math.Cos(0.3), O(1), O(2) + 100 * Math.Sin(0.3)}
        Dim YPoint() As Double = {O(0) + 10, O(1) + 80, O(2) - 20}
        ' 40 units from the origin along X x (Y - O), the right-handed Z axis.
        Dim a() As Double = {XPoint(0) - O(0), XPoint(1) - O(1), XPoint(2) - O(2)}
        Dim b() As Double = {YPoint(0) - O(0), YPoint(1) - O(1), YPoint(2) - O(2)}
        Dim n() As Double = {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        Dim length = Math.Sqrt(n.Sum(Function(v) v * v))
        Dim Above() As Double = {O(0) + 40 * n(0) / length, O(1) + 40 * n(1) / length, O(2) + 40 * n(2) / length}

        ' Clicks are exact pinhole projections with no noise.
        Dim clicks = Function(side As Integer, pts As Double()()) pts.Select(Function(p) rig(side).Project(p)).ToList()
        calib.CalculateChangeOfReference(clicks(0, {O, XPoint, YPoint}), clicks(1, {O, XPoint, YPoint}))
        Dim result = calib.Return3DCoords(clicks(0, {O, XPoint, Above}), clicks(1, {O, XPoint, Above}))

        ' O must become the origin and XPoint must become (100, 0, 0), both to 3 decimal places.
        Assert.Equal(0, result(0).x, 3)
        Assert.Equal(0, result(0).y, 3)
        Assert.Equal(0, result(0).z, 3)
        Assert.Equal(100, result(1).x, 3)
        Assert.Equal(0, result(1).y, 3)
        Assert.Equal(0, result(1).z, 3)
        ' Only the z of Above is checked; a value of 40 means the new Z axis follows X x (Y - O).
        Assert.Equal(40, result(2).z, 3)
    End Sub

    <Fact>
    Public Sub SavedCalibrationFileLoadsDeletesAndRejectsABrokenFile()
        Dim rig = StereoRig(150)
        Dim calib = KnownStereoCalibration(rig, 30, 8)
        Dim left = New List(Of System.Windows.Point) From {New System.Windows.Point(300, 200), New System.Windows.Point(350, 260)}
        Dim right = New List(Of System.Windows.Point) From {New System.Windows.Point(310, 210), New System.Windows.Point(330, 250)}

        Assert.True(calib.SaveXML(folder, ""))
        ' Saving again into a folder that already holds the file must also return True.
        Assert.True(calib.SaveXML(folder, ""))
        Dim loaded = clsStereoCalibration.LoadXML(calib.filename(folder))
        Assert.Equal(calib.UniqueID, loaded.UniqueID)
        Assert.Equal(calib.Return3DCoords(left, right), loaded.Return3DCoords(left, right))

        loaded.DeleteCalibration(folder)
        Assert.False(File.Exists(calib.filename(folder)))

        Dim broken = Path.Combine(folder, "broken.ck3d")
        File.WriteAllText(broken, "<clsStereoCalibration><Cameras>")
        ' A truncated file is expected to load as Nothing rather than throw.
        Assert.Null(clsStereoCalibration.LoadXML(broken))
    End Sub

End Class
