' Holds the settings of one Cauchy boundary condition and checks them before use. The condition
' has a first-type part, a second-type part that is only used when IsCombinedFormat is set, and a
' transfer coefficient given as a constant, an expression or a convective flux part. The three
' part getters create their SVBCBasicData on first read and seed a default type chosen from
' GlobalSettings.SoftwareID. Validate chains the part checks, and each check throws
' SVCauchyBCException on the first missing value. The transfer coefficient check first fills a
' missing constant or expression with a per-module default, so validating can change the object.
' The shared methods build the option lists of allowed types from the software ID, the solver, the
' transient flag and the system type.
Namespace SVSFEModels.Boundary
    ''' <summary>
    ''' Serializable, so every private field below, including parts still Nothing and defaults
    ''' filled in by validation, is part of the stored state.
    ''' </summary>
    <Serializable>
    Public Class SVCauchyBC
        ''' <summary>
        ''' Backing field for FirstTypeBCs. It stays Nothing until the property is read or set,
        ''' which is why HasSameSettingsAs goes through SameParts instead of the property.
        ''' </summary>
        Private _firstTypeBCs As SVBCBasicData
        ''' <summary>
        ''' Backing field for SecondTypeBCs, created lazily like the first-type part. Its values are
        ''' only checked when IsCombinedFormat is True.
        ''' </summary>
        Private _secondTypeBCs As SVBCBasicData

        ''' <summary>
        ''' Selects which of the constant, the expression or the convective flux part
        ''' ValidateTransferCoeff checks. The constructor sets it from the software ID.
        ''' </summary>
        Private _transfCoeffType As TRANSFER_COEFF_TYPE
        ''' <summary>
        ''' Nothing means no constant was entered yet; SetTransferCoeffConstant replaces Nothing
        ''' with a module default but never overwrites a value.
        ''' </summary>
        Private _transfCoeffConstant As Single?
        ''' <summary>
        ''' Nothing means no expression was entered yet. An empty string is kept by
        ''' SetTransferCoeffExpression and then fails validation.
        ''' </summary>
        Private _transfCoeffExpr As String
        Private _convectiveFlux As SVBCBasicData  'unit as time/length for chemflux and time for heat
        Private _climateBCIndex As Integer?  '  only use for svflux module need to index moisture line in climate file
        ''' <summary>
        ''' Kept as text rather than a number, and set to "0" by the constructor. No check in this
        ''' class parses it.
        ''' </summary>
        Private _minRate As String
        Private _isCombinedFormat As Boolean = False  'this parameter checks to true when the bondition is using SVFlux format as a result of converting old doc format

        ''' <summary>
        ''' Compares every field of the two conditions and returns False at the first difference. It
        ''' reads the fields of both objects directly, so comparing never creates a lazy part or
        ''' seeds a default type. For example, a condition whose FirstTypeBCs was never read differs
        ''' from one whose getter already created the part.
        ''' </summary>
        Public Function HasSameSettingsAs(bc As SVCauchyBC) As Boolean

            If _
                Not SameParts(bc._firstTypeBCs, _firstTypeBCs) Then _
                Return False

            If _
                Not SameParts(bc._secondTypeBCs, _secondTypeBCs) Then _
                Return False

            If _
                bc._transfCoeffType <> _transfCoeffType Then _
                Return False

            ' Nullable.Equals treats two empty values as equal and an empty value as different
            ' from any number. So Nothing and 0 are different here.
            If Not Nullable.Equals(bc._transfCoeffConstant, _transfCoeffConstant) Then Return False


            ' VB string comparison treats Nothing and "" as equal, so an unset expression matches
            ' an empty one. Case and spaces still count as differences.
            If bc._transfCoeffExpr <> _transfCoeffExpr Then Return False


            ' The convective flux part is compared even when the coefficient type is Constant or
            ' Expression, so an unused part can still make two conditions differ.
            If Not SameParts(bc._convectiveFlux, _convectiveFlux) Then Return False


            If Not Nullable.Equals(bc._climateBCIndex, _climateBCIndex) Then Return False

            If bc._minRate <> _minRate Then Return False

            ' The combined flag is compared too, because it decides whether the second-type part
            ' is validated and which formula GetCauchyBCFormat reports for callers passing it.
            If bc._isCombinedFormat <> _isCombinedFormat Then Return False

            Return True
        End Function

        ' A part never read is still Nothing: two such parts match, and one matches no created part.
        Private Shared Function SameParts(a As SVBCBasicData, b As SVBCBasicData) As Boolean
            ' Nothing is only equal to Nothing. Two created parts are compared by their own
            ' HasSameSettingsAs.
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.HasSameSettingsAs(b)
        End Function

        ''' <summary>
        ''' The software ID is read once, at construction. Switching GlobalSettings.SoftwareID later
        ''' does not change the coefficient type of existing conditions.
        ''' </summary>
        Public Sub New()
            ' CHEMFLUX starts with the convective flux part as its coefficient; every other ID,
            ' including ones not listed here, starts with a constant.
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                _transfCoeffType = TRANSFER_COEFF_TYPE.ConvectiveFlux

            Else
                _transfCoeffType = TRANSFER_COEFF_TYPE.Constant
            End If
            ' _transfCoeffConstant and _transfCoeffExpr are left empty here; the per-module
            ' defaults are only filled in when ValidateTransferCoeff runs.
            _minRate = "0"
        End Sub

        Public Property FirstTypeBCs As SVBCBasicData
            Get
                ' The getter creates the part on first read. While its type is NULL, it
                ' sets the constant type of the running module. For any other software ID the type
                ' stays NULL.
                If _firstTypeBCs Is Nothing Then _firstTypeBCs = New SVBCBasicData
                ' A default is only applied while the type is still NULL, so a type the user
                ' chose, or one loaded with the part, is never overwritten.
                If _firstTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.NULL Then
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX _
                    Then
                        _firstTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Head_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT _
                    Then
                        _firstTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Temperature_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX _
                    Then
                        _firstTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Concentration_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW _
                    Then
                        _firstTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Pressure_Constant
                    End If
                End If
                ' Returns the same instance on every read, so callers can edit it in place and the
                ' edits persist in the condition.
                Return _firstTypeBCs
            End Get
            Set
                ' Assigning Nothing is allowed; the next read then creates a fresh part and seeds
                ' its default type again.
                _firstTypeBCs = Value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation as FirstTypeBCs, but the default is a flux type: SVFLUX gets
        ''' Normal_Flux_Constant and SVHEAT, CHEMFLUX and SVAIRFLOW get Flux_Constant. Other IDs
        ''' leave the type NULL.
        ''' </summary>
        Public Property SecondTypeBCs As SVBCBasicData
            Get
                If _secondTypeBCs Is Nothing Then _secondTypeBCs = New SVBCBasicData
                ' Only a NULL type is replaced, so reading the property after a type was chosen
                ' has no side effect beyond creating the part.
                If _secondTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.NULL _
                    Then
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX _
                 Then
                        _secondTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT _
                    Then
                        _secondTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX _
                    Then
                        _secondTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW _
                    Then
                        _secondTypeBCs.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    End If
                End If

                Return _secondTypeBCs
            End Get
            Set
                _secondTypeBCs = Value
            End Set
        End Property

        Public Property TransferCoeffType As TRANSFER_COEFF_TYPE
            Get
                Return _transfCoeffType
            End Get
            Set
                _transfCoeffType = Value
            End Set
        End Property

        Public Property TransferCoeffExpression As String
            Get
                Return _transfCoeffExpr
            End Get
            Set(ByVal value As String)
                _transfCoeffExpr = value
            End Set
        End Property

        Public Property TransferCoeffConstant As Single?
            Get
                Return _transfCoeffConstant
            End Get
            Set(ByVal value As Single?)
                _transfCoeffConstant = value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation and default table as SecondTypeBCs. The part is created even when
        ''' TransferCoeffType is not ConvectiveFlux, because ValidateTransferCoeff reads its type
        ''' for the error argument in every branch.
        ''' </summary>
        Public Property ConvectiveFlux As SVBCBasicData
            Get
                If _convectiveFlux Is Nothing Then _convectiveFlux = New SVBCBasicData
                If _convectiveFlux.UserBCType = SVSBCSettings.USER_BC_TYPE.NULL _
                    Then
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX _
                    Then
                        _convectiveFlux.UserBCType = SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT _
                    Then
                        _convectiveFlux.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX _
                    Then
                        _convectiveFlux.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW _
                    Then
                        _convectiveFlux.UserBCType = SVSBCSettings.USER_BC_TYPE.Flux_Constant
                    End If
                End If
                Return _convectiveFlux
            End Get
            Set(value As SVBCBasicData)
                _convectiveFlux = value
            End Set
        End Property

        ''' <summary>
        ''' Decides whether Validate also checks the second-type part. It is not consulted by
        ''' GetCauchyBCFormat, which takes its own flag.
        ''' </summary>
        Public Property IsCombinedFormat As Boolean
            Get
                Return _isCombinedFormat
            End Get
            Set(value As Boolean)
                _isCombinedFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Only checked when the second-type part is Climate in combined format; Nothing there
        ''' makes ValidateSecondTypeBCs throw.
        ''' </summary>
        Public Property ClimateBCIndex As Integer?
            Get
                Return _climateBCIndex
            End Get
            Set(value As Integer?)
                _climateBCIndex = value
            End Set
        End Property

        Public Property MinRate As String
            Get
                Return _minRate
            End Get
            Set(value As String)
                _minRate = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True when every part passes. The called checks never return False; they throw
        ''' SVCauchyBCException, so a caller gets either True or an exception. When not combined,
        ''' the second-type part is skipped, so a partly filled second-type part is accepted.
        ''' </summary>
        Public Function Validate(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If IsCombinedFormat Then
                ' AndAlso runs the checks in order: first-type part, second-type part, then the
                ' transfer coefficient. The coefficient defaults are therefore only filled in once
                ' the part checks pass.
                Return Me.ValidateFirstTypeBC() AndAlso Me.ValidateSecondTypeBCs() AndAlso _
                      Me.ValidateTransferCoeff(svDataSource)
            Else
                Return Me.ValidateFirstTypeBC() AndAlso Me.ValidateTransferCoeff(svDataSource)
            End If
        End Function


        ''' <summary>
        ''' Reading FirstTypeBCs creates and seeds the part if needed, so a condition never edited
        ''' is checked against its module default. Constant types need a value, expression types
        ''' need non-blank text that isExpressionsCorrect accepts, and data types need at least one
        ''' entry. Types outside these three groups, including NULL under an unlisted software ID,
        ''' pass unchecked.
        ''' </summary>
        Public Function ValidateFirstTypeBC() As Boolean

            Select Case FirstTypeBCs.UserBCType
                Case SVSBCSettings.USER_BC_TYPE.Head_Constant,
                SVSBCSettings.USER_BC_TYPE.Concentration_Constant, SVSBCSettings.USER_BC_TYPE.Temperature_Constant,
               SVSBCSettings.USER_BC_TYPE.Pressure_Constant, SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant,
                SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Constant
                    ' Only the presence of the constant is checked; any number, including zero or
                    ' a negative value, passes.
                    If Not FirstTypeBCs.Constant.HasValue Then
                        ' The part's type is passed as its integer code so the message template
                        ' can fill {param1}; the other three arguments are unused here.
                        Throw _
                            New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                "MissingConstantValueForFirstTypeBCInCauchyBC{param1}", CInt(FirstTypeBCs.UserBCType),
                                Nothing, Nothing, Nothing)
                    End If
                Case SVSBCSettings.USER_BC_TYPE.Head_Expression,
                SVSBCSettings.USER_BC_TYPE.Concentration_Expression, SVSBCSettings.USER_BC_TYPE.Temperature_Expression,
               SVSBCSettings.USER_BC_TYPE.Pressure_Expression, SVSBCSettings.USER_BC_TYPE.Pressure_Head_Expression,
                SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Expression
                    ' OrElse stops at the first failing test, so Trim and isExpressionsCorrect are
                    ' only called on text that is not Nothing. For example, "   " fails at the
                    ' Trim test without being parsed.
                    If FirstTypeBCs.Expression Is Nothing OrElse FirstTypeBCs.Expression.Trim.Length = 0 OrElse
                            Not SYMENIA.SYMENIAUtilities.Algorithms.isExpressionsCorrect(FirstTypeBCs.Expression) Then
                        Throw _
                            New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                "MissingOrInvalidExpressionForFirstTypeBCInCauchyBC{param1}",
                                CInt(FirstTypeBCs.UserBCType), Nothing, Nothing, Nothing)

                    End If
                Case SVSBCSettings.USER_BC_TYPE.Head_Data, SVSBCSettings.USER_BC_TYPE.Concentration_Data,
                    SVSBCSettings.USER_BC_TYPE.Temperature_Data, SVSBCSettings.USER_BC_TYPE.Pressure_Data,
                    SVSBCSettings.USER_BC_TYPE.Pressure_Head_Data, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Data
                    ' Only an empty data set is rejected; the entries themselves are not checked.
                    ' A Data list that is Nothing would throw NullReferenceException here.
                    If FirstTypeBCs.Data.Count = 0 Then
                        Throw _
                            New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                "MissingDatasetForFirstTypeBCInCauchyBC{param1}", CInt(FirstTypeBCs.UserBCType),
                                Nothing, Nothing, Nothing)
                    End If
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Checks IsCombinedFormat again, so calling it directly on a non-combined condition
        ''' returns True without reading or creating the second-type part. The constant, expression
        ''' and data rules match ValidateFirstTypeBC, with Climate as the one extra case.
        ''' </summary>
        Public Function ValidateSecondTypeBCs() As Boolean

            If IsCombinedFormat Then
                Select Case SecondTypeBCs.UserBCType
                    Case SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant,
                    SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant, SVSBCSettings.USER_BC_TYPE.R_Flux_Constant,
                   SVSBCSettings.USER_BC_TYPE.Flux_Constant
                        If Not SecondTypeBCs.Constant.HasValue Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingConstantValueForSecondTypeBCInCauchyBC{param1}",
                                    CInt(SecondTypeBCs.UserBCType), Nothing, Nothing, Nothing)
                        End If
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Expression, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Expression,
                    SVSBCSettings.USER_BC_TYPE.X_Flux_Expression, SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression,
                    SVSBCSettings.USER_BC_TYPE.Z_Flux_Expression, SVSBCSettings.USER_BC_TYPE.R_Flux_Expression
                        If SecondTypeBCs.Expression Is Nothing OrElse SecondTypeBCs.Expression.Trim.Length = 0 OrElse
                                Not SYMENIA.SYMENIAUtilities.Algorithms.isExpressionsCorrect(SecondTypeBCs.Expression) Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingOrInvalidExpressionForSecondTypeBCInCauchyBC{param1}",
                                    CInt(SecondTypeBCs.UserBCType), Nothing, Nothing, Nothing)
                        End If
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Data, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data,
                    SVSBCSettings.USER_BC_TYPE.X_Flux_Data, SVSBCSettings.USER_BC_TYPE.Y_Flux_Data,
                    SVSBCSettings.USER_BC_TYPE.Z_Flux_Data, SVSBCSettings.USER_BC_TYPE.R_Flux_Data
                        If SecondTypeBCs.Data.Count = 0 Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingDatasetForSecondTypeBCInCauchyBC{param1}", CInt(SecondTypeBCs.UserBCType),
                                    Nothing, Nothing, Nothing)
                        End If
                    ' A Climate part carries no value of its own; it only needs ClimateBCIndex to
                    ' point at a climate entry. Any index, including 0, passes.
                    Case SVSBCSettings.USER_BC_TYPE.Climate
                        If Not ClimateBCIndex.HasValue Then
                            Throw New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                "MissingSelectionOfClimateForSecondTypeBCInCauchyBC{param1}",
                                CInt(SecondTypeBCs.UserBCType), Nothing, Nothing, Nothing)
                        End If
                End Select
            End If
            ' Also reached for types not in any case above, which pass unchecked.
            Return True
        End Function

        ''' <summary>
        ''' Checks only the coefficient form selected by TransferCoeffType; the unused forms may
        ''' hold anything. For the ConvectiveFlux type the part follows the same three rules as the
        ''' second-type part, but Climate is not checked here. For Constant and Expression, a module
        ''' default is filled in first, so a missing value only fails when the software ID has no
        ''' default.
        ''' </summary>
        Public Function ValidateTransferCoeff(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean

            ' Reading ConvectiveFlux creates and seeds the part, so a condition never edited is
            ' checked against its default flux type.
            If TransferCoeffType = TRANSFER_COEFF_TYPE.ConvectiveFlux Then
                Select Case ConvectiveFlux.UserBCType
                    Case SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant,
                     SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant, SVSBCSettings.USER_BC_TYPE.R_Flux_Constant,
                    SVSBCSettings.USER_BC_TYPE.Flux_Constant
                        If Not ConvectiveFlux.Constant.HasValue Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingConstantValueForConvectiveFluxInCauchyBC{param1}",
                                    CInt(ConvectiveFlux.UserBCType), Nothing, Nothing, Nothing)
                        End If
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Expression,
                    SVSBCSettings.USER_BC_TYPE.Normal_Flux_Expression, SVSBCSettings.USER_BC_TYPE.X_Flux_Expression,
                 SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression, SVSBCSettings.USER_BC_TYPE.Z_Flux_Expression,
                 SVSBCSettings.USER_BC_TYPE.R_Flux_Expression
                        If ConvectiveFlux.Expression Is Nothing OrElse ConvectiveFlux.Expression.Trim.Length = 0 OrElse
                                Not SYMENIA.SYMENIAUtilities.Algorithms.isExpressionsCorrect(ConvectiveFlux.Expression) Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingExpressionForConvectiveFluxInCauchyBC{param1}",
                                    CInt(ConvectiveFlux.UserBCType), Nothing, Nothing, Nothing)
                        End If
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Data, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data,
                     SVSBCSettings.USER_BC_TYPE.X_Flux_Data, SVSBCSettings.USER_BC_TYPE.Y_Flux_Data, SVSBCSettings.USER_BC_TYPE.Z_Flux_Data,
                    SVSBCSettings.USER_BC_TYPE.R_Flux_Data
                        If ConvectiveFlux.Data.Count = 0 Then
                            Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                                    "MissingDatasetForConvectiveFluxInCauchyBC{param1}",
                                    CInt(ConvectiveFlux.UserBCType), Nothing, Nothing, Nothing)

                        End If
                End Select
            ElseIf TransferCoeffType = TRANSFER_COEFF_TYPE.Constant Then
                ' Must run before the HasValue test. Under SVFLUX, SVHEAT, SVAIRFLOW or CHEMFLUX
                ' an empty constant becomes the module default and passes; only under another
                ' software ID does it stay empty and throw.
                SetTransferCoeffConstant(svDataSource)
                If Not TransferCoeffConstant.HasValue Then
                    Throw _
                        New SYMENIA.SYMENIAUtilities.SVCauchyBCException(
                            "MissingConstantValueForTransferCoefficientInCauchyBC{param1}",
                            CInt(ConvectiveFlux.UserBCType), Nothing, Nothing, Nothing)
                End If
            ElseIf TransferCoeffType = TRANSFER_COEFF_TYPE.Expression Then
                ' Fills only a Nothing expression, so a blank string that was entered still
                ' reaches the test below and throws.
                SetTransferCoeffExpression(svDataSource)
                If TransferCoeffExpression Is Nothing OrElse TransferCoeffExpression.Trim.Length = 0 OrElse
                        Not SYMENIA.SYMENIAUtilities.Algorithms.isExpressionsCorrect(TransferCoeffExpression) Then
                    Throw _
                                New SYMENIA.SYMENIAUtilities.SVCauchyBCException("MissingOrInvalidExpressionForTransferCoefficientInCauchyBC{param1}",
                                    CInt(ConvectiveFlux.UserBCType), Nothing, Nothing, Nothing)
                End If
            End If
            ' Reached when every check of the selected form passed, and also when
            ' TransferCoeffType holds a value outside the three enum members.
            Return True
        End Function

        ''' <summary>
        ''' Runs only when no constant is set, so a constant the user entered is always kept.
        ''' SVFLUX, SVAIRFLOW and CHEMFLUX take the BIG_WELL value of their own settings class.
        ''' SVHEAT converts the arguments shown from "s" to the model time unit, and other solvers
        ''' divide the result by 1000. For example, a converted 5000 gives 5 for those solvers.
        ''' Other software IDs leave the constant empty.
        ''' </summary>
        Public Sub SetTransferCoeffConstant(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If Not _transfCoeffConstant.HasValue Then
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                    _transfCoeffConstant = SYMENIA.SVSFEModels.SVFlux.SVFluxModelSettings.BIG_WELL
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                    ' svDataSource is only used on the SVHEAT path, so other modules may pass
                    ' Nothing; under SVHEAT it must not be Nothing.
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        _transfCoeffConstant = CSng(
                            GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1,
                                                                  svDataSource.GlobalModelSettings.UnitType, "s",
                                                                  svDataSource.GlobalModelSettings.UnitS.time, 70,
                                                                  "", ""))
                    Else
                        ' CSng narrows the converted Double to Single after the division, so very
                        ' small or very large results lose precision.
                        _transfCoeffConstant = CSng(
                            GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1,
                                                                  svDataSource.GlobalModelSettings.UnitType, "s",
                                                                  svDataSource.GlobalModelSettings.UnitS.time,
                                                                  70, "", "") / 1000)
                    End If

                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                    _transfCoeffConstant = SYMENIA.SVSFEModels.SVAirFlow.AirFlowModelSettings.BIG_WELL
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    _transfCoeffConstant = CSng(SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.BIG_WELL)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Mirrors SetTransferCoeffConstant, but stores the default as text made by ToString with
        ''' the current culture. It runs only when the field is Nothing, so an existing expression,
        ''' even an empty string, is left unchanged. Other software IDs leave the field as Nothing.
        ''' </summary>
        Public Sub SetTransferCoeffExpression(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If _transfCoeffExpr Is Nothing Then
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                    _transfCoeffExpr = SYMENIA.SVSFEModels.SVFlux.SVFluxModelSettings.BIG_WELL.ToString()
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        ' The converted value is narrowed to Single before ToString, so the text
                        ' holds the Single rounding of the converted value.
                        _transfCoeffExpr = CSng(
                            GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1,
                                                                  svDataSource.GlobalModelSettings.UnitType, "s",
                                                                  svDataSource.GlobalModelSettings.UnitS.time,
                                                                  70, "", "")).ToString()
                    Else
                        _transfCoeffExpr = CSng(
                            GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1,
                                                                  svDataSource.GlobalModelSettings.UnitType, "s",
                                                                  svDataSource.GlobalModelSettings.UnitS.time,
                                                                  70, "", "") / 1000).ToString()
                    End If
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                    _transfCoeffExpr = SYMENIA.SVSFEModels.SVAirFlow.AirFlowModelSettings.BIG_WELL.ToString()
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    _transfCoeffExpr = SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.BIG_WELL.ToString()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the formula text for the current software ID. The combined form adds the
        ''' module's second-type flux term (Qh, Qt, Qc or Qa) in front. The argument, not the
        ''' IsCombinedFormat field, picks the form, so a caller can show either formula. SVSOLID and
        ''' any unlisted ID return an empty string.
        ''' </summary>
        Public Function GetCauchyBCFormat(ByVal isCombinedFormat As Boolean) As String

            Dim cauchyBCFormat = ""
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                If isCombinedFormat Then
                    cauchyBCFormat = "Qh + min(minRate, Rh * (h0 - h))"
                Else
                    cauchyBCFormat = "min(minRate, Rh * (h0 - h))"
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                If isCombinedFormat Then
                    ' Only SVHEAT looks at the coefficient type: the convective flux form shows qw
                    ' * Cw in place of Rt. The other modules return the same text for every
                    ' coefficient type.
                    If _transfCoeffType = TRANSFER_COEFF_TYPE.ConvectiveFlux Then
                        cauchyBCFormat = "Qt + qw * Cw * (Te0 - Te)"
                    Else
                        cauchyBCFormat = "Qt + Rt * (Te0 - Te)"
                    End If

                Else
                    If _transfCoeffType = TRANSFER_COEFF_TYPE.ConvectiveFlux Then
                        cauchyBCFormat = "qw * Cw * (Te0 - Te)"
                    Else
                        cauchyBCFormat = "Rt * (Te0 - Te)"
                    End If
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                If isCombinedFormat Then
                    cauchyBCFormat = "Qc + Rc*(C0 - C)"
                Else
                    cauchyBCFormat = "qw*(C0 - C)"
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                If isCombinedFormat Then
                    cauchyBCFormat = "Qa + Ra*(ua0 - ua)"
                Else
                    cauchyBCFormat = "Ra*(ua0 - ua)"
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
            End If
            Return cauchyBCFormat
        End Function

        ''' <summary>
        ''' Builds a new list of the first-type types allowed for the current module. Data types are
        ''' only added for transient problems. Under FEHM, SVFLUX offers only the two constant types
        ''' and SVHEAT only Temperature_Constant. Any other software ID gets an empty list.
        ''' </summary>
        Public Shared Function GetFirstBCsTypes(ByVal svDataSource As SYMENIAFrontEndModelSource) _
            As List(Of SVSBCSettings.USER_BC_TYPE)

            Dim availableFirstTypeBCTypes As New List(Of SVSBCSettings.USER_BC_TYPE)


            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Head_Constant)
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant)
                Else
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Head_Constant)
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Head_Expression)
                    If svDataSource.TransientProblem _
                    Then
                        availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Head_Data)
                    End If
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant)
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Head_Expression)
                    If svDataSource.TransientProblem _
                    Then
                        availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Head_Data)
                    End If
                End If
                ' Excess pore pressure types are added under both solvers, but only when an
                ' SVSolid model is present and the SVFlux head initial condition is set to
                ' something other than NONE. The -1 arguments are passed to InitialCondition as
                ' given.
                If svDataSource.HasSVSolid() AndAlso
                        svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <>
                    SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then

                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Expression)
                    If svDataSource.TransientProblem Then
                        availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Data)
                    End If
                End If

            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Concentration_Constant)
                availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Concentration_Expression)
                If svDataSource.TransientProblem _
                 Then
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Concentration_Data)
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Temperature_Constant)
                If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM Then
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Temperature_Expression)
                    If svDataSource.TransientProblem _
                    Then
                        availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Temperature_Data)
                    End If
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Constant)
                availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Expression)
                If svDataSource.TransientProblem _
                 Then
                    availableFirstTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Pressure_Data)
                End If
            End If

            Return availableFirstTypeBCTypes
        End Function

        ''' <summary>
        ''' Builds a new list of second-type types. The normal flux types are always first, followed
        ''' by the directional types for the system type. Data types need a transient problem.
        ''' SVFLUX appends Climate last. The solver is not consulted here, unlike the first-type
        ''' list.
        ''' </summary>
        Public Shared Function GetSecondBCsTypes(ByVal svDataSource As SYMENIAFrontEndModelSource) _
            As List(Of SVSBCSettings.USER_BC_TYPE)
            Dim availableSecondTypeBCTypes As New List(Of SVSBCSettings.USER_BC_TYPE)

            availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant)
            availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Normal_Flux_Expression)
            If svDataSource.TransientProblem _
            Then
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data)
            End If
            ' One horizontal dimension offers X flux, two dimensions offer only Y flux, three
            ' dimensions offer X, Y and Z, and axisymmetric systems offer R and Z.
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then

                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Expression)
                If svDataSource.TransientProblem _
                Then
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Data)
                End If
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION _
            Then

                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression)
                If svDataSource.TransientProblem _
                Then
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Data)
                End If

            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION _
            Then
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Expression)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Expression)
                If svDataSource.TransientProblem _
                Then
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Data)
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Data)
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Data)
                End If
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC _
            Then
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.R_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.R_Flux_Expression)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Expression)
                If svDataSource.TransientProblem _
                Then
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.R_Flux_Data)
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Z_Flux_Data)
                End If
            Else
                ' Any other system type falls back to X and Y flux types.
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Expression)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant)
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression)
                If svDataSource.TransientProblem _
                Then
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.X_Flux_Data)
                    availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Y_Flux_Data)
                End If
            End If
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                availableSecondTypeBCTypes.Add(SVSBCSettings.USER_BC_TYPE.Climate)
            End If

            Return availableSecondTypeBCTypes
        End Function

        ''' <summary>
        ''' Starts from a fresh GetSecondBCsTypes list, so adding Climate here does not change lists
        ''' returned to other callers. CHEMFLUX has no Climate in the second-type list, so the entry
        ''' is never duplicated. Under SVFLUX, Climate comes from the second-type list instead.
        ''' </summary>
        Public Shared Function GetConvectiveBCsTypes(ByVal svDataSource As SYMENIAFrontEndModelSource) _
            As List(Of SVSBCSettings.USER_BC_TYPE)

            Dim convectiveBCsTypes = GetSecondBCsTypes(svDataSource)

            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX _
            Then
                'for chemflux , climate is ued as convective flux unit length/time not flux for heat and other mdoules

                If svDataSource.HasSVFlux() Then
                    convectiveBCsTypes.Add(SVSBCSettings.USER_BC_TYPE.Climate)
                End If
            End If
            Return convectiveBCsTypes
        End Function


        ''' <summary>
        ''' Constant is offered for all four modules. The FEHM solver restricts every module to
        ''' Constant. With other solvers, Expression is offered for all four and ConvectiveFlux only
        ''' for SVHEAT and CHEMFLUX. An unlisted software ID gets an empty set. The second argument
        ''' of each Add is the text key stored with that option.
        ''' </summary>
        Public Shared Function GetTransferCoeffOptions(ByVal svDataSource As SYMENIAFrontEndModelSource) _
            As SYMENIA.SYMENIAUtilities.SVOptions(Of TRANSFER_COEFF_TYPE)

            Dim availableTransferCoeffTypes As New SYMENIA.SYMENIAUtilities.SVOptions(Of TRANSFER_COEFF_TYPE)

            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX _
             Then
                availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Constant, "TR_Constant")
                If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM Then
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Expression, "TR_Expression")
                End If

            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT _
            Then
                availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Constant, "TR_Constant")
                If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM Then
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Expression, "TR_Expression")
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.ConvectiveFlux, "ConvectiveFlux")
                End If

            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW _
            Then
                availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Constant, "TR_Constant")
                If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM Then
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Expression, "TR_Expression")
                End If

            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX _
            Then
                availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Constant, "TR_Constant")
                If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM Then
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.Expression, "TR_Expression")
                    availableTransferCoeffTypes.Add(TRANSFER_COEFF_TYPE.ConvectiveFlux, "ConvectiveFlux")
                End If

            End If
            Return availableTransferCoeffTypes

        End Function


        ''' <summary>
        ''' The numbers are fixed explicitly; since the enum is serializable, renumbering would
        ''' change what stored values map to.
        ''' </summary>
        <Serializable>
        Public Enum TRANSFER_COEFF_TYPE
            Constant = 0
            Expression = 1
            ConvectiveFlux = 2 'when chemflux convective flux is unit per time but for heat it is mass flow/water (unit time)

        End Enum

    End Class
End Namespace
