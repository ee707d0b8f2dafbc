Imports Check3Dcore

''' <summary>
''' Calibrates a camera from synthetic checkerboard bitmaps drawn by PinholeCamera with known
''' intrinsics and checks that the estimates land within a few pixels of them. It then checks corner
''' ordering, an XML save and load, and lens-distortion values. Each test instance gets its own
''' temporary folder from the field initialiser, and Dispose deletes it with everything written
''' there.
''' </summary>
Public Class CameraCalibrationTests
    Implements IDisposable

    Private ReadOnly folder As String = TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CalibrationFindsTheKnownCameraAndLeavesOutAPhotoWithoutBoard()
        ' These values differ from the PinholeCamera defaults of 800, 800, 320 and 240, so the
        ' ranges around 820, 330 and 235 below would fail if defaults came back instead of
        ' estimates.
        Dim camera As New PinholeCamera With {.fx = 820, .fy = 820, .cx = 330, .cy = 235}
        Dim angles(,) As Double = {{0, 0, 0}, {40, 0, 0}, {0, 0, 0}, {-40, 0, 10}, {0, 40, 0}, {0, -40, -10}, {30, 30, 5}, {-30, -30, 0}}
        Dim files As New List(Of String)
        For i As Integer = 0 To angles.GetLength(0) - 1
            ' This is an 8-square board of 30-unit squares centred 600 units in front of the
            ' camera, giving 7 x 7 = 49 inner corners.
            Dim pose = BoardPose(angles(i, 0), angles(i, 1), angles(i, 2), 600, 8, 30)
            files.Add(Path.Combine(folder, "img" & i & ".bmp"))
            ' Photo 2 shows no board.
            Dim photo = If(i = 2, PinholeCamera.ToBitmap(New Byte(640 * 480 * 3 - 1) {}, 640, 480), camera.DrawBoard(pose(0), pose(1), 8, 30))
            photo.Save(files(i), Imaging.ImageFormat.Bmp)
        Next

        Dim cal As New clsCameraCalibrationParameters(30, 8)
        Dim results As List(Of clsReprojErrors)
        ' A photo that another program has open for reading still loads.
        Using viewer As New FileStream(files(1), FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The viewer's read handle, opened with FileShare.Read, stays open during calibration,
            ' so loading photo 1 succeeds only if the calibration asks for read access alone.
            results = cal.RunInitialCalibrationWithFilelist(files, False, False, False, 0, Nothing)
        End Using

        Assert.Equal(files.Count, results.Count)
        Assert.False(results(2).IsCornersFound)
        Assert.True(results.Where(Function(r, i) i <> 2).All(Function(r) r.IsCornersFound AndAlso Not r.IsExcluded))
        Assert.Equal(7, cal.NumberOfImagesWhereCornersFound)
        ' This allows the known 820 within 2 pixels, and the lines below allow the same margin for
        ' fy, cx and cy.
        Assert.InRange(cal.fc.X, 818, 822)
        Assert.InRange(cal.fc.Y, 818, 822)
        Assert.InRange(cal.cc.X, 328, 332)
        Assert.InRange(cal.cc.Y, 233, 237)
        ' The drawn camera has no lens distortion, so the reprojection error is held under 0.2
        ' pixels.
        Assert.InRange(cal.projError, 0, 0.2)

        ' The photo list that the form passes keeps the photo without a board excluded.
        Dim refined = cal.RefineCalibration(False, False, False, New List(Of Integer) From {0, 2})
        ' Index 0 is in the passed list, so it is excluded and gets no reprojection error.
        Assert.True(refined(0).IsExcluded)
        Assert.Null(refined(0).ProjError)
        Assert.False(refined(1).IsExcluded)
        Assert.InRange(cal.fc.X, 818, 822)
        ' A list without the photo that has no board leaves it out all the same.
        refined = cal.RefineCalibration(False, False, False, New List(Of Integer) From {0})
        Assert.True(refined(2).IsExcluded)
        ' Removing photo 0 leaves six boards, still enough to keep fx within 2 pixels of 820.
        Assert.InRange(cal.fc.X, 818, 822)
        ' Cameras often write upper-case extensions.
        Assert.True(clsImageUtilities.IsValidFileformat("IMG_0001.JPG"))
    End Sub

    <Fact>
    Public Sub CheckPointOrderGivesRowsFromTheUpperLeftCornerWhateverTheGridOrder()
        ' A 7 x 7 grid turned by 10 degrees, in rows from its upper-left corner in the image.
        Dim a As Double = 10 * Math.PI / 180
        Dim grid(48) As PointF
        For r As Integer = 0 To 6
            For c As Integer = 0 To 6
                ' Column steps run along (cos a, sin a) and row steps along (-sin a, cos a), 20
                ' pixels apart from (200, 100); for r = 0, c = 1 this gives about (219.70,
                ' 103.47).
                grid(r * 7 + c) = New PointF(200 + 20 * c * Math.Cos(a) - 20 * r * Math.Sin(a), 100 + 20 * c * Math.Sin(a) + 20 * r * Math.Cos(a))
            Next
        Next
        ' The eight orders: start at any corner, along rows or along columns.
        For Each byColumns In {False, True}
            For Each flipRows In {False, True}
                For Each flipColumns In {False, True}
                    Dim given(48) As PointF
                    For r As Integer = 0 To 6
                        For c As Integer = 0 To 6
                            Dim gr = If(flipRows, 6 - r, r), gc = If(flipColumns, 6 - c, c)
                            ' byColumns transposes by swapping row and column in the source index,
                            ' and the flips mirror each index as 6 - r or 6 - c.
                            given(r * 7 + c) = If(byColumns, grid(gc * 7 + gr), grid(gr * 7 + gc))
                        Next
                    Next
                    ' Arrays compare element by element, so the result must be exactly the
                    ' canonical row-major order, with no point moved or rounded.
                    Assert.Equal(grid, clsCameraCalibrationParameters.CheckPointOrder(given, 49, 8))
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub SavedCalibrationLoadsWithTheSameParameters()
        Dim cal = New PinholeCamera().KnownCalibration(30, 8)
        cal.kc(0) = -0.2F
        cal.IntrinsicParams.DistortionCoeffs.Data(0, 0) = -0.2
        Dim file = Path.Combine(folder, "calib.xml")
        Assert.True(cal.SaveXML(file, True))

        Dim loaded = clsCameraCalibrationParameters.LoadXML(file)
        Assert.Equal(cal.fc, loaded.fc)
        Assert.Equal(cal.cc, loaded.cc)
        Assert.Equal(cal.kc, loaded.kc)
        Assert.Equal(cal.IntrinsicParams.IntrinsicMatrix.Data, loaded.IntrinsicParams.IntrinsicMatrix.Data)
        Dim points() As PointF = {New PointF(10, 20), New PointF(600, 450)}
        Assert.Equal(cal.UnDistortPoints(points), loaded.UnDistortPoints(points))
        ' With k1 = -0.2 the point (10, 20) near a corner moves, so a calibration that loaded with
        ' zero distortion would fail here.
        Assert.NotEqual(points(0), loaded.UnDistortPoints(points)(0))
    End Sub

    ''' <summary>
    ''' With k1 = -0.3 and principal point (320, 240), distortion should grow with distance from the
    ''' centre: (480, 360) is half way to the corner and (635, 475) is close to it.
    ''' </summary>
    <Fact>
    Public Sub RadialDistortionIsZeroAtThePrincipalPointAndGrowsTowardsTheCorners()
        Dim intrinsics = New PinholeCamera().KnownCalibration(30, 8).IntrinsicParams
        intrinsics.DistortionCoeffs.Data(0, 0) = -0.3
        Dim lens As New clsLensDistortions(intrinsics)

        Dim atCentre = lens.CalculateDistortion(New System.Windows.Point(320, 240), True, True)
        Dim halfway = lens.CalculateDistortion(New System.Windows.Point(480, 360), True, True)
        Dim atCorner = lens.CalculateDistortion(New System.Windows.Point(635, 475), True, True)
        Assert.InRange(atCentre, 0, 0.01)
        Assert.True(halfway > 1)
        Assert.True(atCorner > halfway)
        ' Leaving the radial terms out once does not change later calls.
        Assert.InRange(lens.CalculateDistortion(New System.Windows.Point(480, 360), False, True), 0, 0.01)
        Assert.Equal(halfway, lens.CalculateDistortion(New System.Windows.Point(480, 360), True, True))
    End Sub

End Class
