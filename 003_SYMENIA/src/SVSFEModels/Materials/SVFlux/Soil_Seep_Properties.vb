' Holds soil seepage material settings and derives saturated hydraulic conductivity (K) from void
' ratio. SOIL_SEEP_CONSOLIDATION keeps power-law parameters, or a table of void ratio against K,
' and turns them into single values or plotted point lists; it also saves and loads its
' single-power fields through DBController. SOIL_CONSOLIDATION_TAYLOR keeps a coefficient and its
' fit error in the same way. ThawedPermProperties owns its own SOIL_SEEP_CONSOLIDATION, which it
' can refill from the soil's unfrozen power law. Most numeric setters validate the value just
' stored and replace a rejected one with NaN, Double.MinValue or a default.
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials.SVFlux
    ''' <summary>
    ''' Holds no data of its own; it only routes a visitor to the matching Visit overload.
    ''' </summary>
    <Serializable()> Public Class SOIL_SEEP_UNSATURATED
        Implements AcceptsVisitors
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class

    <Serializable()> Public Class SOIL_SEEP_SATURATED
        Implements AcceptsVisitors
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Holds the saturated K versus void ratio model: a single power law K = C·e^D, a dual power
    ''' law split at VrSplit, or tabulated points in SatKAsVrData.
    ''' </summary>
    <Serializable()> Public Class SOIL_SEEP_CONSOLIDATION
        Implements AcceptsVisitors


        ''' <summary>
        ''' NaN marks a parameter as unset. Every IsXValid check rejects NaN, so calculations return
        ''' NaN or False until real values are assigned.
        ''' </summary>
        Public Const DefaultC = Double.NaN
        Public Const DefaultD = Double.NaN
        Public Const DefaultE = Double.NaN
        Public Const DefaultF = Double.NaN
        Public Const DefaultVrsplit = Double.NaN
        ''' <summary>
        ''' Also the fallback that the DataPoints setter restores when it is given an out-of-range
        ''' count.
        ''' </summary>
        Public Const DefaultDataPoints = 300

        Private _C As Double = DefaultC
        Private _D As Double = DefaultD
        Private _E As Double = DefaultE
        Private _F As Double = DefaultF
        Private _Vrsplit As Double = DefaultVrsplit

        Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
        Private _DataPoints As Integer = DefaultDataPoints

        ''' <summary>
        ''' Created on first read by the SatKAsVrData getter, so callers of the property never see
        ''' Nothing.
        ''' </summary>
        Private _satKAsVrData As List(Of TimeSerialData)

        ''' <summary>
        ''' These three fields describe how the single power law was obtained; SaveInDB and
        ''' LoadFromDB move them to and from the database together with C and D.
        ''' </summary>
        Private _consoilidation_fit As Boolean = False
        Private _consoilidation_error As Double = Double.NaN
        Private _consoilidation_source As ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION = ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION.EXPERIMENTAL

        Public Property C As Double
            Get
                Return _C
            End Get
            Set(value As Double)
                ' The value is stored first and then checked, so a rejected input turns into NaN
                ' rather than keeping the previous value. For example, C = -2 leaves C as NaN.
                _C = value
                If ((Not IsCValid())) Then _C = Double.NaN
            End Set
        End Property

        ''' <summary>
        ''' C must be strictly positive because it scales K directly; zero or negative values would
        ''' give non-physical conductivities.
        ''' </summary>
        Public Function IsCValid() As Boolean
            If Double.IsNaN(_C) Then Return False
            If (_C <= 0) Then Return False
            Return True
        End Function

        Public Property D As Double
            Get
                Return _D
            End Get
            Set(value As Double)
                ' Any non-NaN exponent is accepted, including zero, negative or infinite values.
                _D = value
                If ((Not IsDValid())) Then _D = Double.NaN
            End Set
        End Property

        Public Function IsDValid() As Boolean
            If Double.IsNaN(_D) Then Return False
            Return True
        End Function

        Public Property E As Double
            Get
                Return _E
            End Get
            Set(value As Double)
                _E = value
                If ((Not IsEValid())) Then _E = Double.NaN
            End Set
        End Property

        ''' <summary>
        ''' E is the coefficient of the lower branch of the dual power law and has the same
        ''' positivity rule as C.
        ''' </summary>
        Public Function IsEValid() As Boolean
            If Double.IsNaN(_E) Then Return False
            If (_E <= 0) Then Return False
            Return True
        End Function

        Public Property F As Double
            Get
                Return _F
            End Get
            Set(value As Double)
                _F = value
                If ((Not IsFValid())) Then _F = Double.NaN
            End Set
        End Property

        ''' <summary>
        ''' Like D, the lower-branch exponent F is rejected only when it is NaN.
        ''' </summary>
        Public Function IsFValid() As Boolean
            If Double.IsNaN(_F) Then Return False
            Return True
        End Function

        Public Property VrSplit As Double
            Get
                Return _Vrsplit
            End Get
            Set(value As Double)
                _Vrsplit = value
                If ((Not IsVrSplitValid())) Then _Vrsplit = Double.NaN
            End Set
        End Property

        ''' <summary>
        ''' The split void ratio must be positive; without it the dual power law cannot choose a
        ''' branch and returns NaN.
        ''' </summary>
        Public Function IsVrSplitValid() As Boolean
            If Double.IsNaN(_Vrsplit) Then Return False
            If (_Vrsplit <= 0) Then Return False
            Return True
        End Function

        Public Property DataPoints As Integer
            Get
                Return _DataPoints
            End Get
            Set(value As Integer)
                ' Counts outside 2..10000 reset to 300 instead of keeping the prior count; setting
                ' 1 gives 300.
                _DataPoints = value
                If ((Not IsDataPointsValid())) Then _DataPoints = DefaultDataPoints
            End Set
        End Property

        Public Function IsDataPointsValid() As Boolean
            If (_DataPoints < 2) Then Return False
            If (_DataPoints > 10000) Then Return False
            Return True
        End Function


        Public Property Consoilidation_Error As Double
            Get
                Return _consoilidation_error
            End Get
            Set(value As Double)
                ' A rejected error value becomes Double.MinValue, not NaN, unlike the parameter
                ' setters above.
                _consoilidation_error = value
                If ((Not IsConsoilidation_ErrorValid())) Then _consoilidation_error = Double.MinValue
            End Set
        End Property

        ''' <summary>
        ''' The result depends on the current C as well as on the error. An error assigned while C
        ''' is unset or non-positive is therefore replaced by Double.MinValue, which is why
        ''' LoadFromDB assigns C first.
        ''' </summary>
        Public Function IsConsoilidation_ErrorValid() As Boolean
            If Double.IsNaN(_consoilidation_error) Then Return False
            If (_C <= 0) Then Return False
            Return True
        End Function

        Public Property Consoilidation_Fit As Boolean
            Get
                Return _consoilidation_fit
            End Get
            Set(value As Boolean)
                _consoilidation_fit = value
            End Set
        End Property

        Public Property Consoilidation_Source As ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION
            Get
                Return _consoilidation_source
            End Get
            Set(value As ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION)
                _consoilidation_source = value
            End Set
        End Property



#Region "Power Function"

        ''' <summary>
        ''' Returns NaN when the method is not a power-law option or when the needed parameters are
        ''' invalid. Example: C = 1e-7, D = 2, vR = 0.5 gives 2.5e-8. With the dual law and VrSplit
        ''' = 1, vR = 0.8 uses E and F, while vR = 1 or above uses C and D.
        ''' </summary>
        Public Function CalculateKfromVr(permMethod As Permeability.SEEP_SATURATED_K_METHOD, vR As Double) As Double
            If permMethod = Permeability.SEEP_SATURATED_K_METHOD.PowerFunction OrElse permMethod = Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction Then
                If IsCValid() = False OrElse IsDValid() = False Then Return Double.NaN
                Return C * vR ^ D
            ElseIf permMethod = Permeability.SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION Then
                If IsVrSplitValid() = False Then Return Double.NaN
                If vR >= VrSplit Then
                    If IsCValid() = False OrElse IsDValid() = False Then Return Double.NaN
                    Return C * vR ^ D
                Else
                    If IsEValid() = False OrElse IsFValid() = False Then Return Double.NaN
                    Return E * vR ^ F
                End If
            End If
            Return Double.NaN
        End Function

        ''' <summary>
        ''' These attributes fix the XML element names used when the table is serialized.
        ''' </summary>
        <Xml.Serialization.XmlArrayItem("SatKData", GetType(TimeSerialData))>
        <Xml.Serialization.XmlArray("SatKDataList")>
        Public Property SatKAsVrData As List(Of TimeSerialData)
            Get
                If _satKAsVrData Is Nothing Then _satKAsVrData = New List(Of TimeSerialData)
                Return _satKAsVrData
            End Get
            Set(value As List(Of TimeSerialData))
                _satKAsVrData = value
            End Set
        End Property

        ''' <summary>
        ''' Fills x_values and y_values for plotting. Both data options append the table rows to
        ''' whatever the lists already hold and return True even when the table is empty. The
        ''' power-law options first clear the lists, then generate void ratios and evaluate K at
        ''' each one. They return False if parameters are invalid or if fewer than two points
        ''' survive.
        ''' </summary>
        Public Function CalculateKfromVrPts(permMethod As Permeability.SEEP_SATURATED_K_METHOD,
                                                   ByRef x_values As List(Of Double),
                                                   ByRef y_values As List(Of Double),
                                                   dblTargetValue As Double,
                                                   intPoints As Integer,
                                                   Optional blnXLowerLimit As Boolean = False, Optional dblXLowerLimit As Double = 0.2,
                                                   Optional blnXUpperLimit As Boolean = False, Optional dblXUpperLimit As Double = 10) As Boolean

            Dim xValue As Double
            Dim incr As Double

            If permMethod = Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio Then
                For Each ele In SatKAsVrData
                    x_values.Add(ele.KeyValue)
                    y_values.Add(ele.VarValue)
                Next
                Return True
            ElseIf permMethod = Permeability.SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio Then
                For Each ele In SatKAsVrData
                    x_values.Add(ele.KeyValue)
                    y_values.Add(ele.VarValue)
                Next
                Return True
            Else
                ' C and D are needed even for the dual law, because it uses them on the upper
                ' branch.
                If IsCValid() = False OrElse IsDValid() = False Then Return False

                If permMethod = Permeability.SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION Then
                    If IsEValid() = False OrElse IsFValid() = False OrElse IsVrSplitValid() = False Then
                        Return False
                    End If
                End If

                If intPoints < 2 Then Return False
                ' The step spans the range from dblTargetValue + 1.01 down to 0.01 over intPoints
                ' values. Example: target 1 with 3 points gives incr = 1 and x = 3.01, 2.01, 1.01.
                incr = (dblTargetValue + 1) / (intPoints - 1)

                x_values.Clear()
                For Idx = 0 To intPoints - 1
                    ' x is generated in descending order; the optional limits then drop values
                    ' outside [dblXLowerLimit, dblXUpperLimit], so fewer than intPoints may
                    ' remain.
                    xValue = dblTargetValue + 1.01 - incr * Idx
                    If (blnXLowerLimit) Then
                        If (xValue < dblXLowerLimit) Then Continue For
                    End If

                    If (blnXUpperLimit) Then
                        If (xValue > dblXUpperLimit) Then Continue For
                    End If
                    x_values.Add(xValue)
                Next

                If x_values.Count < 2 Then Return False

                ' The split point is inserted so the curve shows the branch change. The sort then
                ' puts the whole list in ascending order; without a split the list stays
                ' descending. Contains uses exact Double equality.
                If permMethod = Permeability.SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION AndAlso x_values.Contains(VrSplit) = False Then
                    x_values.Add(VrSplit)
                    x_values.Sort()
                End If

                Dim valK As Double

                ' Only positive, non-NaN K values are added, so y_values can end up shorter than
                ' x_values.
                y_values.Clear()
                For Idx = 0 To x_values.Count - 1
                    valK = CalculateKfromVr(permMethod, x_values(Idx))
                    If valK <= 0 OrElse Double.IsNaN(valK) Then Continue For
                    y_values.Add(valK)
                Next

                If y_values.Count <= 1 Then Return False

                Return True

            End If
        End Function

        ''' <summary>
        ''' No validity check is made: an unset C or D yields NaN, and the Single argument is
        ''' widened to Double before the power is taken.
        ''' </summary>
        Public Function CalculateSatKWithPowerFunc(voidRatio As Single) As Double
            Return C * (voidRatio ^ D)
        End Function

        ''' <summary>
        ''' Step lookup that assumes rows are sorted by ascending KeyValue. It returns the K of the
        ''' row whose interval [KeyValue, next KeyValue) contains the void ratio. Any void ratio
        ''' that matches no interval, whether below the first key or at or above the last, falls
        ''' through to the last row's K. Example: keys 0.5, 1.0, 1.5 give the first K for 0.7 and
        ''' the last K for 0.3. An empty table returns 0.
        ''' </summary>
        Public Function CalculateSatKForDataOption(voidRatio As Single) As Double
            Dim numElements = SatKAsVrData.Count
            If numElements = 0 Then Return 0

            Dim cnt As Integer
            For cnt = 0 To numElements - 1
                If cnt < numElements - 1 Then
                    Dim tdA = SatKAsVrData(cnt)
                    Dim tdB = SatKAsVrData(cnt + 1)
                    If (voidRatio >= tdA.KeyValue) AndAlso (voidRatio < tdB.KeyValue) Then
                        Return tdA.VarValue
                    End If
                End If
            Next

            Return SatKAsVrData(numElements - 1).VarValue

        End Function

        ''' <summary>
        ''' Appends without sorting or checking for duplicates, so CalculateSatKForDataOption
        ''' depends on callers adding rows in ascending void ratio.
        ''' </summary>
        Public Sub AddSatKData(vr As Single, satK As Double)
            SatKAsVrData.Add(New TimeSerialData(vr, satK))
        End Sub

        Public Sub ClearSatKData()
            SatKAsVrData.Clear()
        End Sub
#End Region

        ''' <summary>
        ''' Builds the update statement through SQLprovider.UpdateSinglePower and runs it through
        ''' DBController. An empty statement or any exception gives False rather than propagating an
        ''' error.
        ''' </summary>
        Public Function SaveInDB(sGUID As System.Guid) As Boolean
            Try
                Dim strQuery = RenleLor5.SQLprovider.UpdateSinglePower(sGUID, C, D,
                                                             Consoilidation_Error, Consoilidation_Source, Consoilidation_Fit, False)
                If strQuery <> "" Then
                    Return DBController.Instance().DBModify(strQuery)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Assigns through the properties so that the same validation as manual edits applies; a
        ''' Nothing row leaves every field unchanged.
        ''' </summary>
        Public Sub LoadFromDB(oneRow As DataRow)
            If oneRow Is Nothing Then Return

            C = DBController.convertDBDouble(oneRow("Single_Power_C"))
            D = DBController.convertDBDouble(oneRow("Single_Power_D"))

            ' Must follow the C assignment because the error validity check reads C.
            Consoilidation_Error = DBController.convertDBDouble(oneRow("Single_Power_Error"))
            ' The stored integer is cast straight to the estimation enum without a range check.
            Consoilidation_Source = CType(DBController.convertDBInteger(
                oneRow("Single_Power_Source")), ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION)
            Consoilidation_Fit = DBController.convertDBBoolean(oneRow("Single_Power_Fit"))

        End Sub

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Holds a Taylor coefficient, its fit error and a predicted flag, with the same database round
    ''' trip as the power-law class.
    ''' </summary>
    <Serializable()> Public Class SOIL_CONSOLIDATION_TAYLOR
        Implements AcceptsVisitors

        Private _Coefficient As Double = Double.NaN
        Private _error As Double = Double.NaN
        Private _Predicted As Boolean = False

        Public Property Coefficient As Double
            Get
                Return _Coefficient
            End Get
            Set(value As Double)
                _Coefficient = value
                ' A rejected coefficient becomes Double.MinValue, so a NaN from the database reads
                ' back as Double.MinValue.
                If ((Not IsCoefficientValid())) Then _Coefficient = Double.MinValue
            End Set
        End Property

        Public Function IsCoefficientValid() As Boolean
            If Double.IsNaN(_Coefficient) Then Return False
            ' No Double is below Double.MinValue, so in practice only NaN fails this check; the
            ' same holds for IsErrorValid.
            If (_Coefficient < Double.MinValue) Then Return False
            Return True
        End Function

        Public Property Taylor_Error As Double
            Get
                Return _error
            End Get
            Set(value As Double)
                _error = value
                If ((Not IsErrorValid())) Then _error = Double.MinValue
            End Set
        End Property

        Public Function IsErrorValid() As Boolean
            If Double.IsNaN(_error) Then Return False
            If (_error < Double.MinValue) Then Return False
            Return True
        End Function


        Public Property Predicted As Boolean
            Get
                Return _Predicted
            End Get
            Set(value As Boolean)
                _Predicted = value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as SOIL_SEEP_CONSOLIDATION.SaveInDB: an empty statement or any exception
        ''' gives False.
        ''' </summary>
        Public Function SaveInDB(sGUID As System.Guid) As Boolean
            Try
                Dim strQuery = RenleLor5.SQLprovider.UpdateTaylorEstimation(sGUID, Coefficient, Taylor_Error, Predicted, False)
                If strQuery <> "" Then
                    Return DBController.Instance().DBModify(strQuery)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub LoadFromDB(oneRow As DataRow)
            If oneRow Is Nothing Then Return

            Coefficient = DBController.convertDBDouble(oneRow("Taylor_Coefficient"))
            Taylor_Error = DBController.convertDBDouble(oneRow("Taylor_Error"))
            Predicted = DBController.convertDBBoolean(oneRow("Taylor_Predicted"))

        End Sub

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Settings for thawed-soil permeability: the chosen method, an enhancement factor, and a
    ''' thawed power law that can be entered directly or recomputed from the unfrozen soil's
    ''' parameters.
    ''' </summary>
    <Serializable()> Public Class ThawedPermProperties
        Private _permMethod As THAW_PERMEABILITY = THAW_PERMEABILITY.POWER_FUNCTION
        ''' <summary>
        ''' Default multiplier applied to the unfrozen K at the current void ratio when the method
        ''' is ESTIMATED_BY_NEVER_FROZEN.
        ''' </summary>
        Private _enhancedFactor As Single? = 10F
        Private _thawedPowerFunction As SOIL_SEEP_CONSOLIDATION
        Private _minVr As Double = Double.NaN
        Private _permReduction As SVHeat.JamePermReduction
        Private _ticeFittingSFCC As SVHeat.TiceAnderSonFitSFCC
        Private _drySoilDensity As Single?
        Private _frozenTemperature As Single?

        Public Property MinVr() As Double
            Get
                Return _minVr
            End Get
            Set(ByVal Value As Double)
                _minVr = Value
            End Set
        End Property

        <Serializable()>
        Public Enum THAW_PERMEABILITY
            POWER_FUNCTION
            ESTIMATED_BY_NEVER_FROZEN
            ESTIMATED_BY_THAW_STRAIN_CONSTITUTIVE
        End Enum

        Public Property PermMethod() As THAW_PERMEABILITY
            Get
                Return _permMethod
            End Get
            Set(ByVal Value As THAW_PERMEABILITY)
                _permMethod = Value
            End Set
        End Property

        Public Property EnhancedFactor() As Single?
            Get
                Return _enhancedFactor
            End Get
            Set(ByVal Value As Single?)
                _enhancedFactor = Value
            End Set
        End Property

        ''' <summary>
        ''' Created on first read, so the parameter getters below and EstimatedPermByEnhaceFactor
        ''' can write to it without a null check.
        ''' </summary>
        Public Property PowerFunction() As SOIL_SEEP_CONSOLIDATION
            Get
                If _thawedPowerFunction Is Nothing Then
                    _thawedPowerFunction = New SOIL_SEEP_CONSOLIDATION
                End If

                Return _thawedPowerFunction
            End Get
            Set(ByVal Value As SOIL_SEEP_CONSOLIDATION)
                _thawedPowerFunction = Value
            End Set
        End Property

        Public Property PermReduction() As SVHeat.JamePermReduction
            Get
                Return _permReduction
            End Get
            Set(value As SVHeat.JamePermReduction)
                _permReduction = value
            End Set
        End Property

        Public Property FrozenTemperature As Single?
            Get
                Return _frozenTemperature
            End Get
            Set(value As Single?)
                _frozenTemperature = value
            End Set
        End Property


        Public Property TiceFittingSFCC As SVHeat.TiceAnderSonFitSFCC
            Get
                Return _ticeFittingSFCC
            End Get
            Set(value As SVHeat.TiceAnderSonFitSFCC)
                _ticeFittingSFCC = value
            End Set
        End Property

        Public Property DrySoilDensity() As Single?
            Get
                Return _drySoilDensity
            End Get
            Set(value As Single?)
                _drySoilDensity = value
            End Set
        End Property

        Public Function GetPowerFuncParamC() As Double
            Return PowerFunction.C
        End Function

        Public Function GetPowerFuncParamD() As Double
            Return PowerFunction.D
        End Function


        Public Function GetFrozenPermReductionFactor(svDataSource As SYMENIAFrontEndModelSource, aSoil As OneSoil) As Double
            Dim uwc = Me.TiceFittingSFCC.CalculateUVWCForSatSoil(svDataSource, Me.FrozenTemperature.Value, Me.DrySoilDensity.Value)

        End Function

        ''' <summary>
        ''' Lists the thawed permeability choices for a selector. The thaw-strain-constitutive
        ''' option is offered only when compressibility uses the thaw strain constitutive method.
        ''' </summary>
        Public Shared Function GetThawPermOptions(compessibilityMethod As ThawCompressProperties.THAW_COMPRESSIBILITY) As SVOptions(Of THAW_PERMEABILITY)
            Dim ret = New SVOptions(Of THAW_PERMEABILITY)
            ret.Add(THAW_PERMEABILITY.POWER_FUNCTION, "PowerFunction")
            ret.Add(THAW_PERMEABILITY.ESTIMATED_BY_NEVER_FROZEN, "EstimatedByReduction")
            If compessibilityMethod = ThawCompressProperties.THAW_COMPRESSIBILITY.THAW_STRAIN_CONSTITUTIVE Then _
                ret.Add(THAW_PERMEABILITY.ESTIMATED_BY_THAW_STRAIN_CONSTITUTIVE, "EstimatedByThawStrainConstitutive")

            Return ret
        End Function

        ''' <summary>
        ''' When the method is ESTIMATED_BY_NEVER_FROZEN, this first recomputes and overwrites both
        ''' C and D of the soil's thawed power law, so reading C also changes D.
        ''' </summary>
        Public Shared Function GetParamC(aSoil As OneSoil) As Double
            If aSoil.ThawedPermProp.PermMethod = THAW_PERMEABILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatedPermByEnhaceFactor(aSoil)
            End If

            Return aSoil.ThawedPermProp.PowerFunction.C
        End Function

        ''' <summary>
        ''' Has the same side effect as GetParamC: it may rewrite both thawed parameters before
        ''' returning D.
        ''' </summary>
        Public Shared Function GetParamD(aSoil As OneSoil) As Double
            If aSoil.ThawedPermProp.PermMethod = THAW_PERMEABILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatedPermByEnhaceFactor(aSoil)
            End If

            Return aSoil.ThawedPermProp.PowerFunction.D
        End Function

        ''' <summary>
        ''' Fits a thawed power law that equals EnhancedFactor times the unfrozen K at the current
        ''' void ratio e0, and equals the unfrozen K at Esigma0. Example: factor 10, e0 = 1, Esigma0
        ''' = 0.1 gives D' = d + 1 and C' = 10c; at e = 0.1 this gives 10c·0.1^(d+1) = c·0.1^d. If
        ''' EnhancedFactor has no value, reading .Value throws.
        ''' </summary>
        Public Shared Sub EstimatedPermByEnhaceFactor(ByVal aSoil As OneSoil)
            ' With no compressibility power law there is nothing to derive from, and the existing
            ' thawed C and D stay as they were.
            If aSoil.SoilSettings_SD_Power_Function Is Nothing Then Return

            Dim ap = aSoil.SoilSettings_SD_Power_Function.Ap
            Dim bp = aSoil.SoilSettings_SD_Power_Function.Bp
            Dim c As Double = aSoil.SoilSettings_Seep_Consolidation.C
            Dim d As Double = aSoil.SoilSettings_Seep_Consolidation.D
            Dim p0 = aSoil.SoilSettings_SVSolid.ThawCompressProp.OverConsolidateStress.Value
            Dim e0 = aSoil.SoilSettings_General.VoidRatio
            ' Esigma0 is the void ratio the compressibility power law gives at the
            ' overconsolidation stress p0.
            Dim Esigma0 = ap * p0 ^ bp

            ' The exponent shift makes the two curves' ratio equal the factor at e0 and 1 at
            ' Esigma0. When e0 equals Esigma0, the denominator log10(1) is zero, so D is no longer
            ' finite.
            aSoil.ThawedPermProp.PowerFunction.D = d + (Math.Log10(aSoil.ThawedPermProp.EnhancedFactor.Value) / Math.Log10(e0 / Esigma0))
            ' C' = f·c·e0^(d − D') makes C'·e0^D' equal f·c·e0^d. It must run after D is updated,
            ' and it passes through the C setter, so a non-positive result becomes NaN.
            aSoil.ThawedPermProp.PowerFunction.C = aSoil.ThawedPermProp.EnhancedFactor.Value * c * e0 ^ (d - aSoil.ThawedPermProp.PowerFunction.D)
        End Sub


    End Class

End Namespace
