Imports System.IO.Directory
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.DesignCaseVB

Partial Public Class BEopt_MainForm
    Inherits Form

#Region "Form Control/Events"

    ''' <summary>
    ''' Forwards to the efficiency-costs chart of the selected case. The handlers down to Help all
    ''' target bEoptEfficiencyCostsChartControl1. In the code shown, this form keeps no chart state
    ''' of its own; each click is just passed on.
    ''' </summary>
    Private Sub IncrementalCostsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles incrementalCostsToolStripMenuItem.Click
        ' Both the log call and the chart call sit inside Try. If _selectedTab or its
        ' OutputControl is Nothing at click time, the NullReferenceException goes to the error
        ' form instead of escaping the Click event.
        Try
            ' The click is logged before the chart call, so it is recorded even when the forwarded
            ' call throws.
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' The sender is this form's incrementalCostsToolStripMenuItem rather than the incoming
            ' sender argument. This ties the chart handler to the item declared on this form.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.IncrementalCostsToolStripMenuItem_Click(incrementalCostsToolStripMenuItem, Nothing)
        Catch ex As System.Exception
            ' Catching System.Exception keeps a failure in one chart command inside this handler.
            ' The user sees the error form and the main window stays open.
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles binds this method to the Click event of the ShowDifferencesOnlyToolStripMenuItem
    ''' field, so that field must be declared WithEvents. Renaming the field means changing this
    ''' clause as well.
    ''' </summary>
    Private Sub ShowDifferencesOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowDifferencesOnlyToolStripMenuItem.Click
        Try
            ' ToBEoptString turns the sender into text only for the log line. The real sender
            ' object goes no further, and no handler in this region reads e.
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' As with incremental costs, the form's own item is passed on so the chart handler
            ' gets this menu's toggle.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.ShowDifferencesOnlyToolStripMenuItem_Click(ShowDifferencesOnlyToolStripMenuItem, Nothing)
        Catch ex As System.Exception
            ' The exception is shown and then swallowed, so nothing reaches the code that raised
            ' Click and the menu still works on the next click.
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This item and CopyImageToolStripMenuItem1 both call a chart method named
    ''' CopyImageToolStripMenuItem_Click, but on different chart controls. Which chart gets the copy
    ''' depends on the control path in the call, not on the method name.
    ''' </summary>
    Private Sub CopyImageToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyImageToolStripMenuItem2.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' Copy, export and help commands pass Nothing for both sender and e. The chart
            ' handlers they call get no menu item or event data from this form.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.CopyImageToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This command reaches the cost chart's CopyToolStripMenuItem_Click, which is a different
    ''' method from the CopyDataToolStripMenuItem_Click that CopyDataToolStripMenuItem3 reaches
    ''' below.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' _selectedTab is read again on every click. The command therefore acts on whichever
            ' tab is selected at that moment, and switching tabs retargets these menus without any
            ' rewiring.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.CopyToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Whatever the chart's export handler does, this wrapper adds only the log entry before it and
    ''' the error display around it.
    ''' </summary>
    Private Sub ExportDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exportDataToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' The export result, if there is one, stays inside the chart control. This handler
            ' returns nothing and keeps no state on the form.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.ExportDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CopyDataToolStripMenuItem3 serves the cost chart, and CopyDataToolStripMenuItem2 further
    ''' down serves the end-use chart. Both call a chart method named
    ''' CopyDataToolStripMenuItem_Click on their own control.
    ''' </summary>
    Private Sub CopyDataToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDataToolStripMenuItem3.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' The cost chart is reached through the same OutputControl as the end-use chart, so
            ' both depend on the selected tab having an output control built.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.CopyDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' HelpToolStripMenuItem5 leads to the cost chart's help and HelpToolStripMenuItem4 leads to
    ''' the end-use chart's help. The field a handler names in its Handles clause decides which
    ''' chart answers.
    ''' </summary>
    Private Sub HelpToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem5.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.HelpToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' From here through Help, every command targets bEoptEndUseChartControl1 of the selected tab's
    ''' output control. The view commands only switch which quantity that chart shows.
    ''' </summary>
    Private Sub SourceEnergyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sourceEnergyToolStripMenuItem.Click
        ' This form sets no Checked state on any view item. Each view command only calls the
        ' matching chart method, so any marking of the active view happens outside these handlers.
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SourceEnergyToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Total site energy has its own handler. The electricity, natural gas, oil and propane views
    ''' below each call a separate chart method instead of passing a fuel choice to this one.
    ''' </summary>
    Private Sub SiteEnergyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SiteEnergyToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SiteEnergyToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adding a view means adding both a chart method and a handler on this form in this same Try,
    ''' log and forward form. Nothing in this region dispatches several items through one method.
    ''' </summary>
    Private Sub UtilityBillsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles utilityBillsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.UtilityBillsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A fuel can't be named through the call, because the chart methods take only sender and e and
    ''' both are Nothing here. That is why every fuel needs its own handler.
    ''' </summary>
    Private Sub SiteEnergyElectricityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergyElectricityToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SiteEnergyElectricityToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Natural gas follows the same route as the electricity view, to its own chart method on the
    ''' end-use chart.
    ''' </summary>
    Private Sub SiteEnergyNaturalGasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergyNaturalGasToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SiteEnergyNaturalGasToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Oil has its own chart method as well. A failure in that method is shown by the error form
    ''' and leaves the other views usable.
    ''' </summary>
    Private Sub SiteEnergyOilToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergyOilToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SiteEnergyOilToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Propane is the last of the per-fuel site energy views wired in this region.
    ''' </summary>
    Private Sub SiteEnergyPropaneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergyPropaneToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.SiteEnergyPropaneToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CO2 emissions go to the end-use chart like the energy views do. This handler does no
    ''' calculation or unit conversion.
    ''' </summary>
    Private Sub CO2EmissionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cO2EmissionsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.CO2EmissionsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The capacity view is forwarded unchanged. The units in the item's name are produced by the
    ''' chart method, not by this handler.
    ''' </summary>
    Private Sub HVACCapacitieskBtuhrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HVACCapacitieskBtuhrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.HVACCapacitieskBtuhrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resilience battery hours are another view of the same end-use chart. The selected tab's
    ''' output control must already exist when this item is clicked.
    ''' </summary>
    Private Sub ResilienceBatteryHoursToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResilienceBatteryHoursToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ResilienceBatteryHoursToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' From here the signature uses Object and EventArgs without the System prefix. These are the
    ''' same types as in the handlers above, so the Handles binding is unaffected.
    ''' </summary>
    Private Sub LoadsNotMetToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loadsNotMetToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.LoadsNotMetToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    
    ''' <summary>
    ''' The loads view is independent of the component and design load views below. Each one calls a
    ''' different chart method.
    ''' </summary>
    Private Sub LoadsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.LoadsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Component heating loads and component cooling loads are split into two handlers. The chart
    ''' method receives no argument to tell heating from cooling.
    ''' </summary>
    Private Sub ComponentLoadsHeatingMBtuyrToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ComponentLoadsHeatingMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ComponentLoadsHeatingMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The cooling component loads handler mirrors the heating one above, apart from the chart
    ''' method it calls.
    ''' </summary>
    Private Sub ComponentLoadsCoolingMBtuyrToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ComponentLoadsCoolingMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ComponentLoadsCoolingMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Design loads are forwarded just like annual loads. Any difference between the two views
    ''' lives entirely in the chart methods.
    ''' </summary>
    Private Sub DesignLoadsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DesignLoadsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.DesignLoadsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Component design heating loads has its own chart method, separate from the annual component
    ''' heating view.
    ''' </summary>
    Private Sub ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Component design cooling loads is the last view command for the end-use chart in this
    ''' region.
    ''' </summary>
    Private Sub ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    
    ''' <summary>
    ''' None, by end use and by fuel type choose how the end-use chart groups its bars. Each handler
    ''' forwards only the choice that was clicked.
    ''' </summary>
    Private Sub NoneToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles noneToolStripMenuItem.Click
        ' Choosing no grouping is its own chart call. Which grouping becomes active, and how any
        ' other grouping choice is cleared, is left to the chart method.
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.NoneToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Grouping by end use is forwarded with both arguments Nothing, so the chart handler can't
    ''' tell which form item started it.
    ''' </summary>
    Private Sub ByEndUseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles byEndUseToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ByEndUseToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Grouping by fuel type follows the same route as the other two grouping choices.
    ''' </summary>
    Private Sub ByFuelTypeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles byFuelTypeToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ByFuelTypeToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the first of three Hide toggles on the end-use chart. Each passes its own menu item
    ''' through to the chart.
    ''' </summary>
    Private Sub HideDataLabelsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideDataLabelsToolStripMenuItem.Click
        ' If the chart handler reads the Checked state of the item it is given, the state of this
        ' form's toggle drives the chart.
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' The form's own menu item is passed as sender, not Nothing, so the end-use chart's
            ' handler receives the item the user toggled on this menu rather than one of its own.
            ' The three Hide commands here and the two toggles on the cost chart follow this
            ' pattern. The plain view, copy and help commands pass Nothing for both arguments.
            _selectedTab.OutputControl.bEoptEndUseChartControl1.HideDataLabelsToolStripMenuItem_Click(hideDataLabelsToolStripMenuItem, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The form's own hideConstantEndUsesToolStripMenuItem is passed, so this toggle reaches the
    ''' chart just as the data labels toggle does.
    ''' </summary>
    Private Sub HideConstantEndUsesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideConstantEndUsesToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.HideConstantEndUsesToolStripMenuItem_Click(hideConstantEndUsesToolStripMenuItem, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The production toggle also passes its own item. Changing this to Nothing would stop the
    ''' chart seeing which item was clicked.
    ''' </summary>
    Private Sub HideProductionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideProductionToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.HideProductionToolStripMenuItem_Click(hideProductionToolStripMenuItem, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This copies the end-use chart image. The copy on the cost chart goes through
    ''' CopyImageToolStripMenuItem2 instead.
    ''' </summary>
    Private Sub CopyImageToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyImageToolStripMenuItem1.Click
        ' Both image copies call a chart method with the same name. Only the chart control in the
        ' call path differs, so editing this line changes which chart is copied.
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.CopyImageToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The graph copy calls CopyGraphToolStripMenuItem_Click, which is a different chart method
    ''' from the image copy above.
    ''' </summary>
    Private Sub CopyGraphToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyGraphToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.CopyGraphToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This item calls the end-use chart's ExportDataToolStripMenuItem_Click. The chart's
    ''' CopyDataToolStripMenuItem_Click is reached only through CopyDataToolStripMenuItem2.
    ''' </summary>
    Private Sub CopyDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyDataToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.ExportDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CopyDataToolStripMenuItem2 is the item that calls the end-use chart's
    ''' CopyDataToolStripMenuItem_Click.
    ''' </summary>
    Private Sub CopyDataToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDataToolStripMenuItem2.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.CopyDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Help for the end-use chart goes through the same log and error route as every other command.
    ''' Any help window is opened by the chart method.
    ''' </summary>
    Private Sub HelpToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem4.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEndUseChartControl1.HelpToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the only command here routed to bEoptEnergySavingsChartControl1. No copy, export or
    ''' help item is wired to that chart in this region.
    ''' </summary>
    Private Sub AnnualizedCostsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles annualizedCostsToolStripMenuItem.Click
        ' The savings chart is reached through the same selected tab's OutputControl, so it is
        ' subject to the same Nothing check by exception as the other charts.
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            ' Both arguments are Nothing, as in the other plain view commands. The savings chart
            ' handler gets no menu item from this form.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.AnnualizedCostsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As System.Exception
            ' An error from the savings chart is shown in the same way as errors from the other
            ' two charts.
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

#End Region

End Class
