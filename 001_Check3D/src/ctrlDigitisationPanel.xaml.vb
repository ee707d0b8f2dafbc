' Shows one camera's image for digitising, drawing the saved point annotations and a live cursor
' marker on a canvas, and reports clicks in unzoomed image pixels through _MouseDown. Image pixels
' are multiplied by the BrightnessGain zoom to get canvas units, and mouse positions are divided
' by it on the way back. Each redraw clears the canvas, re-adds the image, draws every annotation
' and then the cursor preview. Zoom changes, marker changes, mouse moves and the A and Z size keys
' all repeat that sequence.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Check3Dcore

Public Class ctrlDigitisationPanel
    ''' <summary>
    ''' Unzoomed pixel size of the last image shown; UpdateZoom scales it by Zoom to size both the
    ''' canvas and the image.
    ''' </summary>
    Private szImage As Size
    Private _CameraSide As clsAnalysisInfo.CAMERA_SIDE
    ''' <summary>
    ''' Holds the caller's unprocessed bitmap, so a brightness change is applied again to the
    ''' original and not to an already adjusted copy.
    ''' </summary>
    Private _CurrentImage As System.Drawing.Bitmap
    Private _Annotations As List(Of clsDigitisationSingleTrial.DIGITISED_POINT_WITH_MARKER_DETAILS)

    Delegate Sub MouseDownDelegate(ByVal CameraSide As clsAnalysisInfo.CAMERA_SIDE, ByVal ptPixels As Point)
    Public Event _MouseDown As MouseDownDelegate

    WriteOnly Property CameraSide As clsAnalysisInfo.CAMERA_SIDE
        Set(value As clsAnalysisInfo.CAMERA_SIDE)
            _CameraSide = value
            ' The left camera gets a lavender toolbar and any other side gets beige, so the two
            ' panels can be told apart.
            If value = clsAnalysisInfo.CAMERA_SIDE.Left Then
                stpTools.Background = New SolidColorBrush(Colors.Lavender)
            Else
                stpTools.Background = New SolidColorBrush(Colors.Beige)
            End If
        End Set
    End Property

    ReadOnly Property Zoom As Single
        Get
            Return BrightnessGain.Zoom
        End Get
    End Property

    ReadOnly Property Brightness As Single
        Get
            Return BrightnessGain.Brightness
        End Get
    End Property

    Sub ClearImage()
        canvasMain.Children.Clear()
        imgMain.Source = Nothing
    End Sub

    WriteOnly Property CurrentImage As System.Drawing.Bitmap
        Set(value As System.Drawing.Bitmap)

            If value Is Nothing Then
                ClearImage()
            Else
                _CurrentImage = value
                ' The displayed copy can be disposed without disposing the caller's bitmap, which
                ' is kept in _CurrentImage.
                Dim CurrentImage As System.Drawing.Bitmap = New System.Drawing.Bitmap(value)

                ' Processing runs only for a non-zero brightness or a histogram adjustment;
                ' otherwise the plain copy is shown. The unused copy is disposed before it is
                ' replaced.
                If BrightnessGain.Brightness <> 0 OrElse BrightnessGain.IsHistogramAdjustment Then
                    CurrentImage.Dispose()
                    CurrentImage = clsImageProcessing.ProcessImages(_CurrentImage, BrightnessGain.IsHistogramAdjustment, BrightnessGain.Brightness)
                End If

                imgMain.Source = clsImageUtilities.LoadImageSourceFromBitmap(CurrentImage)
                If value Is Nothing Then Exit Property
                szImage.Width = value.Width
                szImage.Height = value.Height
                ' Processing that failed gives Nothing.
                If CurrentImage IsNot Nothing Then CurrentImage.Dispose()
            End If
            ' Runs after both branches; after ClearImage the canvas keeps the previous image's
            ' size because szImage is left unchanged.
            UpdateZoom()
        End Set
    End Property

    Private Sub UpdateZoom()
        ' For a 640 by 480 image at Zoom 1.5, the canvas and the image both become 960 by 720.
        canvasMain.Width = szImage.Width * Zoom
        canvasMain.Height = szImage.Height * Zoom
        imgMain.Width = szImage.Width * Zoom
        imgMain.Height = szImage.Height * Zoom
        RefreshAnnotations()
        RefreshCurrentCursorPosition()
    End Sub

    Private Sub BrightnessGain_ValueChanged() Handles BrightnessGain._ValueChanged
        ' Assigning the stored original runs the whole setter again, so the new brightness is
        ' applied to the unprocessed bitmap.
        CurrentImage = _CurrentImage
    End Sub

    WriteOnly Property Annotations As List(Of clsDigitisationSingleTrial.DIGITISED_POINT_WITH_MARKER_DETAILS)
        Set(value As List(Of clsDigitisationSingleTrial.DIGITISED_POINT_WITH_MARKER_DETAILS))
            _Annotations = value
            RefreshAnnotations()
        End Set
    End Property


    Sub RefreshAnnotations()
        ' Clearing and then re-adding the image removes the previous cursor preview and puts every
        ' marker above the image.
        canvasMain.Children.Clear()
        canvasMain.Children.Add(imgMain)
        If _Annotations Is Nothing OrElse _Annotations.Count = 0 Then Exit Sub
        ' Nothing is drawn until UpdateCurrentMarker has supplied a template, because each
        ' annotation's colour, size and label come from the template entry for its MarkerID.
        If _CurrentMarkerTemplate Is Nothing Then Exit Sub

        For i = 0 To _Annotations.Count - 1
            Dim MarkerID As Integer = _Annotations(i).MarkerID
            Dim m As clsMarkerConfig.MARKER = _CurrentMarkerTemplate.Marker(MarkerID)
            ' Marker size is stored for each camera side, so the same marker can draw at different
            ' sizes in the left and right panels.
            Dim iSizePixels As Integer = m.Size(_CameraSide)
            Dim c As Color = m.MarkerColor

            If _Annotations(i).MarkerType = clsMarkerConfig.MARKER_TYPE.circle Then
                clsDrawingUtilities.DrawCircle(_Annotations(i).ptPixels, iSizePixels, c, canvasMain, Zoom)
            Else
                ' Crosshair lines lie over the image and would take the mouse events, so they pass
                ' clicks and moves to the image handlers. These measure against imgMain, so
                ' digitising still works with the pointer on a line.
                Dim lstLine As List(Of Line) = clsDrawingUtilities.DrawCrosshairs(_Annotations(i).ptPixels, iSizePixels, c, canvasMain, Zoom)
                For j As Integer = 0 To lstLine.Count - 1
                    AddHandler lstLine.Item(j).PreviewMouseDown, AddressOf imgMain_PreviewMouseDown
                    AddHandler lstLine.Item(j).PreviewMouseMove, AddressOf imgMain_PreviewMouseMove

                Next

            End If
            ' Labels are drawn only when IsShowMarkers is set, which needs mySettings to be loaded
            ' already.
            If clsSettings.mySettings.IsShowMarkers Then

                Dim text As String
                text = m.label
                clsDrawingUtilities.DrawText(text, _Annotations(i).ptPixels, canvasMain, Zoom, 10, New Point(iSizePixels, iSizePixels), c)
            End If


        Next

    End Sub

    Private Sub BrightnessGain__ZoomChanged(ByVal Zoom As Single) Handles BrightnessGain._ZoomChanged
        UpdateZoom()
    End Sub

    Private Sub imgMain_PreviewMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles imgMain.PreviewMouseDown
        Dim pt As Point = e.GetPosition(imgMain)
        ' Dividing by Zoom turns the canvas position into image pixels: a click at 300,150 with
        ' Zoom 1.5 is reported as 200,100.
        pt.X = pt.X / Zoom
        pt.Y = pt.Y / Zoom
        RaiseEvent _MouseDown(_CameraSide, pt)
    End Sub

    Private _CurrentMarkerTemplate As clsMarkerConfig
    Private _CurrentMarkerID As Integer
    Private _CurrentMarker As clsMarkerConfig.MARKER


    Sub UpdateCurrentMarker(ByVal CurrentMarkerTemplate As clsMarkerConfig, ByVal CurrentMarkerID As Integer)

        'The current marker modified
        If CurrentMarkerTemplate Is Nothing Then
            Exit Sub
        End If
        _CurrentMarkerTemplate = CurrentMarkerTemplate
        _CurrentMarkerID = CurrentMarkerID
        _CurrentMarker = _CurrentMarkerTemplate.Marker(_CurrentMarkerID)
        RefreshAnnotations()
        RefreshCurrentCursorPosition()
    End Sub

    Dim ptCursor As Point
    Private Sub imgMain_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles imgMain.PreviewMouseMove
        ' When the current marker's ID is 0, the cursor is not tracked and no preview is drawn.
        If _CurrentMarker.ID = 0 Then Exit Sub
        ptCursor = e.GetPosition(imgMain)

        ptCursor.X = ptCursor.X / Zoom
        ptCursor.Y = ptCursor.Y / Zoom


        ' The canvas is cleared on every redraw, so each mouse move draws all annotations again
        ' before the preview.
        RefreshAnnotations()
        RefreshCurrentCursorPosition()
        lblStatus.Content = Math.Round(ptCursor.X, 1) & "," & Math.Round(ptCursor.Y, 1)
        ' Focus moves to the image so that A and Z key presses reach this control's KeyDown
        ' handler while the pointer is over it.
        imgMain.Focus()

    End Sub

    Private Sub RefreshCurrentCursorPosition()
        ' An X of 0 means there is no cursor, which MouseLeave sets up by resetting ptCursor; a
        ' real position at X 0 is skipped as well.
        If ptCursor.X = 0 Then Exit Sub
        If _CurrentMarker.markerType = clsMarkerConfig.MARKER_TYPE.circle Then
            clsDrawingUtilities.DrawCircle(ptCursor, _CurrentMarker.Size(_CameraSide), _CurrentMarker.MarkerColor, canvasMain, Zoom)
        Else
            Dim lstLine As List(Of Line) = clsDrawingUtilities.DrawCrosshairs(ptCursor, _CurrentMarker.Size(_CameraSide), _CurrentMarker.MarkerColor, canvasMain, Zoom)
            For j As Integer = 0 To lstLine.Count - 1
                AddHandler lstLine.Item(j).PreviewMouseDown, AddressOf imgMain_PreviewMouseDown
                AddHandler lstLine.Item(j).PreviewMouseMove, AddressOf imgMain_PreviewMouseMove

            Next
        End If

        ' The preview label is drawn at size 14, while saved annotations use 10.
        clsDrawingUtilities.DrawText(_CurrentMarker.label, ptCursor, canvasMain, Zoom, 14, New Point(_CurrentMarker.Size(_CameraSide), _CurrentMarker.Size(_CameraSide)), _CurrentMarker.MarkerColor)
    End Sub

    Private Sub ctrlDigitisationPanel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        'Adjust Marker size
        Dim Adjustment As Single = 0
        If e.Key = Key.A Then
            Adjustment = 1
        ElseIf e.Key = Key.Z Then
            Adjustment = -1
        End If

        If Adjustment <> 0 Then
            ' Each A press adds 1 and each Z press subtracts 1 from this camera side's size, so a
            ' size of 5 becomes 6 after A. The template is updated and saved on every press.
            _CurrentMarker.Size(_CameraSide) += Adjustment
            _CurrentMarkerTemplate.UpdateMarker(_CurrentMarker)
            _CurrentMarkerTemplate.SaveXML()


            RefreshAnnotations()
            RefreshCurrentCursorPosition()
        End If


    End Sub

    Private Sub ctrlDigitisationPanel_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        ' Resetting ptCursor to 0,0 stops RefreshCurrentCursorPosition from drawing the preview
        ' once the pointer has left.
        ptCursor = Nothing
        RefreshAnnotations()
        RefreshCurrentCursorPosition()
    End Sub

    WriteOnly Property ImageFilename As String
        Set(value As String)
            lblFilename.Text = value
        End Set
    End Property
End Class
