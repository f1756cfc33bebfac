' Hosts a presence window that shows one of two presence-list controls, picked in the constructor
' by whether the command line contains "-OldStyling"; the other list is hidden. On load it
' restores the saved position, translates the form, applies a branding icon, and initializes the
' own-status control and the chosen list against gDevice. Actions from either list go to
' basConnect.DoAction. On close it saves the location and disposes the child controls. Each
' handler reports errors through DealError and then continues at the next statement.
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports UCClient
Imports UCClientUI.SessionStatus3
Imports UCClientUI.PresenceList3
Imports UCClientUI.Forms
Imports UCClientUI.Popups

Public Class frmPresence
    Inherits AppBarForm
    Dim Presence As UserControl
    Dim OldStyling As Boolean = False


    Public Sub New()
        InitializeComponent()

        DockOnMaximize = True
        ' InStr returns 0 when the text is absent, so any position above 0 means the switch
        ' appears somewhere in the command line, in any letter case.
        OldStyling = InStr(Command, "-OldStyling", CompareMethod.Text) > 0
        If OldStyling Then
            PresenceList3.Visible = False
            Presence = PresenceList2
        Else
            Presence = PresenceList3
            PresenceList2.Visible = False
        End If
    End Sub

    Function GetInstance() As frmPresence
        On Error GoTo ErrorHandler
        GoTo Start
ErrorHandler:
        DealError(Err.Description & "  @  frmPresence.GetInstance")
        Resume Next
Start:
        ' A Static local keeps its value between calls on the same object, so the new form is
        ' created only on the first call.
        Static instance As frmPresence = (New frmPresence())
        Return instance
    End Function

    Private Sub frmPresence_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        On Error GoTo ErrorHandler
        GoTo Start

ErrorHandler:
        DealError(Err.Description & "  @  frmPresence.FormClosed")
        Resume Next

Start:

        Me.Dock = DockStyle.None

        SaveLocation(Me)

        OwnStatus.Dispose()
        PresenceList2.Dispose()
        PresenceList3.Dispose()
    End Sub

    Public Sub InitSearch(sSearchTerm As String)
        ' Only PresenceList3 supports searching, so in old styling this call does nothing.
        If OldStyling Then Exit Sub
        PresenceList3.InitSearch(sSearchTerm)

    End Sub

    Public Sub FormLoad(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler
        GoTo Start

ErrorHandler:
        DealError(Err.Description & "  @  frmPresence.FormLoad")
        Resume Next

Start:
        RestoreLocation(Me)
        UCClientUI.UCClientUi.Translate(Me)
        Text = QT("Presence", False, "", "")

        Dim img As Drawing.Bitmap = GetBrandingImage("TrayMenu_Presence")
        If Not img Is Nothing Then
            Me.FormIcon = img
        End If
        UCClientUI.UCClientUi.Translate(Me)

        OwnStatus.Initialize(gDevice)

        PresenceList2.ExtendedSupport = True
        PresenceList3.ExtendedSupport = True

        ' Only the visible list is initialized, both with the "LAST" argument.
        If OldStyling Then
            PresenceList2.Initialize(gDevice, "LAST")
        Else
            PresenceList3.Initialize(gDevice, "LAST")
        End If


        Me.TopMost = IsTrue(GetBrandingText("PresenceTopMost", "0"))

        If InStr(Command, "-beta", CompareMethod.Text) > 0 Then
            UCClientUI.modTaskbarThumbs.ShowThumbs(Me)
        End If
    End Sub

    Private Sub PresenceList_DoAction(sAction As String, xValues As UCClient.dbPacket) Handles PresenceList2.DoAction, PresenceList3.DoAction
        On Error GoTo ErrorHandler
        GoTo Start

ErrorHandler:
        DealError(Err.Description & "  @  frmPresence.DoAction")
        Resume Next

Start:
        basConnect.DoAction(sAction, xValues)
    End Sub

    Private Sub frmPresence_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        On Error GoTo ErrorHandler
        GoTo Start

ErrorHandler:
        DealError(Err.Description & "  @  frmPresence.VisibleChanged")
        Resume Next

Start:
        If OldStyling Then
            ' Basic is true only when the stored mode is exactly "CLIENT"; a missing setting
            ' yields "" and so false. It is re-read on every visibility change.
            PresenceList2.Basic = (GetSetting(UCClientUI.UCClientUi.gDeviceMode & "\Mode", "") = "CLIENT")
        Else
            PresenceList3.Basic = (GetSetting(UCClientUI.UCClientUi.gDeviceMode & "\Mode", "") = "CLIENT")
        End If
    End Sub

End Class
