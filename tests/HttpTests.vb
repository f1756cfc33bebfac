Imports System.Net
Imports Connect.Tests.AppFixture

''' <summary>The integration listener that the start opens on port 21049, one route a test.</summary>
<Collection("App")>
Public Class HttpTests
    Private Shared Function Png(sPath As String) As Size
        Using oResponse As HttpWebResponse = Http("GET", sPath), oImage As Image = Image.FromStream(oResponse.GetResponseStream())
            ' Comparing RawFormat's Guid with the PNG format's Guid checks the encoding that was
            ' served, whatever the path is called.
            Assert.Equal(Imaging.ImageFormat.Png.Guid, oImage.RawFormat.Guid)
            Return oImage.Size
        End Using
    End Function

    <Fact>
    Public Sub GoIntegratorServesTheSearchPage()
        Dim sPage As String = HttpText("GET", "/gointegrator/")
        ' The page builds its search query with '?Text=' and sends ShowContact to the DoAction
        ' route with the contact's id.
        Assert.Contains("'?Text=' + encodeURIComponent", sPage)
        Assert.Contains("'/v1/sugarCRM/DoAction/' + id + '/ShowContact'", sPage)
    End Sub

    <Fact>
    Public Sub SearchTextListsTheMatchesOfEachAddressBookWithTheirNumbers()
        Dim sResult As String = HttpText("GET", "/gointegrator/?Text=smith")
        ' Each address book gets a header with its image path, names are HTML-encoded ("&amp;"),
        ' and each matching number is listed.
        Assert.Contains("/images/Local'/> Go Phone</div>", sResult)
        Assert.Contains("showContact(""Local:1"")'>Smith &amp; Sons, John Smith</a>", sResult)
        Assert.Contains("number: '07700 900123'", sResult)
        Assert.Contains("number: '07700 900456'", sResult)
        Assert.DoesNotContain("No matches found", sResult)
        ' A search with no matches answers the "No matches found" text, not an empty list.
        Assert.Contains("No matches found", HttpText("GET", "/gointegrator/?Text=nobody"))
    End Sub

    <Fact>
    Public Sub ImagesAndPhotosArePngWithContact16WhenNoneIsFound()
        ' images/Ac is 16 by 16 and photo 1 is the contact's 48 by 48 picture; photo 9 has none
        ' and falls back to the 16-pixel contact image.
        Assert.Equal(New Size(16, 16), Png("/v1/sugarCRM/images/Ac"))
        Assert.Equal(New Size(48, 48), Png("/photos/1"))
        Assert.Equal(New Size(16, 16), Png("/photos/9"))
    End Sub

    <Fact>
    Public Sub ContextAnswersTheEmailsAndNamesOfTheContactsWithTheNumber()
        ' The JSON is compared as text, so its spacing must be exactly this, and names keep their
        ' HTML encoding.
        Assert.Equal("{ ""emails"":[ ""john.smith@example.com"" ],""names"":[ ""Smith &amp; Sons, John Smith"" ]}",
                     HttpText("POST", "/v1/sugarCRM/context", "{""context"":{""phoneNumbers"":""+44 20 7946 0000""}}"))
    End Sub

    <Fact>
    Public Sub TimelineAnswersTheContactsAndMessagesOfTheEmail()
        Dim xItems As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(HttpText("POST", "/v1/sugarCRM/timeline", "{""context"":{""emails"":""mary.jones@example.org""}}"))
        ' The items are a DoAction entry for contact 2, followed by message M3, whose snippet is
        ' the message's text.
        Assert.Equal({"DoAction/2", "M3"}, xItems("items").Select(Function(i) CStr(i("id"))))
        Assert.Equal("The delivery is on its way.", CStr(xItems("items")(1)("snippet")))

        ' With a number as well, the messages are still those of the email
        xItems = Newtonsoft.Json.Linq.JObject.Parse(HttpText("POST", "/v1/sugarCRM/timeline", "{""context"":{""phoneNumbers"":""+44 161 496 0001"",""emails"":""mary.jones@example.org""}}"))
        Assert.Equal({"DoAction/2", "M3"}, xItems("items").Select(Function(i) CStr(i("id"))))

        ' The value found is shown as text
        xItems = Newtonsoft.Json.Linq.JObject.Parse(HttpText("POST", "/v1/sugarCRM/timeline", "{""context"":{""phoneNumbers"":""+44 161 496 0001 \""Work\""""}}"))
        ' Quotes in the value are encoded as &quot;, and the text is wrapped in small italic
        ' markup.
        Assert.Equal("<font size=1><i>Found: +44 161 496 0001 &quot;Work&quot;</i></font>", CStr(xItems("items")(0)("snippet")))
    End Sub

    <Fact>
    Public Sub ShowContactReachesTheDevice()
        ' The contact id "Local:1" is passed from the path to the device's DoAction unchanged.
        Dim sOutput As String = Capture(Sub() HttpText("POST", "/v1/sugarCRM/DoAction/Local:1/ShowContact", "{}"))
        Assert.Contains("Device.DoAction(ShowContact,Local:1,)", sOutput)
    End Sub

    <Fact>
    Public Sub AZohoRequestReachesTheDeviceAsACallbackEvent()
        Dim nStatus As HttpStatusCode
        Dim sOutput As String = Capture(Sub()
                                            ' The listener answers 200 and hands the whole URL,
                                            ' built from the Host header, to the device as an
                                            ' HTTPCALLBACK event.
                                            Using oResponse As HttpWebResponse = Http("GET", "/zoho/calls?id=7")
                                                nStatus = oResponse.StatusCode
                                            End Using
                                        End Sub)
        Assert.Equal(HttpStatusCode.OK, nStatus)
        Assert.Contains("Device.RaiseDeviceEvent(HTTPCALLBACK,GET,https://localhost.phonevendor.example:21049/zoho/calls?id=7)", sOutput)
    End Sub

    <Fact>
    Public Sub OptionsAnswersTheCorsHeaders()
        Using oResponse As HttpWebResponse = Http("OPTIONS", "/v1/sugarCRM/context")
            ' The allowed origin is echoed back only when it is the CRM's own origin.
            Assert.Equal("https://crm-trial.example", oResponse.Headers("Access-Control-Allow-Origin"))
            Assert.Equal("GET, POST, PUT, DELETE, OPTIONS, HEAD", oResponse.Headers("Access-Control-Allow-Methods"))
            Assert.Equal("true", oResponse.Headers("Access-Control-Allow-Credentials"))
        End Using

        ' Another site's page may not read the answers
        Using oResponse As HttpWebResponse = Http("POST", "/v1/sugarCRM/context", "{""context"":{""phoneNumbers"":""+44 20 7946 0000""}}", "https://www.example.com")
            ' For any other origin the header is left out, both on the POST answer and on the
            ' preflight below.
            Assert.Null(oResponse.Headers("Access-Control-Allow-Origin"))
        End Using
        Using oResponse As HttpWebResponse = Http("OPTIONS", "/v1/sugarCRM/context", sOrigin:="https://www.example.com")
            Assert.Null(oResponse.Headers("Access-Control-Allow-Origin"))
        End Using
    End Sub

    <Fact>
    Public Sub AnotherPathGoesToTheCrmAndFailsAsBadGatewayWhenItCannotBeReached()
        ' GetResponse throws a WebException for the 502 answer, so Dispose is never reached; the
        ' status is read from the exception's Response.
        Dim oError As WebException = Assert.Throws(Of WebException)(Sub() Http("GET", "/v1/other/page").Dispose())
        Assert.Equal(HttpStatusCode.BadGateway, CType(oError.Response, HttpWebResponse).StatusCode)
    End Sub
End Class
