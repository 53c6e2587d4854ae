Imports System.Reflection

''' <summary>
''' The tests run in the test host's own AppDomain (xunit.runner.json), where Mono reads the host's
''' .config. This points the process at the test assembly's .config (App.config: the program's
''' settings) and drops Mono's cached copy, so ConfigurationManager reads it as the program does.
''' </summary>
Public Module ProgramConfig
    Public Sub Use()
        Dim setup As AppDomainSetup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain, Nothing), AppDomainSetup)
        setup.ConfigurationFile = GetType(ProgramConfig).Assembly.Location & ".config"
        Dim system As Object = GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        system.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(system, Nothing)
    End Sub
End Module
