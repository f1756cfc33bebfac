Imports System.Runtime.InteropServices

''' <summary>
''' A basic Form derived class that allows the user to
''' have full control over the behavior of an Application
''' Desktop Bar.
''' </summary>
Public Class AppBarForm
    Inherits UCClientUI.Forms.DockableForm

    ''' <summary>
    ''' The order gives the Win32 ABM_ values 0 to 10; members are cast and passed directly to
    ''' the shell.
    ''' </summary>
    Public Enum AppBarMessages
        [New]
        Remove
        QueryPos
        SetPos
        GetState
        GetTaskBarPos
        Activate
        GetAutoHideBar
        SetAutoHideBar
        WindowPosChanged
        SetState
    End Enum

    ''' <summary>
    ''' Left to Bottom match the Win32 ABE_ values 0 to 3.
    ''' </summary>
    Public Enum AppBarEdges
        Left
        Top
        Right
        Bottom
        Float = 4
    End Enum

    Friend m_Callback As UInt32
    Friend m_Maximized As Boolean = False
    Friend m_Created As Boolean = False

    Private m_UseAppMax As Boolean = False
    Private m_PreviousLoc As Point = Nothing
    Private m_PreviousSize As Size = Nothing

    ''' <summary>
    ''' Val reads only the leading number of the version string, e.g. "6.2.9200.0" gives 6.2 and
    ''' "10.0.19041.0" gives 10.
    ''' </summary>
    Public Sub New()
        On Error GoTo NewError

        ' Register a unique message for the desktop bar notifications
        m_Callback = Win32.RegisterWindowMessage(Guid.NewGuid().ToString())

        ' Only take over maximizing on Windows 8 and later
        m_UseAppMax = Val(My.Computer.Info.OSVersion) >= 6.2
        Exit Sub

' Resume Next continues after the failing statement, so construction still completes after the
' error is reported.
NewError:
        DealError(Err.Description & " @ AppBarForm.New")
        Resume Next
    End Sub

    ''' <summary>
    ''' When maximizing is taken over, maximizing the Form docks
    ''' it as a Desktop Bar on the right edge of the screen, and
    ''' minimizing or restoring it removes the Desktop Bar and
    ''' puts the Form back where it was.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim WillBeRestored As Boolean = True
        On Error GoTo WndProcError

        Select Case m_UseAppMax

            ' Without the takeover every message goes straight to the base.
            Case False
                ' Pass the message down the chain for normal processing
                MyBase.WndProc(m)
                Exit Sub

            Case True

                If m.Msg = Win32.WM_SYSCOMMAND Then

                    Dim dwStyle As UInteger = CUInt(Win32.GetWindowLong(CInt(Handle), Win32.GWL_STYLE))

                    ' The low four bits of WM_SYSCOMMAND codes are used by Windows itself and
                    ' must be masked off before comparing.
                    Select Case m.WParam.ToInt32 And &HFFF0
                        Case &HF010 ' SC_MOVE
                            ' Not passing SC_MOVE to the base is what drops the move request.
                            If m_Maximized = True Then
                                ' Returning right away from this message
                                ' is what keeps the Form from moving when
                                ' we're maximized
                                Exit Sub
                            End If

                        Case &HF020 ' SC_MINIMIZE
                            If m_Maximized = True Then

                                ' Set the window to it's normal state so
                                ' we can move it with the taskbar
                                WindowState = FormWindowState.Normal

                                ' The earlier bounds are applied before the base handles the
                                ' minimize, so the window is minimized from, and later comes
                                ' back to, its pre-dock place and size.
                                Win32.SetWindowPos(CInt(Handle), 0, m_PreviousLoc.X, m_PreviousLoc.Y, m_PreviousSize.Width, m_PreviousSize.Height, 4) ' SWP_NOZORDER

                                ' Write message to the Win32 queue for processing
                                MyBase.WndProc(m)

                                ' Everything is normal now
                                m_Maximized = False

                                ' Remove the Desktop Bar
                                AppBarMessage(AppBarMessages.Remove)

                                ' Reset
                                m_Created = False
                                Exit Sub

                            End If

                        ' Location and Size must be saved before AppBarSetPos runs, because it
                        ' reads m_PreviousSize and then moves and resizes the Form.
                        Case &HF030 ' SC_MAXIMIZE
                            ' Save values for restoring later
                            m_PreviousLoc = Location
                            m_PreviousSize = Size

                            ' Go into full screen mode
                            m_Maximized = True
                            AppBarSetPos()

                            ' Mark the window style as maximized
                            Win32.SetWindowLong(CInt(Handle), Win32.GWL_STYLE, CUInt(dwStyle Or &H1000000UL))

                            ' Write message to the Win32 queue for processing
                            MyBase.WndProc(m)
                            Exit Sub

                        Case &HF120 ' SC_RESTORE

                            ' Write message to the Win32 queue for processing
                            MyBase.WndProc(m)

                            If m_Maximized = True Then
                                ' Everything is normal now
                                m_Maximized = False

                                ' Remove the Desktop Bar
                                AppBarMessage(AppBarMessages.Remove)
                                Win32.SetWindowPos(CInt(Handle), 0, m_PreviousLoc.X, m_PreviousLoc.Y, m_PreviousSize.Width, m_PreviousSize.Height, 4) ' SWP_NOZORDER

                                ' Reset
                                m_Created = False

                                ' Clear the maximized flag from the window style
                                dwStyle = CUInt(dwStyle And Not &H1000000UL)
                                Win32.SetWindowLong(CInt(Handle), Win32.GWL_STYLE, dwStyle)
                                If Not Me.Owner Is Nothing Then
                                    ' An owner window is moved to follow this Form's restored
                                    ' position.
                                    Me.Owner.Location = Me.Location
                                End If

                            End If
                            Exit Sub
                    End Select

                End If

                If m_Maximized = True And m_Created = True Then

                    Select Case m.Msg

                        ' Registered message ids are in the 0xC000 to 0xFFFF range, so the
                        ' cast to Integer keeps the value.
                        Case CInt(m_Callback)
                            Select Case m.WParam
                                ' The shell sends ABN_POSCHANGED when the taskbar or another
                                ' desktop bar changes, so the bar must ask for its position
                                ' again.
                                Case CType(Win32.ABN_POSCHANGED, IntPtr)
                                    AppBarSetPos()
                            End Select

                        ' A desktop bar has to forward activation and position changes to the
                        ' shell with these ABM_ messages.
                        Case Win32.WM_ACTIVATE
                            AppBarMessage(Win32.ABM_ACTIVATE)

                        Case Win32.WM_WINDOWPOSCHANGED
                            AppBarMessage(Win32.ABM_WINDOWPOSCHANGED)

                        ' DefWndProc computes the real hit-test code; replacing it with 1
                        ' (HTCLIENT) stops border and caption drags from moving or sizing the
                        ' docked bar.
                        Case Win32.WM_NCHITTEST
                            DefWndProc(m)
                            If WillBeRestored Or m.Result <> CType(10, IntPtr) Then
                                m.Result = CType(1, IntPtr)
                                Exit Sub
                            End If

                    End Select

                End If

                ' Pass the message down the chain for normal processing
                MyBase.WndProc(m)
                Exit Sub

        End Select
        Exit Sub

WndProcError:
        DealError(Err.Description & " @ AppBarForm.WndProc")
        Resume Next
    End Sub

    ''' <summary>
    ''' This function tells the Win32 API that we want the
    ''' Desktop Bar to be positioned according to the values
    ''' of the supplied Form object at the right edge of
    ''' the screen.
    ''' </summary>
    ''' <returns>True => the move was successful, false => fail.</returns>
    Public Function AppBarSetPos() As Boolean
        On Error GoTo AppBarSetError
        ' Setting Location and Size below raises window-position messages that can lead back
        ' here, so a nested call returns at once while this flag is set.
        Static Changing As Boolean = False
        Dim abd As Win32.APPBARDATA
        Dim RC As Win32.Win32Rect
        Dim uRet As UInteger

        If Changing Then Exit Function
        Changing = True

        ' The bar must be registered with ABM_NEW before the shell accepts ABM_QUERYPOS or
        ' ABM_SETPOS for this window.
        If m_Created = False Then
            m_Created = True
            AppBarMessage(Win32.ABM_NEW)
        End If

        abd = New Win32.APPBARDATA()
        RC = New Win32.Win32Rect()

        ' Position the Form flush against the right edge
        ' of the screen, over the full height of the screen.
        RC.Right = SystemInformation.PrimaryMonitorSize.Width
        ' The docked width is the width saved before maximizing, e.g. a 1920-pixel-wide
        ' primary screen and a saved width of 300 give Left 1620.
        RC.Left = RC.Right - m_PreviousSize.Width

        RC.Top = 0
        RC.Bottom = SystemInformation.PrimaryMonitorSize.Height

        ' Who should the Form be docked to?
        With abd
            .cbSize = CUInt(Marshal.SizeOf(abd))
            .hWnd = Handle
            .uEdge = CUInt(Win32.ABE_RIGHT)
            .rc = RC
            Left = Left - 1 ' Move the form one pixel to the side
        End With

        ' Get size info from API
        uRet = Win32.SHAppBarMessage(Win32.ABM_QUERYPOS, abd)

        ' Got it, now set it
        With abd
            ' QUERYPOS may move the rectangle's edges to clear other desktop bars, so Left is
            ' recomputed from the adjusted Right to keep the saved width.
            .rc.Left = .rc.Right - m_PreviousSize.Width
            uRet = Win32.SHAppBarMessage(Win32.ABM_SETPOS, abd)
            RC = .rc
        End With

        Location = New Point(RC.Left, RC.Top)
        Size = New Size(RC.Right - RC.Left, RC.Bottom - RC.Top)

        Changing = False
        ' True only when the shell returned nonzero for ABM_SETPOS.
        Return (uRet <> 0)

AppBarSetError:
        DealError(Err.Description & " @ AppBarForm.AppBarSet")
        Resume Next
    End Function

    Public Sub AppBarMessage(ByVal msg As UInteger)
        On Error GoTo AppBarMessageError

        Dim ABD As Win32.APPBARDATA
        ABD = New Win32.APPBARDATA
        With ABD
            .cbSize = CUInt(Marshal.SizeOf(ABD))
            .hWnd = Handle
            .uCallbackMessage = m_Callback
            Win32.SHAppBarMessage(msg, ABD)
        End With
        If msg = AppBarMessages.Remove Then m_Created = False
        Exit Sub

AppBarMessageError:
        DealError(Err.Description & " @ AppBarForm.AppBarMessage")
        Resume Next
    End Sub

End Class
