' Stands in for the ManagedWinapi library's SystemWindow (Windows windows), on this machine's X
' display through Xlib (libX11.so.6): a window is an X window id; the foreground window is the
' top-level window holding the input focus (or under the pointer while the focus follows it), named
' by its first child as Windows Forms names a form by its client window; a window's title and
' program (_NET_WM_PID) are its own or its nearest ancestor's.
Namespace ManagedWinapi.Windows
    Public Class SystemWindow
        Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
        Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal d As IntPtr) As IntPtr
        Private Declare Function XGetInputFocus Lib "libX11.so.6" (ByVal d As IntPtr, ByRef w As IntPtr, ByRef revert As Integer) As Integer
        Private Declare Function XSetInputFocus Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByVal revert As Integer, ByVal time As IntPtr) As Integer
        Private Declare Function XRaiseWindow Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr) As Integer
        Private Declare Function XFlush Lib "libX11.so.6" (ByVal d As IntPtr) As Integer
        Private Declare Function XFree Lib "libX11.so.6" (ByVal p As IntPtr) As Integer
        Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
        Private Declare Function XQueryPointer Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef child As IntPtr, ByRef rx As Integer, ByRef ry As Integer, ByRef wx As Integer, ByRef wy As Integer, ByRef mask As Integer) As Integer
        Private Declare Function XGetWindowAttributes Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByVal attr As Byte()) As Integer
        Private Declare Ansi Function XInternAtom Lib "libX11.so.6" (ByVal d As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
        Private Declare Function XGetWindowProperty Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByVal prop As IntPtr, ByVal offset As IntPtr, ByVal length As IntPtr, ByVal delete As Boolean, ByVal reqType As IntPtr, ByRef actualType As IntPtr, ByRef actualFormat As Integer, ByRef nitems As IntPtr, ByRef after As IntPtr, ByRef data As IntPtr) As Integer
        Private Delegate Function ErrorHandler(ByVal d As IntPtr, ByVal e As IntPtr) As Integer
        Private Declare Function XSetErrorHandler Lib "libX11.so.6" (ByVal h As ErrorHandler) As IntPtr

        Private Shared Dpy As IntPtr
        Private Shared Root As IntPtr
        Private Shared IgnoreErrors As ErrorHandler = Function(d, e) 0
        Private ReadOnly Hwnd0 As IntPtr

        Public Sub New(ByVal HWnd As IntPtr)
            Hwnd0 = HWnd
        End Sub

        Public ReadOnly Property HWnd As IntPtr
            Get
                Return Hwnd0
            End Get
        End Property

        ' One connection of its own, used by one thread at a time.
        Private Shared Function Display() As IntPtr
            If Dpy = IntPtr.Zero Then
                XSetErrorHandler(IgnoreErrors)
                Dpy = XOpenDisplay(IntPtr.Zero)
                If Dpy = IntPtr.Zero Then Throw New InvalidOperationException("no X display")
                Root = XDefaultRootWindow(Dpy)
            End If
            Return Dpy
        End Function

        Private Shared Function Parent(ByVal w As IntPtr) As IntPtr
            Dim r, p, c As IntPtr, n As Integer
            If XQueryTree(Display(), w, r, p, c, n) = 0 Then Return IntPtr.Zero
            If c <> IntPtr.Zero Then XFree(c)
            Return p
        End Function

        ' The window's ancestor that is a child of the root window.
        Private Shared Function TopLevel(ByVal w As IntPtr) As IntPtr
            Do
                Dim p As IntPtr = Parent(w)
                If p = IntPtr.Zero OrElse p = Root Then Return w
                w = p
            Loop
        End Function

        ' A property of the window or of its nearest ancestor that has it: bytes and format.
        Private Shared Function GetProperty(ByVal w As IntPtr, ByVal name As String, ByRef format As Integer) As Byte()
            Dim atom As IntPtr = XInternAtom(Display(), name, False)
            Do While w <> IntPtr.Zero AndAlso w <> Root
                Dim t, n, after, data As IntPtr
                If XGetWindowProperty(Dpy, w, atom, IntPtr.Zero, New IntPtr(65536), False, IntPtr.Zero, t, format, n, after, data) = 0 AndAlso data <> IntPtr.Zero Then
                    Dim size As Integer = n.ToInt32() * If(format = 8, 1, If(format = 16, 2, IntPtr.Size))
                    Dim b(size - 1) As Byte
                    Marshal.Copy(data, b, 0, size)
                    XFree(data)
                    If t <> IntPtr.Zero Then Return b
                End If
                w = Parent(w)
            Loop
            Return Nothing
        End Function

        ''' <summary>
        ''' This property is read only here, while ManagedWinapi's Title can also be set, which
        ''' renames the window.
        ''' </summary>
        Public ReadOnly Property Title As String
            Get
                SyncLock GetType(SystemWindow)
                    Dim f As Integer
                    Dim b As Byte() = GetProperty(Hwnd0, "_NET_WM_NAME", f)
                    If b Is Nothing Then b = GetProperty(Hwnd0, "WM_NAME", f)
                    If b Is Nothing Then Return ""
                    Return System.Text.Encoding.UTF8.GetString(b)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property Process As Process
            Get
                Dim b As Byte()
                SyncLock GetType(SystemWindow)
                    b = GetProperty(Hwnd0, "_NET_WM_PID", 0)
                End SyncLock
                ' ManagedWinapi gives a process for every window. Here, a window throws when
                ' neither it nor any ancestor has _NET_WM_PID.
                If b Is Nothing Then Throw New InvalidOperationException("window has no _NET_WM_PID")
                Return Process.GetProcessById(BitConverter.ToInt32(b, 0))
            End Get
        End Property

        Public Shared Property ForegroundWindow As SystemWindow
            Get
                SyncLock GetType(SystemWindow)
                    Dim w, r, p, c As IntPtr, i, n As Integer
                    XGetInputFocus(Display(), w, i)
                    ' No window, PointerRoot or the root window: the focus follows the pointer.
                    If w.ToInt64() <= 1 OrElse w = Root Then
                        XQueryPointer(Dpy, Root, r, w, i, i, i, i, i)
                    End If
                    If w = IntPtr.Zero OrElse w = Root Then Return New SystemWindow(IntPtr.Zero)
                    w = TopLevel(w)
                    If XQueryTree(Dpy, w, r, p, c, n) <> 0 AndAlso c <> IntPtr.Zero Then
                        If n > 0 Then w = Marshal.ReadIntPtr(c)
                        XFree(c)
                    End If
                    Return New SystemWindow(w)
                End SyncLock
            End Get
            Set(ByVal value As SystemWindow)
                SyncLock GetType(SystemWindow)
                    If value.HWnd = IntPtr.Zero Then Exit Property
                    Dim w As IntPtr = TopLevel(value.HWnd)
                    XRaiseWindow(Display(), w)
                    XSetInputFocus(Dpy, w, 2, IntPtr.Zero)
                    XFlush(Dpy)
                End SyncLock
            End Set
        End Property

        ' The mapped (viewable) children of the root window, bottom first.
        Public Shared ReadOnly Property AllToplevelWindows As SystemWindow()
            Get
                SyncLock GetType(SystemWindow)
                    Dim r, p, c As IntPtr, n As Integer
                    Dim l As New List(Of SystemWindow)
                    If XQueryTree(Display(), Root, r, p, c, n) = 0 Then Return l.ToArray()
                    Dim attr(255) As Byte
                    ' Only viewable windows are listed here. ManagedWinapi, working through
                    ' EnumWindows, also lists hidden top-level windows.
                    For i As Integer = 0 To n - 1
                        Dim w As IntPtr = Marshal.ReadIntPtr(c, i * IntPtr.Size)
                        ' map_state (offset 92 in XWindowAttributes) 2 is IsViewable.
                        If XGetWindowAttributes(Dpy, w, attr) <> 0 AndAlso BitConverter.ToInt32(attr, 92) = 2 Then l.Add(New SystemWindow(w))
                    Next
                    If c <> IntPtr.Zero Then XFree(c)
                    Return l.ToArray()
                End SyncLock
            End Get
        End Property
    End Class
End Namespace
