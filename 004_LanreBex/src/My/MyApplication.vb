' Ergänzung zu My.Application: Info beschreibt die Assembly des Tools selbst.
' ApplicationBase.Info nimmt die Start-Assembly des Prozesses, wenn es eine gibt; unter einem
' Host mit .NET-Programm (Mono, Beispiel-Host, Testlauf) wäre DirectoryPath dann dessen Ordner
' statt des Tools-Ordners, in dem die DLL liegt.
Namespace My
    Partial Friend Class MyApplication
        Private m_ToolInfo As ApplicationServices.AssemblyInfo
        Public Shadows ReadOnly Property Info As ApplicationServices.AssemblyInfo
            Get
                If m_ToolInfo Is Nothing Then m_ToolInfo = New ApplicationServices.AssemblyInfo(GetType(MyApplication).Assembly)
                Return m_ToolInfo
            End Get
        End Property
    End Class
End Namespace
