Imports System.Windows

''' <summary>
''' The zoom, brightness and histogram settings under a digitising panel.
''' </summary>
Public Class ctrlBrightnessZoom

    Public Delegate Sub ValueChangedDelegate()
    Public Event _ValueChanged As ValueChangedDelegate

    Public Delegate Sub ZoomChangedDelegate(ByVal Zoom As Single)
    Public Event _ZoomChanged As ZoomChangedDelegate

    ''' <summary>
    ''' Display scale of the image; 1 shows it at its own size.
    ''' </summary>
    Public ReadOnly Property Zoom As Single
        Get
            Return CSng(sldZoom.Value)
        End Get
    End Property

    ''' <summary>
    ''' Whole-number offset added to every pixel, as clsImageProcessing.ProcessImages takes it.
    ''' </summary>
    Public ReadOnly Property Brightness As Integer
        Get
            Return CInt(sldBrightness.Value)
        End Get
    End Property

    Public ReadOnly Property IsHistogramAdjustment As Boolean
        Get
            Return chkHistogram.IsChecked = True
        End Get
    End Property

    Private Sub sldZoom_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldZoom.ValueChanged
        RaiseEvent _ZoomChanged(Zoom)
    End Sub

    Private Sub sldBrightness_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldBrightness.ValueChanged
        RaiseEvent _ValueChanged()
    End Sub

    Private Sub chkHistogram_Checked(sender As Object, e As RoutedEventArgs) Handles chkHistogram.Checked, chkHistogram.Unchecked
        RaiseEvent _ValueChanged()
    End Sub

End Class
