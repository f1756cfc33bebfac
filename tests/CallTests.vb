Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>Call control through basConnect.DoAction, as the tray menu and the API call it.</summary>
<Collection("App")>
Public Class CallTests
    ''' <summary>
    ''' Exercises call control by passing action strings to DoAction and reading fields, such as
    ''' "Number", "State" and "Custom", from the device's latest Connection. The constructor hangs
    ''' up until no connection is active, so each test starts without a live call. LastCall then
    ''' returns the call that the test itself placed. Actions that start no call are checked through
    ''' the console text that Capture collects.
    ''' </summary>
    Public Sub New()
        HangUpAll()
    End Sub

    ''' <summary>
    ''' Calls.Last throws on an empty list, so this is used only after an action has placed a call.
    ''' </summary>
    Private Shared Function LastCall() As Connection
        Return Ui(Function() ClientApp.gDevice.Calls.Last())
    End Function

    <Fact>
    Public Sub DialCallsWithCustomDataAndASecondDialTransfers()
        Act("Dial(+44 20 7946 0000,custom=abc)")
        Dim xCall As Connection = LastCall()
        Assert.Equal("+44 20 7946 0000", xCall("Number"))
        Assert.Equal("abc", xCall("Custom"))
        Assert.Equal("Connected", xCall("State"))

        ' A Dial while a call is connected starts no new call: it sets TransferTo on the current
        ' one and leaves no active connection.
        Act("Dial(2000)")
        Assert.Equal("2000", xCall("TransferTo"))
        Assert.Same(xCall, LastCall())
        Assert.Equal("", Ui(Function() ClientApp.gDevice.ActiveConnectionId))
    End Sub

    <Fact>
    Public Sub DialTakesABracketAsPlusAndTheValueOfANamedNumber()
        ' A leading "[" is read as "+", so "[4420" dials "+4420".
        Act("DialUI([4420)")
        Assert.Equal("+4420", LastCall()("Number"))
        Act("Hangup")
        ' "Number=" names the value, so only 3000 is dialled and Custom stays empty.
        Act("Dial(Number=3000)")
        Assert.Equal("3000", LastCall()("Number"))
        Assert.Equal("", LastCall()("Custom"))
    End Sub

    <Fact>
    Public Sub HoldUnholdDtmfRecordingAndHangupActOnTheActiveCall()
        Act("Dial(4000)")
        Dim xCall As Connection = LastCall()
        Act("Hold")
        Assert.Equal("Held", xCall("State"))
        Act("Unhold")
        Assert.Equal("Connected", xCall("State"))
        ' The digits are stored as sent, "#" included.
        Act("SendDTMF(12#)")
        Assert.Equal("12#", xCall("Dtmf"))
        Act("RecordSuspend")
        Assert.Equal("0", xCall("Recording"))
        Act("RecordResume")
        Assert.Equal("1", xCall("Recording"))
        Act("SetData(xyz)")
        Assert.StartsWith("xyz", xCall("Custom"))
        Act("Hangup")
        Assert.Equal("Ended", xCall("State"))
    End Sub

    <Fact>
    Public Sub PhoneCommandsGoThroughTheCallPage()
        Act("MakeCall(5000)")
        Dim xCall As Connection = LastCall()
        Assert.Equal("5000", xCall("Number"))
        Assert.True(Ui(Function() basConnect.gfrmPhone.Visible))
        Act("SendDigits(9)")
        Assert.Equal("9", xCall("Dtmf"))
        ' Consult puts the active call on hold and places a new one, which becomes LastCall.
        Act("Consult(5001)")
        Assert.Equal("Held", xCall("State"))
        Assert.Equal("5001", LastCall()("Number"))
        Act("Transfer(5002)")
        Assert.Equal("5002", LastCall()("TransferTo"))
        ' Contact dials the number stored for the named contact.
        Act("Contact(Mary Jones)")
        Assert.Equal("+44 161 496 0001", LastCall()("Number"))
    End Sub

    <Fact>
    Public Sub VoiceMailCallsTheBrandedNumber()
        ' Branding.xml exists only while the action runs, and its VoiceMailTel is the number
        ' dialled.
        WithBranding("<Branding><VoiceMailTel>8000</VoiceMailTel></Branding>", Sub() Act("VoiceMail"))
        Assert.Equal("8000", LastCall()("Number"))
    End Sub

    <Fact>
    Public Sub SetProfileSetsTheAvailability()
        Act("SetProfile(BUSY)")
        Assert.Equal("BUSY", Ui(Function() ClientApp.gDevice.GetProperty("Availability")))
        ' Puts the availability back to AVAI, so later tests don't start busy.
        Act("SetProfile(AVAI)")
    End Sub

    <Fact>
    Public Sub DeviceCommandsWithoutACallReachTheDevice()
        ' None of these actions places a call, so the device's console output is the only trace
        ' they leave.
        Dim sOutput As String = Capture(Sub()
                                            Act("CallSettings")
                                            Act("LyncDial(123)")
                                            Act("SetRead(Id=M3)")
                                        End Sub)
        Assert.Contains("Device.Feature(CALLSETTINGS)", sOutput)
        Assert.Contains("LyncDial(123)", sOutput)
        Assert.Contains("Device.SetRead3(M3,", sOutput)
    End Sub
End Class
