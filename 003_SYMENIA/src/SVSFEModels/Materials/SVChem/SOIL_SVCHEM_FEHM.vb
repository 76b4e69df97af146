Imports SYMENIA.Visitors
Imports System.Xml.Serialization
Namespace SVSFEModels.Materials.SVChem
''' <summary>
''' Serializable transport settings: reacting components with their concentrations, dispersion,
''' diffusion, phase flags and water pH.
''' </summary>
<Serializable>
Public Class SOIL_SVCHEM_FEHM
    Implements AcceptsVisitors

    ''' <summary>
    ''' Key comparer for FehmTrxnComp_Dict. Equals and GetHashCode both use CompID only, so a key
    ''' is found whenever CompID matches. Don't change CompID while a component is a key.
    ''' </summary>
    <Serializable>
    Public Class ComponentComponentComparer
        Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP)

        ''' <summary>
        ''' Componentize Trxn Component equality comparison 
        ''' Returns true if trxn components both contain identical components
        ''' TrxnComponent: A list of equal components
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks>https://docs.microsoft.com/en-us/dotnet/framework/data/adonet/linq/write-your-own-equality-methods-linq-to-sql</remarks>
        Public Overloads Function Equals(x As SOIL_SVCHEM_FEHMCOMP, y As SOIL_SVCHEM_FEHMCOMP) As Boolean Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).Equals
            'Check whether the compared objects reference the same data. 
            If x Is y Then Return True

            'Check whether any of the compared objects is null. 
            If x Is Nothing OrElse y Is Nothing Then Return False

            'Check whether the products' properties are equal. 
            Return x.CompID = y.CompID

        End Function

        ''' <summary>
        ''' A null component hashes to 0.
        ''' </summary>
        Public Overloads Function GetHashCode(product As SOIL_SVCHEM_FEHMCOMP) As Integer Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).GetHashCode
            'Check whether the object is null 
            If product Is Nothing Then Return 0

            'Get hash code for the ID field, the same field that Equals compares. 
            Dim hashProductName As Integer = product.CompID.GetHashCode()

            Return hashProductName

        End Function
    End Class

#Region "CLASS INSTANCE VARIABLES"

    ''' <summary>
    ''' XmlSerializer calls this constructor first, so any setting missing from the XML keeps these
    ''' defaults: liquid phase, dispersion off, water transport only.
    ''' </summary>
    Public Sub New()
        DiffPhase = Diff_Phase.Liquid
        _IncludeDisp = False
        DispPhase = Disp_Phase.Liquid
        _IncludeWater = True
        _IncludeRock = False
        _IncludeGas = False
    End Sub

    '' setting default condition
    Private _FehmTrxnComp As New List(Of SOIL_SVCHEM_FEHMCOMP)
    Private _FehmTrxnComp_Dict As New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Double)(New ComponentComponentComparer())

    ''' <summary>
    ''' (Required) NOTE: This is anomalous comparing to SVCHEM 
    ''' 		THCM fills information up to this point also in this call (need testing)
    ''' 		Stores comp#, trxn, conc of components that are are fully involved in a trxn
    ''' 		
    '''If the components are not involved in a reaction, they will be listed in the Total_Concentrations list the first time they appear on the
    '''Basis_Components list. Equilibrium constants for predictable reactions should be calculated by PRPREACT. Secondary components
    '''which are fully involved in a reaction can be included in the Basis_Components list.
    '''Total concentrations should be based on what is in the laboratory and not on computed equilibrium concentrations.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FehmTrxnComp() As List(Of SOIL_SVCHEM_FEHMCOMP)
        Get
            Return _FehmTrxnComp
        End Get
        Set(ByVal Value As List(Of SOIL_SVCHEM_FEHMCOMP))
            ' Stores the given reference as is, Nothing included.
            _FehmTrxnComp = Value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer cannot write a Dictionary, so this one is skipped and saved through
    ''' XMLFehmTrxnComp_Dict instead.
    ''' </summary>
    <XmlIgnore>
    Public Property FehmTrxnComp_Dict() As Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Double)
        Get
            Return _FehmTrxnComp_Dict
        End Get
        Set(ByVal Value As Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Double))
            _FehmTrxnComp_Dict = Value
        End Set
    End Property


    ''' <summary>
    ''' Array form of the dictionary, used only for XML. The element name keeps the dictionary's
    ''' name in the file.
    ''' </summary>
    <XmlElement("FehmTrxnComp_Dict")>
    Public Property XMLFehmTrxnComp_Dict As CompConcentration()
        Get
            ' A null or empty dictionary gives Nothing, so no element is written.
            If _FehmTrxnComp_Dict Is Nothing OrElse _FehmTrxnComp_Dict.Count = 0 Then Return Nothing
            ' The upper bound is Count - 1, so three entries give indexes 0 to 2.
            Dim Arr(_FehmTrxnComp_Dict.Count - 1) As CompConcentration

            ' Starts at -1 because it is incremented before use, which puts the first entry at 0.
            Dim ind = -1

            For Each kv As KeyValuePair(Of SOIL_SVCHEM_FEHMCOMP, Double) In _FehmTrxnComp_Dict
                ind += 1
                Arr(ind) = New CompConcentration() With {
                    .Concentration = kv.Value,
                    .aComp = kv.Key}

            Next kv

            Return Arr

        End Get
        Set(ByVal value As CompConcentration())
            ' A Nothing array leaves the current dictionary untouched.
            If value Is Nothing Then Return
            ' Rebuilt with the same comparer so that loaded keys still compare by CompID.
            _FehmTrxnComp_Dict = New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Double)(New ComponentComponentComparer())
            For Each v In value
                ' Add throws on a null aComp or on a second entry the comparer treats as equal,
                ' and that stops deserialization.
                _FehmTrxnComp_Dict.Add(v.aComp, v.Concentration)
            Next v

        End Set
    End Property
    ''' <summary>
    '''DIFF: Liquid diffusion coefficient
    '''ssss.ssss: Liquid-phase tortuosity 0 &lt; ssss.ssss &lt;= 1
    ''' </summary>
    ''' <remarks></remarks>
    Public DiffPhase As Diff_Phase = Diff_Phase.Liquid
    ''' <summary>
    ''' -1 is the same value the setters below store for any negative input.
    ''' </summary>
    Private _DiffL As Double = -1.0            ' Liquid Diffusion 
    Private _DiffV As Double = -1.0            ' Gas Diffusion
    ''' <summary>
    ''' ON: Include dispersion in the model
    ''' </summary>
    ''' <remarks></remarks>
    Private _IncludeDisp As Boolean = False
    ''' <summary>
    '''LIQUID: Disp_Phase.Liquid - Liquid-phase dispersion
    '''GAS: Disp_Phase.Gas - Gas-phase dispersion
    '''Whether the original dispersion coefficients are for gas or liquid
    ''' </summary>
    ''' <remarks></remarks>
    Public DispPhase As Disp_Phase = Disp_Phase.Liquid
    ''' <summary>
    '''DISPL: Liquid dispersivity
    '''Points: xxxx.x or transport property
    '''Liquid dispersivity 0 &lt; DISPL
    ''' </summary>
    ''' <remarks></remarks>
    Private _DispLl As Double = 1.0            ' Liquid Dispersion Longitudinal
    Private _Displt As Double = 1.0            ' Liquid Dispersion Transverse
    Private _DispLx As Double = 1.0            ' Longitudibal Dispersivity in x,y,z directions
    Private _DispLy As Double = 1.0
    Private _DispLz As Double = 1.0
    Private _IncludeWater As Boolean = True    '' Include dissolved chemical transport in water
    Private _IncludeRock As Boolean = False     '' Include adsorbed chemical transport
    Private _IncludeGas As Boolean = False      '' Include dissolved chemical transport in gas
    Private _IncludeWaterpH As Boolean = False   ' Include a water control for ph condition
    Private _WaterpH As Double = 7.0               ' Default Water pH is 7 for Neutral. pH range is 0 to 14

#End Region

#Region "CLASS INSTANCE VARIABLES VALIDATION & EVENTS"


    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    ''' <summary>
    ''' Chemical Property INCLUDEDISP: Include the dispersion term
    ''' </summary>
    ''' <remarks>Key Word: INCLUDEDISP</remarks>
    Public Property IncludeDisp() As Boolean
        Get
            Return _IncludeDisp
        End Get
        Set(ByVal Value As Boolean)
            _IncludeDisp = Value
        End Set
    End Property
    ''' <summary>
    ''' Chemical Property DISPLL: dispersivity
    ''' </summary>
    ''' <remarks>Key Word: DISPLl</remarks>
    Public Property DispLl() As Double
        Get
            ' Any negative backing value reads back as exactly -1.
            If Me._DispLl < 0.0 Then Return -1
            Return _DispLl
        End Get
        Set(ByVal Value As Double)
            ' A negative input is stored as -1, so -0.5 and -3 both become -1. Zero is kept. NaN
            ' fails the < 0 test and is stored unchanged.
            If Value < 0.0 Then
                _DispLl = -1
            Else
                _DispLl = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the liquid dispersivity is valid
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsDispLlValid() As Boolean

        ' Zero counts as valid. Only the -1 stored for a negative input fails, and NaN fails too.
        Return DispLl >= 0.0

    End Function
    ''' <summary>
    ''' Chemical Property DISPTT: dispersivity
    ''' </summary>
    ''' <remarks>Key Word: DISPLt</remarks>
    Public Property Displt() As Double
        Get
            If Me._Displt < 0.0 Then Return -1
            Return _Displt
        End Get
        Set(ByVal Value As Double)
            If Value < 0.0 Then
                _Displt = -1
            Else
                _Displt = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the transverse dispersivity is valid
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsDispltValid() As Boolean
        Return Displt >= 0.0

    End Function


    ''' <summary>
    ''' Chemical Property DISPLX: Longitudinal Dispersivity
    ''' </summary>
    ''' <remarks>Key Word: DISPLX</remarks>
    Public Property DispLx() As Double
        Get
            ' Same -1 rule as DispLl, and DispLy and DispLz below repeat it.
            If Me._DispLx < 0.0 Then Return -1
            Return _DispLx
        End Get
        Set(ByVal Value As Double)
            If Value < 0.0 Then
                _DispLx = -1
            Else
                _DispLx = Value
            End If
        End Set
    End Property
    Public Function IsDispLxValid() As Boolean

        Return DispLx >= 0.0

    End Function
    ''' <summary>
    ''' Chemical Property DISPLY: Longitudinal Dispersivity
    ''' </summary>
    ''' <remarks>Key Word: DISPLY</remarks>
    Public Property DispLy() As Double
        Get
            If Me._DispLy < 0.0 Then Return -1
            Return _DispLy
        End Get
        Set(ByVal Value As Double)
            If Value < 0.0 Then
                _DispLy = -1
            Else
                _DispLy = Value
            End If
        End Set
    End Property
    Public Function IsDispLyValid() As Boolean

        Return DispLy >= 0.0

    End Function
    ''' <summary>
    ''' Chemical Property DISPLZ: Longitudinal Dispersivity
    ''' </summary>
    ''' <remarks>Key Word: DISPLZ</remarks>
    Public Property DispLz() As Double
        Get
            If Me._DispLz < 0.0 Then Return -1
            Return _DispLz
        End Get
        Set(ByVal Value As Double)
            If Value < 0.0 Then
                _DispLz = -1
            Else
                _DispLz = Value
            End If
        End Set
    End Property
    Public Function IsDispLzValid() As Boolean

        Return DispLz >= 0.0

    End Function


    Public Property IncludeWater() As Boolean
        Get
            Return _IncludeWater
        End Get
        Set(ByVal Value As Boolean)
            _IncludeWater = Value
        End Set
    End Property


    Public Property IncludeRock() As Boolean
        Get
            Return _IncludeRock
        End Get
        Set(ByVal Value As Boolean)
            _IncludeRock = Value
        End Set
    End Property


    Public Property IncludeGas() As Boolean
        Get
            Return _IncludeGas
        End Get
        Set(ByVal Value As Boolean)
            _IncludeGas = Value
        End Set
    End Property

    Public Property IncludeWaterpH() As Boolean
        Get
            Return _IncludeWaterpH
        End Get
        Set(ByVal Value As Boolean)
            _IncludeWaterpH = Value
        End Set
    End Property

    Public Property WaterpH() As Double
        Get
            If _WaterpH < 0.0 Then Return -1
            Return _WaterpH
        End Get
        Set(ByVal Value As Double)
            ' Only negatives are clamped to -1. Values above 14 are stored unchanged and are
            ' rejected only by IsWaterpHValid.
            If Value < 0.0 Then
                _WaterpH = -1
            Else
                _WaterpH = Value
            End If
        End Set
    End Property
    Public Function IsWaterpHValid() As Boolean
        ' The valid range is 0 to 14 inclusive: 0 and 14 pass, 14.5 fails, and a negative input,
        ' read back as -1, fails.
        If WaterpH < 0 Then Return False
        If WaterpH > 14 Then Return False
        Return True
    End Function

#End Region

End Class

''' <summary>
''' One dictionary entry in serializable form. Public fields let XmlSerializer write both values.
''' </summary>
<Serializable>
Public Class CompConcentration

    Public Concentration As Double
    Public aComp As SOIL_SVCHEM_FEHMCOMP

End Class
<Serializable>
Public Class Trxn_Cplx_List

    Public Quantity As Integer
    Public aComp As SOIL_SVCHEM_FEHMCOMP
End Class ' End class Trxn_Cplx_List
End Namespace
