Imports System.Data.SQLite
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.BEoptUIVB
Imports MELTEBEX.BEopt.ObjLibCS

''' <summary>
''' Projects and cases as the main window's File and Case menus work them, on a new project made from the shipped library.
''' </summary>
<Collection("Main form")>
Public Class ProjectTests
    Implements IDisposable

    Private ReadOnly _form As BEopt_MainForm
    ''' <summary>
    ''' Each test instance gets its own random temp folder for the projects it saves, and Dispose
    ''' deletes it recursively.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Captions of the message boxes that Answer closed, in the order they appeared; an empty list
    ''' means the form showed no message.
    ''' </summary>
    Private ReadOnly _messages As New List(Of String)
    ''' <summary>
    ''' The timer ticks on the form's thread whenever messages are pumped, including inside a modal
    ''' message box's own loop, so Answer can close a box that is waiting on the user.
    ''' </summary>
    Private WithEvents _answer As New Timer With {.Interval = 50}

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' The timer starts before the main form does, so a message box shown during startup is
        ' answered too.
        _answer.Start()
        _form = MainFormTests.StartMainForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _answer.Dispose()
        ' The project is marked clean before CloseProject runs, so closing it raises no save
        ' question; the folder is deleted last, once nothing in the closed project still refers to
        ' its files.
        ApplicationInfo.IsProjectDirty = False
        Run("CloseProject")
        _form.Dispose()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>Calls one of the main form's own (private) routines, or one of a control's.</summary>
    Private Function Run(name As String, ParamArray args As Object()) As Object
        Return RunOn(_form, name, args)
    End Function

    Private Shared Function RunOn(target As Object, name As String, ParamArray args As Object()) As Object
        ' Mono sends every window post to the first thread that made a window, which a test's thread
        ' need not be, so the form's background work reports back through the thread pool.
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        ' Only private or friend instance routines are found, and a wrong name fails with a
        ' NullReferenceException; an exception thrown by the routine itself arrives wrapped in a
        ' TargetInvocationException.
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>Answers each message box the form shows, as a user reading it would, and keeps its caption.</summary>
    Private Sub Answer(sender As Object, e As EventArgs) Handles _answer.Tick
        ' Message boxes are picked out by Mono's internal form type name; ToList copies the
        ' matches first because closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm").ToList()
            _messages.Add(f.Text)
            f.Close()
        Next
    End Sub

    Private Function CaseNames() As String()
        ' Names are listed in tab order, which is the order the assertions compare against.
        Return _form.tbCases.TabPages.Cast(Of CaseTabPage)().Select(Function(t) t.ParentCase.Name).ToArray()
    End Function

    Private Sub SaveAndReopen(file As String)
        Run("SaveProject", file)
        ' Making a new project between the save and the open drops the in-memory cases, so
        ' whatever the form shows afterwards can only have come from the saved file.
        Run("NewProject")
        Run("OpenProject", file, False)
    End Sub

    <Fact>
    Public Sub SavedProjectReopensWithItsCasesModesAndSelections()
        Run("NewCase")
        _form.ParametricModeToolStripMenuItem1.PerformClick()
        Dim design As BEoptDesign = BEoptProject.Cases(1).GetDesign(BEoptDesign.DesignTypeEnum.Parametric)
        ' Selects a second wall option beside the one the new case already has, so after reopening
        ' both R-13 and R-21 are expected as selected.
        design.DesignOptions.First(Function(d) d.Option.Name = "R-21, 2x6").Selected = True

        SaveAndReopen(Path.Combine(_dir, "two cases.BEopt"))

        Assert.Empty(_messages)
        Assert.Equal({"My Case", "My Case (2)"}, CaseNames())
        Dim reopened As BEoptCase = BEoptProject.Cases.Single(Function(c) c.Name = "My Case (2)")
        Assert.Equal(AnalysisModeEnum.parametric, reopened.AnalysisModeID)
        Assert.Equal({"R-13, 2x4", "R-21, 2x6"}, reopened.GetDesign(BEoptDesign.DesignTypeEnum.Parametric).DesignOptions.
                     Where(Function(d) d.Selected AndAlso d.Option.Category.Name = "Wood Stud").Select(Function(d) d.Option.Name).OrderBy(Function(n) n))
        Assert.Equal("My Design", BEoptProject.Cases.Single(Function(c) c.Name = "My Case").ReferenceBuilding.Name)
    End Sub

    <Fact>
    Public Sub RenamedAndDeletedCasesStaySoInTheSavedProject()
        Run("NewCase")
        ' The rename applies to the selected tab, which is the new case; the first case is then
        ' removed, leaving "Better house" as the only case.
        Run("RenameCase", "Better house")
        _form.tbCases.SelectedIndex = 0
        Run("RemoveCase")
        Assert.True(_form.tbCases.SelectedTab.Visible)

        SaveAndReopen(Path.Combine(_dir, "renamed.BEopt"))

        Assert.Equal({"Better house"}, CaseNames())
    End Sub

    <Fact>
    Public Sub ADeletedDesignTabHandsItsPlaceAndTheOptionsToTheNextDesign()
        Dim page As CaseTabPage = _form.tbCases.SelectedTab
        _form.TsbOptions_Click(Nothing, EventArgs.Empty)
        RunOn(page, "TsmNewDesign_Click", Nothing, EventArgs.Empty)
        RunOn(page, "TsmNewDesign_Click", Nothing, EventArgs.Empty)
        ' With the two designs added, index 2 is the third of four tabs; removing it leaves three
        ' tabs, and the design from index 3 should move into its place in the option control.
        page.DesignTabControl.SelectedIndex = 2
        Dim nextDesign As String = page.DesignTabControl.TabPages(3).Text

        RunOn(page, "RemoveDesign")

        Assert.Equal(3, page.DesignTabControl.TabCount)
        Assert.Equal(nextDesign, page.OptionControl.CurrentDesign.Name)
    End Sub

    <Fact>
    Public Sub AProjectFileOfAnotherVersionIsRefusedAndTheOpenProjectStays()
        Dim db As String = Path.Combine(_dir, "newer.Project.sqlite"), file As String = Path.Combine(_dir, "newer.BEopt")
        Using cnn As New SQLiteConnection("Data Source=" & db & ";Version=3;"), cmd As New SQLiteCommand("CREATE TABLE DBSettings (DatabaseVersion TEXT); INSERT INTO DBSettings VALUES ('999.0.0');", cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' Releases the pooled SQLite connection, which can still hold the database file open,
        ' before the file is copied into the archive.
        SQLiteConnection.ClearAllPools()
        Using archive = ZipFile.Open(file, ZipArchiveMode.Create)
            archive.CreateEntryFromFile(db, Path.GetFileName(db))
        End Using
        ' A second case is added first, so the assertions below can show that the failed open left
        ' the current project untouched.
        Run("NewCase")

        Run("OpenProject", file, False)

        Assert.Equal({"Error Opening Project"}, _messages)
        Assert.Equal({"My Case", "My Case (2)"}, CaseNames())
        Assert.Equal(2, BEoptProject.Cases.Count)
    End Sub

    <Fact>
    Public Sub ASaveThatCannotWriteItsFileSaysSoAndTheWindowGoesOn()
        ' The window waits while a worker writes the archive, so the worker's message is answered from another thread.
        Using closer As New Threading.Timer(Sub(state) Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm").ToList().
                                                ForEach(Sub(f) f.Invoke(New MethodInvoker(Sub() Answer(Nothing, EventArgs.Empty)))), Nothing, 100, 100)
            ' The folder does not exist, so the archive cannot be written; the message caught is
            ' expected to be the save error's caption.
            Assert.True(Run("SaveProject", Path.Combine(_dir, "no such folder", "lost.BEopt")))
        End Using

        Assert.Equal({"BEopt Save"}, _messages)
    End Sub

    <Fact>
    Public Sub ASavedProjectIsAmongTheRecentFilesOfTheNextStart()
        Dim file As String = Path.Combine(_dir, "recent.BEopt")
        Run("SaveProject", file)
        ' Reloading the settings from storage makes the next form read the recent-files list as it
        ' was persisted, not as it is held in memory.
        Settings.Default.Reload()

        Using restarted As New BEopt_MainForm()
            RunOn(restarted, "RefreshRecentFilesMenu")
            Assert.Equal(file, restarted.RecentFilesToolStripMenuItem.DropDownItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ANewCaseMadeOnTheOptionsScreenSwitchesWithoutAnError()
        Dim errors As New StringWriter(), stderr As TextWriter = Console.Error
        ' Errors written to Console.Error while switching tabs are captured and checked; the
        ' Finally block restores the real writer even when a step throws.
        Console.SetError(errors)
        Try
            _form.TsbOptions_Click(Nothing, EventArgs.Empty)
            _form.NewCaseToolStripMenuItem.PerformClick()
            _form.tbCases.SelectedIndex = 0
            _form.tbCases.SelectedIndex = 1
        Finally
            Console.SetError(stderr)
        End Try

        Assert.Equal("", errors.ToString())
        Assert.True(CType(_form.tbCases.SelectedTab, CaseTabPage).OptionControl.Visible)
    End Sub

    <Fact>
    Public Sub AProjectHoldsTwentyCasesAtMost()
        ' Cases 2 to 20 are added to the starting case with no message; the twenty-first attempt
        ' shows a box captioned "BEopt", and both counts stay at 20.
        For i As Integer = 2 To 20
            Run("NewCase")
        Next
        Assert.Empty(_messages)

        Run("NewCase")

        Assert.Equal({"BEopt"}, _messages)
        Assert.Equal(20, _form.tbCases.TabPages.Count)
        Assert.Equal(20, BEoptProject.Cases.Count)
    End Sub
End Class
