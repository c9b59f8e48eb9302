Imports System.IO
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: Xunit.TestFramework("MultiLang.Tests.TestProfile", "MultiLang.Tests")>

''' <summary>
''' Each test run starts as a new user: its own settings folder and application data folder (where the
''' package keeps the global database), so texts one run saved to the translation memory are not
''' found again by the next.
''' </summary>
Public Class TestProfile
    Inherits XunitTestFramework

    Public Sub New(messageSink As IMessageSink)
        MyBase.New(messageSink)
        Dim Profile As String = Path.Combine(Path.GetTempPath(), "MultiLangTestProfile-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Profile, "data"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Profile, "config"))
    End Sub
End Class
