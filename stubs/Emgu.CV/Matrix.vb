' Stand-in for Emgu CV 2.x (not served): a small dense matrix that writes itself to XML.

Imports System.Globalization
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

''' <summary>
''' Keeps the values in a managed two-dimensional array that the Data property hands out directly.
''' SetDoubles, and ReadXml through it, replace that array with one of the incoming size, so an
''' array taken from Data beforehand no longer follows the matrix.
''' </summary>
Public Class Matrix(Of T As Structure)
    Implements IXmlSerializable

    Private _Data As T(,)

    ''' <summary>For XmlSerializer.</summary>
    Public Sub New()
        _Data = New T(-1, -1) {}
    End Sub

    Public Sub New(rows As Integer, cols As Integer)
        _Data = New T(rows - 1, cols - 1) {}
    End Sub

    Public ReadOnly Property Data As T(,)
        Get
            Return _Data
        End Get
    End Property

    Default Public Property Item(row As Integer, col As Integer) As T
        Get
            Return _Data(row, col)
        End Get
        Set(value As T)
            _Data(row, col) = value
        End Set
    End Property

    ''' <summary>The values as Double, row by row.</summary>
    Friend Function ToDoubles() As Double(,)
        Dim result(_Data.GetLength(0) - 1, _Data.GetLength(1) - 1) As Double
        For r = 0 To _Data.GetLength(0) - 1
            For c = 0 To _Data.GetLength(1) - 1
                result(r, c) = Convert.ToDouble(_Data(r, c))
            Next
        Next
        Return result
    End Function

    Friend Sub SetDoubles(values As Double(,))
        _Data = New T(values.GetLength(0) - 1, values.GetLength(1) - 1) {}
        For r = 0 To values.GetLength(0) - 1
            For c = 0 To values.GetLength(1) - 1
                _Data(r, c) = CType(Convert.ChangeType(values(r, c), GetType(T)), T)
            Next
        Next
    End Sub

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>Rows, Cols, then the values row by row, separated by spaces.</summary>
    Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
        Dim values = ToDoubles()
        writer.WriteElementString("Rows", values.GetLength(0).ToString(CultureInfo.InvariantCulture))
        writer.WriteElementString("Cols", values.GetLength(1).ToString(CultureInfo.InvariantCulture))
        writer.WriteElementString("Data", String.Join(" ", values.Cast(Of Double).Select(Function(v) v.ToString("R", CultureInfo.InvariantCulture))))
    End Sub

    Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
        Dim isEmpty As Boolean = reader.IsEmptyElement
        reader.ReadStartElement()
        If isEmpty Then Return
        ' MoveToContent passes over the white space between elements.
        reader.MoveToContent()
        Dim rows As Integer = reader.ReadElementContentAsInt("Rows", "")
        reader.MoveToContent()
        Dim cols As Integer = reader.ReadElementContentAsInt("Cols", "")
        reader.MoveToContent()
        Dim text() As String = reader.ReadElementContentAsString("Data", "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        reader.MoveToContent()
        reader.ReadEndElement()
        Dim values(rows - 1, cols - 1) As Double
        For i = 0 To text.Length - 1
            values(i \ cols, i Mod cols) = Double.Parse(text(i), CultureInfo.InvariantCulture)
        Next
        SetDoubles(values)
    End Sub

End Class
