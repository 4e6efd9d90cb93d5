' Stand-in for the CRM's program file (Act7.exe, Act8.exe or ActSage.exe in its install folder),
' which is not here. Build it with the file version and name of the install it stands for:
'   dotnet build stubs/act -p:FileVersion=16.0.0.0 -p:AssemblyName=Act8 -o DIR
' Run in DIR, it registers DIR as InstallPath under HKLM\SOFTWARE\ACT\Install, as the CRM's
' installer would.
Module Act

    Sub Main()
        Dim sFolder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        Registry.LocalMachine.CreateSubKey("SOFTWARE\ACT\Install").SetValue("InstallPath", sFolder)
    End Sub

End Module
