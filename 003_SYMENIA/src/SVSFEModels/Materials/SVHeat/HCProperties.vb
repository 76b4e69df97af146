Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' This class defines the approach employed for dealing with heat capacity (VHC) related properties.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class HCProperties

        Private constApproach As ConstantHC
        Private jameNewmanApproach As JameNewmanHC
        Private _rockSpecificHC As Double?
        Private _rockDensity As Double?
        ''' <summary>
        ''' Newman is the default method.
        ''' </summary>
        Private hcApproach As C_FORMULATION = C_FORMULATION.Newman 'by default

        Public Sub New()
            constApproach = New ConstantHC
            jameNewmanApproach = New JameNewmanHC
        End Sub

        ''' <summary>
        ''' Define the approach employed for dealing with heat capacity (VHC) related properties.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property HCMethod() As C_FORMULATION
            Get
                Return Me.hcApproach
            End Get
            Set(ByVal value As C_FORMULATION)
                Me.hcApproach = value
            End Set
        End Property


        ''' <summary>
        ''' Rock specific heat capacity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RockSpecificHC() As Double?
            Get
                ' If a value has not been explicitly specified for the 
                ' RockSpecificHC, then set RockSpecificHC to the solid volumetric HC.

                If Not _rockSpecificHC.HasValue Then
                    ' A missing value falls back to JameNewmanHC.SolidHC and is cached in the
                    ' field. After that, later changes to SolidHC are not picked up.
                    If (Me.JameNewmanHC.SolidHC.HasValue) Then
                        Me._rockSpecificHC = Me.JameNewmanHC.SolidHC
                    End If
                End If
                Return Me._rockSpecificHC

            End Get
            Set(ByVal value As Double?)
                Me._rockSpecificHC = value
            End Set
        End Property

        ''' <summary>
        ''' Rock density
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RockDensity() As Double?
            Get
                Return Me._rockDensity
            End Get
            Set(ByVal value As Double?)
                Me._rockDensity = value
            End Set
        End Property

        ''' <summary>
        ''' Constant approach employed for dealing with heat capacity (VHC) related properties
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ConstantHC() As ConstantHC
            Get
                Return Me.constApproach
            End Get
            Set(ByVal value As ConstantHC)
                Me.constApproach = value
            End Set
        End Property

        ''' <summary>
        ''' Johm Newman's approach employed for dealing with heat capacity (VHC) related properties
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property JameNewmanHC() As JameNewmanHC
            Get
                Return Me.jameNewmanApproach
            End Get
            Set(ByVal value As JameNewmanHC)
                Me.jameNewmanApproach = value
            End Set
        End Property

        ''' <summary>
        ''' Calculates heat capacity (VHC) at a temperature or VWC level.
        ''' </summary>
        ''' <param name="svDataSource"></param>
        ''' <param name="currentMaterial"></param>
        ''' <param name="temperature"></param>
        ''' <param name="vwc"></param>
        ''' <param name="satVWC"></param>
        ''' <param name="currentSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateHeatCapacity(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal currentMaterial As SOIL_SVHEAT,
                          ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double, Optional ByVal currentSoil As OneSoil = Nothing) As Double?()


            If (Me.hcApproach = C_FORMULATION.constant) Then

                ' The tie flag is read from the material's ConstantHC, not from constApproach.
                ' When the values are not tied, the temperature-blended values are returned.
                If (Not currentMaterial.SoilHCProperties.ConstantHC.IsEqualToUnforzenValue) Then
                    Return Me.constApproach.SimulatedSWAGEFunction(currentMaterial, temperature)
                Else
                    Return Me.constApproach.CalculateHeatCapacity(currentMaterial, temperature, vwc, satVWC)
                End If

            ElseIf (Me.hcApproach = C_FORMULATION.LaboratoryData) Then
                ' Laboratory data and unknown methods return Nothing, so callers must handle a
                ' missing array.
                Return Nothing
            ElseIf (Me.hcApproach = C_FORMULATION.Newman) Then
                Return Me.jameNewmanApproach.CalculateHeatCapacity(svDataSource, currentMaterial, temperature, vwc, satVWC, currentSoil)
            ElseIf (Me.HCMethod = C_FORMULATION.Rock) Then
                ' Both rock values are required; otherwise Nothing is returned.
                If (Me.RockSpecificHC.HasValue AndAlso Me.RockDensity.HasValue) Then
                    ' Return the calculated volumetric HC
                    Dim value As Double = Me.RockSpecificHC.Value * Me.RockDensity.Value
                    ' Volumetric heat capacity is specific heat times density, for example 0.8 ×
                    ' 2650 = 2120. Both entries are equal because rock does not freeze.
                    Return New Double?() {New Nullable(Of Double)(value), New Nullable(Of Double)(value)}
                Else
                    Return Nothing
                End If


            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Unit converstion (from oldunit to newunit)
        ''' </summary>
        ''' <param name="oldUnit"></param>
        ''' <param name="oldTimeUnit"></param>
        ''' <param name="newUnit"></param>
        ''' <param name="newTimeUnit"></param>
        ''' <remarks></remarks>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String,
                               ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            ' Both approaches are converted whatever the selected method, so switching methods
            ' later keeps their units consistent. The rock values are not converted here.
            Me.ConstantHC.convertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            Me.jameNewmanApproach.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)

        End Sub


        ''' <summary>
        ''' The rock and laboratory methods always pass validation.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            If (Me.hcApproach = C_FORMULATION.constant) Then
                Return Me.constApproach.Validate(materialName)
            ElseIf (Me.hcApproach = C_FORMULATION.LaboratoryData) Then
                Return True
            ElseIf (Me.hcApproach = C_FORMULATION.Newman) Then
                Return Me.jameNewmanApproach.Validate(materialName)
            Else
                Return True
            End If
        End Function


    End Class

End Namespace
