Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels.Materials.SVHeat

    ''' <summary>
    ''' Keeps one settings object per freezing-curve method and dispatches on SFCCMethod. Changing
    ''' the method does not discard the other methods' settings.
    ''' </summary>
    <Serializable>
    Public Class SFCCProperties
        Private curSFCCMethod As SFCC_METHOD
        ''' <summary>
        ''' Each approach field below can hold Nothing until its property is first read, so a
        ''' serialized instance may carry Nothing for approaches that were never touched, and the
        ''' getters rebuild default objects for them afterwards.
        ''' </summary>
        Private constSFCCApproach As NoneSFCC
        Private dataSFCCApproach As DataBasedSFCC
        Private expressionSFCCApproach As ExpressionBasedSFCC
        Private swccBasedSFCCAproach As SWCCBasedSFCC
        Private ticeFitting As TiceAnderSonFitSFCC
        Private multiLineEstimation As MultiLinearEstimationSFCC
        Private exponentialFunc As ExponentialSFCC
        ''' <summary>
        ''' This is Shared, so there is one string for the whole type rather than one per instance.
        ''' It is also a writable field, so assigning it changes the value for every caller.
        ''' </summary>
        Public Shared id As String = "SFCC - Soil freezing characteristic curve"

        Public Sub New()
            ' A new object starts at None. Until the method is changed, Validate goes to
            ' ConstantSFCC, and both calculations call the constant approach with no arguments,
            ' ignoring temperature and the water contents.
            curSFCCMethod = SFCC_METHOD.None
        End Sub

        Public Property SFCCMethod As SFCC_METHOD
            Get
                Return curSFCCMethod
            End Get
            Set(value As SFCC_METHOD)
                curSFCCMethod = value
            End Set
        End Property

        Public Property ConstantSFCC As NoneSFCC
            Get
                ' The getters create the object on first read, so they never return Nothing. This
                ' makes the IsNot Nothing checks in ConvertUnit always pass.
                If constSFCCApproach Is Nothing Then
                    constSFCCApproach = New NoneSFCC()
                End If
                Return constSFCCApproach
            End Get
            Set(value As NoneSFCC)
                ' Assigning Nothing is allowed. The next read of ConstantSFCC then replaces it
                ' with a fresh default object rather than returning Nothing, and the same holds
                ' for every setter below.
                constSFCCApproach = value
            End Set
        End Property

        Public Property DataSFCC As DataBasedSFCC
            Get
                If dataSFCCApproach Is Nothing Then
                    dataSFCCApproach = New DataBasedSFCC()
                End If
                Return dataSFCCApproach
            End Get
            Set(value As DataBasedSFCC)
                dataSFCCApproach = value
            End Set
        End Property

        Public Property ExpressionSFCC As ExpressionBasedSFCC
            Get
                If expressionSFCCApproach Is Nothing Then
                    expressionSFCCApproach = New ExpressionBasedSFCC()
                End If
                Return expressionSFCCApproach
            End Get
            Set(value As ExpressionBasedSFCC)
                expressionSFCCApproach = value
            End Set
        End Property

        Public Property SWCCEestimatedSFCC As SWCCBasedSFCC
            Get
                If swccBasedSFCCAproach Is Nothing Then
                    swccBasedSFCCAproach = New SWCCBasedSFCC()
                End If
                Return swccBasedSFCCAproach
            End Get
            Set(value As SWCCBasedSFCC)
                swccBasedSFCCAproach = value
            End Set
        End Property

        Public Property TiceFittingSFCC As TiceAnderSonFitSFCC
            Get
                If ticeFitting Is Nothing Then
                    ticeFitting = New TiceAnderSonFitSFCC()
                End If
                Return ticeFitting
            End Get
            Set(value As TiceAnderSonFitSFCC)
                ticeFitting = value
            End Set
        End Property

        Public Property MultiLineEstimatedSFCC As MultiLinearEstimationSFCC
            Get
                If multiLineEstimation Is Nothing Then
                    multiLineEstimation = New MultiLinearEstimationSFCC()
                End If
                Return multiLineEstimation
            End Get
            Set(value As MultiLinearEstimationSFCC)
                multiLineEstimation = value
            End Set
        End Property

        Public Property ExponentialFuncSFCC As ExponentialSFCC
            Get
                If exponentialFunc Is Nothing Then
                    exponentialFunc = New ExponentialSFCC()
                End If
                Return exponentialFunc
            End Get
            Set(value As ExponentialSFCC)
                exponentialFunc = value
            End Set
        End Property

        ''' <summary>
        ''' curSoil is used only by the EstimatedBySWCC method, and that method reports invalid when
        ''' curSoil is Nothing. Methods with no branch here count as valid.
        ''' </summary>
        Public Function Validate(materialName As String, Optional curSoil As OneSoil = Nothing) As Boolean
            Dim result As Boolean
            ' Each branch reads its approach through the property, so validating a method that was
            ' never configured creates a default object for it and validates that object.
            If curSFCCMethod = SFCC_METHOD.LaboratoryData Then
                result = DataSFCC.Validate(materialName)
            ElseIf curSFCCMethod = SFCC_METHOD.EstimatedBySWCC Then
                ' The soil is passed only in this branch. For LaboratoryData and every other
                ' method, curSoil is ignored even when it is supplied.
                result = SWCCEestimatedSFCC.Validate(curSoil)
            ElseIf curSFCCMethod = SFCC_METHOD.Expression Then
                result = ExpressionSFCC.Validate(materialName)
            ElseIf curSFCCMethod = SFCC_METHOD.None Then
                result = ConstantSFCC.Validate(materialName)
            ElseIf curSFCCMethod = SFCC_METHOD.TiceAndsonFit Then
                result = TiceFittingSFCC.Validate(materialName)
            ElseIf curSFCCMethod = SFCC_METHOD.MultiLinearEstimation Then
                ' Like every branch except EstimatedBySWCC, this one receives only the material
                ' name.
                result = MultiLineEstimatedSFCC.Validate(materialName)
            ElseIf SFCCMethod = SFCC_METHOD.ExponentialFunc Then
                result = ExponentialFuncSFCC.Validate(materialName)
            Else
                result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' LaboratoryData and Expression have no branch here, so they fall to the final Else and
        ''' return 0.
        ''' </summary>
        Public Function CalculateUVWC(svDataSource As SYMENIAFrontEndModelSource, curMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double, Optional oneSoil As OneSoil = Nothing) As Double
            Dim result As Double
            ' The order of the tests does not matter because the method values are distinct. The
            ' first matching branch is the only one evaluated.
            If curSFCCMethod = SFCC_METHOD.None Then
                result = ConstantSFCC.CalculateUVWC()
            ElseIf curSFCCMethod = SFCC_METHOD.TiceAndsonFit Then
                ' Only the Tice branch receives svDataSource. MultiLinearEstimation and
                ' ExponentialFunc work from the material, the temperature and the two water
                ' contents alone.
                result = TiceFittingSFCC.CalculateUVWC(svDataSource, curMaterial, temperature, vwc, satVWC)
            ElseIf curSFCCMethod = SFCC_METHOD.MultiLinearEstimation Then
                result = MultiLineEstimatedSFCC.CalculateUVWC(curMaterial, temperature, vwc, satVWC)
            ElseIf SFCCMethod = SFCC_METHOD.ExponentialFunc Then
                result = ExponentialFuncSFCC.CalculateUVWC(curMaterial, temperature, vwc, satVWC)
            ElseIf SFCCMethod = SFCC_METHOD.EstimatedBySWCC Then
                ' Without a soil the SWCC curve cannot be evaluated, so the result is 0 instead of
                ' an exception.
                If oneSoil Is Nothing Then
                    result = 0
                Else
                    ' The freezing depression from the Clapeyron equation is passed as m2f, which
                    ' turns temperature into suction.
                    result = SWCCEestimatedSFCC.CalculateUVWC(oneSoil, oneSoil.SoilSettings_SVFlux.swccMethod, temperature, Global.SYMENIA.SVSFEModels.SVHeat.theory.ClapeyronEquation.GetFreezingDepression(svDataSource))
                End If
            Else
                ' This branch is reached by LaboratoryData, Expression and any method value not
                ' tested above. A 0 result alone therefore does not show that a curve was
                ' evaluated, so check SFCCMethod before trusting it.
                result = 0
            End If
            Return result
        End Function

        ''' <summary>
        ''' Every method not listed before the Else, including LaboratoryData and Expression, is
        ''' routed to the SWCC approach. That branch reads curSoil's settings, so curSoil must not
        ''' be Nothing when it runs.
        ''' </summary>
        Public Function CalculateM2I(svDataSource As SYMENIAFrontEndModelSource, curMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double, Optional curSoil As OneSoil = Nothing) As Double
            Dim result As Double
            ' The first four branches match those in CalculateUVWC, but the final branch differs:
            ' it calls the SWCC approach instead of returning 0. For example, with Expression
            ' selected, CalculateUVWC returns 0 while this method evaluates the SWCC route.
            If curSFCCMethod = SFCC_METHOD.None Then
                result = ConstantSFCC.CalculateM2I()
            ElseIf curSFCCMethod = SFCC_METHOD.TiceAndsonFit Then
                result = TiceFittingSFCC.CalculateM2I(svDataSource, curMaterial, temperature, vwc, satVWC)
            ElseIf curSFCCMethod = SFCC_METHOD.MultiLinearEstimation Then
                ' This branch calls the multi-linear approach's PreviewM2I, not a method named
                ' CalculateM2I, and passes the same four arguments as its UVWC counterpart.
                result = MultiLineEstimatedSFCC.PreviewM2I(curMaterial, temperature, vwc, satVWC)
            ElseIf SFCCMethod = SFCC_METHOD.ExponentialFunc Then
                result = ExponentialFuncSFCC.CalculateM2I(curMaterial, temperature, vwc, satVWC)
            Else
                ' vwc, satVWC and curMaterial are not passed here. The result depends on curSoil,
                ' the temperature and the freezing depression, which GetFreezingDepression
                ' recomputes from svDataSource on every call.
                result = SWCCEestimatedSFCC.CalculateM2I(curSoil, temperature, Global.SYMENIA.SVSFEModels.SVHeat.theory.ClapeyronEquation.GetFreezingDepression(svDataSource))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Only the active method's settings are converted. The others keep their old units, and
        ''' switching to one of them later will not convert it.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            ' Reading a property in the checks below may create a default object for the active
            ' method, and that fresh object is then converted as well.
            If curSFCCMethod = SFCC_METHOD.LaboratoryData Then
                If DataSFCC IsNot Nothing Then
                    DataSFCC.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf curSFCCMethod = SFCC_METHOD.EstimatedBySWCC Then
                If SWCCEestimatedSFCC IsNot Nothing Then
                    SWCCEestimatedSFCC.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf curSFCCMethod = SFCC_METHOD.Expression Then
                If ExpressionSFCC IsNot Nothing Then
                    ExpressionSFCC.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf curSFCCMethod = SFCC_METHOD.None Then
                If ConstantSFCC IsNot Nothing Then
                    ConstantSFCC.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf curSFCCMethod = SFCC_METHOD.TiceAndsonFit Then
                If TiceFittingSFCC IsNot Nothing Then
                    ' This call goes through the field rather than the property. It is the same
                    ' object here, because the TiceFittingSFCC read in the check has just filled
                    ' the field.
                    ticeFitting.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf curSFCCMethod = SFCC_METHOD.MultiLinearEstimation Then
                If MultiLineEstimatedSFCC IsNot Nothing Then
                    MultiLineEstimatedSFCC.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            ElseIf SFCCMethod = SFCC_METHOD.ExponentialFunc AndAlso exponentialFunc IsNot Nothing Then
                exponentialFunc.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            End If
        End Sub
    End Class

End Namespace
