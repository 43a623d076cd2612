' Switches a drawing sheet's active layer to a named layer, creating that layer if it is missing,
' and can later switch back. SwitchToLayer records the name of the layer that was active before
' the switch and the name of the layer it switched to. RestoreOldLayer reads both recorded names,
' so it must run after SwitchToLayer on the same instance. Layers are found by a case-insensitive
' name search, and the helpers release the intermediate COM objects they obtain.
Option Explicit On

Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports SolidEdgeDraft_VALRETIA
Public Class SELayer

    Private _OriginalLayerName As String
    Private _TargetLayerName As String

    Public Sub New()

    End Sub

    Public ReadOnly Property LayerName() As String
        Get
            Return _TargetLayerName
        End Get
    End Property

    Public ReadOnly Property OriginalLayerName() As String
        Get
            Return _OriginalLayerName
        End Get
    End Property

    Public Sub SwitchToLayer(ByRef CurrentSheet As Sheet, ByVal Name As String, ByVal MakeLocateble As Boolean)
        Dim Layers As Layers = Nothing
        Dim ALayer As Layer = Nothing, AnewLayer As Layer = Nothing

        ALayer = Nothing
        ' Clearing the target name first means a failed switch leaves RestoreOldLayer with nothing
        ' to undo, because it exits when this name is empty.
        _TargetLayerName = ""

       Try
            Layers = CurrentSheet.Layers
            ALayer = Layers.ActiveLayer
            _OriginalLayerName = ALayer.Name
        Catch ex As Exception
            ' If the active layer cannot be read, the original name is left empty.
            _OriginalLayerName = ""
        Finally
            ReleaseCOM(ALayer)
        End Try

        AnewLayer = GetLayerByName(CurrentSheet, Name)
        If AnewLayer IsNot Nothing Then
            Try
                AnewLayer.Activate()
                _TargetLayerName = Name
            Catch ex As Exception
                _TargetLayerName = ""
            End Try
        Else
            ' No layer of that name exists, so one is added to the sheet's layer collection and
            ' activated.
            Try
                AnewLayer = Layers.Add(Name)
                AnewLayer.Activate()
                _TargetLayerName = Name
            Catch ex As Exception
                _TargetLayerName = ""
            End Try
        End If
        ' Locatable is applied to the target layer whether it was found or newly added.
        If AnewLayer IsNot Nothing Then AnewLayer.Locatable = MakeLocateble
        Layers.Application.DoIdle()
        ReleaseCOM(AnewLayer)
        ReleaseCOM(Layers)


    End Sub

    Public Sub RestoreOldLayer(ByRef CurrentSheet As Sheet)
        Dim Layers As Layers = Nothing
        Dim ALayer As Layer = Nothing, AnewLayer As Layer = Nothing
        Dim LayerName As String

        ALayer = Nothing
        LayerName = ""
        ' Nothing is restored unless SwitchToLayer recorded a target layer.
        If _TargetLayerName = "" Then Exit Sub
        Try
            Layers = CurrentSheet.Layers
            ALayer = Layers.ActiveLayer
            LayerName = ALayer.Name
        Catch ex As Exception
        End Try
        ' If the target layer is still active, it is hidden and shown again and made not locatable
        ' before the original layer is brought back.
        If _TargetLayerName = LayerName Then
            Try
              ALayer.Show = False
              ALayer.Show = True
              ALayer.Locatable = False
            Catch ex As Exception
            Finally
                ReleaseCOM(ALayer)
            End Try
        Else
            ReleaseCOM(ALayer)
        End If

        ' For example, after switching from "Default" to "Notes", this reactivates "Default" and
        ' shows it. If no layer matches the name, the lookup returns Nothing and the activation
        ' attempt ends inside the Try.
        If _OriginalLayerName <> LayerName Then
            AnewLayer = GetLayerByName(CurrentSheet, _OriginalLayerName)
            Try
                AnewLayer.Activate()
                AnewLayer.Show = True
            Catch ex As Exception
            Finally
                ReleaseCOM(AnewLayer)
            End Try
        End If
        Layers.Application.DoIdle()
        ReleaseCOM(Layers)

    End Sub

    ''' <summary>
    ''' The returned layer is not released here, so the caller holds that COM reference. Nothing is
    ''' returned if the lookup fails.
    ''' </summary>
    Public Function GetActiveLayer(ByRef CurrentSheet As Sheet) As Layer
        Dim Layers As Layers = Nothing
        Dim ALayer As Layer = Nothing
        Try
            Layers = CurrentSheet.Layers
            ALayer = Layers.ActiveLayer
        Catch ex As Exception
            ALayer = Nothing
        Finally
            ReleaseCOM(Layers)
        End Try
        Return ALayer
    End Function


    ''' <summary>
    ''' Compares lowercased names through 1-based Item indexing, so "LAYER1" matches "Layer1".
    ''' Returns the first match unreleased, or Nothing if no layer matches or an error occurs. Each
    ''' non-matching layer is released as the loop moves on.
    ''' </summary>
    Public Function GetLayerByName(ByRef CurrentSheet As Sheet, ByVal Name As String) As Layer
        Dim Layers As Layers = Nothing
        Dim tmpName As String, LayerToAct As Layer = Nothing, i As Integer, ALayer As Layer

        LayerToAct = Nothing
        Try
            Layers = CurrentSheet.Layers
            If Layers.Count > 0 Then
                tmpName = LCase(Name)
                For i = 1 To Layers.Count
                    ALayer = Layers.Item(i)
                    If LCase(ALayer.Name) = tmpName Then
                        LayerToAct = ALayer
                        Exit For
                    End If
                    ReleaseCOM(ALayer)
                Next
            End If
        Catch ex As Exception

        End Try
        ReleaseCOM(Layers)
        Return LayerToAct
    End Function

    ''' <summary>
    ''' Setting the parameter to Nothing changes only the local copy, because the reference is
    ''' passed ByVal.
    ''' </summary>
    Private Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub
End Class
