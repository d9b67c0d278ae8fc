' Hosts a toolbar with two combo boxes that edit a case's analysis mode and reference building.
' The constructor fills the reference-building list from the case's current mode. It then pushes
' the case's mode and reference building into the combos, while _isLoading keeps the setters from
' writing back to the case. A user's mode choice first passes ConfirmAnalysisModeChanges, which
' may ask for confirmation and revert the combo. The index-changed handler then applies the new
' mode and rebuilds the reference-building list, and picking a reference building writes it to the
' case.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS


Public Partial Class CaseInputToolStrip
	Inherits UserControl
   ''' <summary>
   ''' Aliases the ComboBox hosted in tscbAnalysis so that its SelectionChangeCommitted event, which
   ''' WinForms raises only for user selections, can be handled here.
   ''' </summary>
   Friend WithEvents CboAnalysisOptions As ComboBox

   ''' <summary>
   ''' When False, the next index change of tscbAnalysis is not applied to the case; starting False
   ''' means the index change made while loading is skipped.
   ''' </summary>
   Private _changeConfirmed As Boolean = False
   ''' <summary>
   ''' Display text of the last accepted mode, used to put the combo back when the user cancels a
   ''' change.
   ''' </summary>
   Private _comboResult As String = String.Empty

   ''' <summary>
   ''' Assigned only in the constructor; while True, the property setters update the combos but
   ''' leave the case untouched.
   ''' </summary>
   Private ReadOnly _isLoading As Boolean = True

   Private ReadOnly _tooltip As New ToolTip

   Public Sub New(ByRef aCase As BEoptCase, ByVal parentFont As Font)
     Me.Font = parentFont
     InitializeComponent()
     Try
       Me.CboAnalysisOptions = Me.tscbAnalysis.ComboBox
       _beoptCase = aCase

       Me.SetReferenceBuilding("")

       Me.AnalysisMode = aCase.AnalysisMode
       _comboResult = aCase.AnalysisMode.Name
       Me.ReferenceBuilding = aCase.ReferenceBuilding

       _isLoading = False
     Catch ex As Exception
       Call ErrorDisplayForm.ShowError(ex)
     End Try
   End Sub

   Private _beoptCase As BEoptCase
   Public Property ParentCase As BEoptCase
     Get
       Return _beoptCase
     End Get
     Set(value As BEoptCase)
       _beoptCase = value
     End Set
   End Property

   Public Property AnalysisMode As AnalysisMode
     Get
       Return _beoptCase.AnalysisMode
     End Get
     Set(value As AnalysisMode)
       If Not _isLoading Then
         _beoptCase.AnalysisMode = value
       End If

       ' The combo is synced even while loading, which is how the constructor shows the case's
       ' existing mode.
       If Not (value Is Nothing) AndAlso Not Me.DesignMode Then
         MapAnalysisModeData()
       End If
     End Set
   End Property

   Public Property ReferenceBuilding As RefBldg
     Get
       Return _beoptCase.ReferenceBuilding
     End Get
     Set(value As RefBldg)
       If Not _isLoading Then
         _beoptCase.ReferenceBuilding = value
       End If
       If Not (value Is Nothing) AndAlso Not Me.DesignMode Then
         MapReferenceBuildingData()
       End If
     End Set
   End Property

   Private Sub MapAnalysisModeData()
     ' Treats the mode's Index as its position in the combo, the same mapping the index-changed
     ' handler casts back to AnalysisModeEnum.
     Me.tscbAnalysis.SelectedIndex = AnalysisMode.Index
     Refresh()
   End Sub

   Private Sub MapReferenceBuildingData()
     Me.tscbRefBldg.SelectedIndex = Me.ReferenceBuilding.Index
     Refresh()
   End Sub

   Public Sub SetReferenceBuilding(ByVal RefBldg As RefBldg)
     ' Matches by name; if no item matches, the current selection stays as it was.
     For Each _name As String In Me.tscbRefBldg.Items
       If _name = RefBldg.Name Then
         Me.tscbRefBldg.Text = RefBldg.Name
       End If
     Next
   End Sub

   ''' <summary>
   ''' Rebuilds the list for the current mode and then chooses, in order: the case's previous
   ''' reference building by name, the Design-type entry named designTabToSelect, or else the first
   ''' item; e.g. with items A, B, C and saved name B, index 1 is selected.
   ''' </summary>
   Public Sub SetReferenceBuilding(Optional ByVal designTabToSelect As String = "")
     Dim saveRef As String = String.Empty
     If Not _beoptCase.ReferenceBuilding Is Nothing Then
       saveRef = _beoptCase.ReferenceBuilding.Name
     End If

     Me.tscbRefBldg.ClearItems()
     Dim i As Integer = 0
     For Each r As RefBldg In Me.AnalysisMode.GetReferenceBuildings(_beoptCase.ApplicationType, _beoptCase)
       Me.tscbRefBldg.AddItem(r.Name)
       If r.Name = saveRef Then Me.tscbRefBldg.SelectedIndex = i
       i = i + 1
     Next

     If Me.tscbRefBldg.SelectedIndex = -1 AndAlso designTabToSelect <> "" Then
       i = 0
       For Each r As RefBldg In Me.AnalysisMode.GetReferenceBuildings(_beoptCase.ApplicationType, _beoptCase)
         If r.Type = RefBldgType.Design And r.Name = designTabToSelect Then
           Me.tscbRefBldg.SelectedIndex = i
           Exit For
         End If
         i = i + 1
       Next
     End If
     If Me.tscbRefBldg.SelectedIndex = -1 Then Me.tscbRefBldg.SelectedIndex = 0
   End Sub

   Private Sub ConfirmAnalysisModeChanges(ByVal sender As Object, ByVal e As EventArgs) Handles CboAnalysisOptions.SelectionChangeCommitted
     Try

       UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

       Dim result As Windows.Forms.DialogResult = Windows.Forms.DialogResult.Cancel
       ' More than one EndUse design brings up the deleting-designs prompt. Otherwise the
       ' multiple-selections prompt appears only if the first Parametric or Optimization design
       ' has multi-selected options (FirstOrDefault gives False when there is none) and the new
       ' item names neither type.
       If Me._beoptCase.Designs.Where(Function(des) des.DesignType = BEoptDesign.DesignTypeEnum.EndUse).Select(Function(des) des).Count > 1 Then
         result = MessageBox.Show(BEoptCommon.Properties.Resources.DeletingMultipleDesigns, BEoptCommon.Properties.Resources.AnalysisModeChangeTitle, MessageBoxButtons.OKCancel)
       ElseIf Me._beoptCase.Designs.Where(Function(des) des.DesignType = BEoptDesign.DesignTypeEnum.Parametric Or des.DesignType = BEoptDesign.DesignTypeEnum.Optimization).Select(Function(des) des.DesignOptions.HasMultiSelectedOptions).FirstOrDefault And Not CboAnalysisOptions.SelectedItem.ToString.Contains(BEoptDesign.DesignTypeEnum.Parametric.ToString) And Not CboAnalysisOptions.SelectedItem.ToString.Contains(BEoptDesign.DesignTypeEnum.Optimization.ToString) Then
         result = MessageBox.Show(BEoptCommon.Properties.Resources.DeletingMultipleSelections, BEoptCommon.Properties.Resources.AnalysisModeChangeTitle, MessageBoxButtons.OKCancel)
       Else
         result = Windows.Forms.DialogResult.OK
       End If

       If result = Windows.Forms.DialogResult.OK Then
         _changeConfirmed = True
       Else
         _changeConfirmed = False
         ' Detaching the handler lets the old item be restored without running the mode switch
         ' again.
         RemoveHandler tscbAnalysis.SelectedIndexChanged, AddressOf TsbAnalysisOptions_SelectedIndexChanged
         tscbAnalysis.SelectedItem = _comboResult
         AddHandler tscbAnalysis.SelectedIndexChanged, AddressOf TsbAnalysisOptions_SelectedIndexChanged
       End If

     Catch ex As Exception
       Call ErrorDisplayForm.ShowError(ex)
     End Try
   End Sub

   Private Sub TsbAnalysisOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscbAnalysis.SelectedIndexChanged
     Try

       UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

       If _changeConfirmed Then
         _comboResult = Me.tscbAnalysis.SelectedItem.ToString()
         ' The combo position is cast straight to AnalysisModeEnum, so the item order must match
         ' the enum order.
         Me.AnalysisMode = AnalysisModeFactory.GetAnalysisModeObject(CType(tscbAnalysis.SelectedIndex, AnalysisModeEnum))
         ' A new mode can offer different reference buildings, so the list is rebuilt and a
         ' selection is made again.
         Me.SetReferenceBuilding("")
       End If
       ' The flag stays True, so later index changes apply directly until a cancelled change
       ' resets it.
       _changeConfirmed = True

     Catch ex As Exception
       Call ErrorDisplayForm.ShowError(ex)
     End Try
   End Sub

   Private Sub TsRefBldg_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscbRefBldg.SelectedIndexChanged
     Try
       UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
       If _beoptCase.HasOutput Then
         ' Indexes a freshly fetched list by combo position, which relies on SetReferenceBuilding
         ' having added the items in the same order. The case is flagged only when it has output
         ' and the chosen building differs from the current one.
         If Not ReferenceBuilding.Index = Me.AnalysisMode.GetReferenceBuildings(_beoptCase.ApplicationType, _beoptCase)(Me.tscbRefBldg.SelectedIndex).Index Then
           _beoptCase.RefBldgChanged = True
         End If
       End If
       Me.ReferenceBuilding = Me.AnalysisMode.GetReferenceBuildings(_beoptCase.ApplicationType, _beoptCase)(Me.tscbRefBldg.SelectedIndex)
     Catch ex As Exception
       Call ErrorDisplayForm.ShowError(ex)
     End Try
   End Sub

   Private Sub CaseInputToolStrip_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
     ' Drops this control's reference to the case once it is disposed.
     Me.ParentCase = Nothing
   End Sub

 End Class
