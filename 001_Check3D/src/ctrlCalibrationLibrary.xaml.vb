' Manages the user's library of stereo camera calibrations: it wraps an inner calibration list and
' adds buttons to create, delete, export and import calibration files held in the calibration
' folder. Selection and checking are delegated to the inner list, whose checked-change event is
' re-raised to the host. CalibrateCamera runs a modal wizard: a setup dialog, an optional
' intrinsic calibration for each camera, a stereo calibration that is saved to the library, then a
' change-of-reference dialog. After a delete or a completed wizard, the list is refreshed and
' _CalibrationLibraryChanged is raised.
Imports BRIBEMEX.BRIBEMEXOpenGL
Imports Check3Dcore
Imports System.Windows.Controls.Primitives
Public Class ctrlCalibrationLibrary

    Public Delegate Sub SimpleDelegate()

    Public Sub PopulateMe()
        CalibrationList.PopulateMe()
    End Sub

    Public ReadOnly Property CurrentCalibration As Check3Dcore.clsStereoCalibration
        Get
            Return CalibrationList.CurrentCalibration
        End Get
    End Property

    Public Property CameraCalibrationUniqueID As String
        Get
            ' With no selection the getter yields Nothing. The setter only forwards the ID to the
            ' inner list and stores nothing here.
            If CurrentCalibration Is Nothing Then
                Return Nothing
            Else
                Return (CurrentCalibration.UniqueID)
            End If
        End Get
        Set(value As String)
            CalibrationList.CameraCalibrationUniqueID = value
        End Set
    End Property

    Public Event _CheckedChanged As ctrlCalibrationList.CheckedChangedDelegate
    ''' <summary>
    ''' Re-raises the inner list's event, so hosts can subscribe without reaching into the list.
    ''' </summary>
    Private Sub CalibrationList__CheckedChanged(CameraCalibration As clsStereoCalibration) Handles CalibrationList._CheckedChanged
        RaiseEvent _CheckedChanged(CameraCalibration)
    End Sub

    Private Sub cmdNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdNew.Click
        ' The button stays disabled for the whole modal wizard to block a second launch. DoEvents
        ' lets the disabled state render before the dialogs open.
        cmdNew.IsEnabled = False
        modGlobal.DoEvents()
        Me.CalibrateCamera()
        cmdNew.IsEnabled = True
    End Sub


    Private Sub cmdDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        If CurrentCalibration Is Nothing Then Exit Sub
        If MsgBox("Are you sure you want to delete this calibration file?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
            ' The list is repopulated before the event is raised, so listeners see the library
            ' without the deleted file.
            CurrentCalibration.DeleteCalibration(modGlobal.CalibrationFolder)
            PopulateMe()
            RaiseEvent _CalibrationLibraryChanged()
        End If
    End Sub

    Public Event _CalibrationLibraryChanged As SimpleDelegate
    Public Sub CalibrateCamera()
        ' The main window stays dimmed while the dialogs are open. Every exit, including a cancel
        ' and each GoTo Done, reaches the Done label, which restores full opacity.
        My.Application.MainWindow.Opacity = 0.5

        Dim CalibrationSetupDetails As New frmCalibrationSetupDetails
        CalibrationSetupDetails.Owner = My.Application.MainWindow
        Dim frmCalStereo As frmCalibrateStereo
        ' Cancelling the setup dialog skips the whole wizard.
        If CalibrationSetupDetails.ShowDialog() = False Then
        Else

            ' This is set only when at least one camera is actually recalibrated, so keeping both
            ' existing calib.xml files suppresses the intrinsic success message.
            Dim bSuccess As Boolean = False
            'For both calibrations
            Dim CalibrationConfig As clsCalibrationConfig = CalibrationSetupDetails.CalibrationConfig
            ' Index 0 is the left camera and 1 the right. CalibrationConfig(j) is that camera's folder.
            For j As Integer = 0 To 1

                Dim calibrXmlPath As String = System.IO.Path.Combine(CalibrationConfig(j), "calib.xml")
                Dim DoCalibrate As Boolean = True
                ' When the camera folder already has calib.xml, answering No keeps that file and
                ' skips this camera.
                If System.IO.File.Exists(calibrXmlPath) Then


                    Dim orient = "Left"
                    If j = 1 Then orient = "Right"


                    If MsgBox("Calibration file already exists for this folder (" & orient & "). Do you want to recalibrate this camera?", MsgBoxStyle.YesNo, "Repeat calibration") = MsgBoxResult.No Then
                        DoCalibrate = False
                    End If
                End If
                If DoCalibrate Then
                    Dim frmCal As New frmCalibrateCamera(CalibrationConfig(j), j, CalibrationConfig.SquareSize, CalibrationConfig.SquareCount, True, CalibrationSetupDetails.FileExtension)

                    frmCal.Owner = My.Application.MainWindow

                    ' Cancelling either camera's calibration aborts the wizard before the stereo
                    ' step.
                    If frmCal.ShowDialog() = False Then GoTo Done
                    bSuccess = True
                End If
            Next


            If bSuccess Then
                MsgBox("Intrinsic calibration complete.", MsgBoxStyle.OkOnly, "Success")
            End If


            ' The stereo step runs even when both intrinsic calibrations were skipped, and it
            ' reuses the files already in the two folders.
            frmCalStereo = New frmCalibrateStereo(CalibrationConfig(0), CalibrationConfig(1), CalibrationSetupDetails.FileExtension, True)

            frmCalStereo.Owner = My.Application.MainWindow

            If frmCalStereo.ShowDialog() = False Then GoTo Done
            ' The calibration is saved before the change-of-reference dialog opens. That dialog's
            ' result is ignored, and the list refreshes either way.
            frmCalStereo.SaveStereoCalib(modGlobal.CalibrationFolder, "")
            MsgBox("Extrinsic calibration complete.", MsgBoxStyle.OkOnly, "Success")
            Dim formChangeOfReference As New frmChangeOfReference(frmCalStereo.StereoCalibration)
            formChangeOfReference.Owner = My.Application.MainWindow
            formChangeOfReference.ShowDialog()
            PopulateMe()

            RaiseEvent _CalibrationLibraryChanged()

        End If

Done:
        My.Application.MainWindow.Opacity = 1
    End Sub

    Private Sub cmdExport_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdExport.Click
        If CurrentCalibration Is Nothing Then Exit Sub
        Dim browseFolder As New System.Windows.Forms.FolderBrowserDialog
        browseFolder.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        If browseFolder.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' The same filename method builds both paths, so the export keeps the library file
            ' name. Any file of that name in the chosen folder is overwritten without asking.
            Dim inp = CurrentCalibration.filename(CalibrationFolder)
            Dim outp = CurrentCalibration.filename(browseFolder.SelectedPath)
            System.IO.File.Copy(inp, outp, True)


        End If

    End Sub

    Private Sub cmdImport_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdImport.Click
        Dim browseFile As New System.Windows.Forms.OpenFileDialog
        browseFile.Filter = "Check3D calibration files|*.ck3d"

        browseFile.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        If browseFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim inp As String = browseFile.FileName
            ' Loading the file checks that it parses and supplies the destination name. If the
            ' load returns Nothing, the import ends silently.
            Dim calib = clsStereoCalibration.LoadXML(inp)
            If calib IsNot Nothing Then
                Dim outp As String = calib.filename(CalibrationFolder)

                If System.IO.File.Exists(outp) Then
                    If MsgBox("Calibration already exists. Do you want to overwrite it?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                ' The original file is copied byte for byte rather than saved again from the
                ' loaded object.
                System.IO.File.Copy(inp, outp, True)
                CalibrationList.PopulateMe()
            End If
        End If
    End Sub
End Class
