' Stand-in for the outside Chilkat XML COM component, which can't be had here: only the members
' that libLANTETRAClient calls, doing the work over System.Xml.
' DecompressSubtree takes a node's text as base64 of gzip-compressed XML (the standard encoding
' chosen for this stand-in) and replaces it with the elements that XML holds.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Namespace CHILKATXMLLib
    Public Class ChilkatXml
        Private m_node As XmlElement

        Public Sub New()
            Dim doc As New XmlDocument
            m_node = doc.AppendChild(doc.CreateElement("root"))
        End Sub

        Private Sub New(ByVal node As XmlElement)
            m_node = node
        End Sub

        Private Shared Function Wrap(ByVal node As XmlNode) As ChilkatXml
            If TypeOf node Is XmlElement Then Return New ChilkatXml(DirectCast(node, XmlElement))
            Return Nothing
        End Function

        Public Function LoadXmlFile(ByVal path As String) As Boolean
            Try
                Dim doc As New XmlDocument
                doc.LoadXml(File.ReadAllText(path))
                m_node = doc.DocumentElement
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function DecompressSubtree() As Boolean
            Try
                Using gz As New GZipStream(New MemoryStream(Convert.FromBase64String(m_node.InnerText.Trim())), CompressionMode.Decompress),
                      reader As New StreamReader(gz)
                    m_node.InnerXml = reader.ReadToEnd()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' The first element below this node, in document order, named tag and lying after
        ' afterPtr; the search starts at the top when afterPtr is Nothing or not in this tree.
        Public Function SearchForTag(ByVal afterPtr As ChilkatXml, ByVal tag As String) As ChilkatXml
            Dim nodes As New List(Of XmlNode)
            For Each n As XmlNode In m_node.SelectNodes(".//*")
                nodes.Add(n)
            Next
            Dim start As Integer = If(afterPtr Is Nothing, 0, nodes.IndexOf(afterPtr.m_node) + 1)
            For i As Integer = start To nodes.Count - 1
                If nodes(i).Name = tag Then Return Wrap(nodes(i))
            Next
            Return Nothing
        End Function

        Public Function FindChild(ByVal tag As String) As ChilkatXml
            Return Wrap(m_node(tag))
        End Function

        Public Function GetChildContent(ByVal tag As String) As String
            Dim child As XmlElement = m_node(tag)
            Return If(child Is Nothing, "", child.InnerText)
        End Function

        Public ReadOnly Property Content() As String
            Get
                Return m_node.InnerText
            End Get
        End Property

        Public Function NextSibling() As ChilkatXml
            Dim n As XmlNode = m_node.NextSibling
            Do While n IsNot Nothing AndAlso Not TypeOf n Is XmlElement
                n = n.NextSibling
            Loop
            Return Wrap(n)
        End Function

        Public Function GetParent() As ChilkatXml
            Return Wrap(m_node.ParentNode)
        End Function
    End Class
End Namespace
