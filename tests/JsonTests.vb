Imports Connect

''' <summary>The public JSON and HTML helpers of the HTTP integration.</summary>
<Collection("App")>
Public Class JsonTests
    ''' <summary>
    ''' Calls the public JSON and HTML helpers of basConnect directly, with no window or request
    ''' involved. Nested JSON objects become packet paths joined by "\", so context.phoneNumbers is
    ''' read as "context\phoneNumbers". PacketToJson writes the same text back in the same order.
    ''' Delete_ParseJson numbers each array element from 1 and gives a repeated key the suffix 2.
    ''' DisplayName and SafeText answer HTML-encoded text.
    ''' </summary>
    <Fact>
    Public Sub JsonToPacketReadsNestedObjectsByPathAndPacketToJsonWritesThemBack()
        Dim xPacket As dbPacket = basConnect.JsonToPacket("{""context"":{""phoneNumbers"":""+44 20 7946 0000"",""emails"":""a@example.com""}}")

        Assert.Equal("+44 20 7946 0000", xPacket.Value("context\phoneNumbers"))
        Assert.Equal("a@example.com", xPacket.Value("context\emails"))
        Assert.Equal("{""context"":{""phoneNumbers"":""+44 20 7946 0000"",""emails"":""a@example.com""}}", basConnect.PacketToJson(xPacket))
    End Sub

    <Fact>
    Public Sub PacketToJsonOfNoPacketIsEmpty()
        ' Nothing gives an empty string, not "{}" or "null".
        Assert.Equal("", basConnect.PacketToJson(Nothing))
    End Sub

    <Fact>
    Public Sub DeleteParseJsonReadsValuesObjectsAndEveryElementOfAnArray()
        Dim xEvent As New dbPacket
        ' With an empty second argument, top-level keys carry no prefix, as "a" shows.
        basConnect.Delete_ParseJson("{""a"":""1"",""b"":{""c"":""2""},""d"":[""x"",""y""]}", "", xEvent)

        Assert.Equal("1", xEvent.Value("a"))
        Assert.Equal("2", xEvent.Value("b\c"))
        Assert.Equal("x", xEvent.Value("d1"))
        Assert.Equal("y", xEvent.Value("d2"))
    End Sub

    <Fact>
    Public Sub DeleteParseJsonNumbersARepeatedKey()
        Dim xEvent As New dbPacket
        ' The first "a" keeps the plain key and the second becomes "a2", so neither value is lost.
        basConnect.Delete_ParseJson("{""a"":""1"",""a"":""2""}", "", xEvent)

        Assert.Equal("1", xEvent.Value("a"))
        Assert.Equal("2", xEvent.Value("a2"))
    End Sub

    <Fact>
    Public Sub DisplayNameJoinsCompanyAndNameAsHtml()
        ' The company comes first, joined by ", ", and "&" is encoded; with no company, only the
        ' name is answered.
        Assert.Equal("Smith &amp; Sons, John Smith", basConnect.DisplayName(New dbPacket("Contact", "CompanyName=Smith & Sons,ContactName=John Smith")))
        Assert.Equal("John Smith", basConnect.DisplayName(New dbPacket("Contact", "ContactName=John Smith")))
    End Sub

    <Fact>
    Public Sub SafeTextEncodesHtmlAndDropsLineBreaksAndTabs()
        ' CR, LF and tab each become one space, and "<" and ">" are encoded: "<b>", CR, "a", LF,
        ' "b", tab, "c" gives "&lt;b&gt; a b c".
        Assert.Equal("&lt;b&gt; a b c", basConnect.SafeText("<b>" & vbCr & "a" & vbLf & "b" & vbTab & "c"))
    End Sub
End Class
