Imports System.Runtime.InteropServices

Friend Module WindowHelper
    'SetWindowCorners
    Enum DWMWINDOWATTRIBUTE
        DWMWA_WINDOW_CORNER_PREFERENCE = 33
    End Enum
    Enum DWM_WINDOW_CORNER_PREFERENCE
        DWMWCP_DEFAULT = 0 ' Let the system decide whether or not to round window corners
        DWMWCP_DONOTROUND = 1 ' Never round window corners
        DWMWCP_ROUND = 2 ' Round the corners if appropriate
        DWMWCP_ROUNDSMALL = 3 ' Round the corners if appropriate, with a small radius
    End Enum
    <DllImport("dwmapi.dll", EntryPoint:="DwmSetWindowAttribute", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Public Sub DwmSetWindowAttribute(ByVal hwnd As IntPtr, ByVal attribute As DWMWINDOWATTRIBUTE, ByRef pvAttribute As DWM_WINDOW_CORNER_PREFERENCE, ByVal cbAttribute As UInteger)
    End Sub
    ' Here, hwnd is the Window Handle of your window, attribute is the Window Attribute to change and pvAttribute is the blittable object that determines how the corners are rounded
    '.cbAttribute value should be the size of the object you specify in pvAttribute.
    Public Sub SetCorners(ByVal form As Form)
        On Error Resume Next
        'Windows 11 windowcorners
        '20+ oblé rohy
        DwmSetWindowAttribute(form.Handle, DWMWINDOWATTRIBUTE.DWMWA_WINDOW_CORNER_PREFERENCE, DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_DONOTROUND, 4)
    End Sub
End Module
