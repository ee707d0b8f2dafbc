' Dialog window that gathers a calibration setup from three child controls: camera folders, board
' details and image formats. It can turn them into a clsCalibrationConfig or fill them from one.
' Whenever the image format changes, and once at construction, both folder file counts are
' refreshed with that extension. Proceed saves the config only after the folder and board checks
' pass and then sets DialogResult to True; Cancel sets it to False; the last-known-values button
' loads saved values into the controls.
Imports System.Windows

Public Class frmCalibrationSetupDetails

    Public ReadOnly Property FileExtension As String
        Get
            Return Me.ImageFormats.FileExtension
        End Get
    End Property

    '----------------------------------------------------------------------------------------
    Public Property CalibrationConfig As clsCalibrationConfig
        Get
            ' A new config is built from the controls' current values on every read, so changes to
            ' the returned object do not reach the controls.
            Dim config As New clsCalibrationConfig(Me.CameraFolders.CameraFolders,
                                                   Me.BoardDetails.SquareSize,
                                                   Me.BoardDetails.NumberOfSquares,
                                                   Me.ImageFormats.FileExtension)
            Return config
        End Get
        Set(value As clsCalibrationConfig)
            ' A config without folders is ignored entirely. A zero square size or count keeps the
            ' current board value. The extension and both folders are always copied, and then both
            ' file counts are refreshed.
            If value.CameraFolders Is Nothing Then Exit Property
            If value.SquareSize <> 0.0 Then Me.BoardDetails.SquareSize = value.SquareSize
            If value.SquareCount <> 0 Then Me.BoardDetails.NumberOfSquares = value.SquareCount
            Me.ImageFormats.FileExtension = value.fileExt
            For i = 0 To 1
                Me.CameraFolders.CameraFolder(i) = value.CameraFolders(i)
            Next
            FileFormats__FileFormatChanged()
        End Set
    End Property

    '----------------------------------------------------------------------------------------
    ' Constructor
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
        ' The format list is filled before the first count refresh, which reads the extension from
        ' it.
        ImageFormats.PopulateMe()
        FileFormats__FileFormatChanged()
    End Sub

    '----------------------------------------------------------------------------------------
    ' Control Delegates
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub cmdProceed_Click(sender As Object, e As RoutedEventArgs) Handles cmdProceed.Click

        ' Check that we have valid selections for our parameters
        If Not CameraFolders.IsFolderSelectionValid(ImageFormats.FileExtension) Then Exit Sub
        ' The board check runs only when the folder checks have passed.
        If Not BoardDetails.IsSelectionValid Then Exit Sub

        ' Reading CalibrationConfig builds a fresh config from the controls, and that config is
        ' what gets saved.
        CalibrationConfig.SaveXML()

        '----------------------
        ' Signal to our top-level UI that we're done here
        Me.DialogResult = True


    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        '----------------------
        ' Signal to our top-level UI that we're done here
        Me.DialogResult = False
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub FileFormats__FileFormatChanged() Handles ImageFormats._FileFormatChanged
        ' Passing the extension also stores it in the folder control, so later Enter and drop
        ' refreshes use the new format.
        Me.CameraFolders.RefreshFileCount(0, Me.FileExtension)
        Me.CameraFolders.RefreshFileCount(1, Me.FileExtension)
    End Sub

    Private Sub cmdLastKnownValues_Click(sender As Object, e As RoutedEventArgs) Handles cmdLastKnownValues.Click
        ' The loaded config goes through the setter above, so a config without folders leaves
        ' every control unchanged.
        Me.CalibrationConfig = clsCalibrationConfig.LoadXML()
    End Sub
End Class
