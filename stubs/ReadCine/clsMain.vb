' Stand-in for the camera-video reader BRIBEMEX.ReadCine.clsMain, which is not served: the members
' Check3D calls, over a small reader of the Vision Research Phantom .cine file format
' (CINEFILEHEADER, BITMAPINFOHEADER, a table of 64-bit image offsets, and each image preceded by an
' annotation block whose first DWORD is its size). Only uncompressed 8-bit monochrome and 24-bit
' colour (BGR) frames are read, bottom-up rows as in BMP; any other file gives no frames.

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Public Class clsMain
    Private _sFilename As String = ""
    Private _FrameCount As Integer
    Private _Width As Integer
    Private _Height As Integer
    Private _BitCount As Integer
    Private _IsBottomUp As Boolean
    Private _ImageOffsets() As Long

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The window handle and application path are not needed by this reader.
    ''' </summary>
    Public Sub New(ByVal hwnd As Integer, ByVal AppPath As String)
    End Sub

    ''' <summary>
    ''' Setting a file opens it and reads its headers; "" closes it.
    ''' </summary>
    Public Property sFilename As String
        Get
            Return _sFilename
        End Get
        Set(value As String)
            _sFilename = value
            _FrameCount = 0
            If value <> "" Then ReadHeaders()
        End Set
    End Property

    ''' <summary>
    ''' The number of frames in the open file; 0 when none is open or its frames cannot be read.
    ''' </summary>
    Public ReadOnly Property iFrameCount As Integer
        Get
            Return _FrameCount
        End Get
    End Property

    Private Sub ReadHeaders()
        Try
            Using r As New BinaryReader(File.OpenRead(_sFilename))
                ' CINEFILEHEADER
                If r.ReadUInt16() <> &H4943US Then Exit Sub ' "CI"
                r.ReadUInt16() ' Headersize
                Dim Compression As Integer = r.ReadUInt16()
                r.ReadUInt16() ' Version
                r.ReadInt32() ' FirstMovieImage
                r.ReadUInt32() ' TotalImageCount
                r.ReadInt32() ' FirstImageNo
                Dim ImageCount As Integer = CInt(r.ReadUInt32())
                Dim OffImageHeader As Long = r.ReadUInt32()
                r.ReadUInt32() ' OffSetup
                Dim OffImageOffsets As Long = r.ReadUInt32()

                ' BITMAPINFOHEADER
                r.BaseStream.Position = OffImageHeader
                r.ReadUInt32() ' biSize
                Dim Width As Integer = r.ReadInt32()
                Dim Height As Integer = r.ReadInt32()
                r.ReadUInt16() ' biPlanes
                Dim BitCount As Integer = r.ReadUInt16()
                Dim biCompression As UInteger = r.ReadUInt32()
                If Compression <> 0 OrElse biCompression <> 0 OrElse (BitCount <> 8 AndAlso BitCount <> 24) Then Exit Sub

                r.BaseStream.Position = OffImageOffsets
                Dim Offsets(ImageCount - 1) As Long
                For i As Integer = 0 To ImageCount - 1
                    Offsets(i) = r.ReadInt64()
                Next

                _Width = Width
                _Height = Math.Abs(Height)
                _IsBottomUp = Height > 0
                _BitCount = BitCount
                _ImageOffsets = Offsets
                _FrameCount = ImageCount
            End Using
        Catch ex As Exception
            _FrameCount = 0
        End Try
    End Sub

    ''' <summary>
    ''' Frame numbers start at 0. Gives Nothing for a frame outside the file.
    ''' </summary>
    Public Function ExtractFrame(ByVal FrameNumber As Integer, ByVal x As Integer) As Bitmap
        If FrameNumber < 0 OrElse FrameNumber >= _FrameCount Then Return Nothing

        Dim Pixels() As Byte
        Using r As New BinaryReader(File.OpenRead(_sFilename))
            ' The annotation block starts with its own size, and its last DWORD is the image size.
            r.BaseStream.Position = _ImageOffsets(FrameNumber)
            Dim AnnotationSize As Long = r.ReadUInt32()
            r.BaseStream.Position = _ImageOffsets(FrameNumber) + AnnotationSize - 4
            Dim ImageSize As Integer = CInt(r.ReadUInt32())
            Pixels = r.ReadBytes(ImageSize)
        End Using

        ' The stored row length comes from the image size, so padded and unpadded rows both read.
        Dim BytesPerPixel As Integer = _BitCount \ 8
        Dim Stride As Integer = Pixels.Length \ _Height
        Dim Row(_Width * 3 - 1) As Byte
        Dim bmp As New Bitmap(_Width, _Height, PixelFormat.Format24bppRgb)
        Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, _Width, _Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        For y As Integer = 0 To _Height - 1
            ' Rows are stored bottom-up, unless the height is negative, as in BMP.
            Dim Source As Integer = If(_IsBottomUp, _Height - 1 - y, y) * Stride
            If BytesPerPixel = 3 Then
                Array.Copy(Pixels, Source, Row, 0, Row.Length)
            Else
                For i As Integer = 0 To _Width - 1
                    Row(3 * i) = Pixels(Source + i)
                    Row(3 * i + 1) = Pixels(Source + i)
                    Row(3 * i + 2) = Pixels(Source + i)
                Next
            End If
            Marshal.Copy(Row, 0, data.Scan0 + y * data.Stride, Row.Length)
        Next
        bmp.UnlockBits(data)
        Return bmp
    End Function

End Class
