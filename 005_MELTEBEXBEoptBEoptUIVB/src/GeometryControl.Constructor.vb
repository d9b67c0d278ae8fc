' Builds the geometry editor around a case. The constructor creates the OpenGL view in code and
' wires its mouse, paint and resize events. It points the plan view at the case's drawing
' geometry, using a renderer bound to that view. It then fills the roof combo boxes and refreshes
' the data panel. Disposal clears these links again.
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.ObjLibVB
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.ComponentModel
Imports MELTEBEX.BEopt.ObjLibVB.ListExtension
Imports MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm

Partial Public Class GeometryControl
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

#End Region

#Region "Initialize Form"

    ' Parameters
    Public Sub New(ByRef aCase As ObjLibCS.BEoptCase, parentFont As Font, Optional reset As Boolean = True)
        Me.Font = parentFont

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'This has to go here, since otherwise it'll get rewritten by the designer
        Try
            ' Asks for 32-bit color with a 24-bit depth buffer; if that mode fails, the control
            ' falls back to OpenTK's default graphics mode.
            GlControl1 = New OpenTK.GLControl(New OpenTK.Graphics.GraphicsMode(32, 24))
        Catch ex As Exception
            GlControl1 = New OpenTK.GLControl
        End Try
        ' The control is added before its layout is set, so it sits inside this control at the
        ' fixed position below.
        Controls.Add(GlControl1)
        With GlControl1
            .BackColor = Color.Black
            .Location = New System.Drawing.Point(457, 74)
            .Name = "GlControl1"
            .Size = New System.Drawing.Size(435, 373)
            .TabIndex = 47
            .VSync = False
        End With
        AddHandler GlControl1.Load, AddressOf GlControl1_Load
        AddHandler GlControl1.MouseDown, AddressOf GlControl1_MouseDown
        AddHandler GlControl1.MouseEnter, AddressOf GlControl1_MouseEnter
        AddHandler GlControl1.MouseLeave, AddressOf GlControl1_MouseLeave
        AddHandler GlControl1.MouseMove, AddressOf GlControl1_MouseMove
        AddHandler GlControl1.MouseUp, AddressOf GlControl1_MouseUp
        AddHandler GlControl1.Paint, AddressOf GlControl1_Paint
        AddHandler GlControl1.Resize, AddressOf GlControl1_Resize

        AddHandler PlanView.SelectSpace, AddressOf PlanView_SelectSpace

        Try
            Me.parentCase = aCase

            'Use case as source of truth
            PlanView.DwgGeo = aCase.DwgGeo
            PlanView.DwgGeo.UpdateFloorSensitivity()
            ' The renderer starts from the rotation and zoom stored on the geometry. It has to be
            ' built after the geometry is assigned and before the plan view is initialized.
            PlanView.DwgGeo.DwgRenderer = New DrawingRendering(GlControl1, PlanView.DwgGeo.RenderingRotateAngleVertical, PlanView.DwgGeo.RenderingRotateAngleZ, PlanView.DwgGeo.RenderingZoomFactor)
            PlanView.Initialize(reset)

            ' Roof pitch combo box
            Dim value As String
            ' Fills the pitch list with "1:12" through "12:12".
            For i = 1 To 12
                value = i.ToString & ":12"
                Me.roofPitchComboBox.Items.Add(value)
            Next

            ' Roof type combo box
            roofTypeComboBox.Items.Clear()
            roofTypeComboBox.Items.Add("Gable")
            roofTypeComboBox.Items.Add("Hip")
            roofTypeComboBox.DisplayMember = "Display"
            roofTypeComboBox.ValueMember = "Value"

            ' Roof structure combo box
            roofStructureComboBox.Items.Clear()
            roofStructureComboBox.Items.Add("Truss, Cantilever")
            roofStructureComboBox.Items.Add("Rafter")
            roofStructureComboBox.DisplayMember = "Display"
            roofStructureComboBox.ValueMember = "Value"

            UpdateDataPanel()
            ' Space buttons may not exist yet; positions are refreshed only when they do.
            If spaceButtons IsNot Nothing Then
                PlanView.DwgGeo.UpdateSpacesVisibilityAndPositions()
                UpdateSpaceButtons()
            End If

        Catch ex As Exception
            ' Setup errors are shown to the user rather than thrown, so the control still gets
            ' created.
            ShowError(ex)
        End Try


    End Sub

#End Region

    Private Sub GeometryControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Unhooks the case's geometry from the plan view before disposing the plan view.
        PlanView.DwgGeo = Nothing
        PlanView.Dispose()
        PlanView = Nothing
        parentCase = Nothing
    End Sub

End Class
