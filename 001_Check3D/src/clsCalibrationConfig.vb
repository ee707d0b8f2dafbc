' Holds the calibration settings and round-trips them through one XML file whose path Filename
' builds from modGlobal.AppPath. SaveXML writes the current object with a shared XmlSerializer,
' and the shared LoadXML reads it back as a new instance, so stored values exist only after a save
' has run.
Imports System.Xml.Serialization

Public Class clsCalibrationConfig
    Public CameraFolders() As String
    Public SquareSize As Single
    Public SquareCount As Integer
    Public fileExt As String

    Private Shared serialize As New XmlSerializer(GetType(clsCalibrationConfig))


    ''' <summary>
    ''' Creates a blank settings object for XML Serialization
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates a settings object from the Arguments
    ''' </summary>
    Public Sub New(ByVal CameraFolders() As String, ByVal SquareSize As Single, _
                   ByVal SquareCount As Integer, ByVal fileExt As String)

        Me.CameraFolders = CameraFolders
        Me.SquareSize = SquareSize
        Me.SquareCount = SquareCount
        Me.fileExt = fileExt
    End Sub

    ''' <summary>
    ''' Returns the Camera Folder of the Camera Requested
    ''' </summary>
    Default Public ReadOnly Property CameraFolder(ByVal CameraIndex As Integer) As String
        Get
            ' Zero-based index into CameraFolders; an index past its end throws.
            Return CameraFolders(CameraIndex)

        End Get
    End Property

    ''' <summary>
    ''' Save Settings into XML File
    ''' </summary>
    Public Function SaveXML()


        Try
            ' FileMode.Create overwrites any earlier file, so each save replaces it whole.
            Using xmlFile As New IO.FileStream(Filename, IO.FileMode.Create)
                serialize.Serialize(xmlFile, Me)
            End Using
            Return True

        Catch ex As Exception
            ' Errors are shown to the user and reported as False rather than thrown.
            MsgBox(ex.Message)
            Return False

        End Try

    End Function

    Public Shared Function LoadXML() As clsCalibrationConfig
        Dim settings As New clsCalibrationConfig

        Try
            Using xmlFile As New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
                Dim readerSettings As New Xml.XmlReaderSettings
                ' Refuses DTDs and sets no resolver, so parsing fetches no external entities.
                readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                readerSettings.XmlResolver = Nothing
                settings = CType(serialize.Deserialize(Xml.XmlReader.Create(xmlFile, readerSettings)), clsCalibrationConfig)
            End Using
        Catch ex As Exception

        End Try

        ' Any load error is swallowed, so a missing file yields the blank object with
        ' CameraFolders left Nothing.
        Return settings
    End Function


    Private Shared ReadOnly Property Filename() As String
        Get
            Return IO.Path.Combine(modGlobal.AppPath, "CalibrationSettings.xml")
        End Get
    End Property

End Class
