' Shows a bitmap on a canvas at one scale factor and draws a set of points over it as marker
' shapes on the same canvas. Every drawing helper multiplies image-pixel coordinates by the
' current scale, so Scale must be set, or fitted by the indexed image property, before sizes or
' points are assigned. Assigning Points rebuilds the overlay and keeps only the image element.
' SaveFrame renders the image and overlay together into a System.Drawing bitmap by way of an
' in-memory PNG.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Windows.Input

<Serializable>
Partial Public Class ctrlPointViewer
    Inherits UserControl

    Public WriteOnly Property ImageWidth As Integer
        Set(value As Integer)
            ' Canvas and image get the same scaled size so that overlay coordinates line up with
            ' image pixels. _Scale is read at this moment, so changing Scale later does not resize
            ' them.
            cnvMain.Width = value * _Scale
            imgMain.Width = value * _Scale
        End Set
    End Property

    Public WriteOnly Property ImageHeight As Integer
        Set(value As Integer)
            cnvMain.Height = value * _Scale
            imgMain.Height = value * _Scale
        End Set
    End Property

    ''' <summary>
    ''' Zero means no scale has been set yet, and the indexed image property then computes a scale
    ''' that fits the control.
    ''' </summary>
    Private _Scale As Single
    Public WriteOnly Property Scale As Single
        Set(value As Single)
            _Scale = value
        End Set
    End Property

    Default Public WriteOnly Property CurrentImage(ctrlSize As Size) As BitmapSource
        Set(value As BitmapSource)
            If _Scale = 0 AndAlso Not value Is Nothing Then
                ' When no scale is set, the smaller of the width and height ratios is used so the
                ' whole image fits. For example, an 800x600 control and a 1600x900 image give 0.5
                ' and 0.667, so the scale is 0.5.
                Dim dScale As Single = ctrlSize.Width / value.PixelWidth
                If ctrlSize.Height / value.PixelHeight < dScale Then dScale = ctrlSize.Height / value.PixelHeight
                Me.Scale = dScale
            End If

            If Not value Is Nothing Then
                Me.ImageWidth = value.PixelWidth
                Me.ImageHeight = value.PixelHeight
            End If
            imgMain.Source = value
        End Set
    End Property

    Public WriteOnly Property Points As List(Of Point)
        Set(value As List(Of Point))
            cnvMain.Children.Clear()
            cnvMain.Children.Add(imgMain)
            If value Is Nothing OrElse value.Count = 0 Then Exit Property
            ' Assigning the Double square root to an Integer rounds it to the side length of a
            ' square grid stored row by row. For 9 points, iSize is 3 and i is 2.
            Dim iSize As Integer = Math.Sqrt(value.Count)
            Dim i As Integer = iSize - 1
            ' Each point up to the second-to-last gets a blue crosshair and a line to the next
            ' point, in the order the points arrive.
            For iPt = 0 To value.Count - 2
                DrawCrosshairs(value(iPt), 4, Colors.Blue, cnvMain, _Scale)
                DrawLine(value(iPt), value(iPt + 1), Colors.Blue, cnvMain, _Scale, 2)
            Next

            ' With 9 points, the X axis runs from point 0 to point 2, the end of the first row.
            ' The Y axis runs to point 9-2-1=6, the start of the last row.
            DrawLine(value(0), value(i), Colors.Red, cnvMain, _Scale, 4)
            DrawText(value(i), "X", cnvMain, _Scale)
            DrawLine(value(0), value(value.Count - i - 1), Colors.Red, cnvMain, _Scale, 4)
            DrawText(value(value.Count - i - 1), "Y", cnvMain, _Scale)

            DrawCircle(value(0), 4, Colors.LimeGreen, cnvMain, _Scale)
        End Set
    End Property

    Private Sub DrawText(ptLocation As Point, sText As String, ByRef canvasObj As Canvas, curZoom As Single)
        Dim X As Single = ptLocation.X * curZoom
        Dim Y As Single = ptLocation.Y * curZoom

        Dim txtBlock As New TextBlock()
        ' The font size and the 5-unit offset to the right scale with the zoom, so the label keeps
        ' its place relative to the image.
        txtBlock.FontSize = 40 * curZoom
        txtBlock.FontFamily = New FontFamily("Arial")
        txtBlock.Text = sText
        txtBlock.Foreground = New SolidColorBrush(Colors.Red)
        txtBlock.Arrange(New Rect())
        X += 5 * curZoom
        Canvas.SetLeft(txtBlock, X)
        Canvas.SetTop(txtBlock, Y)
        canvasObj.Children.Add(txtBlock)
    End Sub

    Private Sub DrawCrosshairs(ptCOM As Point, iSize As Integer, color As Color, ByRef canvasObj As Canvas, curZoom As Single)
        ' Both strokes extend iSize image pixels on each side of the centre, and DrawLine applies
        ' the zoom.
        DrawLine(New Point(ptCOM.X - iSize, ptCOM.Y), New Point(ptCOM.X + iSize, ptCOM.Y), color, canvasObj, curZoom, 1)
        DrawLine(New Point(ptCOM.X, ptCOM.Y - iSize), New Point(ptCOM.X, ptCOM.Y + iSize), color, canvasObj, curZoom, 1)
    End Sub

    Private Sub DrawLine(p1 As Point, p2 As Point, color As Color, ByRef canvasObj As Canvas, curZoom As Single, StrokeThickness As Single)
        'exception can occur if canvasObj has been disposed (i.e. if program is trying to close whilst user uses the mouse in the image)
        ' so try do draw else ignore and continue
        Dim line1 As New System.Windows.Shapes.Line()
        line1.Stroke = New SolidColorBrush(color)
        line1.StrokeThickness = StrokeThickness
        Try
            line1.X1 = p1.X * curZoom
            line1.X2 = p2.X * curZoom
            line1.Y1 = p1.Y * curZoom
            line1.Y2 = p2.Y * curZoom
            canvasObj.Children.Add(line1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DrawCircle(ptCentre As Point, radius As Double, color As Color, ByRef canvasObj As Canvas, Optional curZoom As Single = 1, Optional IsSolid As Boolean = True)

        Dim ellipse1 As New System.Windows.Shapes.Ellipse()
        With ellipse1
            .Stroke = New SolidColorBrush(color)
            If IsSolid Then
                .StrokeThickness = 0.6
                .Fill = New SolidColorBrush(color)
            Else
                .StrokeThickness = 2
            End If

            ' The extra 1 gives an odd diameter in image pixels. For example, radius 4 at zoom 0.5
            ' is 4.5 wide and is placed at (x-4)*0.5.
            If radius < 0 Then radius = 1
            .Width = (1 + radius * 2) * curZoom
            .Height = (1 + radius * 2) * curZoom

            Try
                .SetValue(Canvas.LeftProperty, (ptCentre.X - radius) * curZoom)
                .SetValue(Canvas.TopProperty, (ptCentre.Y - radius) * curZoom)
                canvasObj.Children.Add(ellipse1)
            Catch ex As Exception

            End Try
        End With
    End Sub

    Public Function SaveFrame() As System.Drawing.Bitmap

        Dim trans As Transform = cnvMain.LayoutTransform
        ' Int truncates the width, while CInt rounds the height to the nearest integer.
        Dim size = New Size(Int(cnvMain.Width), CInt(cnvMain.Height))

        ' Temporarily remove transform and re-measure, and arrange control to new size
        cnvMain.LayoutTransform = Nothing
        ' With the transform removed, measuring and arranging at the canvas size lets the render
        ' capture the canvas at 1:1.
        cnvMain.Measure(size)
        cnvMain.Arrange(New Rect(size))

        ' Save bitmap as PNG
        Dim png As New PngBitmapEncoder()
        ' At 96 DPI, one bitmap pixel corresponds to one device-independent unit.
        Dim bmp As New RenderTargetBitmap(CInt(size.Width), CInt(size.Height), 96, 96, PixelFormats.Pbgra32)
        bmp.Render(cnvMain)
        Dim myStream = New MemoryStream(2)
        png.Frames.Add(BitmapFrame.Create(bmp))
        png.Save(myStream)

        cnvMain.LayoutTransform = trans


        ' The memory stream is left open, because System.Drawing.Image.FromStream needs it for the
        ' life of the returned image.
        Return CType(System.Drawing.Image.FromStream(myStream), System.Drawing.Bitmap)
    End Function

#Region "Context Menu"

#Region "Save"

    ''' <summary>
    ''' Lets any command bound to this handler run at all times.
    ''' </summary>
    Private Sub AlwaysCanExecute(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub mnuSaveBitmap_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveBitmap.Click
        SaveFrame()
    End Sub
#End Region

#End Region

End Class
