Imports Check3Dcore

''' <summary>
''' Exports reconstructed 3D data from synthetic stereo clicks and checkerboard photos, and compares
''' the numbers with the known points and board. Each test gets a fresh temporary folder from the
''' field initialiser, which Dispose deletes along with its contents.
''' </summary>
Public Class ExportTests
    Implements IDisposable

    Private ReadOnly folder As String = TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CsvHoldsTheReconstructedPointsAndBlanksForAMarkerClickedOnOneSide()
        clsSettings.mySettings = New clsSettings
        Dim rig = StereoRig(150)
        Dim template As New clsMarkerConfig
        template.AddNewMarker()
        template.AddNewMarker()
        Dim ids = template.Markers.Select(Function(m) m.ID).ToList()
        Dim known()() As Double = {New Double() {10, 20, 600}, New Double() {-40, 5, 650}, New Double() {0, -30, 580}}

        Dim trials(1) As clsDigitisationSingleTrial
        For side As Integer = 0 To 1
            trials(side) = clsDigitisationSingleTrial.LoadXML(Path.Combine(folder, side & ".dig"))
            trials(side).FrameCount = 2
            trials(side).AddDigitisationPoint(0, rig(side).Project(known(0)), ids(0))
            trials(side).AddDigitisationPoint(0, rig(side).Project(known(1)), ids(1))
            trials(side).AddDigitisationPoint(1, rig(side).Project(known(2)), ids(0))
        Next
        ' Only the left trial gets marker 2 in frame 1, so that marker is clicked on one side
        ' only.
        trials(0).AddDigitisationPoint(1, rig(0).Project(known(1)), ids(1))

        ' The text that ExportData writes to the CSV file (ctrlExportOptions, a WPF control, does not
        ' load under Mono).
        Dim pair As New clsTrialPair(trials(0), trials(1), template, KnownStereoCalibration(rig, 30, 8))
        ' Skip(1) drops the header line, and blank lines are removed before each row is split on
        ' commas.
        Dim rows = pair.ExportText().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Skip(1).Select(Function(line) line.Split(","c)).ToArray()
        Assert.Equal(2, rows.Length)
        ' Frame 0 holds x, y and z of marker 1 and then of marker 2, while frame 1 holds only
        ' marker 1, since marker 2 lacks a right-hand click there.
        Dim expected()() As Double = {known(0).Concat(known(1)).ToArray(), known(2)}
        For frame As Integer = 0 To 1
            For k As Integer = 0 To expected(frame).Length - 1
                ' Using k + 1 skips the first column; values parse with the invariant culture and
                ' must match to 3 decimal places.
                Assert.Equal(expected(frame)(k), Double.Parse(rows(frame)(k + 1), Globalization.CultureInfo.InvariantCulture), 3)
            Next
        Next
        ' Columns 4 to 6 of frame 1, where marker 2's coordinates would go, must be empty strings.
        Assert.Equal({"", "", ""}, rows(1).Skip(4).Take(3))
    End Sub

    <Fact>
    Public Sub AccuracyCheckMeasuresTheBoardAndSkipsAPairWithoutBoard()
        Dim rig = StereoRig(150)
        Dim angles(,) As Double = {{0, 0, 0}, {25, -10, 5}, {0, 0, 0}}
        Dim files() As List(Of String) = {New List(Of String), New List(Of String)}
        For i As Integer = 0 To 2
            ' Five squares per side give 4 x 4 inner corners, and the calibration below uses the
            ' same count.
            Dim pose = BoardPose(angles(i, 0), angles(i, 1), angles(i, 2), 600, 5, 30)
            For side As Integer = 0 To 1
                files(side).Add(Path.Combine(folder, side & "_" & i & ".bmp"))
                ' Pair 2 shows no board.
                Dim photo = If(i = 2, PinholeCamera.ToBitmap(New Byte(640 * 480 * 3 - 1) {}, 640, 480), rig(side).DrawBoard(pose(0), pose(1), 5, 30))
                photo.Save(files(side)(i), Imaging.ImageFormat.Bmp)
            Next
        Next

        Dim check As New clsAccuracyCheckerboard(30, 5, KnownStereoCalibration(rig, 30, 5), files(0), files(1))
        check.RunExtractionProcess()
        Dim output = Path.Combine(folder, "accuracy.csv")
        check.Reconstruct(output)

        ' Skip(2) passes over the two header lines of the accuracy file.
        Dim rows = File.ReadAllLines(output).Skip(2).Select(Function(line) line.Split(","c)).ToArray()
        Assert.Equal(12, rows.Length)
        ' Column 0 names the pair, so pair 2, which has no board, must add no rows.
        Assert.Equal({"0", "1"}, rows.Select(Function(r) r(0)).Distinct())
        For Each r In rows
            ' Columns 7 and 8 must agree within 1 percent in every row.
            Assert.InRange(Double.Parse(r(8)) / Double.Parse(r(7)), 0.99, 1.01)
        Next
    End Sub

End Class
