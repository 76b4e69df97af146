' Keeps the air-flow settings of one soil material: the air permeability properties, the
' volumetric water content method and values, the anisotropy ratios and the data choices for ka.
' Several write-only string properties take values from SVM XML and map them onto the current
' settings. Sink-source and saturated VWC values are instead held in private fields with flags
' until CopyOldSettings and CopyOldsatVWC move them into the regions and the general material. The
' plotting helpers sample VWC from residual to saturated and pass each point to
' AirConductivityProperties to build relative or absolute permeability tables.
Imports SYMENIA.SVSFEModels.Materials.Mechanical
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVAirFlow
<Serializable>
Public Class SOIL_AIRFLOW
    Implements AcceptsVisitors


#Region "KA related properties"

    ''' <summary>
    ''' Set when either sink setter gets a usable value. CopyOldSettings acts only while it is True
    ''' and then resets it, so stored sink data are applied at most once.
    ''' </summary>
    Private _SVMContainsSink As Boolean = False

    Public KaPath As String

    Public kaFile As String

    Public kaDataFOV As DATA_FOV = DATA_FOV.UA

    Public kyratio As Double

    Public kzratio As Double

    Public alpha As Double

    Public beta As Double

    Private _sinksourceExpression As String

    Private _vwcMethod As AIRFLOW_VWC_METHOD

    ''' <summary>
    ''' The VWC and the residual VWC start at 0.0 in the constructor but can later be set to
    ''' Nothing. The plotting methods read ResidualVWC.Value, which throws InvalidOperationException
    ''' when there is no value.
    ''' </summary>
    Private _vwc As Nullable(Of Double)

    Private _residualVWC As Nullable(Of Double)

    ''' <summary>
    ''' Stays Nothing after construction. It gets a value only through AirSaturation, saExpression
    ''' or a saType of NONE.
    ''' </summary>
    Private _airSaturation As Nullable(Of Double)

    Private _airConductivityProperties As AirConductivityProperties

    ''' <summary>
    ''' Defaults to NONE, so an SVM file that has an expression but no sink option passes NONE to
    ''' the regions in CopyOldSettings.
    ''' </summary>
    Private _sinkoption As OneSinkSource.SINK_OPTION = OneSinkSource.SINK_OPTION.NONE

#End Region

    ''' <summary>
    ''' Parsed saturated VWC from SVM XML, held until CopyOldsatVWC moves it to SOIL_GENERAL.
    ''' _SVMContainssatVWC records whether a value arrived.
    ''' </summary>
    Private _satVWC As Double

    Private _SVMContainssatVWC As Boolean = False

    'Performed in Default Setting
    Public Sub New()
        ' Defaults give the ua data field, isotropic ratios of 1.0, zero alpha and beta, and a
        ' constant VWC of 0.0 with a zero residual VWC.
        _airConductivityProperties = New AirConductivityProperties()

        kaDataFOV = DATA_FOV.UA
        kyratio = 1.0
        kzratio = 1.0
        beta = 0.0
        alpha = 0.0

        _vwcMethod = AIRFLOW_VWC_METHOD.VWCConstant
        _residualVWC = 0.0
        _vwc = 0.0

    End Sub

#Region "Copy old settings"

    Public Sub CopyOldSettings(ByRef regioninfolist As ArrayList, ByVal theSoil As OneSoil)

        If _SVMContainsSink Then
            Dim index As Integer
            Dim thisregion As OneRegion
            ' Only regions with this soil's index are changed, and only their first air-flow
            ' sink-source entry. Each matching region must therefore already have at least one
            ' entry.
            For index = 0 To regioninfolist.Count - 1
                thisregion = CType(regioninfolist.Item(index), OneRegion)
                If thisregion.RegionSoilIndex = theSoil.SoilIndex Then
                    thisregion.SinkSourceList_SVAirFlow(0).expression = _sinksourceExpression
                    thisregion.SinkSourceList_SVAirFlow(0).sinkoption = _sinkoption
                    ' Writing the region back keeps the change even if OneRegion is a structure,
                    ' where CType would have produced a copy.
                    regioninfolist(index) = thisregion
                End If
            Next
            ' Cleared so that later calls leave the regions unchanged.
            _SVMContainsSink = False
        End If
    End Sub

#End Region

#Region "Air Sink Source"

    <Xml.Serialization.XmlElement("AirSinkSourceExpression")> _
    Public Property AirSinkSourceExpressionFromSVM As String
        Get
            ' The getter always returns Nothing, so XmlSerializer writes no element for it; the
            ' property only carries data in when SVM XML is read.
            Return Nothing
        End Get
        Set(value As String)
            ' In VB a Nothing string compares equal to "", so both empty and missing values are
            ' ignored and leave the flag untouched.
            If value <> "" Then
                _SVMContainsSink = True
                _sinksourceExpression = value
            End If
        End Set
    End Property

    <Xml.Serialization.XmlElement("sinkoption")> _
    Public Property sinkoptionFromSVM() As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Matching is case-insensitive against the literals "data" and "expresson". Any other
            ' text leaves both the option and the flag as they were.
            If value.ToLower = "data" Then
                _SVMContainsSink = True
                _sinkoption = OneSinkSource.SINK_OPTION.DATA
            ElseIf value.ToLower = "expresson" Then
                _SVMContainsSink = True
                _sinkoption = OneSinkSource.SINK_OPTION.EXPRESSION
            End If
        End Set
    End Property
#End Region

#Region "Properties"

    Public Property AirPermProperties As AirConductivityProperties
        Get
            ' Recreated on demand because the setter or deserialization can leave it Nothing.
            ' Every method below reads it through this getter rather than the field.
            If _airConductivityProperties Is Nothing Then
                _airConductivityProperties = New AirConductivityProperties()
            End If

            Return _airConductivityProperties
        End Get
        Set(value As AirConductivityProperties)
            _airConductivityProperties = value
        End Set
    End Property

    Public Property VWC As Nullable(Of Double)
        Get
            Return _vwc
        End Get
        Set(value As Nullable(Of Double))
            _vwc = value
        End Set
    End Property

    Public Property ResidualVWC As Nullable(Of Double)
        Get
            Return _residualVWC
        End Get
        Set(value As Nullable(Of Double))
            _residualVWC = value
        End Set
    End Property

    Public Property VWCMethod As AIRFLOW_VWC_METHOD
        Get
            Return _vwcMethod
        End Get
        Set(value As AIRFLOW_VWC_METHOD)
            _vwcMethod = value
        End Set
    End Property

    Public Property AirSaturation As Nullable(Of Double)
        Get
            Return _airSaturation
        End Get
        Set(value As Nullable(Of Double))
            _airSaturation = value
        End Set
    End Property

    Public Function GetVWCOptions(ByVal svDataSource As SYMENIAFrontEndModelSource) As SVOptions(Of AIRFLOW_VWC_METHOD)
        Dim vwcOptions As New SVOptions(Of AIRFLOW_VWC_METHOD)

        vwcOptions.Add(AIRFLOW_VWC_METHOD.VWCConstant, "ConstantVWC")
        vwcOptions.Add(AIRFLOW_VWC_METHOD.AirSatConstant, "ConstantAirSaturation")

        ' The Staged option is offered only when the problem is not transient.
        If Not svDataSource.TransientProblem Then
            vwcOptions.Add(AIRFLOW_VWC_METHOD.Saged, "Staged")
        End If

        Return vwcOptions
    End Function

    Public Function GetVWCOptionTitle(ByVal vwcOption As AIRFLOW_VWC_METHOD) As String
        ' Uses the same translation keys as GetVWCOptions. An unknown value yields an empty
        ' string.
        If vwcOption = AIRFLOW_VWC_METHOD.VWCConstant Then
            Return GlobalSettings.Language.Translate("ConstantVWC")

        ElseIf vwcOption = AIRFLOW_VWC_METHOD.AirSatConstant Then
            Return GlobalSettings.Language.Translate("ConstantAirSaturation")

        ElseIf vwcOption = AIRFLOW_VWC_METHOD.Saged Then
            Return GlobalSettings.Language.Translate("Staged")
        End If

        Return ""
    End Function

    Public Shared Function GetDataFOVTitle(ByVal dataFOV As DATA_FOV) As String
        Select Case dataFOV
            Case DATA_FOV.UA
                Return "ua"

            Case DATA_FOV.SA
                Return "Sa"
        End Select

        Return ""
    End Function

#End Region

#Region "PlotGraph"

#Region "Utility Functions"

    ''' <summary>
    ''' Returns True as soon as any applied material uses Intrinsic or EstimatedByHydroPerm. An
    ''' empty material list gives False.
    ''' </summary>
    Public Shared Function IsRequiredToPrintAirViscosity(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim materials As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials()

        For Each mtl As OneSoil In materials

            If mtl.SoilSettings_AIRFLOW.AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Intrinsic OrElse _
                mtl.SoilSettings_AIRFLOW.AirPermProperties.AirPermMethod = AIR_PERM_METHOD.EstimatedByHydroPerm Then

                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Narrower than the air check: only EstimatedByHydroPerm counts.
    ''' </summary>
    Public Shared Function IsRequiredToPrintWaterViscosity(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim materials As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials()

        For Each mtl As OneSoil In materials

            If mtl.SoilSettings_AIRFLOW.AirPermProperties.AirPermMethod = AIR_PERM_METHOD.EstimatedByHydroPerm Then
                Return True
            End If
        Next

        Return False
    End Function
#End Region

    Public Function PreviewAirConductivity(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal materialName As String) As Nullable(Of Double)
        Dim hasSVFlux As Boolean = svDataSource.HasSVFlux()
        Dim airConductivity As Nullable(Of Double)
        Dim ambientPressure As Double
        Dim temperature As Double

        ' The preview is evaluated at zero ambient pressure and at the model's normal temperature
        ' in its current unit system.
        ambientPressure = 0#

        temperature = svDataSource.GlobalModelSettings.AirFlowModelSettings.GetNormalTemperature(svDataSource.GlobalModelSettings.UnitType)

        ' Constant returns the stored value, or Nothing when none is set. Intrinsic and
        ' EstimatedByHydroPerm are computed, and every other method, such as Equation or Data,
        ' gives Nothing.
        If AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Constant Then
            If Not AirPermProperties.ConstantAirPerm Is Nothing Then
                airConductivity = AirPermProperties.ConstantAirPerm
            Else
                Return Nothing
            End If
        ElseIf AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Intrinsic Then
            airConductivity = AirPermProperties.CalcuAirConductivityWithIntrinsicPerm(svDataSource, temperature, ambientPressure, materialName)

        ElseIf AirPermProperties.AirPermMethod = AIR_PERM_METHOD.EstimatedByHydroPerm Then
            airConductivity = AirPermProperties.CalcuAirConductivityWithSatHydroPerm(svDataSource, temperature, ambientPressure)
        Else
            Return Nothing
        End If

        Return airConductivity
    End Function

    Public Function GetRelativePermByWaterSat(ByVal waterSat As Double, dblSatVWC As Double) As Double
        Dim resVaporSat As Double
        ' Residual saturation is residual VWC divided by saturated VWC, e.g. 0.05 / 0.40 = 0.125.
        ' A saturated VWC of 0 gives infinity or NaN rather than an exception.
        resVaporSat = Me.ResidualVWC.Value / dblSatVWC

        Return AirPermProperties.CalcuRelativePerm(waterSat, resVaporSat)
    End Function

    Public Function GetRelativePermWithVWCSerialData(dblSatVWC As Double, Optional ByVal blnGraph As Boolean = False) As IList(Of TimeSerialData)
        Dim resVaporSat As Double = ResidualVWC.Value / dblSatVWC
        Dim serialData As New List(Of TimeSerialData)
        Dim vwcSerialData As IList(Of Double) = GetVWCSerialData(dblSatVWC)
        Dim vaporSat As Double

        For Each vwc As Double In vwcSerialData
            ' Each sample's saturation is vwc / dblSatVWC, so the first point sits at residual
            ' saturation and the last reaches 1.0.
            vaporSat = vwc / dblSatVWC

            Dim relativePerm As Double = AirPermProperties.CalcuRelativePerm(vaporSat, resVaporSat)
            serialData.Add(New TimeSerialData(vwc, relativePerm))
        Next

        ' Outside graph mode, two tail points with zero relative permeability are added at VWC 1.0
        ' and 1,000,000, extending the table beyond the sampled range.
        If Not blnGraph AndAlso vwcSerialData.Count > 0 Then
            serialData.Add(New TimeSerialData(1.0, 0.0))
            serialData.Add(New TimeSerialData(1000000.0, 0))
        End If
        Return serialData
    End Function
    ''' <summary>
    ''' Uses the same sampling as the relative table, but each point is the full conductivity at the
    ''' given temperature and air pressure, and no tail points are added.
    ''' </summary>
    Public Function GetAirPermWithVWCSerialData(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, airPressure As Double, materialName As String, ByVal dblSatVWC As Double) As IList(Of TimeSerialData)
        Dim resVaporSat As Double = Me.ResidualVWC.Value / dblSatVWC
        Dim vwcSerialData As IList(Of Double) = GetVWCSerialData(dblSatVWC)
        Dim airPermSerialData As New List(Of TimeSerialData)
        Dim vaporSat As Double = 0.0

        For Each vwc As Double In vwcSerialData
            vaporSat = vwc / dblSatVWC
            Dim airPerm As Double = AirPermProperties.CalcuAirConductivity(svDataSource, temperature, airPressure, vaporSat, resVaporSat, materialName)
            airPermSerialData.Add(New TimeSerialData(vwc, airPerm))
        Next

        Return airPermSerialData
    End Function


    ''' <summary>
    ''' Takes 300 evenly spaced values from residual VWC toward saturation, excluding the end, then
    ''' appends dblSatVWC unless it is already present. Residual 0.05 and saturation 0.35 give a
    ''' step of 0.001, values 0.05 to 0.349, then 0.35, 301 in all. Equal residual and saturation
    ''' give 300 identical values.
    ''' </summary>
    Private Function GetVWCSerialData(ByVal dblSatVWC As Double) As IList(Of Double)
        Dim dataCount As Integer = 300
        Dim vwcSerialData As New List(Of Double)
        Dim vwcStep As Double = (dblSatVWC - Me.ResidualVWC.Value) / dataCount

        For i As Integer = 0 To dataCount - 1
            vwcSerialData.Add(Me.ResidualVWC.Value + vwcStep * i)
        Next

        If Not vwcSerialData.Contains(dblSatVWC) Then
            vwcSerialData.Add(dblSatVWC)
        End If

        Return vwcSerialData
    End Function


#End Region

#Region "ConvertUnit"
    Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, _
                          ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
        ' Delegates only when the unit system or the time unit actually changes.
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            AirPermProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        End If

    End Sub

#End Region

#Region "Validate"
    Public Function Validate(ByVal materialName As String) As Boolean
        ' The return value is always True, whatever AirPermProperties.Validate reports.
        AirPermProperties.Validate(materialName)

        Return True
    End Function

#End Region

#Region "Xml Compatibility for SVM"
    Public Property saExpression As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Only strings accepted by Validator.ValidateVWC are converted, and CDbl parses them
            ' with the current culture.
            If Validator.ValidateVWC(value) Then
                AirSaturation = CDbl(value)
            End If
        End Set
    End Property

    Public Property saType As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Both recognised values select constant air saturation. NONE also sets saturation to
            ' 1.0, overriding any value saExpression stored earlier, and any other text is
            ' ignored.
            If value = "CONSTANT_OR_EQUATION" Then
                VWCMethod = AIRFLOW_VWC_METHOD.AirSatConstant

            ElseIf value = "NONE" Then
                VWCMethod = AIRFLOW_VWC_METHOD.AirSatConstant
                AirSaturation = 1.0
            End If
        End Set
    End Property

    Public Property kaType As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Unknown type names leave the current method unchanged.
            If value = "CONSTANT_OR_EQUATION" Then
                AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Equation
            ElseIf value = "DATA" Then
                AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Data
            ElseIf value = "INTRINSIC" Then
                AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Intrinsic
            End If
        End Set
    End Property

    Public Property kaExpression As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' A non-negative number becomes a constant ka, and anything else is kept as equation
            ' text. Because kaType also sets the method, the element read last decides it: kaType
            ' DATA followed by kaExpression 5 ends as Constant.
            If Validator.ValidateNonNegativeNumber(value) Then
                AirPermProperties.ConstantAirPerm = CDbl(value)
                AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Constant
            Else
                AirPermProperties.PermExpression = value
                AirPermProperties.AirPermMethod = AIR_PERM_METHOD.Equation
            End If
        End Set
    End Property

    Public Property kIntrinsic As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Only stores the value. The permeability method is left to kaType and kaExpression.
            If Validator.ValidateNonNegativeNumber(value) Then
                AirPermProperties.IntrinsicPerm = CDbl(value)
            End If
        End Set
    End Property

    <Xml.Serialization.XmlElement("SatVWC")> _
    Public Property saturated_VWCFromSVM As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            ' Only positive values count. Zero, negative or empty text leaves any earlier value
            ' and the flag unchanged.
            If value <> "" AndAlso SVFlux.SOIL_SVFLUX.ParseStoredDouble(value) > 0.0 Then
                _satVWC = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                _SVMContainssatVWC = True
            End If
        End Set
    End Property

    Public Sub CopyOldsatVWC(theMaterialGeneral As SOIL_GENERAL)
        ' Moves the value once and clears the flag, so repeated calls leave the general material
        ' alone.
        If _SVMContainssatVWC Then
            theMaterialGeneral.satVWC = _satVWC
            _SVMContainssatVWC = False
        End If
    End Sub

    ''' <summary>
    ''' The conductivity properties are visited before this object, through the AirPermProperties
    ''' getter, which recreates them when missing.
    ''' </summary>
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        AirPermProperties.Accept(visitor)
        visitor.Visit(Me)
    End Sub
#End Region

End Class
End Namespace
