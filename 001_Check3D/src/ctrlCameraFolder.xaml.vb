' Lets the user pick a left and a right camera image folder and shows how many files with the
' current extension each one holds. A folder can be typed and confirmed with Enter, chosen in a
' folder dialog, or dropped onto either text box. Index 0 always means the left text box and label
' and index 1 the right, through the default property and FileCountLabels, so the other members
' work by index. RefreshFileCount remembers the last non-empty extension it was given, and the
' Enter and drop handlers rely on that because they pass none. IsFolderSelectionValid is the final
' check of both folders before they are used.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ctrlCameraFolder
    ''' <summary>
    ''' Extension last passed to RefreshFileCount, given without the dot; it stays Nothing until a
    ''' caller supplies one.
    ''' </summary>
    Private _FileExtension As String

#Region "Control Event Handlers"
    Private Sub cmdLeft_Click(sender As Object, e As RoutedEventArgs) Handles cmdLeft.Click
        ' If the dialog is cancelled, the text box keeps its old path, because ChooseFolder then
        ' returns the value it was given.
        Me.txtLeftFolder.Text = ChooseFolder(Me.txtLeftFolder.Text)
    End Sub

    Private Sub cmdRight_Click(sender As Object, e As RoutedEventArgs) Handles cmdRight.Click
        Me.txtRightFolder.Text = ChooseFolder(Me.txtRightFolder.Text)
    End Sub
#End Region

    ''' <summary>
    ''' Checks in this order and stops at the first failure, with a message box and False: an empty
    ''' or missing folder, fewer than five matching files in either folder, then unequal counts. For
    ''' example, 6 files on the left and 5 on the right pass the first two checks and fail only the
    ''' last.
    ''' </summary>
    Public Function IsFolderSelectionValid(fileExtension As String) As Boolean
        Dim Counts(1) As Integer

        '----------------------
        ' Check Left and Right folders
        For i = 0 To 1

            '----------------------
            ' Make sure our folders point to an existing folder
            If Me(i) = "" OrElse Not IO.Directory.Exists(Me(i)) Then
                MsgBox("Invalid folder selections", , "Error")
                Return False
            End If

            '----------------------
            ' Count the images in each folder
            Dim Files = IO.Directory.GetFiles(Me(i), "*." & fileExtension)
            ' Counts start at zero, so a folder with no matching files keeps a count of 0 and
            ' fails the minimum below.
            If Files IsNot Nothing Then Counts(i) = Files.Count
        Next

        '----------------------
        ' Make sure we have enough images ... this sets a hard limit
        ' of n=5 in our standard deviation calculations
        If Counts(0) < 5 OrElse Counts(1) < 5 Then
            MsgBox("Insufficient images", , "Error")
            Return False
        End If

        '----------------------
        ' Make sure both folders have the same number of images
        If Counts(0) <> Counts(1) Then
            MsgBox("Unbalanced number of images in each folder", , "Error")
            Return False
        End If

        Return True
    End Function

    '----------------------------------------------------------------------------------------
    Default Public Property CameraFolder(CameraIndex As Integer) As String
        Get
            ' Any index other than 0 or 1 throws, in both the getter and the setter; Me(i)
            ' elsewhere in the class goes through here.
            If CameraIndex = 0 Then
                Return Me.txtLeftFolder.Text()
            ElseIf CameraIndex = 1 Then
                Return Me.txtRightFolder.Text()
            Else
                Throw New Exception("Invalid camera index")
            End If
        End Get
        Set(value As String)
            If CameraIndex = 0 Then
                Me.txtLeftFolder.Text() = value
            ElseIf CameraIndex = 1 Then
                Me.txtRightFolder.Text() = value
            Else
                Throw New Exception("Invalid camera index")
            End If
        End Set
    End Property

    '----------------------------------------------------------------------------------------
    Public ReadOnly Property CameraFolders As String()
        Get
            ' A new two-element array is built on each read, so changing the returned array leaves
            ' the text boxes unchanged.
            Dim Folders(1) As String
            For i = 0 To 1
                Folders(i) = Me(i)
            Next
            Return Folders
        End Get
    End Property

    '----------------------------------------------------------------------------------------
    Private Function ChooseFolder(InitialDirectory As String) As String
        ' Opens the folder dialog at the current text; on OK the chosen path is returned,
        ' otherwise the starting text comes back unchanged.
        Dim dlg As New Forms.FolderBrowserDialog
        dlg.SelectedPath = InitialDirectory
        If dlg.ShowDialog() = Forms.DialogResult.OK Then Return dlg.SelectedPath Else Return InitialDirectory
    End Function

    Private Sub txtLeftFolder_KeyUp(sender As Object, e As KeyEventArgs) Handles txtLeftFolder.KeyUp
        If e.Key = Key.Enter Then
            RefreshFileCount(0)
        End If
    End Sub

    Private Sub txtRightFolder_KeyUp(sender As Object, e As KeyEventArgs) Handles txtRightFolder.KeyUp
        If e.Key = Key.Enter Then
            RefreshFileCount(1)
        End If
    End Sub

    Public Sub RefreshFileCount(CameraIndex As Integer, Optional FileExtension As String = "")

        ' An empty argument reuses the stored extension, and a non-empty one replaces it, so later
        ' Enter and drop refreshes use it too.
        If FileExtension = "" Then FileExtension = _FileExtension Else _FileExtension = FileExtension

        ' Any failure of the file search, such as an empty, malformed or missing folder path,
        ' shows 0 files instead of raising.
        Try
            Dim Files = IO.Directory.GetFiles(Me.CameraFolder(CameraIndex), "*." & FileExtension)
            Me.FileCountLabels(CameraIndex).Content = Files.Count & " files"
        Catch ex As Exception
            Me.FileCountLabels(CameraIndex).Content = "0 files"
        End Try
    End Sub

    ''' <summary>
    ''' A new list is built on each read, in the order left then right, so its indexes match
    ''' CameraFolder.
    ''' </summary>
    Public ReadOnly Property FileCountLabels As List(Of Label)
        Get
            Dim Labels As New List(Of Label)
            Labels.Add(Me.lblFileCountLeft)
            Labels.Add(Me.lblFileCountRight)
            Return Labels
        End Get
    End Property

    '----------------------------------------------------------------------------------------
    ' Control Level Methods
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub txtLeftFolder_PreviewDragEnter(sender As Object, e As DragEventArgs) Handles txtLeftFolder.PreviewDragEnter
        ' Accepting any effect and marking the preview event handled keeps the text box's own drag
        ' handling from refusing file data, so the drop handler below receives it.
        e.Effects = DragDropEffects.All
        e.Handled = True
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub txtLeftFolder_PreviewDragOver(sender As Object, e As DragEventArgs) Handles txtLeftFolder.PreviewDragOver
        e.Handled = True
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub txtLeftFolder_PreviewDrop(sender As Object, e As DragEventArgs) Handles txtLeftFolder.PreviewDrop
        Dim sFiles = CType(e.Data.GetData(DataFormats.FileDrop), Array)
        ' Text or other data dropped here holds no file.
        If sFiles Is Nothing OrElse sFiles.Length = 0 Then Exit Sub
        ' Only the first dropped item is used, whether file or folder. Its full path becomes the
        ' text, and the count is refreshed with the stored extension.
        Me.txtLeftFolder.Text = sFiles.GetValue(0).ToString
        RefreshFileCount(0)
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub txtRightFolder_PreviewDragEnter(sender As Object, e As DragEventArgs) Handles txtRightFolder.PreviewDragEnter
        e.Effects = DragDropEffects.All
        e.Handled = True
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub txtRightFolder_PreviewDragOver(sender As Object, e As DragEventArgs) Handles txtRightFolder.PreviewDragOver
        e.Handled = True
    End Sub

    '----------------------------------------------------------------------------------------
    Private Sub txtRightFolder_PreviewDrop(sender As Object, e As DragEventArgs) Handles txtRightFolder.PreviewDrop
        Dim sFiles = CType(e.Data.GetData(DataFormats.FileDrop), Array)
        ' Same as the left box: data that holds no file path is ignored.
        If sFiles Is Nothing OrElse sFiles.Length = 0 Then Exit Sub
        Me.txtRightFolder.Text = sFiles.GetValue(0).ToString
        RefreshFileCount(1)
    End Sub
End Class
