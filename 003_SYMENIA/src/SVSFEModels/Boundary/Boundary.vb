Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF


Namespace SVSFEModels.Boundary

    ''' <summary>
    ''' Holds one boundary condition's user type with its constant, expression or time series, plus
    ''' the staged-head lists used only for the CBC hydrostatic head condition.
    ''' </summary>
    <Serializable()>
    Public Class SVBCBasicData

        ''' <summary>
        ''' user  boundary type
        ''' </summary>
        Dim _userBCType As SVSBCSettings.USER_BC_TYPE

        ''' <summary>
        ''' The constant value 
        ''' </summary>
        Dim _constant As Double?

        ''' <summary>
        ''' Time varying constant lookup file
        ''' </summary>
        Dim _expression As String

        ''' <summary>
        ''' Time varying value
        ''' </summary>
        Dim _data As List(Of TimeSerialData)

        ''' <summary>
        ''' Used only for hydrostatic head condition at CBC 
        ''' </summary>
        Public blnStage_CBC As Boolean 'boolean value used only for the CBC condition

        'boolean value at each time step for CBC
        ''' <summary>
        ''' Used only for hydrostatic head condition at CBC 
        ''' </summary>
        Private _StagedBooleanValueList As New List(Of Boolean)

        ''' <summary>
        ''' Used only for hydrostatic head condition at CBC 
        ''' </summary>
        Private _StagedFactorValueList As New List(Of Double)

        ''' <summary>
        '''  staged type for each location and time
        ''' </summary>
        Private _StagedTypeList As New List(Of Boolean)

        ''' <summary>
        '''  staged starting time and elapsed time for each time index
        ''' </summary>
        Private _StagedTimestepList As New List(Of Double)


        ''' <summary>
        ''' Time series and staged lists are compared by position, so the same points in a different
        ''' order count as different settings. Sort both sides with SortBCData first if order should
        ''' not matter.
        ''' </summary>
        Public Function HasSameSettingsAs(bcData As SVBCBasicData) As Boolean
            'user BC type
            If bcData._userBCType <> _userBCType Then Return False

            'constant 
            If Not Nullable.Equals(bcData._constant, _constant) Then Return False

            'expression
            If bcData._expression <> _expression Then Return False

            'data
            If bcData._data IsNot Nothing And _data IsNot Nothing Then
                ' A count mismatch returns before the loop, so the index is always valid for both
                ' lists.
                If bcData._data.Count <> _data.Count Then Return False
                For index = 0 To bcData._data.Count - 1
                    If Not bcData._data(index).HasSameSettingsAs(_data(index)) Then Return False
                Next
            ElseIf bcData._data IsNot Nothing Or _data IsNot Nothing Then
                ' Exactly one side has a list here, so the settings differ.
                Return False
            End If

            If bcData.blnStage_CBC <> blnStage_CBC Then Return False

            'STAGED CONDITION
            If bcData._StagedBooleanValueList IsNot Nothing And _StagedBooleanValueList IsNot Nothing Then
                ' Staged boolean values are compared entry by entry, so both lists must have the
                ' same length and order.
                If bcData._StagedBooleanValueList.Count <> _StagedBooleanValueList.Count Then Return False
                For index = 0 To bcData._StagedBooleanValueList.Count - 1
                    If bcData._StagedBooleanValueList(index) <> _StagedBooleanValueList(index) Then Return False
                Next
            ElseIf bcData._StagedBooleanValueList IsNot Nothing Or _StagedBooleanValueList IsNot Nothing Then
                Return False
            End If

            If bcData._StagedFactorValueList IsNot Nothing And _StagedFactorValueList IsNot Nothing Then
                If bcData._StagedFactorValueList.Count <> _StagedFactorValueList.Count Then Return False
                For index = 0 To bcData._StagedFactorValueList.Count - 1
                    If bcData._StagedFactorValueList(index) <> _StagedFactorValueList(index) Then Return False
                Next
            ElseIf bcData._StagedFactorValueList IsNot Nothing And _StagedFactorValueList IsNot Nothing Then
                Return False
            End If


            Return True
        End Function

        ''' <summary>
        ''' Get or set Hydrostatic head condition's value.  If Set cannot find value of DateTime object.
        ''' </summary>
        Public Property StagedBooleanValueList() As List(Of Boolean)
            Get
                Return _StagedBooleanValueList
            End Get
            Set(value As List(Of Boolean))
                ' A missing or empty list does not replace the current one. One default True is
                ' appended to the list already held, so the field is never Nothing and never empty
                ' after this setter runs.
                If value Is Nothing OrElse value.Count < 1 Then
                    _StagedBooleanValueList.Add(True)
                Else
                    _StagedBooleanValueList = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set Hydrostatic head condition's value.  If Set cannot find value of DateTime object.
        ''' </summary>
        Public Property StagedFactorValueList() As List(Of Double)
            Get
                Return _StagedFactorValueList
            End Get
            Set(value As List(Of Double))
                ' A missing or empty list appends a default factor of 0 to the list already held
                ' instead of replacing it.
                If value Is Nothing OrElse value.Count < 1 Then
                    _StagedFactorValueList.Add(0)
                Else
                    _StagedFactorValueList = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Get or set Hydrostatic head condition's staged type per location and time.  If Set cannot find value of DateTime object.
        ''' </summary>
        Public Property StagedTypeList() As List(Of Boolean)
            Get
                Return _StagedTypeList
            End Get
            Set(value As List(Of Boolean))
                ' A missing or empty list appends a default True to the list already held instead
                ' of replacing it.
                If value Is Nothing OrElse value.Count < 1 Then
                    _StagedTypeList.Add(True)
                Else
                    _StagedTypeList = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set Hydrostatic head condition's staged timesteps per time.  If Set cannot find value of DateTime object.
        ''' </summary>
        Public Property StagedTimestepsList() As List(Of Double)
            Get
                Return _StagedTimestepList
            End Get
            Set(value As List(Of Double))
                ' A missing or empty list appends a default timestep of 0 to the list already held
                ' instead of replacing it.
                If value Is Nothing OrElse value.Count < 1 Then
                    _StagedTimestepList.Add(0)
                Else
                    _StagedTimestepList = value
                End If
            End Set
        End Property

#Region "Properties"

        ''' <summary>
        ''' User BC type
        ''' </summary>
        ''' <returns>user BC type</returns>
        Public Property UserBCType() As SVSBCSettings.USER_BC_TYPE
            Get
                Return _userBCType
            End Get
            Set(value As SVSBCSettings.USER_BC_TYPE)
                'When bc type has changed reset the constant, expression and data
                If value <> _userBCType Then
                    ' The constant is reset to 0, not Nothing, so Constant still has a value after
                    ' a type change.
                    _constant = 0
                    _expression = Nothing
                    ' This goes through the Data property rather than _data so the list is created
                    ' first when it is still Nothing.
                    Data.Clear()
                End If
                _userBCType = value
            End Set
        End Property

        ''' <summary>
        ''' The constant value 
        ''' </summary>
        ''' <returns></returns>
        Public Property Constant() As Double?
            Get
                Return _constant
            End Get
            Set(value As Double?)
                _constant = value
            End Set
        End Property

        ''' <summary>
        ''' Expression value
        ''' </summary>
        ''' <returns></returns>
        Public Property Expression() As String
            Get
                Return _expression
            End Get
            Set(value As String)
                _expression = value
            End Set
        End Property

        ''' <summary>
        ''' Time varying lookup  values 
        ''' </summary>
        ''' <returns>the lookup as list of time series</returns>
        <XmlArrayItem("BCData", GetType(TimeSerialData)), XmlArray("BCDataList")>
        Public Property Data() As List(Of TimeSerialData)
            Get
                ' Created on first read, so Data never returns Nothing and callers can add to it
                ' directly.
                If (_data Is Nothing) Then
                    _data = New List(Of TimeSerialData)
                End If
                Return _data
            End Get
            Set(value As List(Of TimeSerialData))
                _data = value
            End Set
        End Property

#End Region


#Region "Methods"

        ''' <summary>
        ''' BC type used for solver
        ''' </summary>
        Public ReadOnly Property BCType() As Integer
            Get
                ' This is always mapped for SVFLUX, whatever product is running, so it gives the
                ' same value as SVFluxBCType as an Integer.
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' BC type SVFlux
        ''' </summary>
        Public ReadOnly Property SVFluxBCType() As SVSBCSettings.BC_TYPE_SVFLUX
            Get
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' BC type SVHEAT
        ''' </summary>
        Public ReadOnly Property SVHeatBCType() As SVSBCSettings.BC_TYPE_SVHEAT
            Get
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' BC type SVAirFlow
        ''' </summary>
        Public ReadOnly Property SVAirFlowBCType() As SVSBCSettings.BC_TYPE_SVAIRFLOW
            Get
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' BC type CHEMFLUX
        ''' </summary>
        Public ReadOnly Property ChemFluxBCType() As SVSBCSettings.BC_TYPE_CHEMFLUX
            Get
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' BC type SYMENIA Solid
        ''' </summary>
        Public ReadOnly Property SVSolidBCType() As SVSBCSettings.BC_TYPE_SVSolid
            Get
                Return SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, UserBCType)
            End Get
        End Property

        ''' <summary>
        ''' sorts the lookup data by time
        ''' </summary>
        Public Sub SortBCData()
            'sort the data
            TimeSerialData.SortBy = AddressOf TimeSerialData.SortByKey
            Data.Sort()
        End Sub

        ''' <summary>
        ''' Adds lookup data
        ''' </summary>
        ''' <param name="time">time</param>
        ''' <param name="data">value</param>
        Public Sub AddTimeData(time As Single, data As Single)
            ' Single inputs are widened to Double and keep their Single rounding. For example,
            ' 0.1F becomes about 0.100000001490116, not 0.1.
            Dim tdata As New TimeSerialData(CDbl(time), (CDbl(data)))
            'should not be any duplicate keys
            If Not Me.Data.Contains(tdata) Then
                Me.Data.Add(tdata)
            Else
                Throw New SVBCException(GlobalSettings.Language.Translate("DuplicatedDataFoundForBoundaryData", Nothing, Nothing, Nothing, Nothing, Nothing) & CStr(tdata.KeyValue))
            End If
        End Sub

        ''' <summary>
        ''' clear the existing data
        ''' </summary>
        Public Sub ClearTimeData()
            Data.Clear()
        End Sub

        ''' <summary>
        ''' read data from file
        ''' </summary>
        ''' <param name="fullFilename">file</param>
        ''' <returns>true if read succeeded</returns>
        Public Function ReadData(fullFilename As String, isAppended As Boolean) As Boolean
            ' Always returns True, so a failed read is not reported through the result.
            TimeSerialDataUtils.ReadData(fullFilename, Data, isAppended)
            Return True
        End Function

        ''' <summary>
        ''' writes the data to file 
        ''' </summary>
        ''' <param name="fullFilename">file to write to</param>
        ''' <returns>true if write succeeded</returns>
        Public Function WriteData(svDataSource As SYMENIAFrontEndModelSource, fullFilename As String) As Boolean
            Dim strTimeUnit As String = UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "time", "")
            ' The header is built from the current model units. For example, time unit "s", BC
            ' name "Head" and unit "m" give the columns "Time(s)" and "Head(m)", separated by
            ' commas.
            Dim strUnit As String = SVSBCSettings.UserBCDisplayUnits(svDataSource, GlobalSettings.SoftwareID, UserBCType, -1, True)
            Dim bcName As String = SVSBCSettings.UserBCDisplayName(UserBCType)

            Dim timeDisp As String = "Time(" & strTimeUnit & ")"
            Dim stringDisp As String = bcName & "(" & strUnit & ")"
            TimeSerialDataUtils.WriteData(fullFilename, Data, ",", timeDisp, stringDisp)
            Return True
        End Function


        ''' <summary>
        ''' converts lookup data to x and y data lists
        ''' </summary>
        ''' <param name="xList">the list of x values</param>
        ''' <param name="yList">the list of y values</param>
        ''' <returns>true if succeeded</returns>
        Public Function ToDataList(xList As List(Of Double), yList As List(Of Double)) As Boolean
            ' The x and y lists are filled by the utility from Data. Always returns True.
            TimeSerialDataUtils.ToDataList(Data, xList, yList)
            Return True
        End Function

        Public Sub ConvertUnit(oldUnit As UNIT_TYPE, oldTimeUnit As String, newUnit As UNIT_TYPE, newTimeUnit As String)
            ' The method returns early when both the value unit and the time unit are unchanged.
            If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub  'no conversion is necessary
        End Sub

        Public Function Validate() As Boolean
            Return True
        End Function


        Public Function GetBCUnit() As String
            Throw New NotImplementedException("Not implemented for this method of GetBCUnit")
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Convection parameters for one boundary. The coefficient is either a constant or an
    ''' expression, selected by convectCoefficitenType.
    ''' </summary>
    <Serializable()>
    Public Class ConvectionBoundary
        ''' <summary>
        ''' Enum values are explicit and not consecutive, so keep the numbers as they are when
        ''' adding members.
        ''' </summary>
        Public Enum COEFFICIENT_TYPE
            CONSTANT = 0
            EXPRESSION = 2
        End Enum

        ''' <summary>
        ''' Variable name for the convection coefficient in the heat flux convection expression
        ''' </summary>
        <XmlIgnore()>
        Public Shared VarConvectionCoefficient As String = "hc"

        ''' <summary>
        ''' Variable name for the environment temperature in the heat flux convection expression
        ''' </summary>
        <XmlIgnore()>
        Public Shared VarEnvTemperature As String = "Ta"

        ''' <summary>
        ''' Variable name for the convection heat flux expression 
        ''' </summary>
        <XmlIgnore()>
        Public Shared VarConvectionExpr As String = "qc"

        ''' <summary>
        ''' Error message when coefficient convection coefficient is not set
        ''' </summary>
        <XmlIgnore()>
        Public Shared ErrMissingCoefficient As String = "Missing convection coefficient"

        'Notes: Same as Heat flux convection buondary
        ''' <summary>
        ''' Static convection Heat transfer coefficient
        ''' </summary>
        Public Shared DEFAULTCONVECTIONCOEFFICIENT As Single = 50

        ''' <summary>
        ''' The convection coefficient value
        ''' </summary>
        Dim _convectCoefficient As String

        ''' <summary>
        ''' The convection coefficient const values
        ''' </summary>
        Dim _convectCoefficitenConst As Single

        ''' <summary>
        ''' The convection coefficient type 
        ''' </summary>
        Public convectCoefficitenType As COEFFICIENT_TYPE = COEFFICIENT_TYPE.CONSTANT

        ''' <summary>
        ''' Convection coefficient value
        ''' </summary>
        ''' <returns></returns>
        Public Property ConvectionCoefficient() As String
            Get
                Return _convectCoefficient
            End Get
            Set(value As String)
                _convectCoefficient = value
            End Set
        End Property

        ''' <summary>
        ''' Convection coefficient const value
        ''' </summary>
        ''' <returns>Single </returns>
        Public Property ConvectionCoefficientConst() As Single
            Get
                Return _convectCoefficitenConst
            End Get
            Set(value As Single)
                _convectCoefficitenConst = value
            End Set
        End Property


        ''' <summary>
        ''' Index of the convection boundary within a linkedflowmodelsetting
        ''' </summary>
        Dim _bcIndex As Integer
        ''' <summary>
        ''' Not written to XML, so after loading BCIndex is 0 until it is set again. Variable names
        ''' built from it depend on that.
        ''' </summary>
        <XmlIgnore()>
        Public Property BCIndex() As Integer
            Get
                Return _bcIndex
            End Get
            Set(value As Integer)
                _bcIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the convection boundary within a linkedflowmodelsetting
        ''' </summary>
        Dim _bcName As String
        ''' <summary>
        ''' Not written to XML, so the name must be restored after loading.
        ''' </summary>
        <XmlIgnore()>
        Public Property BCName() As String
            Get
                Return _bcName
            End Get
            Set(value As String)
                _bcName = value
            End Set
        End Property


        ''' <summary>
        ''' get variable name for heat flux convection
        ''' </summary>
        ''' <returns></returns>
        Public Function GetVarConvectionExpr() As String
            ' For example, BCIndex 3 gives "qc_3", so each convection boundary gets its own
            ' variable in the expression.
            Return GetBCVarName(VarConvectionExpr)
        End Function

        Public Function GetBCVarName(varName As String) As String
            ' The suffix keeps names unique only while BCIndex values are unique among the
            ' boundaries sharing an expression.
            Return varName & "_" & CStr(BCIndex)
        End Function
        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Radiation parameters for one boundary. The variable names are combined with BCIndex the same
    ''' way as for convection.
    ''' </summary>
    <Serializable()>
    Public Class RadiationBoundary
        'Notes
        'Same as for SVAirflow radiation boundary 

        ''' <summary>
        ''' Variable name for the Stephan boltzman constant in the heat flux convection expression
        ''' </summary>
        <XmlIgnore()>
        Public Shared varSigma As String = "sigma"

        ''' <summary>
        ''' Variable name for the environmental temperature in the radiation expression
        ''' </summary>
        <XmlIgnore()>
        Public Shared varEnvTemperature As String = "Ta"

        ''' <summary>
        ''' Variable name for the environmental temperature in kelvin
        ''' </summary>
        <XmlIgnore()>
        Public Shared varEnvTempKelv As String = "Tka"

        ''' <summary>
        ''' Variable name for the boundary temperature in kelvin
        ''' </summary>
        <XmlIgnore()>
        Public Shared varTempKelv As String = "Tke"


        ''' <summary>
        ''' Variable name for the emissivity in the radiation expression
        ''' </summary>
        <XmlIgnore()>
        Public Shared varEmissivities As String = "emit"

        ''' <summary>
        ''' Variable name for the convection heat flux expression 
        ''' </summary>
        <XmlIgnore()>
        Public Shared varRadiationFluxExpr As String = "qr"

        ''' <summary>
        ''' Default value for emissivities
        ''' </summary>
        Private Shared DefaultEmissivities As Single = 0.94F

        Dim _bcIndex As Integer
        Dim _bcName As String
        ''' <summary>
        ''' New instances start at 0.94. XmlSerializer keeps this value when the element is absent
        ''' from the file.
        ''' </summary>
        Dim _emissivities As Single = DefaultEmissivities
        Dim _appliedEnvTemp As Boolean

        ''' <summary>
        ''' emissivities value
        ''' </summary>
        ''' <returns></returns>
        Public Property Emissivities() As Single
            Get
                Return _emissivities
            End Get
            Set(value As Single)
                _emissivities = value
            End Set
        End Property

        ''' <summary>
        ''' The applied environment temperature
        ''' </summary>
        Public Property AppliedEnvTemperature() As Boolean
            Get
                Return _appliedEnvTemp
            End Get
            Set(value As Boolean)
                _appliedEnvTemp = value
            End Set
        End Property

        ''' <summary>
        ''' Index of the convection boundary within a linkedflowmodelsetting
        ''' </summary>
        <XmlIgnore()>
        Public Property BCIndex() As Integer
            Get
                Return _bcIndex
            End Get
            Set(value As Integer)
                _bcIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the convection boundary within a linkedflowmodelsetting
        ''' </summary>
        <XmlIgnore()>
        Public Property BCName() As String
            Get
                Return _bcName
            End Get
            Set(value As String)
                _bcName = value
            End Set
        End Property


        Public Sub New()

        End Sub

        Public Function GetVarRadiationFluxExpr() As String
            ' For example, BCIndex 2 gives "qr_2".
            Return GetBCVarName(varRadiationFluxExpr)
        End Function

        Public Function GetBCVarName(varName As String) As String
            Return varName & "_" & CStr(BCIndex)
        End Function
    End Class

    ''' <summary>
    ''' Thermal insulation settings for a boundary. Outer insulation also needs a surface
    ''' temperature expression.
    ''' </summary>
    <Serializable()>
    Public Class ThermalInsulationBC
        'Notes
        'Same as = SVTBC - only by name change: ThermalInsulationBC from SVTBC
        Implements ICloneable

        Dim _thickness As Single?
        Dim _thermalConductivity As Single?

        Dim _surfaceTemperatureExpr As String
        Dim _isOuter As Boolean

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Every field is a value type or an immutable String, so the copy shares nothing that
            ' can change with the original.
            Return New ThermalInsulationBC With {._thickness = _thickness,
                ._thermalConductivity = _thermalConductivity,
                ._surfaceTemperatureExpr = _surfaceTemperatureExpr,
                ._isOuter = _isOuter
                }
        End Function

        ''' <summary>
        ''' This compares the same four fields that Clone copies. Keep both in step when a field is
        ''' added.
        ''' </summary>
        Public Function HasSameSettingsAs(bc As ThermalInsulationBC) As Boolean
            If Not Nullable.Equals(bc._thickness, _thickness) Then Return False

            If Not Nullable.Equals(bc._thermalConductivity, _thermalConductivity) Then Return False

            If bc._surfaceTemperatureExpr <> _surfaceTemperatureExpr Then Return False

            If bc._isOuter <> _isOuter Then Return False

            Return True
        End Function

        Public Sub New()
        End Sub


        Public Property Thickness As Single?
            Get
                Return _thickness
            End Get
            Set(value As Single?)
                _thickness = value
            End Set
        End Property


        Public Property SurfaceTemperatureExpr As String
            Get
                Return _surfaceTemperatureExpr
            End Get
            Set(value As String)
                _surfaceTemperatureExpr = value
            End Set
        End Property

        Public Property ThermalConductivity As Single?
            Get
                Return _thermalConductivity
            End Get
            Set(value As Single?)
                _thermalConductivity = value
            End Set
        End Property

        Public Property IsOuter As Boolean
            Get
                Return _isOuter
            End Get
            Set(value As Boolean)
                _isOuter = value
            End Set
        End Property

        ''' <summary>
        ''' Validation throws on the first failure and only ever returns True. The checks run in
        ''' order: surface temperature (outer only), then thickness, then conductivity.
        ''' </summary>
        Public Function Validate() As Boolean
            ' Whitespace-only expressions are treated as missing.
            If IsOuter Then
                'if this is outer, the surface temperature has to exist
                If SurfaceTemperatureExpr Is Nothing OrElse SurfaceTemperatureExpr.Trim.Length = 0 Then Throw New InvalidExpressionException(GlobalSettings.Language.Translate("InvalidSurfaceTemperatureForOuterInsulationBoundaryCondition", Nothing, Nothing, Nothing, Nothing, Nothing))
            End If

            ' Thickness and conductivity must be present and strictly positive for both inner and
            ' outer insulation, so 0 is rejected.
            If Thickness Is Nothing OrElse Thickness.Value <= 0 Then Throw New InvalidExpressionException(GlobalSettings.Language.Translate("InvalidInsulatorThicknessForOuterOrInnerInsulationBoundaryCondition", Nothing, Nothing, Nothing, Nothing, Nothing))
            If ThermalConductivity Is Nothing OrElse ThermalConductivity.Value <= 0 Then Throw New InvalidExpressionException(GlobalSettings.Language.Translate("InvalidInsulatorThermalConductivityForOuterOrInnerInsulationBoundaryCondition", Nothing, Nothing, Nothing, Nothing, Nothing))

            Return True
        End Function

    End Class

End Namespace
