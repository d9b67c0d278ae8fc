Imports MELTEBEX.BEopt.BEoptCommon

''' <summary>
''' Single-instance regression harness. The XML generated for each .inp file is compared with the
''' .xml of the same base name in the test directory.
''' </summary>
Class DrawingTestSuite
    Private Shared _instance As DrawingTestSuite
    Private _DwgGeo As ObjLibVB.DrawingGeometry
    Private Shared ReadOnly TestGeometryDirectory As String = IO.Path.Combine(ApplicationInfo.StartupPath, "..\..\") & Properties.Settings.Default.TestGeometryDirectory
    Const TestExtension As String = "inp"
    Const TestExtensionOut As String = "xml"
    Const TestFormat As String = "00000"
    Private _GetRenderingOptions As String  ' this variable contains the rendering options to use for drawing textures

    Private _IsRunningTestSuite As Boolean

    Private _CurrentTestNumber As String ' Considered the ActiveTestNumber

    Private IgnoreVars() As String
    Public Property DwgGeo() As ObjLibVB.DrawingGeometry
        Get
            Return Me._DwgGeo
        End Get
        Set(ByVal value As ObjLibVB.DrawingGeometry)
            Me._DwgGeo = value
        End Set
    End Property
    Public Property GetRenderingOptions() As String
        Get
            Return _GetRenderingOptions
        End Get
        Set(ByVal Value As String)
            _GetRenderingOptions = Value
        End Set
    End Property
    Public Property IsRunningTestSuite() As Boolean
        Get
            Return _IsRunningTestSuite
        End Get
        Set(ByVal value As Boolean)
            _IsRunningTestSuite = value
        End Set
    End Property

    Public Property CurrentTestNumber() As String
        Get
            Return _CurrentTestNumber
        End Get
        Set(ByVal value As String)
            _CurrentTestNumber = value
        End Set
    End Property

    Sub New(ByRef geometry As ObjLibVB.DrawingGeometry)
        Me.DwgGeo = geometry
    End Sub

    Protected Sub New()

    End Sub
    ''' <summary>
    ''' The geometry argument is used only when the instance is created or still has no geometry.
    ''' Otherwise it is ignored.
    ''' </summary>
    Public Shared Function GetTestSuiteInstance(ByRef geometry As ObjLibVB.DrawingGeometry) As DrawingTestSuite
        If _instance Is Nothing Then
            _instance = New DrawingTestSuite(geometry)
        Else
            If _instance.DwgGeo Is Nothing Then
                _instance.DwgGeo = geometry
            End If
        End If
        Return _instance
    End Function

    Private Sub InitIgnoreVars()
        ' ReDim (2) allocates indices 0 to 2, and index 0 stays Nothing.
        ReDim IgnoreVars(2)
        IgnoreVars(1) = "@FloorShapeX"
        IgnoreVars(2) = "@FloorShapeY"
    End Sub

    Public Sub RunAllGeometryTests()
        ' Disable BEopt_MainForm while test is running

        BEopt_MainForm.Enabled = False
        RunTestSuite()
    End Sub

    Public Sub RunTestSuite(Optional ByRef SingleTestNum As Integer = -1)
        Dim TestCount As Integer
        Dim TableCount As Integer
        ' Test numbers come from the five-digit file prefix, and prefixes above 32767 do not fit a
        ' Short.
        Dim TestNum As Short 'test num from file may be less than the table number if a test table number is muted/removed
        Dim SuiteFailed() As Boolean
        Dim FailedTests As String = ""

        CommonMethods.MkDirIfNotExists(TestGeometryDirectory, 5, 1000, Nothing)
        TestCount = GetNumTests()
        ReDim SuiteFailed(TestCount)

        InitIgnoreVars()
        _IsRunningTestSuite = True
        For TableCount = 0 To TestCount - 1
            ' Every call lists the directory again. Test order follows Directory.GetFiles, which
            ' does not guarantee sorted names.
            TestNum = GetTestNumFromFileNum(TableCount)
            CurrentTestNumber = TestNum.ToString(TestFormat)  ' Save Formatted Test Number
            ' The default of -1 runs every test. Any other value runs only the test with that
            ' number.
            If SingleTestNum = -1 Or TestNum = SingleTestNum Then
                SuiteFailed(TableCount) = Not ValidateDrawing(TestNum, True)
                If SuiteFailed(TableCount) Then FailedTests = FailedTests & CurrentTestNumber & " "
                ' Lets the UI repaint and process input between tests.
                System.Windows.Forms.Application.DoEvents()
            End If
        Next
        _IsRunningTestSuite = False
        If FailedTests <> "" Then MsgBox("Failed tests: " & FailedTests)
    End Sub

    Private Sub CreateTestOutputFile(ByRef VarText As String, ByRef OutputFileName As String)
        Dim OutputFileNumber As Integer
        Dim LineNum As Integer
        Dim lines() As String
        OutputFileNumber = FreeFile()
        FileOpen(OutputFileNumber, OutputFileName, OpenMode.Output)
        lines = Split(VarText, Environment.NewLine)
        For LineNum = 0 To UBound(lines)
            PrintLine(OutputFileNumber, lines(LineNum))
        Next
        FileClose(OutputFileNumber)
    End Sub

    Private Function GetTestNumFromFileNum(ByRef FileNum As Integer) As Short
        Dim FileCount As Integer
        Dim FileNames(0) As String
        Call GetFilesWithExtension(TestExtension, TestGeometryDirectory, FileCount, FileNames)
        ' The first five characters of the file name must convert to a number, or the conversion
        ' throws.
        GetTestNumFromFileNum = Left(FileNames(FileNum), Len(TestFormat))
    End Function

    Private Function GetTestFileName(ByRef TestNum As Short) As String
        Dim TestCount As Integer
        Dim TestCounter As Integer
        Dim TestNumStr As String
        Dim FileNames(0) As String

        TestNumStr = TestNum.ToString(TestFormat) 'Ensure that test num is five digit format
        Call GetFilesWithExtension(TestExtension, TestGeometryDirectory, TestCount, FileNames)
        For TestCounter = 0 To TestCount - 1
            If (Left(FileNames(TestCounter), Len(TestFormat)) = TestNumStr) Then
                GetTestFileName = FileNames(TestCounter)
                Exit Function
            End If
        Next
        GetTestFileName = "" 'If not test file is found return a zero length string
        Exit Function
    End Function
    Private Function ValidateDrawing(ByRef TestNum As Short, _
        ByRef PerformTest As Boolean) As Boolean
        Dim xmlDoc As String
        xmlDoc = ObjLibCS.BEoptXML.CreateXMLFromGeometry(ObjLibCS.BEoptProject.Cases(0), DwgGeo, False, TestGeometryDirectory & GetTestFileName(TestNum), Application.ProductVersion)
        ' When PerformTest is False, nothing is compared and the default False is returned.
        If PerformTest Then ValidateDrawing = CompareResults(xmlDoc, GetTestFileName(TestNum))
    End Function

    Private Function CompareResults(ByRef xmlStr As String, ByRef TestFileName As String) As Boolean
        'Returns false if compare failed
        Dim FileNum As Integer
        Dim line As String
        Dim OutputFileName As String
        Dim ReferenceFileText As String = ""
        OutputFileName = TestGeometryDirectory & IO.Path.GetFileNameWithoutExtension(TestFileName) & "." & TestExtensionOut
        ' When no reference exists, the current output becomes the reference and the test still
        ' counts as failed.
        If Not IO.File.Exists(OutputFileName) Then
            'If test output file is not in test directory then copy
            'current output to test directory
            CreateTestOutputFile(xmlStr, OutputFileName)
            Return False
        End If
        FileNum = FreeFile()
        FileOpen(FileNum, OutputFileName, OpenMode.Input)
        ' Lines are rejoined with the XML's own line break (Environment.NewLine) and the final
        ' separator is trimmed. This reproduces text that CreateTestOutputFile wrote one line at a time.
        Do While Not EOF(FileNum)
            line = LineInput(FileNum)
            ReferenceFileText = ReferenceFileText & line & Environment.NewLine
        Loop
        If Len(ReferenceFileText) > 0 Then
            ReferenceFileText = Left(ReferenceFileText, Len(ReferenceFileText) - Len(Environment.NewLine))
        End If
        FileClose(FileNum)
        ' On a mismatch the reference is kept and the new output is written beside it with a
        ' .failed suffix.
        If (xmlStr <> ReferenceFileText) Then
            'If a test results do not match keep the test output
            'file and create a separate file with the failed
            'results to show that the test failed
            CreateTestOutputFile(xmlStr, OutputFileName & ".failed")
            Return False
        End If
        Return True
    End Function

    Private Function GetNumTests() As Integer
        'returns number ot test files
        Dim FileCount As Integer
        Dim FileNames(0) As String
        Call GetFilesWithExtension(TestExtension, TestGeometryDirectory, FileCount, FileNames)
        GetNumTests = FileCount
    End Function

    Public Shared Sub GetFilesWithExtension(ByRef Extension As String, ByVal FilePath As String, ByRef NumberOfFiles As Integer, ByRef FileNames() As String)
        Dim Ext As String
        Dim FileArray() As String
        Dim FileNumber As Integer
        ' The array holds 5001 names, so more matching files than that raise an index error.
        ReDim FileNames(5000)
        ' Gives exactly one trailing backslash. Both "C:\tests" and "C:\tests\" become
        ' "C:\tests\".
        FilePath = (FilePath + "\").Replace("\\", "\")
        ' With a three-letter extension, this pattern also matches longer extensions that begin
        ' with the same three letters.
        FileArray = System.IO.Directory.GetFiles(FilePath, "*." + Extension)
        NumberOfFiles = FileArray.Length
        FileNumber = 0
        For Each Ext In FileArray
            FileNames(FileNumber) = IO.Path.GetFileName(Ext)
            FileNumber = FileNumber + 1
        Next
    End Sub

End Class
