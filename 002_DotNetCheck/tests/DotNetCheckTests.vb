Imports System.Diagnostics
Imports System.Xml

<Assembly: CollectionBehavior(MaxParallelThreads:=8)>

''' <summary>
''' A temporary folder with its own registry (MONO_REGISTRY_PATH), a CRM install folder "crm" and
''' an App.exe; DotNetCheck.exe runs there as a user runs it.
''' </summary>
Public Class Sandbox
    Implements IDisposable

    ''' <summary>
    ''' The test build folder holds DotNetCheck.exe and the version folders under "act" that Install
    ''' copies from.
    ''' </summary>
    Private Shared ReadOnly BinFolder As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A random folder per sandbox keeps tests that run in parallel, up to eight threads, from
    ''' sharing files or registry.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "dnc-" & Path.GetRandomFileName())
    Public ReadOnly App As String = Path.Combine(Root, "App.exe")
    ''' <summary>
    ''' The config that the tool writes and removes is the application path plus ".config".
    ''' </summary>
    Public ReadOnly Config As String = App & ".config"
    Private ReadOnly Crm As String = Path.Combine(Root, "crm")

    Public Sub New()
        Directory.CreateDirectory(Crm)
        ' An empty file is enough: only its existence matters, as deleting it gives the not-found
        ' error.
        File.WriteAllText(App, String.Empty)
    End Sub

    ''' <summary>Puts the stand-in built with file version sVersion into the install folder as sName.</summary>
    Public Sub Install(ByVal sVersion As String, ByVal sName As String, Optional ByVal bRegister As Boolean = True)
        File.Copy(Path.Combine(BinFolder, "act", sVersion, "Act8.exe"), Path.Combine(Crm, sName))
        ' With bRegister the copied program is run once under the sandbox registry; otherwise the
        ' file only lies in the folder.
        If bRegister Then Run(Path.Combine(Crm, sName))
    End Sub

    Public Function Check(ByVal ParamArray args() As String) As Result
        Return Run(Path.Combine(BinFolder, "DotNetCheck.exe"), args)
    End Function

    Private Function Run(ByVal sExe As String, ByVal ParamArray args() As String) As Result
        ' The program path is quoted, and the arguments follow it joined by single spaces.
        Dim oInfo As New ProcessStartInfo("mono", """" & sExe & """ " & String.Join(" ", args))
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        oInfo.RedirectStandardError = True
        ' MONO_IOMAP=all lets paths match regardless of case and path separator.
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Each sandbox has its own registry folder, so what one test installs is not seen by
        ' another.
        oInfo.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Root, "registry")
        Using oProcess As Process = Process.Start(oInfo)
            ' Both streams are read to their end before waiting, and joined into one text that the
            ' asserts search.
            Dim sOutput As String = oProcess.StandardOutput.ReadToEnd() & oProcess.StandardError.ReadToEnd()
            ' A run that has not ended after 30 seconds is killed.
            If Not oProcess.WaitForExit(30000) Then oProcess.Kill()
            Return New Result With {.ExitCode = oProcess.ExitCode, .Output = sOutput}
        End Using
    End Function

    Public Function ConfigValue(ByVal sXPath As String) As String
        Dim oDoc As New XmlDocument()
        oDoc.Load(Config)
        Dim oNode As XmlNode = oDoc.SelectSingleNode(sXPath)
        ' Nothing means the XPath matched no node, which lets tests assert that an attribute is
        ' absent.
        Return If(oNode Is Nothing, Nothing, oNode.Value)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting recursively removes the application, the config, the install folder and the
        ' registry in one step.
        Directory.Delete(Root, True)
    End Sub

    Public Class Result
        Public ExitCode As Integer
        Public Output As String
    End Class
End Class

Public Class HelpTests
    <Theory>
    <InlineData("")>
    <InlineData("/F")>
    <InlineData("/F App.exe /R some")>
    Public Sub ShowsUsage(ByVal sArgs As String)
        Using o As New Sandbox
            File.WriteAllText(o.Config, "<configuration/>")
            ' "App.exe" in the data is replaced by the sandbox's full application path.
            Dim r As Sandbox.Result = o.Check(sArgs.Replace("App.exe", o.App))
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.Contains("Example: DotNetCheck /F ""ApplicationPath"" [/R ALL]", r.Output)
            Assert.True(File.Exists(o.Config))
        End Using
    End Sub
End Class

Public Class RemoveTests
    <Fact>
    Public Sub RemovesTheConfigWithRAll()
        Using o As New Sandbox
            File.WriteAllText(o.Config, "<configuration/>")
            ' Switches and ALL match regardless of case: here "/f" and "/r", and "all" in the next
            ' test.
            Dim r As Sandbox.Result = o.Check("/f", o.App, "/r", "ALL")
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.Contains("Config file '" & o.Config & "' removed.", r.Output)
            Assert.False(File.Exists(o.Config))
        End Using
    End Sub

    <Fact>
    Public Sub RemovingAMissingConfigIsAnError()
        Using o As New Sandbox
            Dim r As Sandbox.Result = o.Check("/F", o.App, "/R", "all")
            ' Removing a config that does not exist fails with exit code 1.
            Assert.Equal(1, r.ExitCode)
            Assert.Contains("Error: File '" & o.Config & "' not found.", r.Output)
        End Using
    End Sub
End Class

Public Class RuntimeVersionTests
    <Theory>
    <InlineData("9", "Act7.exe", "v1.1.4322")>
    <InlineData("9.0.0.1", "Act8.exe", "v2.0.50727")>
    <InlineData("15", "ActSage.exe", "v2.0.50727")>
    <InlineData("15.0.0.1", "Act8.exe", "v4.0")>
    Public Sub WritesTheRuntimeOfTheInstalledVersion(ByVal sVersion As String, ByVal sName As String, ByVal sRuntime As String)
        Using o As New Sandbox
            o.Install(sVersion, sName)
            Dim r As Sandbox.Result = o.Check("/F", o.App)
            Assert.True(r.ExitCode = 0, r.Output)
            Assert.Contains("CRM version: " & sVersion, r.Output)
            Assert.Equal(sRuntime, o.ConfigValue("configuration/startup/supportedRuntime/@version"))
            ' useLegacyV2RuntimeActivationPolicy="true" is written only together with v4.0.
            Assert.Equal(If(sRuntime = "v4.0", "true", Nothing), o.ConfigValue("configuration/startup/@useLegacyV2RuntimeActivationPolicy"))
        End Using
    End Sub

    <Fact>
    Public Sub TakesTheFirstProgramFileFound()
        Using o As New Sandbox
            o.Install("9", "ActSage.exe")
            ' Only the version-9 file is run, yet the result is v4.0, so the version is taken from
            ' the unrun program file that is found first.
            o.Install("15.0.0.1", "Act8.exe", False)
            Assert.Equal(0, o.Check("/F", o.App).ExitCode)
            Assert.Equal("v4.0", o.ConfigValue("configuration/startup/supportedRuntime/@version"))
        End Using
    End Sub

    <Fact>
    Public Sub KeepsAnExistingConfigAndSavesOnlyAChange()
        Using o As New Sandbox
            o.Install("15", "Act8.exe")
            ' The existing config has an extra appSetting and a wrong runtime. The tool rewrites
            ' only the runtime, keeps the appSetting and adds no policy attribute for v2.0.50727.
            File.WriteAllText(o.Config, "<configuration><appSettings><add key=""k"" value=""v""/></appSettings><startup><supportedRuntime version=""v4.0""/></startup></configuration>")
            Assert.Equal(0, o.Check("/F", o.App).ExitCode)
            Assert.Equal("v2.0.50727", o.ConfigValue("configuration/startup/supportedRuntime/@version"))
            Assert.Equal("v", o.ConfigValue("configuration/appSettings/add/@value"))
            Assert.Null(o.ConfigValue("configuration/startup/@useLegacyV2RuntimeActivationPolicy"))

            Dim sRight As String = "<configuration><startup><supportedRuntime version=""v2.0.50727""/></startup></configuration>"
            File.WriteAllText(o.Config, sRight)
            Assert.Equal(0, o.Check("/F", o.App).ExitCode)
            ' A config that is already right is not rewritten: its text stays exactly as written.
            Assert.Equal(sRight, File.ReadAllText(o.Config))
        End Using
    End Sub
End Class

Public Class InstallErrorTests
    <Fact>
    Public Sub NoInstallFolder()
        Using o As New Sandbox
            ' The crm folder exists, but nothing was installed and run, so no install folder is
            ' known.
            Dim r As Sandbox.Result = o.Check("/F", o.App)
            Assert.Equal(1, r.ExitCode)
            Assert.Contains("Error: No installation folder of the CRM found.", r.Output)
        End Using
    End Sub

    <Fact>
    Public Sub NoVersionInTheInstallFolder()
        Using o As New Sandbox
            ' Setup.exe is not taken as a program file of the CRM, so no version is found and no
            ' config is written.
            o.Install("9", "Setup.exe")
            Dim r As Sandbox.Result = o.Check("/F", o.App)
            Assert.Equal(1, r.ExitCode)
            Assert.Contains("Error: No application version of the CRM found in", r.Output)
            Assert.False(File.Exists(o.Config))
        End Using
    End Sub
End Class

Public Class ApplicationErrorTests
    <Fact>
    Public Sub ApplicationMissing()
        Using o As New Sandbox
            o.Install("9", "Act7.exe")
            ' Once the application is deleted the tool stops with exit code 1 before writing a
            ' config.
            File.Delete(o.App)
            Dim r As Sandbox.Result = o.Check("/F", o.App)
            Assert.Equal(1, r.ExitCode)
            Assert.Contains("Error: File '" & o.App & "' not found.", r.Output)
            Assert.False(File.Exists(o.Config))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigThatIsNotXmlIsLeftAlone()
        Using o As New Sandbox
            o.Install("9", "Act7.exe")
            ' A config that is not XML makes the tool exit with 1 and leaves the file untouched.
            File.WriteAllText(o.Config, "no xml")
            Dim r As Sandbox.Result = o.Check("/F", o.App)
            Assert.Equal(1, r.ExitCode)
            Assert.Contains("Error: Unable to load file '" & o.Config & "'.", r.Output)
            Assert.Equal("no xml", File.ReadAllText(o.Config))
        End Using
    End Sub
End Class
