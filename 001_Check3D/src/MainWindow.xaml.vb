' Coordinates stereo digitisation across a left and a right digitisation panel, an analysis info
' control, a calibration library and a marker template library, handling their events here.
' Choosing a trial loads that side's results into CurrentTrials and reconciles its marker template
' and calibration IDs with the libraries. Frame changes and mouse clicks update the matching
' panel's image and annotations from that trial. Settings loaded at startup set the View
' checkboxes and are saved on close. Export and the accuracy check combine both sides with the
' selected calibration.
Imports System.ComponentModel
Imports System.Linq

Partial Public Class MainWindow

    ''' <summary>
    ''' Starts True so the Checked/Unchecked handlers fired while Window_Loaded copies saved
    ''' settings into the checkboxes return early instead of writing those same values back; cleared
    ''' once loading finishes.
    ''' </summary>
    Dim IsCodeGeneratedEvent As Boolean = True


    ''' <summary>
    ''' Declared WithEvents so its Closing event can be intercepted and the window hidden and reused
    ''' rather than destroyed.
    ''' </summary>
    Dim WithEvents _ShortCutkeys As frmShortCutKeys

    ''' <summary>
    ''' Indexed by CAMERA_SIDE; the loops over 0 To 1 rely on the two sides being 0 and 1. An entry
    ''' stays Nothing until a trial is chosen for that side, so every use checks for Nothing first.
    ''' </summary>
    Private CurrentTrials(1) As clsDigitisationSingleTrial

    ''' <summary>
    ''' Lets _ShortCutkeys_Closing tell a genuine shutdown, where the help window must really close,
    ''' from the user dismissing it.
    ''' </summary>
    Dim IsWindowClosing As Boolean = False


    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Me.Title = AppName

        'Show the splash screen
        Dim mySplashScreen As New frmSplashScreen(AppName)
        mySplashScreen.Owner = Me
        ' ShowDialog blocks, so the library setup below only runs after the splash screen is
        ' closed.
        mySplashScreen.ShowDialog()

        'Initialise the library controls
        DigitisationLeft.CameraSide = clsAnalysisInfo.CAMERA_SIDE.Left
        DigitisationRight.CameraSide = clsAnalysisInfo.CAMERA_SIDE.Right
        AnalysisInfo.PopulateMe()
        Me.CalibrationLibrary.PopulateMe()
        Me.MarkerConfigLibrary.PopulateMe()

        'Load the user preference / history file
        clsSettings.LoadXML()


        ' Setting IsChecked raises the Checked/Unchecked handlers, which return early here because
        ' IsCodeGeneratedEvent is still True.
        Me.chkAutoAdvanceMarker.IsChecked = clsSettings.mySettings.IsAdvanceMarker
        Me.chkShowMarkerName.IsChecked = clsSettings.mySettings.IsShowMarkers
        Me.chkIncludeUVdata.IsChecked = clsSettings.mySettings.IsIncludeUVdata
        IsCodeGeneratedEvent = False

    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Set before closing the help window so its Closing handler lets the close go ahead
        ' instead of cancelling and hiding it.
        IsWindowClosing = True

        If Me._ShortCutkeys IsNot Nothing Then
            Me._ShortCutkeys.Close()
        End If

        Me._ShortCutkeys = Nothing


        'Save user preferences to file
        clsSettings.SaveXML()

    End Sub

    Private Sub MainWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' F1/F2 step the animation frame and F3/F4 step the marker, each by one in either
        ' direction.
        Select Case e.Key
            Case System.Windows.Input.Key.F1
                'Decrease the current animation frame by 1
                AnalysisInfo.ChangeSliderPosition(-1)
            Case System.Windows.Input.Key.F2
                'Increase the current animation frame by 1
                AnalysisInfo.ChangeSliderPosition(1)
            Case System.Windows.Input.Key.F3
                'Decrease the marker by 1
                MarkerConfigLibrary.ChangeMarkerIndex(-1)
            Case System.Windows.Input.Key.F4
                'Increase the marker by 1
                MarkerConfigLibrary.ChangeMarkerIndex(1)
        End Select

    End Sub

#Region "Menu strip"

    ''' <summary>
    ''' A calibration must be selected first. The left and right trials, either of which may still
    ''' be Nothing, are paired with the current marker template and calibration; CSV mode asks for a
    ''' file path, while any other mode sends clipboard output with an empty file name.
    ''' </summary>
    Private Sub ExportData(ExportMode As ctrlExportOptions.ExportMode)


        If CalibrationLibrary.CurrentCalibration Is Nothing Then
            MsgBox("Please select a camera calibration from the library before continuing", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        Dim myPair As New clsTrialPair(Me.CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.Left), Me.CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.Right), MarkerConfigLibrary.CurrentMarkerConfig, CalibrationLibrary.CurrentCalibration)
        If ExportMode = ctrlExportOptions.ExportMode.CSV Then
            Dim dlg As Microsoft.Win32.SaveFileDialog
            dlg = New Microsoft.Win32.SaveFileDialog()
            dlg.Title = "Save location"
            dlg.Filter = "CSV files (*.csv)|*.csv"
            ' ShowDialog returns a nullable Boolean; Cancel yields False, so nothing is written.
            If dlg.ShowDialog() Then
                myPair.ExportData(ctrlExportOptions.ExportMode.CSV, dlg.FileName)
            End If
        Else
            myPair.ExportData(ctrlExportOptions.ExportMode.Clipboard, "")

        End If

    End Sub

    Private Sub mnuExit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub Tasks__CalibrationRequested()
        Me.CalibrationLibrary.CalibrateCamera()
    End Sub

    Private Sub AnalysisInfo__ExportRequested(ExportMode As ctrlExportOptions.ExportMode) Handles AnalysisInfo._ExportRequested
        ExportData(ExportMode)
    End Sub

#End Region

    ''' <summary>
    ''' Only the panel for the given side changes. Annotations are rebuilt for the current frame
    ''' only when that side has a loaded trial; otherwise the panel gets the new image but keeps its
    ''' previous annotations.
    ''' </summary>
    Private Sub AnalysisInfo__FrameChangeRequested(Camera As clsAnalysisInfo.CAMERA_SIDE, image As System.Drawing.Bitmap, ImageFilename As String) Handles AnalysisInfo._FrameChangeRequested
        Me.DigitisationPanels(Camera).CurrentImage = image
        Me.DigitisationPanels(Camera).ImageFilename = ImageFilename

        If CurrentTrials(Camera) IsNot Nothing Then
            Me.DigitisationPanels(Camera).Annotations = CurrentTrials(Camera).GetcolAnnotations(AnalysisInfo.CurrentFrame, MarkerConfigLibrary.CurrentMarkerConfig)
        End If

    End Sub

    ''' <summary>
    ''' An empty file name leaves the current trial for that side untouched. Otherwise the saved
    ''' results replace it, and its FrameCount is taken from the selected trial rather than from the
    ''' file.
    ''' </summary>
    Private Sub AnalysisInfo__NewTrialSelected(Camera As clsAnalysisInfo.CAMERA_SIDE, TrialResultsFilename As String, FrameCount As Integer) Handles AnalysisInfo._NewTrialSelected

        If TrialResultsFilename = "" Then
            Return
        End If

        CurrentTrials(Camera) = clsDigitisationSingleTrial.LoadXML(TrialResultsFilename)
        CurrentTrials(Camera).FrameCount = FrameCount

        ' Each ID is reconciled three ways: empty means the trial adopts the library's current
        ' selection, a known ID switches the library to the trial's choice, and an unknown ID only
        ' produces a warning.
        Dim MarkerConfigID As String = CurrentTrials(Camera).MarkerConfigUniqueID
        Dim CalibrationID As String = CurrentTrials(Camera).CameraCalibrationUniqueID

        'Check the trial has a unique ID for the marker configuration
        If MarkerConfigID = "" Then
            CurrentTrials(Camera).MarkerConfigUniqueID = MarkerConfigLibrary.CurrentMarkerConfigUniqueID
        ElseIf clsMarkerConfig.IsMarkerTemplateOnMachine(MarkerConfigID) Then
            MarkerConfigLibrary.CurrentMarkerConfigUniqueID = MarkerConfigID
        Else
            MsgBox("Marker template is not installed on this machine.  If you perform any analysis on this computer you will lose all stored digitised points.", MsgBoxStyle.OkOnly, "Warning")
        End If

        ' Copies the library's current template ID into every loaded trial and refreshes the
        ' panels, so in the not-installed case the trial's stored ID is replaced by the library's,
        ' which is the loss the warning describes.
        MarkerConfigLibrary__MarkerChanged()


        'Check the trial has a unique ID for the calibration configuration
        If CalibrationID = "" Then
            CurrentTrials(Camera).CameraCalibrationUniqueID = CalibrationLibrary.CameraCalibrationUniqueID
        ElseIf IO.File.Exists(IO.Path.Combine(CalibrationFolder, CalibrationID & ".ck3d")) Then
            CalibrationLibrary.CameraCalibrationUniqueID = CalibrationID
        Else
            MsgBox("Calibration file is not installed on this machine.  You will not be to reconstruct the 3D coordinates using the same calibration file as specified previously.", MsgBoxStyle.OkOnly, "Warning")
        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh two-element array on every read so panels can be addressed by camera side
    ''' like CurrentTrials.
    ''' </summary>
    Public ReadOnly Property DigitisationPanels As ctrlDigitisationPanel()
        Get
            Dim tmp(1) As ctrlDigitisationPanel
            tmp(clsAnalysisInfo.CAMERA_SIDE.LEFT) = Me.DigitisationLeft
            tmp(clsAnalysisInfo.CAMERA_SIDE.RIGHT) = Me.DigitisationRight
            Return tmp
        End Get
    End Property

    ''' <summary>
    ''' Shared by both panels. The click is stored at the current frame under the current marker ID,
    ''' then that side's annotations are rebuilt.
    ''' </summary>
    Private Sub Digitisation_MouseDown(CameraSide As clsAnalysisInfo.CAMERA_SIDE, ptPixels As System.Windows.Point) Handles DigitisationLeft._MouseDown, DigitisationRight._MouseDown

        If MarkerConfigLibrary.CurrentMarkerConfig Is Nothing Then
            MsgBox("Please select marker template before continuing", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        ' A side with no trial chosen yet has nowhere to keep the point.
        If CurrentTrials(CameraSide) Is Nothing Then Exit Sub

        CurrentTrials(CameraSide).AddDigitisationPoint(AnalysisInfo.CurrentFrame, ptPixels, MarkerConfigLibrary.CurrentMarkerID)
        Me.DigitisationPanels(CameraSide).Annotations = CurrentTrials(CameraSide).GetcolAnnotations(AnalysisInfo.CurrentFrame, MarkerConfigLibrary.CurrentMarkerConfig)

        ' Auto-advance only moves to the next marker once both sides have a point for this frame
        ' and marker; for example, clicking left then right advances only after the right click.
        If clsSettings.mySettings.IsAdvanceMarker Then
            Dim myFrame As Integer = AnalysisInfo.CurrentFrame
            Dim myMarkerID As Integer = MarkerConfigLibrary.CurrentMarkerID
            If CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.LEFT) IsNot Nothing AndAlso CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.LEFT).IsPointAtFrameAndMarkerID(myFrame, myMarkerID) Then
                If CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.RIGHT) IsNot Nothing AndAlso CurrentTrials(clsAnalysisInfo.CAMERA_SIDE.RIGHT).IsPointAtFrameAndMarkerID(myFrame, myMarkerID) Then
                    MarkerConfigLibrary.ChangeMarkerIndex(1)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs for the library's event and is also called directly after a trial loads.
    ''' </summary>
    Private Sub MarkerConfigLibrary__MarkerChanged() Handles MarkerConfigLibrary._MarkerChanged
        For SideIndex As Integer = 0 To 1
            If CurrentTrials(SideIndex) IsNot Nothing Then
                CurrentTrials(SideIndex).MarkerConfigUniqueID = MarkerConfigLibrary.CurrentMarkerConfigUniqueID
                DigitisationPanels(SideIndex).UpdateCurrentMarker(MarkerConfigLibrary.CurrentMarkerConfig, MarkerConfigLibrary.CurrentMarkerID)
            End If
        Next

    End Sub


#Region "Library changed"

    Private Sub CalibrationLibrary__CalibrationLibraryChanged() Handles CalibrationLibrary._CalibrationLibraryChanged

    End Sub

    ''' <summary>
    ''' Writes the newly checked calibration's ID into each loaded trial and saves that trial to its
    ''' file straight away.
    ''' </summary>
    Private Sub CalibrationLibrary__CheckedChanged(CameraCalibration As Check3Dcore.clsStereoCalibration) Handles CalibrationLibrary._CheckedChanged

        For SideIndex As Integer = 0 To 1
            If CurrentTrials(SideIndex) IsNot Nothing Then
                CurrentTrials(SideIndex).CameraCalibrationUniqueID = CameraCalibration.UniqueID
                CurrentTrials(SideIndex).SaveXML()
            End If
        Next


    End Sub

#End Region

#Region "Help menu"

    Private Sub mnuShortCutKeys_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuShortCutKeys.Click

        ' Otherwise the existing, hidden window is shown again; Topmost keeps it above the main
        ' window.
        If Me._ShortCutkeys Is Nothing OrElse Me._ShortCutkeys.IsActive Then
            Me._ShortCutkeys = New frmShortCutKeys
            Me._ShortCutkeys.Topmost = True
        End If

        Me._ShortCutkeys.Show()

    End Sub

#End Region

#Region "View"

    ''' <summary>
    ''' Checked and Unchecked share one handler, which stores the checkbox state and redraws both
    ''' panels.
    ''' </summary>
    Private Sub chkAutoAdvanceMarker_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkAutoAdvanceMarker.Unchecked, chkAutoAdvanceMarker.Checked
        If IsCodeGeneratedEvent Then Return
        clsSettings.mySettings.IsAdvanceMarker = Me.chkAutoAdvanceMarker.IsChecked
        RefreshAnnotations()
    End Sub

    Private Sub chkShowMarkerName_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkShowMarkerName.Checked, chkShowMarkerName.Unchecked
        If IsCodeGeneratedEvent Then Return
        clsSettings.mySettings.IsShowMarkers = Me.chkShowMarkerName.IsChecked
        RefreshAnnotations()
    End Sub

    ''' <summary>
    ''' Unlike the other two View options, this one only updates the setting and does not redraw the
    ''' panels.
    ''' </summary>
    Private Sub chkIncludeUVdata_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkIncludeUVdata.Checked, chkIncludeUVdata.Unchecked
        If IsCodeGeneratedEvent Then Return
        clsSettings.mySettings.IsIncludeUVdata = Me.chkIncludeUVdata.IsChecked

    End Sub


    Private Sub RefreshAnnotations()
        For SideIndex As Integer = 0 To 1
            DigitisationPanels(SideIndex).RefreshAnnotations()
        Next
    End Sub

    ''' <summary>
    ''' Cancelling the close and hiding the window keeps the same instance for the next Show; during
    ''' application shutdown the close is allowed.
    ''' </summary>
    Private Sub _ShortCutkeys_Closing(sender As Object, e As CancelEventArgs) Handles _ShortCutkeys.Closing
        If IsWindowClosing Then Return
        e.Cancel = True
        Me._ShortCutkeys.Visibility = Windows.Visibility.Hidden
    End Sub

#End Region

    ''' <summary>
    ''' Needs a selected calibration. Cancelling either folder dialog, or folders holding different
    ''' numbers of .bmp files, ends the check silently.
    ''' </summary>
    Private Sub cmdAccuracyCheck_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdAccuracyCheck.Click

        If CalibrationLibrary.CurrentCalibration Is Nothing Then
            Exit Sub
        End If

        ' The user picks the folders of the left and right checkerboard images.
        Dim folders(1) As String
        For side As Integer = 0 To 1
            ' Side 0 is labelled Left and side 1 Right, matching the folders array index.
            Dim fbdFolder As New Forms.FolderBrowserDialog With {.Description = If(side = 0, "Left", "Right") & " checkerboard images"}
            If fbdFolder.ShowDialog <> Forms.DialogResult.OK Then Exit Sub
            folders(side) = fbdFolder.SelectedPath
        Next
        Dim files = System.IO.Directory.GetFiles(folders(0), "*.bmp")
        Dim lstL = files.ToList
        files = System.IO.Directory.GetFiles(folders(1), "*.bmp")
        Dim lstR = files.ToList

        If lstL.Count <> lstR.Count Then
            Exit Sub
        End If

        ' Left and right images are paired by their position in the two lists; extraction runs
        ' first, and reconstruction writes a CSV only if a save path is chosen.
        Dim accuracyCheck As New clsAccuracyCheckerboard(28.2, 5, CalibrationLibrary.CurrentCalibration, lstL, lstR)
        accuracyCheck.RunExtractionProcess()
        Dim dlg As New Microsoft.Win32.SaveFileDialog With {.Title = "Save location", .Filter = "CSV files (*.csv)|*.csv"}
        If dlg.ShowDialog() Then accuracyCheck.Reconstruct(dlg.FileName)


    End Sub
End Class
