' Shows one image's calibration result as a row: its file name, a thumbnail with the detected
' corners, the rounded reprojection error and an exclude checkbox. User actions are reported to
' the container by index. The constructor fills everything from a clsReprojErrors entry while a
' flag suppresses checkbox events, so only user clicks raise _CheckChange, and clicks on the image
' raise _ImageSelected. Listeners receive the index given at construction, not the entry.
Partial Public Class ctrlDisplayErrorEntry

    Public Delegate Sub CheckChangedDelegate(ByVal Index As Integer)
    Public Delegate Sub ImageSelectedDelegate(ByVal Index As Integer)

    Public Event _CheckChange As CheckChangedDelegate
    Public Event _ImageSelected As ImageSelectedDelegate
    Dim IsCodeGeneratedEvent As Boolean

    Dim entryIndex As Integer
    Public Sub New(ByVal entry As clsReprojErrors, ByVal Index As Integer, ByVal ImageSize As Windows.Size, ByVal OverallProjectionErrorForAllImages As Single)

        ' This call is required by the designer.
        InitializeComponent()

        ' Setting chkExclude.IsChecked below fires Checked or Unchecked, and this flag keeps those
        ' events from reaching listeners as user changes.
        Me.IsCodeGeneratedEvent = True

        ' Add any initialization after the InitializeComponent() call.
        Me.entryIndex = Index
        Me.lblFilename.Text = System.IO.Path.GetFileNameWithoutExtension(entry.Filename)

        PointViewer(ImageSize) = clsImageUtilities.LoadBitmapImage(entry.Filename)
        PointViewer.Points = entry.Corners

        If entry.ProjError IsNot Nothing Then
            lblError.Text = Math.Round(CSng(entry.ProjError), 2)
        Else
            lblError.Text = "--"
        End If

        Me.chkExclude.IsChecked = entry.IsExcluded
        If entry.IsExcluded Then
            txtExclude.Visibility = Windows.Visibility.Visible
        Else
            txtExclude.Visibility = Windows.Visibility.Hidden
        End If

        ' A row whose corners were not found is disabled, so it cannot be excluded or selected,
        ' unless the entry is only being viewed.
        If entry.IsCornersFound OrElse entry.IsJustView Then
            Me.IsEnabled = True
            txtNoCornersFound.Visibility = Windows.Visibility.Hidden
        Else
            Me.IsEnabled = False
            txtNoCornersFound.Visibility = Windows.Visibility.Visible
        End If

        If OverallProjectionErrorForAllImages <> 0 Then
            ' A Nothing ProjError makes this comparison Nothing, which takes the Else branch; with
            ' an overall error of 0.5, an entry of 1.2 exceeds 1.0 and is tinted.
            If entry.ProjError > OverallProjectionErrorForAllImages * 2 Then

                Me.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(252, 226, 226))
            Else
                Me.Background = Nothing
            End If
        Else
            Me.Background = Nothing
        End If
        Me.IsCodeGeneratedEvent = False

    End Sub

    Private Sub chkExclude_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkExclude.Checked, chkExclude.Unchecked
        If Me.IsCodeGeneratedEvent Then Exit Sub

        RaiseEvent _CheckChange(entryIndex)

        If Me.chkExclude.IsChecked = True Then
            txtExclude.Visibility = Windows.Visibility.Visible
        Else
            txtExclude.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub PointViewer_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles PointViewer.MouseDown
        RaiseEvent _ImageSelected(entryIndex)
    End Sub


End Class
