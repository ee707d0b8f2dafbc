''' <summary>
''' Reads chessboard dimensions from two text boxes through Val, which returns Nothing for a square
''' size of zero or less or a square count under two; for example, "25mm" reads as 25, while "abc"
''' reads as 0 and is rejected. IsSelectionValid shows a message box and returns False when either
''' value is Nothing.
''' </summary>
Public Class ctrlBoardDetails
    Public Property SquareSize As Single?
        Get
            If Val(txtSquareSize.Text) = 0 Then Return Nothing
            If Val(txtSquareSize.Text) < 0 Then Return Nothing
            Return CSng(Val(txtSquareSize.Text))
        End Get
        Set(ByVal value As Single?)
            txtSquareSize.Text = CSng(value)
        End Set
    End Property


    Public Property NumberOfSquares As Single?
        Get
            If Val(txtNumberOfSquares.Text) < 2 Then Return Nothing
            Return CSng(Val(txtNumberOfSquares.Text))
        End Get
        Set(ByVal value As Single?)
            txtNumberOfSquares.Text = CSng(value)
        End Set
    End Property

    Public ReadOnly Property IsSelectionValid As Boolean
        Get
            If SquareSize Is Nothing OrElse NumberOfSquares Is Nothing Then
                MsgBox("Invalid board details")
                Return False
            End If
            Return True
        End Get
    End Property
End Class
