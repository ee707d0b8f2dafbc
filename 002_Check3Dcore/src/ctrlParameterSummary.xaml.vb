''' <summary>
''' Fills the summary labels with calibration results. Both point values are rounded to one decimal
''' place, and the first four kc values and the projection error to three. A missing
''' ImagesWithCorners leaves its label blank, and kc must hold at least four elements.
''' </summary>
Public Class ctrlParameterSummary


    Public Sub PopulateMe(fc As System.Windows.Point, cc As System.Windows.Point, kc() As Single, projError As Single, ImagesCaptured As Integer, ImagesWithCorners As Nullable(Of Integer), ImagesRejected As Integer)

        lblfc.Content = Math.Round(fc.X, 1) & "     " & Math.Round(fc.Y, 1)
        lblcc.Content = Math.Round(cc.X, 1) & "     " & Math.Round(cc.Y, 1)
        lblkc.Content = Math.Round(kc(0), 3) & "   " & Math.Round(kc(1), 3) & "   " & Math.Round(kc(2), 3) & "   " & Math.Round(kc(3), 3)

        lblProjError.Content = Math.Round(projError, 3)
        lblImagesCaptured.Content = ImagesCaptured

        If Not ImagesWithCorners.HasValue Then
            lblImagesWithCorners.Content = ""
        Else
            lblImagesWithCorners.Content = ImagesWithCorners
        End If

        lblImagesExcluded.Content = ImagesRejected

    End Sub


End Class
