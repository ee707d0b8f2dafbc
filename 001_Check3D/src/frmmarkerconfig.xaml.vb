Imports System.Windows
Imports System.Windows.Controls

Public Class frmMarkerConfig
    Dim Marker As clsMarkerConfig
    Public Sub New(_Marker As clsMarkerConfig)
        InitializeComponent()
        If _Marker Is Nothing Then
            Marker = New clsMarkerConfig
        Else
            ' Edits go straight into the passed-in object; only OK writes it out with SaveXML.
            Marker = _Marker
            Refresh()
        End If
        MarkerDetails.PopulateMe()   ' fills out the "which colour is currently selected" box.
    End Sub


    Private Sub cmdAdd_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd.Click
        Marker.AddNewMarker()
        Refresh()
        ' Selecting the last row raises SelectionChanged, which shows the detail panel and loads
        ' that marker into it.
        lstMarkers.SelectedIndex = Marker.MarkerCount - 1
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelete.Click
        If lstMarkers.SelectedIndex = -1 Then
            Exit Sub
        End If
        ' List rows mirror Markers one to one, so the selected index is also the marker's
        ' position.
        Marker.Markers.RemoveAt(lstMarkers.SelectedIndex)
        Refresh()
    End Sub
    Public Sub Refresh()

        If Marker Is Nothing OrElse Marker.listMarkerSummary Is Nothing Then
            lstMarkers.ItemsSource = Nothing
        Else
            ' A new ItemsSource clears the selection, so after every Refresh SelectionChanged
            ' hides the detail panel until a row is picked again.
            Dim ListMarkers As New List(Of ListBoxItem)
            For i = 0 To Marker.listMarkerSummary.Count - 1
                Dim NewEntry As New ListBoxItem
                NewEntry.Content = Marker.listMarkerSummary(i)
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
            MarkerDetails.CurrentMarker = Marker.Markers(lstMarkers.SelectedIndex)
        End If
    End Sub
    Private Sub MarkerDetails__SaveRequested() Handles MarkerDetails._SaveRequested
        ' Save marker pressed.
        Marker.UpdateMarker(MarkerDetails.CurrentMarker)
        Refresh()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        If Marker Is Nothing Then Exit Sub
        Marker.SaveXML()
        ' Setting DialogResult closes the window when it was opened with ShowDialog.
        DialogResult = True
    End Sub
    Public ReadOnly Property MarkerUniqueID As String
        Get
            If Marker IsNot Nothing Then
                Return Marker.UniqueID
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        DialogResult = False
    End Sub
End Class
