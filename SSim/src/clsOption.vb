' Holds port names, numeric settings and user channels, and saves or loads them as XML through
' XmlSerializer.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Public Class clsOption
    Public SNetPort As String = "COM1"
    Public JaMongPort As String = "COM2"
    Public SetRef As Single = 18.5
    Public User As New List(Of SSim.strtUserChannel)
    Public DOELow As Single = 42
    Public DOEHigh As Single = 60
    Public SIMLow As Single = 42
    Public SIMHigh As Single = 60

    ''' <summary>
    ''' Overwrites the file; any serialization or I/O error is swallowed.
    ''' </summary>
    Public Sub SaveXml(ByVal filename As String)
        Try
            Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(clsOption))
            Dim writer As New StreamWriter(filename)
            serial.Serialize(writer, Me)
            writer.Close()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' If opening or deserializing throws, RST is still the freshly built instance, so callers get
    ''' the field defaults.
    ''' </summary>
    Public Shared Function Load(ByVal filename As String) As clsOption
        Dim RST As New clsOption
        Dim myFileStream As StreamReader = Nothing
        Try
            Dim mySerializer As New System.Xml.Serialization.XmlSerializer(GetType(clsOption))
            myFileStream = New StreamReader(filename)
            RST = CType(mySerializer.Deserialize(myFileStream), SSim.clsOption)

            ' Pads User to at least four channels: a loaded count of 1 adds three, while a count
            ' of 4 or more adds none.
            For i As Integer = RST.User.Count To 3
                RST.User.Add(New strtUserChannel)
            Next


            myFileStream.Close()
            myFileStream.Dispose()
        Catch ex As Exception
            If myFileStream IsNot Nothing Then myFileStream.Close()
        End Try
        Return RST
    End Function

End Class
