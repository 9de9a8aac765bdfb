Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: lays a fresh $STUBS_HOME from stubs/seed with stubs/env, for one test. The Mono
''' registry is read from one folder per process, so the first fresh home's registry serves the
''' whole test run and a test writes the registry values it needs.
''' </summary>
Public Module StubsHome
    Public ReadOnly RepoRoot As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)

    Private Function FindRoot(ByVal dir As String) As String
        Do Until File.Exists(Path.Combine(dir, "stubs", "env"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    ''' <summary>The store's folder of the seed's global event registrations.</summary>
    Public Const StoreEvents As String = "store/ADMIN/example.com/MBX/SystemMailbox{3F2B8C61-5D4E-4A7B-9C1D-2E6F8A0B4C17}/StoreEvents/GlobalEvents"

    Private Registry As String

    Public Function Fresh() As String
        Dim home As String = Path.Combine(Path.GetTempPath(), "stubs-" & Guid.NewGuid().ToString("N"))
        Dim info As New ProcessStartInfo("bash", "-c "". stubs/env""") With {.WorkingDirectory = RepoRoot, .UseShellExecute = False}
        info.EnvironmentVariables("STUBS_HOME") = home
        Process.Start(info).WaitForExit()
        Environment.SetEnvironmentVariable("STUBS_HOME", home)
        If Registry Is Nothing Then
            Registry = Path.Combine(home, "registry")
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Registry)
        End If
        Return home
    End Function

    ''' <summary>The new-mail registration the installer makes, on or off.</summary>
    Public Sub Register(ByVal home As String, ByVal enabled As Boolean)
        File.WriteAllText(Path.Combine(home, StoreEvents, "SpamKillerNewMailEvent"),
            "contentclass: urn:content-class:storeeventreg" & vbCrLf & "Enabled: " & enabled & vbCrLf & vbCrLf)
    End Sub
End Module
