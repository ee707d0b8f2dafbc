' Helpers shared across the program: the program's folder and display name, and per-user Documents
' folders that are created when first read. It also builds strings of random letters and offers a
' DoEvents that lets the WPF dispatcher work through its queue before returning.
Imports System.Windows.Threading

Module modGlobal

    ''' <summary>
    ''' A single delegate is reused by every DoEvents call.
    ''' </summary>
    Private exitFrameCallback As New DispatcherOperationCallback(AddressOf ExitFrame)

    ReadOnly Property AppPath As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property

    ReadOnly Property AppName As String
        Get
            ' For version 1.2 this gives "Check3D v1.2". Build and revision numbers are left out.
            Return "Check3D v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        End Get
    End Property

    ReadOnly Property CalibrationFolder As String
        Get
            ' Each read creates the folder if it is missing, so callers can write there directly.
            Dim FullPath As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Check3D", "Calibration")
            If IO.Directory.Exists(FullPath) = False Then
                IO.Directory.CreateDirectory(FullPath)
            End If
            Return FullPath
        End Get
    End Property

    Public ReadOnly Property MarkerConfigFolder As String
        Get
            Dim FullPath As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Check3D", "Marker Templates")
            If IO.Directory.Exists(FullPath) = False Then
                IO.Directory.CreateDirectory(FullPath)
            End If
            Return FullPath
        End Get
    End Property

    Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String

        Dim builder As New Text.StringBuilder()
        Dim ch As Char
        Dim rand As New Random()

        For i As Integer = 0 To size - 1
            ' NextDouble lies in [0, 1), so the floor of 26x + 65 is between 65 and 90, the codes
            ' of A to Z. For example, 0.5 gives 78, which is 'N'.
            ch = Convert.ToChar(Convert.ToInt32(Math.Floor(26 * rand.NextDouble() + 65)))
            builder.Append(ch)
        Next

        If lowerCase Then
            Return builder.ToString().ToLower()
        Else
            Return builder.ToString()
        End If

    End Function

    Public Sub DoEvents()
        Dim op As DispatcherOperation
        Dim frame As New DispatcherFrame()
        ' At Background priority, ExitFrame runs only after input and rendering work of higher
        ' priority has been handled.
        op = Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, exitFrameCallback, frame)
        ' PushFrame runs a nested message loop that keeps processing until ExitFrame sets Continue
        ' to False.
        Dispatcher.PushFrame(frame)
        ' If the frame ended before the queued call ran, the call is aborted so it cannot fire
        ' later.
        If op.Status <> DispatcherOperationStatus.Completed Then
            op.Abort()
        End If
    End Sub

    Private Function ExitFrame(ByVal state As Object) As Object
        Dim frame As DispatcherFrame = TryCast(state, DispatcherFrame)
        ' Setting Continue to False ends the nested loop started by PushFrame.
        frame.Continue = False
        Return Nothing
    End Function
End Module
