' Stand-in for the user32/kernel32 calls GetAsyncKeyState, GetTickCount and SetCursorPos,
' which the program uses without a Declare, and for the gdi32 call GetDeviceCaps. Windows DLLs are not available here, so these
' are written with .NET's own means under the names the code calls.
Module Win32StandIn

    ''' <summary>user32 GetAsyncKeyState: high bit (&amp;H8000) set while the key or mouse button is down.</summary>
    Public Function GetAsyncKeyState(ByVal vKey As Integer) As Short
        Dim down As Boolean
        Select Case CType(vKey, Keys)
            Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey : down = (Control.ModifierKeys And Keys.Shift) <> 0
            Case Keys.ControlKey, Keys.LControlKey, Keys.RControlKey : down = (Control.ModifierKeys And Keys.Control) <> 0
            Case Keys.Menu, Keys.LMenu, Keys.RMenu : down = (Control.ModifierKeys And Keys.Alt) <> 0
            Case Keys.LButton : down = (Control.MouseButtons And MouseButtons.Left) <> 0
            Case Keys.RButton : down = (Control.MouseButtons And MouseButtons.Right) <> 0
            Case Keys.MButton : down = (Control.MouseButtons And MouseButtons.Middle) <> 0
        End Select
        Return If(down, &H8000S, 0S)
    End Function

    ''' <summary>kernel32 GetTickCount: milliseconds since system start as an unsigned 32-bit value.</summary>
    Public Function GetTickCount() As Long
        Return Environment.TickCount And &HFFFFFFFFL
    End Function

    ''' <summary>user32 SetCursorPos: moves the mouse cursor to screen coordinates; nonzero on success.</summary>
    Public Function SetCursorPos(ByVal x As Integer, ByVal y As Integer) As Integer
        Cursor.Position = New Point(x, y)
        Return 1
    End Function

    ''' <summary>
    ''' gdi32 GetDeviceCaps for the screen: HORZRES (8) and VERTRES (10) in pixels, HORZSIZE (4) and
    ''' VERTSIZE (6) in millimetres from the display's dots per inch.
    ''' </summary>
    Public Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
        Dim r As Rectangle = Screen.PrimaryScreen.Bounds
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Select Case nIndex
                Case 8 : Return r.Width
                Case 10 : Return r.Height
                Case 4 : Return CInt(r.Width * 25.4 / g.DpiX)
                Case 6 : Return CInt(r.Height * 25.4 / g.DpiY)
            End Select
        End Using
        Return 0
    End Function
End Module
