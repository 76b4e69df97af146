' Computes water viscosity from temperature with mu = A·10^(B/(T − C)), where B and C are shifted
' by 273.15 along with T before use. A is stored in model units and converted into unit type 1
' with seconds for the calculation, and CalcViscosityWithTempeature converts the result back into
' model units. GetEquationExpr emits the same formula as text in TeK. ConvertUnit keeps stored
' parameters consistent when units change, and Validate runs before any parameter is read.
Imports System.Xml.Serialization
Imports SVCommon
Imports SVSolvers
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVFluid.Viscosity
    <Serializable>
    Public Class WaterViscosityEquation

        Public Const DEFAULT_A As Single = 0.00002414
        Public Const DEFAULT_B As Single = -25.35
        Public Const DEFAULT_C As Single = -133.15

        Public Const DEFAULT_RefT_FEHM As Single = 20


        Private _paramA As Single? '21/(s*m)
        Private _paramB As Single? '// tempearture unit
        Private _paramC As Single? '//Tempearture unit (oC or oF)

        Private _refT_FEHM As Single?

        Public Property ParamA() As Single?
            Get
                Return _paramA
            End Get
            Set(value As Single?)
                _paramA = value
            End Set
        End Property

        Public Property ParamB() As Single?
            Get
                Return _paramB
            End Get
            Set(value As Single?)
                _paramB = value
            End Set
        End Property

        Public Property ParamC() As Single?
            Get
                Return _paramC
            End Get
            Set(value As Single?)
                _paramC = value
            End Set
        End Property

        Public Property RefT_FEHM() As Single?
            Get
                Return _refT_FEHM
            End Get
            Set(value As Single?)
                _refT_FEHM = value
            End Set
        End Property


        ''' <summary>
        ''' With the defaults and A left unchanged by the conversion: B = 247.8, C = 140 and T = 20
        ''' becomes 293.15, so 247.8/153.15 ≈ 1.618 and mu ≈ 2.414e-5 · 41.5 ≈ 1.0e-3.
        ''' </summary>
        Public Function CalcMetricViscosityWithTempearture(svDataSource As SYMENIAFrontEndModelSource, temperature As Single) As Single

            Call Validate()
            Dim a = _paramA.Value
            Dim b = _paramB.Value
            Dim c = _paramC.Value
            Dim t = temperature

            Dim tZero As Single = 273.15
            Dim aNew As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", svDataSource.GlobalModelSettings.UnitType, 1, svDataSource.GlobalModelSettings.UnitS.time, "s", _paramA.Value, "", "")

            ' Imperial inputs pass through the temperature converter before the common 273.15
            ' shift; B is treated as a temperature too.
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                b = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramB.Value)
                c = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramC.Value)
                t = GeneralDEF.UNITS.ConvertUnits("temperature", True, temperature)
            End If
            b += tZero
            c += tZero
            t += tZero
            ' T equal to the shifted C divides by zero in the exponent, which under floating-point
            ' rules yields infinity.
            CalcMetricViscosityWithTempearture = aNew * (10 ^ (b / (t - c)))

        End Function

        Public Function CalcViscosityWithTempeature(svDataSource As SYMENIAFrontEndModelSource, temperature As Single) As Single
            ' Converts the unit-type-1, per-second result into the model's unit type and time unit
            ' by passing the value itself, rather than multiplying by a factor.
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, CalcMetricViscosityWithTempearture(svDataSource, temperature), "", "")
        End Function

        ''' <summary>
        ''' Takes 50 samples from tromTe in steps of (toTe − tromTe)/50; the last sample is toTe
        ''' minus one step, e.g. 0 to 50 gives 0, 1, …, 49.
        ''' </summary>
        Public Function CalculateVicosityData(svDataSource As SYMENIAFrontEndModelSource, tromTe As Single, toTe As Single, xList As List(Of Double), yList As List(Of Double)) As Boolean
            Dim numPoints As Integer = 50
            Dim stepLength As Single = (toTe - tromTe) / numPoints
            For i As Integer = 0 To numPoints - 1
                Dim temperature As Single = tromTe + i * stepLength
                xList.Add(temperature)
                Dim viscosity As Single = CalcViscosityWithTempeature(svDataSource, temperature)
                yList.Add(viscosity)
            Next
            Return True
        End Function

        ''' <summary>
        ''' B and C are temperature-valued and change only with the unit system. A is a
        ''' viscosity-type parameter and also changes when only the time unit differs. Unset
        ''' parameters stay unset.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim isOldUnitImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit Then
                If ParamB.HasValue Then
                    ParamB = GeneralDEF.UNITS.ConvertUnits("temperature", isOldUnitImperial, ParamB.Value)
                End If
                If ParamC.HasValue Then
                    ParamC = GeneralDEF.UNITS.ConvertUnits("temperature", isOldUnitImperial, ParamC.Value)
                End If
            End If

            If oldUnit <> newUnit OrElse Not oldTimeUnit = newTimeUnit Then
                If ParamA.HasValue Then
                    ParamA = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, ParamA.Value, "", "")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Throws on the first missing parameter, checked in the order A, B, C; it never returns
        ''' False.
        ''' </summary>
        Public Function Validate() As Boolean
            If Not _paramA.HasValue Then
                Throw New SVMaterialException("MissingParamAForWaterVicsosityEquation", True)
            End If
            If Not _paramB.HasValue Then
                Throw New SVMaterialException("MissingParamBForWaterVicsosityEquation", True)
            End If
            If Not _paramC.HasValue Then
                Throw New SVMaterialException("MissingParamCForWaterVicsosityEquation", True)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Applies the same conversions and 273.15 shifts as the calculation, written as a string
        ''' in TeK followed by kMu, the factor back into model units; numbers are formatted by the
        ''' current culture.
        ''' </summary>
        Public Function GetEquationExpr(svDataSource As SYMENIAFrontEndModelSource) As String

            Call Validate()

            Dim tZero As Single = 273.15

            Dim a As Single = _paramA.Value
            Dim b = _paramB.Value
            Dim c = _paramC.Value

            Dim kMu As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1.0F, "", "")

            a = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", svDataSource.GlobalModelSettings.UnitType, 1, svDataSource.GlobalModelSettings.UnitS.time, "s", _paramA.Value, "", "")

            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                b = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramB.Value)
                c = GeneralDEF.UNITS.ConvertUnits("temperature", True, _paramC.Value)
            End If
            b += tZero
            c += tZero
            Return a & " * 10 ^ (" & b & " / (TeK - " & c & ")) * " & kMu
        End Function
    End Class
End Namespace
