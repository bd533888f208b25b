''' <summary>
''' One row of the pipe list: diameter, length in m and line (L liquid, G gas).
''' </summary>
Public Class lstPipeDisplay

    Public Property Name1() As String
        Get
            Return lbl1.Text
        End Get
        Set(ByVal value As String)
            lbl1.Text = value
        End Set
    End Property

    Public Property Name2() As String
        Get
            Return lbl2.Text
        End Get
        Set(ByVal value As String)
            lbl2.Text = value
        End Set
    End Property

    Public Property Name3() As String
        Get
            Return lbl3.Text
        End Get
        Set(ByVal value As String)
            lbl3.Text = value
        End Set
    End Property

    Public Sub SetPipe(ByVal p As CXPipe)
        Name1 = p.Name
        Name2 = p.length.ToString()
    End Sub
End Class
