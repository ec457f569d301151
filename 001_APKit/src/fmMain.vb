' Holds the designer-side part of the main form: its component disposal, plus the User32 window
' functions and SetWindowPos constants the form can call to find, raise, reposition, show or test
' top-level windows. Option Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports QREncrypter

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form still releases its resources even if disposing the
            ' component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Dim msProgPath As String

#Region "API Declares"

    Const HWND_TOPMOST As Integer = -1
    Const HWND_NOTOPMOST As Integer = -2
    ''' <summary>
    ''' Flags combine with Or: SWP_NOSIZE Or SWP_NOMOVE gives &amp;H3, so SetWindowPos ignores X, Y,
    ''' cx and cy and changes only the z-order, for example to HWND_TOPMOST (-1).
    ''' </summary>
    Const SWP_NOSIZE As Integer = &H1
    Const SWP_NOMOVE As Integer = &H2
    Const SWP_NOACTIVATE As Integer = &H10
    Const SWP_SHOWWINDOW As Integer = &H40

    ''' <summary>
    ''' Auto lets the runtime pick the ANSI or Unicode entry point; a zero IntPtr result means no
    ''' matching window was found.
    ''' </summary>
    Public Declare Auto Function FindWindow Lib "User32.dll" Alias "FindWindow" (ByVal lpClassName As String, _
 ByVal lpWindowName As String) As IntPtr

    <DllImport("User32.dll", EntryPoint:="SetForegroundWindow", CharSet:=CharSet.Auto, setlasterror:=True)> _
    Public Shared Function SetForegroundWindow(ByVal Hwnd As IntPtr) As Integer
    End Function

    Public Declare Auto Function FindWindowEx Lib "User32.dll" Alias "FindWindowEx" (ByVal hwndParent As IntPtr, _
    ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, _
    ByVal lpszWindow As String) As IntPtr

    'API SetWindowPos
    'hWn .... hWnd window的handle ( HWND_NOTOPMOST、HWND_TOPMOST....)
    '      HWND_NOTOPMOST - 视窗放置在非最上层(所有非最上层视窗之上)。
    '      HWND_TOPMOST - 视窗放置在最上层(所有其他被压在最上层视窗之上)。
    'hWndInsertAfter: 具有CWindow对象窗口的句柄,CWindow对象将位于这个窗口之后。
    'X: 新的左边位置
    'Y: 新的上边位置
    'cx:新的宽度
    'cy:新的高度
    'wFlags:定位的大小选项
    <DllImport("User32.dll", EntryPoint:="SetWindowPos", CharSet:=CharSet.Auto, setlasterror:=True)> _
    Public Shared Function SetWindowPos(ByVal hWnd As IntPtr, _
 ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, _
 ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    Declare Auto Function ShowWindow Lib "User32.dll" (ByVal handle As IntPtr, ByVal nCmdShow As Integer) As Boolean
    ''' <summary>
    ''' Returns True when the given window is minimized.
    ''' </summary>
    Public Declare Auto Function IsIconic Lib "User32.dll" (ByVal handle As IntPtr) As Boolean

#End Region
End Class
