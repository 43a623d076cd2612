' Configures log4net from an XML configuration embedded in an assembly's manifest resources.
Imports log4net.Config

Namespace IO
    Public Class LoggingHelper
        Public Shared Sub LoadEmbeddedConfig(ByVal assemblyNamespace As String, ByVal configFileName As String, ByVal asm As System.Reflection.Assembly)
            ' The resource name joins namespace and file name with a dot, so "App" and
            ' "log.config" give "App.log.config".
            Dim configStream As System.IO.Stream = asm.GetManifestResourceStream(assemblyNamespace & "." & configFileName)
            XmlConfigurator.Configure(configStream)
            If configStream IsNot Nothing Then configStream.Close()
        End Sub
    End Class
End Namespace
