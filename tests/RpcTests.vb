Imports System.Threading
Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>The Contacts API, called on the object that remoting activates, in this process.</summary>
<Collection("App")>
Public Class RpcTests
    ''' <summary>
    ''' Calls the Contacts API object directly, as remoting would create it, inside the shared
    ''' program. Each call answers an XML string whose Result is SUCCESS or FAILURE, with an
    ''' ErrorCode on failure. Without a licence, each gated method answers error code -4. GetEvent
    ''' answers a posted event once, and the next call answers NODATA.
    ''' </summary>
    <Fact>
    Public Sub WithoutALicenceTheGatedMethodsRefuse()
        Dim oApi As New Contacts
        Const NoLicense As String = "<Result><Result>FAILURE</Result><ErrorCode>-4</ErrorCode></Result>"
        Assert.Equal(NoLicense, oApi.AddressBook("Contacts", "<Filter><Telephone>0000</Telephone></Filter>"))
        Assert.Equal(NoLicense, oApi.GetAddressBooks())
        Assert.Equal(NoLicense, oApi.Search("", "<Filter><Who>smith</Who></Filter>"))
        Assert.Equal(NoLicense, oApi.GetActions("1"))
        Assert.Equal(NoLicense, oApi.DoAction("ShowContact", "1", ""))
        Assert.Equal(NoLicense, oApi.SetState(1, 0, 0))
    End Sub

    <Fact>
    Public Sub GetPictureAnswersTheDevicesPictureAsBase64PngOrNothing()
        Dim oApi As New Contacts
        ' GetPicture answers the PNG as Base64, and contact 1 decodes to 48 by 48.
        Using oImage As Image = Image.FromStream(New IO.MemoryStream(Convert.FromBase64String(oApi.GetPicture(Contacts.PictureType.Contact, "1"))))
            Assert.Equal(New Size(48, 48), oImage.Size)
        End Using
        ' A contact with no picture and an unknown picture type 7 both answer an empty string, not
        ' a failure result.
        Assert.Equal("", oApi.GetPicture(Contacts.PictureType.Contact, "9"))
        Assert.Equal("", oApi.GetPicture(7, "1"))
    End Sub

    <Fact>
    Public Sub ConfigureOpensTheConfigurationUnderTheCaption()
        ' Configure answers SUCCESS before the form is open, so the test waits for it; the form's
        ' caption is the text passed.
        Assert.Equal("<Result><Result>SUCCESS</Result></Result>", New Contacts().Configure("Host setup"))
        WaitUntil(Function() OpenForm(Of UCClientUI.frmConfiguration)() IsNot Nothing)
        Dim frm = OpenForm(Of UCClientUI.frmConfiguration)()
        Assert.Equal("Host setup", Ui(Function() frm.Text))
        Click(frm, "btnCancel")
        ' Waits until the form is gone, so later tests don't find it.
        WaitUntil(Function() OpenForm(Of UCClientUI.frmConfiguration)() Is Nothing)
    End Sub

    <Fact>
    Public Sub GetEventAnswersThePostedConfigurationChangeOnceThenNoData()
        ' As InitRpcContacts leaves it when started with -id=
        If basConnect.gwhEvent Is Nothing Then basConnect.gwhEvent = New EventWaitHandle(False, EventResetMode.ManualReset)
        ' With DEVCORE branding, ConfigurationChanged posts an event that GetEvent answers as 4.
        WithBranding("<Branding><Device>DEVCORE</Device></Branding>", Sub() Act("ConfigurationChanged"))
        Dim oApi As New Contacts
        Assert.Equal("<Result><Result>SUCCESS</Result><Event><Event>4</Event></Event></Result>", oApi.GetEvent())
        Assert.Equal("<Result><Result>FAILURE</Result><ErrorCode>NODATA</ErrorCode></Result>", oApi.GetEvent())
    End Sub
End Class
