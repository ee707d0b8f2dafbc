' Keeps three boolean options in the shared mySettings and saves them as Settings.xml under
' AppPath through one shared XmlSerializer. LoadXML should run before mySettings is read; if the
' file is missing or unreadable it substitutes a new instance with every flag False.
Imports System.Xml.Serialization
Imports System.IO

Public Class clsSettings
    Public IsAdvanceMarker As Boolean
    Public IsShowMarkers As Boolean
    Public IsIncludeUVdata As Boolean

    Public Shared mySettings As clsSettings

    Shared serialize As New XmlSerializer(GetType(clsSettings))

    Private Shared ReadOnly Property Filename As String
        Get
            Return Path.Combine(AppPath, "Settings.xml")
        End Get
    End Property

    Public Shared Function SaveXML()
        Try
            ' FileMode.Create truncates an existing file, so a shorter document leaves no old XML
            ' after it.
            Using fstream As New FileStream(Filename, FileMode.Create)
                serialize.Serialize(fstream, mySettings)
            End Using


            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    Public Shared Sub LoadXML()
        Try
            Using fstream As New FileStream(Filename, FileMode.Open, FileAccess.Read)
                mySettings = serialize.Deserialize(fstream)
            End Using


        Catch ex As Exception
            mySettings = New clsSettings
        End Try
    End Sub
End Class
