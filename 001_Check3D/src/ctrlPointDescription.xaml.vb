' Display-only labels: the setters write a description and a point's coordinates, and Reset clears
' the point text.
Imports System.Windows.Controls

Public Class ctrlPointDescription

    Public WriteOnly Property PointDescription As String
        Set(value As String)
            lblDescription.Text = value
        End Set
    End Property

    Public WriteOnly Property Point As Windows.Point
        Set(value As Windows.Point)
            ' One decimal per axis. For example, (3.14159, 42) shows as "(3.1,42.0)".
            lblPoint.Text = "(" & Format(value.X, "###0.0") & "," & Format(value.Y, "###0.0") & ")"
        End Set
    End Property

    Public Sub Reset()
        lblPoint.Text = "n/a"
    End Sub

End Class
