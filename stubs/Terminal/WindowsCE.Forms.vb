' Stand-in for the compact framework's Microsoft.WindowsCE.Forms (MessageWindow, Message), which
' this machine can't have. Not the platform's code: a message window is a hidden control made on
' the thread that creates it, and PostMessage and SendMessage deliver to the window with the
' message's HWnd on that thread.
Imports System.Collections.Generic

Namespace Microsoft.WindowsCE.Forms

    Public Structure Message
        Private m_hwnd, m_wparam, m_lparam As IntPtr
        Private m_msg As Integer

        Public Shared Function Create(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Message
            Dim m As New Message
            m.m_hwnd = hWnd
            m.m_msg = msg
            m.m_wparam = wparam
            m.m_lparam = lparam
            Return m
        End Function

        Public ReadOnly Property HWnd() As IntPtr
            Get
                Return m_hwnd
            End Get
        End Property

        Public ReadOnly Property Msg() As Integer
            Get
                Return m_msg
            End Get
        End Property

        Public ReadOnly Property WParam() As IntPtr
            Get
                Return m_wparam
            End Get
        End Property

        Public ReadOnly Property LParam() As IntPtr
            Get
                Return m_lparam
            End Get
        End Property
    End Structure

    Public Class MessageWindow
        Implements IDisposable

        ''' <summary>The live message windows by handle; the scanner stand-in posts to each.</summary>
        Friend Shared ReadOnly windows As New Dictionary(Of IntPtr, MessageWindow)
        Private ReadOnly owner As New Control()
        Private ReadOnly m_hwnd As IntPtr

        Public Sub New()
            m_hwnd = owner.Handle
            SyncLock windows
                windows(m_hwnd) = Me
            End SyncLock
        End Sub

        Public ReadOnly Property Hwnd() As IntPtr
            Get
                Return m_hwnd
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        Private Shared Function find(ByVal hwnd As IntPtr) As MessageWindow
            Dim w As MessageWindow = Nothing
            SyncLock windows
                windows.TryGetValue(hwnd, w)
            End SyncLock
            Return w
        End Function

        ''' <summary>Queues the message for its window's thread and returns at once.</summary>
        Public Shared Sub PostMessage(ByRef m As Message)
            Dim w As MessageWindow = find(m.HWnd)
            Dim copy As Message = m
            If w IsNot Nothing Then w.owner.BeginInvoke(New MethodInvoker(Sub() w.WndProc(copy)))
        End Sub

        ''' <summary>Runs the window's WndProc on its thread and waits for it.</summary>
        Public Shared Sub SendMessage(ByRef m As Message)
            Dim w As MessageWindow = find(m.HWnd)
            Dim copy As Message = m
            If w IsNot Nothing Then w.owner.Invoke(New MethodInvoker(Sub() w.WndProc(copy)))
            m = copy
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock windows
                windows.Remove(m_hwnd)
            End SyncLock
            owner.Dispose()
        End Sub
    End Class

End Namespace
