' Keeps a shared list, built once, of air-flow field-output entries and looks up a display name by
' DATA_FOV value. Each entry pairs a DATA_FOV value with a variable name and units. The shared
' constructor fills the list before any member is used, and Get_KaFOVName scans it in list order.
Imports SYMENIA.SVSFEModels.Materials
Namespace SVSFEModels.SVAirFlow

    Public Class ConstantTables
#Region "List"
        Private Shared _AirKaFOVList As ArrayList = New ArrayList()
        Shared Sub New()

            AddAirKaFOV()
        End Sub


        Private Shared Sub AddAirKaFOV()
            Dim a As New AIR_KaFOV
            a.kaDataFOV = Materials.SVAirFlow.DATA_FOV.UA
            a.varName = "ua"
            a.units = "Stress"

            ' AIR_KaFOV is a structure, so Add stores a boxed copy, and reusing a below leaves the
            ' stored UA entry unchanged.
            _AirKaFOVList.Add(a)

            a.kaDataFOV = Materials.SVAirFlow.DATA_FOV.SA
            a.varName = "Sa"
            a.units = ""
            _AirKaFOVList.Add(a)
        End Sub


        Public Shared ReadOnly Property Air_KaFOVList() As ArrayList
            Get
                Return _AirKaFOVList
            End Get
        End Property
        Public Structure AIR_KaFOV
            Dim kaDataFOV As Materials.SVAirFlow.DATA_FOV
            Dim varName As String
            Dim units As String
        End Structure

        Public Shared Function Get_KaFOVName(ByVal intFOV As Materials.SVAirFlow.DATA_FOV) As String
            ' This is returned when no entry matches; otherwise the first match wins, e.g. SA
            ' gives "Sa".
            Get_KaFOVName = "Variable"
            For i As Integer = 0 To Air_KaFOVList.Count - 1
                Dim waterDensity As AIR_KaFOV = CType(Air_KaFOVList.Item(i), AIR_KaFOV)
                If waterDensity.kaDataFOV = intFOV Then
                    Get_KaFOVName = waterDensity.varName
                    Exit For
                End If
            Next
        End Function
#End Region
    End Class

End Namespace
