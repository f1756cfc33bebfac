' Stand-in for the maker's UCClientUI library: its module, with the device, the session, the
' configuration dialog and the hosts we lack (Lync, the busy light, the taskbar thumbnails,
' the sign-in service), which only write a diagnostics line or grant what is asked.
Namespace UCClientUI

    Public Module UCClientUi
        Public Device As UCClient.Device = Nothing
        Public gInvokeForm As Form = Nothing
        Public gDeviceMode As String = "Machine"
        Public gSession As New Session
        Public gTranslate As New Translation
        Public gAddressBooks As New dbPacket("AddressBooks")

        ''' <summary>The availability codes (SetProfile takes four letters) and their names.</summary>
        Public ReadOnly Availabilities As New dbPacket("Availabilities", "AVAI=Available,BUSY=Busy,AWAY=Away")

        Public Sub Initialize(sProduct As String, sMode As String, xSettings As dbPacket)
            gDeviceMode = xSettings.Value("Machine\DeviceMode", "Machine")
            Device = New UCClient.Device(sMode)
            DiagnosticsOutput("UCClientUI.Initialize(" & sProduct & "," & sMode & ")")
        End Sub

        ''' <summary>Turkish casing rules break the upper-case comparisons: use invariant ones.</summary>
        Public Sub CheckNotTurkish()
            If Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName = "tr" Then
                Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
            End If
        End Sub

        Public Sub Translate(oControl As Control)
            ' No translation: the texts stay as they are.
        End Sub

        ''' <summary>The value of sKey in "Action(K=V,K=V)" ("||" also separates).</summary>
        Public Function GetParam(sAction As String, sKey As String) As String
            Dim sParams As String = Mid(sAction, InStr(sAction & "(", "(") + 1)
            If Right(sParams, 1) = ")" Then sParams = Left(sParams, Len(sParams) - 1)
            Return New dbPacket("Params", Replace(sParams, "||", ",")).Value(sKey)
        End Function

        Public Sub SetAvailability(sState As String)
            Device.SetProperty("Availability", UCase(sState))
        End Sub

        Public Sub LyncDial(sNumber As String)
            DiagnosticsOutput("Lync is not available: LyncDial(" & sNumber & ")")
        End Sub

        Public Sub Quit()
            DiagnosticsOutput("UCClientUI.Quit")
        End Sub

        ''' <summary>Selects the item (a packet) whose Id is sId.</summary>
        Public Sub SetComboId(oCombo As ComboBox, sId As String)
            For Each xItem As dbPacket In oCombo.Items
                If xItem.Id = sId Then oCombo.SelectedItem = xItem
            Next
        End Sub

        ''' <summary>
        ''' The configuration dialog; silent saves the current values without asking. A save writes
        ''' the settings with the device entry (Devices) and answers True.
        ''' </summary>
        Public Function Configure(sCaption As String, bSilent As Boolean) As Boolean
            DiagnosticsOutput("Configuration: " & sCaption & If(bSilent, " (silent)", ""))
            Using frm As New frmConfiguration
                frm.Text = sCaption
                If Not bSilent AndAlso frm.ShowDialog() <> DialogResult.OK Then Return False
                frm.Save()
            End Using
            Return True
        End Function
    End Module

    Public Class Session
        ''' <summary>The sign-in service is a host we lack: every policy is granted.</summary>
        Public Function HasPolicy(sPolicy As String) As Boolean
            Return True
        End Function
    End Class

    Public Class Translation
        Public RightToLeft As RightToLeft = RightToLeft.No
    End Class

    Public Class Resources
        Public Shared Function GetPicture(sName As String) As Bitmap
            Return GetBrandingImage(sName)
        End Function
    End Class

    Public Module modTaskbarThumbs
        Public Sub ShowThumbs(frm As Form)
            DiagnosticsOutput("Taskbar thumbnails are Windows only: " & frm.Name)
        End Sub
    End Module

    Public Module modLync
        Public Sub SetLyncState(sPhone As String, sDnd As String)
            DiagnosticsOutput("Lync is not available: SetLyncState(" & sPhone & "," & sDnd & ")")
        End Sub
    End Module

    Public Module modBusyLight
        Public Sub SetBusyLight(sPhone As String, oColour As Object, oSound As Object, sDnd As String, sVoiceMail As String)
            DiagnosticsOutput("No busy light: SetBusyLight(" & sPhone & "," & sDnd & "," & sVoiceMail & ")")
        End Sub
    End Module

    ''' <summary>Edits the settings that the program reads.</summary>
    Public Class frmConfiguration
        Inherits Form

        Private ReadOnly cmbDeviceMode As ComboBox = AddCombo("DeviceMode", "Machine", "User")
        Private ReadOnly cmbMode As ComboBox = AddCombo("Mode", "CRM", "CLIENT")
        Private ReadOnly cmbCloseAction As ComboBox = AddCombo("CloseAction", "CLOSE", "HIDE")
        Private ReadOnly chkPreview As CheckBox = AddCheck("Preview", "Preview calls")
        Private ReadOnly chkRecordingUI As CheckBox = AddCheck("RecordingUI", "Show recording hints")

        Public Sub New()
            Dim btnSave As New Button With {.Name = "btnSave", .Text = "Save", .DialogResult = DialogResult.OK, .Location = New Point(10, 160)}
            Dim btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(100, 160)}
            Controls.AddRange({btnSave, btnCancel})
            AcceptButton = btnSave
            CancelButton = btnCancel
            ClientSize = New Size(260, 195)
            cmbDeviceMode.Text = Common.GetSetting("Machine\DeviceMode", "Machine")
            cmbMode.Text = Common.GetSetting(cmbDeviceMode.Text & "\Mode", "CRM")
            cmbCloseAction.Text = Common.GetSetting("User\Interface\CloseAction", "CLOSE")
            chkPreview.Checked = IsTrue(Common.GetSetting("User\Interface\Preview"))
            chkRecordingUI.Checked = IsTrue(Common.GetSetting("User\Recording\UI"))
        End Sub

        Private Function AddCombo(sName As String, ParamArray sItems() As String) As ComboBox
            Dim cmb As New ComboBox With {.Name = "cmb" & sName, .Location = New Point(100, 10 + 30 * Controls.Count \ 2)}
            cmb.Items.AddRange(sItems)
            Controls.AddRange({New Label With {.Text = sName, .Location = New Point(10, cmb.Top), .AutoSize = True}, cmb})
            Return cmb
        End Function

        Private Function AddCheck(sName As String, sText As String) As CheckBox
            Dim chk As New CheckBox With {.Name = "chk" & sName, .Text = sText, .AutoSize = True, .Location = New Point(10, 100 + 25 * (Controls.Count - 6))}
            Controls.Add(chk)
            Return chk
        End Function

        Public Sub Save()
            xMachineSettings.Value("DeviceMode") = cmbDeviceMode.Text
            xCombinedSettings.Value(cmbDeviceMode.Text & "\Mode") = cmbMode.Text
            xCombinedSettings.Value(cmbDeviceMode.Text & "\Devices\Device") = Device.Id
            xUserSettings.Value("Interface\CloseAction") = cmbCloseAction.Text
            xUserSettings.Value("Interface\Preview") = If(chkPreview.Checked, "1", "0")
            xUserSettings.Value("Recording\UI") = If(chkRecordingUI.Checked, "1", "0")
            SaveSettings()
        End Sub
    End Class

End Namespace
