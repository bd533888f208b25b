' Stand-in for the fin correlation engine (mdlCorr), which is not available. ref\fin.xml gives one
' factor per fin type: the share of the condenser that one kelvin of subcooling over one kelvin of
' condensing-to-air difference fills with liquid.
Imports System.IO
Imports System.Xml

Module mdlCorr
    Private Fins As New Dictionary(Of String, Double)

    ''' <summary>
    ''' Reads &lt;Fin Name="..." Factor="..."/&gt; elements. A missing or bad file leaves no fins.
    ''' </summary>
    Public Sub CorrelationLoad(ByVal filename As String)
        Fins.Clear()
        Try
            Dim doc As New XmlDocument
            Using reader As New StreamReader(filename)
                doc.Load(reader)
            End Using
            For Each fin As XmlElement In doc.GetElementsByTagName("Fin")
                Fins(fin.GetAttribute("Name")) = Val(fin.GetAttribute("Factor"))
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The fin's factor, or 1 for a fin not loaded.</summary>
    Public Function FinFactor(ByVal fin As String) As Double
        If fin IsNot Nothing AndAlso Fins.ContainsKey(fin) Then Return Fins(fin)
        Return 1
    End Function
End Module
