Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>Call history, messaging, chat and presence windows.</summary>
<Collection("App")>
Public Class WindowTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test starts with HangUpAll
    ''' and no call is left over from an earlier test.
    ''' </summary>
    Public Sub New()
        HangUpAll()
    End Sub

    ''' <summary>
    ''' Application.OpenForms lists forms in the order they were opened, so Last picks the chat
    ''' opened most recently. It throws if no chat is open.
    ''' </summary>
    Private Shared Function LastChat() As frmChat
        Return Ui(Function() Application.OpenForms.OfType(Of frmChat)().Last())
    End Function

    ''' <summary>
    ''' The history text is read after the click, so it already includes the line just sent.
    ''' </summary>
    Private Shared Function Send(frm As frmChat, sText As String) As String
        Ui(Sub() Find(Of TextBox)(frm, "txtMessage").Text = sText)
        Click(frm, "btnSend")
        Return Find(Of TextBox)(frm, "txtHistory").Text
    End Function

    <Fact>
    Public Sub CallHistoryListsACallThatWasMade()
        Act("Dial(6000)")
        ' The call is hung up before the history opens, so its row shows "Ended" and not an active
        ' state.
        Act("Hangup")
        Act("CallHistory")
        Dim frm As frmCallHistory = OpenForm(Of frmCallHistory)()
        Assert.Contains(Rows(Find(Of UCClientUI.CallHistory3)(frm, "History").Items), Function(r) r.Contains("|6000|Outgoing|Ended"))
    End Sub

    <Fact>
    Public Sub OtherHistoryListsOnlyTheMatchingCallsUnderTheName()
        Act("Dial(6100)")
        Act("Dial(6200)")
        ' The filter limits the history to number 6100 while Name sets the window title. The 6200
        ' call is there to check that other calls are left out.
        Dim xValues As New dbPacket("Values", "Name=Mary Jones")
        xValues.Value("Filter\Number") = "6100"
        Act("OtherHistory", xValues)
        Dim frm As frmCallHistory = OpenForm(Of frmCallHistory)()
        Dim lRows As List(Of String) = Rows(Find(Of UCClientUI.CallHistory3)(frm, "History").Items)
        ' Assert.All passes on an empty list, so NotEmpty is what proves a matching row was
        ' listed.
        Assert.NotEmpty(lRows)
        Assert.All(lRows, Sub(r) Assert.Contains("|6100|", r))
        Assert.Equal("Call History: Mary Jones", Ui(Function() frm.Text))
    End Sub

    <Fact>
    Public Sub OpeningAMessageShowsItsThreadInAChatWhereSendingAddsToIt()
        Act("Messages")
        Dim oList As ListView = Find(Of UCClientUI.MessageHistory3)(OpenForm(Of frmMsgHistory)(), "History").Items
        ' Keeps the position of the row to open, while the next assert checks that other messages
        ' are listed too.
        Dim nIndex As Integer = Rows(oList).FindIndex(Function(r) r.Contains("I will call you at ten."))
        Assert.Contains(Rows(oList), Function(r) r.Contains("The delivery is on its way."))

        OpenRow(oList, nIndex)
        Dim frm As frmChat = LastChat()
        Dim sHistory As String = Send(frm, "See you then")
        Assert.Contains("john.smith@example.com: Could you call me about the order?", sHistory)
        Assert.Contains("Go Phone: See you then", sHistory)
        ' The message sent from the opened chat is stored with the ThreadId of the message it was
        ' opened from.
        Assert.Equal("M1", Ui(Function() ClientApp.gDevice.GetMessages(New dbFilter("Body", "See you then"), 1).Entities(0)("ThreadId")))
    End Sub

    <Fact>
    Public Sub MessageOpensANewChatToTheDestination()
        Act("Message(Destination=07700900123)")
        Dim frm As frmChat = LastChat()
        Assert.Contains("To: 07700900123", Find(Of TextBox)(frm, "txtHistory").Text)
        Send(frm, "Hello")
        Assert.Equal("07700900123", Ui(Function() ClientApp.gDevice.GetMessages(New dbFilter("Body", "Hello"), 1).Entities(0)("To")))
    End Sub

    <Fact>
    Public Sub PresenceItemShowsOwnStatusAndEveryContactASearchNarrowsThemAndARowDials()
        ' Opens the window through the tray menu item named "Presence", as a user would. First
        ' throws if that item is missing.
        Ui(Sub() basConnect.gTrayMenu.TrayIcon.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Presence").PerformClick())
        Dim frm As frmPresence = OpenForm(Of frmPresence)()
        Assert.Equal("Go Phone", Find(Of Label)(frm, "lblName").Text)
        Act("SetProfile(AWAY)")
        Assert.Equal("Away", Find(Of Label)(frm, "lblAvailability").Text)
        ' Puts availability back so the contact list and later tests see the normal profile.
        Act("SetProfile(AVAI)")

        Dim oList As ListView = Find(Of UCClientUI.PresenceList3)(frm, "PresenceList3").Items
        Assert.Contains("Mary Jones|Busy|+44 161 496 0001", Rows(oList))
        Act("Presence(smith)")
        ' The search keeps only the contacts matching "smith", and the rows must come in this
        ' order.
        Assert.Equal({"John Smith|Available|+44 20 7946 0000, 07700 900123", "Peter Smithson|Away|07700 900456"}, Rows(oList))
        ' Row 1 is Peter Smithson, so opening it dials his number.
        OpenRow(oList, 1)
        Assert.Equal("07700 900456", Ui(Function() ClientApp.gDevice.Calls.Last()("Number")))
        Act("Hangup")
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheTrayOpensPresenceWithABasicListInClientMode()
        Ui(Sub() xCombinedSettings.Value("Machine\Mode") = "CLIENT")
        ' Hides any open presence window (the null check covers none), so Visible below proves
        ' DoubleClick showed it.
        Ui(Sub() OpenForm(Of frmPresence)()?.Hide())
        Act("DoubleClick")
        Dim frm As frmPresence = OpenForm(Of frmPresence)()
        Assert.True(Ui(Function() frm.Visible))
        Assert.True(Ui(Function() Find(Of UCClientUI.PresenceList3)(frm, "PresenceList3").Basic))
        Ui(Sub() xCombinedSettings.Value("Machine\Mode") = "CRM")
    End Sub

    <Fact>
    Public Sub PresenceDockedAsADesktopBarStaysRegisteredUntilRemoved()
        Dim frm As frmPresence = Ui(Function() New frmPresence())
        ' Docking registers the form as a desktop bar, and the Remove message then clears that
        ' registration.
        Ui(Sub() frm.AppBarSetPos())
        Assert.True(frm.m_Created)
        Ui(Sub() frm.AppBarMessage(CUInt(AppBarForm.AppBarMessages.Remove)))
        Assert.False(frm.m_Created)
        Ui(Sub() frm.Dispose())
    End Sub
End Class
