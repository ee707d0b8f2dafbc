Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop

Public Class clsImageUtilities

    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean


    Public Shared Function IsValidFileformat(ByVal filename As String) As Boolean
        'check that we have a valid format
        Dim lValidFileFormat As New List(Of String)
        lValidFileFormat.Add(".jpg")
        lValidFileFormat.Add(".jpeg")
        lValidFileFormat.Add(".bmp")

        ' The match ignores case, so ".JPG" or ".Bmp" is valid too.
        If lValidFileFormat.IndexOf(Path.GetExtension(filename).ToLower) = -1 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing when the file does not exist.
    ''' </summary>
    Public Shared Function LoadPhoto(ByVal filename As String) As Bitmap
        'as opencv returns a bitmap, do ascells

        If File.Exists(filename) Then
            ' Opened for reading alone, and read into memory, since the bitmap needs its stream for as
            ' long as it lives.
            Return LoadPhoto(File.ReadAllBytes(filename))
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function LoadPhoto(ByVal bytes() As Byte) As Bitmap
        'as opencv returns a bitmap, do ascells

        ' The stream stays open: the bitmap reads from it for as long as it lives.
        Dim ms As New MemoryStream(bytes)
        Dim bmp As Bitmap = Bitmap.FromStream(ms)

        Return bmp
    End Function
    Public Shared Function LoadBitmapImage(ByVal sPhotoFilename As String) As BitmapImage
        If File.Exists(sPhotoFilename) Then
            ' Reading every byte first means the file is not held open by the image, which reads
            ' from memory instead.
            Dim bytes() As Byte = File.ReadAllBytes(sPhotoFilename)

            Dim ms As New MemoryStream(bytes)

            Dim result As New BitmapImage
            result.BeginInit()
            result.StreamSource = ms
            result.EndInit()

            Return result
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function LoadImageSourceFromBitmap(ByVal bmpLocal As Drawing.Bitmap) As System.Windows.Media.ImageSource


        Try
            If bmpLocal Is Nothing Then
                Return Nothing
            Else
                Dim retSource As Windows.Media.Imaging.BitmapSource
                ' GetHbitmap makes a GDI object the garbage collector does not free, so
                ' DeleteObject must run after the copy is made.
                Dim hBitmap As IntPtr = bmpLocal.GetHbitmap()

                Dim sizeOptions As Windows.Media.Imaging.BitmapSizeOptions = Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions()

                retSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Windows.Int32Rect.Empty, sizeOptions)
                ' Freezing makes the source read-only and usable from other threads.
                retSource.Freeze()
                DeleteObject(hBitmap)

                Return retSource
            End If
        Catch ex As Exception
            ' Errors are shown to the user and give Nothing, so callers must check for Nothing.
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

  
End Class
