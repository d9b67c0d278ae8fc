' Tab control that keeps a flag saying whether the tab strip should be treated as hidden. While
' the flag is set, WndProc swallows one specific message. Each add or remove first runs the base
' handler and then recomputes the flag from TabCount. HideTab lets callers override the flag until
' the next add or remove.
Option Strict On

Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.UICS

Partial Public Class CaseTabControl : Inherits DraggableTabControl

    Private _hideTab As Boolean = False

    Public Sub New()
        InitializeComponent()
        Try
            ' ImlstMode is created by InitializeComponent, so this assignment must come after that
            ' call.
            ImageList = ImlstMode
            DrawMode = TabDrawMode.Normal

        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Property HideTab() As Boolean
        Get
            Return _hideTab
        End Get
        Set(ByVal Value As Boolean)
            _hideTab = Value
        End Set
    End Property

    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        Try
            UIEventLogger.LogUIEvent(CommonMethods.ToBEoptString(e))
            MyBase.OnControlAdded(e)
            ' After an add, a count of 1 sets the flag and a count of 2 or more clears it.
            If TabCount > 1 Then
                _hideTab = False
            Else
                _hideTab = True
            End If
        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
        Try
            UIEventLogger.LogUIEvent(CommonMethods.ToBEoptString(e))
            MyBase.OnControlRemoved(e)
            ' After a remove, a reported count of 0 to 2 sets the flag and 3 or more clears it.
            If TabCount < 3 Then
                _hideTab = True
            Else
                _hideTab = False
            End If
        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

#Region "Prevent selection by keys"
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' While the flag is set, message &H1328 gets result 1 and never reaches the base handler.
        ' Every other message, or this one with the flag clear, goes through normally.
        If m.Msg = &H1328 And _hideTab Then
            m.Result = CType(1, IntPtr)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

#End Region

End Class
