Imports Check3Dcore.clsStereoCalibration
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization

''' <summary>
''' Measures reconstructed distances between four checkerboard corners in each stereo frame and
''' compares them with the lengths expected from SquareSize and SquareCount.
''' </summary>
Public Class clsAccuracyCheckerboard

#Region "Member variables"

    'store all the information about the camera setup, used to reconstruct all of the extracted corners
    Public StereoCalib As Check3Dcore.clsStereoCalibration
    Public ImageSize As Size
    Public SquareSize As Single
    Public SquareCount As Integer

    'store the corners extracted from each left and right images
    Private ExtractedCornersForEachImage(1) As EXTRACTED_CORNERS

    'Container for all of the files for the left and right images
    Private filesLeft As List(Of String)
    Private filesRight As List(Of String)

#End Region

#Region "Subclasses"

    '<summary>
    'Container for the extracted corners for each frame in the image sequence
    '</summary>
    Public Class EXTRACTED_CORNERS
        'allocate arrays for each of the images in the sequence
        Public ExtractedCorners() As List(Of Point)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' FrameCount slots, indexed 0 to FrameCount - 1, each Nothing until that frame's corners
        ''' are stored.
        ''' </summary>
        Public Sub New(ByVal FrameCount As Integer)
            'initialize the arrays
            ReDim ExtractedCorners(FrameCount - 1)
        End Sub
    End Class

    Public Structure IndexCombination
        Dim ind0 As Integer
        Dim ind1 As Integer
        Dim distance As Single

        Public Sub New(ind0 As Integer, ind1 As Integer, Distance As Single)
            Me.ind0 = ind0
            Me.ind1 = ind1
            Me.distance = Distance
        End Sub
    End Structure

#End Region

#Region "Constructors and Public functions"

    ''' <summary>
    ''' XmlSerializer and LoadXML need this parameterless constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal SquareSize As Single, ByVal SquareCount As Integer, ByVal StereoCalib As Check3Dcore.clsStereoCalibration, ByVal filesLeft As List(Of String), ByVal filesRight As List(Of String))
        Me.StereoCalib = StereoCalib
        Me.SquareSize = SquareSize
        Me.SquareCount = SquareCount
        Me.filesLeft = filesLeft
        Me.filesRight = filesRight

    End Sub

    ''' <summary>
    ''' For each left/right photo pair, keeps per side the four outer inner-grid corners in order
    ''' around the square: first corner, end of the first row, last corner, start of the last row.
    ''' A photo without a board leaves its slot Nothing. ImageSize is taken from the photos.
    ''' </summary>
    Public Sub RunExtractionProcess()
        Dim files() As List(Of String) = {filesLeft, filesRight}
        ' n inner corners per row, stored row by row.
        Dim n As Integer = SquareCount - 1

        For side As Integer = 0 To 1
            ExtractedCornersForEachImage(side) = New EXTRACTED_CORNERS(files(side).Count)
            For imageIndex As Integer = 0 To files(side).Count - 1
                Dim bmp = Check3Dcore.clsImageUtilities.LoadPhoto(files(side)(imageIndex))
                ImageSize = New Size(bmp.Width, bmp.Height)
                Dim corners As List(Of Point) = Check3Dcore.clsCameraCalibrationParameters.ExtractCorners(bmp, imageIndex, SquareCount)
                bmp.Dispose()
                If corners IsNot Nothing Then
                    ExtractedCornersForEachImage(side).ExtractedCorners(imageIndex) = New List(Of Point) From {corners(0), corners(n - 1), corners(n * n - 1), corners(n * (n - 1))}
                End If
            Next
        Next
    End Sub

    Public ReadOnly Property IndexCombinations As List(Of IndexCombination)
        Get
            ' Uses the same unit as SquareSize. For example, SquareCount 10 and SquareSize 0.025
            ' give 8 * 0.025 = 0.2, and the diagonal is Sqrt(2 * 0.04), about 0.283.
            Dim squareSide As Single = (SquareCount - 2) * SquareSize
            Dim squareDiagonal As Single = Math.Sqrt(2 * squareSide ^ 2)
            Dim combinations As New List(Of IndexCombination)
            ' Indices 0 to 3 must run in order around a square: four sides, then the two diagonals
            ' 0-2 and 1-3.
            combinations.Add(New IndexCombination(0, 1, squareSide))
            combinations.Add(New IndexCombination(1, 2, squareSide))
            combinations.Add(New IndexCombination(2, 3, squareSide))
            combinations.Add(New IndexCombination(3, 0, squareSide))
            combinations.Add(New IndexCombination(0, 2, squareDiagonal))
            combinations.Add(New IndexCombination(1, 3, squareDiagonal))
            Return combinations
        End Get
    End Property

    ''' <summary>
    ''' Euclidean distance, computed in Double and narrowed to Single; (0,0,0) to (3,4,0) gives 5.
    ''' </summary>
    Private Function DistanceBetweenTwoPoints(ByVal pt1 As POINT_3D, ByVal pt2 As POINT_3D) As Single
        Dim distance As Single = 0
        distance += (pt1.x - pt2.x) ^ 2
        distance += (pt1.y - pt2.y) ^ 2
        distance += (pt1.z - pt2.z) ^ 2
        Return Math.Sqrt(distance)
    End Function

    Public Sub Reconstruct(ByVal outputFilename As String)
        Dim combinations As List(Of IndexCombination) = IndexCombinations
        'for each of the images
        'get points in 3D
        'get the distance between points given for each image
        'write that to a file
        Using tw As StreamWriter = File.CreateText(outputFilename)
            ' This timestamp line comes before the CSV header, so readers must skip it.
            tw.WriteLine("Analysis created at " & Now.ToLongDateString & " " & Now.ToLongTimeString)
            tw.WriteLine("FrameIndex,X,Y,Z,X,Y,Z,Theoretical,Measured")

            ' The frame count comes from slot 0; slot 1 must hold at least as many frames.
            Dim countImages = ExtractedCornersForEachImage(0).ExtractedCorners.Count

            For imageIndex = 0 To countImages - 1
                Dim coordinates As List(Of POINT_3D) = StereoCalib.Return3DCoords(ExtractedCornersForEachImage(0).ExtractedCorners(imageIndex), ExtractedCornersForEachImage(1).ExtractedCorners(imageIndex))
                ' Frames with no reconstruction are skipped, so FrameIndex values can have gaps.
                If Not coordinates Is Nothing AndAlso coordinates.Count > 0 Then
                    ' coordinates needs at least four points.
                    For combinationIndex As Integer = 0 To combinations.Count - 1
                        Dim measured As Single = DistanceBetweenTwoPoints(coordinates(combinations(combinationIndex).ind0), coordinates(combinations(combinationIndex).ind1))
                        ' Six empty fields fill the X,Y,Z columns, keeping nine fields to match the
                        ' header.
                        tw.WriteLine(imageIndex & ",,,,,,," & combinations(combinationIndex).distance & "," & measured)
                    Next combinationIndex
                End If
            Next imageIndex
        End Using
    End Sub
#End Region

#Region "Serialization"

    ''' <summary>
    ''' Built once and shared. Private fields are not serialized, so a loaded object has no file
    ''' lists or corners.
    ''' </summary>
    Private Shared serialize As XmlSerializer = New XmlSerializer(GetType(clsAccuracyCheckerboard))

    ''' <summary>
    ''' Returns False after showing the error in a message box.
    ''' </summary>
    Public Function SaveXML(ByVal filename As String)
        'save
        Try
            Using s As FileStream = New FileStream(filename, FileMode.Create)
                serialize.Serialize(s, Me)
            End Using
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On failure this returns a default instance, never Nothing.
    ''' </summary>
    Public Shared Function LoadXML(ByVal filename As String) As clsAccuracyCheckerboard
        Dim checkerboard As New clsAccuracyCheckerboard
        'load from file
        Try
            Using s As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
                checkerboard = CType(serialize.Deserialize(s), clsAccuracyCheckerboard)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return checkerboard
    End Function

#End Region

End Class
