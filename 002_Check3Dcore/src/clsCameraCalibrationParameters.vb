Imports System.Windows
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports CSER.MatrixOps
Imports System.Runtime.InteropServices

''' <summary>
''' Object defining a set of camera parameters determined using a checkerboard
''' calibration technique.  Technique first detailed by Zhang et al.
''' Implementation uses Emgu CV wrapper for OpenCV.
''' </summary>
''' <remarks></remarks>
Partial Public Class clsCameraCalibrationParameters

    ''' <summary>
    ''' Date file was created
    ''' </summary>
    ''' <remarks></remarks>
    Public dateCreated As Date

    ''' <summary>
    ''' Size of input checkerboard pattern (number of internal squares or corners in Width and Height or Height and Width, depending on chessboard orientation)
    ''' </summary>
    ''' <remarks></remarks>
    Public SquareCount As System.Windows.Size

    ''' <summary>
    ''' Size of one square of checkerboard pattern (mm)
    ''' </summary>
    ''' <remarks></remarks>
    Public SquareSize As Integer

    ''' <summary>
    ''' Dimensions of images used to determine camera parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public ImageSize As System.Windows.Size

    ''' <summary>
    ''' Focal length of camera (pixels/mm)
    ''' </summary>
    ''' <remarks></remarks>
    Public fc As System.Windows.Point

    ''' <summary>
    ''' Principal point of camera (pixels)
    ''' </summary>
    ''' <remarks></remarks>
    Public cc As System.Windows.Point

    ''' <summary>
    ''' Distortion coefficients (kc(1) to kc(5)) (Emgu/OpenCV has five coefficients but then reuses one for radial transformations
    ''' </summary>
    ''' <remarks></remarks>
    Public kc(4) As Single

    ''' <summary>
    ''' Mean reprojection error using all frames
    ''' </summary>
    ''' <remarks></remarks>
    Public projError As Single

    ''' <summary>
    ''' RMS reprojection error for each frame (centre of chequerboard is one point)
    ''' </summary>
    ''' <remarks></remarks>
    Public ProjErrorsRMS() As Single

    ''' <summary>
    ''' Object that stores the output of the calibration process (OpenCV)
    ''' </summary>
    ''' <remarks></remarks>
    Public IntrinsicParams As IntrinsicCameraParameters

    ''' <summary>
    ''' List of indices of frames to exclude from calibration (e.g. calibration images taken from too steep an angle).  Passed to function.
    ''' </summary>
    ''' <remarks></remarks>
    Public indicesToExclude As List(Of Integer)

    'Reprojection errors in each frame (all points)
    Private ProjErrorsInEachFrame() As List(Of System.Windows.Point)

    ''' <summary>
    ''' Private, so XmlSerializer neither writes nor reads it. RefineCalibration indexes it by
    ''' frame, so it must hold a name for each frame before that call.
    ''' </summary>
    Private files As List(Of String)

    ''' <summary>
    ''' Array of extrinsic camera parameters.  for each frame that is analyzed.  ** Not Serialized**
    ''' </summary>
    ''' <remarks></remarks>
    Private Extrinsics() As ExtrinsicCameraParameters

    ''' <summary>
    ''' List of points of found squares on chessboard for each frame
    ''' </summary>
    ''' <remarks></remarks>
    Public ExtractedCorners As System.Drawing.PointF()()

    ''' <summary>
    ''' List of corresponding 3D coordinates (e.g. x12 is x-coord of point 12 of frame of points
    ''' </summary>
    ''' <remarks></remarks>
    Public objectPointsForAllFrames As MCvPoint3D32f()()

    Public CameraHeight As Single

    Public RotationAngleDegrees As Single

    ''' <summary>
    ''' Event triggered when points have been found on an image frame
    ''' </summary>
    ''' <remarks></remarks>
    Public Event _PointsFound As PointsFound

    ''' <summary>
    ''' Event to give message to user
    ''' </summary>
    ''' <remarks></remarks>
    Public Event _MessageDelegate As MessageDelegate

    ''' <summary>
    ''' number of images that had corners detected on them
    ''' </summary>
    ''' <remarks></remarks>
    Private _NumberOfImagesWhereCornersFound As Integer

    ''' <summary>
    ''' Filename from which calibration parameters were determined
    ''' </summary>
    ''' <remarks></remarks>
    Private _filename As String

    ''' <summary>
    ''' Loads existing calibration object from file using XML serialization
    ''' </summary>
    ''' <param name="filename">Filename to load (.XML)</param>
    ''' <returns>Deserialized clsCameraCalibrationParameters, or nothing if file doesn't exist or an error occurs</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadXML(ByVal filename As String) As clsCameraCalibrationParameters

        ' A missing file returns Nothing silently. A read or parse failure shows a message first.
        If File.Exists(filename) Then
            Dim ObjectAsXML As New clsCameraCalibrationParameters

            Try
                Using FileStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
                    ' DTDs are prohibited and no resolver is set, so the file cannot pull in external
                    ' entities.
                    Dim reader As XmlReader = XmlReader.Create(FileStream, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                    ObjectAsXML = CType(serialize.Deserialize(reader), clsCameraCalibrationParameters)
                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
                Return Nothing
            End Try
            ' Remembered so that SaveXML with no name writes back to this file.
            ObjectAsXML._filename = filename
            Return ObjectAsXML
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Constructor.  Creates blank/empty calibration parameter object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    Public Function RefineCalibration(ByVal IsFixPrincipalPoint As Boolean, ByVal IsCalculateRadialDistortion As Boolean, ByVal IsCalculateTangentialDistortion As Boolean, ByVal indicesToExclude As List(Of Integer)) As List(Of clsReprojErrors)

        ' The list is stored as passed, before Nothing is replaced below, so this field stays
        ' Nothing when no frames are excluded.
        Me.indicesToExclude = indicesToExclude

        '' Recalibrate 

        RaiseEvent _MessageDelegate("Running calibration...")

        If indicesToExclude Is Nothing Then ' if not excluding any frames, create an empty list of exclsuion indices
            indicesToExclude = New List(Of Integer)
        End If
        ' Frames where no board was found can't be calibrated, so they are always left out.
        indicesToExclude = indicesToExclude.Union(Enumerable.Range(0, FrameCount).Where(Function(i) ExtractedCorners(i) Is Nothing)).ToList()

        'create new temporary lists from original lists ...

        Dim ptCountTempObjectPointsForAllFrames(FrameCount - indicesToExclude.Count - 1)() As MCvPoint3D32f
        ' Both arrays hold one slot per kept frame, so every excluded index must be a valid frame
        ' index. An out-of-range index makes the arrays too short for the copy below.
        Dim ptCountTempListOfPointsForAllFrames(FrameCount - indicesToExclude.Count - 1)() As System.Drawing.PointF

        'transfer data into temp lists

        Dim k As Integer
        k = -1
        ' k counts kept frames only, so the temporary arrays stay packed in the original frame
        ' order.
        For jSource As Integer = 0 To UBound(Me.objectPointsForAllFrames)
            If indicesToExclude.IndexOf(jSource) = -1 Then

                k += 1
                ptCountTempObjectPointsForAllFrames(k) = Me.objectPointsForAllFrames(jSource)
                ptCountTempListOfPointsForAllFrames(k) = Me.ExtractedCorners(jSource)
            End If
        Next

        ' SquareCount counts squares, and the inner corner grid is one less in each direction.
        ' Example: a 9 x 7 board gives 8 * 6 = 48 corners per frame.
        Dim PointCount As Integer = (Me.SquareCount.Width - 1) * (Me.SquareCount.Height - 1)

        Me.IntrinsicParams = CalibrateIntrinsic(ptCountTempListOfPointsForAllFrames, ptCountTempObjectPointsForAllFrames, PointCount, Me.Extrinsics, IsFixPrincipalPoint, IsCalculateRadialDistortion, IsCalculateTangentialDistortion)
        ' A failed calibration gives no results.
        If Me.IntrinsicParams Is Nothing Then Return Nothing

        ' j walks the packed per-frame results from CalibrateIntrinsic while i walks all frames.
        ' So files(i) and Me(i) use the original index and ProjErrorsRMS(j) the packed one.
        Dim j As Integer = -1
        Dim CalibrationData As New List(Of clsReprojErrors)
        'Return data to form
        For i As Integer = 0 To UBound(Me.objectPointsForAllFrames)
            Dim FramePointsFound As Boolean = True
            If Me.ExtractedCorners(i) Is Nothing Then
                FramePointsFound = False
            End If

            If indicesToExclude.IndexOf(i) <> -1 Then ' frame is to be excluded
                ' Excluded frames get no error values but stay in the list, so its rows line up
                ' with the file list.
                CalibrationData.Add(New clsReprojErrors(files(i), Nothing, True, Nothing, FramePointsFound, Me(i)))
            Else
                j = j + 1
                CalibrationData.Add(New clsReprojErrors(files(i), Me.ProjErrorsRMS(j), False, ProjErrorsInEachFrame(j), FramePointsFound, Me(i)))
            End If
        Next


        Return CalibrationData

    End Function

    ''' <summary>
    ''' Returns a set of extrinsic parameters for a new image given the 2D coordinates of the
    ''' corners that are determined to be on the image.  Extrinsic parameters should not be less
    ''' than the number of frames used to calibrate.
    ''' </summary>
    ''' <param name="imagePoints">Coordinates of corners on image to be measured</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExtrinsicParams(ByVal imagePoints As System.Drawing.PointF()) As ExtrinsicCameraParameters
        Return CameraCalibration.FindExtrinsicCameraParams2(Me.ObjPoints, imagePoints, Me.IntrinsicParams)
    End Function


    ''' <summary>
    ''' Converts a single point (u,v) on a distorted image to real-world coordinates (x,y) in metres.
    ''' </summary>
    ''' <param name="uvMarker">Point to be converted (u,v) pairs (pixels)</param>
    ''' <param name="fCameraDistanceMetres">Height of camera above ground (metres)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RealCoordinates(ByVal uvMarker As System.Windows.Point, ByVal fCameraDistanceMetres As Single) As System.Windows.Point
        Dim omega, theta As Single
        ' Normalizes the pixel to the camera's unit image plane. Example: u = 740, cc.X = 640,
        ' fc.X = 1000 gives omega = 0.1.
        omega = (uvMarker.X - Me.cc.X) / Me.fc.X
        theta = (uvMarker.Y - Me.cc.Y) / Me.fc.Y
        Dim k1, k2, k3, p1, p2 As Single
        ' kc follows the OpenCV order k1, k2, p1, p2, k3, so k3 is the last element, not the
        ' third.
        k1 = Me.kc(0)
        k2 = Me.kc(1)
        k3 = Me.kc(4)
        p1 = Me.kc(2)
        p2 = Me.kc(3)
        Dim RadiusSquared, RadialCoeff, Xd, Yd As Single
        Dim omega_previous, theta_previous As Single
        omega_previous = omega
        theta_previous = theta
        ' Inverts the distortion model by fixed-point iteration. Each pass evaluates radial and
        ' tangential distortion at the current undistorted estimate and removes it from the
        ' measured normalized point. The count is fixed at 20, with no convergence test.
        For i As Integer = 1 To 20
            RadiusSquared = omega_previous ^ 2 + theta_previous ^ 2
            RadialCoeff = 1 + k1 * RadiusSquared + k2 * RadiusSquared ^ 2 + k3 * RadiusSquared ^ 3
            Xd = 2 * p1 * omega_previous * theta_previous + p2 * (RadiusSquared + 2 * omega_previous ^ 2)
            Yd = p1 * (RadiusSquared + 2 * theta_previous ^ 2) + 2 * p2 * omega_previous * theta_previous
            omega_previous = (omega - Xd) / RadialCoeff
            theta_previous = (theta - Yd) / RadialCoeff
        Next
        ' Scaling the normalized coordinate by the distance gives the position on a plane
        ' perpendicular to the optical axis at that distance. With no distortion, omega = 0.1 at 2
        ' m gives 0.2 m from the axis.
        omega_previous *= fCameraDistanceMetres
        theta_previous *= fCameraDistanceMetres
        Return New System.Windows.Point(omega_previous, theta_previous)
    End Function

    ''' <summary>
    ''' Rectifies an image defined by the calibration data and returns an image
    ''' </summary>
    ''' <param name="BitmapInput">image to be transformed</param>
    ''' <returns>Undistorted image</returns>
    ''' <remarks></remarks>
    Public Function UnDistortImage(ByVal BitmapInput As Bitmap) As Bitmap

        Using img As New Image(Of Rgb, Byte)(BitmapInput)

            Using imgUndistorted As Image(Of Rgb, Byte) = IntrinsicParams.Undistort(img)

                Return imgUndistorted.ToBitmap()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Enumerator of points on an image
    ''' </summary>
    ''' <remarks></remarks>
    Enum PointLocation
        West
        North
        East
        South
    End Enum

    Private Function IsEastWest(ByVal _pointLocation As PointLocation) As Boolean
        Select Case _pointLocation
            Case PointLocation.West, PointLocation.East
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Determines the Point on the original image that corresponds to the control point in the calibration.
    ''' The calibration images zoom the image in a bit and crop a bit which modifies the principal point (cc)
    ''' while keeping the focal length (fc) the same.  Returns the point on the original image that corresponds
    ''' to one of the control points.
    ''' </summary>
    ''' <param name="_PointLocation">Location of point to find</param>
    ''' <returns>Point (in pixels) on original image that is the same as the point on the rectified _PointLocation point</returns>
    ''' <remarks>
    ''' Algorithm: begin at original image's center, start a list of pixel points.
    ''' for each pixel, remove the camera undistortion, add point to list
    ''' end when all pixels are done
    ''' undistort all points
    ''' for each pixel, subtract frame center value, find the minimum distance (dg)
    ''' return that pixel
    ''' </remarks>
    Public Function GetLocationOfOriginalPixelThatIsNowAtEdgeOfRectifiedImage(ByVal _PointLocation As PointLocation) As System.Windows.Point
        Dim xStart, xStop, xStep As Integer
        xStart = 0
        xStep = 1
        Dim RectFrameWidth As Single = 0
        ' West and North scan from pixel 0 and compare against 0. East and South scan from the far
        ' edge inward and compare against the full width or height.
        Select Case _PointLocation
            Case PointLocation.West
                xStop = Me.ImageSize.Width / 2
            Case PointLocation.North
                xStop = Me.ImageSize.Height / 2
            Case PointLocation.East
                xStop = Me.ImageSize.Width / 2
                xStart = Me.ImageSize.Width
                RectFrameWidth = ImageSize.Width
                xStep = -1
            Case PointLocation.South
                xStop = Me.ImageSize.Height / 2
                xStart = Me.ImageSize.Height
                RectFrameWidth = Me.ImageSize.Height
                xStep = -1
        End Select

        ' Sized for the points scanned: width 640 scans 0..320 or 640..320, 321 points each, and
        ' width 641 scans 641..320, 322 points.
        Dim imgPt(Math.Abs(xStart - xStop)) As System.Drawing.PointF, j As Integer
        j = -1
        For xi As Integer = xStart To xStop Step xStep
            j += 1
            ' East/West samples lie on the horizontal centre line, North/South samples on the
            ' vertical one.
            If IsEastWest(_PointLocation) Then
                imgPt(j).X = xi
                imgPt(j).Y = Me.ImageSize.Height / 2
            Else
                imgPt(j).X = Me.ImageSize.Width / 2
                imgPt(j).Y = xi
            End If

        Next
        'undistortPoints
        Dim imgPtNew() As System.Drawing.PointF = Me.UnDistortPoints(imgPt)

        Dim dg As New List(Of Single)

        ' Distance of each undistorted sample from the target edge, measured on the scan axis
        ' only.
        For i As Integer = 0 To UBound(imgPtNew)
            If IsEastWest(_PointLocation) Then
                dg.Add(Math.Abs(imgPtNew(i).X - RectFrameWidth))
            Else
                dg.Add(Math.Abs(imgPtNew(i).Y - RectFrameWidth))
            End If

        Next

        Dim indexOfPointWithMinDistance As Integer
        ' On a tie the first match wins, which is the sample nearest the image edge.
        indexOfPointWithMinDistance = dg.IndexOf(dg.Min)

        Return New System.Windows.Point(imgPt(indexOfPointWithMinDistance).X, imgPt(indexOfPointWithMinDistance).Y)

    End Function

    ''' <summary>
    ''' Takes a set of points and removes the distortion that was calculated as part of the camera calibration
    ''' and returns the rectified points
    ''' </summary>
    ''' <param name="pts">Input point array to be rectified</param>
    ''' <returns>Rectified point array</returns>
    ''' <remarks></remarks>
    Public Function UnDistortPoints(ByVal pts() As System.Drawing.PointF) As System.Drawing.PointF()
        ' With no rectification or new projection matrix the result is in normalized coordinates.
        ' It is therefore mapped back to pixels with the same fc and cc. Example: x = 0.1, fc.X =
        ' 1000, cc.X = 640 gives 740.
        Dim rectifiedPts() As System.Drawing.PointF = IntrinsicParams.Undistort(pts, Nothing, Nothing)
        For i As Integer = 0 To UBound(rectifiedPts)
            rectifiedPts(i).X = rectifiedPts(i).X * fc.X + cc.X
            rectifiedPts(i).Y = rectifiedPts(i).Y * fc.Y + cc.Y
        Next
        Return rectifiedPts
    End Function



    ''' <summary>
    ''' Main calibration routine
    ''' </summary>
    ''' <param name="imagePoints">Array of arrays of points that were found on the calibration images.
    ''' Normally this would be the 2D coordinates of the image.</param>
    ''' <param name="objectPoints">Array of arrays of 3D points, usually at z=0.
    ''' however, if the 2D points are 2D coordinates on a plane image, need to find homography to convert it to
    ''' OpenCV format before passing here.</param>
    ''' <param name="PtCount">Expected number of points on each calibration frame.  In our case, the
    ''' horizontal and vertical internal squares multiplied together</param>
    ''' <param name="extrinsics">Array of extrinsics parameters</param>
    ''' <param name="IsFixPrincipalPoint">Whether or not cc is fixed at the principal point.  
    ''' If True, you must specify a good initial guess for cc using IntrinsicCameraGuess.</param>
    ''' <param name="IsCalculateRadialDistortion"></param>
    ''' <param name="IsCalculateTangentialDistortion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalibrateIntrinsic(ByVal imagePoints As System.Drawing.PointF()(), ByVal objectPoints As MCvPoint3D32f()(), ByVal PtCount As Integer, ByRef extrinsics As ExtrinsicCameraParameters(), ByVal IsFixPrincipalPoint As Boolean, ByVal IsCalculateRadialDistortion As Boolean, ByVal IsCalculateTangentialDistortion As Boolean) As IntrinsicCameraParameters

        Dim intrins As IntrinsicCameraParameters
        intrins = New IntrinsicCameraParameters()
        Dim flags As CvEnum.CALIB_TYPE
        ' Previous poses are discarded. CalibrateCamera supplies the new per-frame poses through
        ' this ByRef argument.
        If Not extrinsics Is Nothing Then
            ReDim extrinsics(extrinsics.Count - 1)
        End If

        Dim i As Integer
        ' Truncates both arrays at the first frame without object points, dropping every later
        ' frame as well. A Nothing in frame 0 leaves both empty. The arrays are ByVal, so the
        ' caller's arrays keep their length.
        For i = 0 To UBound(objectPoints)
            If objectPoints(i) Is Nothing Then
                ReDim Preserve objectPoints(i - 1)
                ReDim Preserve imagePoints(i - 1)
                Exit For
            End If
        Next

        flags = clsEMGUutilites.SpecifyFlags(IsFixPrincipalPoint, IsCalculateRadialDistortion, IsCalculateTangentialDistortion, Nothing)
        ' A failure is reported and gives Nothing.
        Try
            Me.projError = CameraCalibration.CalibrateCamera(objectPoints, imagePoints, New System.Drawing.Size(Me.ImageSize.Width, Me.ImageSize.Height), intrins, flags, extrinsics)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try


        ' Guarantees five slots, since a deserialized kc may have a different length.
        ReDim Preserve Me.kc(4)

        ' The camera matrix layout is [fx 0 cx; 0 fy cy; 0 0 1].
        Me.fc.X = intrins.IntrinsicMatrix(0, 0)
        Me.fc.Y = intrins.IntrinsicMatrix(1, 1)
        Me.cc.X = intrins.IntrinsicMatrix(0, 2)
        Me.cc.Y = intrins.IntrinsicMatrix(1, 2)
        For i = 0 To 4
            ' OpenCV stores the coefficients as k1, k2, p1, p2, k3.
            Me.kc(i) = intrins.DistortionCoeffs.Data(i, 0)
        Next
        ' Freshly sized arrays start at zero, which the sum of squares below relies on.
        ReDim ProjErrorsRMS(UBound(extrinsics))
        ReDim ProjErrorsInEachFrame(UBound(extrinsics))
        ' A zero focal length is taken as no valid calibration, and per-frame errors are then not
        ' computed.
        If Me.fc.X <> 0 Then
            Dim residualPoints As System.Drawing.PointF()
            Dim residualSquare As Single
            For i = 0 To UBound(extrinsics)
                ProjErrorsInEachFrame(i) = New List(Of System.Windows.Point)

                ' Reprojects the board through the fitted pose and intrinsics. The residual is
                ' projected minus detected, in pixels.
                residualPoints = CameraCalibration.ProjectPoints(objectPoints(i), extrinsics(i), intrins, CType(Nothing, Emgu.CV.Matrix(Of Single)))
                Dim error_vector As System.Windows.Point
                ' Assumes every frame holds PtCount points, in the same order as its object
                ' points.
                For k As Integer = 0 To PtCount - 1

                    error_vector = New System.Windows.Point(residualPoints(k).X - imagePoints(i)(k).X, residualPoints(k).Y - imagePoints(i)(k).Y)
                    ProjErrorsInEachFrame(i).Add(error_vector)
                    residualSquare = error_vector.X ^ 2 + error_vector.Y ^ 2
                    Me.ProjErrorsRMS(i) += residualSquare
                Next
                ' Example: residuals (3, 4) and (0, 0) over two points give sqrt((25 + 0) / 2) ≈
                ' 3.54 px.
                Me.ProjErrorsRMS(i) = Math.Sqrt(Me.ProjErrorsRMS(i) / PtCount)

            Next
        End If
        Return intrins
    End Function


    ''' <summary>
    ''' Event to be called when point coordinates have been found in a frame
    ''' </summary>
    ''' <param name="bmp">Image containing points (Tiff or PNG format)</param>
    ''' <param name="points">List of points</param>
    ''' <remarks></remarks>
    Public Delegate Sub PointsFound(ByVal bmp As Bitmap, ByVal points As List(Of System.Windows.Point))

    ''' <summary>
    ''' Event to be called when there is message to be transmitted to user
    ''' </summary>
    ''' <param name="Message"></param>
    ''' <remarks></remarks>
    Public Delegate Sub MessageDelegate(ByVal Message As String)

    ''' <summary>
    ''' Number of frames that were acquired (not all frames may have had chequerboards found)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfImagesCaptured() As Integer
        Get
            ' Unlike FrameCount, this does not check ExtractedCorners for Nothing.
            Return ExtractedCorners.Count
        End Get
    End Property

    ''' <summary>
    ''' Number of images that were analysed that the code found chequerboards on.  Unfortunately, within the function,
    ''' if this number is less than all of the frames, then we need to repeat the calibration process.  Seems less
    ''' than robust.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfImagesWhereCornersFound() As Integer
        Get
            Return _NumberOfImagesWhereCornersFound
        End Get
    End Property

    ''' <summary>
    ''' Total number of frames that were porcessed (e.g. number of calibration files)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FrameCount As Integer
        Get
            If ExtractedCorners Is Nothing Then
                Return 0
            Else
                Return ExtractedCorners.Count
            End If

        End Get
    End Property

    ''' <summary>
    ''' For a specific frame, show the list of corners
    ''' </summary>
    ''' <param name="FrameIndex">Index of frame of interest</param>
    ''' <value></value>
    ''' <returns>List of corners found on frame of interset</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property ListOfCornersFoundAtFrameIndex(ByVal FrameIndex As Integer) As List(Of System.Windows.Point)
        Get
            Dim pListOfcorners As New List(Of System.Windows.Point)
            ' A frame with no corners returns Nothing rather than an empty list.
            If ExtractedCorners(FrameIndex) Is Nothing OrElse ExtractedCorners(FrameIndex).Count = 0 Then Return Nothing
            For i As Integer = 0 To ExtractedCorners(FrameIndex).Count - 1
                pListOfcorners.Add(New System.Windows.Point(ExtractedCorners(FrameIndex)(i).X, ExtractedCorners(FrameIndex)(i).Y))
            Next
            Return pListOfcorners
        End Get
    End Property

    ''' <summary>
    ''' Returns the source filename name of the calibration data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Filename As String
        Get
            Return _filename
        End Get
    End Property

    ''' <summary>
    ''' Saves the calibration parameters object as a serialized XML file
    ''' </summary>
    ''' <param name="filename">Output filename</param>
    ''' <param name="OverwriteExistingFile">Whether or not to override existing file without overwrite dialog</param>
    ''' <returns>True if file save is successful.</returns>
    ''' <remarks></remarks>
    Public Function SaveXML(Optional ByVal filename As String = "", Optional ByVal OverwriteExistingFile As Boolean = False) As Boolean
        ' An empty name falls back to the file this object was loaded from.
        If filename = "" Then filename = _filename
        If filename = "" Then
            MsgBox("Invalid filename.")
            Return False
        End If

        If Not OverwriteExistingFile AndAlso File.Exists(filename) Then
            If MsgBox("Calibration file already exists.  Do you want to overwrite it?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                Return False
            End If
        End If
        Try
            ' FileMode.Create truncates an existing file. The prompt above is the only guard
            ' unless OverwriteExistingFile is set.
            Using FileStream As New FileStream(filename, FileMode.Create)
                serialize.Serialize(FileStream, Me)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' One serializer is built once and shared by loading and saving.
    ''' </summary>
    Private Shared serialize As New XmlSerializer(GetType(clsCameraCalibrationParameters))

    ''' <summary>
    ''' Unlike LoadXML, exceptions reach the caller and the source filename is not recorded.
    ''' </summary>
    Private Shared Function GetCamParams(ByVal fname As String) As clsCameraCalibrationParameters
        Dim c As New clsCameraCalibrationParameters
        Using fs As New FileStream(fname, FileMode.Open, FileAccess.Read)
            Dim reader As XmlReader = XmlReader.Create(fs, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})

            c = CType(serialize.Deserialize(reader), clsCameraCalibrationParameters)
        End Using
        Return c
    End Function

    ''' <summary>
    ''' Extracts list of corners on a specified file by calling the FindChessboardCorners method of the
    ''' Emgu.CV camera calibration class.
    ''' </summary>
    ''' <param name="bmp">Image to analyze for chessboard corners</param>
    ''' <param name="FileIndex">An index used by the calling routine to reference the analysed file (i.e.
    ''' which frame of interest this is)</param>
    ''' <param name="SquareCount">Number of squares on the chessboard in the horizontal and vertical directions.
    ''' This is required to assess if the mirror/ path geometry has changed from the calibration </param>
    ''' <returns>List of corner points that were detected</returns>
    ''' <remarks></remarks>
    Public Shared Function ExtractCorners(ByVal bmp As Bitmap, ByVal FileIndex As Integer, ByVal SquareCount As Integer) As List(Of System.Windows.Point)
        If SquareCount = 0 Then Return Nothing
        ' Only square boards are searched, with (SquareCount - 1) inner corners on each side.
        Dim chessboardSize As System.Drawing.Size = New System.Drawing.Size(SquareCount - 1, SquareCount - 1)
        Dim img As Image(Of Gray, Byte)
        Try
            img = New Image(Of Gray, Byte)(bmp)

            Dim listOfCorners() As System.Drawing.PointF

            'try adaptive threshold first, then revert to a normalized image
            listOfCorners = CameraCalibration.FindChessboardCorners(img, chessboardSize, CALIB_CB_TYPE.ADAPTIVE_THRESH)
            ' Adaptive thresholding is tried first. A board it misses gets a second pass on the
            ' normalized image.
            If listOfCorners Is Nothing Then

                listOfCorners = CameraCalibration.FindChessboardCorners(img, chessboardSize, CALIB_CB_TYPE.NORMALIZE_IMAGE)
                If listOfCorners Is Nothing Then Return Nothing
            End If

            If listOfCorners Is Nothing OrElse listOfCorners.Count = 0 Then Return Nothing

            'delimit order of points so that origin is in the upper left of the image.
            listOfCorners = CheckPointOrder(listOfCorners, listOfCorners.Count, SquareCount)
            If listOfCorners Is Nothing OrElse listOfCorners.Count = 0 Then Return Nothing

            'Now that I have the list of found points on the frame, improve the accuracy of the CORNER detection
            'Return the same image, but now will all values found for the better-placed corners
            Dim Corners_Refined As System.Drawing.PointF()()
            ' FindCornerSubPix takes one point array per channel. The gray image has one channel,
            ' so slot 0 holds all corners.
            ReDim Corners_Refined(0)
            ReDim Corners_Refined(0)(listOfCorners.Count - 1)
            For j As Integer = 0 To listOfCorners.Count - 1
                Corners_Refined(0)(j) = listOfCorners(j)
            Next
            ' The 4 x 4 half-window gives a 9 x 9 search area, (-1, -1) sets no dead zone, and
            ' refinement stops after 5 iterations.
            img.FindCornerSubPix(Corners_Refined, New System.Drawing.Size(4, 4), New System.Drawing.Size(-1, -1), New MCvTermCriteria(5))

            For j As Integer = 0 To listOfCorners.Count - 1
                listOfCorners(j) = Corners_Refined(0)(j)
            Next

            Dim cornerPoints As New List(Of System.Windows.Point)
            For i As Integer = 0 To listOfCorners.Count - 1
                cornerPoints.Add(New System.Windows.Point(listOfCorners(i).X, listOfCorners(i).Y))
            Next

            Return cornerPoints
        Catch ex As Exception
            ' Any failure, including an unreadable bitmap, returns Nothing, the same as an
            ' undetected board.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Check the order of points on the chessboard so that the first point is the grid's upper-left corner in
    ''' the image and the points run along rows, left to right, then top to bottom.
    ''' </summary>
    ''' <param name="_points">List of points</param>
    ''' <param name="PtCount">Number of points</param>
    ''' <param name="SquareCount">Size of chessboard</param>
    ''' <returns>Reordered points, whichever of the grid's eight orders they came in</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckPointOrder(ByVal _points As System.Drawing.PointF(), ByVal PtCount As Integer, ByVal SquareCount As Integer) As System.Drawing.PointF()
        Dim newpoints() As System.Drawing.PointF
        ' Working on a clone leaves the caller's array unchanged.
        newpoints = DirectCast(_points.Clone, System.Drawing.PointF())
        ' Only square grids are handled, since SquareCount serves both sides. Example: SquareCount 8
        ' gives a 7 x 7 grid of 49 corners, whose four grid corners are indices 0, 6, 42 and 48.
        Dim n As Integer = SquareCount - 1
        Dim gridCorners() As Integer = {0, n - 1, PtCount - n, PtCount - 1}
        ' The upper-left grid corner in the image is the one with the smallest X + Y.
        Dim start As Integer = gridCorners.OrderBy(Function(k) _points(k).X + _points(k).Y).First
        ' Index steps from that corner along its row and along its column in the detector's order.
        Dim alongRow As Integer = If(start Mod n = 0, 1, -1)
        Dim alongColumn As Integer = If(start < n, n, -n)
        ' The first row ends at whichever of the two neighbouring grid corners is the upper-right one
        ' (the larger X - Y).
        Dim rowEnd = _points(start + (n - 1) * alongRow)
        Dim columnEnd = _points(start + (n - 1) * alongColumn)
        If columnEnd.X - columnEnd.Y > rowEnd.X - rowEnd.Y Then
            Dim swap As Integer = alongRow
            alongRow = alongColumn
            alongColumn = swap
        End If
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                newpoints(i * n + j) = _points(start + i * alongColumn + j * alongRow)
            Next
        Next
        Return newpoints
    End Function

    ''' <summary>
    ''' Checks the image list for file types (.bmp sequence) and removes extra files
    ''' (e.g. the calibration save file, file formats that are not .bmp, etc)
    ''' </summary>
    ''' <param name="files">List of files loaded from the analysis folder</param>
    ''' <returns>True if successful, false if no .bmp files are present</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckFileValidity(ByRef files As List(Of String)) As Boolean
        If files IsNot Nothing Then
            For Each FileName As String In files.ToList
                ' Files with an .xml extension, such as a saved calibration, are removed before
                ' the image checks.
                If System.IO.Path.GetExtension(FileName).ToLower = ".xml" Then
                    files.Remove(FileName)
                End If
            Next

        End If

        'Check # of image files = 0, or image file is invalid format
        If files.Count = 0 Then
            MsgBox("No valid images.", , "Error")
            Return False
        End If
        ' Only the first file's format is validated. The loop below then requires every file to
        ' share its extension.
        If Not clsImageUtilities.IsValidFileformat(files(0)) Then
            MsgBox("Invalid image format.", , "Error")
            Return False
        End If

        'Check if all files are of same format
        Dim strFileExtn As String = System.IO.Path.GetExtension(files(0))
        For i As Integer = 0 To files.Count - 1
            If System.IO.Path.GetExtension(files(i)) <> strFileExtn Then
                MsgBox("Multiple image formats in folder.", , "Error")
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Creates a set of extrinsic camera parameters using the point coordinates and
    ''' an existing set of intrinsic parameters
    ''' </summary>
    ''' <param name="ObjPoints">Object points</param>
    ''' <param name="imagePoints">Image points</param>
    ''' <param name="IntrinsicParams">Intrinsic parameters for the camera</param>
    ''' <returns>Extrinsic parameters for the camera</returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtrinsicParams(ByVal ObjPoints() As MCvPoint3D32f, ByVal imagePoints As System.Drawing.PointF(), ByVal IntrinsicParams As IntrinsicCameraParameters) As ExtrinsicCameraParameters
        Return CameraCalibration.FindExtrinsicCameraParams2(ObjPoints, imagePoints, IntrinsicParams)
    End Function

    ''' <summary>
    ''' Creates a set of extrinsic camera parameters using the point coordinates and
    ''' an existing set of intrinsic parameters
    ''' </summary>
    ''' <param name="ObjPoints">Object points</param>
    ''' <param name="imagePoints">Image points</param>
    ''' <param name="fc">Focal length of camera (pixels)</param>
    ''' <param name="cc">Principal point of camera (pixels)</param>
    ''' <param name="kc">Distortion coefficients</param>
    ''' <returns>Extrinsic parameters for the camera</returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtrinsicParams(ByVal ObjPoints() As MCvPoint3D32f, ByVal imagePoints As System.Drawing.PointF(), ByVal fc As System.Windows.Point, ByVal cc As System.Windows.Point, ByVal kc() As Single) As ExtrinsicCameraParameters
        ' Other matrix entries stay as the constructor left them. kc must hold at least five
        ' values, in OpenCV order.
        Dim IntrinsicParams As New IntrinsicCameraParameters
        IntrinsicParams.IntrinsicMatrix(0, 0) = fc.X
        IntrinsicParams.IntrinsicMatrix(1, 1) = fc.Y
        IntrinsicParams.IntrinsicMatrix(0, 2) = cc.X
        IntrinsicParams.IntrinsicMatrix(1, 2) = cc.Y

        For i As Integer = 0 To 4
            IntrinsicParams.DistortionCoeffs.Data(i, 0) = kc(i)
        Next
        Return GetExtrinsicParams(ObjPoints, imagePoints, IntrinsicParams)
    End Function

End Class
