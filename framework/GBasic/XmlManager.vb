''' <summary>
''' XML serialization of an object graph of one root type to and from a string.
''' </summary>
Public Class XmlManager

    Private m_Serializer As XmlSerializer

    Public Sub New(ByVal t As System.Type)
        m_Serializer = New XmlSerializer(t)
    End Sub

    ''' <summary>
    ''' Writes obj as XML into xml. False (xml untouched) if it cannot be serialized.
    ''' </summary>
    Public Function serialize(ByVal obj As Object, ByRef xml As String) As Boolean
        Try
            Using sw As New StringWriter()
                m_Serializer.Serialize(sw, obj)
                xml = sw.ToString()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads xml into a new object in obj. False (obj untouched) if the text is not a valid document of the type.
    ''' </summary>
    Public Function deserialize(ByVal xml As String, ByRef obj As Object) As Boolean
        Try
            Using sr As New StringReader(xml)
                obj = m_Serializer.Deserialize(sr)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
