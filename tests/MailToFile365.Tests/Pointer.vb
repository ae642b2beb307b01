Imports System.Threading
Imports System.Windows.Forms

' The mouse as a user moves it: real pointer events through the X server's XTEST extension (Xvfb
' has it), so that Mono's WinForms sees a press, a drag and a release as from a mouse.
Friend Module Pointer
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (Name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (Display As IntPtr) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (Display As IntPtr) As Integer
    Private Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (Display As IntPtr, Screen As Integer, X As Integer, Y As Integer, Delay As ULong) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (Display As IntPtr, Button As UInteger, Press As Integer, Delay As ULong) As Integer

    ' Presses the left button at From, moves to [To] in steps and lets go there (a click where
    ' both are the same), while this (window) thread handles its messages; returns once what the
    ' release started is done.
    Friend Sub Drag(From As Drawing.Point, [To] As Drawing.Point)
        Dim Mover As New Thread(
            Sub()
                Dim Display As IntPtr = XOpenDisplay(IntPtr.Zero)
                For Stage As Integer = 0 To If(From = [To], 1, 12)
                    Dim Share As Double = Math.Max(0, Stage - 1) / 11
                    XTestFakeMotionEvent(Display, -1, CInt(From.X + ([To].X - From.X) * Share), CInt(From.Y + ([To].Y - From.Y) * Share), 0)
                    If Stage = 0 Then XTestFakeButtonEvent(Display, 1, 1, 0)
                    XFlush(Display)
                    Thread.Sleep(150)
                Next
                XTestFakeButtonEvent(Display, 1, 0, 0)
                XCloseDisplay(Display)
            End Sub)
        Mover.Start()
        While Mover.IsAlive
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        For Round As Integer = 1 To 50
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub
End Module
