' Stand-in for the maker's UCClient library: the packet classes. A packet is an XML element; a path
' "A\B" walks its child elements, whose names are compared without regard to case.
Namespace UCClient

    Public Class dbPacket
        Private m_Element As XmlElement

        ''' <summary>The value that ToString gives, so that a combo box shows it.</summary>
        Public Property ToStringName As String = ""

        Public Sub New()
            Me.New("Packet")
        End Sub

        Public Sub New(sName As String)
            Dim xDoc As New XmlDocument
            m_Element = xDoc.AppendChild(xDoc.CreateElement(XmlConvert.EncodeLocalName(sName)))
        End Sub

        ''' <summary>Values given as "K=V,K=V".</summary>
        Public Sub New(sName As String, sValues As String)
            Me.New(sName)
            For Each sPair As String In Split(sValues, ",")
                If InStr(sPair, "=") > 0 Then Value(Left(sPair, InStr(sPair, "=") - 1)) = Mid(sPair, InStr(sPair, "=") + 1)
            Next
        End Sub

        Public Sub New(xElement As XmlElement)
            m_Element = xElement
        End Sub

        Private Function Find(sPath As String, bCreate As Boolean) As XmlElement
            Dim xNode As XmlElement = m_Element
            For Each sName As String In Split(sPath, "\")
                If Len(sName) = 0 Then Continue For
                sName = XmlConvert.EncodeLocalName(sName)
                Dim xChild As XmlElement = Nothing
                For Each xItem As XmlNode In xNode.ChildNodes
                    If TypeOf xItem Is XmlElement AndAlso String.Equals(xItem.Name, sName, StringComparison.OrdinalIgnoreCase) Then
                        xChild = xItem
                        Exit For
                    End If
                Next
                If xChild Is Nothing Then
                    If Not bCreate Then Return Nothing
                    xChild = xNode.AppendChild(xNode.OwnerDocument.CreateElement(sName))
                End If
                xNode = xChild
            Next
            Return xNode
        End Function

        Default Public Property Value(sPath As String, Optional vDefault As Object = "") As Object
            Get
                Dim xNode As XmlElement = Find(sPath, False)
                If xNode Is Nothing Then Return vDefault
                Return xNode.InnerText
            End Get
            Set(value As Object)
                Find(sPath, True).InnerText = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        ''' <summary>Setting one replaces what the path holds with the packet's content.</summary>
        Public Property SubPacket(sPath As String, Optional bCreate As Boolean = True) As dbPacket
            Get
                Dim xNode As XmlElement = Find(sPath, bCreate)
                If xNode Is Nothing Then Return Nothing
                Return New dbPacket(xNode)
            End Get
            Set(value As dbPacket)
                Dim xNode As XmlElement = Find(sPath, True)
                xNode.RemoveAll()
                If value Is Nothing OrElse Not value.Valid Then Exit Property
                For Each xAttribute As XmlAttribute In value.m_Element.Attributes
                    xNode.SetAttribute(xAttribute.Name, xAttribute.Value)
                Next
                For Each xChild As XmlNode In value.m_Element.ChildNodes
                    xNode.AppendChild(xNode.OwnerDocument.ImportNode(xChild, True))
                Next
            End Set
        End Property

        Public ReadOnly Property SubPackets As List(Of dbPacket)
            Get
                Dim lPackets As New List(Of dbPacket)
                For Each xNode As XmlNode In m_Element.ChildNodes
                    If TypeOf xNode Is XmlElement Then lPackets.Add(New dbPacket(CType(xNode, XmlElement)))
                Next
                Return lPackets
            End Get
        End Property

        Public Sub Append(xPacket As dbPacket)
            m_Element.AppendChild(m_Element.OwnerDocument.ImportNode(xPacket.m_Element, True))
        End Sub

        Public Property Attribute(sName As String) As String
            Get
                Return m_Element.GetAttribute(sName)
            End Get
            Set(value As String)
                m_Element.SetAttribute(sName, value)
            End Set
        End Property

        Public Property InnerText As String
            Get
                Return m_Element.InnerText
            End Get
            Set(value As String)
                m_Element.InnerText = value
            End Set
        End Property

        ''' <summary>The packet as UTF-8 XML; setting an empty array leaves it as it is.</summary>
        Public Property Data As Byte()
            Get
                Return Text.Encoding.UTF8.GetBytes(m_Element.OuterXml)
            End Get
            Set(value As Byte())
                If value Is Nothing OrElse value.Length = 0 Then Exit Property
                SubPacket("") = UCDatabase.StringToPacket(Text.Encoding.UTF8.GetString(value))
            End Set
        End Property

        Public ReadOnly Property Id As String
            Get
                Return Value("Id")
            End Get
        End Property

        Public ReadOnly Property Valid As Boolean
            Get
                Return m_Element IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property XmlElement As XmlElement
            Get
                Return m_Element
            End Get
        End Property

        Public Function HasValue(sPath As String) As Boolean
            Return Len(Value(sPath)) > 0
        End Function

        Public Function HasSubPacket(sPath As String) As Boolean
            Return Find(sPath, False) IsNot Nothing
        End Function

        ''' <summary>A copy in a document of its own, renamed when a name is given.</summary>
        Public Function Clone(Optional sName As String = "") As dbPacket
            Dim xCopy As New dbPacket(If(Len(sName) > 0, sName, XmlConvert.DecodeName(m_Element.Name)))
            xCopy.SubPacket("") = Me
            Return xCopy
        End Function

        Public Sub Remove(sPath As String)
            Dim xNode As XmlElement = Find(sPath, False)
            If xNode IsNot Nothing AndAlso xNode IsNot m_Element Then xNode.ParentNode.RemoveChild(xNode)
        End Sub

        Public Overrides Function ToString() As String
            If Len(ToStringName) > 0 Then Return Value(ToStringName)
            Return m_Element.OuterXml
        End Function
    End Class

    Public Class dbFilter
        Inherits dbPacket

        Public Sub New()
            MyBase.New("Filter")
        End Sub

        Public Sub New(xPacket As dbPacket)
            MyBase.New("Filter")
            If xPacket IsNot Nothing Then SubPacket("") = xPacket
        End Sub

        Public Sub New(sField As String, sValue As String)
            MyBase.New("Filter")
            Value(sField) = sValue
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return SubPackets.Count
            End Get
        End Property
    End Class

    Public Class dbValues
        Inherits dbPacket

        Public Sub New()
            MyBase.New("Values")
        End Sub
    End Class

    Public Class Connection
        Inherits dbPacket

        Public Sub New()
            MyBase.New("Connection")
        End Sub
    End Class

    ''' <summary>
    ''' A command's answer: Result (SUCCESS or FAILURE), an ErrorCode, or a packet of data.
    ''' </summary>
    Public Class dbResult
        Public ReadOnly Property Packet As New dbPacket("Result")

        Public Sub New(sResult As String, Optional vDetail As Object = Nothing)
            Packet.Value("Result") = sResult
            If TypeOf vDetail Is dbPacket Then
                Packet.Append(vDetail)
            ElseIf TypeOf vDetail Is String Then
                Packet.Value("ErrorCode") = vDetail
            ElseIf vDetail IsNot Nothing Then
                Packet.Value("ErrorCode") = CInt(vDetail)
            End If
        End Sub

        Public ReadOnly Property OuterXml As String
            Get
                Return Packet.XmlElement.OuterXml
            End Get
        End Property

        Public ReadOnly Property ErrorCode As String
            Get
                Return Packet.Value("ErrorCode")
            End Get
        End Property

        Public ReadOnly Property Success As Boolean
            Get
                Return Packet.Value("Result") = "SUCCESS"
            End Get
        End Property

        ''' <summary>The packets of the answer's Entities list.</summary>
        Public ReadOnly Property Entities As List(Of dbPacket)
            Get
                Return Packet.SubPacket("Entities").SubPackets
            End Get
        End Property
    End Class

    Public Class UCDatabase
        ''' <summary>XML to a packet; text that is no XML becomes the packet's inner text.</summary>
        Public Shared Function StringToPacket(sXml As String) As dbPacket
            Dim xDoc As New XmlDocument
            Try
                xDoc.LoadXml(sXml)
                Return New dbPacket(xDoc.DocumentElement)
            Catch ex As XmlException
                Dim xPacket As New dbPacket
                xPacket.InnerText = sXml
                Return xPacket
            End Try
        End Function
    End Class

End Namespace
