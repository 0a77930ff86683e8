' Keeps a topmost, click-through overlay window on the mouse pointer and draws one of several
' highlight styles around it, including colored shapes, a screen magnifier and a crosshair. Loaded
' takes its settings from the command line or from a semicolon-separated config.ini in the roaming
' application-data folder and applies them through the SET_ methods. It may also start a SharpHook
' global hook, then enters SET_MOUSE_POS, an endless loop that moves the window and re-runs the
' SET_ methods on every tick. Each SET_ method compares a GLOBAL_ field with its _HISTORY twin, so
' the UI update and config rewrite happen only on change. Style 99 instead plays one short pulse
' at the pointer and exits.
Imports System.Media
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.FileIO
Imports SharpHook.Native
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Interop
Imports System.Security.Principal
Imports SharpHook

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Loaded seeds these with 999 and 888 so no chord in KEYBOARD_HOOK can match before real key
    ''' events arrive; after that A only ever holds Left Alt's code or -999.
    ''' </summary>
    Public MULTI_KEY_A As Integer
    Public MULTI_KEY_B As Integer
    ''' <summary>
    ''' Receive the "Key: ..." text built by the update actions below; they are typed Object and
    ''' hold strings.
    ''' </summary>
    Public MY_KEY_CODE As Object
    Public MY_MOUSE_CODE As Object
    ''' <summary>
    ''' Runs through Dispatcher.Invoke so the write happens on the UI thread; Skip(2) drops the
    ''' first two characters of the enum name, so VcLeftAlt becomes "Key: LeftAlt".
    ''' </summary>
    Private ReadOnly updateKeyPressed As Action = Sub()
                                     MY_KEY_CODE = String.Format("Key: {0}", String.Concat(LastKey.ToString().Skip(2)))
                                 End Sub
    ''' <summary>
    ''' Same text as the pressed action, run after a key release.
    ''' </summary>
    Private ReadOnly updateKeyReleased As Action = Sub()
                                      MY_KEY_CODE = String.Format("Key: {0}", String.Concat(LastKey.ToString().Skip(2)))
                                  End Sub
    ''' <summary>
    ''' Applies the same two-character trim to the name of the last released mouse button.
    ''' </summary>
    Private ReadOnly updateMouse As Action = Sub()
                                      MY_MOUSE_CODE = String.Format("Key: {0}", String.Concat(LastClick.ToString().Skip(2)))
                                  End Sub
    ''' <summary>
    ''' Extended-style bit that makes the window ignore mouse input, so clicks reach whatever lies
    ''' beneath the overlay; GWL_EXSTYLE selects the extended-style word for Get/SetWindowLong.
    ''' </summary>
    Private Const WS_EX_TRANSPARENT As Integer = &H20
    Private Const GWL_EXSTYLE As Integer = (-20)
    ''' <summary>
    ''' SetWindowPos flags used to change only the z-order: keep the current size and position and
    ''' show the window.
    ''' </summary>
    Private Const SWP_NOSIZE As UInt32 = &H1
    Private Const SWP_NOMOVE As UInt32 = &H2
    Private Const SWP_SHOWWINDOW As UInt32 = &H40
    Private Shared originalCursor As IntPtr
    ''' <summary>
    ''' Handle to the invisible cursor loaded by HIDE_CURSOR; SHOW_CURSOR destroys it, and it is
    ''' still zero if the cursor was never hidden.
    ''' </summary>
    Private Shared cursorHandle As IntPtr
    ''' <summary>
    ''' True while the four system cursor slots hold the invisible cursor; SWITCH_CURSOR reads it to
    ''' decide which way to toggle.
    ''' </summary>
    Public MOUSE_HIDE_CHANGE As Boolean = False
    ''' <summary>
    ''' Declared with bound 32, so indices 0 to 32 exist; SET_COLOR_MATRIX fills only 1 to 32, which
    ''' makes 1 to 32 the valid range for GLOBAL_COLOR_KEY.
    ''' </summary>
    Public COLOR_ARRAY(32) As Object
    ''' <summary>
    ''' Each GLOBAL_ setting has a _HISTORY field holding the value last pushed to the UI. Loaded
    ''' sets most histories to -999 so the first SET_ call always applies.
    ''' </summary>
    Public GLOBAL_COLOR_KEY As Integer
    Public GLOBAL_COLOR_KEY_HISTORY As Integer
    Public GLOBAL_STYLE As Integer
    Public GLOBAL_STYLE_HISTORY As Integer
    Public GLOBAL_OPACITY As Integer
    Public GLOBAL_OPACITY_HISTORY As Integer
    Public GLOBAL_CLICKFX As Integer
    ''' <summary>
    ''' Unlike the other histories this one is never seeded, so it starts at 0 and an initial click
    ''' effect of 0 writes no config.
    ''' </summary>
    Public GLOBAL_CLICKFX_HISTORY As Integer
    ''' <summary>
    ''' 1 installs the keyboard hook at startup and 0 leaves it out; it is otherwise only written
    ''' back to the config.
    ''' </summary>
    Public GLOBAL_HOTKEY As Integer
    ''' <summary>
    ''' Magnification factor used by style 4 only; cycling keeps it between 1.5 and 10 in steps of
    ''' 0.5.
    ''' </summary>
    Public GLOBAL_ZOOM As Double
    Public GLOBAL_ZOOM_HISTORY As Double
    Public PUBLIC_CONFIG_PATH As String
    Public PUBLIC_CONFIG_FILE As String
    ''' <summary>
    ''' Array of "KEY=value" strings, either split from config.ini by GET_LOCAL_CONFIG or rebuilt by
    ''' WRITE_LOCAL_CONFIG.
    ''' </summary>
    Public PUBLIC_CONFIG As Object
    ''' <summary>
    ''' Tick counters for the color wheel and the info label. SET_ methods reset them to 0 on a
    ''' change, and the loop hides the element when a counter reaches exactly 100.
    ''' </summary>
    Public COLOR_WHEEL_DELAY As Integer
    Public INFO_LABEL_DELAY As Integer
    ''' <summary>
    ''' True while Loaded applies the initial settings; it stops the color wheel and info label from
    ''' popping up for those first calls.
    ''' </summary>
    Public FIRST_RUN As Boolean
    Public INPUT_SHORTCUTS As Boolean
    ''' <summary>
    ''' Raised by the mouse hook for Button1 or Button2 and by the click-effect chord;
    ''' SHOW_CLICK_ANIMATION consumes and clears it.
    ''' </summary>
    Public PLAY_CLICK As Boolean
    ''' <summary>
    ''' Upper bound for style validation and cycling; style 99 is handled separately and sits
    ''' outside this cycle.
    ''' </summary>
    Public MAX_STYLES As Integer
    Public winHandle As IntPtr
    Private Shared _x As Integer
    Private Shared _y As Integer
    ''' <summary>
    ''' Created only when hotkeys or the click effect are enabled at startup; its callbacks run on
    ''' pool threads, not on the UI thread.
    ''' </summary>
    Private hook As TaskPoolGlobalHook
    Private LastKey As KeyCode
    Private LastClick As MouseButton

    <DllImport("user32.dll", EntryPoint:="GetWindowLong")> Private Shared Function GetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="SetWindowLong")> Private Shared Function SetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer, ByVal newStyle As Integer) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="SetWindowPos")> Private Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, uFlags As UInt32) As Boolean
    End Function
    ''' <summary>
    ''' Fills POINT with the pointer position in physical screen pixels, before any DPI scaling.
    ''' </summary>
    Private Declare Function GetCursorPos Lib "user32" (<Out()> ByRef lpPoint As POINT) As Boolean
    Public Declare Function ReleaseDC Lib "user32" (ByVal hWnd As Long, ByVal hDC As Long) As Long
    Public Declare Function GetDC Lib "user32" (ByVal hWnd As Long) As Long
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Long, ByVal nIndex As Long) As Long
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' Cursor APIs used to swap the four system cursor slots between the invisible cursor and the
    ''' stock ones.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> Private Shared Function LoadCursorFromFile(ByVal lpFileName As String) As IntPtr
    End Function
    <DllImport("user32.dll")> Private Shared Function SetSystemCursor(ByVal hcur As IntPtr, ByVal id As UInt32) As Boolean
    End Function
    <DllImport("user32.dll")> Private Shared Function LoadCursor(ByVal hInstance As IntPtr, ByVal lpCursorName As UInt32) As IntPtr
    End Function
    <DllImport("user32.dll", SetLastError:=True)> Private Shared Function DestroyCursor(ByVal handle As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> Private Shared Function SystemParametersInfo(ByVal uiAction As UInt32, ByVal uiParam As UInt32, ByVal pvParam As String, ByVal fWinIni As UInt32) As Integer
    End Function
    ''' <summary>
    ''' Passing -1 as the insert-after window places this window above all non-topmost windows.
    ''' </summary>
    Private Shared ReadOnly HWND_TOPMOST As IntPtr = New IntPtr(-1)
    ''' <summary>
    ''' Slot ids for SetSystemCursor; LoadCursor with a null instance and the same id loads the
    ''' stock cursor for that slot.
    ''' </summary>
    Private Shared OCR_NORMAL As UInt32 = 32512
    Private Shared OCR_IBEAM As UInt32 = 32513
    Private Shared OCR_CROSS As UInt32 = 32515
    Private Shared OCR_HAND As UInt32 = 32649

    ''' <summary>
    ''' Converts physical pixels to WPF's 96-per-inch units, e.g. 1920 pixels at DPI 144 gives 1920
    ''' * 96 / 144 = 1280.
    ''' </summary>
    Public Shared Function ConvertPixelsToDIPixels(ByVal pixels As Integer, ByVal DPI As Integer) As Double
        Return pixels * 96 / DPI
    End Function
    ''' <summary>
    ''' ORs the transparent bit into the existing extended style, so the other style bits set by WPF
    ''' are kept.
    ''' </summary>
    Public Shared Sub SetWindowExTransparent(ByVal hwnd As IntPtr)
        Dim exStyle As Integer = GetWindowLong(hwnd, GWL_EXSTYLE)
        SetWindowLong(hwnd, GWL_EXSTYLE, exStyle Or WS_EX_TRANSPARENT)
    End Sub
    ''' <summary>
    ''' Hides every style element so nothing shows until SET_STYLE picks one.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        TYPE1.Visibility = Visibility.Hidden
        TYPE2.Visibility = Visibility.Hidden
        TYPE3.Visibility = Visibility.Hidden
        TYPE4_BORDER.Visibility = Visibility.Hidden
        TYPE4_MAGNIFIER.Visibility = Visibility.Hidden
        TYPE5_CROSSHAIR.Visibility = Visibility.Hidden
        TYPE99.Visibility = Visibility.Hidden
        ' A first argument of FIRSTBOOT closes the app at once; with no arguments, the index 1
        ' lookup throws, and the empty Catch ignores it.
        Try
            If Environment.GetCommandLineArgs()(1) = "FIRSTBOOT" Then
                Application.Current.Shutdown()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Startup order matters: the handle is needed for SetWindowPos, the config path must exist
    ''' before WELCOME_SCREEN checks for the file, and the histories and color table must be set
    ''' before the first SET_ call.
    ''' </summary>
    Private Async Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        winHandle = New WindowInteropHelper(Me).Handle
        ' Restores the stock cursors first, in case an earlier run ended while they were hidden.
        SHOW_CURSOR()
        MyBase.OnSourceInitialized(e)
        SetWindowExTransparent(New WindowInteropHelper(Me).Handle)
        PUBLIC_CONFIG_PATH = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mousespotlight"
        PUBLIC_CONFIG_FILE = PUBLIC_CONFIG_PATH + "\config.ini"
        WRITE_CONFIG_FOLDER(PUBLIC_CONFIG_PATH)
        Version.ENVIRONMENT_CARE_INFOS()
        ' Shows the welcome dialog only when config.ini is absent; the first SET_ call that
        ' changes a value then writes it.
        WELCOME_SCREEN()
        GLOBAL_COLOR_KEY_HISTORY = -999
        GLOBAL_STYLE_HISTORY = -999
        GLOBAL_OPACITY_HISTORY = -999
        GLOBAL_ZOOM_HISTORY = -999
        CLICK_ANIMATION.Opacity = 0
        MULTI_KEY_A = 999
        MULTI_KEY_B = 888
        MAX_STYLES = 5
        FIRST_RUN = True
        CORE.SHOW_INFO = False
        PLAY_CLICK = False
        INFO_BLOCK.Visibility = Visibility.Hidden
        ' Must run before SET_COLOR_CODE, which builds every brush from COLOR_ARRAY.
        SET_COLOR_MATRIX()
        HIDE_COLOR_WHEEL()
        Try
            ' Defaults used when neither the config nor the arguments override them: style 1,
            ' color 27, opacity 50, hotkeys on, click effect off, zoom 2.0.
            Dim SET_CSTYLE As Integer = 1
            Dim SET_CCOLOR As Integer = 27
            Dim SET_COPACITY As Integer = 50
            Dim SET_CHOTKEY As Integer = 1
            Dim SET_CCLICKFX As Integer = 0
            Dim SET_CZOOM As Double = 2.0
            GLOBAL_HOTKEY = SET_CHOTKEY
            GLOBAL_ZOOM = SET_CZOOM
            Dim ARGS As String() = Environment.GetCommandLineArgs()
            ' UBound 0 means the only entry is the program path, so the config file is read; any
            ' user argument skips the file entirely.
            If UBound(ARGS) = 0 Then
                ' A one-element array keeps UBound at 0 when GET_LOCAL_CONFIG finds no file or
                ' fails, so the loop is skipped and the defaults stand.
                ReDim PUBLIC_CONFIG(0)
                GET_LOCAL_CONFIG()
                If UBound(PUBLIC_CONFIG) <> 0 Then
                    For j As Integer = 0 To UBound(PUBLIC_CONFIG)
                        ' InStr returns a position, and any nonzero value counts as True. The key
                        ' text is stripped and the rest is converted implicitly, so "OPACITY=70"
                        ' gives 70. A non-numeric value throws and ends in the Catch below; for
                        ' repeated keys the last one wins.
                        If InStr(PUBLIC_CONFIG(j), "STYLE=") Then
                            SET_CSTYLE = Replace((PUBLIC_CONFIG(j)), "STYLE=", "")
                        End If
                        If InStr(PUBLIC_CONFIG(j), "COLOR=") Then
                            SET_CCOLOR = Replace(PUBLIC_CONFIG(j), "COLOR=", "")
                        End If
                        If InStr(PUBLIC_CONFIG(j), "OPACITY=") Then
                            SET_COPACITY = Replace((PUBLIC_CONFIG(j)), "OPACITY=", "")
                        End If
                        If InStr(PUBLIC_CONFIG(j), "CLICKFX=") Then
                            SET_CCLICKFX = Replace((PUBLIC_CONFIG(j)), "CLICKFX=", "")
                        End If
                        If InStr(PUBLIC_CONFIG(j), "HOTKEY=") Then
                            SET_CHOTKEY = Replace((PUBLIC_CONFIG(j)), "HOTKEY=", "")
                        End If
                        If InStr(PUBLIC_CONFIG(j), "ZOOM=") Then
                            SET_CZOOM = Replace((PUBLIC_CONFIG(j)), "ZOOM=", "")
                        End If
                    Next
                End If
            Else
                ' Starts at 1 to skip the program path; upper-casing lets "style=3" match. A key
                ' with nothing after "=" keeps the default.
                For j As Integer = 1 To UBound(ARGS)
                    If InStr(UCase(ARGS(j)), "STYLE=") Then
                        If Replace(UCase(ARGS(j)), "STYLE=", "") <> "" Then
                            SET_CSTYLE = Replace(UCase(ARGS(j)), "STYLE=", "")
                        End If
                    End If
                    If InStr(UCase(ARGS(j)), "COLOR=") Then
                        If Replace(UCase(ARGS(j)), "COLOR=", "") <> "" Then
                            SET_CCOLOR = Replace(UCase(ARGS(j)), "COLOR=", "")
                        End If
                    End If
                    If InStr(UCase(ARGS(j)), "OPACITY=") Then
                        If Replace(UCase(ARGS(j)), "OPACITY=", "") <> "" Then
                            SET_COPACITY = Replace(UCase(ARGS(j)), "OPACITY=", "")
                        End If
                    End If
                    If InStr(UCase(ARGS(j)), "HOTKEY=") Then
                        If Replace(UCase(ARGS(j)), "HOTKEY=", "") <> "" Then
                            SET_CHOTKEY = Replace(UCase(ARGS(j)), "HOTKEY=", "")
                        End If
                    End If
                    If InStr(UCase(ARGS(j)), "CLICKFX=") Then
                        If Replace(UCase(ARGS(j)), "CLICKFX=", "") <> "" Then
                            SET_CCLICKFX = Replace(UCase(ARGS(j)), "CLICKFX=", "")
                        End If
                    End If
                    If InStr(UCase(ARGS(j)), "ZOOM=") Then
                        If Replace(UCase(ARGS(j)), "ZOOM=", "") <> "" Then
                            SET_CZOOM = Replace(UCase(ARGS(j)), "ZOOM=", "")
                        End If
                    End If
                Next
                ' These range checks run only for command-line values. An out-of-range value is
                ' replaced by a fixed value, not clamped to the nearest bound: OPACITY=5 becomes
                ' 50 and COLOR=40 becomes 1, not the default 27. Style 99 is let through.
                If SET_COPACITY < 10 Or SET_COPACITY > 100 Then SET_COPACITY = 50
                If SET_CSTYLE <> 99 AndAlso (SET_CSTYLE < 1 Or SET_CSTYLE > MAX_STYLES) Then SET_CSTYLE = 1
                If SET_CCOLOR < 1 Or SET_CCOLOR > 32 Then SET_CCOLOR = 1
                If SET_CHOTKEY < 0 Or SET_CHOTKEY > 1 Then SET_CHOTKEY = 1
                If SET_CCLICKFX < 0 Or SET_CCLICKFX > 1 Then SET_CCLICKFX = 0
                If SET_CZOOM < 1.5 Or SET_CZOOM > 10 Then SET_CZOOM = 2.0
            End If
            ' SET_ZOOM returns early unless GLOBAL_STYLE is 4, so it must run after SET_STYLE.
            GLOBAL_OPACITY = SET_COPACITY
            SET_OPACITY(GLOBAL_OPACITY)
            GLOBAL_STYLE = SET_CSTYLE
            SET_STYLE(GLOBAL_STYLE)
            GLOBAL_COLOR_KEY = SET_CCOLOR
            SET_COLOR_CODE(GLOBAL_COLOR_KEY)
            GLOBAL_CLICKFX = SET_CCLICKFX
            SET_CURSOR_ANI(GLOBAL_CLICKFX)
            GLOBAL_HOTKEY = SET_CHOTKEY
            GLOBAL_ZOOM = SET_CZOOM
            SET_ZOOM(GLOBAL_ZOOM)
            ' Cleared after the initial settings are applied, so later changes show the color
            ' wheel or info label.
            FIRST_RUN = False
            ' With hotkeys on, both key events and mouse releases are hooked; with only the click
            ' effect on, just mouse releases. With both off, no hook runs. RunAsync starts the
            ' hook without blocking the UI thread.
            If SET_CHOTKEY = 1 Then
                hook = New TaskPoolGlobalHook()
                AddHandler hook.KeyPressed, AddressOf EventHandlerKeyPressed
                AddHandler hook.KeyReleased, AddressOf EventHandlerKeyReleased
                AddHandler hook.MouseReleased, AddressOf EventHandlerMouse
                hook.RunAsync()
            ElseIf SET_CCLICKFX = 1 Then
                hook = New TaskPoolGlobalHook()
                AddHandler hook.MouseReleased, AddressOf EventHandlerMouse
                hook.RunAsync()
            End If
            ' Style 99 is a one-shot pulse that ends the app; any other style enters the endless
            ' follow loop, which does not return normally.
            If SET_CSTYLE = 99 Then
                Await FIND_MY_MOUSE_POS()
                Application.Current.Shutdown()
            Else
                Await SET_MOUSE_POS()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            If File.Exists(PUBLIC_CONFIG_FILE) Then
                File.Delete(PUBLIC_CONFIG_FILE)
            End If
            MsgBox("Mouse Pointer Input Error!" + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
            Application.Current.Shutdown()
        End Try
    End Sub
    Public Sub HIDE_COLOR_WHEEL()
        COLOR_WHEEL.Visibility = Visibility.Hidden
        RESET_COLOR_WHEEL()
    End Sub
    ''' <summary>
    ''' Clears the highlight border on all 32 swatches so that at most one is outlined afterwards.
    ''' </summary>
    Public Sub RESET_COLOR_WHEEL()
        COLOR_BORDER_1.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_2.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_3.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_4.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_5.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_6.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_7.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_8.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_9.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_10.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_11.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_12.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_13.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_14.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_15.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_16.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_17.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_18.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_19.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_20.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_21.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_22.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_23.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_24.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_25.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_26.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_27.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_28.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_29.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_30.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_31.BorderThickness = New Thickness(0, 0, 0, 0)
        COLOR_BORDER_32.BorderThickness = New Thickness(0, 0, 0, 0)
    End Sub
    Public Sub SWITCH_CURSOR()
        If MOUSE_HIDE_CHANGE = False Then
            HIDE_CURSOR()
        Else
            SHOW_CURSOR()
        End If
    End Sub
    ''' <summary>
    ''' Destroys the invisible cursor handle, then reloads the stock cursor for each of the four
    ''' slots HIDE_CURSOR replaced.
    ''' </summary>
    Public Sub SHOW_CURSOR()
        Try
            DestroyCursor(cursorHandle)
            SetSystemCursor(LoadCursor(IntPtr.Zero, OCR_NORMAL), OCR_NORMAL)
            SetSystemCursor(LoadCursor(IntPtr.Zero, OCR_IBEAM), OCR_IBEAM)
            SetSystemCursor(LoadCursor(IntPtr.Zero, OCR_CROSS), OCR_CROSS)
            SetSystemCursor(LoadCursor(IntPtr.Zero, OCR_HAND), OCR_HAND)
            SystemParametersInfo(&H57, &H0, Nothing, &H0)
            MOUSE_HIDE_CHANGE = False
        Catch ex As Exception
            MsgBox("Mouse Pointer Cursor Show Error! Try to Run App as Administrator." + vbCrLf + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the embedded invisible cursor resource to a fixed file once and loads it. The same
    ''' handle then goes into all four cursor slots, which hides the pointer system-wide while the
    ''' overlay marks its place.
    ''' </summary>
    Public Sub HIDE_CURSOR()
        Try
            Dim CURSOR_FILE As String = "c:\temp\InvisibleCursor.cur"
            WRITE_CONFIG_FOLDER(Path.GetDirectoryName(CURSOR_FILE))
            If File.Exists(CURSOR_FILE) = False Then
                File.WriteAllBytes(CURSOR_FILE, My.Resources.InvisibleCursor)
            End If
            cursorHandle = LoadCursorFromFile(CURSOR_FILE)
            ' A zero handle only shows the path in a message; the code continues and still passes
            ' the zero handle to SetSystemCursor.
            If cursorHandle = IntPtr.Zero Then
                MessageBox.Show(CURSOR_FILE)
            End If
            SetSystemCursor(cursorHandle, OCR_NORMAL)
            SetSystemCursor(cursorHandle, OCR_IBEAM)
            SetSystemCursor(cursorHandle, OCR_CROSS)
            SetSystemCursor(cursorHandle, OCR_HAND)
            MOUSE_HIDE_CHANGE = True
        Catch ex As Exception
            MsgBox("Mouse Pointer Cursor Hide Error! Try to Run App as Administrator." + vbCrLf + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the hook thread for every button release. Button1 and Button2 raise PLAY_CLICK,
    ''' which the loop turns into an animation only while GLOBAL_CLICKFX is 1. Dispatcher.Invoke
    ''' blocks this thread until the UI thread has run updateMouse.
    ''' </summary>
    Public Sub EventHandlerMouse(sender As Object, e As MouseHookEventArgs)
        LastClick = e.Data.Button
        If LastClick = MouseButton.Button1 Then
            PLAY_CLICK = True
        End If
        If LastClick = MouseButton.Button2 Then
            PLAY_CLICK = True
        End If
        CLICK_SOUND()
        Application.Current.Dispatcher.Invoke(updateMouse)
    End Sub
    ''' <summary>
    ''' Only Left Alt is stored as the chord modifier; other presses just update LastKey, so a chord
    ''' needs Alt held down when the other key is released.
    ''' </summary>
    Public Sub EventHandlerKeyPressed(sender As Object, e As KeyboardHookEventArgs)
        LastKey = e.Data.KeyCode
        If LastKey = KeyCode.VcLeftAlt Then
            MULTI_KEY_A = LastKey
        End If
        Application.Current.Dispatcher.Invoke(updateKeyPressed)
    End Sub
    ''' <summary>
    ''' Every release is stored in MULTI_KEY_B before KEYBOARD_HOOK runs. For example, with Left Alt
    ''' held (A = VcLeftAlt), releasing code 31 makes B = 31 and switches the style. Releasing Alt
    ''' itself resets A to -999, so that release fires nothing.
    ''' </summary>
    Public Sub EventHandlerKeyReleased(sender As Object, e As KeyboardHookEventArgs)
        LastKey = e.Data.KeyCode
        MULTI_KEY_B = LastKey
        If LastKey = KeyCode.VcLeftAlt Then
            MULTI_KEY_A = -999
        End If
        Application.Current.Dispatcher.Invoke(updateKeyReleased)
        KEYBOARD_HOOK()
    End Sub
    ''' <summary>
    ''' Runs on the hook thread, called from EventHandlerKeyReleased after a key release. MULTI_KEY_A holds
    ''' the code stored on press and MULTI_KEY_B the key just released. The SWITCH_ methods only
    ''' change fields, and the render loop applies them on its next tick.
    ''' </summary>
    Public Sub KEYBOARD_HOOK()
        ' And binds tighter than Or, so each test reads as (A is Alt and B is the code) or (A is
        ' the code and B is Alt).
        If MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 44 Or MULTI_KEY_A = 4 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            SWITCH_ZOOM()
            SELECT_SOUND()
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 50 Or MULTI_KEY_A = 50 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            PLAY_CLICK = True
            SWITCH_CLICK_ANIMATION()
            SELECT_SOUND()
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 46 Or MULTI_KEY_A = 46 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            SWITCH_COLOR_UP()
            SELECT_SOUND()
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 31 Or MULTI_KEY_A = 31 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            SWITCH_STYLE()
            SELECT_SOUND()
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 24 Or MULTI_KEY_A = 24 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            SWITCH_OPACITY()
            SELECT_SOUND()
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 23 Or MULTI_KEY_A = 23 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            ' Only raises the flag; the follow loop opens the info dialog on the UI thread through
            ' SHOW_INFO_FORM.
            CORE.SHOW_INFO = True
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 16 Or MULTI_KEY_A = 16 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            ' Restores the stock cursors before exiting, because replaced system cursors stay in
            ' place after the process ends, then kills every process named mouse-spotlight.
            SHOW_CURSOR()
            SELECT_SOUND()
            For Each cProcess In Process.GetProcesses()
                If cProcess.ProcessName = "mouse-spotlight" Then
                    cProcess.Kill()
                End If
            Next
        ElseIf MULTI_KEY_A = KeyCode.VcLeftAlt And MULTI_KEY_B = 61007 Or MULTI_KEY_A = 61007 And MULTI_KEY_B = KeyCode.VcLeftAlt Then
            SWITCH_CURSOR()
            SELECT_SOUND()
        End If
    End Sub
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
    End Sub
    ''' <summary>
    ''' Fills the palette with hex color strings keyed by color number; BrushConverter parses them
    ''' into brushes in SET_COLOR_CODE.
    ''' </summary>
    Public Sub SET_COLOR_MATRIX()
        COLOR_ARRAY(1) = "#D800FF"
        COLOR_ARRAY(2) = "#66FFFF"
        COLOR_ARRAY(3) = "#B4FF00"
        COLOR_ARRAY(4) = "#0000FF"
        COLOR_ARRAY(5) = "#CCCCFF"
        COLOR_ARRAY(6) = "#00FF00"
        COLOR_ARRAY(7) = "#FFFFFF"
        COLOR_ARRAY(8) = "#FFFD01"
        COLOR_ARRAY(9) = "#CC221E"
        COLOR_ARRAY(10) = "#5D535E"
        COLOR_ARRAY(11) = "#19B8EB"
        COLOR_ARRAY(12) = "#40E0D0"
        COLOR_ARRAY(13) = "#8E2462"
        COLOR_ARRAY(14) = "#F700E7"
        COLOR_ARRAY(15) = "#C6006C"
        COLOR_ARRAY(16) = "#A1D6E2"
        COLOR_ARRAY(17) = "#FEA700"
        COLOR_ARRAY(18) = "#3C589A"
        COLOR_ARRAY(19) = "#8497B0"
        COLOR_ARRAY(20) = "#B18F6A"
        COLOR_ARRAY(21) = "#DFCFBE"
        COLOR_ARRAY(22) = "#6B5B95"
        COLOR_ARRAY(23) = "#ADCC00"
        COLOR_ARRAY(24) = "#47DEEA"
        COLOR_ARRAY(25) = "#000000"
        COLOR_ARRAY(26) = "#F7D800"
        COLOR_ARRAY(27) = "#8B00F7"
        COLOR_ARRAY(28) = "#FF0000"
        COLOR_ARRAY(29) = "#00293C"
        COLOR_ARRAY(30) = "#DFE166"
        COLOR_ARRAY(31) = "#006C84"
        COLOR_ARRAY(32) = "#F5CAE6"
    End Sub
    ''' <summary>
    ''' Recolors every style element at once, not just the visible one, so switching styles keeps
    ''' the chosen color. An ID above 32 indexes past COLOR_ARRAY and lands in the Catch, which
    ''' restores the cursors and reports the error.
    ''' </summary>
    Public Sub SET_COLOR_CODE(ID As Integer)
        Try
            GLOBAL_COLOR_KEY = ID
            If GLOBAL_COLOR_KEY <> GLOBAL_COLOR_KEY_HISTORY Then
                COLOR_WHEEL_DELAY = 0
                If FIRST_RUN = False Then
                    SHOW_COLOR_WHEEL_SHORT()
                End If
                TYPE1_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE2.BorderBrush = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE3_COLOR_A.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE3_COLOR_B.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE3_COLOR_C.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE3_COLOR_D.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE3_COLOR_E.BorderBrush = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE4_BORDER.BorderBrush = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE5_A_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE5_B_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE5_C_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE5_D_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE5_E_COLOR.Fill = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                CLICK_ANIMATION.BorderBrush = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                TYPE99.BorderBrush = New BrushConverter().ConvertFromString(COLOR_ARRAY(GLOBAL_COLOR_KEY))
                GLOBAL_COLOR_KEY_HISTORY = GLOBAL_COLOR_KEY
                WRITE_LOCAL_CONFIG()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless the magnifier style (4) is active, so zoom changes made under another
    ''' style are applied once style 4 is chosen; the label then reads, for example, "2.5x".
    ''' </summary>
    Public Sub SET_ZOOM(ID As Double)
        Try
            If GLOBAL_STYLE <> 4 Then
                Exit Sub
            End If
            GLOBAL_ZOOM = ID
            If GLOBAL_ZOOM <> GLOBAL_ZOOM_HISTORY Then
                INFO_LABEL_DELAY = 0
                If FIRST_RUN = False Then
                    SHOW_INFO_LABEL_SHORT()
                End If
                INFO.Text = GLOBAL_ZOOM & "x"
                GLOBAL_ZOOM_HISTORY = GLOBAL_ZOOM
                WRITE_LOCAL_CONFIG()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Converts percent to a 0-1 fraction, e.g. 70 gives 0.7 and the label "70%"; TYPE99 and the
    ''' click animation are not included and keep their own opacity.
    ''' </summary>
    Public Sub SET_OPACITY(ID As Integer)
        Try
            GLOBAL_OPACITY = ID
            If GLOBAL_OPACITY <> GLOBAL_OPACITY_HISTORY Then
                INFO_LABEL_DELAY = 0
                If FIRST_RUN = False Then
                    SHOW_INFO_LABEL_SHORT()
                End If
                INFO.Text = GLOBAL_OPACITY & "%"
                TYPE1_COLOR.Opacity = GLOBAL_OPACITY / 100
                TYPE2.Opacity = GLOBAL_OPACITY / 100
                TYPE3.Opacity = GLOBAL_OPACITY / 100
                TYPE4_BORDER.Opacity = GLOBAL_OPACITY / 100
                TYPE5_CROSSHAIR.Opacity = GLOBAL_OPACITY / 100
                GLOBAL_OPACITY_HISTORY = GLOBAL_OPACITY
                WRITE_LOCAL_CONFIG()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Only records and saves the value; the loop reads GLOBAL_CLICKFX directly to decide whether
    ''' to animate clicks.
    ''' </summary>
    Public Sub SET_CURSOR_ANI(ID As Integer)
        Try
            GLOBAL_CLICKFX = ID
            If GLOBAL_CLICKFX <> GLOBAL_CLICKFX_HISTORY Then
                GLOBAL_CLICKFX_HISTORY = GLOBAL_CLICKFX
                WRITE_LOCAL_CONFIG()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Hides everything, then shows the elements whose style number matches. Style 4 shows both the
    ''' border and the magnifier, and an unmatched ID leaves all hidden.
    ''' </summary>
    Public Sub SET_STYLE(ID As Integer)
        Try
            GLOBAL_STYLE = ID
            If GLOBAL_STYLE <> GLOBAL_STYLE_HISTORY Then
                TYPE1.Visibility = Visibility.Hidden
                TYPE2.Visibility = Visibility.Hidden
                TYPE3.Visibility = Visibility.Hidden
                TYPE4_BORDER.Visibility = Visibility.Hidden
                TYPE4_MAGNIFIER.Visibility = Visibility.Hidden
                TYPE5_CROSSHAIR.Visibility = Visibility.Hidden
                TYPE99.Visibility = Visibility.Hidden
                If GLOBAL_STYLE = 1 Then
                    TYPE1.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 2 Then
                    TYPE2.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 3 Then
                    TYPE3.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 4 Then
                    TYPE4_BORDER.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 4 Then
                    TYPE4_MAGNIFIER.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 5 Then
                    TYPE5_CROSSHAIR.Visibility = Visibility.Visible
                End If
                If GLOBAL_STYLE = 99 Then
                    TYPE99.Visibility = Visibility.Visible
                End If
                GLOBAL_STYLE_HISTORY = GLOBAL_STYLE
                WRITE_LOCAL_CONFIG()
            End If
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO.COM")
        End Try
    End Sub
    ''' <summary>
    ''' Steps by 10 and wraps past 100 to 10, e.g. 100 gives 110, which wraps to 10; an odd stored
    ''' value like 55 goes 95, then 105, which wraps to 10.
    ''' </summary>
    Public Sub SWITCH_OPACITY()
        GLOBAL_OPACITY = GLOBAL_OPACITY + 10
        If GLOBAL_OPACITY > 100 Then
            GLOBAL_OPACITY = 10
        End If
    End Sub
    ''' <summary>
    ''' Steps by 0.5 and wraps past 10, e.g. 10.0 gives 10.5, which wraps to 1.5.
    ''' </summary>
    Public Sub SWITCH_ZOOM()
        GLOBAL_ZOOM = GLOBAL_ZOOM + 0.5
        If GLOBAL_ZOOM > 10 Then
            GLOBAL_ZOOM = 1.5
        End If
    End Sub
    ''' <summary>
    ''' Cycles 1 to MAX_STYLES; starting from 99 the first step gives 100, which wraps to 1.
    ''' </summary>
    Public Sub SWITCH_STYLE()
        GLOBAL_STYLE = GLOBAL_STYLE + 1
        If GLOBAL_STYLE > MAX_STYLES Then
            GLOBAL_STYLE = 1
        End If
    End Sub
    ''' <summary>
    ''' Cycles through the 32 palette entries, so 32 wraps to 1.
    ''' </summary>
    Public Sub SWITCH_COLOR_UP()
        GLOBAL_COLOR_KEY = GLOBAL_COLOR_KEY + 1
        If GLOBAL_COLOR_KEY > 32 Then
            GLOBAL_COLOR_KEY = 1
        End If
    End Sub
    Public Sub SWITCH_CLICK_ANIMATION()
        If GLOBAL_CLICKFX = 1 Then
            GLOBAL_CLICKFX = 0
        Else
            GLOBAL_CLICKFX = 1
        End If
    End Sub
    Private Sub MainWindow_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
    End Sub
    ''' <summary>
    ''' Clears the flag before opening the dialog so the loop does not open it again. ShowDialog
    ''' blocks the loop iteration that called it, so the overlay stops following the pointer until
    ''' the dialog closes.
    ''' </summary>
    Public Sub SHOW_INFO_FORM()
        CORE.SHOW_INFO = False
        Dim INFOWINDOW As New Info()
        INFOWINDOW.ShowDialog()
    End Sub
    ''' <summary>
    ''' Splits the file on ";" into PUBLIC_CONFIG. A missing file leaves the array unchanged and
    ''' read errors are ignored. A file with a single entry and no ";" gives UBound 0, which Loaded
    ''' treats as empty.
    ''' </summary>
    Public Sub GET_LOCAL_CONFIG()
        Try
            If File.Exists(PUBLIC_CONFIG_FILE) Then
                PUBLIC_CONFIG = Split(IMPORT_TEXT_FILE(PUBLIC_CONFIG_FILE), ";")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Creates the folder when missing and ignores failures; used both for the config folder and
    ''' for the invisible cursor's folder.
    ''' </summary>
    Public Sub WRITE_CONFIG_FOLDER(INPUT_PATH As String)
        Try
            If Directory.Exists(INPUT_PATH) = False Then
                Directory.CreateDirectory(INPUT_PATH)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This StreamReader constructor also detects a byte-order mark, so the UTF-8 mark written by
    ''' EXPORT_TEXT_FILE does not end up in the first entry; exceptions reach the caller.
    ''' </summary>
    Public Function IMPORT_TEXT_FILE(EXPORT_FILE As String) As String
        Dim streamReader As StreamReader = New System.IO.StreamReader(EXPORT_FILE, System.Text.Encoding.Default)
        Dim OUTPUT_STRING As String = streamReader.ReadToEnd()
        streamReader.Close()
        Return OUTPUT_STRING
    End Function
    ''' <summary>
    ''' Deletes any old file first, so the append-mode writer starts a new file. UTF8Encoding(True)
    ''' writes a byte-order mark, and any failure returns False, which WRITE_LOCAL_CONFIG does not
    ''' check.
    ''' </summary>
    Public Function EXPORT_TEXT_FILE(EXPORT_FILE As String, EXPORT_VALUE As String) As Boolean
        Try
            If FILE_EXISTS(EXPORT_FILE) = True Then
                File.Delete(EXPORT_FILE)
            End If
            Dim Unicode As New UTF8Encoding(True)
            Dim streamWriter As StreamWriter = New System.IO.StreamWriter(EXPORT_FILE, True, Unicode)
            streamWriter.Write(EXPORT_VALUE)
            streamWriter.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function FILE_EXISTS(INPUT_PATH As String) As Boolean
        If File.Exists(INPUT_PATH) = True Then
            FILE_EXISTS = True
        Else
            FILE_EXISTS = False
        End If
    End Function
    ''' <summary>
    ''' Minimizes the overlay while the modal welcome dialog is open, then restores it; this runs
    ''' only when no config file exists yet.
    ''' </summary>
    Public Sub WELCOME_SCREEN()

        If FILE_EXISTS(PUBLIC_CONFIG_FILE) = False Then
            WindowState = WindowState.Minimized
            Dim WWELCOME As New Welcome()
            WWELCOME.ShowDialog()
            WindowState = WindowState.Normal
        End If
    End Sub
    ''' <summary>
    ''' GetHbitmap creates a GDI bitmap, and CreateBitmapSourceFromHBitmap copies its pixels into a
    ''' WPF source. The handle can therefore be deleted in Finally; without this, each magnifier
    ''' tick would leak a GDI object.
    ''' </summary>
    Private Function ImageSourceFromBitmap(bmp As System.Drawing.Bitmap) As ImageSource
        Dim handle As IntPtr = bmp.GetHbitmap()
        Try
            Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(handle, IntPtr.Zero, Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        Finally
            DeleteObject(handle)
        End Try
    End Function
    ''' <summary>
    ''' Only shows the label; the loop hides it once INFO_LABEL_DELAY reaches 100.
    ''' </summary>
    Public Async Sub SHOW_INFO_LABEL_SHORT()
        INFO_BLOCK.Visibility = Visibility.Visible
    End Sub
    Public Async Sub SELECT_SOUND()
        SystemSounds.Asterisk.Play()
    End Sub
    ''' <summary>
    ''' Beeps on a click only while the click effect is on.
    ''' </summary>
    Public Async Sub CLICK_SOUND()
        If GLOBAL_CLICKFX = 1 Then
            SystemSounds.Beep.Play()
        End If
    End Sub
    ''' <summary>
    ''' Outlines the current color's swatch with a border 3 units wide after clearing the others;
    ''' the loop hides the wheel once COLOR_WHEEL_DELAY reaches 100.
    ''' </summary>
    Public Async Sub SHOW_COLOR_WHEEL_SHORT()
        RESET_COLOR_WHEEL()
        COLOR_WHEEL.Visibility = Visibility.Visible
        If GLOBAL_COLOR_KEY = 1 Then
            COLOR_BORDER_1.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 2 Then
            COLOR_BORDER_2.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 3 Then
            COLOR_BORDER_3.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 4 Then
            COLOR_BORDER_4.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 5 Then
            COLOR_BORDER_5.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 6 Then
            COLOR_BORDER_6.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 7 Then
            COLOR_BORDER_7.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 8 Then
            COLOR_BORDER_8.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 9 Then
            COLOR_BORDER_9.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 10 Then
            COLOR_BORDER_10.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 11 Then
            COLOR_BORDER_11.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 12 Then
            COLOR_BORDER_12.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 13 Then
            COLOR_BORDER_13.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 14 Then
            COLOR_BORDER_14.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 15 Then
            COLOR_BORDER_15.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 16 Then
            COLOR_BORDER_16.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 17 Then
            COLOR_BORDER_17.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 18 Then
            COLOR_BORDER_18.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 19 Then
            COLOR_BORDER_19.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 20 Then
            COLOR_BORDER_20.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 21 Then
            COLOR_BORDER_21.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 22 Then
            COLOR_BORDER_22.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 23 Then
            COLOR_BORDER_23.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 24 Then
            COLOR_BORDER_24.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 25 Then
            COLOR_BORDER_25.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 26 Then
            COLOR_BORDER_26.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 27 Then
            COLOR_BORDER_27.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 28 Then
            COLOR_BORDER_28.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 29 Then
            COLOR_BORDER_29.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 30 Then
            COLOR_BORDER_30.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 31 Then
            COLOR_BORDER_31.BorderThickness = New Thickness(3)
        End If
        If GLOBAL_COLOR_KEY = 32 Then
            COLOR_BORDER_32.BorderThickness = New Thickness(3)
        End If
    End Sub
    ''' <summary>
    ''' Clears PLAY_CLICK first, so one click starts one ring even though the loop calls this on
    ''' every tick without awaiting it. Over 30 steps the ring grows to 60 units while opacity falls
    ''' linearly, e.g. 0.5 at step 15 and 0 at step 30.
    ''' </summary>
    Public Async Sub SHOW_CLICK_ANIMATION()
        If PLAY_CLICK = True Then
            PLAY_CLICK = False
            Dim Duration As Integer = 30
            Dim StartThickness As Integer = 10
            CLICK_ANIMATION.BorderThickness = New Thickness(StartThickness)
            For [Step] As Long = 1 To Duration
                CLICK_ANIMATION.Width = [Step] * 2
                CLICK_ANIMATION.Height = [Step] * 2
                CLICK_ANIMATION.Opacity = (100 - 100 * [Step] / Duration) / 100
                CLICK_ANIMATION.BorderThickness = New Thickness(5)
                ' The border stays at 5 until step 10, then shrinks as 10 - 10 * step / 30, e.g.
                ' 6.0 at step 12; at step 30 the result is 0, so the 5 set just above remains.
                If [Step] >= 10 Then
                    Dim THICKNESS As Double = Math.Round(StartThickness - StartThickness * [Step] / Duration, 1)
                    If THICKNESS > 0 Then
                        CLICK_ANIMATION.BorderThickness = New Thickness(THICKNESS)
                    End If
                End If
                Await Task.Delay(1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The follow loop. DPI is read once before the loop starts. Each tick re-runs the SET_
    ''' methods, which cost little when nothing changed because of the history checks.
    ''' </summary>
    Private Async Function SET_MOUSE_POS() As Task
        Try
            Left = 0
            Top = 0
            Dim CURSOR_POS As POINT
            Dim HDC As Long = GetDC(0)
            Dim DpiX As Long = GetDeviceCaps(HDC, 88)
            Dim DpiY As Long = GetDeviceCaps(HDC, 88)
            ReleaseDC(0, HDC)
            Do
                SET_COLOR_CODE(GLOBAL_COLOR_KEY)
                SET_STYLE(GLOBAL_STYLE)
                SET_OPACITY(GLOBAL_OPACITY)
                SET_CURSOR_ANI(GLOBAL_CLICKFX)
                SET_ZOOM(GLOBAL_ZOOM)
                GetCursorPos(CURSOR_POS)
                ' Pointer pixels are converted to window units, e.g. (960, 540) at DPI 120 gives
                ' (768, 432).
                _x = CInt(ConvertPixelsToDIPixels(CURSOR_POS.X, CInt(DpiX)))
                _y = CInt(ConvertPixelsToDIPixels(CURSOR_POS.Y, CInt(DpiY)))
                ' The magnifier window puts its corner at the pointer; other styles shift it 100
                ' units up and left, so (768, 432) gives Left 668 and Top 332.
                If GLOBAL_STYLE = 4 Then
                    Left = _x
                    Top = _y
                Else
                    Left = _x - 100
                    Top = _y - 100
                End If
                ' Topmost is set again on every tick so that other topmost windows opened later do
                ' not cover the overlay.
                Topmost = True
                SetWindowPos(winHandle, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_SHOWWINDOW)
                COLOR_WHEEL_DELAY = COLOR_WHEEL_DELAY + 1
                If COLOR_WHEEL_DELAY = 100 Then
                    COLOR_WHEEL.Visibility = Visibility.Hidden
                End If
                INFO_LABEL_DELAY = INFO_LABEL_DELAY + 1
                If INFO_LABEL_DELAY = 100 Then
                    INFO_BLOCK.Visibility = Visibility.Hidden
                End If
                If CORE.SHOW_INFO Then
                    SHOW_INFO_FORM()
                End If
                If GLOBAL_STYLE = 4 Then
                    MAGNIFIER_ENGINE(CURSOR_POS)
                End If
                If GLOBAL_CLICKFX = 1 Then
                    SHOW_CLICK_ANIMATION()
                End If
                Await Task.Delay(1)
            Loop
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox("Mouse Pointer Error" + vbCrLf + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO")
            Application.Current.Shutdown()
        End Try
    End Function
    ''' <summary>
    ''' Captures a square of 150 / zoom physical pixels centered on the raw pointer position, e.g.
    ''' zoom 2.0 takes 75 x 75 pixels starting about 37 pixels up and left. A higher zoom captures a
    ''' smaller area for RenderImage to show.
    ''' </summary>
    Public Async Sub MAGNIFIER_ENGINE(Point As POINT)
        Dim Bitmap As New System.Drawing.Bitmap(Convert.ToInt32(150 / GLOBAL_ZOOM), Convert.ToInt32(150 / GLOBAL_ZOOM))
        Dim HALF_SIZE As Double = 75 / GLOBAL_ZOOM
        Dim GRAPHIC As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Bitmap)
        GRAPHIC.SmoothingMode = SmoothingMode.HighQuality
        GRAPHIC.InterpolationMode = InterpolationMode.HighQualityBicubic
        GRAPHIC.CopyFromScreen(CInt(Point.X - HALF_SIZE), CInt(Point.Y - HALF_SIZE), 0, 0, Bitmap.Size)
        ' The bitmap is copied into the WPF source before the Graphics and Bitmap are disposed
        ' below.
        Dispatcher.Invoke(Sub() RenderImage.Source = ImageSourceFromBitmap(Bitmap))
        GRAPHIC.Dispose()
        Bitmap.Dispose()
    End Sub
    ''' <summary>
    ''' One-shot pulse for style 99 that follows the pointer for 3 cycles of 11 frames at 20 ms
    ''' delays, then shuts the app down.
    ''' </summary>
    Private Async Function FIND_MY_MOUSE_POS() As Task
        Try
            SET_COLOR_CODE(GLOBAL_COLOR_KEY)
            SET_STYLE(GLOBAL_STYLE)
            Left = 0
            Top = 0
            Dim CURSOR_POS As POINT
            Dim HDC As Long = GetDC(0)
            Dim DPI_X As Long = GetDeviceCaps(HDC, 88)
            Dim DPI_Y As Long = GetDeviceCaps(HDC, 88)
            ReleaseDC(0, HDC)
            GetCursorPos(CURSOR_POS)
            _x = CInt(ConvertPixelsToDIPixels(CURSOR_POS.X, CInt(DPI_X)))
            _y = CInt(ConvertPixelsToDIPixels(CURSOR_POS.Y, CInt(DPI_Y)))
            Left = _x - 100
            Top = _y - 100
            Topmost = True
            SetWindowPos(winHandle, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_SHOWWINDOW)
            TYPE99.Opacity = 0
            For Cycle As Long = 1 To 3
                For [Step] As Integer = 0 To 10
                    GetCursorPos(CURSOR_POS)
                    _x = CInt(ConvertPixelsToDIPixels(CURSOR_POS.X, CInt(DPI_X)))
                    _y = CInt(ConvertPixelsToDIPixels(CURSOR_POS.Y, CInt(DPI_Y)))
                    Left = _x - 100
                    Top = _y - 100
                    If [Step] < 50 Then
                        ' Opacity rises by 0.1 per step, from 0 at step 0 to 1.0 at step 10, while
                        ' the ring grows to 150 units with a border up to 10.
                        TYPE99.Opacity = [Step] / 100 * 10
                    Else
                        TYPE99.Opacity = 0.5 - ([Step] / 100 - 0.5) * 10
                    End If
                    TYPE99.BorderThickness = New Thickness([Step])
                    TYPE99.Width = [Step] * 15
                    TYPE99.Height = [Step] * 15
                    Await Task.Delay(20)
                Next
            Next
            Application.Current.Shutdown()
        Catch ex As Exception
            SHOW_CURSOR()
            MsgBox("Mouse Pointer Error" + vbCrLf + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO")
            Application.Current.Shutdown()
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PUBLIC_CONFIG with six entries in a fixed order and writes them joined with ";",
    ''' e.g. "STYLE=1;COLOR=27;OPACITY=50;HOTKEY=1;CLICKFX=0;ZOOM=2". This replaces any array read
    ''' at startup.
    ''' </summary>
    Public Async Sub WRITE_LOCAL_CONFIG()
        Try
            PUBLIC_CONFIG = New Object(5) {}
            PUBLIC_CONFIG(0) = "STYLE=" & GLOBAL_STYLE
            PUBLIC_CONFIG(1) = "COLOR=" & GLOBAL_COLOR_KEY
            PUBLIC_CONFIG(2) = "OPACITY=" & GLOBAL_OPACITY
            PUBLIC_CONFIG(3) = "HOTKEY=" & GLOBAL_HOTKEY
            PUBLIC_CONFIG(4) = "CLICKFX=" & GLOBAL_CLICKFX
            PUBLIC_CONFIG(5) = "ZOOM=" & GLOBAL_ZOOM
            Dim CONFIG_STRING As Object = PUBLIC_CONFIG(0) & ";" & PUBLIC_CONFIG(1) & ";" & PUBLIC_CONFIG(2) & ";" & PUBLIC_CONFIG(3) & ";" & PUBLIC_CONFIG(4) & ";" & PUBLIC_CONFIG(5)
            EXPORT_TEXT_FILE(PUBLIC_CONFIG_FILE, CONFIG_STRING)
        Catch ex As Exception
            MsgBox("Config File Error" + vbCrLf + ex.Message, MsgBoxStyle.Critical, "MOUSE-SPOTLIGHT | GARTEVO")
        End Try
    End Sub
    ''' <summary>
    ''' Two 32-bit integers, matching the layout that GetCursorPos fills with screen pixel
    ''' coordinates.
    ''' </summary>
    Public Structure POINT
        Public X As Integer
        Public Y As Integer
    End Structure
End Class
