''' <summary>
''' Private Optionen des Bemaßungseditors (je Benutzer). InitToolOptions meldet sie an; die
''' Programmoptionen lesen und speichern sie als XML. Vorgaben: schwebendes Hauptformular.
''' </summary>
Public Class ToolPrivateProperties

    Public Enum FormTypes
        MainForm = 0
        GroupsForm = 1
    End Enum

    Public Property FormFloating As Boolean = True

    Public Property FormType As FormTypes = FormTypes.MainForm

End Class
