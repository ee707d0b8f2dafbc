' Stand-in for Emgu CV 2.x (not served): camera parameters, handing the work on to OpenCvSharp4.

Imports OpenCvSharp

''' <summary>Camera matrix [fx 0 cx; 0 fy cy; 0 0 1] and distortion k1, k2, p1, p2, k3.</summary>
Public Class IntrinsicCameraParameters

    Public Property IntrinsicMatrix As Matrix(Of Double)
    Public Property DistortionCoeffs As Matrix(Of Double)

    Public Sub New()
        IntrinsicMatrix = New Matrix(Of Double)(3, 3)
        IntrinsicMatrix(2, 2) = 1
        DistortionCoeffs = New Matrix(Of Double)(5, 1)
    End Sub

    Friend Function Coefficients() As Double()
        Return DistortionCoeffs.ToDoubles().Cast(Of Double).ToArray()
    End Function

    Friend Sub SetCoefficients(values As Double())
        Dim column(values.Length - 1, 0) As Double
        For i = 0 To values.Length - 1
            column(i, 0) = values(i)
        Next
        DistortionCoeffs.SetDoubles(column)
    End Sub

    ''' <summary>
    ''' Removes the lens distortion from pixel points. With no rectification R and no new
    ''' projection P the result is in normalized coordinates, as OpenCV gives it.
    ''' </summary>
    Public Function Undistort(src As PointF(), R As Matrix(Of Double), P As Matrix(Of Double)) As PointF()
        Using source = Mat.FromArray(src.Select(Function(pt) New Point2f(pt.X, pt.Y)).ToArray())
            Using K = Mat.FromArray(IntrinsicMatrix.ToDoubles()), D = Mat.FromArray(Coefficients()), result As New Mat()
                Using Rm = If(R Is Nothing, Nothing, Mat.FromArray(R.ToDoubles())), Pm = If(P Is Nothing, Nothing, Mat.FromArray(P.ToDoubles()))
                    Cv2.UndistortPoints(source, result, K, D, Rm, Pm)
                End Using
                Return Enumerable.Range(0, src.Length).Select(Function(i)
                                                                  Dim pt = result.Get(Of Point2f)(i)
                                                                  Return New PointF(pt.X, pt.Y)
                                                              End Function).ToArray()
            End Using
        End Using
    End Function

    ''' <summary>The image as the ideal pinhole camera would have taken it.</summary>
    Public Function Undistort(Of TColor As {Structure, IColor}, TDepth As Structure)(src As Image(Of TColor, TDepth)) As Image(Of TColor, TDepth)
        Dim result As New Mat()
        Using K = Mat.FromArray(IntrinsicMatrix.ToDoubles()), D = Mat.FromArray(Coefficients())
            Cv2.Undistort(src.Mat, result, K, D)
        End Using
        Return New Image(Of TColor, TDepth)(result)
    End Function

End Class

''' <summary>Pose of a board (or of a second camera): rotation vector and translation.</summary>
Public Class ExtrinsicCameraParameters

    Friend RotationVector As Double()
    Friend Translation As Double()

    Friend Sub New(rotation As Double(), translation As Double())
        RotationVector = rotation
        Me.Translation = translation
    End Sub

    ''' <summary>[R | t], 3 x 4: a point X in the first frame is R X + t in the second.</summary>
    Public ReadOnly Property ExtrinsicMatrix As Matrix(Of Double)
        Get
            Dim rotation As Double(,) = Nothing
            Dim jacobian As Double(,) = Nothing
            Cv2.Rodrigues(RotationVector, rotation, jacobian)
            Dim result As New Matrix(Of Double)(3, 4)
            For r = 0 To 2
                For c = 0 To 2
                    result(r, c) = rotation(r, c)
                Next
                result(r, 3) = Translation(r)
            Next
            Return result
        End Get
    End Property

End Class
