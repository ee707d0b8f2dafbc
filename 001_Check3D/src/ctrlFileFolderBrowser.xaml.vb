' Lets the user choose one camera's trial: a folder of images in Image mode, or a single video
' file in Video mode. The user can pick it with a browse dialog, type a path and press Enter, or
' drop a file onto the path box. Every route ends in RefreshTrial. RefreshTrial stores the file
' extension, derives the results file name, points CineReader at the video, shows the frame count
' and raises _SelectionChanged. Frames come from the default indexer. Sibling folders or files in
' the parent folder form the trial list used for stepping. CameraSide and InitialiseCINEreader
' must run before any Video-mode use.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports BRIBEMEX.ReadCine

Public Class ctrlFileFolderBrowser
    ''' <summary>
    ''' Stays Nothing until InitialiseCINEreader runs. RefreshTrial, ImageCount and the indexer all
    ''' use it in Video mode.
    ''' </summary>
    Private CineReader As clsMain
    Private _CameraSide As clsAnalysisInfo.CAMERA_SIDE
    Private _CurrentMode As IMAGE_MODE

    Public Enum IMAGE_MODE As Integer
        Image = 0
        Video = 1
    End Enum

    ''' <summary>
    ''' Receives the camera side and the results file name. The name is empty when the current path
    ''' is not a valid trial.
    ''' </summary>
    Public Delegate Sub SelectionChangedDelegate(ByVal CameraSide As clsAnalysisInfo.CAMERA_SIDE, ByVal TrialResultsFilename As String)

    Public WriteOnly Property CameraSide() As clsAnalysisInfo.CAMERA_SIDE
        Set(ByVal value As clsAnalysisInfo.CAMERA_SIDE)
            ' For example, Left shows "Left camera".
            lblCameraName.Content = value.ToString & " camera"
            _CameraSide = value
            If value = clsAnalysisInfo.CAMERA_SIDE.Left Then
                Me.Background = New SolidColorBrush(Colors.Lavender)
            Else
                Me.Background = New SolidColorBrush(Colors.Beige)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stores the mode and does not refresh anything. Callers must call RefreshTrial for the
    ''' new mode to take effect.
    ''' </summary>
    Public WriteOnly Property CurrentMode() As IMAGE_MODE
        Set(ByVal value As IMAGE_MODE)
            _CurrentMode = value
        End Set
    End Property

    ''' <summary>
    ''' The Left side builds the reader with the main window handle and the application path. Any
    ''' other side uses the parameterless constructor.
    ''' </summary>
    Public Sub InitialiseCINEreader()
        Dim Hwnd As New Interop.WindowInteropHelper(My.Application.MainWindow)
        If _CameraSide = clsAnalysisInfo.CAMERA_SIDE.Left Then
            CineReader = New clsMain(Hwnd.Handle.ToInt32, modGlobal.AppPath)
        Else
            CineReader = New clsMain()
        End If

    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As RoutedEventArgs) Handles cmdBrowse.Click
        ' Clears the placeholder first, so the dialog does not start from the placeholder text
        ' read back through CurrentFileFolder.
        ClearDefaultText()

        ' Stays True if the dialog is cancelled, so a cancel leaves the trial unchanged and raises
        ' no event.
        Dim bAborted As Boolean = True

        If _CurrentMode = IMAGE_MODE.Image Then
            Dim fbdAnalysisFolder As New Forms.FolderBrowserDialog
            fbdAnalysisFolder.SelectedPath = CurrentFileFolder
            If fbdAnalysisFolder.ShowDialog = Forms.DialogResult.OK Then
                bAborted = False
                txtFileFolderPath.Text = fbdAnalysisFolder.SelectedPath
            End If
        Else
            Dim ofdFile As New Forms.OpenFileDialog
            ' The filter uses the extension last given to RefreshTrial.
            ofdFile.Filter = "Valid video files|*." & _FileExtension
            ofdFile.FileName = System.IO.Path.GetFileName(CurrentFileFolder)
            ' An empty path has no folder to start in.
            If CurrentFileFolder <> "" Then ofdFile.InitialDirectory = System.IO.Path.GetDirectoryName(CurrentFileFolder)
            If ofdFile.ShowDialog = Forms.DialogResult.OK Then
                bAborted = False
                txtFileFolderPath.Text = ofdFile.FileName
            End If
        End If

        If Not bAborted Then RefreshTrial()
    End Sub

    Public Event _SelectionChanged As SelectionChangedDelegate
    Private _FileExtension As String

    ''' <summary>
    ''' In Video mode the getter rebuilds the path with the stored extension, so "C:\t\run1.avi"
    ''' with _FileExtension "cine" reads as "C:\t\run1.cine". Any exception from the path functions
    ''' yields "". The setter refreshes, so assigning the property raises _SelectionChanged.
    ''' </summary>
    Public Property CurrentFileFolder() As String
        Get
            Try
                If _CurrentMode = IMAGE_MODE.Image Then
                    CurrentFileFolder = txtFileFolderPath.Text
                Else
                    CurrentFileFolder = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(txtFileFolderPath.Text), System.IO.Path.GetFileNameWithoutExtension(txtFileFolderPath.Text) & "." & _FileExtension)
                End If
            Catch ex As Exception
                CurrentFileFolder = ""
            End Try

        End Get
        Set(ByVal value As String)
            ClearDefaultText()
            txtFileFolderPath.Text = value
            RefreshTrial()
        End Set
    End Property

    ''' <summary>
    ''' In Image mode this counts the matching files. Files returns Nothing when the folder cannot
    ''' be listed, which gives 0.
    ''' </summary>
    Public ReadOnly Property ImageCount() As Integer
        Get
            If _CurrentMode = IMAGE_MODE.Image Then
                If Files Is Nothing Then
                    ImageCount = 0
                Else
                    ImageCount = Files.Count
                End If
            Else
                ImageCount = CineReader.iFrameCount
            End If

        End Get
    End Property

    ''' <summary>
    ''' As the default property, ctrl(n) returns frame n. In Video mode it returns Nothing while the
    ''' reader has no file. In Image mode any load failure or out-of-range index is swallowed and
    ''' gives Nothing.
    ''' </summary>
    Default Public ReadOnly Property CurrentBitmap(ByVal FrameNumber As Integer) As System.Drawing.Bitmap
        Get
            If _CurrentMode = IMAGE_MODE.Video Then
                If CineReader.sFilename = "" Then
                    Return Nothing
                Else
                    Return CineReader.ExtractFrame(FrameNumber, 0)
                End If

            ElseIf _CurrentMode = IMAGE_MODE.Image Then
                Try
                    Return Check3Dcore.clsImageUtilities.LoadPhoto(Files(FrameNumber))
                Catch ex As Exception
                End Try
            End If

            Return Nothing
        End Get

    End Property

    Public ReadOnly Property ImageFilename(ByVal FrameNumber As Integer) As String
        Get
            ' Files is checked in both modes. In Video mode, or for an index past the end, the
            ' result is "" rather than Nothing.
            If Files Is Nothing OrElse Files.Count = 0 Then
                Return Nothing
            ElseIf _CurrentMode = IMAGE_MODE.Image AndAlso FrameNumber < Files.Count Then
                Return Files(FrameNumber)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Files() As String()
        Get
            Try
                ' Lists the directory afresh on every call, so counts and indexes follow its
                ' contents at that moment. Any error, such as a missing folder or empty path,
                ' gives Nothing.
                Return System.IO.Directory.GetFiles(CurrentFileFolder, "*." & _FileExtension)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Private Sub txtFileFolderPath_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtFileFolderPath.KeyUp
        ' Only Enter applies a typed path; other keys just edit the text.
        If e.Key = Key.Enter Then
            RefreshTrial()
        End If
    End Sub

    ''' <summary>
    ''' An empty argument reuses the stored extension, and a non-empty one replaces it. Callers
    ''' therefore pass the extension once and later refreshes keep it.
    ''' </summary>
    Sub RefreshTrial(Optional ByVal FileExtension As String = "")
        '1 - refresh the file extension
        If FileExtension = "" Then
            FileExtension = _FileExtension
        Else
            _FileExtension = FileExtension
        End If

        '2 - refresh the "results file"
        Dim TrialResultsFilename As String = ""
        ' Image mode uses the fixed name data.dig inside the folder, and only when the folder
        ' exists.
        If _CurrentMode = IMAGE_MODE.Image Then
            If System.IO.Directory.Exists(CurrentFileFolder) Then
                TrialResultsFilename = System.IO.Path.Combine(CurrentFileFolder, "data.dig")
            End If
        Else
            ' The extension must match exactly, so "D:\s\t1.cine" with extension "cine" sets the
            ' reader and gives "D:\s\t1.dig". Anything else clears the reader, so the indexer
            ' returns Nothing.
            If System.IO.Path.GetExtension(CurrentFileFolder) = "." & FileExtension AndAlso System.IO.File.Exists(CurrentFileFolder) Then
                CineReader.sFilename = CurrentFileFolder
                TrialResultsFilename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(CurrentFileFolder), System.IO.Path.GetFileNameWithoutExtension(CurrentFileFolder) & ".dig")
            Else
                CineReader.sFilename = ""
                TrialResultsFilename = ""
            End If
        End If

        ' Runs after the reader's file name is set, so Video mode shows the new file's frame
        ' count.
        lblFrameCount.Text = CStr(ImageCount)

        '3 - signal that the trial has been changed
        RaiseEvent _SelectionChanged(_CameraSide, TrialResultsFilename)

    End Sub

    ''' <summary>
    ''' _TrialCount is reset first, so every early exit reports no trials. _TrialIndex keeps its
    ''' caller value when the path is not found or the method exits early.
    ''' </summary>
    Public Sub RefreshTrialCountAndTrialIndex(ByRef _TrialIndex As Integer, ByRef _TrialCount As Integer)
        _TrialCount = 0

        'look through the rest of the trials under the same parent folder
        If CurrentFileFolder = "" Then Exit Sub

        If _CurrentMode = IMAGE_MODE.Image Then
            Dim ParentFolder As String = System.IO.Path.GetDirectoryName(CurrentFileFolder)
            If ParentFolder = "" Then Exit Sub

            ' In Image mode the trials are all subfolders of the parent, in GetDirectories order.
            ' For example, with A, B and C and the current folder B, the index is 1 and the count
            ' is 3.
            Dim Folders() As String = System.IO.Directory.GetDirectories(ParentFolder)
            If Not Folders Is Nothing Then
                _TrialCount = Folders.Count
                For i = 0 To Folders.Count - 1
                    If CurrentFileFolder = Folders(i) Then
                        _TrialIndex = i
                        Exit For
                    End If
                Next
            End If

        Else
            Dim ParentFolder As String = System.IO.Path.GetDirectoryName(CurrentFileFolder)
            If ParentFolder = "" Then Exit Sub

            ' This local shadows the Files property and lists sibling files with the current
            ' extension.
            Dim Files() As String = System.IO.Directory.GetFiles(ParentFolder, "*." & _FileExtension)
            If Not Files Is Nothing Then
                _TrialCount = Files.Count
                For i = 0 To Files.Count - 1
                    If CurrentFileFolder = Files(i) Then _TrialIndex = i : Exit For
                Next
            End If

        End If


    End Sub

    ''' <summary>
    ''' Steps through the same sibling list that RefreshTrialCountAndTrialIndex counts. Assigning
    ''' CurrentFileFolder refreshes the trial and raises the event.
    ''' </summary>
    Public Sub ChangeTrialIndex(ByVal Change As Integer)
        If _CurrentMode = IMAGE_MODE.Image Then
            If CurrentFileFolder = "" Then Exit Sub

            Dim ParentFolder As String = System.IO.Path.GetDirectoryName(CurrentFileFolder)
            If ParentFolder = "" Then Exit Sub

            Dim Folders() As String = System.IO.Directory.GetDirectories(ParentFolder)
            If Not Folders Is Nothing Then
                ' Starts at 0, so a path that is not found in the list steps from the first entry.
                Dim CurrentIndex As Integer
                For i = 0 To Folders.Count - 1
                    If CurrentFileFolder = Folders(i) Then
                        CurrentIndex = i
                        Exit For
                    End If
                Next
                ' For example, index 2 of 3 plus 1 gives 3. The array access then throws, and the
                ' catch leaves the selection unchanged.
                CurrentIndex += Change
                Try
                    CurrentFileFolder = Folders(CurrentIndex)
                Catch ex As Exception
                    'reached beginning or end of trial list
                End Try

            End If

        Else
            If CurrentFileFolder = "" Then Exit Sub

            Dim ParentFolder As String = System.IO.Path.GetDirectoryName(CurrentFileFolder)
            If ParentFolder = "" Then Exit Sub

            Dim Files() As String = System.IO.Directory.GetFiles(ParentFolder, "*." & _FileExtension)
            If Not Files Is Nothing Then
                Dim CurrentIndex As Integer
                For i = 0 To Files.Count - 1
                    If CurrentFileFolder = Files(i) Then
                        CurrentIndex = i
                        Exit For
                    End If
                Next
                CurrentIndex += Change
                Try
                    CurrentFileFolder = Files(CurrentIndex)
                Catch ex As Exception
                    'reached beginning or end of trial list
                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Opacity other than 1 marks placeholder text. The first interaction empties the box and sets
    ''' opacity to 1, so this clears only once.
    ''' </summary>
    Sub ClearDefaultText()
        If txtFileFolderPath.Opacity <> 1 Then
            txtFileFolderPath.Opacity = 1
            txtFileFolderPath.Text = ""
        End If

    End Sub

    Private Sub txtFileFolderPath_PreviewDragEnter(sender As Object, e As DragEventArgs) Handles txtFileFolderPath.PreviewDragEnter
        ' Marking the preview drag events handled keeps the TextBox's own text drag handling from
        ' refusing file drops.
        e.Effects = DragDropEffects.All
        e.Handled = True
    End Sub

    Private Sub txtFileFolderPath_PreviewDragLeave(sender As Object, e As DragEventArgs) Handles txtFileFolderPath.PreviewDragLeave
    End Sub
    Private Sub txtFileFolderPath_PreviewDragOver(sender As Object, e As DragEventArgs) Handles txtFileFolderPath.PreviewDragOver
        e.Handled = True
    End Sub

    Private Sub txtFileFolderPath_PreviewDrop(sender As Object, e As DragEventArgs) Handles txtFileFolderPath.PreviewDrop
        ' Only the first dropped path is used. Drops that carry no files give Nothing and are
        ' ignored.
        Dim filePaths As Array = DirectCast(e.Data.GetData(Forms.DataFormats.FileDrop), Array)
        If filePaths Is Nothing OrElse filePaths.Length = 0 Then Exit Sub
        CurrentFileFolder = filePaths.GetValue(0).ToString
    End Sub

    Private Sub txtFileFolderPath_PreviewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles txtFileFolderPath.PreviewMouseDown
        ClearDefaultText()

    End Sub

End Class
