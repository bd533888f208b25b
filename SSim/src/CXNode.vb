Imports System.IO
Imports System.Xml.Serialization

Public Enum enmItemType
    TypeModule
    TypeCondesor
    TypeComp01
    TypeIDGroup
    TypePipeGroup
    TypePipeAssy
End Enum

''' <summary>
''' A node of the unit database or of the pipe file: an outdoor module with its condenser and
''' compressor nodes, an indoor unit, or a pipe group with its liquid and gas assemblies.
''' SetRefCharge is the node's stored charge in kg.
''' </summary>
Public Class CXNode
    <XmlAttribute()> Public Name As String = ""
    <XmlAttribute()> Public [Type] As enmItemType
    <XmlAttribute()> Public ProjectCode As Integer
    <XmlAttribute()> Public OptionCode As Integer
    <XmlAttribute()> Public SetRefCharge As Single
    Public hxsim As CHxSim
    Public Nodes As New List(Of CXNode)
    Public Pipes As New List(Of CXPipe)
    <XmlIgnore()> Public Ch As Channel

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal type As enmItemType)
        Me.Name = name
        Me.Type = type
    End Sub

    ''' <summary>The child node of that name, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal name As String) As CXNode
        Get
            Return Nodes.Find(Function(n) n.Name = name)
        End Get
    End Property

    ''' <summary>
    ''' Errors are swallowed, as in clsOption.SaveXml.
    ''' </summary>
    Public Sub SaveXml(ByVal filename As String)
        Try
            Using writer As New StreamWriter(filename)
                Dim serial As New XmlSerializer(GetType(CXNode))
                serial.Serialize(writer, Me)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing or not a node.
    ''' </summary>
    Public Shared Function Load(ByVal filename As String) As CXNode
        Try
            Using reader As New StreamReader(filename)
                Dim serial As New XmlSerializer(GetType(CXNode))
                Return CType(serial.Deserialize(reader), CXNode)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' One connecting pipe: Name is its diameter (for example 3/8"), length in m and refratio the
''' charge it holds in kg per m.
''' </summary>
Public Class CXPipe
    <XmlAttribute()> Public Name As String = ""
    <XmlAttribute()> Public length As Single
    <XmlAttribute()> Public refratio As Single
End Class

''' <summary>
''' The pipe group of the current system.
''' </summary>
Public Class CPipeGroup
    Public Item As CXNode
End Class

''' <summary>
''' The measurement channel a node is given when it enters the current system. It carries nothing.
''' </summary>
Public Class Channel
End Class
