' Dialog that lists the markers of a clsMarkerConfig, shows the selected one in the embedded
' marker editor, and saves the set when OK is pressed. The list box position is used directly as
' the index into Markers, so the summary list and Markers must stay in the same order. Each add,
' delete or save rebuilds the list through Refresh. OK writes the configuration with SaveXML
' before closing with a true result.
Imports System.Windows
Imports System.Windows.Controls

Public Class frmMarkerConfig
    Dim MarkerConfig As clsMarkerConfig
    Public Sub New(_MarkerConfig As clsMarkerConfig)
        InitializeComponent()
        ' A missing configuration is replaced by a new one, and Refresh runs only for a supplied
        ' one.
        If _MarkerConfig Is Nothing Then
            MarkerConfig = New clsMarkerConfig
        Else
            MarkerConfig = _MarkerConfig
            Refresh()
        End If
        MarkerDetails.PopulateMe()   ' fills out the "which colour is currently selected" box.
    End Sub


    Private Sub cmdAdd_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd.Click
        MarkerConfig.AddNewMarker()
        Refresh()
        ' Selects the last entry, assuming AddNewMarker appended the new marker, so it opens in
        ' the editor.
        lstMarkers.SelectedIndex = MarkerConfig.MarkerCount - 1
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelete.Click
        If lstMarkers.SelectedIndex = -1 Then
            Exit Sub
        End If
        MarkerConfig.Markers.RemoveAt(lstMarkers.SelectedIndex)
        Refresh()
    End Sub
    Public Sub Refresh()

        If MarkerConfig Is Nothing OrElse MarkerConfig.listMarkerSummary Is Nothing Then
            lstMarkers.ItemsSource = Nothing
        Else
            ' Each summary string is wrapped in a fresh ListBoxItem, and the new source replaces
            ' the old items as a whole.
            Dim ListMarkers As New List(Of ListBoxItem)
            For i = 0 To MarkerConfig.listMarkerSummary.Count - 1
                Dim NewEntry As New ListBoxItem
                NewEntry.Content = MarkerConfig.listMarkerSummary(i)
                ListMarkers.Add(NewEntry)
            Next
            lstMarkers.ItemsSource = ListMarkers
        End If
    End Sub

    Private Sub lstMarkers_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstMarkers.SelectionChanged
        If lstMarkers.SelectedIndex = -1 Then
            MarkerDetails.Visibility = Visibility.Hidden
        Else
            MarkerDetails.Visibility = Visibility.Visible
            ' Loading the editor also disables its Save button until the user changes something.
            MarkerDetails.CurrentMarker = MarkerConfig.Markers(lstMarkers.SelectedIndex)
        End If
    End Sub
    Private Sub MarkerDetails__SaveRequested() Handles MarkerDetails._SaveRequested
        ' Save marker pressed.
        MarkerConfig.UpdateMarker(MarkerDetails.CurrentMarker)
        ' Rebuilds the list so the edited marker's new summary appears.
        Refresh()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        If MarkerConfig Is Nothing Then Exit Sub
        MarkerConfig.SaveXML()
        DialogResult = True
    End Sub
    Public ReadOnly Property MarkerConfigUniqueID As String
        Get
            If MarkerConfig IsNot Nothing Then
                Return MarkerConfig.UniqueID
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        DialogResult = False
    End Sub
End Class
