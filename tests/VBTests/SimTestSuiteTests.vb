''' <summary>
''' The simulation test suite run from the program's command line: it writes one building
''' description per option for each shipped geometry input, then ends the program.
''' </summary>
<Collection("Main form")>
Public Class SimTestSuiteTests

    <Fact>
    Public Sub SimTestSuiteWritesOneBuildingPerOption()
        Dim dir As String = Path.GetDirectoryName(GetType(SimTestSuiteTests).Assembly.Location)
        Dim outDir As String = Path.Combine(dir, "Tests", "Simulation", "Outputs", "house")
        Using p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(dir, "MELTEBEX.BEopt.BEoptUIVB.exe") & """ --simTestSuite") With {.UseShellExecute = False, .WorkingDirectory = dir})
            Dim ended As Boolean = p.WaitForExit(120000)
            If Not ended Then p.Kill()
            Assert.True(ended)
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.Contains("<AFUE>0.95</AFUE>", File.ReadAllText(Path.Combine(outDir, "furnace_gas_95%_afue.xml")))
        Assert.Contains("<SEER>16</SEER>", File.ReadAllText(Path.Combine(outDir, "central_air_conditioner_seer_16.xml")))
    End Sub
End Class
