Imports Emgu.CV.Structure

Partial Public Class clsCameraCalibrationParameters

    ''' <summary>
    ''' A square board of NumberOfSquares squares each way, each SquareSize long (the two values of
    ''' ctrlBoardDetails).
    ''' </summary>
    Public Sub New(ByVal SquareSize As Single?, ByVal NumberOfSquares As Single?)
        Me.dateCreated = Now
        Me.SquareSize = SquareSize
        Me.SquareCount = New System.Windows.Size(NumberOfSquares, NumberOfSquares)
    End Sub

    ''' <summary>
    ''' The board's inner corners in board units, z = 0, row by row as ExtractCorners returns them.
    ''' </summary>
    Public ReadOnly Property ObjPoints As MCvPoint3D32f()
        Get
            Dim CornersPerRow As Integer = SquareCount.Width - 1
            Dim Rows As Integer = SquareCount.Height - 1
            Dim points(CornersPerRow * Rows - 1) As MCvPoint3D32f
            For row As Integer = 0 To Rows - 1
                For col As Integer = 0 To CornersPerRow - 1
                    points(row * CornersPerRow + col) = New MCvPoint3D32f(col * SquareSize, row * SquareSize, 0)
                Next
            Next
            Return points
        End Get
    End Property

    ''' <summary>
    ''' Extracts the corners of every photo, then calibrates. Photos where no board is found are
    ''' left out of the calibration and come back marked as excluded with no corners.
    ''' </summary>
    Public Function RunInitialCalibrationWithFilelist(ByVal files As List(Of String), ByVal IsFixPrincipalPoint As Boolean, ByVal IsCalculateRadialDistortion As Boolean, ByVal IsCalculateTangentialDistortion As Boolean, ByVal CameraIndex As Integer, ByVal indicesToExclude As List(Of Integer)) As List(Of clsReprojErrors)
        Me.files = files
        ReDim ExtractedCorners(files.Count - 1)
        ReDim objectPointsForAllFrames(files.Count - 1)
        _NumberOfImagesWhereCornersFound = 0

        ' Every frame without corners goes into the exclusion list, once.
        Dim excluded As New List(Of Integer)
        If indicesToExclude IsNot Nothing Then excluded.AddRange(indicesToExclude)

        For i As Integer = 0 To files.Count - 1
            RaiseEvent _MessageDelegate("Extracting corners from image " & (i + 1) & " of " & files.Count)
            Dim bmp As Bitmap = clsImageUtilities.LoadPhoto(files(i))
            Dim corners As List(Of System.Windows.Point) = Nothing
            If bmp IsNot Nothing Then
                ImageSize = New System.Windows.Size(bmp.Width, bmp.Height)
                corners = ExtractCorners(bmp, i, SquareCount.Width)
            End If

            If corners Is Nothing Then
                If Not excluded.Contains(i) Then excluded.Add(i)
            Else
                ExtractedCorners(i) = corners.Select(Function(pt) New PointF(pt.X, pt.Y)).ToArray()
                objectPointsForAllFrames(i) = ObjPoints
                _NumberOfImagesWhereCornersFound += 1
                RaiseEvent _PointsFound(bmp, corners)
            End If
        Next

        Return RefineCalibration(IsFixPrincipalPoint, IsCalculateRadialDistortion, IsCalculateTangentialDistortion, excluded)
    End Function

End Class
