Imports System.Configuration
Imports Xunit

''' <summary>
''' Loads the stand-in database of the GetAnySql web service anew, with the tests' rows, once for
''' the tests that use it; they run one after another.
''' </summary>
Public Class GetAnySqlDatabase
    Public Const Url As String = "http://127.0.0.1:8091/service.asmx"

    Public Sub New()
        ' Under Mono a test host has no entry assembly, so My.Settings can't read a config file;
        ' point them at the service, as a program's App.config does (examples/Examples/App.config).
        For Each settingsType As Type In {GetType(GetDataByWs.GetDataByWs).Assembly.GetType("GetDataByWs.My.MySettings"),
                                          GetType(CheckWs.gas.Service).Assembly.GetType("CheckWs.gas.My.MySettings")}
            Dim settings As ApplicationSettingsBase = settingsType.GetProperty("Default").GetValue(Nothing)
            settings(settings.Properties.Cast(Of SettingsProperty)().Single().Name) = Url
        Next
        Dim psi As New ProcessStartInfo("mysql", "--default-character-set=utf8mb4") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Using mysql As Process = Process.Start(psi)
            mysql.StandardInput.Write("source database.sql" & vbLf & "source GetAnySqlRows.sql" & vbLf)
            mysql.StandardInput.Close()
            mysql.WaitForExit()
            Assert.Equal(0, mysql.ExitCode)
        End Using
    End Sub
End Class

<CollectionDefinition("GetAnySql")>
Public Class GetAnySqlCollection
    Implements ICollectionFixture(Of GetAnySqlDatabase)
End Class
