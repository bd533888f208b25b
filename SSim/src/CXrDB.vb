Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The unit database (ref\Test.xml): root.Nodes holds the outdoor modules (ProjectCode 81,
''' OptionCode the "807" value) and the indoor units (ProjectCode the family 0 to 9, OptionCode the
''' capacity in W).
''' </summary>
Public Class CXrDB
    Public root As New CXNode

    ''' <summary>
    ''' Any failure, such as a missing file or bad XML, returns an empty database.
    ''' </summary>
    Public Shared Function Load(ByVal filename As String) As CXrDB
        Try
            Using reader As New StreamReader(filename)
                Dim serial As New XmlSerializer(GetType(CXrDB))
                Return CType(serial.Deserialize(reader), CXrDB)
            End Using
        Catch ex As Exception
            Return New CXrDB
        End Try
    End Function
End Class
