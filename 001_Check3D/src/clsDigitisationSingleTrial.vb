Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The points clicked in one camera's trial, kept in the trial's results file (data.dig in an
''' image folder, or the video's name with .dig). The public fields are what XmlSerializer writes
''' to and reads from the file.
''' </summary>
Public Class clsDigitisationSingleTrial
    Public MarkerConfigUniqueID As String = ""
    Public CameraCalibrationUniqueID As String = ""
    Public FrameCount As Integer
    Public DigitisedPoints As New List(Of DIGITISED_POINT)

    ''' <summary>
    ''' The results file this trial was loaded from and is saved to; private, so not serialized.
    ''' </summary>
    Private _TrialResultsFilename As String

    Private Shared serialize As New XmlSerializer(GetType(clsDigitisationSingleTrial))

    ''' <summary>
    ''' One click: frame numbers start at 0, and ptPixels is in source-image pixels.
    ''' </summary>
    Public Structure DIGITISED_POINT
        Public Frame As Integer
        Public MarkerID As Integer
        Public ptPixels As System.Windows.Point
    End Structure

    Public Structure DIGITISED_POINT_WITH_MARKER_DETAILS
        Public MarkerID As Integer
        Public MarkerType As clsMarkerConfig.MARKER_TYPE
        Public ptPixels As System.Windows.Point
    End Structure

    ''' <summary>
    ''' Reads the trial's results file. A trial not yet digitised (no file) or an unreadable file
    ''' gives an empty trial, which is saved to that name on the first click.
    ''' </summary>
    Public Shared Function LoadXML(ByVal TrialResultsFilename As String) As clsDigitisationSingleTrial
        Dim Trial As New clsDigitisationSingleTrial
        If File.Exists(TrialResultsFilename) Then
            Try
                Using xmlFile As New FileStream(TrialResultsFilename, FileMode.Open, FileAccess.Read)
                    Dim readerSettings As New Xml.XmlReaderSettings
                    ' DTDs are rejected and no resolver is set, so the file cannot pull in external
                    ' entities or documents.
                    readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                    readerSettings.XmlResolver = Nothing
                    Trial = CType(serialize.Deserialize(Xml.XmlReader.Create(xmlFile, readerSettings)), clsDigitisationSingleTrial)
                End Using
            Catch ex As Exception
                Trial = New clsDigitisationSingleTrial
            End Try
        End If
        Trial._TrialResultsFilename = TrialResultsFilename
        Return Trial
    End Function

    ''' <summary>
    ''' Writes the trial to the file it was loaded from, replacing any earlier copy.
    ''' </summary>
    Public Sub SaveXML()
        Try
            Using xmlFile As New FileStream(_TrialResultsFilename, FileMode.Create)
                serialize.Serialize(xmlFile, Me)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one point per frame and marker: a second click replaces the first. Saved at once,
    ''' since nothing else saves the clicks.
    ''' </summary>
    Public Sub AddDigitisationPoint(ByVal Frame As Integer, ByVal ptPixels As System.Windows.Point, ByVal MarkerID As Integer)
        DigitisedPoints.RemoveAll(Function(p) p.Frame = Frame AndAlso p.MarkerID = MarkerID)
        DigitisedPoints.Add(New DIGITISED_POINT With {.Frame = Frame, .MarkerID = MarkerID, .ptPixels = ptPixels})
        SaveXML()
    End Sub

    Public Function IsPointAtFrameAndMarkerID(ByVal Frame As Integer, ByVal MarkerID As Integer) As Boolean
        Return GetDigitisedPoint(Frame, MarkerID).HasValue
    End Function

    ''' <summary>
    ''' The point clicked for this marker at this frame, or Nothing when there is none.
    ''' </summary>
    Public Function GetDigitisedPoint(ByVal Frame As Integer, ByVal MarkerID As Integer) As System.Windows.Point?
        Dim Index As Integer = DigitisedPoints.FindIndex(Function(p) p.Frame = Frame AndAlso p.MarkerID = MarkerID)
        If Index < 0 Then Return Nothing
        Return DigitisedPoints(Index).ptPixels
    End Function

    ''' <summary>
    ''' The frame's points whose marker is in the template, with the marker's type. No template
    ''' gives an empty list.
    ''' </summary>
    Public Function GetcolAnnotations(ByVal Frame As Integer, ByVal MarkerConfig As clsMarkerConfig) As List(Of DIGITISED_POINT_WITH_MARKER_DETAILS)
        Dim colAnnotations As New List(Of DIGITISED_POINT_WITH_MARKER_DETAILS)
        If MarkerConfig Is Nothing Then Return colAnnotations

        For Each p As DIGITISED_POINT In DigitisedPoints
            If p.Frame <> Frame Then Continue For
            Dim MarkerID As Integer = p.MarkerID
            If Not MarkerConfig.Markers.Exists(Function(m) m.ID = MarkerID) Then Continue For
            colAnnotations.Add(New DIGITISED_POINT_WITH_MARKER_DETAILS With {
                               .MarkerID = MarkerID,
                               .MarkerType = MarkerConfig.Marker(MarkerID).markerType,
                               .ptPixels = p.ptPixels})
        Next
        Return colAnnotations
    End Function

End Class
