''' <summary>
''' Gemeinsame Hilfsroutinen des Tools.
''' </summary>
Module ToolBase

    ''' <summary>
    ''' Heißt der Startordner "tools" (beliebige Schreibweise), liegt Languages daneben, sonst darin.
    ''' Beispiel: C:\X\Tools ergibt C:\X\Languages, C:\X\Bin ergibt C:\X\Bin\Languages.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim Ini As IO.DirectoryInfo = New IO.DirectoryInfo(Startpath)
        Dim LangPath As String

        If Ini.Name.ToLower = "tools" Then
            LangPath = Ini.Parent.FullName
        Else
            LangPath = Ini.FullName
        End If

        Return LangPath + "\Languages"

    End Function

End Module
