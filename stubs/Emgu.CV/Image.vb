' Stand-in for Emgu CV 2.x (not served): an image held in an OpenCvSharp Mat.

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports OpenCvSharp

''' <summary>
''' 8-bit image with one channel (Gray) or three, kept blue, green, red as a Bitmap keeps them.
''' </summary>
Public Class Image(Of TColor As {Structure, IColor}, TDepth As Structure)
    Implements IDisposable

    Friend ReadOnly Mat As Mat

    Friend Sub New(mat As Mat)
        Me.Mat = mat
    End Sub

    Public Sub New(bmp As Bitmap)
        Dim bgr As New Mat(bmp.Height, bmp.Width, MatType.CV_8UC3)
        Using copy As Bitmap = bmp.Clone(New Rectangle(0, 0, bmp.Width, bmp.Height), PixelFormat.Format24bppRgb)
            Dim data As BitmapData = copy.LockBits(New Rectangle(0, 0, copy.Width, copy.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Dim row(copy.Width * 3 - 1) As Byte
            For y = 0 To copy.Height - 1
                Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length)
                Marshal.Copy(row, 0, bgr.Ptr(y), row.Length)
            Next
            copy.UnlockBits(data)
        End Using
        If New TColor().Dimension = 1 Then
            Mat = New Mat()
            Cv2.CvtColor(bgr, Mat, ColorConversionCodes.BGR2GRAY)
            bgr.Dispose()
        Else
            Mat = bgr
        End If
    End Sub

    ''' <summary>Refines corner positions in place; one array per channel, only the first is used.</summary>
    Public Sub FindCornerSubPix(corners As PointF()(), win As System.Drawing.Size, zeroZone As System.Drawing.Size, criteria As [Structure].MCvTermCriteria)
        Dim refined = Cv2.CornerSubPix(Mat, corners(0).Select(Function(pt) New Point2f(pt.X, pt.Y)), New OpenCvSharp.Size(win.Width, win.Height),
                                       New OpenCvSharp.Size(zeroZone.Width, zeroZone.Height), New TermCriteria(CriteriaTypes.Count, criteria.max_iter, 0))
        For i = 0 To refined.Length - 1
            corners(0)(i) = New PointF(refined(i).X, refined(i).Y)
        Next
    End Sub

    ''' <summary>Equalizes the histogram of each channel, in place.</summary>
    Public Sub _EqualizeHist()
        Dim channels() As Mat = Cv2.Split(Mat)
        For Each channel In channels
            Cv2.EqualizeHist(channel, channel)
        Next
        Cv2.Merge(channels, Mat)
    End Sub

    ''' <summary>Adds a colour to every pixel; results saturate at 0 and 255.</summary>
    Public Function Add(value As TColor) As Image(Of TColor, TDepth)
        Dim result As New Mat()
        Dim colour As Object = value
        Dim scalar As Scalar = If(TypeOf colour Is [Structure].Bgr, New Scalar(colour.Blue, colour.Green, colour.Red), New Scalar(0))
        Cv2.Add(Mat, scalar, result)
        Return New Image(Of TColor, TDepth)(result)
    End Function

    ''' <summary>Frees the image's native memory.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Mat.Dispose()
    End Sub

    Public ReadOnly Property Bitmap As Bitmap
        Get
            Return ToBitmap()
        End Get
    End Property

    Public Function ToBitmap() As Bitmap
        Dim bgr As Mat = Mat
        If Mat.Channels() = 1 Then
            bgr = New Mat()
            Cv2.CvtColor(Mat, bgr, ColorConversionCodes.GRAY2BGR)
        End If
        Dim bmp As New Bitmap(bgr.Cols, bgr.Rows, PixelFormat.Format24bppRgb)
        Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        Dim row(bmp.Width * 3 - 1) As Byte
        For y = 0 To bmp.Height - 1
            Marshal.Copy(bgr.Ptr(y), row, 0, row.Length)
            Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length)
        Next
        bmp.UnlockBits(data)
        Return bmp
    End Function

End Class
