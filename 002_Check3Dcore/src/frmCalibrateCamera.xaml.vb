' Runs a dialog that calibrates one camera from the chessboard images in a folder, then shows
' per-image reprojection errors as thumbnails, a scatter chart and an image viewer. The
' constructor builds one placeholder result per file and pushes the list through the default
' property, which redraws the thumbnails, viewer and chart. Recalibrate builds the calibration
' object on its first run and refines that same object on later runs. Excluding an image or
' changing a solver option disables OK until the next recalibration. OK saves the calibration as
' calib.xml in the image folder.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Xml
Imports System.Windows.Controls
Class frmCalibrateCamera
    Private zedChart As ctrlProjErrors  ' Zed chart for the display.

    Private WithEvents cal As clsCameraCalibrationParameters
    Private files As List(Of String)
    Private CameraIndex As Integer

    Private ReprojErrors As New List(Of clsReprojErrors)
    Private CurrentImageIndex As Integer

    ''' <summary>
    ''' An omitted SquareSize or NumberOfSquares arrives as 0, which keeps the board control's own
    ''' values. The default extension "*" gives the search pattern "*.*", so every file in the
    ''' folder is listed.
    ''' </summary>
    Public Sub New(Folder As String, CameraIndex As Integer, Optional SquareSize As Single = Nothing, Optional NumberOfSquares As Integer = Nothing, Optional IsWizardMode As Boolean = False, Optional extension As String = "*")
        InitializeComponent()

        zedChart = New ctrlProjErrors
        zedChart.Width = 400
        zedChart.Height = 400
        myHost.Child = zedChart
        myHost.Visibility = Windows.Visibility.Hidden

        files = System.IO.Directory.GetFiles(Folder, "*." + extension).ToList()
        Title = "Calibration for camera " & (CameraIndex + 1)

        If SquareSize <> 0 Then BoardDetails.SquareSize = SquareSize
        If NumberOfSquares <> 0 Then BoardDetails.NumberOfSquares = NumberOfSquares

        Me.CameraIndex = CameraIndex

        ' In wizard mode the board size is locked and OK reads "Next".
        If IsWizardMode Then
            cmdOK.Content = "Next"
            BoardDetails.IsEnabled = False
        End If

        ' One placeholder entry per file lets the thumbnails and file names show before any
        ' calibration, with 0 as the overall error.
        ReprojErrors = New List(Of clsReprojErrors)
        For i As Integer = 0 To files.Count - 1
            ReprojErrors.Add(New clsReprojErrors(files(i)))
        Next
        DoEvents()
        Me.CalibrationResultsForEachImage(0) = ReprojErrors

    End Sub

    ''' <summary>
    ''' Select my index.
    ''' </summary>
    Private Sub ImageScrollViewer__ImageSelected(Index As Integer) Handles ImageScrollViewer._ImageSelected
        ' Ignores clicks on entries that the current list does not hold.
        If ReprojErrors Is Nothing OrElse Index >= ReprojErrors.Count Then Exit Sub

        CurrentImageIndex = Index

        PointViewerUpdate()
    End Sub

    Private Sub PointViewerUpdate()
        ' A failed calibration leaves no list, and an empty folder no entries.
        If ReprojErrors Is Nothing OrElse CurrentImageIndex >= ReprojErrors.Count Then Exit Sub
        ' A rectified view needs a calibration, so before the first run the raw image is shown
        ' even if Rectify is checked.
        If chkRectifyImage.IsChecked AndAlso cal IsNot Nothing Then
            Dim bmp = clsImageUtilities.LoadPhoto(ReprojErrors(CurrentImageIndex).Filename)
            bmp = cal.UnDistortImage(bmp)
            PointViewer(PointViewer.RenderSize) = clsImageUtilities.LoadImageSourceFromBitmap(bmp)
        Else
            PointViewer(PointViewer.RenderSize) = clsImageUtilities.LoadBitmapImage(ReprojErrors(CurrentImageIndex).Filename)
        End If
        ' Corners are drawn only on the raw image. With rectification on, the overlay is cleared
        ' even when Show corners is checked.
        If chkShowCorners.IsChecked AndAlso chkRectifyImage.IsChecked = False Then
            PointViewer.Points = ReprojErrors(CurrentImageIndex).Corners
        Else
            PointViewer.Points = Nothing
        End If
    End Sub

    Private Sub chkShowCorners_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles chkRectifyImage.Checked, chkRectifyImage.Unchecked, chkShowCorners.Checked, chkShowCorners.Unchecked
        PointViewerUpdate()
    End Sub

    ''' <summary>
    ''' This calibration results has the scaffolding for the results to be updated.
    ''' </summary>    
    Default Public WriteOnly Property CalibrationResultsForEachImage(OverallProjectionErrorForAllImages As Single) As List(Of clsReprojErrors)
        Set(ByVal value As List(Of clsReprojErrors))
            PointViewer(New Size(410, 330)) = Nothing
            PointViewer.Points = Nothing
            ImageScrollViewer.Clear()

            zedChart.Reset()
            If value Is Nothing Then
                Exit Property
            End If

            myHost.Visibility = Windows.Visibility.Visible

            ' One point series per image, each named by its file name without the folder.
            Dim PointsArray(value.Count - 1) As List(Of System.Windows.Point)
            Dim NamesForEachPoint As New List(Of String)
            For i As Integer = 0 To value.Count - 1
                ImageScrollViewer.AddEntry(value(i), i, New Size(120, 100), OverallProjectionErrorForAllImages)
                PointsArray(i) = value(i).ProjErrors
                NamesForEachPoint.Add(IO.Path.GetFileName(value(i).Filename))
            Next

            zedChart.AddPointSeries(PointsArray, NamesForEachPoint)
        End Set
    End Property

    ''' <summary>
    ''' Toggling an image's include box changes the image set, so the current result is stale.
    ''' </summary>
    Private Sub ImageScrollViewer__CheckChanged(index As Integer) Handles ImageScrollViewer._CheckChanged
        Call RecalibrationNeeded()
    End Sub

    ''' <summary>
    ''' OK stays disabled until a recalibration succeeds. This keeps the saved file in step with the
    ''' current image and option choices.
    ''' </summary>
    Private Sub RecalibrationNeeded()
        cmdRecalibrate.IsEnabled = True
        cmdOK.IsEnabled = False
    End Sub

    'Save the XML file
    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ' The file goes beside the first image, which is the folder given to the constructor. A
        ' False from SaveXML keeps the dialog open. If no calibration was ever run, the dialog
        ' closes with True and writes nothing.
        If cal IsNot Nothing AndAlso files.Count > 0 Then
            Dim DirectoryName = IO.Path.GetDirectoryName(files(0))
            Dim FileName = IO.Path.Combine(DirectoryName, "calib.xml")
            If cal.SaveXML(FileName, False) = False Then Exit Sub
        End If

        Me.DialogResult = True
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub cmdRecalibrate_Click(sender As Object, e As RoutedEventArgs) Handles cmdRecalibrate.Click
        Status = ""
        DoEvents()

        ' Both board values must be present before a calibration object can be built from them.
        If BoardDetails.SquareSize Is Nothing OrElse BoardDetails.NumberOfSquares Is Nothing Then
            MsgBox("Invalid square size or count", , "Error")
            Exit Sub
        End If
        If files.Count = 0 Then
            MsgBox("No valid images.", , "Error")
            Exit Sub
        End If

        ImageScrollViewer.IsEnabled = False
        stpOptions.IsEnabled = False
        ' The board control is not re-enabled here, so after the first run the board size used to
        ' build cal cannot change.
        BoardDetails.IsEnabled = False
        cmdRecalibrate.IsEnabled = False
        DoEvents()

        ReprojErrors = New List(Of clsReprojErrors)

        ' The first run extracts corners from every file. Later runs reuse the same cal and refine
        ' it with the current options and exclusions.
        If cal Is Nothing Then
            Status = "Calibration started.  Extracting corners...."
            cal = New clsCameraCalibrationParameters(BoardDetails.SquareSize, BoardDetails.NumberOfSquares)
            Status = "Running calibration."
            ReprojErrors = cal.RunInitialCalibrationWithFilelist(files, chkIsFixPrincipalPoint.IsChecked, chkIsCalculateRadialDistortions.IsChecked, chkIsCalculateTangentialDistortions.IsChecked, CameraIndex, ImageScrollViewer.indicesToExclude)
        Else
            ReprojErrors = cal.RefineCalibration(chkIsFixPrincipalPoint.IsChecked, chkIsCalculateRadialDistortions.IsChecked, chkIsCalculateTangentialDistortions.IsChecked, ImageScrollViewer.indicesToExclude)
            Status = "Running recalibration."
        End If

        If ReprojErrors IsNot Nothing Then
            ParameterSummary.PopulateMe(cal.fc, cal.cc, cal.kc, cal.projError, cal.NumberOfImagesCaptured, cal.NumberOfImagesWhereCornersFound, cal.indicesToExclude.Count)
            Status = "Calibration complete"
            cmdOK.IsEnabled = True
        Else
            Status = "Calibration fail"
        End If
        ' On failure the list is Nothing, so the display is cleared. The overall error still comes
        ' from cal.
        Me.CalibrationResultsForEachImage(cal.projError) = ReprojErrors

        VisualiseCameraModel.PopulateMe(cal, files(0))

        ' Recalibrate stays disabled until RecalibrationNeeded is raised by an option or image
        ' toggle.
        stpOptions.IsEnabled = True
        ImageScrollViewer.IsEnabled = True

    End Sub

    Private Sub chkIsFixPrincipalPoint_Checked(sender As Object, e As RoutedEventArgs) Handles chkIsFixPrincipalPoint.Checked, chkIsFixPrincipalPoint.Unchecked, chkIsCalculateRadialDistortions.Checked, chkIsCalculateRadialDistortions.Unchecked, chkIsCalculateTangentialDistortions.Checked, chkIsCalculateTangentialDistortions.Unchecked
        Call RecalibrationNeeded()
    End Sub

    Private WriteOnly Property Status As String
        Set(value As String)
            lblStatus.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Shows progress messages raised by the calibration object while it runs.
    ''' </summary>
    Private Sub cal__MessageDelegate(Message As String) Handles cal._MessageDelegate
        Status = Message
        DoEvents()
    End Sub

    ''' <summary>
    ''' Raised as corners are found, and reports the running count of images with detected corners.
    ''' </summary>
    Private Sub cal__PointsFound(bmp As System.Drawing.Bitmap, points As List(Of System.Windows.Point)) Handles cal._PointsFound
        Status = cal.NumberOfImagesWhereCornersFound & " images that have detected corners."
        DoEvents()
    End Sub
    ''' <summary>
    ''' Square size.
    ''' </summary>
    Public ReadOnly Property SquareSize As Integer
        Get
            ' CInt rounds the board's square size to a whole number.
            Return CInt(BoardDetails.SquareSize)
        End Get
    End Property

    ''' <summary>
    ''' Square count.
    ''' </summary>
    Public ReadOnly Property SquareCount As Integer
        Get
            Return CInt(BoardDetails.NumberOfSquares)
        End Get
    End Property

End Class
