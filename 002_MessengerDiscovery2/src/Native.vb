' Declares the user32 entry points the program calls to enumerate windows, read their class names,
' captions and visibility, attach and read named window properties, send messages, and find or
' focus windows by caption. Some take window handles as Integer and others as IntPtr, so callers
' must pass the type each declaration expects.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Principal

Module Native

    ''' <summary>
    ''' Callback for EnumWindows, called once per top-level window; returning True continues the
    ''' enumeration and False stops it.
    ''' </summary>
    Delegate Function MyDelegateCallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

    Declare Function EnumWindows Lib "user32" (ByVal x As MyDelegateCallBack, ByVal y As Integer) As Integer

    Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Declare Function GetParent Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' The caller supplies a StringBuilder with capacity of at least nMaxCount, and the result is
    ''' the number of characters copied.
    ''' </summary>
    Declare Auto Function GetClassName Lib "user32" Alias "GetClassName" (ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer

    Declare Auto Function GetWindowText Lib "user32" Alias "GetWindowText" (ByVal hwnd As IntPtr, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer

    ''' <summary>
    ''' ANSI entry point; every argument crosses as a 32-bit Integer.
    ''' </summary>
    Declare Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Declare Function SetProp Lib "user32" Alias "SetPropA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal hData As Integer) As Integer
    
    Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Returns 0 when the window has no property under that name.
    ''' </summary>
    Declare Function GetProp Lib "USER32" Alias "GetPropA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer

    ''' <summary>
    ''' The empty body is never run; DllImport binds the call to user32 at runtime.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean

    End Function

    ''' <summary>
    ''' The class-name argument is typed IntPtr so that IntPtr.Zero can be passed, matching windows
    ''' by caption alone.
    ''' </summary>
    Declare Auto Function FindWindowByCaption Lib "user32.dll" Alias "FindWindow" (ByVal zero As IntPtr, ByVal lpWindowName As String) As IntPtr

    <DllImport("user32.dll", SetLastError:=True)> _
    Public Function GetForegroundWindow() As IntPtr

    End Function

End Module
