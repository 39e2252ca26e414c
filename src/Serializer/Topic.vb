' Maps an XML document of topics to objects and back: a Topics root holds repeated Topic elements,
' each carrying an integer ID, a name and a file name as attributes. Deserialize turns a string
' into a Topics instance and Serialize turns an instance back into XML text. Both catch any
' failure, log it through Protocol.Write and return Nothing instead of throwing.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports CynoDor.Help.Fehler

Namespace Serializer
<XmlRoot("Topic")>
Public Class Topic
    <XmlAttribute("ID")>
    Public Property ID As Integer
    <XmlAttribute("Name")>
    Public Property Name As String
    <XmlAttribute("FileName")>
    Public Property FileName As String
End Class

<XmlRoot("Topics")>
Public Class Topics
    Private _TopicList As List(Of Topic)

    ''' <summary>
    ''' Each Topic element sits directly under the root, with no wrapping list element.
    ''' </summary>
    <XmlElement("Topic")>
    Public Property TopicList As List(Of Topic)
        Get
            Return Me._TopicList
        End Get
        Set(value As List(Of Topic))
            Me._TopicList = value
        End Set
    End Property

    Public Shared Function Deserialize(xmlstring As String) As Topics
        Dim result As Topics = Nothing

        ' Null or empty input skips parsing and returns Nothing.
        If Not String.IsNullOrEmpty(xmlstring) Then
            Using reader As New StringReader(xmlstring)
                Using xmlReader As New XmlTextReader(reader)
                    Try
                        ' Clearing the resolver keeps the reader from loading external DTDs or
                        ' entities named in the input.
                        xmlReader.XmlResolver = Nothing

                        Dim serializer As New XmlSerializer(GetType(Topics))

                        result = DirectCast(serializer.Deserialize(xmlReader), Topics)

                    Catch ex As Exception
                        Protocol.Write(ex)
                    End Try
                End Using
            End Using
        End If

        Return result
    End Function

    Public Function Serialize() As String
        Using stringWriter As New StringWriter()
            Try
                Dim serializer As New XmlSerializer(GetType(Topics))

                serializer.Serialize(stringWriter, Me)

                Return stringWriter.ToString()
            Catch ex As Exception
                Protocol.Write(ex)
            End Try
        End Using

        ' Reached only after serialization threw and the error was logged.
        Return Nothing
    End Function
End Class
End Namespace
