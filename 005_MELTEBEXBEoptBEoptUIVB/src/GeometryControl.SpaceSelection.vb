' Handles the plan view's space-selection event by storing the index of the space button whose
' type matches as the drawing's active space button, then updating the buttons and repainting.
Imports MELTEBEX.BEopt.ObjLibVB.Library
Imports MELTEBEX.BEopt.ObjLibVB.ErrorReport
Imports MELTEBEX.BEopt.ObjLibCS.CKT
Imports MELTEBEX.BEopt.ObjLibCS.SES
Imports MELTEBEX.BEopt.ObjLibCS.DFLT
Imports MELTEBEX.BEopt.ObjLibCS.DesignLib
Imports MELTEBEX.BEopt.ObjLibCS.HouseDB
Imports MELTEBEX.BEopt.ObjLibVB.Reports
Imports MELTEBEX.BEopt.BEoptCommonVB.MathOps
Imports OpenTK.Mathematics

Partial Public Class GeometryControl
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub EndEditDelegate()
    Public Delegate Sub StatusMessageEventHandler(ByVal message As String)

#Region "Private Fields - Spaces Tab"

#End Region

#Region "handlers etc. - Spaces Tab"

    Private Sub PlanView_SelectSpace(ByVal SpaceType As ObjLibVB.Space.SpaceTypeEnum) Handles PlanView.SelectSpace
        If Not spaceButtons Is Nothing Then
            ' The loop never exits early, so if several buttons share the type the last one wins;
            ' with no match the active index keeps its previous value.
            For i As Int16 = 0 To spaceButtons.Count - 1
                If spaceButtons(i).SpaceType = SpaceType Then
                    PlanView.DwgGeo.ActiveSpaceButtonIndex = i
                End If
            Next
            UpdateSpaceButtons()
            Refresh()
        End If
    End Sub

#End Region

End Class
