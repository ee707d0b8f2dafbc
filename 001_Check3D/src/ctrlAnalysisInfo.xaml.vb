' Links a left and right camera browser to one frame slider, a trial stepper, image/video format
' choosers and an export panel. PopulateMe must run first: it sets each camera's side, initialises
' its reader, fills both format choosers, loads trials and only then clears the guard flag that
' makes the radio and slider handlers respond. Changing mode or format reloads trials on both
' cameras. A left-camera selection resets the slider range and trial counter. Each slider move
' fetches the same frame index from both cameras and raises one frame event per side.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports Check3Dcore
Imports Check3D.ctrlFileFolderBrowser
Imports System.ComponentModel

Public Class ctrlAnalysisInfo
    ''' <summary>
    ''' Stays True until PopulateMe finishes, so change events fired while the controls are being
    ''' set up are ignored.
    ''' </summary>
    Private IsCodeGeneratedEvent As Boolean = True

    Public Sub PopulateMe()
        LeftCamera.CameraSide = clsAnalysisInfo.CAMERA_SIDE.Left
        RightCamera.CameraSide = clsAnalysisInfo.CAMERA_SIDE.Right
        LeftCamera.InitialiseCINEreader()
        RightCamera.InitialiseCINEreader()

        ImageFormat.PopulateMe()
        VideoFormat.PopulateMe()

        ' Reads ImageFormat.FileExtension directly rather than the FileExtension property.
        LeftCamera.RefreshTrial(ImageFormat.FileExtension)
        RightCamera.RefreshTrial(ImageFormat.FileExtension)

        IsCodeGeneratedEvent = False
    End Sub

#Region "Trial Selection"
    ''' <summary>
    ''' Shows only the chooser for the selected mode and gives the mode to both cameras. It then
    ''' reloads trials through the format handler, whose FileExtension lookup follows the radio
    ''' button that is now checked.
    ''' </summary>
    Private Sub radImageType_Checked(sender As Object, e As RoutedEventArgs) Handles radImage.Checked, radVideo.Checked
        If IsCodeGeneratedEvent Then Exit Sub

        Dim NewMode As IMAGE_MODE
        If radImage.IsChecked Then
            NewMode = IMAGE_MODE.Image
            ImageFormat.Visibility = Visibility.Visible
            VideoFormat.Visibility = Visibility.Collapsed
        Else
            NewMode = IMAGE_MODE.Video
            ImageFormat.Visibility = Visibility.Collapsed
            VideoFormat.Visibility = Visibility.Visible
        End If

        Me.LeftCamera.CurrentMode = NewMode
        Me.RightCamera.CurrentMode = NewMode

        Me.ImageFormat__FileFormatChanged()
    End Sub

    Public Event _NewTrialSelected As NewTrialSelectedDelegate
    Public Delegate Sub NewTrialSelectedDelegate(ByVal Camera As clsAnalysisInfo.CAMERA_SIDE, ByVal TrialResultsFilename As String, ByVal ImageCount As Integer)
    ''' <summary>
    ''' Only the left camera sets the slider range and trial counter; for example, 120 images give a
    ''' slider from 0 to 119. The raised image count comes from the browser matching CameraSide.
    ''' Calling the slider handler with Nothing arguments then shows the current frame of the new
    ''' trial.
    ''' </summary>
    Private Sub Camera__SelectionChanged(ByVal CameraSide As clsAnalysisInfo.CAMERA_SIDE, ByVal TrialResultsFilename As String) Handles LeftCamera._SelectionChanged, RightCamera._SelectionChanged
        If CameraSide = clsAnalysisInfo.CAMERA_SIDE.Left Then
            Me.sldFrame.Maximum = Me.LeftCamera.ImageCount - 1
            Dim CurrentTrialIndex As Integer
            Dim TrialCount As Integer
            LeftCamera.RefreshTrialCountAndTrialIndex(CurrentTrialIndex, TrialCount)

            Me.TrialControl.UpdateMe(CurrentTrialIndex, TrialCount)
        End If

        RaiseEvent _NewTrialSelected(CameraSide, TrialResultsFilename, Me.FileFolderBrowsers(CameraSide).ImageCount)

        Me.sldFrame_ValueChanged(Nothing, Nothing)
    End Sub
#End Region

#Region "Frame Selection"
    Public Event _FrameChangeRequested As FrameChangeRequested
    Public Delegate Sub FrameChangeRequested(ByVal Camera As clsAnalysisInfo.CAMERA_SIDE, ByVal image As Drawing.Bitmap, ByVal ImageFilename As String)
    ''' <summary>
    ''' Raises the left frame first, then the right, with the same index and each camera's bitmap
    ''' and filename.
    ''' </summary>
    Private Sub sldFrame_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldFrame.ValueChanged
        If IsCodeGeneratedEvent Then Exit Sub

        Me.sldFrame.IsSnapToTickEnabled = True

        ' The slider's Double value is converted to Integer by rounding to a whole frame number.
        Dim CurrentFrame As Integer = Me.sldFrame.Value

        Dim image As Bitmap = LeftCamera(CurrentFrame)
        RaiseEvent _FrameChangeRequested(clsAnalysisInfo.CAMERA_SIDE.Left, image, LeftCamera.ImageFilename(CurrentFrame))

        image = RightCamera(CurrentFrame)
        RaiseEvent _FrameChangeRequested(clsAnalysisInfo.CAMERA_SIDE.Right, image, RightCamera.ImageFilename(CurrentFrame))

        Me.lblFrameNumber.Content = CurrentFrame
    End Sub

    Public ReadOnly Property CurrentFrame() As Integer
        Get
            Return Me.sldFrame.Value
        End Get
    End Property
#End Region

#Region "ImageFormat"
    Private Sub ImageFormat__FileFormatChanged() Handles ImageFormat._FileFormatChanged, VideoFormat._FileFormatChanged
        LeftCamera.RefreshTrial(FileExtension)
        RightCamera.RefreshTrial(FileExtension)
    End Sub

    ''' <summary>
    ''' Takes the extension from the chooser that matches the current radio selection.
    ''' </summary>
    Public ReadOnly Property FileExtension() As String
        Get
            If radImage.IsChecked Then
                Return ImageFormat.FileExtension
            Else
                Return VideoFormat.FileExtension
            End If
        End Get

    End Property
#End Region


#Region "Trial Control"
    ''' <summary>
    ''' Both cameras get the same step so their trials stay paired.
    ''' </summary>
    Private Sub TrialControl__ChangeTrial(ByVal Change As Integer) Handles TrialControl._ChangeTrial
        LeftCamera.ChangeTrialIndex(Change)
        RightCamera.ChangeTrialIndex(Change)
    End Sub

    ''' <summary>
    ''' Setting the value raises ValueChanged, which reloads both frames; for example, frame 10 with
    ''' Change -1 gives frame 9. Any exception from the assignment is discarded.
    ''' </summary>
    Public Sub ChangeSliderPosition(ByVal Change As Integer)
        Dim NewPos As Integer = Me.CurrentFrame + Change
        Try
            sldFrame.Value = NewPos
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Builds a new two-slot array on each call, indexed by CAMERA_SIDE, so Left and Right must
    ''' fall within 0 to 1.
    ''' </summary>
    Public ReadOnly Property FileFolderBrowsers() As ctrlFileFolderBrowser()
        Get
            Dim retArr(1) As ctrlFileFolderBrowser
            retArr(clsAnalysisInfo.CAMERA_SIDE.Left) = LeftCamera
            retArr(clsAnalysisInfo.CAMERA_SIDE.Right) = RightCamera
            Return retArr
        End Get
    End Property

#Region "Export events"
    Public Event _ExportRequested As ctrlExportOptions.ExportRequestedDelegate
    ''' <summary>
    ''' Passes the export panel's mode on unchanged to this control's listeners.
    ''' </summary>
    Private Sub ExportData__ExportRequested(ByVal ExportMode As ctrlExportOptions.ExportMode) Handles ExportData._ExportRequested
        RaiseEvent _ExportRequested(ExportMode)
    End Sub

#End Region

End Class
