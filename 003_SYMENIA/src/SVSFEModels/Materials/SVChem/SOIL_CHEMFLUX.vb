' Holds the chemical-transport settings of one soil material: dispersivities, diffusion,
' adsorption parameters, half-lives, water content, water and gas flux values, and gas diffusion
' properties. Numeric settings use -1 to mean "not set", so out-of-range input collapses to -1 and
' each Is...Valid function tests the stored field against the same bound. Each Double marked
' XmlIgnore has a string twin bound to the XML element name, so files are read and written through
' the string form, where an empty string also means unset. A saturated VWC found in older files is
' held here until CopyOldsatVWC hands it once to a SOIL_GENERAL. ConvertUnit rescales the flux
' arrays and delegates gas diffusion units, and PreviewGasEffectiveDiffusionCoefficient samples an
' effective-coefficient curve against saturation.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials.SVFluid

Namespace SVSFEModels.Materials.SVChem
<Serializable()>
Public Class SOIL_CHEMFLUX
    Implements AcceptsVisitors

    ''' <summary>
    ''' Both dispersivities default to 1 and have no string twin, so they serialize directly as
    ''' Double values.
    ''' </summary>
    Private _LDisp As Double = 1 'm
    Private _TDisp As Double = 1 'm
    ''' <summary>
    ''' Starts at -1, so diffusion counts as unset until a non-negative value arrives.
    ''' </summary>
    Private _Diffusion As Double = -1 'm2/sec:Unsaturated
    ''' <summary>
    ''' Public field, so it is serialized and can be set without validation; GetDiffusionMethodTitle
    ''' turns it into display text.
    ''' </summary>
    Public diffusionMethod As DIFFUSION_METHOD = DIFFUSION_METHOD.CONSTANT

    ''''''''''''''''''''
    'Adsorption proporties
    Private _adsBd As Double = -1 'kg/m3
    ''' <summary>
    ''' All adsorption fields start at -1 (unset); their setters keep each one either strictly
    ''' positive or -1.
    ''' </summary>
    Private _adsKd As Double = -1  'm3/m3
    Private _adsK As Double = -1 'm3/kg
    Private _adsN As Double = -1
    Private _adsAlpha As Double = -1
    Private _adsBeta As Double = -1

    ''' <summary>
    ''' Half-lives follow the adsorption rule: only values above zero are kept, anything else
    ''' becomes -1.
    ''' </summary>
    Private _sorbedhalflife As Double = -1
    Private _dissolvedHalfLife As Double = -1

    ''' <summary>
    ''' This is a nullable Double holding 1, not a one-element array.
    ''' </summary>
    Private _vwc As Double? = New Double?(1) '1:unsaturated soil
    ''' <summary>
    ''' Both flux arrays have four slots that all start as Nothing; ConvertUnit skips Nothing slots.
    ''' </summary>
    Private _waterFlux As Double?() = New Double?(3) {}
    Private _gasFlux As Double?() = New Double?(3) {}

    ''''''''''''''''''''
    Private _gasDiff As GasDiffusionProperties 'diffusion through air

    ''''''''''''''''''''
    'SVM0.88-> old SVM only
    Private _satVWC As Double
    ''' <summary>
    ''' Set only when the XML supplied a positive SatVWC, and cleared by CopyOldsatVWC so the value
    ''' is handed over at most once.
    ''' </summary>
    Private _SVMContainssatVWC As Boolean = False

    ''' <summary>
    ''' Any negative input is stored as -1, but zero is kept as a real value, unlike the adsorption
    ''' and half-life properties. For example, setting -0.5 stores -1 and IsLDispValid returns
    ''' False, while setting 0 stores 0 and it returns True.
    ''' </summary>
    Public Property LDisp As Double
        Get
            If _LDisp < 0 Then
                Return -1
            Else
                Return _LDisp
            End If
        End Get
        Set(ByVal value As Double)
            If value < 0 Then
                _LDisp = -1
            Else
                _LDisp = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads the field rather than the property, with the same bound of zero or more that the
    ''' setter enforces.
    ''' </summary>
    Function IsLDispValid() As Boolean
        'drop SVM
        Return (_LDisp >= 0)
    End Function
    Public Property TDisp As Double
        Get
            If _TDisp < 0 Then
                Return -1
            Else
                Return _TDisp
            End If
        End Get
        Set(ByVal value As Double)
            If value < 0 Then
                _TDisp = -1
            Else
                _TDisp = value
            End If
        End Set
    End Property
    Function IsTDispValid() As Boolean
        'drop SVM
        Return (_TDisp >= 0)
    End Function

    ''' <summary>
    ''' Hidden from XML; serialization goes through DiffusionFromSVM, which shares the same backing
    ''' field.
    ''' </summary>
    <XmlIgnore()>
    Public Property Diffusion As Double
        Get
            If _Diffusion < 0 Then
                Return -1
            Else
                Return _Diffusion
            End If
        End Get
        Set(ByVal value As Double)
            If value < 0 Then
                _Diffusion = -1
            Else
                _Diffusion = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter writes "-1" for unset and otherwise uses ToString in the current culture. The
    ''' setter maps an empty string to -1 and parses other text with CDbl, which is
    ''' culture-sensitive and throws on text that is not numeric.
    ''' </summary>
    <XmlElement("Diffusion")>
    Public Property DiffusionFromSVM As String
        Get
            If _Diffusion < 0 Then
                Return "-1"
            Else
                Return _Diffusion.ToString
            End If
        End Get
        Set(ByVal value As String)
            ' OrElse short-circuits, so CDbl never sees the empty string.
            If value = "" OrElse CDbl(value) < 0 Then
                _Diffusion = -1
            Else
                _Diffusion = CDbl(value)
            End If
        End Set
    End Property
    Function IsDiffusionValid() As Boolean
        'drop SVM
        Return (_Diffusion >= 0)
    End Function

    '''''''''''''''''''
    'Adsorption proporties
    <XmlIgnore()>
    Public Property adsBd As Double
        Get
            ' The adsorption getters and setters use <= 0, so zero counts as unset here: setting 0
            ' stores -1 and IsadsBdValid returns False.
            If _adsBd <= 0 Then
                Return -1
            Else
                Return _adsBd
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsBd = -1
            Else
                _adsBd = value
            End If
        End Set
    End Property
    <XmlElement("adsBd")>
    Public Property adsBdFromSVM As String
        Get
            ' Same sentinel rule as the Double property, so a value written to XML and read back
            ' keeps its valid or unset state.
            If _adsBd <= 0 Then
                Return "-1"
            Else
                Return _adsBd.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsBd = -1
            Else
                _adsBd = CDbl(value)
            End If
        End Set
    End Property
    Function IsadsBdValid() As Boolean
        'drop SVM
        Return (_adsBd > 0)
    End Function

    <XmlIgnore()>
    Public Property adsKd As Double
        Get
            ' Follows the same strictly positive rule as adsBd.
            If _adsKd <= 0 Then
                Return -1
            Else
                Return _adsKd
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsKd = -1
            Else
                _adsKd = value
            End If
        End Set
    End Property
    <XmlElement("adsKd")>
    Public Property adsKdFromSVM As String
        Get
            If _adsKd <= 0 Then
                Return "-1"
            Else
                Return _adsKd.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsKd = -1
            Else
                _adsKd = CDbl(value)
            End If
        End Set
    End Property
    Function IsadsKdValid() As Boolean
        'drop SVM
        Return (_adsKd > 0)
    End Function

    <XmlIgnore()>
    Public Property adsK As Double
        Get
            ' Follows the same strictly positive rule.
            If _adsK <= 0 Then
                Return -1
            Else
                Return _adsK
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsK = -1
            Else
                _adsK = value
            End If
        End Set
    End Property
    <XmlElement("adsK")>
    Public Property adsKFromSVM As String
        Get
            If _adsK <= 0 Then
                Return "-1"
            Else
                Return _adsK.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsK = -1
            Else
                _adsK = CDbl(value)
            End If
        End Set
    End Property
    Function IsadsKValid() As Boolean
        'drop SVM
        Return (_adsK > 0)
    End Function

    <XmlIgnore()>
    Public Property adsN As Double
        Get
            ' Follows the same strictly positive rule.
            If _adsN <= 0 Then
                Return -1
            Else
                Return _adsN
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsN = -1
            Else
                _adsN = value
            End If
        End Set
    End Property
    <XmlElement("adsN")>
    Public Property adsNFromSVM As String
        Get
            If _adsN <= 0 Then
                Return "-1"
            Else
                Return _adsN.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsN = -1
            Else
                _adsN = CDbl(value)
            End If
        End Set
    End Property

    Function IsadsNValid() As Boolean
        'drop SVM
        Return (_adsN > 0)
    End Function

    <XmlIgnore()>
    Public Property adsAlpha As Double
        Get
            ' Follows the same strictly positive rule.
            If _adsAlpha <= 0 Then
                Return -1
            Else
                Return _adsAlpha
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsAlpha = -1
            Else
                _adsAlpha = value
            End If
        End Set
    End Property
    <XmlElement("adsAlpha")>
    Public Property adsAlphaFromSVM As String
        Get
            If _adsAlpha <= 0 Then
                Return "-1"
            Else
                Return _adsAlpha.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsAlpha = -1
            Else
                _adsAlpha = CDbl(value)
            End If
        End Set
    End Property

    Function IsadsAlphaValid() As Boolean
        'drop SVM
        Return (_adsAlpha > 0)
    End Function
    <XmlIgnore()>
    Public Property adsBeta As Double
        Get
            ' Follows the same strictly positive rule.
            If _adsBeta <= 0 Then
                Return -1
            Else
                Return _adsBeta
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _adsBeta = -1
            Else
                _adsBeta = value
            End If
        End Set
    End Property
    <XmlElement("adsBeta")>
    Public Property adsBetaFromSVM As String
        Get
            If _adsBeta <= 0 Then
                Return "-1"
            Else
                Return _adsBeta.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _adsBeta = -1
            Else
                _adsBeta = CDbl(value)
            End If
        End Set
    End Property
    Function IsadsBetaValid() As Boolean
        'drop SVM
        Return (_adsBeta > 0)
    End Function

    <XmlIgnore()>
    Public Property sorbedHalfLife As Double
        Get
            ' A half-life of zero or less is treated as unset and returned as -1.
            If _sorbedhalflife <= 0 Then
                Return -1
            Else
                Return _sorbedhalflife
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _sorbedhalflife = -1
            Else
                _sorbedhalflife = value
            End If
        End Set
    End Property
    <XmlElement("sorbedHalfLife")>
    Public Property sorbedHalfLifeFromSVM As String
        Get
            If _sorbedhalflife <= 0 Then
                Return "-1"
            Else
                Return _sorbedhalflife.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _sorbedhalflife = -1
            Else
                _sorbedhalflife = CDbl(value)
            End If
        End Set
    End Property
    Function IssorbedHalfLifeValid() As Boolean
        'drop SVM
        Return (_sorbedhalflife > 0)
    End Function

    <XmlIgnore()>
    Public Property dissolvedHalfLife As Double
        Get
            ' Follows the same strictly positive rule as sorbedHalfLife.
            If _dissolvedHalfLife <= 0 Then
                Return -1
            Else
                Return _dissolvedHalfLife
            End If
        End Get
        Set(ByVal value As Double)
            If value <= 0 Then
                _dissolvedHalfLife = -1
            Else
                _dissolvedHalfLife = value
            End If
        End Set
    End Property
    <XmlElement("dissolvedHalfLife")>
    Public Property dissolvedHalfLifeFromSVM As String
        Get
            If _dissolvedHalfLife <= 0 Then
                Return "-1"
            Else
                Return _dissolvedHalfLife.ToString
            End If
        End Get
        Set(ByVal value As String)
            If value = "" OrElse CDbl(value) <= 0 Then
                _dissolvedHalfLife = -1
            Else
                _dissolvedHalfLife = CDbl(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No range check here; Nothing and any number pass straight through.
    ''' </summary>
    Public Property VWC As Double?
        Get
            Return _vwc
        End Get
        Set(ByVal value As Double?)
            _vwc = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the array itself, so callers that write elements change this object's flux values;
    ''' ConvertUnit loops over whatever array is current.
    ''' </summary>
    Public Property WaterFlux As Double?()
        Get
            Return _waterFlux

        End Get
        Set(ByVal value As Double?())
            _waterFlux = value
        End Set
    End Property

    Public Property GasFlux As Double?()
        Get
            Return _gasFlux
        End Get
        Set(ByVal value As Double?())
            _gasFlux = value
        End Set
    End Property
    ''' <summary>
    ''' Creates the object on first read, so this getter never returns Nothing and ConvertUnit and
    ''' the preview can call into it without a check.
    ''' </summary>
    Public Property GasDiffusionProp As GasDiffusionProperties
        Get
            If IsNothing(_gasDiff) = True Then
                _gasDiff = New GasDiffusionProperties
            End If
            Return _gasDiff
        End Get
        Set(ByVal Value As GasDiffusionProperties)
            _gasDiff = Value
        End Set
    End Property
    Function IsdissolvedHalfLifeValid() As Boolean
        'drop SVM
        Return (_dissolvedHalfLife > 0)
    End Function

    Sub New()
        MyBase.New()
        ' Restates the field's initial value, so a new instance always starts with the constant
        ' method.
        diffusionMethod = DIFFUSION_METHOD.CONSTANT
    End Sub

    ''' <summary>
    ''' Compares a plain Integer against the enum values; any other number gives an empty title.
    ''' </summary>
    Shared Function GetDiffusionMethodTitle(ByVal intMethod As Integer) As String
        Select Case intMethod
            Case DIFFUSION_METHOD.CONSTANT
                Return "Constant"
            Case DIFFUSION_METHOD.DATA
                Return "Data"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Double dispatch: the visitor picks its overload for SOIL_CHEMFLUX.
    ''' </summary>
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    ''' <summary>
    ''' Builds curve points with relative saturation in percent as the first value and the effective
    ''' coefficient as the second. VWC values come from GetVWCSerialData, and points whose
    ''' coefficient has no value are dropped, so the list can be shorter than 300.
    ''' </summary>
    Public Function PreviewGasEffectiveDiffusionCoefficient(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal dblSatVWC As Double) As IList(Of SYMENIAUtilities.TimeSerialData)
        'Vertical Axis:water saturation
        'Horizonal Axis:Effective Diffusion Coefficient(m3/s) D'=D_dry * toratousity * (n-v)
        'Generate saturation data
        Dim theTimeSerialData As New List(Of SYMENIAUtilities.TimeSerialData)
        Dim lstOfTheta As IList(Of Double) = GetVWCSerialData(dblSatVWC)
        For Each d As Double In lstOfTheta
            ' Relative saturation: with dblSatVWC = 0.4, d = 0.2 gives S = 0.5, plotted as 50.
            Dim S As Double = d / dblSatVWC
            ' Goes through the GasDiffusionProp getter, so a missing gas diffusion object is
            ' created here.
            Dim dEffetive As Double? = GasDiffusionProp.CalcEffectiveDiffusionCoeff(svDataSource, dblSatVWC, d)
            If dEffetive.HasValue Then theTimeSerialData.Add(New SYMENIAUtilities.TimeSerialData(S * 100, dEffetive.Value))
        Next

        Return theTimeSerialData
    End Function

    Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
        ' Nothing is converted when both the length unit and the time unit already match,
        ' including the gas diffusion properties.
        If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then
            Exit Sub
        End If

        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            ' Water flux is converted as a velocity in the SVFLUX unit set; empty slots stay
            ' Nothing.
            For i As Integer = 0 To WaterFlux.Length - 1
                If Not WaterFlux(i) Is Nothing Then
                    WaterFlux(i) = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, WaterFlux(i).Value, "", "")
                End If
            Next
            ' Gas flux uses the SVAIRFLOW unit set instead, so the same numbers can convert
            ' differently from water flux.
            For i As Integer = 0 To GasFlux.Length - 1
                If Not GasFlux(i) Is Nothing Then
                    GasFlux(i) = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, GasFlux(i).Value, "", "")
                End If
            Next
        End If
        ' Only the flux arrays and gas diffusion change units; dispersivities, diffusion,
        ' adsorption values and VWC are left as they are.
        GasDiffusionProp.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
    End Sub

    ''' <summary>
    ''' Returns 300 evenly spaced VWC values starting at 0.1. The step is (dblSatVWC - 0.1)/300, so
    ''' saturation itself is never reached: dblSatVWC = 0.4 gives a step of 0.001 and values 0.1 to
    ''' 0.399. If dblSatVWC is below 0.1, the step is negative and the values fall below 0.1.
    ''' </summary>
    Private Function GetVWCSerialData(ByVal dblSatVWC As Double) As IList(Of Double)
        Dim dblMinC As Double = 0.1
        Dim iCount As Integer = 300
        Dim lstVWC As New List(Of Double)

        Dim dblStep As Double = (dblSatVWC - dblMinC) / iCount
        For i As Integer = 0 To iCount - 1
            lstVWC.Add(dblMinC + dblStep * i)
        Next

        Return lstVWC
    End Function


    ''' <summary>
    ''' The getter always returns Nothing, so XmlSerializer writes no SatVWC element; the property
    ''' only reads it from older files.
    ''' </summary>
    <XmlElement("SatVWC")>
    Public Property saturated_VWCFromSVM As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
            ' Only a positive parsed value is kept and flagged; empty or non-positive input leaves
            ' both fields unchanged.
            If value <> "" AndAlso SVFlux.SOIL_SVFLUX.ParseStoredDouble(value) > 0 Then _satVWC = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value) : _SVMContainssatVWC = True
        End Set
    End Property
    ''' <summary>
    ''' Copies the value once and then clears the flag, so later calls cannot overwrite a satVWC
    ''' edited afterwards on the target material.
    ''' </summary>
    Public Sub CopyOldsatVWC(theMaterialGeneral As SOIL_GENERAL)
        If _SVMContainssatVWC Then
            theMaterialGeneral.satVWC = _satVWC
            _SVMContainssatVWC = False
        End If
    End Sub

End Class
End Namespace
