' Each of the two export buttons raises the single _ExportRequested event with its own ExportMode
' value, Clipboard or CSV. Listeners handle one event and branch on that value.
Imports System.Windows

Imports CSER.CineRawIO.CSER_DLL.Miscellaneous

Public Class ctrlExportOptions
    Public Delegate Sub ExportRequestedDelegate(ByVal ExportMode As ExportMode)
    Public Event _ExportRequested As ExportRequestedDelegate

    Public Enum ExportMode
        Clipboard
        CSV
    End Enum

    Private Sub cmdExportToClipboard_Click(sender As Object, e As RoutedEventArgs) Handles cmdExportToClipboard.Click
        RaiseEvent _ExportRequested(ExportMode.Clipboard)
    End Sub

    Private Sub cmdCSV_Click(sender As Object, e As RoutedEventArgs) Handles cmdCSV.Click
        RaiseEvent _ExportRequested(ExportMode.CSV)
    End Sub

End Class
