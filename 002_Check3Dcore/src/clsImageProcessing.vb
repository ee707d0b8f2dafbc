' Loads a System.Drawing bitmap into an Emgu CV BGR byte image and either equalizes its histogram
' in place or adds a constant to all three channels, then returns the result as a bitmap.
Option Strict On

Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Runtime.InteropServices
Imports Emgu.CV.CvEnum
Imports Emgu.CV.UI


Public Class clsImageProcessing

    Public Shared Function ProcessImages(ByVal BitmapInput As System.Drawing.Bitmap, ByVal IsHistogramAdjustment As Boolean, _
                                         ByVal BrightnessAdjustment As Integer) As System.Drawing.Bitmap

        Try

            Dim image = New Image(Of Bgr, Byte)(BitmapInput)

            If IsHistogramAdjustment Then
                ' When equalizing, BrightnessAdjustment is ignored.
                image._EqualizeHist()
            Else
                ' A negative value darkens the image, and byte results are clamped to 0..255.
                Dim ColorBrightnessAdjustment As New Bgr(BrightnessAdjustment, BrightnessAdjustment, BrightnessAdjustment)
                image = image.Add(ColorBrightnessAdjustment)

            End If
            ProcessImages = image.Bitmap


        Catch ex As Exception
            ' The error is shown and Nothing is returned, as LoadImageSourceFromBitmap does.
            MsgBox(ex.Message)
        End Try


    End Function

End Class
