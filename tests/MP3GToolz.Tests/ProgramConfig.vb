Imports System.Reflection

''' <summary>
''' The tests run in the test host's own AppDomain (xunit.runner.json), where Mono reads the host's
''' .config. This points the process at the test assembly's .config (App.config: the program's
''' settings) and gives it a fresh configuration system, so ConfigurationManager reads it as the program does.
''' </summary>
Public Module ProgramConfig
    Public Sub Use()
        Dim setup As AppDomainSetup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain, Nothing), AppDomainSetup)
        setup.ConfigurationFile = GetType(ProgramConfig).Assembly.Location & ".config"
        ' A fresh client configuration system, also in place of the one an ASP.NET request context installs.
        Dim client As Type = GetType(Configuration.ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem")
        GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Activator.CreateInstance(client, True))
    End Sub
End Module
