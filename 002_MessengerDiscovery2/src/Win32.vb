' Stand-in for the program's missing Win32 class: the user32/gdi32 declarations, structures and
' constants that Alert uses to draw its layered window. Under Mono the calls go to stubs/win32
' (libmdwin32.so) through the dllmap entries in app.config.
Imports System.Runtime.InteropServices

''' <summary>
''' Holds only constants, sequential structures and Declare Auto entry points. None of the functions
''' take strings, so Auto's ANSI-or-Unicode choice does not change them.
''' </summary>
Public Class Win32
    ''' <summary>
    ''' Passed as dwFlags, ULW_ALPHA makes UpdateLayeredWindow blend with the BLENDFUNCTION instead
    ''' of a colour key.
    ''' </summary>
    Public Const ULW_ALPHA As Integer = 2
    Public Const AC_SRC_OVER As Byte = 0
    ''' <summary>
    ''' AC_SRC_ALPHA tells Windows that the source bitmap carries per-pixel alpha.
    ''' </summary>
    Public Const AC_SRC_ALPHA As Byte = 1

    ''' <summary>
    ''' Sequential layout keeps two 32-bit fields in order, matching POINT, so ByRef passes its
    ''' address.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Point
        Public x As Integer
        Public y As Integer
        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            Me.x = x
            Me.y = y
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Size
        Public cx As Integer
        Public cy As Integer
        Public Sub New(ByVal cx As Integer, ByVal cy As Integer)
            Me.cx = cx
            Me.cy = cy
        End Sub
    End Structure

    ''' <summary>
    ''' Pack:=1 lays the four bytes out as one 4-byte block, as BLENDFUNCTION expects.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure BLENDFUNCTION
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    Public Declare Auto Function UpdateLayeredWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hdcDst As IntPtr, ByRef pptDst As Point, ByRef psize As Size, ByVal hdcSrc As IntPtr, ByRef pptSrc As Point, ByVal crKey As Integer, ByRef pblend As BLENDFUNCTION, ByVal dwFlags As Integer) As Boolean
    Public Declare Auto Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    ''' <summary>
    ''' Each GetDC needs a ReleaseDC, and each CreateCompatibleDC a DeleteDC. SelectObject returns
    ''' the previous object, which is reselected before DeleteObject.
    ''' </summary>
    Public Declare Auto Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Auto Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    Public Declare Auto Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Auto Function DeleteDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As Boolean
    Public Declare Auto Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Declare Auto Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
End Class
