Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' Formular des Bemaßungseditors für Bemaßungsgruppen. ToolCommands übergibt ihm den laufenden Befehl in SECmd.
''' </summary>
Public Class frmMainGroups
    Inherits System.Windows.Forms.Form

    Private _SECmd As Command

    Public Sub New()
        Me.Text = MY_NAME
    End Sub

    Public Property SECmd() As Command
        Get
            Return _SECmd
        End Get
        Set(ByVal value As Command)
            _SECmd = value
        End Set
    End Property

End Class
