Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Holds the marker types, so that clsMarkerConfig.MARKER (the structure, inherited from here)
''' and clsMarkerConfig.Marker(ID) (the function) can share a name, which Visual Basic does not
''' allow within one class.
''' </summary>
Public MustInherit Class clsMarkerTypes

    Public Enum MARKER_TYPE
        crosshair
        circle
    End Enum

    Public Structure MARKER
        ''' <summary>
        ''' IDs start at 1. ID 0 (the default MARKER) means "no marker".
        ''' </summary>
        Public ID As Integer
        Public label As String
        Public markerType As MARKER_TYPE
        Public markerSizeLeft As Single
        Public markerSizeRight As Single
        ''' <summary>
        ''' A colour name of System.Windows.Media.Colors, e.g. "Red".
        ''' </summary>
        Public ColorName As String

        Public Sub New(ByVal ID As Integer, ByVal label As String, ByVal markerType As MARKER_TYPE,
                       ByVal markerSizeLeft As Single, ByVal markerSizeRight As Single, ByVal ColorName As String)
            Me.ID = ID
            Me.label = label
            Me.markerType = markerType
            Me.markerSizeLeft = markerSizeLeft
            Me.markerSizeRight = markerSizeRight
            Me.ColorName = ColorName
        End Sub

        ''' <summary>
        ''' The marker size on one camera side: 0 is left, any other value right.
        ''' </summary>
        Public Property Size(ByVal CameraSide As Integer) As Single
            Get
                If CameraSide = 0 Then
                    Return markerSizeLeft
                Else
                    Return markerSizeRight
                End If
            End Get
            Set(value As Single)
                If CameraSide = 0 Then
                    markerSizeLeft = value
                Else
                    markerSizeRight = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' A function rather than a property, so XmlSerializer never touches the WPF colour type.
        ''' </summary>
        Public Function MarkerColor() As System.Windows.Media.Color
            Return CType(System.Windows.Media.ColorConverter.ConvertFromString(ColorName), System.Windows.Media.Color)
        End Function

        ''' <summary>
        ''' One line of text for lists, e.g. "3: Knee (circle, 10/12, Red)".
        ''' </summary>
        Public ReadOnly Property Summary As String
            Get
                Return ID & ": " & label & " (" & markerType.ToString & ", " & markerSizeLeft & "/" & markerSizeRight & ", " & ColorName & ")"
            End Get
        End Property
    End Structure

End Class

''' <summary>
''' A marker template: a list of named markers, kept as "UniqueID.xml" in the marker-template
''' folder. The public fields are what XmlSerializer writes to and reads from the file.
''' </summary>
Public Class clsMarkerConfig
    Inherits clsMarkerTypes

    Public UniqueID As String
    Public Markers As New List(Of MARKER)

    ''' <summary>
    ''' One serializer is created per type and shared by save and load.
    ''' </summary>
    Private Shared serialize As New XmlSerializer(GetType(clsMarkerConfig))

    ''' <summary>
    ''' A new, empty template with its own UniqueID. XmlSerializer also calls this and then
    ''' overwrites UniqueID with the stored one.
    ''' </summary>
    Public Sub New()
        UniqueID = modGlobal.RandomString(10, False)
    End Sub

    Public ReadOnly Property MarkerCount As Integer
        Get
            Return Markers.Count
        End Get
    End Property

    ''' <summary>
    ''' The marker with this ID, or the default MARKER (ID 0) when there is none.
    ''' </summary>
    Public Shadows Function Marker(ByVal ID As Integer) As MARKER
        Return Markers.Find(Function(m) m.ID = ID)
    End Function

    ''' <summary>
    ''' One summary line per marker, in list order.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property listMarkerSummary As List(Of String)
        Get
            Return Markers.Select(Function(m) m.Summary).ToList
        End Get
    End Property

    ''' <summary>
    ''' Adds a marker with the next free ID (one above the highest in the list), so a deleted
    ''' marker's ID can come back only when no later marker remains.
    ''' </summary>
    Public Sub AddNewMarker()
        Dim NewID As Integer = 1
        If Markers.Count > 0 Then NewID = Markers.Max(Function(m) m.ID) + 1
        Markers.Add(New MARKER(NewID, "Marker " & NewID, MARKER_TYPE.crosshair, 10, 10, "Red"))
    End Sub

    ''' <summary>
    ''' Replaces the marker that has the same ID. Nothing happens when no marker has that ID.
    ''' </summary>
    Public Sub UpdateMarker(ByVal marker As MARKER)
        Dim Index As Integer = Markers.FindIndex(Function(m) m.ID = marker.ID)
        If Index >= 0 Then Markers(Index) = marker
    End Sub

    ''' <summary>
    ''' The template's file in a folder; "" means the marker-template folder.
    ''' </summary>
    Private Shared Function TemplateFilename(ByVal UniqueID As String, ByVal Folder As String) As String
        If Folder = "" Then Folder = modGlobal.MarkerConfigFolder
        Return Path.Combine(Folder, UniqueID & ".xml")
    End Function

    Public Shared Function IsMarkerTemplateOnMachine(ByVal UniqueID As String, Optional ByVal Folder As String = "") As Boolean
        Return File.Exists(TemplateFilename(UniqueID, Folder))
    End Function

    ''' <summary>
    ''' Writes the template into the marker-template folder (or another folder), replacing any
    ''' earlier copy.
    ''' </summary>
    Public Sub SaveXML(Optional ByVal Folder As String = "")
        Try
            Using xmlFile As New FileStream(TemplateFilename(UniqueID, Folder), FileMode.Create)
                serialize.Serialize(xmlFile, Me)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a template file. Returns Nothing if the file is missing or malformed.
    ''' </summary>
    Public Shared Function LoadXML(ByVal Filename As String) As clsMarkerConfig
        Try
            Using xmlFile As New FileStream(Filename, FileMode.Open, FileAccess.Read)
                Dim readerSettings As New Xml.XmlReaderSettings
                ' DTDs are rejected and no resolver is set, so the file cannot pull in external
                ' entities or documents.
                readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                readerSettings.XmlResolver = Nothing
                Return CType(serialize.Deserialize(Xml.XmlReader.Create(xmlFile, readerSettings)), clsMarkerConfig)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every readable template in the marker-template folder, ordered by file name.
    ''' </summary>
    Public Shared Function LoadLibrary() As List(Of clsMarkerConfig)
        Dim Library As New List(Of clsMarkerConfig)
        For Each f As String In Directory.GetFiles(modGlobal.MarkerConfigFolder, "*.xml").OrderBy(Function(s) s)
            Dim Template As clsMarkerConfig = LoadXML(f)
            If Template IsNot Nothing Then Library.Add(Template)
        Next
        Return Library
    End Function

End Class
