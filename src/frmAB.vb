' Address book search window. On load it restores its placement, shows the create-contact link
' only when policy, branding and device capability all allow it, and fills the source combo with
' an "(All)" entry followed by one entry per contacts device. A search turns the text boxes into a
' dbFilter and hands it, with an optional device, to ABResults.Initialize. The advanced panel's
' expanded state decides whether the What/Where fields and the chosen source take part in a
' search, and its bottom edge sets where the results grid starts.
Imports UCClient

Public Class frmAB

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ABResults.Left = -1
        ' The grid starts one pixel left of the client area and is two pixels wider than bfClient,
        ' so it overhangs both sides by one pixel. Its height runs to the bottom edge plus one,
        ' e.g. client height 500 gives 500 - 176 + 1 = 325. Anchoring all four sides keeps it
        ' stretched as the form resizes.
        ABResults.Top = 176
        ABResults.Width = bfClient.Width + 2
        ABResults.Height = ClientSize.Height - ABResults.Top + 1
        ABResults.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
    End Sub

#Region " Singleton "
    Public Function GetInstance() As frmAB
        ' The Static local is initialised once, so later calls return the same form rather than a
        ' new one.
        On Error GoTo ehFunctionFail
        Static instance As frmAB = New frmAB
        GetInstance = instance
        Exit Function

' After logging, Resume Next carries on from the statement after the failing one, as every handler
' in this form does.
ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.GetInstance")
        Resume Next
    End Function
#End Region

    Private Sub frmAB_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        On Error GoTo ehFunctionFail
        ' Save our window state and size
        basConnect.SaveLocation(Me)
        ' The location is saved before the results grid is disposed.
        ABResults.Dispose()
        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.FormClosing")
        Resume Next
    End Sub

    Private Sub frmAB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim p As dbPacket
        Dim i As dbPacket
        Dim c As Interfaces.IDeviceContacts
        Dim bmp As Bitmap
        Dim hideInternal As Boolean

        ' Because the handler resumes, a failing step here does not stop the remaining steps or
        ' the filling of the combo.
        On Error GoTo ehFunctionFail

        ' Restore our size and position
        basConnect.RestoreLocation(Me)
        UCClientUI.UCClientUi.Translate(Me)
        ' Form title and logo
        Text = QT("Address Book", False, "", "")
        bmp = libBranding.GetBrandingImage("TrayMenu_AddressBook2")
        If Not bmp Is Nothing Then FormIcon = bmp

        pnlAdvanced.Initialize("Advanced search", False)
        txtWho.Focus()

        ' With no Capabilities packet, an empty packet is used so that the CreateContact lookup
        ' falls back to "1".
        p = ClientApp.gDevice.GetProperty("Capabilities")
        If p Is Nothing Then p = New dbPacket

        ' Creating contacts needs the EditAB policy, both branding switches at 0 and the
        ' CreateContact capability.
        lnkCreate.Visible = UCClientUI.UCClientUi.gSession.HasPolicy("EditAB") _
                            And (libBranding.GetBrandingInteger("HideInternalAb", 0) = 0) _
                            And (libBranding.GetBrandingInteger("ReadOnlyAb", 0) = 0) _
                            And IsTrue(p.Value("CreateContact", "1"))

        ' Init the search fields
        ltSearch.Text = "(" + QT("Name", False, "", "") + ", " + QT("Company name", False, "", "") + ", " + QT("Telephone number", False, "", "") + ")"
        ltWhat.Text = "(" + QT("Type", False, "", "") + ", " + QT("Notes", False, "", "") + ")"
        ltWhere.Text = "(" + QT("Street", False, "", "") + ", " + QT("Address", False, "", "") + ", " + QT("Town", False, "", "") + ")"

        ' Build up the source combo
        ' First the blank one which means we don't filter the source
        p = New dbPacket("Item", "Id=,Name=" + QT("(All)", False, "", ""))
        p.ToStringName = "Name"
        cmbDevice.Items.Add(p)

        ' The flag starts from branding and is set True once a DEVUC or DEVEQUIPMENT device is
        ' listed, so at most one of those two kinds is added, and none when HideInternalAb is
        ' non-zero.
        hideInternal = libBranding.GetBrandingInteger("HideInternalAb", 0)

        For Each c In New AccountManagement("IDeviceContacts")
            p = New dbPacket("Item", "Id=" + c.Id)
            p.ToStringName = "Name"

            Select Case UCase(c.GetType.ToString)
                Case "DEVUC.DEVICE"
                    If Not hideInternal Then
                        p.Value("Name") = QT("Shared Address Book", False, "", "")
                        cmbDevice.Items.Add(p)

                        ' Followed by all the shared address books
                        For Each i In UCClientUI.UCClientUi.gAddressBooks.SubPackets
                            ' Each shared book is cloned so the combo entry can be given its own
                            ' display name and Server flag without changing the packet in
                            ' gAddressBooks.
                            p = i.Clone("")
                            p.ToStringName = "Name"
                            p.Value("Server") = "1" ' Used to prompt user to save to server
                            cmbDevice.Items.Add(p)
                        Next

                        hideInternal = True
                    End If

                Case "DEVEQUIPMENT.DEVICE"
                    If Not hideInternal Then
                        ' AbName is preferred, and the device's Name is used only when AbName is
                        ' empty.
                        p.Value("Name") = c.GetProperty("AbName")
                        If Len(p.Value("Name")) = 0 Then
                            p.Value("Name") = c.GetProperty("Name")
                        End If
                        cmbDevice.Items.Add(p)
                        hideInternal = True
                    End If
                Case Else
                    p.Value("Name") = c.GetProperty("AbName")
                    If Len(p.Value("Name")) = 0 Then
                        p.Value("Name") = c.GetProperty("Name")
                    End If

                    cmbDevice.Items.Add(p)

            End Select
        Next

        ' An empty filter shows the initial results for all sources.
        cmbDevice.SelectedIndex = 0
        ABResults.Initialize(Nothing, Nothing)

        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.Load")
        Resume Next

    End Sub

    ''' <summary>
    ''' Matches on the display name, not the Id. The panel is expanded because btnSearch uses the
    ''' combo only while the panel is expanded. If nothing matches, nothing changes.
    ''' </summary>
    Public Sub SetSource(source As String)
        Dim item As Object

        For Each item In cmbDevice.Items
            If item("Name") = source Then
                cmbDevice.SelectedItem = item
                pnlAdvanced.Expand()
                Exit Sub
            End If
        Next
    End Sub

    Public Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        On Error GoTo ehFunctionFail

        Dim f As New dbFilter

        ' The text is trimmed before the check, so "  01234 " is searched as Telephone "01234". A
        ' text whose digits-only form differs from it, such as "Smith", is searched as Who.
        txtWho.Text = Trim(txtWho.Text)
        If DigitsOnly(txtWho.Text, True) = txtWho.Text Then
            f.Value("Telephone") = txtWho.Text
        Else
            f.Value("Who") = txtWho.Text
        End If

        If pnlAdvanced.Expanded Then
            f.Value("What") = txtWhat.Text
            f.Value("Where") = txtWhere.Text

            ' Any index above 0 is a real source, whose Id is turned into a device. Index 0 means
            ' all sources.
            If cmbDevice.SelectedIndex > 0 Then
                ABResults.Initialize(AccountManagementGlobal.GetDevice(cmbDevice.SelectedItem.id), f)
            Else
                ABResults.Initialize(Nothing, f)
            End If
        Else
            ABResults.Initialize(Nothing, f)
        End If

        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.btnSearch_Click")
        Resume Next

    End Sub

    Private Sub pnlAdvanced_ExpandCollapse() Handles pnlAdvanced.ExpandCollapse
        On Error GoTo ehFunctionFail

        ' This uses the same height rule as the constructor, but the grid now starts at the
        ' panel's current bottom, so it grows or shrinks as the panel collapses or expands.
        ABResults.Top = pnlAdvanced.Bottom
        ABResults.Height = ClientSize.Height - ABResults.Top + 1
        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.pnlAdvanced_ExpandCollapse")
        Resume Next
    End Sub

    Private Sub lnkCreate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCreate.LinkClicked
        On Error GoTo ehFunctionFail

        ' The device action opens contact creation with no extra arguments.
        ClientApp.gDevice.DoAction("CreateContact", "", Nothing)
        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.lnkCreate_LinkClicked")
        Resume Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        On Error GoTo ehFunctionFail

        Close()

        Exit Sub

ehFunctionFail:
        DealError(Err.Description & "  @  frmAB.btnCancel_Click")
        Resume Next
    End Sub

    Private Sub frmAB_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub pnlAdvanced_Load(sender As Object, e As System.EventArgs) Handles pnlAdvanced.Load

    End Sub

    Private Sub txtWho_TextChanged(sender As Object, e As EventArgs) Handles txtWho.TextChanged
        CheckSearch
    End Sub

    Private Sub CheckSearch()
        ' Search is enabled when any of the three boxes has text. Spaces count here, even though
        ' Who is trimmed at search time.
        btnSearch.Enabled = (txtWho.Text.Length > 0) Or (txtWhat.Text.Length > 0) Or (txtWhere.Text.Length > 0)
    End Sub

    Private Sub txtWhat_TextChanged(sender As Object, e As EventArgs) Handles txtWhat.TextChanged
        CheckSearch
    End Sub

    Private Sub txtWhere_TextChanged(sender As Object, e As EventArgs) Handles txtWhere.TextChanged
        CheckSearch
    End Sub
End Class
