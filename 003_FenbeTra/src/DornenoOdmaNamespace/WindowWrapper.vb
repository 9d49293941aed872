' Wraps a raw window handle as an IWin32Window, for example as a dialog owner; the handle is set
' at construction and never changed.
Option Strict Off
Option Explicit On 
Imports System.Windows.Forms

Namespace DornenoOdmaNamespace
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window
    Private m_Hwnd As IntPtr
    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return m_Hwnd
        End Get
    End Property
    Public Sub New(ByRef handle As IntPtr)
        m_Hwnd = handle
    End Sub
End Class
End Namespace
