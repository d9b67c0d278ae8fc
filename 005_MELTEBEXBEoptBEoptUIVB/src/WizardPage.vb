' Tab control that answers one window message itself at run time.
#Region "Imports"
Imports System.Windows.Forms
#End Region

Public Class WizardPage
    Inherits TabControl

#Region "Protected Methods"
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' In design mode this message still goes to the base handler.
        If m.Msg = &H1328 And Not Me.DesignMode Then
            m.Result = New IntPtr(1)
        Else
            MyBase.WndProc(m)
        End If
    End Sub
#End Region

End Class
