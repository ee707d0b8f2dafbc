' Shows which trial is displayed and lets the user step between trials. The buttons only raise
' _ChangeTrial with +1 or -1, and the owner changes the index and then calls UpdateMe.
Imports System.Windows.Controls.Primitives
Public Class ctrlTrialControl

    Public Event _ChangeTrial(ByVal Change As Integer)

    ''' <summary>
    ''' Updates the Label with the file strings being shown
    ''' </summary>
    Public Sub UpdateMe(ByVal CurrentFile As Integer, ByVal FileCount As Integer)

        If FileCount = 0 Then
            Me.lblSummary.Content = "No Trials"
            Exit Sub
        End If

        ' CurrentFile is zero-based, so index 2 of 5 shows as "Trials 3/5".
        Me.lblSummary.Content = "Trials " & 1 + CurrentFile & "/" & FileCount
    End Sub

    Private Sub cmdNext_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdNext.Click
        RaiseEvent _ChangeTrial(1)
    End Sub

    Private Sub cmdPrevious_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdPrevious.Click
        RaiseEvent _ChangeTrial(-1)
    End Sub

    Public Delegate Sub SimpleDelegate()

End Class
