''' <summary>
''' Shows one ctrlDisplayErrorEntry per AddEntry call, stacked in the scroller. Each entry's
''' check-change and image-selection events are passed on as this control's own events, carrying the
''' entry's index. Exclusion is read and set by each entry's position in the stack panel, so
''' positions follow the order of addition since the last Clear.
''' </summary>
Public Class ctrlImageScrollViewer


    Public Sub Clear()
        stpEntries.Children.Clear()
    End Sub


    Public Sub AddEntry(entry As clsReprojErrors, index As Integer, ImageSize As System.Windows.Size, OverallProjectionErrorForAllImages As Single)

        Dim ctrl As New ctrlDisplayErrorEntry(entry, index, ImageSize, OverallProjectionErrorForAllImages)
        AddHandler ctrl._CheckChange, AddressOf CheckChange
        AddHandler ctrl._ImageSelected, AddressOf ImageSelected
        stpEntries.Children.Add(ctrl)

    End Sub


    ''' <summary>
    ''' Collects the stack positions of entries whose exclude box is exactly True, so a Nothing
    ''' (indeterminate) state counts as not excluded.
    ''' </summary>
    Public ReadOnly Property indicesToExclude() As List(Of Integer)
        Get
            Dim lst As New List(Of Integer)
            Dim entry As ctrlDisplayErrorEntry
            For n = 0 To stpEntries.Children.Count - 1
                entry = TryCast(stpEntries.Children(n), ctrlDisplayErrorEntry)
                If entry.chkExclude.IsChecked = True Then lst.Add(n)
            Next
            Return lst
        End Get
    End Property


    ''' <summary>
    ''' As the default property, viewer(i) reads or sets the exclude box of the entry at position i.
    ''' </summary>
    Default Public Property IsImageExcluded(ByVal index As Integer) As Boolean
        Get
            Dim entry As ctrlDisplayErrorEntry = TryCast(stpEntries.Children(index), ctrlDisplayErrorEntry)
            Return entry.chkExclude.IsChecked
        End Get
        Set(value As Boolean)
            Dim entry As ctrlDisplayErrorEntry = TryCast(stpEntries.Children(index), ctrlDisplayErrorEntry)
            entry.chkExclude.IsChecked = value
        End Set
    End Property

    Public Event _CheckChanged As ctrlDisplayErrorEntry.CheckChangedDelegate
    Private Sub CheckChange(index As Integer)
        RaiseEvent _CheckChanged(index)
    End Sub

    Public Event _ImageSelected As ctrlDisplayErrorEntry.ImageSelectedDelegate
    Private Sub ImageSelected(index As Integer)
        RaiseEvent _ImageSelected(index)
    End Sub

    Public Delegate Sub ScrollChangedDelegate(Offset As Double)
    Public Event _ScrollChanged As ScrollChangedDelegate

    Private IsCodeGeneratedEvent As Boolean
    ''' <summary>
    ''' User scrolling reaches listeners as the new vertical offset.
    ''' </summary>
    Private Sub Scroller_ScrollChanged(sender As Object, e As System.Windows.Controls.ScrollChangedEventArgs) Handles Scroller.ScrollChanged
        If IsCodeGeneratedEvent Then Exit Sub
        RaiseEvent _ScrollChanged(e.VerticalOffset)
    End Sub

    Public WriteOnly Property VerticalOffset As Double
        Set
            ' The flag marks this scroll as coming from code, so Scroller_ScrollChanged skips
            ' raising _ScrollChanged for it while the flag is set.
            IsCodeGeneratedEvent = True
            Scroller.ScrollToVerticalOffset(Value)
            IsCodeGeneratedEvent = False
        End Set
    End Property

End Class
