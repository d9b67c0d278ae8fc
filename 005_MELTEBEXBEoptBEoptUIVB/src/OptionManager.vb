Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.UICS

''' <summary>
''' Lists the options of a category with whether each is in the project and in the library. The
''' boxes change that membership, Edit opens the option editor and Copy makes a new option from
''' the selected one. OK saves the changed options; Cancel puts the boxes back.
''' </summary>
Public Class OptionManager
    Inherits Form

    Private WithEvents cmbCategory As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    ''' <summary>
    ''' The grid has three columns: 0 is the option name, 1 is In Project and 2 is In Library; the
    ''' cell handler and the rewrite after each change depend on these indexes.
    ''' </summary>
    Private WithEvents dgvOptions As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents btnEdit As New Button With {.Text = "Edit...", .Dock = DockStyle.Left}
    Private WithEvents btnCopy As New Button With {.Text = "Copy...", .Dock = DockStyle.Left}
    Private WithEvents OK_Button As New Button With {.Text = "OK", .Dock = DockStyle.Right}
    ''' <summary>
    ''' Because this button carries DialogResult.Cancel, the form closes after Cancel_Button_Click
    ''' has put the boxes back; as the form's CancelButton, the Escape key takes the same path.
    ''' </summary>
    Private WithEvents Cancel_Button As New Button With {.Text = "Cancel", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}
    ''' <summary>Each changed option with the membership it had when the dialog opened.</summary>
    Private ReadOnly _originalMembership As New Dictionary(Of [Option], Tuple(Of Boolean, Boolean))
    ''' <summary>
    ''' True while this code writes cell values itself, so DgvOptions_CellValueChanged ignores those
    ''' writes instead of treating them as changes made by the user.
    ''' </summary>
    Private _loading As Boolean

    Public Sub New(ByVal CategoryName As String, ByVal parentFont As Font)
        Me.Font = parentFont
        Me.Text = "Option Manager"
        Me.ClientSize = New Size(620, 440)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        dgvOptions.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Option", .ReadOnly = True, .FillWeight = 300})
        dgvOptions.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "In Project", .FillWeight = 60})
        dgvOptions.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "In Library", .FillWeight = 60})
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.AddRange({btnCopy, btnEdit, Cancel_Button, OK_Button})
        Me.Controls.AddRange({dgvOptions, cmbCategory, buttons})
        Me.CancelButton = Cancel_Button

        ' The library's options that the project lacks are listed too, until the dialog closes.
        BEoptProject.LoadLibraryOnlyData()
        ' Categories are sorted by their group's display order, then by their own. Selecting the
        ' one named CategoryName raises SelectedIndexChanged, which fills the grid.
        For Each cat As Category In BEoptProject.AllCategories.OrderBy(Function(c) c.Group.DisplayOrder).ThenBy(Function(c) c.DisplayOrder)
            cmbCategory.Items.Add(cat)
            If cat.Name = CategoryName Then cmbCategory.SelectedItem = cat
        Next
        ' If no category matched the name, the first one is chosen, so the grid is filled whenever
        ' any category exists.
        If cmbCategory.SelectedItem Is Nothing AndAlso cmbCategory.Items.Count > 0 Then cmbCategory.SelectedIndex = 0
    End Sub

    Private ReadOnly Property SelectedCategory As Category
        Get
            Return TryCast(cmbCategory.SelectedItem, Category)
        End Get
    End Property

    Private ReadOnly Property SelectedOption As [Option]
        Get
            ' With no current row, or a Tag that is not an Option, the result is Nothing, and Edit
            ' and Copy then do nothing.
            If dgvOptions.CurrentRow Is Nothing Then Return Nothing
            Return TryCast(dgvOptions.CurrentRow.Tag, [Option])
        End Get
    End Property

    Private Sub FillOptions()
        ' Setting the flag keeps the adds below from counting as user changes.
        _loading = True
        dgvOptions.Rows.Clear()
        If SelectedCategory IsNot Nothing Then
            ' Deleted options are left out, and the rest are listed in DisplayOrder. Each row's
            ' Tag keeps its Option, so the handlers can map a row back to its object.
            For Each opt As [Option] In SelectedCategory.Options.Where(Function(o) Not o.IsDeleted).OrderBy(Function(o) o.DisplayOrder)
                Dim i As Integer = dgvOptions.Rows.Add(opt.Name, opt.SaveToProject, opt.SaveToLibrary)
                dgvOptions.Rows(i).Tag = opt
                ' An option the project requires gets a read-only row, so neither of its boxes can
                ' be changed.
                dgvOptions.Rows(i).ReadOnly = opt.IsRequiredByProject
            Next
        End If
        _loading = False
    End Sub

    Private Sub CmbCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCategory.SelectedIndexChanged
        FillOptions()
    End Sub

    Private Sub DgvOptions_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvOptions.CurrentCellDirtyStateChanged
        ' A checkbox cell raises CellValueChanged only once its edit is committed. Committing as
        ' soon as it turns dirty makes each click take effect at once, not when the cell loses
        ' focus.
        If dgvOptions.IsCurrentCellDirty Then dgvOptions.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub DgvOptions_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvOptions.CellValueChanged
        ' This skips writes made by the code, the header row (index -1) and the name column (index
        ' 0).
        If _loading OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 1 Then Return
        Dim opt As [Option] = CType(dgvOptions.Rows(e.RowIndex).Tag, [Option])
        Dim value As Boolean = CBool(dgvOptions.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        Try
            UIEventLogger.LogUIEvent("option: " & opt.Name & ", column: " & e.ColumnIndex & ", value: " & value)
            ' Only an option's first change is recorded. If In Project goes True to False and back
            ' to True, the stored tuple still holds True, the value it had when the dialog opened.
            If Not _originalMembership.ContainsKey(opt) Then _originalMembership.Add(opt, Tuple.Create(opt.SaveToProject, opt.SaveToLibrary))
            If e.ColumnIndex = 1 Then opt.SaveToProject = value Else opt.SaveToLibrary = value
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Whether the setter succeeded or threw, both cells are rewritten from the option's actual
        ' properties. A rejected change therefore shows the real state, and the flag stops these
        ' writes from being handled again.
        _loading = True
        dgvOptions.Rows(e.RowIndex).Cells(1).Value = opt.SaveToProject
        dgvOptions.Rows(e.RowIndex).Cells(2).Value = opt.SaveToLibrary
        _loading = False
    End Sub

    Private Sub BtnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            If SelectedOption Is Nothing Then Return
            Using editor As New OptionEditor(SelectedOption, Me.Font)
                If editor.ShowDialog(Me) = DialogResult.OK Then FillOptions()
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Dim source As [Option] = SelectedOption
            If source Is Nothing Then Return
            ' The copy gets a name from GetNewName, built from the names already in the source's
            ' category.
            Dim copy As [Option] = source.DeepCopy(CommonMethods.GetNewName(source.Name, source.Category.Options.Select(Function(o) o.Name).ToList()))
            Using editor As New OptionEditor(copy, Me.Font, source)
                ' On any result other than OK, the copy is removed from the source's category.
                If editor.ShowDialog(Me) <> DialogResult.OK Then source.Category.Options.Remove(copy)
            End Using
            ' The grid is refilled either way, so it shows the added option or no longer lists it.
            FillOptions()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Cursor = Cursors.WaitCursor
            ' Only options whose boxes changed in this dialog are in the dictionary, so only those
            ' are saved here.
            For Each opt As [Option] In _originalMembership.Keys
                opt.Save()
            Next
            Cursor = Cursors.Default
            ' The dialog closes with OK only after every save has succeeded. An exception leaves
            ' it open and shows the error.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Cursor = Cursors.Default
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OptionManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' This releases the library-only data loaded in the constructor, however the dialog was
        ' closed.
        BEoptProject.UnloadLibraryOnlyData()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Each changed option gets back the membership it had when the dialog opened. A
            ' property is set only where it differs from the stored value.
            For Each pair In _originalMembership
                If pair.Key.SaveToProject <> pair.Value.Item1 Then pair.Key.SaveToProject = pair.Value.Item1
                If pair.Key.SaveToLibrary <> pair.Value.Item2 Then pair.Key.SaveToLibrary = pair.Value.Item2
            Next
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
End Class
