Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>The address book window, as DoAction opens it.</summary>
<Collection("App")>
Public Class AddressBookTests
    ''' <summary>
    ''' Drives the address book form through DoAction and its own controls, then reads back the
    ''' first column of the result rows. The constructor closes any address book an earlier test
    ''' left open, so each test's OpenForm finds the window that its own action opened. Search fills
    ''' all three boxes and clicks the search button in one call on the UI thread. Names then reads
    ''' the "ABResults" list, so it sees the rows that click produced. The expected names are the
    ''' contacts that the shared program answers.
    ''' </summary>
    Public Sub New()
        ' The null-conditional call does nothing when no address book is open, for example before
        ' the first test.
        Ui(Sub() OpenForm(Of frmAB)()?.Close())
    End Sub

    Private Shared Function Names(frm As frmAB) As List(Of String)
        ' Rows joins each row's subitems with "|", so splitting on "|" and taking element 0 keeps
        ' the first column: a row "A|B|C" gives "A".
        Return Rows(Find(Of UCClientUI.Contacts3)(frm, "ABResults").Items).Select(Function(r) r.Split("|"c)(0)).ToList()
    End Function

    Private Shared Function Search(frm As frmAB, sWho As String, Optional sWhat As String = "", Optional sWhere As String = "") As List(Of String)
        ' All three boxes are set, even to empty, so text left by an earlier search cannot narrow
        ' this one; the click runs after the boxes are filled, in the same Invoke.
        Ui(Sub()
               frm.txtWho.Text = sWho
               frm.txtWhat.Text = sWhat
               frm.txtWhere.Text = sWhere
               frm.btnSearch.PerformClick()
           End Sub)
        Return Names(frm)
    End Function

    <Fact>
    Public Sub ContactsActionOpensTheAddressBookAlreadySearched()
        ' The text in brackets is placed in the Who box and already searched, so the results are
        ' there without a click.
        Act("Contacts(smith)")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        Assert.Equal({"John Smith", "Peter Smithson"}, Names(frm))
        Assert.Equal("smith", Ui(Function() frm.txtWho.Text))
    End Sub

    <Fact>
    Public Sub DigitsSearchTheNumbersAndTextTheNamesAndCompanies()
        Act("Contacts()")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        ' Digits alone match telephone numbers, and "900456" is part of one number only; other
        ' text matches names and companies, so "Example Ltd" finds both contacts of that company.
        Assert.Equal({"Peter Smithson"}, Search(frm, "900456"))
        Assert.Equal({"Mary Jones", "Peter Smithson"}, Search(frm, "Example Ltd"))
        Assert.Empty(Search(frm, "nobody"))
    End Sub

    <Fact>
    Public Sub AdvancedWhatAndWhereNarrowOnlyWhileThePanelIsOpen()
        Act("Contacts()")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        ' With the panel collapsed, the Where value "London" is ignored and both smith matches
        ' remain; after Expand, the same search narrows to one.
        Ui(Sub() frm.pnlAdvanced.Expanded = False)
        Assert.Equal({"John Smith", "Peter Smithson"}, Search(frm, "smith", "", "London"))
        Ui(Sub() frm.pnlAdvanced.Expand())
        Assert.Equal({"John Smith"}, Search(frm, "smith", "", "London"))
        Assert.Equal({"Peter Smithson"}, Search(frm, "smith", "Supplier"))
        ' The source list starts with "(All)", followed by the address book.
        Assert.Equal({"(All)", "Personal Contacts"}, Ui(Function() frm.cmbDevice.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()))
    End Sub

    <Fact>
    Public Sub ContactsWithASourceSelectsThatAddressBook()
        ' The text after "|" names the address book: it is selected, the advanced panel is opened,
        ' and only that book's matches are listed.
        Act("Contacts(mary|Personal Contacts)")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        Assert.Equal("Personal Contacts", Ui(Function() frm.cmbDevice.Text))
        Assert.True(Ui(Function() frm.pnlAdvanced.Expanded))
        Assert.Equal({"Mary Jones"}, Names(frm))
    End Sub

    <Fact>
    Public Sub MultiActionFillsTheNumberAndSourceAndSearches()
        ' The spaces around the Tel value are trimmed, and DeviceId "Local" selects the "Personal
        ' Contacts" entry.
        Act("MultiAction", New dbPacket("Values", "Tel= 07700900456 ,DeviceId=Local"))
        Dim frm As frmAB = OpenForm(Of frmAB)()
        Assert.Equal("07700900456", Ui(Function() frm.txtWho.Text))
        Assert.Equal("Personal Contacts", Ui(Function() frm.cmbDevice.Text))
        Assert.Equal({"Peter Smithson"}, Names(frm))
    End Sub

    <Fact>
    Public Sub GoIsEnabledOnlyWhileABoxHoldsText()
        Act("Contacts()")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        Ui(Sub()
               frm.txtWho.Text = ""
               frm.txtWhat.Text = ""
               frm.txtWhere.Text = ""
           End Sub)
        Assert.False(Ui(Function() frm.btnSearch.Enabled))
        ' A single space counts as text, so the button is enabled without trimming.
        Ui(Sub() frm.txtWhere.Text = " ")
        Assert.True(Ui(Function() frm.btnSearch.Enabled))
    End Sub

    <Fact>
    Public Sub NewContactReachesTheDevice()
        Act("Contacts()")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        Assert.True(Ui(Function() frm.lnkCreate.Visible))
        ' The protected OnLinkClicked is raised with the link's first entry; the device reports
        ' the call on the console, which Capture collects for the step plus 200 ms.
        Dim sOutput As String = Capture(Sub() Raise(frm.lnkCreate, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Ui(Function() frm.lnkCreate.Links(0)))))
        Assert.Contains("Device.DoAction(CreateContact,,)", sOutput)
    End Sub

    <Fact>
    Public Sub EscapeClosesTheWindow()
        Act("Contacts()")
        Dim frm As frmAB = OpenForm(Of frmAB)()
        ' CancelButton is what Escape presses; the form is disposed, so the window is closed, not
        ' hidden.
        Ui(Sub() CType(frm.CancelButton, Button).PerformClick())
        Assert.True(Ui(Function() frm.IsDisposed))
    End Sub
End Class
