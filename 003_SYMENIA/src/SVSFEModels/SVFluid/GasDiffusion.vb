' Holds serializable gas-transport settings: optional effective diffusion coefficients for the air
' and water phases, a Henry coefficient, and flags for diffusion, decay and advection. The Henry
' coefficient defaults to the oxygen constant, diffusion starts on, and decay and advection start
' off. ConvertUnit rescales only the coefficients that have been set, and only when the unit
' system or time unit changes. It leaves the Henry coefficient and the flags as they are.
Imports SYMENIA.SVSFEModels

Namespace SVSFEModels.SVFluid
    <Serializable>
    Public Class GasDiffusion
        Public Const VAR_GAS_CONCENTRATION As String = "Cg"
        Public Const VAR_EFFECTIVE_GAS_DIFF_COEFF As String = "gasDe"
        Public Const VAR_EFFECTIVE_GAS_POROSITY As String = "gasne"
        Public Const VAR_EFFECTIVE_GAS_RACTION_COEF As String = "gasRC"

        ''' <summary>
        ''' These are oxygen reference values in m2/s at 20C; within this class only
        ''' OXYGEN_HENRY_COEFF is applied, as the starting value of _henryCoeff.
        ''' </summary>
        Public Const OXYGEN_DIFFUSION_COEFF_AIR As Single = 0.000018F 'm2/sec at 20C
        Public Const OXYGEN_DIFFUSION_COEFF_WATER As Single = 0.0000000022F 'm2/sec at 20C
        Public Const OXYGEN_HENRY_COEFF As Single = 0.03F
        ''' <summary>
        ''' Nothing means no coefficient has been given; ConvertUnit skips such values, so check
        ''' HasValue before reading Value.
        ''' </summary>
        Private _gasDeAir As Nullable(Of Single)
        Private _gasDeWater As Nullable(Of Single)
        Private _henryCoeff As Single = OXYGEN_HENRY_COEFF
        Private _isGasDiffusion As Boolean = True
        Private _isGasDecay As Boolean
        Private _isGasAdvection As Boolean
        Public Property GasDeAir() As Nullable(Of Single)
            Get
                Return _gasDeAir
            End Get
            Set(ByVal value As Nullable(Of Single))
                _gasDeAir = value
            End Set
        End Property

        Public Property GasDeWater() As Nullable(Of Single)
            Get
                Return _gasDeWater
            End Get
            Set(ByVal value As Nullable(Of Single))
                _gasDeWater = value
            End Set
        End Property

        Public Property HenryCoeff() As Single
            Get
                Return _henryCoeff
            End Get
            Set(ByVal value As Single)
                _henryCoeff = value
            End Set
        End Property

        Public Property IsGasDiffusion() As Boolean
            Get
                Return _isGasDiffusion
            End Get
            Set(ByVal value As Boolean)
                _isGasDiffusion = value
            End Set
        End Property
        Public Property IsGasDecay() As Boolean
            Get
                Return _isGasDecay
            End Get
            Set(ByVal value As Boolean)
                _isGasDecay = value
            End Set
        End Property
        Public Property IsGasAdvection() As Boolean
            Get
                Return _isGasAdvection
            End Get
            Set(ByVal value As Boolean)
                _isGasAdvection = value
            End Set
        End Property
        Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            ' When both the unit and the time unit match, nothing changes, so converting to the
            ' current units leaves the stored values untouched.
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then

                If GasDeAir.HasValue Then
                    ' Both coefficients are converted as the "diffusion" quantity, so the air and
                    ' water values follow the same rule, and the converted result replaces the
                    ' stored value.
                    GasDeAir = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", oldUnit, newUnit, oldTimeUnit, newTimeUnit, GasDeAir.Value, "", "")
                End If
                If GasDeWater.HasValue Then
                    GasDeWater = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", oldUnit, newUnit, oldTimeUnit, newTimeUnit, GasDeWater.Value, "", "")
                End If

            End If

        End Sub
    End Class
End Namespace
