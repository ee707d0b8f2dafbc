' Provides app-wide helpers: DoEvents lets the current WPF dispatcher work through its queued
' tasks before returning, and RandomString builds a string of random letters.
Imports System.Text
Imports System.Windows.Threading

Module modGlobal

    Private exitFrameCallback As New DispatcherOperationCallback(AddressOf ExitFrame)

    Public Sub DoEvents()
        Dim operation As DispatcherOperation
        Dim frame As New DispatcherFrame()
        ' Background priority runs below input and rendering, so ExitFrame ends the pushed frame
        ' only after that pending work has been processed.
        operation = Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, exitFrameCallback, frame)
        Dispatcher.PushFrame(frame)
        If operation.Status <> DispatcherOperationStatus.Completed Then
            operation.Abort()
        End If
    End Sub

    Private Function ExitFrame(ByVal state As Object) As Object
        Dim frame As DispatcherFrame = TryCast(state, DispatcherFrame)
        frame.Continue = False
        Return Nothing
    End Function

    Public Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String
        Dim builder As New StringBuilder()
        Dim ch As Char
        Dim random As New Random()
        For i As Integer = 0 To size - 1
            ' NextDouble is in [0,1), so 26*x+65 floors to 65..90, the codes of A to Z.
            ch = Convert.ToChar(Convert.ToInt32(Math.Floor(26 * random.NextDouble() + 65)))
            builder.Append(ch)
        Next
        If lowerCase Then
            Return builder.ToString().ToLower()
        Else
            Return builder.ToString()
        End If
    End Function

End Module
