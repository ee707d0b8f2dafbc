' Static helpers that add WPF shapes and text to a Canvas, scaling coordinates given in image
' pixels by a zoom factor. Each method builds its element, positions it, adds it to canvasObj's
' Children and returns it, so the caller can later restyle or remove it. DrawCrosshairs is built
' from two DrawLine calls. Exceptions while positioning or adding are swallowed, so an element is
' returned even if it never reached the canvas.
Option Strict On

Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class clsDrawingUtilities

    Public Shared Function DrawLine(ByVal p1 As Point, ByVal p2 As Point, ByVal color As Color, _
                                        ByRef canvasObj As Canvas, _
                                        Optional ByVal curZoom As Single = 1.0F) As Line

        Dim line As New Line
        line.Stroke = New System.Windows.Media.SolidColorBrush(color)
        ' The stroke thickness is fixed and is not multiplied by curZoom, so lines stay equally
        ' thin at every zoom.
        line.StrokeThickness = 0.6
        Try
            ' Endpoints are scaled individually; for example, p1 (100, 50) at zoom 0.5 lands at
            ' (50, 25) on the canvas.
            line.X1 = p1.X * curZoom
            line.X2 = p2.X * curZoom
            line.Y1 = p1.Y * curZoom
            line.Y2 = p2.Y * curZoom

            canvasObj.Children.Add(line)
        Catch ex As Exception

        End Try

        Return line
    End Function

    Public Shared Function DrawCrosshairs(ByVal ptCOM As Point, ByVal iSize As Integer, ByVal color As Color, _
                                                       ByRef canvasObj As Canvas, ByVal curZoom As Single) As List(Of Line)

        Dim allLines As New List(Of Line)

        ' iSize is in image pixels, so each arm spans 2 * iSize * curZoom on screen; iSize 20 at
        ' zoom 0.25 gives 10.
        allLines.Add(DrawLine(New Point(ptCOM.X - iSize, ptCOM.Y), New Point(ptCOM.X + iSize, ptCOM.Y), color, canvasObj, curZoom))
        allLines.Add(DrawLine(New Point(ptCOM.X, ptCOM.Y - iSize), New Point(ptCOM.X, ptCOM.Y + iSize), color, canvasObj, curZoom))

        Return allLines
    End Function

    Public Shared Function DrawCircle(ByVal ptCentre As Point, ByVal radius As Double, ByVal color As Color, _
                                                      ByRef canvasObj As Canvas, _
                                                      Optional ByVal curZoom As Single = 1.0F) As Ellipse

        Dim ell As New Ellipse
        With ell
            .Stroke = New System.Windows.Media.SolidColorBrush(color)
            .StrokeThickness = 0.6
            ' A negative radius becomes 1, while zero is kept and still yields a one-pixel ellipse
            ' before zoom.
            If radius < 0 Then radius = 1

            ' The diameter 1 + 2 * radius includes the centre pixel, so radius 10 at zoom 0.5
            ' gives a width of 10.5.
            .Width = (1 + radius * 2) * curZoom
            .Height = (1 + radius * 2) * curZoom
            Try
                ' Canvas.Left and Top place the bounding box's top-left corner, so radius is
                ' subtracted to put ptCentre in the middle.
                .SetValue(Canvas.LeftProperty, (ptCentre.X - radius) * curZoom)
                .SetValue(Canvas.TopProperty, (ptCentre.Y - radius) * curZoom)
                canvasObj.Children.Add(ell)
            Catch ex As Exception

            End Try
        End With

        Return ell
    End Function

    Public Shared Function DrawText(ByVal sText As String, ByVal ptCentre As Point, _
                                                      ByRef canvasObj As Canvas, ByVal curZoom As Single, ByVal FontSize As Integer, ByVal offset As Point, ByVal color As Color) As TextBlock

        Dim txt As New TextBlock

        txt.Text = sText
        txt.FontSize = FontSize
        txt.Foreground = New System.Windows.Media.SolidColorBrush(color)

        With txt

            Try
                ' The offset is in image pixels and is scaled with the point, but FontSize is
                ' never scaled by curZoom.
                .SetValue(Canvas.LeftProperty, (ptCentre.X + offset.X) * curZoom)
                .SetValue(Canvas.TopProperty, (ptCentre.Y + offset.Y) * curZoom)
                canvasObj.Children.Add(txt)
            Catch ex As Exception

            End Try
        End With

        Return txt
    End Function

End Class
