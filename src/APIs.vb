' Declares Win32 entry points from user32, kernel32, shell32, comctl32 and dwmapi as shared
' members of one class, along with the message, style and flag constants they take. The only logic
' shows or hides the taskbar and its Start button. SetVisibility finds the taskbar by class name,
' then looks for the button in three steps. The last step walks every thread window of the
' taskbar's process through a callback that writes its match into a shared field, so overlapping
' calls would share that field.
Option Explicit On
Imports System.Runtime.InteropServices 'this is required
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Text

Public Class APIs
    Private Const SW_HIDE As Integer = &H0
    Private Const SW_SHOW As Integer = &H5

    Const VistaStartMenuCaption As String = "Start"
    ''' <summary>
    ''' WM_WININICHANGE and WM_SETTINGCHANGE hold the same value, &amp;H1A, so either name sends the
    ''' same message.
    ''' </summary>
    Const WM_WININICHANGE = &H1A
    Const HWND_BROADCAST = &HFFFFL
    Const WM_SETTINGCHANGE As Integer = &H1A

    Const WM_COMMAND As Integer = &H111&
    Const WM_USER As Integer = &H400
    Const WM_SETTEXT = &HC
    Const WM_GETTEXT = &HD
    Public Const WM_PAINT As Integer = &HF

    ''' <summary>
    ''' Tells SendMessageTimeout to return early instead of waiting on a target window that has
    ''' stopped responding.
    ''' </summary>
    Private Const SMTO_ABORTIFHUNG As Int32 = &H2


 
    Public Enum LWA As Integer
        ColorKey = &H1
        Alpha = &H2
    End Enum

    Enum GWL As Integer
        ''' <summary>
        ''' -20 selects the extended window style word for GetWindowlong and SetWindowLong.
        ''' </summary>
        ExStyle = (-20)
    End Enum

    ''' <summary>
    ''' Values are bit flags. Combined, Layered Or Transparent gives &amp;H80020.
    ''' </summary>
    Enum WS_EX As Integer
        Transparent = &H20
        Layered = &H80000
    End Enum

 ''' <summary>
 ''' Sequential layout in left, right, top, bottom order matches the margins record that
 ''' DwmExtendFrameIntoClientArea reads through its ByRef argument.
 ''' </summary>
 Public Structure M
        Public l As Integer '//    Width Of Left Border That Retains Its Size
        Public r As Integer '//    Width of Right Border That Retains Its Size
        Public t As Integer '//    Height Of Top Border That Retains Its Size
        Public b As Integer '//    Height Of Bottom Border That Retains Its Size
    End Structure
    <DllImport("user32", EntryPoint:="GetLayeredWindowAttributes")> _
 Public Shared Function GetLayeredWindowAttributes(ByVal hWnd As Integer, ByRef crey As Integer, ByRef alpha As Byte, ByRef dwFlags As Integer) As Integer
    End Function
    <DllImport("user32", EntryPoint:="WindowFromPoint")> _
     Public Shared Function WindowFromPoint(ByVal x As Integer, ByVal y As Integer) As Integer
    End Function

    <DllImport("user32", EntryPoint:="GetParent")> _
    Public Shared Function GetParent(ByVal hWnd As Integer) As Integer
    End Function
    ''' <summary>
    ''' Binds to the same user32 GetParent export as the declaration above, under a second managed
    ''' name.
    ''' </summary>
    <DllImport("user32", EntryPoint:="GetParent")> _
   Public Shared Function GetParentOwner(ByVal hWnd As Integer) As Integer
    End Function


    <DllImport("user32.dll")> Private Shared Function GetWindowThreadProcessId(ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As UInteger
    End Function
    <DllImport("user32.dll", EntryPoint:="GetWindowText")> Private Shared Function GetWindowText(hWnd As IntPtr, text As StringBuilder, count As Integer) As Integer
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> Private Shared Function EnumThreadWindows(threadId As Integer, pfnEnum As EnumThreadProc, lParam As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", SetLastError:=True)> Private Shared Function FindWindowEx(parentHandle As IntPtr, childAfter As IntPtr, className As String, windowTitle As String) As IntPtr
    End Function
    <DllImport("user32.dll")> Private Shared Function ShowWindow(hwnd As IntPtr, nCmdShow As Integer) As Integer
    End Function
    ''' <summary>
    ''' Matches the callback shape EnumThreadWindows expects: return True to keep enumerating, False
    ''' to stop.
    ''' </summary>
    Private Delegate Function EnumThreadProc(hwnd As IntPtr, lParam As IntPtr) As Boolean

    ''' <summary>
    ''' Written by MyEnumThreadWindowsProc during enumeration and read back by GetVistaStartMenuWnd
    ''' once enumeration ends.
    ''' </summary>
    Private Shared vistaStartMenuWnd As IntPtr = IntPtr.Zero

    Public Shared Sub Showit()
        SetVisibility(True)
    End Sub

    Public Shared Sub Hideit()
        SetVisibility(False)
    End Sub

    ''' <summary>
    ''' Setter-only form of SetVisibility: True shows, False hides.
    ''' </summary>
    Public Shared WriteOnly Property Visibleit() As Boolean
        Set(ByVal value As Boolean)
            SetVisibility(value)
        End Set
    End Property
    Public Shared Function GetVistaStartMenuWnd(ByVal taskBarWnd As IntPtr) As IntPtr
        ' get process id for the window
        Dim processId As Integer
        vistaStartMenuWnd = IntPtr.Zero
        GetWindowThreadProcessId(taskBarWnd, processId)

        ' use process id to create Process object
        Dim p As Process = Process.GetProcessById(processId)
        If p IsNot Nothing Then
            ' enumerate all threads in the process and all of their windows
            Dim t As ProcessThread
            ' Returning False from the callback ends enumeration only for the current thread. The
            ' loop still visits later threads, so a "Start" window found on a later thread
            ' replaces an earlier match.
            For Each t In p.Threads
                EnumThreadWindows(t.Id, New EnumThreadProc(AddressOf MyEnumThreadWindowsProc), IntPtr.Zero)
            Next
        End If
        ' vistaStartMenuWnd is reset above, so it is IntPtr.Zero when this call finds no match.
        Return vistaStartMenuWnd
    End Function


    ''' <summary>
    ''' Reads up to 255 characters of caption into a 256-capacity buffer. GetWindowText returns the
    ''' copied length, so 0 means an empty caption or a failed read, and those windows are skipped.
    ''' </summary>
    Public Shared Function MyEnumThreadWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' get caption of the window
        Dim windowCaptionBuilder As New StringBuilder(256)
        If GetWindowText(hWnd, windowCaptionBuilder, windowCaptionBuilder.Capacity) > 0 Then
            ' Writes every non-empty caption seen to the console.
            Console.WriteLine(windowCaptionBuilder)
            ' check if caption is "Start", which represents Vista start menu window
            If windowCaptionBuilder.ToString() = VistaStartMenuCaption Then
                vistaStartMenuWnd = hWnd
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Lookup order matters, because each fallback runs only while the handle is still zero: a
    ''' "Button" child captioned "Start" under the taskbar, then any top-level window of class
    ''' "Button", then a thread-window scan of the taskbar's process.
    ''' </summary>
    Public Shared Sub SetVisibility(ByVal show As Boolean)
        Dim taskBarWnd As IntPtr = FindWindow("Shell_TrayWnd", Nothing)
        Dim startBtnWnd As IntPtr = FindWindowEx(taskBarWnd, IntPtr.Zero, "Button", VistaStartMenuCaption)

        ' for XP
        If startBtnWnd = IntPtr.Zero Then
            startBtnWnd = FindWindow("Button", Nothing)
        End If

        ' for Vista
        If startBtnWnd = IntPtr.Zero Then
            startBtnWnd = GetVistaStartMenuWnd(taskBarWnd)
        End If

        ' SW_SHOW is 5 and SW_HIDE is 0. Both handles get the same command, so taskbar and button
        ' always change together.
        ShowWindow(taskBarWnd, (If(show, SW_SHOW, SW_HIDE)))
        ShowWindow(startBtnWnd, (If(show, SW_SHOW, SW_HIDE)))
    End Sub


    ''' <summary>
    ''' BitmapName is passed as an integer resource identifier rather than a string name.
    ''' </summary>
    <DllImport("user32", SetLastError:=True, CharSet:=CharSet.Auto)> Public Shared Function LoadBitmap(ByVal Instance As IntPtr, ByVal BitmapName As Integer) As IntPtr
    End Function
   
    Public Declare Auto Function LoadLibrary Lib "kernel32" (ByVal FileName As String) As IntPtr

    ''' <summary>
    ''' Returns an HRESULT, where 0 means success. Margins values come from an M structure filled by
    ''' the caller.
    ''' </summary>
    <DllImport("dwmapi", CharSet:=CharSet.Auto, SetLastError:=True)> Public Shared Function DwmExtendFrameIntoClientArea _
   (ByVal HandleToWindow As IntPtr, ByRef Margins As M) As Integer
    End Function

    <Runtime.InteropServices.DllImport("shell32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto)> Public Shared Function _
    ExtractIcon(ByVal hInstance As System.IntPtr, ByVal file As String, ByVal index As Integer) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> Private Shared Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' A module loaded here stays loaded until FreeLibrary is called on the returned handle.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)> Private Shared Function LoadLibraryEx(ByVal lpFileName As String, ByVal hFile As IntPtr, ByVal dwFlags As UInteger) As IntPtr
    End Function

    ''' <summary>
    ''' lpstrFile carries the starting file path in and the chosen path out. nMaxFile should equal
    ''' the builder's capacity. The chosen icon index comes back through lpdwIconIndex.
    ''' </summary>
    <Runtime.InteropServices.DllImport("shell32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto)> Private Shared Function _
      PickIconDlg(ByVal hwndOwner As System.IntPtr, ByVal lpstrFile As System.Text.StringBuilder, ByVal nMaxFile As Integer, ByRef lpdwIconIndex As Integer) As Integer

    End Function
    ''' <summary>
    ''' PushedButton receives the identifier of the button the user clicked.
    ''' </summary>
    Public Declare Auto Function TaskDialog Lib "comctl32" _
   (ByVal HandleToWindow As IntPtr, ByVal Instance As IntPtr, ByVal WindowTitle As String, ByVal Heading As String, ByVal Content As String, ByVal Buttons As Integer, ByVal DialogIcon As Integer, ByRef PushedButton As Integer) As Integer
    <DllImport("dwmapi", CharSet:=CharSet.Auto, SetLastError:=True)> Public Shared Function DwmIsCompositionEnabled(ByRef Enabled As Boolean) As Integer
    End Function

    ''' <summary>
    ''' The ANSI export is bound explicitly, and both strings are marshaled as ANSI pointers. The
    ''' handle comes back as Integer.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As Integer

    Public Declare Function FindWindowEx Lib "user32.dll" Alias "FindWindowExA" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer

    Public Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    Public Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Declare Function EnableWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer

    ''' <summary>
    ''' With Auto and the undecorated alias, the runtime picks the ANSI or Unicode FindWindow export
    ''' for the platform.
    ''' </summary>
    Public Declare Auto Function GET_WINDOW_HANDLE Lib "user32" Alias "FindWindow" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer


    <DllImport("user32", EntryPoint:="GetWindowLong", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function GetWindowlong(ByVal hWnd As Integer, ByVal nindex As GWL) As Integer
    End Function
    ''' <summary>
    ''' The new value is typed as WS_EX, so callers pass flags combined with Or. Keeping existing
    ''' extended styles means Or-ing in the value that GetWindowlong returns.
    ''' </summary>
    <DllImport("user32", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As GWL, ByVal dsNewLong As WS_EX) As Integer
    End Function
    ''' <summary>
    ''' With LWA.Alpha, alpha sets opacity from 0 (invisible) to 255 (opaque), so 128 is about half.
    ''' With LWA.ColorKey, pixels matching crKey become transparent.
    ''' </summary>
    <DllImport("user32", SetLastError:=True, CharSet:=CharSet.Auto)> _
     Public Shared Function SetLayeredWindowAttributes(ByVal hWnd As IntPtr, ByVal crKey As Integer, ByVal alpha As Byte, ByVal dwFlags As LWA) As Boolean
    End Function
    ''' <summary>
    ''' The lParam string is passed as an ANSI pointer, which suits text messages such as
    ''' WM_SETTEXT.
    ''' </summary>
    Public Declare Ansi Function SendMessageSTRING Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    ''' <summary>
    ''' lpdwResult receives the reply from the target window. fuFlags takes values such as
    ''' SMTO_ABORTIFHUNG, and uTimeout is in milliseconds.
    ''' </summary>
    Declare Auto Function SendMessageTimeout Lib "User32" (ByVal hWnd As Integer, ByVal Msg As UInteger, ByVal wParam As Integer, ByVal lParam As Integer, ByVal fuFlags As UInteger, ByVal uTimeout As UInteger, ByRef lpdwResult As IntPtr) As Long

    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Declare Function GetDesktopWindow Lib "user32" () As IntPtr

End Class
