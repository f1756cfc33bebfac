' Stand-in for the maker's UCClient library: the device and its accounts. The phone system is not
' rebuilt: this device keeps its calls (with the call log), availability and volumes in memory and
' writes one diagnostics line for each command. Its address book and messages come from Device.xml
' beside the program, which a user can edit, and its pictures from the Pictures folder (id.png).
Imports System.IO

Namespace UCClient.Interfaces

    Public Interface IDevice
        Function Search(sType As String, xFilter As dbPacket) As dbResult
    End Interface

    Public Interface IDeviceContacts
        Inherits IDevice
        ReadOnly Property Id As String
        Function GetProperty(sName As String) As Object
    End Interface

    Public Interface IDeviceTelephony
        Inherits IDevice
    End Interface

End Namespace

Namespace UCClient

    ''' <summary>The accounts (devices) that implement the interface named.</summary>
    Public Class AccountManagement
        Implements IEnumerable

        Private ReadOnly m_Accounts As New List(Of Interfaces.IDevice)

        Public Sub New(sInterface As String)
            For Each oDevice As Interfaces.IDevice In AccountManagementGlobal.Devices
                If oDevice.GetType().GetInterface(sInterface) IsNot Nothing Then m_Accounts.Add(oDevice)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Accounts.GetEnumerator()
        End Function
    End Class

    Public Class AccountManagementGlobal
        Public Shared ReadOnly Devices As New List(Of Interfaces.IDevice)

        Public Shared Function GetDevice(sId As String) As Interfaces.IDevice
            For Each oDevice As Interfaces.IDeviceContacts In New AccountManagement("IDeviceContacts")
                If oDevice.Id = sId Then Return oDevice
            Next
            Return Nothing
        End Function
    End Class

    Public Class Device
        Implements Interfaces.IDeviceContacts, Interfaces.IDeviceTelephony

        ''' <summary>Raised when the calls ("Connections") or a property change.</summary>
        Public Event Changed(sWhat As String)

        Private ReadOnly m_Data As dbPacket
        Private ReadOnly m_Properties As New dbPacket("Properties", "Availability=AVAI,MicrophoneVolume=50,SpeakerVolume=50")
        Private ReadOnly m_Calls As New List(Of Connection)

        Public Sub New(Optional sMode As String = "")
            Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Device.xml")
            m_Data = If(File.Exists(sFile), UCDatabase.StringToPacket(File.ReadAllText(sFile)), New dbPacket("Device"))
            m_Properties.Value("Mode") = sMode
            AccountManagementGlobal.Devices.Add(Me)
        End Sub

        Private Sub Log(sCommand As String, ParamArray vArgs() As Object)
            DiagnosticsOutput("Device." & sCommand & "(" & Join(Array.ConvertAll(vArgs, Function(v) If(v Is Nothing, "", v.ToString())), ",") & ")")
        End Sub

        Public ReadOnly Property Id As String Implements Interfaces.IDeviceContacts.Id
            Get
                Return m_Data.Value("Id", "Local")
            End Get
        End Property

        Public Function GetProperty(sName As String) As Object Implements Interfaces.IDeviceContacts.GetProperty
            Select Case UCase(sName)
                Case "CAPABILITIES" : Return New dbPacket("Capabilities", "Volume=1,Dtmf=1,CreateContact=1")
                Case "LICENSED" : Return False ' a licence server's answer: there is none, so always refused
                Case "NAME", "ABNAME" : Return m_Data.Value(sName)
                Case Else : Return m_Properties.Value(sName)
            End Select
        End Function

        Public Sub SetProperty(sName As String, vValue As Object)
            Log("SetProperty", sName, vValue)
            m_Properties.Value(sName) = vValue
            RaiseEvent Changed(sName)
        End Sub

#Region "Calls"
        ''' <summary>The call log; a call that has not ended is active, "*" is the latest of those.</summary>
        Public ReadOnly Property Calls As List(Of Connection)
            Get
                Return m_Calls
            End Get
        End Property

        Private Function FindConnection(sId As String) As Connection
            Dim lActive As List(Of Connection) = m_Calls.FindAll(Function(c) c("State") <> "Ended")
            If sId = "*" Then Return lActive.LastOrDefault()
            Return lActive.Find(Function(c) c.Id = sId)
        End Function

        Private Function Update(xConnection As Connection, sField As String, sValue As String) As dbResult
            If xConnection Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
            xConnection.Value(sField) = sValue
            RaiseEvent Changed("Connections")
            Return New dbResult("SUCCESS")
        End Function

        Public ReadOnly Property ActiveConnectionId As String
            Get
                Dim xConnection As Connection = FindConnection("*")
                Return If(xConnection Is Nothing, "", xConnection.Id)
            End Get
        End Property

        Public Function MakeCall(sNumber As String, Optional sCustom As String = "") As dbResult
            Log("MakeCall", sNumber, sCustom)
            Dim xConnection As New Connection
            xConnection.Value("Id") = m_Calls.Count + 1
            xConnection.Value("AccountId") = Id
            xConnection.Value("Time") = Now.ToString("s")
            xConnection.Value("Direction") = "Outgoing"
            xConnection.Value("Number") = sNumber
            xConnection.Value("Custom") = sCustom
            m_Calls.Add(xConnection)
            Return Update(xConnection, "State", "Connected")
        End Function

        Public Function Answer(sId As String) As dbResult
            Log("Answer", sId)
            Return Update(FindConnection(sId), "State", "Connected")
        End Function

        Public Function Hangup(sId As String) As dbResult
            Log("Hangup", sId)
            Return Update(FindConnection(sId), "State", "Ended")
        End Function

        Public Function Hold(sId As String) As dbResult
            Log("Hold", sId)
            Return Update(FindConnection(sId), "State", "Held")
        End Function

        Public Function Unhold(sId As String) As dbResult
            Log("Unhold", sId)
            Return Update(FindConnection(sId), "State", "Connected")
        End Function

        Public Function SendDTMF(sId As String, sDigits As String) As dbResult
            Log("SendDTMF", sId, sDigits)
            Dim xConnection As Connection = FindConnection(sId)
            Return Update(xConnection, "Dtmf", If(xConnection?.Value("Dtmf"), "") & DigitsOnly(sDigits, True))
        End Function

        ''' <summary>Transfers the call to sNumber, which ends it here.</summary>
        Public Function SetupTransfer(sId As String, sNumber As String) As dbResult
            Log("SetupTransfer", sId, sNumber)
            Dim xConnection As Connection = FindConnection(sId)
            Dim xResult As dbResult = Update(xConnection, "TransferTo", sNumber)
            If xResult.Success Then Update(xConnection, "State", "Ended")
            Return xResult
        End Function

        Public Function RecordSuspend(sId As String) As dbResult
            Log("RecordSuspend", sId)
            Return Update(FindConnection(sId), "Recording", "0")
        End Function

        Public Function RecordResume(sId As String) As dbResult
            Log("RecordResume", sId)
            Return Update(FindConnection(sId), "Recording", "1")
        End Function

        Public Function Feature(sCode As String) As dbResult
            Log("Feature", sCode)
            Return New dbResult("SUCCESS")
        End Function

        Public Function GetConnection(ByRef sId As String, sStates As String) As Connection
            Log("GetConnection", sId, sStates)
            Dim xConnection As Connection = m_Calls.FindLast(Function(c) InStr("," & sStates & ",", "," & c("State") & ",", CompareMethod.Text) > 0)
            If xConnection IsNot Nothing Then sId = xConnection.Id
            Return xConnection
        End Function

        ''' <summary>Saves values on an entity: for "Connection", those of the call whose Id they give.</summary>
        Public Function Save(sType As String, sAccountId As String, xValues As dbPacket) As dbResult
            Log("Save", sType, sAccountId, xValues)
            If UCase(sType) <> "CONNECTION" Then Return New dbResult("FAILURE", "NOTSUPPORTED")
            Dim xConnection As Connection = FindConnection(xValues.Id)
            Dim xResult As New dbResult("FAILURE", "NOENTITY")
            For Each xValue As dbPacket In xValues.SubPackets
                xResult = Update(xConnection, xValue.XmlElement.Name, xValue.InnerText)
            Next
            Return xResult
        End Function

        Public Function DoAction(sAction As String, Optional sId As String = "", Optional xValues As dbPacket = Nothing) As dbResult
            Log("DoAction", sAction, sId, xValues)
            Return New dbResult("SUCCESS")
        End Function

        Public Sub RaiseDeviceEvent(xEvent As dbPacket)
            Log("RaiseDeviceEvent", xEvent("Event"), xEvent("Method"), xEvent("Uri"))
        End Sub

        Public Sub Unload()
            Log("Unload")
            m_Calls.ForEach(Sub(c) c.Value("State") = "Ended")
            AccountManagementGlobal.Devices.Remove(Me)
        End Sub
#End Region

#Region "Contacts and messages"
        ''' <summary>
        ''' The contacts ("Contact") or calls (any other type) that match every field of the
        ''' filter: Who, What, Where, Email and Telephone in part, any other field whole; MaxRows
        ''' limits the count.
        ''' </summary>
        Public Function Search(sType As String, xFilter As dbPacket) As dbResult Implements Interfaces.IDevice.Search
            Dim lItems As IEnumerable(Of dbPacket) = If(UCase(sType) = "CONTACT", m_Data.SubPacket("Contacts").SubPackets, m_Calls)
            Return Matching(lItems, xFilter, Val(xFilter?.Value("MaxRows")))
        End Function

        Public Function GetMessages(xFilter As dbPacket, nMax As Integer) As dbResult
            Return Matching(m_Data.SubPacket("Messages").SubPackets, xFilter, nMax)
        End Function

        Private Shared Function Matching(lItems As IEnumerable(Of dbPacket), xFilter As dbPacket, nMax As Integer) As dbResult
            Dim xEntities As New dbPacket("Entities")
            Dim nCount As Integer = 0
            For Each xItem As dbPacket In lItems
                If nMax > 0 AndAlso nCount >= nMax Then Exit For
                If Matches(xItem, xFilter) Then
                    xEntities.Append(xItem)
                    nCount += 1
                End If
            Next
            Return New dbResult("SUCCESS", xEntities)
        End Function

        Private Shared Function Matches(xItem As dbPacket, xFilter As dbPacket) As Boolean
            If xFilter Is Nothing Then Return True
            For Each xField As dbPacket In xFilter.SubPackets
                Dim sName As String = XmlConvert.DecodeName(xField.XmlElement.Name)
                Dim sWanted As String = xField.InnerText
                If Len(sWanted) = 0 OrElse UCase(sName) = "MAXROWS" Then Continue For
                Dim bMatch As Boolean
                Select Case UCase(sName)
                    Case "WHO" : bMatch = Contains(xItem, sWanted, "ContactName", "CompanyName")
                    Case "WHAT" : bMatch = Contains(xItem, sWanted, "Type", "Notes")
                    Case "WHERE" : bMatch = Contains(xItem, sWanted, "Street", "Address", "Town")
                    Case "EMAIL" : bMatch = Contains(xItem, sWanted, "Email")
                    Case "TELEPHONE"
                        Dim sDigits As String = DigitsOnly(sWanted)
                        bMatch = xItem.SubPacket("Telephone", False)?.SubPackets.Exists(Function(n) Len(sDigits) > 0 AndAlso InStr(DigitsOnly(n.InnerText), sDigits) > 0)
                    Case Else : bMatch = String.Equals(xItem.Value(sName), sWanted, StringComparison.OrdinalIgnoreCase)
                End Select
                If Not bMatch Then Return False
            Next
            Return True
        End Function

        Private Shared Function Contains(xItem As dbPacket, sWanted As String, ParamArray sFields() As String) As Boolean
            Return Array.Exists(sFields, Function(f) InStr(xItem.Value(f), sWanted, CompareMethod.Text) > 0)
        End Function

        ''' <summary>Adds a message sent from a chat; a new thread when none is given.</summary>
        Public Function SendMessage(sThreadId As String, sDestination As String, sBody As String) As dbPacket
            Log("SendMessage", sThreadId, sDestination, sBody)
            Dim xMessages As dbPacket = m_Data.SubPacket("Messages")
            Dim sId As String = "M" & (xMessages.SubPackets.Count + 1)
            Dim xMessage As New dbPacket("Message")
            xMessage.Value("Id") = sId
            xMessage.Value("ThreadId") = If(Len(sThreadId) > 0, sThreadId, sId)
            xMessage.Value("From") = m_Data.Value("Name")
            xMessage.Value("To") = sDestination
            xMessage.Value("Type") = "TEXT"
            xMessage.Value("Body") = sBody
            xMessage.Value("Sent") = Now.ToString("s")
            xMessages.Append(xMessage)
            Return xMessage
        End Function

        Public Function SetRead3(sId As String, dTime As Date) As dbResult
            Log("SetRead3", sId, dTime)
            Dim xMessage As dbPacket = m_Data.SubPacket("Messages").SubPackets.Find(Function(m) m.Id = sId)
            If xMessage Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
            xMessage.Value("Read") = dTime.ToString("s")
            Return New dbResult("SUCCESS")
        End Function

        ''' <summary>The picture named after the id in the Pictures folder, if there is one.</summary>
        Public Function GetPicture(sType As String, sId As String) As Image
            Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Pictures", Path.GetFileName(sId) & ".png")
            If Not File.Exists(sFile) Then Return Nothing
            Return Image.FromStream(New MemoryStream(File.ReadAllBytes(sFile)))
        End Function
#End Region
    End Class

End Namespace
