' Exposes a remotable contacts API whose public methods take plain strings and return dbResult
' XML. Each call checks the licence, then either answers from the default device or a chosen
' device, or hands UI work to the splash form's thread with BeginInvoke. Events flow the other
' way: PostEvent stores one pending packet and signals gwhEvent, and GetEvent hands it out once
' and resets the signal. KeepAlive loops while watching a named wait handle built from Id, and
' both it and Quit end by running the "Quit" action through basConnect.
Imports UCClient
Imports UCClientUI
Imports UCClient.Interfaces

''' <summary>
''' Inheriting MarshalByRefObject lets callers in another application domain hold a proxy to this
''' object, so calls reach it with string arguments and return string results.
''' </summary>
<System.Serializable()> Public Class Contacts
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Negative codes carried inside FAILURE results; of these, only NoLicense is produced by the
    ''' code here.
    ''' </summary>
    Public Enum ErrorCode
        NotStarted = -1
        NotAttached = -2
        InsufficientSpace = -3
        NoLicense = -4
        Generic = -99
    End Enum

    ''' <summary>
    ''' Chooses the image GetPicture asks for: Crm16 maps to "Icon16", Crm32 to "Icon32" and Contact
    ''' to "Photo".
    ''' </summary>
    Public Enum PictureType
        Crm16 = 1
        Crm32 = 2
        Contact = 3
    End Enum

    ''' <summary>
    ''' Numeric value that PostEvent writes into the "Event" field of each packet.
    ''' </summary>
    Public Enum EventType
        Connect = 1
        Search = 2
        DoAction = 3
        ConfigurationChanged = 4
        MakeCall = 5
        OutOfService = 6
    End Enum

    ''' <summary>
    ''' Shared with KeepAlive, which looks for the wait handle named "T-" followed by this value.
    ''' </summary>
    Public Shared Id As String
    ''' <summary>
    ''' Cached licence flag. Once it is True it stays True; while it is False, each licensed method
    ''' asks the device again.
    ''' </summary>
    Dim m_Licensed As Boolean = False
    Public Delegate Sub Callback_Delegate(iEvent As Integer, iAsyncRef As Integer, xEvent As String)
    ''' <summary>
    ''' Set by Quit and read by KeepAlive. Because it is shared, one Quit ends the keep-alive loop
    ''' for every instance.
    ''' </summary>
    Private Shared m_Quit As Boolean = False

    ''' <summary>
    ''' Takes the licence state from the default device. If no device is attached yet, the flag
    ''' stays False and the licensed methods check again on their next call.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrorHandler

        Common.DiagnosticsOutput(">::New")
        m_Licensed = False
        If gDevice?.GetProperty("Licensed") Then
            m_Licensed = True
        End If

Done:
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.New")
        Resume Done
    End Sub

    ''' <summary>
    ''' Sets the shared quit flag so KeepAlive's loop ends. It then runs the "Quit" action on a
    ''' thread-pool thread, so this call returns SUCCESS at once. Errors are logged and still
    ''' answered with SUCCESS.
    ''' </summary>
    Public Function Quit() As String
        On Error GoTo ErrorHandler

        Common.DiagnosticsOutput(">::Quit")
        m_Quit = True

        Threading.ThreadPool.QueueUserWorkItem(AddressOf Quit_Async)

Done:
        Return New dbResult("SUCCESS").OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.Quit")
        Resume Done
    End Function

    Private Shared Sub Quit_Async(state As Object)
        On Error GoTo ErrorHandler

        Common.DiagnosticsOutput(">::Quit_Async")
        basConnect.DoAction("Quit", Nothing)

Done:
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.Quit_Async")
        Resume Done
    End Sub

    ''' <summary>
    ''' Packs the caption and marshals the configuration work onto the splash form's thread. The
    ''' SUCCESS reply only means the work was queued, not that it has finished.
    ''' </summary>
    Public Function Configure(sCaption As String) As String
        On Error GoTo ErrorHandler

        Dim xConfig As New dbPacket
        xConfig.Value("Caption") = sCaption

        gfrmSplash.BeginInvoke(New Delegate_Async_Configure(AddressOf Async_Configure), xConfig)

Done:
        Return New dbResult("SUCCESS").OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.Configure")
        Resume Done
    End Function

    Private Delegate Sub Delegate_Async_AddressBook(xConfig As dbPacket)
    ''' <summary>
    ''' Checks the licence, then builds a packet holding the caption and the parsed filter. It
    ''' queues Async_AddressBook on the splash form's thread and answers SUCCESS before the window
    ''' is shown.
    ''' </summary>
    Public Function AddressBook(sCaption As String, sFilter As String) As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        Dim xConfig As New dbPacket
        xConfig.Value("Caption") = sCaption

        Dim xFilter = UCDatabase.StringToPacket(sFilter)
        xConfig.SubPacket("Filter") = xFilter
        ' A filter whose inner text is exactly "25" is removed, so Async_AddressBook receives no
        ' Filter sub-packet in that case.
        If xFilter.InnerText = "25" Then
            xConfig.Remove("Filter")
        End If

        gfrmSplash.BeginInvoke(New Delegate_Async_AddressBook(AddressOf Async_AddressBook), xConfig)

Done:
        Return New dbResult("SUCCESS").OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.AddressBook")
        Resume Done
    End Function

    ''' <summary>
    ''' Runs on the UI thread. It restores a minimised window, sets the title, prefills the search
    ''' box from Filter\Telephone, brings the form forward and then starts the results list with the
    ''' filter.
    ''' </summary>
    Private Sub Async_AddressBook(xConfig As dbPacket)
        On Error GoTo ErrorHandler

        If frmAB.WindowState = FormWindowState.Minimized Then
            frmAB.WindowState = FormWindowState.Normal
        End If
        frmAB.Text = xConfig.Value("Caption", frmAB.Text)
        frmAB.txtWho.Text = xConfig.Value("Filter\Telephone", "")
        frmAB.Show()
        frmAB.Focus()

        Dim xFilter As New dbFilter(xConfig.SubPacket("Filter"))
        frmAB.ABResults.Initialize(Nothing, xFilter)

Done:
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.Async_AddressBook")
        Resume Done
    End Sub

    ''' <summary>
    ''' Builds one AddressBook entry, with Id and Name, under AddressBooks for each IDeviceContacts
    ''' account that AccountManagement yields. When there are no accounts, the reply is SUCCESS with
    ''' no entries.
    ''' </summary>
    Public Function GetAddressBooks() As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        Dim xResult = New dbResult("SUCCESS")
        Dim xBooks = xResult.Packet.SubPacket("AddressBooks")

        For Each xAB As IDeviceContacts In New AccountManagement("IDeviceContacts")
            Dim xBook = New dbPacket("AddressBook")
            xBook.Value("Id") = xAB.Id
            xBook.Value("Name") = xAB.GetProperty("Name")
            xBooks.Append(xBook)
        Next

Done:
        Return xResult.OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.GetAddressBooks")
        Resume Done
    End Function

    ''' <summary>
    ''' An empty id searches the default device. A non-empty id that does not resolve to a device
    ''' gives FAILURE with NOTAVAILABLE, and so does a missing default device. After an error is
    ''' logged, the function returns Nothing.
    ''' </summary>
    Public Function Search(sAddressBookId As String, sFilter As String) As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        ' sFilter is XML
        Dim xFilter As dbPacket = UCDatabase.StringToPacket(sFilter)

        Dim xDevice As IDevice = Nothing      ' use default device if not specified
        If Len(sAddressBookId) > 0 Then
            xDevice = AccountManagementGlobal.GetDevice(sAddressBookId)
        Else
            xDevice = gDevice
        End If
        If xDevice Is Nothing Then
            Return New dbResult("FAILURE", "NOTAVAILABLE").OuterXml
        End If

        ' The device runs the search and builds the reply; its dbResult is returned as XML without
        ' change.
        Dim xResult As dbResult = xDevice.Search("Contact", xFilter)

        Return xResult.OuterXml

Done:
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.Search")
        Resume Done
    End Function

    ''' <summary>
    ''' Returns the image as a Base64 PNG string. It returns an empty string when iType is not a
    ''' PictureType value or the device has no image. For example, iType 2 asks the default device
    ''' for "Icon32" of sId.
    ''' </summary>
    Public Function GetPicture(iType As Integer, sId As String) As String
        On Error GoTo ErrorHandler

        Dim xImage As Image = Nothing
        If iType = PictureType.Crm16 Then
            xImage = gDevice.GetPicture("Icon16", sId)
        ElseIf iType = PictureType.Crm32 Then
            xImage = gDevice.GetPicture("Icon32", sId)
        ElseIf iType = PictureType.Contact Then
            xImage = gDevice.GetPicture("Photo", sId)
        End If
        If xImage Is Nothing Then
            Return ""
        End If

        ' Saving through a MemoryStream as PNG gives callers one format, whatever image type the
        ' device returned.
        Dim ms As New IO.MemoryStream()
        xImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim byteImage As Byte() = ms.ToArray()
        Return Convert.ToBase64String(byteImage)

Done:
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.GetPicture")
        Resume Done
    End Function
    ''' <summary>
    ''' Ignores the contact id and offers exactly one action, ShowContact, whose display text is
    ''' passed through QT.
    ''' </summary>
    Public Function GetActions(sContactId As String) As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        Dim xResult As New dbPacket("Result")
        Dim xActions As dbPacket = xResult.SubPacket("Actions")
        Dim xAction As dbPacket = xActions.SubPacket("Action")
        xAction.Value("Id") = "ShowContact"
        xAction.Value("Text") = QT("Show Contact")

        Return New dbResult("SUCCESS", xResult).OuterXml
Done:
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.GetActions")
        Resume Done
    End Function

    ''' <summary>
    ''' Parses the optional values into a packet and lets the default device run the action for the
    ''' contact. The device's result is returned unchanged.
    ''' </summary>
    Public Function DoAction(sAction As String, sContactId As String, sOptionalValues As String) As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        Dim xValues As dbPacket = UCDatabase.StringToPacket(sOptionalValues)
        Dim xResult As dbResult = gDevice.DoAction(sAction, sContactId, xValues)

        Return xResult.OuterXml

Done:
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.DoAction")
        Resume Done
    End Function

    ''' <summary>
    ''' Each flag is an Integer read as a Boolean, so any non-zero value counts as on: bOnCall 1
    ''' sends OFFHOOK and 0 sends ONHOOK. The call and do-not-disturb states go to both the Lync and
    ''' busy-light modules, while voicemail reaches only the busy light.
    ''' </summary>
    Public Function SetState(bOnCall As Integer, bDnd As Integer, bVM As Integer) As String
        On Error GoTo ErrorHandler

        If Not m_Licensed Then
            m_Licensed = gDevice?.GetProperty("Licensed")
        End If
        If Not m_Licensed Then
            Return New dbResult("FAILURE", ErrorCode.NoLicense).OuterXml
        End If

        modLync.SetLyncState(IIf(bOnCall, "OFFHOOK", "ONHOOK"), IIf(bDnd, "ON", "OFF"))
        modBusyLight.SetBusyLight(IIf(bOnCall, "OFFHOOK", "ONHOOK"), Nothing, Nothing, IIf(bDnd, "ON", "OFF"), IIf(bVM, "ON", "OFF"))

Done:
        Return New dbResult("SUCCESS").OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.AddressBook")
        Resume Done
    End Function

    ''' <summary>
    ''' Holds a single pending event. The packet is stamped with its type and cloned, so later
    ''' changes by the caller do not reach the reader, and it replaces any event GetEvent has not
    ''' yet collected. A Nothing packet is ignored.
    ''' </summary>
    Friend Shared Sub PostEvent(iEvent As EventType, xEvent As dbPacket)
        On Error GoTo ErrorHandler

        If xEvent Is Nothing Then GoTo Done
        xEvent.Value("Event") = CInt(iEvent)
        xNextEvent = xEvent.Clone
        If gwhEvent IsNot Nothing Then
            gwhEvent.Set()
        End If

Done:
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.PostEvent")
        Resume Done
    End Sub

    ''' <summary>
    ''' Single slot shared by PostEvent and GetEvent; Nothing means no event is waiting.
    ''' </summary>
    Private Shared xNextEvent As dbPacket = Nothing
    ''' <summary>
    ''' Hands out the pending event once and clears the slot, so a second call returns FAILURE with
    ''' NODATA. The wait handle is reset on every call, even when no event was waiting.
    ''' </summary>
    Public Function [GetEvent]() As String
        On Error GoTo ErrorHandler

        Dim xReturn As dbResult = Nothing
        If xNextEvent IsNot Nothing Then
            xReturn = New dbResult("SUCCESS", xNextEvent)
            xNextEvent = Nothing
        End If

        gwhEvent.Reset()
        If xReturn Is Nothing Then
            xReturn = New dbResult("FAILURE", "NODATA")
        End If

        Common.DiagnosticsOutput(">::GetEvent:" & xReturn.OuterXml)
Done:
        Return xReturn.OuterXml
        Exit Function

ErrorHandler:
        Common.DealError(Err.Description & "  @  Integrator.Contacts.DoAction")
        Resume Done
    End Function

    ''' <summary>
    ''' Every 2.5 seconds, checks that the named handle still exists. When the handle cannot be
    ''' opened, or Quit has set m_Quit, it leaves the loop and runs the Quit action itself.
    ''' </summary>
    Public Shared Sub KeepAlive(state As Object)
        ' keep alive while object is being used in media foundation
        On Error GoTo ErrorHandler

        Do While Not m_Quit
            If m_Quit Then
                Common.DiagnosticsOutput(">::KeepAlive-Quit1")
                Exit Sub
            End If

            Dim wh As Threading.EventWaitHandle = Nothing
            ' OpenExisting throws when no handle has that name. Resuming next leaves wh as
            ' Nothing, which the check below treats as the signal to exit.
            On Error Resume Next
            wh = Threading.EventWaitHandle.OpenExisting("T-" & Id)
            On Error GoTo ErrorHandler
            If wh Is Nothing Then
                Common.DiagnosticsOutput(">::KeepAlive-Exit")
                GoTo Done
            End If
            ' Only existence matters, so the handle is closed straight away rather than held open.
            wh.Close()

            System.Threading.Thread.Sleep(2500)
        Loop

Done:
        Common.DiagnosticsOutput(">::KeepAlive-Quit2")
        Quit_Async(Nothing)
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ ClientApp.KeepAlive")
        Resume Done

    End Sub

End Class
