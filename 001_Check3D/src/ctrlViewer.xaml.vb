' Lets the user drop a photo onto the control and click three image points, the origin, the X axis
' end and the Y axis end, that define a local coordinate system. Pointer positions are divided by
' the zoom factor, so UV always holds image pixel coordinates at zoom 1. RefreshAnnotations
' rebuilds the whole canvas from UV, the live cursor and the marker settings whenever any of them
' changes. A click stores the cursor in the slot chosen by CurrentMarkerIndex and copies it to
' OriginPoint, XAxis or YAxis. A point whose X is 0 counts as unset throughout.
Imports Check3Dcore.clsDrawingUtilities
Imports Check3Dcore.clsImageUtilities
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

''' <summary>
''' A specialised photo viewer used for defining and viewing local coordinate system for the model
''' </summary>
Partial Public Class ctrlViewer
   ''' <summary>
   ''' Slot 0 is the origin, 1 the X axis and 2 the Y axis, matching the label arrays in
   ''' RefreshAnnotations and MarkerName.
   ''' </summary>
   Dim UV(2) As Point
   ''' <summary>
   ''' Live pointer position in unzoomed image coordinates; resetting it to (0,0) hides the moving
   ''' marker.
   ''' </summary>
   Dim ptCursor As Point
   Dim _MarkerSize As Integer = 5
   Dim _Zoom As Single = 1
   Dim _MarkerType As clsMarkerConfig.MARKER_TYPE
   Dim __CurrentMarkerIndex As Integer
   ''' <summary>
   ''' Pixel size of the loaded photo, which Zoom scales to size the canvas and image.
   ''' </summary>
   Dim szImage As Size

   ''' <summary>
   ''' Photogrammetrically digitised points
   ''' </summary>
   ReadOnly Property DigitisedPoints() As List(Of Point)
      Get
         Dim list As New List(Of Point)
         For i As Integer = 0 To 2
            ' Only placed points are returned, so list positions need not match marker indices: if
            ' only the Y axis is set, it comes back at index 0.
            If UV(i).X <> 0 Then list.Add(UV(i))
         Next
         Return list
      End Get
   End Property

   Private Sub imgMain_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgMain.PreviewMouseDown
      ptCursor = e.GetPosition(imgMain)
      ' At zoom 2, a click at (200,100) gives (100,50), so stored points don't depend on the
      ' display scale.
      ptCursor.X = ptCursor.X / _Zoom
      ptCursor.Y = ptCursor.Y / _Zoom
      UV(__CurrentMarkerIndex) = ptCursor
      Select Case __CurrentMarkerIndex
         Case 0
            OriginPoint.Point = ptCursor
         Case 1
            XAxis.Point = ptCursor
         Case 2
            YAxis.Point = ptCursor
      End Select
   End Sub

   Private Sub imgMain_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgMain.PreviewMouseMove
      ptCursor = e.GetPosition(imgMain)
      ptCursor.X = ptCursor.X / _Zoom
      ptCursor.Y = ptCursor.Y / _Zoom
      ' Redraws so the marker follows the pointer, and gives the image keyboard focus.
      RefreshAnnotations()
      imgMain.Focus()

   End Sub

   ''' <summary>
   ''' Increment/decrement marker size
   ''' </summary>
   WriteOnly Property MarkerSizeChange() As Integer
      Set(ByVal iSize As Integer)
         ' The value is a change, not a size: a size of 2 changed by -5 gives -3, which is raised
         ' to 1.
         _MarkerSize += iSize
         If _MarkerSize < 1 Then _MarkerSize = 1
         RefreshAnnotations()
      End Set
   End Property

   Public WriteOnly Property Zoom() As Single
      Set(ByVal value As Single)
         ' Only negative values are replaced; zero passes through unchanged.
         If value < 0 Then value = 0.25
         _Zoom = value
         canvasMain.Width = szImage.Width * value
         canvasMain.Height = szImage.Height * value
         imgMain.Width = szImage.Width * value
         imgMain.Height = szImage.Height * value
         ' Clears the cursor so no marker is drawn at a position taken under the old scale.
         ptCursor = New Point

         RefreshAnnotations()
      End Set
   End Property


   Public WriteOnly Property MarkerType() As clsMarkerConfig.MARKER_TYPE
      Set(ByVal value As clsMarkerConfig.MARKER_TYPE)
         ptCursor = New Point
         _MarkerType = value
         RefreshAnnotations()
      End Set
   End Property

   ''' <summary>
   ''' Refresh lines on video images
   ''' </summary>
   Private Sub RefreshAnnotations()
      canvasMain.Children.Clear()
      ' Clearing removes the image too, so it is added back first to sit beneath the annotations.
      canvasMain.Children.Add(imgMain)
      Dim sMarkerTypes() As String = New String() {"Origin", "Xaxis", "Yaxis"}
      For i As Integer = 0 To 2
         If UV(i).X <> 0 Then
            If _MarkerType = clsMarkerConfig.MARKER_TYPE.circle Then
               'draw circle and text
               Check3Dcore.clsDrawingUtilities.DrawCircle(UV(i), _MarkerSize, System.Windows.Media.Colors.Red, canvasMain, _Zoom)
            Else
               Check3Dcore.clsDrawingUtilities.DrawCrosshairs(UV(i), _MarkerSize, System.Windows.Media.Colors.Red, canvasMain, _Zoom)
            End If
            Check3Dcore.clsDrawingUtilities.DrawText(sMarkerTypes(i), UV(i), canvasMain, _Zoom, 14, New Point(_MarkerSize, _MarkerSize), System.Windows.Media.Colors.Red)
         End If
      Next

      ' An axis line is drawn only when the origin and that axis point are both placed.
      If UV(0).X <> 0 AndAlso UV(1).X <> 0 Then DrawLine(UV(0), UV(1), System.Windows.Media.Colors.Red, canvasMain, _Zoom)
      If UV(0).X <> 0 AndAlso UV(2).X <> 0 Then DrawLine(UV(0), UV(2), System.Windows.Media.Colors.Red, canvasMain, _Zoom)

      ' The live marker is labelled with the name of the point the next click will set.
      If ptCursor.X <> 0 Then
         If _MarkerType = clsMarkerConfig.MARKER_TYPE.circle Then
            'draw circle and text
            Check3Dcore.clsDrawingUtilities.DrawCircle(ptCursor, _MarkerSize, System.Windows.Media.Colors.Red, canvasMain, _Zoom)
         Else
            Dim lstLine As List(Of Shapes.Line) = Check3Dcore.clsDrawingUtilities.DrawCrosshairs(ptCursor, _MarkerSize, System.Windows.Media.Colors.Red, canvasMain, _Zoom)

            For Each line As Shapes.Line In lstLine
               ' The crosshair lines lie over the image and receive the pointer, so their events
               ' are routed to the image handlers, keeping clicks and moves working on top of a
               ' line.
               AddHandler line.PreviewMouseDown, AddressOf imgMain_PreviewMouseDown
               AddHandler line.PreviewMouseMove, AddressOf imgMain_PreviewMouseMove
            Next
         End If
         Check3Dcore.clsDrawingUtilities.DrawText(MarkerName, ptCursor, canvasMain, _Zoom, 14, New Point(_MarkerSize, _MarkerSize), System.Windows.Media.Colors.Red)
      End If
   End Sub

   ''' <summary>
   ''' Set current marker index
   ''' </summary>
   WriteOnly Property CurrentMarkerIndex() As Integer
      Set(ByVal value As Integer)
         ptCursor = New Point
         __CurrentMarkerIndex = value
         RefreshAnnotations()
      End Set
   End Property


   ReadOnly Property MarkerName() As String
      Get
         Dim sMarkerTypes() As String = New String() {"Origin", "Xaxis", "Yaxis"}

         ' Indexing the array means an index outside 0 to 2 throws.
         Return sMarkerTypes(__CurrentMarkerIndex)
      End Get
   End Property

   ''' <summary>
   ''' Accept files dragged onto the control
   ''' </summary>
   Private Sub lblFile_PreviewDragEnter(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles lblFile.PreviewDragEnter

      e.Handled = True
   End Sub
   Private Sub lblFile_PreviewDragOver(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles lblFile.PreviewDragOver
      e.Handled = True
   End Sub
   Private Sub lblFile_PreviewDrop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles lblFile.PreviewDrop, imgMain.PreviewDrop
      Dim arrFiles As Array
      arrFiles = e.Data.GetData(DataFormats.FileDrop)
      ' Text or other data dropped here holds no file.
      If arrFiles Is Nothing OrElse arrFiles.Length = 0 Then Exit Sub
      ' Only the first dropped file is used.
      Dim sPath As String = arrFiles.GetValue(0).ToString
      imgMain.Source = Check3Dcore.clsImageUtilities.LoadBitmapImage(sPath)
      ' The photo is opened a second time only to read its pixel size, then disposed.
      Dim bmp As System.Drawing.Bitmap = Check3Dcore.clsImageUtilities.LoadPhoto(sPath)
      If bmp Is Nothing Then Exit Sub
      szImage.Width = bmp.Width
      szImage.Height = bmp.Height
      bmp.Dispose()
      ' Reapplying the current zoom sizes the canvas and image to the new photo.
      Zoom = _Zoom
      lblFile.Visibility = Windows.Visibility.Collapsed
   End Sub

   ''' <summary>
   ''' Clear the checking form
   ''' </summary>
   Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdClear.Click
      Zoom = 1
      lblFile.Visibility = Windows.Visibility.Visible
      For i As Integer = 0 To 2
         ' Nothing resets each point to (0,0), which the X checks treat as unset.
         UV(i) = Nothing
      Next
      OriginPoint.Reset()
      XAxis.Reset()
      YAxis.Reset()
      imgMain.Source = Nothing
      RefreshAnnotations()
   End Sub

End Class
