' Stand-in for the maker's UCClientUI library: the tray icon and its menu, built from the items
' that the program passes (Item and Separator as given; the other types as plain items).
Namespace UCClientUI

    Public Class TrayMenu3
        Public Event DoAction(sAction As String, xValues As dbPacket)

        Public Parent As Form
        Public PreviewCalls As Boolean
        Public SupportDtmf As Boolean
        Public SupportPackages As Boolean
        Public MasterIcon As Icon
        Public ReadOnly TrayIcon As New NotifyIcon With {.Icon = SystemIcons.Application, .ContextMenuStrip = New ContextMenuStrip}

        Public Sub New()
            AddHandler TrayIcon.DoubleClick, Sub() RaiseEvent DoAction("DoubleClick", Nothing)
        End Sub

        Public Sub Initialize(sText As String, xItems As dbPacket, oDevice As UCClient.Device)
            TrayIcon.Text = sText
            If MasterIcon IsNot Nothing Then TrayIcon.Icon = MasterIcon
            Dim oMenu As ToolStripItemCollection = TrayIcon.ContextMenuStrip.Items
            oMenu.Clear()
            For Each xItem As dbPacket In xItems.SubPackets
                Select Case UCase(xItem("Type"))
                    Case "SEPARATOR" : oMenu.Add(New ToolStripSeparator)
                    Case "ITEM" : AddItem(oMenu, xItem("Text"), xItem("Action"))
                    Case "MAKECALL" : AddItem(oMenu, QT("Make call"), "Phone()")
                    Case "RECENT" : AddItem(oMenu, QT("Recent calls"), "CallHistory()")
                    Case "PROFILE", "COMMPILOT"
                        Dim oProfile As ToolStripMenuItem = AddItem(oMenu, QT("Availability"), "")
                        For Each xState As dbPacket In Availabilities.SubPackets
                            AddItem(oProfile.DropDownItems, xState.InnerText, "SetProfile(" & xState.XmlElement.Name & ")")
                        Next
                    Case Else : AddItem(oMenu, xItem("Type"), xItem("Type") & "()")
                End Select
            Next
            TrayIcon.Visible = True
        End Sub

        Private Function AddItem(oMenu As ToolStripItemCollection, sText As String, sAction As String) As ToolStripMenuItem
            Dim oItem As New ToolStripMenuItem(sText)
            If Len(sAction) > 0 Then AddHandler oItem.Click, Sub() RaiseEvent DoAction(sAction, Nothing)
            oMenu.Add(oItem)
            Return oItem
        End Function

        ''' <summary>Called from another thread (a quit from the Contacts API), the icon is hidden on the UI thread that made it.</summary>
        Public Sub HideTrayIcon()
            If gInvokeForm IsNot Nothing AndAlso gInvokeForm.InvokeRequired Then
                gInvokeForm.Invoke(New Action(AddressOf HideTrayIcon))
            Else
                TrayIcon.Visible = False
            End If
        End Sub

        Public Sub ResetHelp(nHint As Integer)
            ' The hints are balloons that close by themselves.
        End Sub

        Public Sub ShowHint(sKey As String, sText As String)
            TrayIcon.ShowBalloonTip(5000, TrayIcon.Text, sText, ToolTipIcon.Info)
        End Sub
    End Class

End Namespace
