' Stand-in for the maker's UCClientUI library: the controls of the program's windows. Plain
' lists and boxes that show the device's data and pass its commands on.
Namespace UCClientUI

    ''' <summary>A list of packets: a row each, a column for each field.</summary>
    Public Class PacketList
        Inherits UserControl

        Public Event DoAction(sAction As String, xValues As dbPacket)
        Public ReadOnly Items As New ListView With {.Name = "Items", .View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
        Private ReadOnly m_Fields() As String

        Protected Sub New(ParamArray sFields() As String)
            m_Fields = sFields
            For Each sField As String In sFields
                Items.Columns.Add(sField, 120)
            Next
            Controls.Add(Items)
            AddHandler Items.ItemActivate, Sub() OnOpen(Items.SelectedItems(0).Tag)
        End Sub

        Protected Sub Fill(lPackets As IEnumerable(Of dbPacket))
            Items.Items.Clear()
            For Each xPacket As dbPacket In lPackets
                Items.Items.Add(New ListViewItem(Array.ConvertAll(m_Fields, Function(f) CellText(xPacket, f))) With {.Tag = xPacket})
            Next
        End Sub

        ''' <summary>A field's value; one with parts (such as Telephone) lists them.</summary>
        Private Shared Function CellText(xPacket As dbPacket, sField As String) As String
            Dim xField As dbPacket = xPacket.SubPacket(sField, False)
            If xField Is Nothing Then Return ""
            Dim lParts As List(Of dbPacket) = xField.SubPackets
            Return If(lParts.Count > 0, String.Join(", ", lParts.Select(Function(p) p.InnerText)), xField.InnerText)
        End Function

        ''' <summary>A row opened by a double click or Enter.</summary>
        Protected Overridable Sub OnOpen(xPacket As dbPacket)
        End Sub

        Protected Sub RaiseDoAction(sAction As String, xValues As dbPacket)
            RaiseEvent DoAction(sAction, xValues)
        End Sub
    End Class

    Public Class Contacts3
        Inherits PacketList

        Public Property ShowAdd As Boolean

        Public Sub New()
            MyBase.New("ContactName", "CompanyName", "Telephone", "Email")
        End Sub

        ''' <summary>The contacts of the device (Nothing: of every address book) that match the filter; none without one.</summary>
        Public Sub Initialize(oDevice As Interfaces.IDevice, xFilter As dbPacket)
            Dim lContacts As New List(Of dbPacket)
            If xFilter IsNot Nothing AndAlso xFilter.SubPackets.Exists(Function(f) Len(f.InnerText) > 0) Then
                For Each oAddressBook As Interfaces.IDevice In If(oDevice Is Nothing, New AccountManagement("IDeviceContacts"), {oDevice})
                    lContacts.AddRange(oAddressBook.Search("Contact", xFilter).Entities)
                Next
            End If
            Fill(lContacts)
        End Sub
    End Class

    Public Class CallHistory3
        Inherits PacketList

        Public Filter As dbFilter
        Public m_Device As UCClient.Device
        Public m_Grid As ListView
        Public Property NavigationVisible As Boolean

        Public Sub New()
            MyBase.New("Time", "Number", "Direction", "State")
        End Sub

        ''' <summary>The device's call log.</summary>
        Public Sub Initialize(oDevice As UCClient.Device)
            Initialize(oDevice, "CONNECTION", Nothing)
        End Sub

        ''' <summary>The calls of the device that match the filter.</summary>
        Public Sub Initialize(sType As String, xFilter As dbFilter)
            Initialize(Device, sType, xFilter)
        End Sub

        Private Sub Initialize(oDevice As UCClient.Device, sType As String, xFilter As dbFilter)
            m_Device = oDevice
            m_Grid = Items
            Filter = xFilter
            Fill(oDevice.Search(sType, xFilter).Entities)
        End Sub
    End Class

    Public Class MessageHistory3
        Inherits PacketList

        Public Property SearchVisible As Boolean
        Public Property SingleToolbar As Boolean

        Public Sub New()
            MyBase.New("Sent", "From", "Subject", "Body")
        End Sub

        Public Sub Initialize(oDevice As UCClient.Device)
            Fill(oDevice.GetMessages(Nothing, 0).Entities)
        End Sub

        Protected Overrides Sub OnOpen(xMessage As dbPacket)
            RaiseDoAction("Message", xMessage)
        End Sub
    End Class

    ''' <summary>The contacts with their state; opening one dials its first number.</summary>
    Public Class PresenceList
        Inherits PacketList

        Public Property ExtendedSupport As Boolean
        Private m_Device As UCClient.Device
        Private m_Search As String = ""

        Public Sub New()
            MyBase.New("ContactName", "State", "Telephone")
        End Sub

        ''' <summary>A basic list shows no states.</summary>
        Public Property Basic As Boolean
            Get
                Return Items.Columns(1).Width = 0
            End Get
            Set(value As Boolean)
                Items.Columns(1).Width = If(value, 0, 120)
            End Set
        End Property

        Public Sub Initialize(oDevice As UCClient.Device, sMode As String)
            m_Device = oDevice
            InitSearch(m_Search)
        End Sub

        ''' <summary>A plain term narrows the list; parameters (K=V joined by ||) name the window, not contacts.</summary>
        Public Sub InitSearch(sSearchTerm As String)
            m_Search = If(InStr(sSearchTerm, "=") > 0, "", sSearchTerm)
            If m_Device IsNot Nothing Then Fill(m_Device.Search("Contact", New dbFilter("Who", m_Search)).Entities)
        End Sub

        Protected Overrides Sub OnOpen(xContact As dbPacket)
            Dim lNumbers As List(Of dbPacket) = xContact.SubPacket("Telephone").SubPackets
            If lNumbers.Count > 0 Then RaiseDoAction("Dial(" & lNumbers(0).InnerText & ")", xContact)
        End Sub
    End Class

    Public Class PresenceList3
        Inherits PresenceList
    End Class

    ''' <summary>Own name and availability.</summary>
    Public Class SessionStatus3
        Inherits UserControl

        Private ReadOnly lblName As New Label With {.Name = "lblName", .Location = New Point(10, 10), .AutoSize = True}
        Private ReadOnly lblAvailability As New Label With {.Name = "lblAvailability", .Location = New Point(10, 35), .AutoSize = True}
        Private WithEvents m_Device As UCClient.Device

        Public Sub New()
            Controls.AddRange({lblName, lblAvailability})
        End Sub

        Public Sub Initialize(oDevice As UCClient.Device)
            m_Device = oDevice
            lblName.Text = oDevice.GetProperty("Name")
            m_Device_Changed("Availability")
        End Sub

        Private Sub m_Device_Changed(sWhat As String) Handles m_Device.Changed
            If sWhat <> "Availability" OrElse IsDisposed Then Exit Sub
            Dim sCode As String = m_Device.GetProperty("Availability")
            lblAvailability.Text = Availabilities.Value(sCode, sCode)
        End Sub
    End Class

    ''' <summary>A thread of messages, or a new one to a destination, with a box to send from.</summary>
    Public Class Chat3
        Inherits UserControl

        Public Property SendOnCtrlEnter As Boolean
        Private ReadOnly txtHistory As New TextBox With {.Name = "txtHistory", .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
        Private ReadOnly txtMessage As New TextBox With {.Name = "txtMessage", .Dock = DockStyle.Bottom}
        Private ReadOnly btnSend As New Button With {.Name = "btnSend", .Text = "Send", .Dock = DockStyle.Bottom}
        Private m_Device As UCClient.Device
        Private m_ThreadId As String = ""
        Private m_Destination As String = ""

        Public Sub New()
            Controls.AddRange({txtHistory, txtMessage, btnSend})
            AddHandler btnSend.Click, Sub() Send()
            AddHandler txtMessage.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Enter AndAlso (e.Control OrElse Not SendOnCtrlEnter) Then Send()
        End Sub

        ''' <summary>The thread of the message sThreadId, else a new one to sDestination.</summary>
        Public Sub Initialize(oDevice As UCClient.Device, sThreadId As String, Optional sDestination As String = "", Optional sName As String = "")
            m_Device = oDevice
            m_ThreadId = ""
            m_Destination = sDestination
            If Len(sThreadId) > 0 Then
                For Each xMessage As dbPacket In oDevice.GetMessages(New dbFilter("Id", sThreadId), 1).Entities
                    m_ThreadId = xMessage("ThreadId")
                    If Len(m_Destination) = 0 Then m_Destination = xMessage("From")
                Next
            End If
            txtHistory.Text = QT("To: <1>", , If(Len(sName) > 0, sName, m_Destination)) & vbCrLf
            If Len(m_ThreadId) > 0 Then ShowThread()
        End Sub

        Private Sub ShowThread()
            txtHistory.Clear()
            For Each xMessage As dbPacket In m_Device.GetMessages(New dbFilter("ThreadId", m_ThreadId), 0).Entities
                txtHistory.AppendText(xMessage("From") & ": " & xMessage("Body") & vbCrLf)
            Next
        End Sub

        Private Sub Send()
            If Len(txtMessage.Text) = 0 Then Exit Sub
            m_ThreadId = m_Device.SendMessage(m_ThreadId, m_Destination, txtMessage.Text)("ThreadId")
            txtMessage.Clear()
            ShowThread()
        End Sub
    End Class

    ''' <summary>The device's calls and a dial box; commands given as "Command(number,...)".</summary>
    Public Class CallPage
        Inherits PacketList

        Private ReadOnly txtDial As New TextBox With {.Name = "txtDial", .Dock = DockStyle.Top, .ReadOnly = True}
        Private WithEvents m_Device As UCClient.Device

        Public Sub New()
            MyBase.New("Number", "State", "Custom")
            Controls.Add(txtDial)
        End Sub

        Public Sub Initialize(oDevice As UCClient.Device)
            m_Device = oDevice
            m_Device_Changed("Connections")
        End Sub

        Private Sub m_Device_Changed(sWhat As String) Handles m_Device.Changed
            If sWhat = "Connections" AndAlso Not IsDisposed Then Fill(m_Device.Calls.FindAll(Function(c) c("State") <> "Ended"))
        End Sub

        Public Sub ConnectionCommand(sCommand As String)
            Dim sName As String = UCase(Strings.Left(sCommand, InStr(sCommand & "(", "(") - 1))
            Dim sNumber As String = Split(Mid(sCommand, InStr(sCommand & "(", "(") + 1), ",")(0).TrimEnd(")"c)
            Dim sId As String = GetParam(sCommand, "ConnectionId")
            If Len(sId) = 0 Then sId = "*"
            Select Case sName
                Case "MAKECALL" : m_Device.MakeCall(sNumber)
                Case "CONTACT"
                    ' A contact's name or number: its first number is called, else it is put in the dial box
                    For Each xContact As dbPacket In m_Device.Search("Contact", New dbFilter("Who", sNumber)).Entities
                        For Each xNumber As dbPacket In xContact.SubPacket("Telephone").SubPackets
                            m_Device.MakeCall(xNumber.InnerText)
                            Exit Sub
                        Next
                    Next
                    txtDial.Text = sNumber
                Case "SENDDIGITS" : m_Device.SendDTMF(sId, sNumber)
                Case "FEATURE" : m_Device.Feature(sNumber)
                Case "CONSULT"
                    m_Device.Hold(sId)
                    m_Device.MakeCall(sNumber)
                Case "TRANSFER", "DEFLECT" : m_Device.SetupTransfer(sId, sNumber)
            End Select
        End Sub

        ''' <summary>A key typed in the phone window: digits go to the dial box, Enter dials it.</summary>
        Public Sub KeyPressed(e As KeyPressEventArgs)
            Select Case e.KeyChar
                Case "0"c To "9"c, "*"c, "#"c, "+"c : txtDial.AppendText(e.KeyChar)
                Case ChrW(8) : If txtDial.TextLength > 0 Then txtDial.Text = txtDial.Text.Substring(0, txtDial.TextLength - 1)
                Case ChrW(13)
                    If txtDial.TextLength > 0 Then m_Device.MakeCall(txtDial.Text)
                    txtDial.Clear()
                Case Else : Exit Sub
            End Select
            e.Handled = True
        End Sub
    End Class

    ''' <summary>A volume: the mode's button opens a slider. Collapsed, the control is only as wide as its button.</summary>
    Public Class ctlVolume
        Inherits UserControl

        Public Event ExpandedChanged(bExpanded As Boolean)
        Public Event VolumeChanged(sMode As String, iNewVolume As Integer)
        Private Const ButtonWidth As Integer = 30
        Private ReadOnly barVolume As New TrackBar With {.Name = "barVolume", .Maximum = 100, .AutoSize = False, .TickStyle = TickStyle.None, .Dock = DockStyle.Fill, .Visible = False}
        Private ReadOnly lblMode As New Label With {.Name = "lblMode", .Dock = DockStyle.Left, .Width = ButtonWidth}
        Private m_Mode As String = ""
        Private m_Loading As Boolean = False
        Private m_Expanded As Boolean = False
        Private m_FullWidth As Integer = ButtonWidth

        Public Sub New()
            Controls.AddRange({barVolume, lblMode})
            AddHandler lblMode.Click, Sub() Expanded = Not Expanded
            AddHandler barVolume.ValueChanged, Sub() If Not m_Loading Then RaiseEvent VolumeChanged(m_Mode, barVolume.Value)
        End Sub

        Public Sub Initialize(sMode As String, iVolume As Integer)
            m_Mode = sMode
            lblMode.Text = sMode
            m_Loading = True
            Volume = iVolume
            m_Loading = False
        End Sub

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                If value = m_Expanded Then Exit Property
                m_Expanded = value
                barVolume.Visible = value
                Width = m_FullWidth
                RaiseEvent ExpandedChanged(value)
            End Set
        End Property

        ''' <summary>Keeps the width it is given for the open slider.</summary>
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            If width > ButtonWidth Then m_FullWidth = width
            MyBase.SetBoundsCore(x, y, If(m_Expanded, m_FullWidth, ButtonWidth), height, specified)
        End Sub

        Public Property Volume As Integer
            Get
                Return barVolume.Value
            End Get
            Set(value As Integer)
                barVolume.Value = value
            End Set
        End Property
    End Class

    ''' <summary>A panel under a caption that opens and closes it.</summary>
    Public Class ctlConfigPanel
        Inherits UserControl

        Public Event ExpandCollapse()
        Private ReadOnly lnkCaption As New LinkLabel With {.Name = "lnkCaption", .Location = New Point(10, 4), .AutoSize = True}
        Private m_Expanded As Boolean = True
        Private m_FullHeight As Integer

        Public Sub New()
            Controls.Add(lnkCaption)
            AddHandler lnkCaption.LinkClicked, Sub() Expanded = Not Expanded
        End Sub

        Public Sub Initialize(sCaption As String, bExpanded As Boolean)
            lnkCaption.Text = sCaption
            Expanded = bExpanded
        End Sub

        Public Sub Expand()
            Expanded = True
        End Sub

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                If value = m_Expanded Then Exit Property
                If m_Expanded Then m_FullHeight = Height
                m_Expanded = value
                Height = If(value, m_FullHeight, lnkCaption.Bottom + 4)
                RaiseEvent ExpandCollapse()
            End Set
        End Property
    End Class

End Namespace
