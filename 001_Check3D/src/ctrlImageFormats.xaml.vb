' Shows a group of radio buttons for choosing the image file extension. FileExtension maps between
' the checked button and a lowercase extension string. Checked events are ignored until PopulateMe
' runs, so setting the initial format from code raises no _FileFormatChanged. After that, each
' newly checked button raises the event.
Imports System.Windows

Public Class ctrlImageFormats
    Private IsCodeGeneratedEvent As Boolean = True

    Public Delegate Sub SimpleDelegate()

    Sub PopulateMe()

        IsCodeGeneratedEvent = False
    End Sub

    Public Event _FileFormatChanged As SimpleDelegate

    Public Property FileExtension() As String
        Get
            ' Buttons are tested in the order jpeg, jpg, bmp, png. If none is checked the result
            ' is "".
            If radJPEG.IsChecked = True Then
                FileExtension = "jpeg"
                Exit Property
            ElseIf radJPG.IsChecked = True Then
                FileExtension = "jpg"
                Exit Property
            ElseIf radBMP.IsChecked = True Then
                FileExtension = "bmp"
                Exit Property
            ElseIf radPNG.IsChecked = True Then
                FileExtension = "png"
                Exit Property
            End If

            FileExtension = ""
        End Get
        Set(value As String)
            ' Values outside the four cases leave the current selection unchanged.
            Select Case value
                Case "jpeg"
                    radJPEG.IsChecked = True
                Case "jpg"
                    radJPG.IsChecked = True
                Case "bmp"
                    radBMP.IsChecked = True
                Case "png"
                    radPNG.IsChecked = True
            End Select
        End Set
    End Property

    Private Sub radFileFormats_Checked(sender As Object, e As RoutedEventArgs) Handles radJPG.Checked, radJPEG.Checked, radBMP.Checked, radPNG.Checked
        If IsCodeGeneratedEvent Then Exit Sub

        RaiseEvent _FileFormatChanged()
    End Sub


End Class
