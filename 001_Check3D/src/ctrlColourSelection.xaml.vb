Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ctrlColourSelection

    ''' <summary>
    ''' Set while code fills or sets the box, so only the user's choices raise _ColorChanged.
    ''' </summary>
    Private IsCodeGeneratedEvent As Boolean = False

    Public Delegate Sub ColorChangedDelegate()
    Public Event _ColorChanged As ColorChangedDelegate

    ''' <summary>
    ''' Fills the box with the names of the public shared Color properties of Colors, e.g. "Red".
    ''' </summary>
    Public Sub PopulateMe()
        IsCodeGeneratedEvent = True
        cboColours.Items.Clear()
        For Each p As PropertyInfo In GetType(Colors).GetProperties(BindingFlags.Public Or BindingFlags.Static)
            cboColours.Items.Add(p.Name)
        Next
        IsCodeGeneratedEvent = False
    End Sub

    ''' <summary>
    ''' The chosen colour name, or Nothing when none is chosen.
    ''' </summary>
    Public Property ColorName As String
        Get
            Return cboColours.SelectedItem
        End Get
        Set(value As String)
            IsCodeGeneratedEvent = True
            cboColours.SelectedItem = value
            IsCodeGeneratedEvent = False
        End Set
    End Property

    Private Sub cboColours_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboColours.SelectionChanged
        If IsCodeGeneratedEvent Then Exit Sub
        RaiseEvent _ColorChanged()
    End Sub

End Class
