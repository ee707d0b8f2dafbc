' Converts a lens-distorted pixel position into the position it would have without radial and/or
' tangential distortion, using a stored camera calibration, and measures how far the point moved.
' CalculateDistortion calls CalUnDistortedPoints, which undistorts with Emgu CV and maps the
' result back to pixels through the fc and cc properties, both read from the same intrinsic
' matrix.
Imports System.Drawing
Imports Emgu.CV
Imports Emgu.CV.Structure


Public Class clsLensDistortions
    Dim intrinsicParams As Emgu.CV.IntrinsicCameraParameters


    Public Sub New(ByVal intrinsicParams As Emgu.CV.IntrinsicCameraParameters)
        Me.intrinsicParams = intrinsicParams

    End Sub

    Public Function CalUnDistortedPoints(ByVal DistortedPoint As Windows.Point, ByVal IsCalculateRadial As Boolean, ByVal IsCalculateTangential As Boolean) As Windows.Point

        ' With no calibration the function returns the default Point (0, 0).
        If intrinsicParams Is Nothing Then Exit Function

        ' Terms are zeroed in a copy, so the calibration's own coefficients stay as they are.
        ' Rows 0-1 are radial, 2-3 tangential.
        Dim params As New Emgu.CV.IntrinsicCameraParameters With {.IntrinsicMatrix = intrinsicParams.IntrinsicMatrix}
        ' All five coefficients are copied, and row 4 is never zeroed by the flags below.
        For i As Integer = 0 To 4
            params.DistortionCoeffs.Data(i, 0) = intrinsicParams.DistortionCoeffs.Data(i, 0)
        Next
        If Not IsCalculateRadial Then
            params.DistortionCoeffs.Data(0, 0) = 0.0
            params.DistortionCoeffs.Data(1, 0) = 0.0
        End If
        If Not IsCalculateTangential Then
            params.DistortionCoeffs.Data(2, 0) = 0.0
            params.DistortionCoeffs.Data(3, 0) = 0.0
        End If

        Dim points() As PointF = {New PointF With {.X = CSng(DistortedPoint.X), .Y = CSng(DistortedPoint.Y)}}

        Dim UndistortedPoints() As PointF
        UndistortedPoints = params.Undistort(points, Nothing, Nothing)

        Dim pt As New Windows.Point
        ' Undistort with no rectification and no new projection matrix returns normalized
        ' coordinates, so they are scaled by focal length and shifted by the principal point; for
        ' example, normalized X 0.1 with fx 800 and cx 320 gives 400.
        pt.X = (UndistortedPoints(0).X * Me.fc.X) + Me.cc.X
        pt.Y = (UndistortedPoints(0).Y * Me.fc.Y) + Me.cc.Y

        Return pt

    End Function


    Public ReadOnly Property fc As Windows.Point
        Get
            Dim pt As New Windows.Point(intrinsicParams.IntrinsicMatrix(0, 0), intrinsicParams.IntrinsicMatrix(1, 1))
            Return pt
        End Get
    End Property
    Public ReadOnly Property cc As Windows.Point
        Get
            Dim pt As New Windows.Point(intrinsicParams.IntrinsicMatrix(0, 2), intrinsicParams.IntrinsicMatrix(1, 2))
            Return pt
        End Get
    End Property

    ''' <summary>
    ''' The distortion is the pixel distance between the input point and the corrected point; an
    ''' offset of 3 in X and 4 in Y gives 5.
    ''' </summary>
    Public Function CalculateDistortion(ByVal DistortedPoint As Windows.Point, ByVal IsCalculateRadial As Boolean, ByVal IsCalculateTangential As Boolean) As Single

        Dim UnDistortedPoint As Windows.Point = CalUnDistortedPoints(DistortedPoint, IsCalculateRadial, IsCalculateTangential)


        Dim dist As Single
        dist = Math.Sqrt((DistortedPoint.X - UnDistortedPoint.X) ^ 2 + ((DistortedPoint.Y - UnDistortedPoint.Y) ^ 2))

        Return dist
    End Function
End Class
