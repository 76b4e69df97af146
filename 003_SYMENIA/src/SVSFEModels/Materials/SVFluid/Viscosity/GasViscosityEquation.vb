' Computes gas viscosity from temperature with the formula mu = mu0·(T0 + C)/(T + C)·(T/T0)^1.5,
' using a stored reference viscosity, reference temperature and constant C. Stored values are in
' model units. Each calculation converts the reference viscosity into unit type 1 with seconds and
' shifts temperatures by 273.15, and CalcViscosityWithTemperature converts the result back.
' GetEquationExpr writes the same formula as text, ConvertUnit rescales stored values when the
' model's units change, and Validate runs before any parameter is read.
Imports System.Xml.Serialization
Imports SVCommon
Imports SVSolvers
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVFluid.Viscosity
    <Serializable>
    Public Class GasViscosityEquation

        Public Const DEFAULT_GAS_VISCOSITY As Single = 0.00001827
        ''' <summary>
        ''' Handled like a temperature: the calculation adds 273.15, so this default becomes 120 in
        ''' the formula.
        ''' </summary>
        Public Const DEFAULT_SUTHERLAND_CONST As Single = -153.15
        Public Const DEFAULT_REF_TEMPERATURE As Single = 18

        '// Implemented Sutherland-Hopf formula
        Private _paramC As Single?    '//Sutherland constant
        Private _refViscosity As Single? '//m N.s/ s
        Private _refTemperature As Single? '//In oC
        Public Property ParamC() As Single?
            Get
                Return _paramC
            End Get
            Set(value As Single?)
                _paramC = value
            End Set
        End Property

        Public Property RefTemperature() As Single?
            Get
                Return _refTemperature
            End Get
            Set(value As Single?)
                _refTemperature = value
            End Set
        End Property

        Public Property RefGasViscosity() As Single?
            Get
                Return _refViscosity
            End Get
            Set(value As Single?)
                _refViscosity = value
            End Set
        End Property

        ''' <summary>
        ''' Samples 50 evenly spaced temperatures starting at tromTe; the end value itself is not
        ''' included, e.g. 0 to 100 gives 0, 2, …, 98.
        ''' </summary>
        Public Function CalcGasViscosityDataList(svDataSource As SYMENIAFrontEndModelSource, tromTe As Single, toTe As Single, xList As List(Of Double), yList As List(Of Double)) As Boolean
            Dim numPoints As Integer = 50
            Dim stepLength As Single = (toTe - tromTe) / numPoints
            For i As Integer = 0 To numPoints - 1
                Dim temperature As Single = tromTe + i * stepLength
                xList.Add(temperature)
                Dim viscosity As Single = CalcViscosityWithTemperature(svDataSource, temperature)
                yList.Add(viscosity)
            Next
            Return True
        End Function

        Public Function CalcViscosityWithTemperature(svDataSource As SYMENIAFrontEndModelSource, temperature As Single) As Single
            ' The factor converts 1.0 from unit type 1 with seconds into the model's unit type and
            ' time unit, so the result is returned in model units.
            Return CalcMetricViscosityWithTemperature(svDataSource, temperature) * GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1.0F, "", "")
        End Function

        Public Function CalcMetricViscosityWithTemperature(svDataSource As SYMENIAFrontEndModelSource, temperature As Single) As Single

            ' Throws before any Value is read if a parameter is missing.
            Call Validate()

            Dim t = temperature
            Dim c = _paramC.Value
            Dim t0 = RefTemperature.Value
            Dim mu0 = RefGasViscosity.Value

            Dim tZero As Single = 273.15
            ' The stored reference viscosity is in model units and is converted into unit type 1
            ' with seconds, the basis the formula is computed in.
            Dim refGMu As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", svDataSource.GlobalModelSettings.UnitType, 1, svDataSource.GlobalModelSettings.UnitS.time, "s", _refViscosity.Value, "", "")
            ' In imperial models, the input temperature, C and T0 pass through the temperature
            ' converter first; the 273.15 shift below applies in either case.
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                t = GeneralDEF.UNITS.ConvertUnits("temperature", True, temperature)
                c = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramC.Value)
                t0 = GeneralDEF.UNITS.ConvertUnits("temperature", True, _refTemperature.Value)
            End If
            t += tZero
            c += tZero
            t0 += tZero
            ' At T = T0 both factors equal 1 and the converted reference viscosity comes back
            ' unchanged; with the defaults, 18 becomes 291.15 and C becomes 120.
            CalcMetricViscosityWithTemperature = refGMu * (t0 + c) / (t + c) * ((t / t0) ^ (3 / 2))
        End Function
        ''' <summary>
        ''' T0 and C change only when the unit system changes, converted in the direction set by
        ''' whether the old system is imperial. The reference viscosity also changes when only the
        ''' time unit differs. Unset values stay unset.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim isOldUnitImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit Then
                If _refTemperature.HasValue Then
                    _refTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", isOldUnitImperial, _refTemperature.Value)
                End If
                If _paramC.HasValue Then
                    _paramC = GeneralDEF.UNITS.ConvertUnits("temperature", isOldUnitImperial, _paramC.Value)
                End If
            End If

            If oldUnit <> newUnit OrElse Not oldTimeUnit = newTimeUnit Then
                If _refViscosity.HasValue Then
                    _refViscosity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _refViscosity.Value, "", "")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Throws on the first missing value, checked in the order C, T0, reference viscosity; it
        ''' never returns False.
        ''' </summary>
        Public Function Validate() As Boolean
            If Not _paramC.HasValue Then
                Throw New SVMaterialException("MisingParamCForGasViscosityEquation", True)
            End If
            If Not _refTemperature.HasValue Then
                Throw New SVMaterialException("MisingReferenceTemperatureForGasViscosityEquation", True)
            End If
            If Not _refViscosity.HasValue Then
                Throw New SVMaterialException("MisingReferemceViscosityForGasViscosityEquation", True)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Emits the formula as text in the variable TeK, with C, T0 and the reference viscosity
        ''' converted and shifted as in CalcMetricViscosityWithTemperature; the trailing factor kMu
        ''' converts the result into model units. Numbers are joined with &amp;, so they are
        ''' formatted by the current culture.
        ''' </summary>
        Public Function GetEquationExpr(svDataSource As SYMENIAFrontEndModelSource) As String

            Call Validate()
            Dim tZero As Single = 273.15
            Dim c = _paramC.Value
            Dim t0 = RefTemperature.Value
            Dim refGMu As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", svDataSource.GlobalModelSettings.UnitType, 1, svDataSource.GlobalModelSettings.UnitS.time, "s", _refViscosity.Value, "", "")

            Dim kMu As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1.0F, "", "")


            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                c = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramC.Value)
                t0 = GeneralDEF.UNITS.ConvertUnits("temperature", True, _refTemperature.Value)
            End If
            t0 += tZero
            c += tZero


            Return refGMu & " * ( " & t0 & " + " & c & ") / (TeK + " & c & ") * ((TeK / " & t0 & ") ^ 1.5) * " & kMu
        End Function
    End Class
End Namespace
