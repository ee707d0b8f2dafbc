Imports System.Windows.Controls

''' <summary>
''' The marker-template library: the templates in the marker-template folder, one chosen at a
''' time, and the markers of the chosen one.
''' </summary>
Public Class ctrlMarkerConfigLibrary

    ''' <summary>
    ''' Loaded templates, in the same order as the rows of lstTemplates.
    ''' </summary>
    Private Templates As New List(Of clsMarkerConfig)

    ''' <summary>
    ''' Set while code refills the lists, so those changes raise no _MarkerChanged of their own.
    ''' </summary>
    Private IsCodeGeneratedEvent As Boolean = False

    Public Delegate Sub MarkerChangedDelegate()
    ''' <summary>
    ''' Raised when the chosen template or the chosen marker changes.
    ''' </summary>
    Public Event _MarkerChanged As MarkerChangedDelegate

    ''' <summary>
    ''' Reloads the templates from the folder. Afterwards no template is chosen.
    ''' </summary>
    Public Sub PopulateMe()
        IsCodeGeneratedEvent = True
        Templates = clsMarkerConfig.LoadLibrary()
        lstTemplates.Items.Clear()
        For Each t As clsMarkerConfig In Templates
            lstTemplates.Items.Add(t.UniqueID & " (" & t.MarkerCount & " markers)")
        Next
        MarkerList.PopulateMe(Nothing)
        IsCodeGeneratedEvent = False
    End Sub

    Public ReadOnly Property CurrentMarkerConfig As clsMarkerConfig
        Get
            If lstTemplates.SelectedIndex = -1 Then Return Nothing
            Return Templates(lstTemplates.SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' Reading gives the chosen template's ID (Nothing when none). Setting chooses the template
    ''' with that ID, or none if it is not in the library.
    ''' </summary>
    Public Property CurrentMarkerConfigUniqueID As String
        Get
            If CurrentMarkerConfig Is Nothing Then Return Nothing
            Return CurrentMarkerConfig.UniqueID
        End Get
        Set(value As String)
            lstTemplates.SelectedIndex = Templates.FindIndex(Function(t) t.UniqueID = value)
        End Set
    End Property

    ''' <summary>
    ''' The chosen marker's ID, 0 when none.
    ''' </summary>
    Public ReadOnly Property CurrentMarkerID As Integer
        Get
            Return MarkerList.CurrentMarkerID
        End Get
    End Property

    ''' <summary>
    ''' Steps the chosen marker by Change places, wrapping at the ends (F3/F4).
    ''' </summary>
    Public Sub ChangeMarkerIndex(ByVal Change As Integer)
        MarkerList.ChangeMarkerIndex(Change)
    End Sub

    Private Sub lstTemplates_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstTemplates.SelectionChanged
        If IsCodeGeneratedEvent Then Exit Sub
        ' Showing the markers checks the first one; that check is part of this one change.
        IsCodeGeneratedEvent = True
        MarkerList.PopulateMe(CurrentMarkerConfig)
        IsCodeGeneratedEvent = False
        RaiseEvent _MarkerChanged()
    End Sub

    Private Sub MarkerList__RadioButtonCheckedChanged() Handles MarkerList._RadioButtonCheckedChanged
        If IsCodeGeneratedEvent Then Exit Sub
        RaiseEvent _MarkerChanged()
    End Sub

    Private Sub cmdNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdNew.Click
        ShowMarkerConfig(New frmMarkerConfig(Nothing))
    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdEdit.Click
        If CurrentMarkerConfig Is Nothing Then Exit Sub
        ShowMarkerConfig(New frmMarkerConfig(CurrentMarkerConfig))
    End Sub

    ''' <summary>
    ''' After OK the library is reloaded with the saved template chosen. frmMarkerConfig edits the
    ''' passed-in template in place, so after Cancel the library is reloaded too, which drops the
    ''' unsaved edits, and the previous template is chosen again.
    ''' </summary>
    Private Sub ShowMarkerConfig(ByVal frm As frmMarkerConfig)
        Dim PreviousID As String = CurrentMarkerConfigUniqueID
        frm.Owner = System.Windows.Window.GetWindow(Me)
        Dim IsSaved As Boolean = (frm.ShowDialog() = True)
        PopulateMe()
        If IsSaved Then
            CurrentMarkerConfigUniqueID = frm.MarkerConfigUniqueID
        Else
            CurrentMarkerConfigUniqueID = PreviousID
        End If
    End Sub

End Class
