' Reports whether the desktop runs at the default 96 DPI by comparing the primary screen's logical
' and physical horizontal resolution through GDI.
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Module DPIHelper

    Public Enum DeviceCaps
        LOGPIXELSX = 88
        HORZRES = 8
        DESKTOPHORZRES = 118
    End Enum

    <DllImport("gdi32.dll")>
    Friend Function GetDeviceCaps(hdc As IntPtr, nIndex As DeviceCaps) As Integer
    End Function

    Friend ReadOnly Property IsDefaultDPI As Boolean
        Get
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Dim desktop As IntPtr = g.GetHdc()
                Dim logicalScreenHeight As Integer = GetDeviceCaps(desktop, DeviceCaps.HORZRES)
                Dim physicalScreenHeight As Integer = GetDeviceCaps(desktop, DeviceCaps.DESKTOPHORZRES)
                ' Scales 96 by physical over logical width: 1920 physical over 1536 logical gives
                ' 120, so only an unscaled desktop yields exactly 96.
                Dim dpi = CInt(96.0F * physicalScreenHeight / logicalScreenHeight)
                g.ReleaseHdc(desktop)
                Return (dpi = 96)
            End Using
        End Get
    End Property
End Module
