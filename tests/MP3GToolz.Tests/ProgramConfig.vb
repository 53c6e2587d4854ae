Imports System.Reflection

''' <summary>
''' The tests run in the test host's own AppDomain (xunit.runner.json), where Mono reads the host's
''' .config. This points the process at the test assembly's .config (App.config: the program's
''' settings) and gives ConfigurationManager a fresh client configuration system (an HttpContext leaves
''' System.Web's in its place), so it reads that file as the program does.
''' </summary>
Public Module ProgramConfig
    Public Sub Use()
        Dim setup As AppDomainSetup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain, Nothing), AppDomainSetup)
        setup.ConfigurationFile = GetType(ProgramConfig).Assembly.Location & ".config"
        Dim system As FieldInfo = GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        system.SetValue(Nothing, Activator.CreateInstance(system.FieldType.Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True))
    End Sub
End Module
