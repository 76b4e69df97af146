' Holds one soil material's index and strength properties and serializes them to XML. VoidRatio,
' SpecificGravity and satVWC each keep a Double backing field that is reached two ways: a Double
' property for code, which XML ignores, and a String twin that carries the XML element and
' converts text with the invariant culture. Both routes store the value, test it with the matching
' Is...Valid function and overwrite it with its Default constant on failure, so the stored field
' is always valid after a set. Accept passes the instance to a visitor. The volume-mass region
' keeps nullable measured values alongside Boolean Selected flags, and ResetVolumeMassCalcSelect
' clears all of the flags.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials.Visitors
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Serializable covers runtime serialization. XmlSerializer still writes every public
    ''' read/write property that has no XmlIgnore, so Cohesion, FrictionAngle, MinStressLimit, the
    ''' nullable values and the Selected flags are written under their own names.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_GENERAL
        Implements AcceptsVisitors

        ''' <summary>
        ''' These are the fallbacks that setters store when a value fails its validity check.
        ''' UnitWeight has no fallback here: its setters store whatever they are given, including
        ''' NaN.
        ''' </summary>
        Public Const DefaultVoidRatio As Double = 1.0
        Public Const DefaultSpecificGravity As Double = 2.65
        Public Const DefaultsatVWC As Double = 0.5
        Public Const DefaultCohesion As Double = 1.0
        Public Const DefaultFrictionAngle As Double = 35.0
        Public Const DefaultMetricUnitWeight As Double = 20.0
        Public Const DefaultImperialUnitWeight As Double = 127.0
        Public Const DefaultMinStressLimit As Double = 0.1

        'keep the professor happy
        Private _VoidRatio As Double = 1.0
        ''' <summary>
        ''' XmlIgnore stops the field from being written twice. The String twin below owns the
        ''' "VoidRatio" element.
        ''' </summary>
        <XmlIgnore>
        Public Property VoidRatio As Double
            Get
                Return _VoidRatio
            End Get
            Set(ByVal Value As Double)
                _VoidRatio = Value
                ' Assignment happens first because the check reads the field, not the argument.
                ' For example, -0.2 or NaN becomes 1.0. Positive infinity passes, since the check
                ' only rejects negatives and NaN.
                If IsVoidRatioValid() = False Then
                    _VoidRatio = DefaultVoidRatio
                End If
            End Set
        End Property
        '***************************************************************************************************
        'SYMENIA 3.0.4.9 used strings for the model
        <XMLElement("VoidRatio")>
        Public Property VoidRatioFromSVM As String
            Get
                ' The invariant culture keeps a dot as the decimal separator, so 0.75 is written
                ' as "0.75" even on a machine that uses commas.
                Return _VoidRatio.ToString(Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                ' In VB a Nothing string also equals "", so both a missing value and an empty
                ' element give the default.
                If value = "" Then
                    _VoidRatio = DefaultVoidRatio
                Else
                    ' Invariant text is read as such. Other text goes to CDbl, which reads files
                    ' written with a comma decimal separator and throws InvalidCastException on
                    ' text that is not a number, so such an element stops deserialization instead
                    ' of falling back to the default.
                    _VoidRatio = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                End If
                ' Parsed text still has to pass the range check. For example, "-1" parses to -1
                ' and is then replaced by 1.0.
                If Me.IsVoidRatioValid() = False Then
                    _VoidRatio = DefaultVoidRatio
                End If
            End Set
        End Property
        '****************************************************************************************************
        Public Function IsVoidRatioValid() As Boolean
            ' Zero is accepted for the void ratio, whereas SpecificGravity and satVWC require a
            ' value strictly above zero.
            Return _VoidRatio >= 0.0 AndAlso Not Double.IsNaN(_VoidRatio)
        End Function
        'keep the professor happy
        Private _SpecificGravity As Double = DefaultSpecificGravity
        <XmlIgnore>
        Public Property SpecificGravity As Double
            Get
                Return _SpecificGravity
            End Get
            Set(ByVal Value As Double)
                _SpecificGravity = Value
                If Me.IsSpecificGravityValid() = False Then
                    _SpecificGravity = DefaultSpecificGravity
                End If
            End Set
        End Property
        '*****************************************************************
        'SYMENIA 3.0.4.9
        <XmlElement("SpecificGravity")>
        Public Property SpecificGravityFromSVM As String
            Get
                ' The getter and setter follow the same pattern as VoidRatioFromSVM: invariant
                ' text out, lenient parse in, and the default when the text is empty or the value
                ' is out of range.
                Return _SpecificGravity.ToString(Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                If value = "" Then
                    _SpecificGravity = DefaultSpecificGravity
                Else
                    _SpecificGravity = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                End If
                If Me.IsSpecificGravityValid() = False Then
                    _SpecificGravity = DefaultSpecificGravity
                End If
            End Set
        End Property
        '**************************************************************************
        Public Function IsSpecificGravityValid() As Boolean
            ' There is no upper bound, so any positive finite or infinite value is kept.
            Return _SpecificGravity > 0.0 AndAlso Not Double.IsNaN(_SpecificGravity)
        End Function
        'keep the professor happy
        Private _satVWC As Double = 0.5
        <XmlIgnore>
        Public Property satVWC As Double
            Get
                Return _satVWC
            End Get
            Set(value As Double)
                _satVWC = value
                If IssatVWCValid() = False Then
                    _satVWC = DefaultsatVWC
                End If
            End Set
        End Property
        '*************************************************************************
        'SYMENIA 3.0.4.9
        <XmlElement("satVWC")>
        Public Property satVWCFromSVM As String
            Get
                ' The same invariant-text round trip as the other String twins, under the "satVWC"
                ' element.
                Return _satVWC.ToString(Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                If value = "" Then
                    _satVWC = DefaultsatVWC
                Else
                    _satVWC = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                End If
                If Me.IssatVWCValid() = False Then
                    _satVWC = DefaultsatVWC
                End If
            End Set
        End Property
        '**************************************************************************
        Public Function IssatVWCValid() As Boolean
            ' Only positivity and NaN are checked. A value above 1, such as 1.5, is stored
            ' unchanged.
            Return _satVWC > 0.0 AndAlso Not Double.IsNaN(_satVWC)
        End Function
        Private _Cohesion As Double = DefaultCohesion
        ''' <summary>
        ''' Unlike the three fields above, Cohesion has no String twin. The serializer reads it as a
        ''' plain Double, so the empty-text default does not apply to it.
        ''' </summary>
        Public Property Cohesion As Double
            Get
                Return _Cohesion
            End Get
            Set(ByVal value As Double)
                _Cohesion = value
                If Me.IsCohesionValid() = False Then
                    _Cohesion = DefaultCohesion
                End If
            End Set
        End Property
        Public Function IsCohesionValid() As Boolean
            ' Only NaN is rejected. Negative values and infinities are kept as given.
            Return Not Double.IsNaN(_Cohesion)
        End Function
        Private _FrictionAngle As Double = DefaultFrictionAngle
        Public Property FrictionAngle As Double
            Get
                Return _FrictionAngle
            End Get
            Set(ByVal value As Double)
                _FrictionAngle = value
                If Me.IsFrictionAngleValid() = False Then
                    _FrictionAngle = DefaultFrictionAngle
                End If
            End Set
        End Property
        Public Function IsFrictionAngleValid() As Boolean
            ' As with cohesion, only NaN triggers the 35.0 fallback. An angle such as -10 or 120
            ' is stored as given.
            Return Not Double.IsNaN(_FrictionAngle)
        End Function
        ''' <summary>
        ''' The field starts as NaN, so IsUnitWeightValid returns False until some value has been
        ''' assigned. Callers can use this to tell "never entered" apart from a real zero.
        ''' </summary>
        Private _UnitWeight As Double = Double.NaN
        <XmlIgnore>
        Public Property UnitWeight As Double
            Get
                Return _UnitWeight
            End Get
            Set(value As Double)
                ' This setter does no validation. A negative or NaN weight is stored as is and
                ' only shows up through IsUnitWeightValid.
                _UnitWeight = value
            End Set
        End Property
        '***********************************************************************************************
        'SYMENIA 3.0.4.9
        <XmlElement("UnitWeight")>
        Public Property UnitWeightFromSVM As Double
            Get
                Return _UnitWeight
            End Get
            Set(value As Double)
                _UnitWeight = value
            End Set
        End Property
        '**************************************************************************************************
        Public Function IsUnitWeightValid() As Boolean
            ' Zero counts as a valid unit weight, but negatives and NaN do not.
            Return Not Double.IsNaN(_UnitWeight) AndAlso _UnitWeight >= 0.0
        End Function

        ''' <summary>
        ''' Stored as Single and never validated, so any value, including ones outside 0 to 1, is
        ''' kept. It starts at 1.0.
        ''' </summary>
        Private _InitialDegreeOfSaturation As Single = 1.0 'initial degree of saturuation
        <Xml.Serialization.XmlElement("Initial_Degree_Of_Saturation")>
        Public Property InitialDegreeOfSaturation As Single
            Get
                Return _InitialDegreeOfSaturation
            End Get
            Set(ByVal Value As Single)
                _InitialDegreeOfSaturation = Value
            End Set
        End Property

        Private _MinStressLimit As Double = DefaultMinStressLimit
        Public Property MinStressLimit As Double
            Get
                Return _MinStressLimit
            End Get
            Set(value As Double)
                _MinStressLimit = value
                ' A zero, negative or NaN limit falls back to 0.1. For example, setting 0 leaves
                ' 0.1.
                If Me.IsMinStressLimitValid() = False Then
                    _MinStressLimit = DefaultMinStressLimit
                End If
            End Set
        End Property

        Public Function IsMinStressLimitValid() As Boolean
            Return _MinStressLimit > 0.0 AndAlso Not Double.IsNaN(_MinStressLimit)
        End Function

        ''' <summary>
        ''' Looks up a Single in ModelSettings using the current UnitType as the key and multiplies
        ''' it by SpecificGravity. The product is narrowed to Single before it is returned as
        ''' Double. For example, if the looked-up value is 10, a specific gravity of 2.65 returns
        ''' about 26.5 at Single precision.
        ''' </summary>
        Public Function GetSolidUnitWeight(svDataSource As SYMENIAFrontEndModelSource) As Double
            Dim lengthUnit As Single = svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
            Return CType(Me.SpecificGravity * lengthUnit, Single)
        End Function


        ''' <summary>
        ''' Nothing means no value was supplied. Any Double, including negatives, is stored without
        ''' checks.
        ''' </summary>
        Private _kmin_NonEstimationMethod As Double?
        ''' <summary>
        ''' User-supplied minimum hydraulic conductivity from previous SYMENIA versions (station info spreadsheet)
        ''' </summary>
        ''' <remarks>This was an upper limit from previous SIGMA/W versions.  Not used in latest versions (output changes nothing)</remarks>
        Public Property kmin_NonEstimationMethod As Double?
            Get
                Return _kmin_NonEstimationMethod
            End Get
            Set(value As Double?)
                _kmin_NonEstimationMethod = value
            End Set
        End Property

#Region "Property"


        ''' <summary>
        ''' This is double dispatch: Visit(Me) resolves to the visitor's overload for this class, so
        ''' the visitor decides what to do with a soil record.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

#Region "Soil volume and mass calculations"

        ''' <summary>
        ''' Sets all the properties to do not calculate.  Most properties have a value (user input or default)
        ''' </summary>
        ''' <remarks>Get the presets provided by the user, and prevent the view model from calculating different values</remarks>
        Public Sub ResetVolumeMassCalcSelect()

            ' Only the nine selection flags are cleared. The stored values, such as WaterContent
            ' or VoidRatio, are left as they are.
            SelectedDryDensity = False
            SelectedPorosity = False
            SelectedSaturation = False
            SelectedSpecificGravity = False
            SelectedTotalDensity = False
            SelectedUnitWeight = False
            SelectedVoidRatio = False
            SelectedVWC = False
            SelectedWaterContent = False

        End Sub


        ''' <summary>
        ''' All nine flags start False. No code in this class reads them; they are set through the
        ''' Selected properties and reset together by ResetVolumeMassCalcSelect.
        ''' </summary>
        Private _selectedSpecificGravity As Boolean = False
        Private _selectedWaterContent As Boolean = False
        Private _selectedPorosity As Boolean = False
        Private _selectedVoidRatio As Boolean = False
        Private _selectedDryDensity As Boolean = False
        Private _selectedTotalDensity As Boolean = False
        Private _selectedUnitWeight As Boolean = False
        Private _selectedSaturation As Boolean = False
        Private _selectedVWC As Boolean = False


        ''' <summary>
        ''' These nullable values use Nothing for "not given". Their setters store any value without
        ''' a range check or unit conversion.
        ''' </summary>
        Private _waterContent As Double? = Nothing
        ''' <summary>
        ''' Water content %
        ''' </summary>
        Public Property WaterContent As Double?
            Get
                Return _waterContent
            End Get
            Set(value As Double?)
                _waterContent = value
            End Set
        End Property

        Private _dryDensity As Double?
        ''' <summary>
        ''' kg/m3
        ''' </summary>
        Public Property DryDensity As Double?
            Get
                Return _dryDensity
            End Get
            Set(value As Double?)
                _dryDensity = value
            End Set
        End Property


        Private _totalDensity As Double?
        ''' <summary>
        ''' kg/m3
        ''' </summary>
        Public Property TotalDensity As Double?
            Get
                Return _totalDensity
            End Get
            Set(value As Double?)
                _totalDensity = value
            End Set
        End Property

        Private _saturation As Double?
        ''' <summary>
        ''' As a percent (%)
        ''' </summary>
        Public Property Saturation As Double?
            Get
                Return _saturation
            End Get
            Set(value As Double?)
                _saturation = value
            End Set
        End Property

        Private _volumetricWaterContent As Double?

        ''' <summary>
        ''' No unit or range rule is enforced here, unlike satVWC, which must be positive.
        ''' </summary>
        Public Property VolumetricWaterContent As Double?
            Get
                Return _volumetricWaterContent
            End Get
            Set(value As Double?)
                _volumetricWaterContent = value
            End Set
        End Property

        ''' <summary>
        ''' The backing field starts at 0, so IsSoildContentValid is False until a positive value is
        ''' set.
        ''' </summary>
        Private _soildContent As Double




        ''' <summary>
        ''' As a percent (%)
        ''' </summary>
        Public Property SolidContent As Double 'kg/m3
            Get
                Return _soildContent
            End Get
            Set(value As Double)
                _soildContent = value
                ' Unlike the other validated fields, the fallback here is 0, which itself fails
                ' the check. An invalid input such as -3 therefore leaves 0 and stays detectably
                ' invalid.
                If Me.IsSoildContentValid = False Then
                    _soildContent = 0
                End If
            End Set
        End Property


        Public Function IsSoildContentValid() As Boolean
            ' A value is valid only when it is strictly positive and not NaN. For example, 0.0 and
            ' -3 both return False.
            Return _soildContent > 0.0 AndAlso Not Double.IsNaN(_soildContent)
        End Function

        ''' <summary>
        ''' These flag properties have no side effects. Setting one does not change any value or any
        ''' other flag.
        ''' </summary>
        Public Property SelectedSpecificGravity As Boolean
            Get
                Return _selectedSpecificGravity
            End Get
            Set(value As Boolean)
                _selectedSpecificGravity = value
            End Set
        End Property

        Public Property SelectedWaterContent As Boolean
            Get
                Return _selectedWaterContent
            End Get
            Set(value As Boolean)
                _selectedWaterContent = value
            End Set
        End Property

        Public Property SelectedPorosity As Boolean
            Get
                Return _selectedPorosity
            End Get
            Set(value As Boolean)
                _selectedPorosity = value
            End Set
        End Property


        Public Property SelectedVoidRatio As Boolean
            Get
                Return _selectedVoidRatio
            End Get
            Set(value As Boolean)
                _selectedVoidRatio = value
            End Set
        End Property

        Public Property SelectedDryDensity As Boolean
            Get
                Return _selectedDryDensity
            End Get
            Set(value As Boolean)
                _selectedDryDensity = value
            End Set
        End Property

        Public Property SelectedTotalDensity As Boolean
            Get
                Return _selectedTotalDensity
            End Get
            Set(value As Boolean)
                _selectedTotalDensity = value
            End Set
        End Property


        Public Property SelectedUnitWeight As Boolean
            Get
                Return _selectedUnitWeight
            End Get
            Set(value As Boolean)
                _selectedUnitWeight = value
            End Set
        End Property

        Public Property SelectedSaturation As Boolean
            Get
                Return _selectedSaturation
            End Get
            Set(value As Boolean)
                _selectedSaturation = value
            End Set
        End Property

        Public Property SelectedVWC As Boolean
            Get
                Return _selectedVWC
            End Get
            Set(value As Boolean)
                _selectedVWC = value
            End Set
        End Property
#End Region

    End Class

End Namespace
