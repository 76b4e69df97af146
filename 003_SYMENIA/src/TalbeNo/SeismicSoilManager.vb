' Keeps the ordered list of soil materials for a project and offers add, remove and clear
' operations on it. BuildSampleDynamicSoilModels replaces the whole list with three preset "LE"
' materials whose ModelID values equal their positions in the list.
Namespace TalbeNo
<Serializable()> Public Class SeismicSoilManager

    Private m_symeniaMaterials As New Generic.List(Of SeismicOneSoil)

    ''' <summary>
    ''' The getter returns the list object itself, and the setter swaps it out wholesale, so
    ''' references taken to the old list stop reflecting this manager.
    ''' </summary>
    Public Property SYMENIAMaterials() As Generic.List(Of SeismicOneSoil)
        Get
            Return Me.m_symeniaMaterials
        End Get
        Set(ByVal value As Generic.List(Of SeismicOneSoil))
            Me.m_symeniaMaterials = value
        End Set
    End Property

    Public Sub AddSoil(ByVal s As SeismicOneSoil)
        Me.m_symeniaMaterials.Add(s)
    End Sub

    ''' <summary>
    ''' List.Remove compares with Equals, which is reference equality here because SeismicOneSoil
    ''' does not override it. Only the first match is removed, and a soil that is not in the list is
    ''' ignored.
    ''' </summary>
    Public Sub RemoveSoil(ByVal s As SeismicOneSoil)
        Me.m_symeniaMaterials.Remove(s)
    End Sub

    ''' <summary>
    ''' RemoveAt throws ArgumentOutOfRangeException for an index outside 0 to Count-1. Later soils
    ''' shift down one place, so their ModelID values no longer match their positions.
    ''' </summary>
    Public Sub RemoveSoilByIndex(ByVal i As Integer)
        Me.m_symeniaMaterials.RemoveAt(i)
    End Sub

    Public Sub ClearAllMaterials()
        Me.m_symeniaMaterials.Clear()
    End Sub


    ''' <summary>
    ''' Clears the list first, so each ModelID, taken from Count before AddSoil, comes out as 0, 1
    ''' and 2 and equals the soil's index. Without the clear, numbering would start at the old
    ''' count.
    ''' </summary>
    Public Sub BuildSampleDynamicSoilModels()
        Me.ClearAllMaterials()

        Dim soil1 As SeismicOneSoil
        soil1 = New SeismicOneSoil
        soil1.ModelID = Me.m_symeniaMaterials.Count
        soil1.ModelType = "LE"
        soil1.NumParameters = 3
        ' Across the three samples the modulus rises 700000, 800000, 900000, the ratio 0.2, 0.3,
        ' 0.4 and the unit weight 18, 20, 22.
        soil1.YoungsModulus = 700000.0
        soil1.PoissonsRatio = 0.2
        soil1.TotalUnitWeight = 18.0
        Me.AddSoil(soil1)

        Dim soil2 As SeismicOneSoil
        soil2 = New SeismicOneSoil
        soil2.ModelID = Me.m_symeniaMaterials.Count
        soil2.ModelType = "LE"
        soil2.NumParameters = 3
        soil2.YoungsModulus = 800000.0
        soil2.PoissonsRatio = 0.3
        soil2.TotalUnitWeight = 20.0
        Me.AddSoil(soil2)

        Dim soil3 As SeismicOneSoil
        soil3 = New SeismicOneSoil
        soil3.ModelID = Me.m_symeniaMaterials.Count
        soil3.ModelType = "LE"
        soil3.NumParameters = 3
        soil3.YoungsModulus = 900000.0
        soil3.PoissonsRatio = 0.4
        soil3.TotalUnitWeight = 22.0
        Me.AddSoil(soil3)
    End Sub

End Class
End Namespace
