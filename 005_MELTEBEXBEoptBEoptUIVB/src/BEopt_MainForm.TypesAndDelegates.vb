' Declares delegate signatures and a tab enum for the main form, plus a helper that reports how
' many GDI and USER objects the current process holds as one text line. The helper calls the Win32
' GetCurrentProcess and GetGuiResources APIs directly, passing a ResourceType value as the flag
' that picks which object kind is counted.
Imports MELTEBEX.BEopt.ObjLibCS

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

#Region "Copy Data to Clipboard via Panel Control"
#End Region

#Region "ToolStrip Checked Menu Items"


#End Region


    Private Delegate Sub SetReferenceDelegate(refblg As RefBldg)
    Private Delegate Sub SetReferenceDelegate2()
    Private Delegate Sub SetApplicationTypeDelegate(appType As BEoptCase.ApplicationTypeEnum)

    Public Enum TabViewEnum
        GEOMETRY = 0
        OPTIONS = 1
        SITE = 2
        OUTPUT = 3
        ''' <summary>
        ''' INPUTS shares value 1 with OPTIONS, so both names select the same tab and compare equal.
        ''' </summary>
        INPUTS = OPTIONS
    End Enum

End Class

Public Class HWndCounter
    ''' <summary>
    ''' Gdi = 0 and User = 1 match the flag values GetGuiResources expects for GDI and USER objects.
    ''' </summary>
    Public Enum ResourceType ' define type for number of resourses can be monitored
        Gdi = 0
        User = 1
    End Enum
    Private Declare Auto Function GetCurrentProcess Lib "kernel32.dll" () As IntPtr
    Private Declare Auto Function GetGuiResources Lib "user32.dll" (hProcess As IntPtr, uiFlags As UInt32) As UInt32
    Public Shared Function GetWindowHandlesForCurrentProcess() As String
        ' GetCurrentProcess returns a pseudo-handle for the calling process, which needs no
        ' closing.
        Dim CurentProcessHandle As IntPtr = GetCurrentProcess()
        Dim GDIResources As UInt32
        Dim UserResources As UInt32
        GDIResources = GetGuiResources(CurentProcessHandle, ResourceType.Gdi)
        UserResources = GetGuiResources(CurentProcessHandle, ResourceType.User)

        ' Counts of 120 and 45 give "GDI: 120 - User: 45".
        Return "GDI: " & GDIResources.ToString & " - " & "User: " & UserResources.ToString
    End Function

End Class
