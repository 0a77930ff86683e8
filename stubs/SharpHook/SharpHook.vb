' Stand-in for the SharpHook global input hook, which the package registry here does not serve.
' It holds only the members mouse-spotlight calls, and does their work on Windows with low-level
' keyboard and mouse hooks (user32).
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Threading
Imports SharpHook.Native

Namespace Native

    ''' <summary>
    ''' A key's scan code, plus &amp;HE00 for an extended key and &amp;HEE00 for a numpad navigation key.
    ''' </summary>
    Public Enum KeyCode As UShort
        VcLeftAlt = &H38
    End Enum

    Public Enum MouseButton As UShort
        Button1 = 1
        Button2 = 2
    End Enum

End Namespace

Public Structure KeyboardData
    Public KeyCode As KeyCode
End Structure

Public Structure MouseData
    Public Button As MouseButton
End Structure

Public Class KeyboardHookEventArgs
    Inherits EventArgs
    Public ReadOnly Data As KeyboardData
    Public Sub New(CODE As KeyCode)
        Data.KeyCode = CODE
    End Sub
End Class

Public Class MouseHookEventArgs
    Inherits EventArgs
    Public ReadOnly Data As MouseData
    Public Sub New(BUTTON As MouseButton)
        Data.Button = BUTTON
    End Sub
End Class

Public Class TaskPoolGlobalHook

    Public Event KeyPressed As EventHandler(Of KeyboardHookEventArgs)
    Public Event KeyReleased As EventHandler(Of KeyboardHookEventArgs)
    Public Event MouseReleased As EventHandler(Of MouseHookEventArgs)

    Private Delegate Function HookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

    <StructLayout(LayoutKind.Sequential)> Private Structure KBDLLHOOKSTRUCT
        Public vkCode As UInteger
        Public scanCode As UInteger
        Public flags As UInteger
        Public time As UInteger
        Public dwExtraInfo As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> Private Structure MSG
        Public hwnd As IntPtr
        Public message As UInteger
        Public wParam As IntPtr
        Public lParam As IntPtr
        Public time As UInteger
        Public ptX As Integer
        Public ptY As Integer
    End Structure

    <DllImport("user32.dll", SetLastError:=True)> Private Shared Function SetWindowsHookEx(idHook As Integer, lpfn As HookProc, hMod As IntPtr, dwThreadId As UInteger) As IntPtr
    End Function
    <DllImport("user32.dll")> Private Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll")> Private Shared Function GetMessage(ByRef lpMsg As MSG, hWnd As IntPtr, wMsgFilterMin As UInteger, wMsgFilterMax As UInteger) As Integer
    End Function
    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)> Private Shared Function GetModuleHandle(lpModuleName As String) As IntPtr
    End Function

    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WH_MOUSE_LL As Integer = 14
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_RBUTTONUP As Integer = &H205
    Private Const LLKHF_EXTENDED As UInteger = &H1
    ''' <summary>
    ''' PgUp, PgDn, End, Home, the arrows, Insert and Delete: sent without the extended flag they
    ''' come from the numpad with NumLock off.
    ''' </summary>
    Private Shared ReadOnly NAVIGATION_KEYS As UInteger() = {&H21, &H22, &H23, &H24, &H25, &H26, &H27, &H28, &H2D, &H2E}

    ' Kept in fields so the garbage collector does not free the delegates Windows calls.
    Private ReadOnly KEYBOARD_PROC As HookProc = AddressOf KEYBOARD_CALLBACK
    Private ReadOnly MOUSE_PROC As HookProc = AddressOf MOUSE_CALLBACK
    ' The hook procedures only queue the events; one thread raises them, in order.
    Private ReadOnly EVENT_QUEUE As New BlockingCollection(Of Action)

    ''' <summary>
    ''' Starts background threads, so they end with the process: one installs the hooks and pumps
    ''' messages, one raises the events. The task fails if a hook can't be installed.
    ''' </summary>
    Public Function RunAsync() As Task
        Dim DONE As New TaskCompletionSource(Of Boolean)
        Dim RAISER As New Thread(Sub()
                                     For Each RAISE_ONE In EVENT_QUEUE.GetConsumingEnumerable()
                                         RAISE_ONE()
                                     Next
                                 End Sub) With {.IsBackground = True}
        Dim PUMP As New Thread(Sub()
                                   Dim MODULE_HANDLE As IntPtr = GetModuleHandle(Nothing)
                                   If SetWindowsHookEx(WH_KEYBOARD_LL, KEYBOARD_PROC, MODULE_HANDLE, 0) = IntPtr.Zero OrElse
                                      SetWindowsHookEx(WH_MOUSE_LL, MOUSE_PROC, MODULE_HANDLE, 0) = IntPtr.Zero Then
                                       DONE.SetException(New ComponentModel.Win32Exception(Marshal.GetLastWin32Error()))
                                       Return
                                   End If
                                   Dim MESSAGE As MSG
                                   While GetMessage(MESSAGE, IntPtr.Zero, 0, 0) > 0
                                   End While
                                   DONE.SetResult(True)
                               End Sub) With {.IsBackground = True}
        RAISER.Start()
        PUMP.Start()
        Return DONE.Task
    End Function

    Private Function KEYBOARD_CALLBACK(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If nCode >= 0 Then
            Dim KEY As KBDLLHOOKSTRUCT = Marshal.PtrToStructure(Of KBDLLHOOKSTRUCT)(lParam)
            Dim CODE As UInteger = KEY.scanCode
            If (KEY.flags And LLKHF_EXTENDED) <> 0 Then
                CODE += &HE00UI
            ElseIf NAVIGATION_KEYS.Contains(KEY.vkCode) Then
                CODE += &HEE00UI
            End If
            Dim ARGS As New KeyboardHookEventArgs(CType(CODE, KeyCode))
            Select Case wParam.ToInt32()
                Case WM_KEYDOWN, WM_SYSKEYDOWN
                    EVENT_QUEUE.Add(Sub() RaiseEvent KeyPressed(Me, ARGS))
                Case WM_KEYUP, WM_SYSKEYUP
                    EVENT_QUEUE.Add(Sub() RaiseEvent KeyReleased(Me, ARGS))
            End Select
        End If
        Return CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam)
    End Function

    Private Function MOUSE_CALLBACK(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If nCode >= 0 Then
            Select Case wParam.ToInt32()
                Case WM_LBUTTONUP
                    EVENT_QUEUE.Add(Sub() RaiseEvent MouseReleased(Me, New MouseHookEventArgs(MouseButton.Button1)))
                Case WM_RBUTTONUP
                    EVENT_QUEUE.Add(Sub() RaiseEvent MouseReleased(Me, New MouseHookEventArgs(MouseButton.Button2)))
            End Select
        End If
        Return CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam)
    End Function

End Class
