''' <summary>
''' One row of the pipe list: diameter, length in m and line (L liquid, G gas).
''' </summary>
Public Class lstPipeDisplay

    Public Property Diameter() As String
        Get
            Return lblDiameter.Text
        End Get
        Set(ByVal value As String)
            lblDiameter.Text = value
        End Set
    End Property

    Public Property Length() As String
        Get
            Return lblLength.Text
        End Get
        Set(ByVal value As String)
            lblLength.Text = value
        End Set
    End Property

    Public Property Line() As String
        Get
            Return lblLine.Text
        End Get
        Set(ByVal value As String)
            lblLine.Text = value
        End Set
    End Property

    Public Sub SetPipe(ByVal p As CXPipe)
        Diameter = p.Name
        Length = p.length.ToString()
    End Sub
End Class
