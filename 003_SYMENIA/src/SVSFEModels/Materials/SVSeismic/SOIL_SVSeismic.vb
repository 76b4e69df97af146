' Defines the seismic material's elastic properties, an empty linear-elastic material class, and
' helpers that map the seismic model-theory enum to display names and categories and back. Each
' numeric property setter stores the value, then resets it to its default if the matching IsXValid
' check fails. For an unrecognised input the helpers show an error message box before returning an
' empty or default value, so they need a desktop UI.
Imports System.Windows.Forms

Namespace SVSFEModels.Materials.SVSeismic
<Serializable()>
Public Class SOIL_SVSEISMIC
    Implements AcceptsVisitors
    Public Const DefaultPoissonRatio As Double = 0.3
    Public Const DefaultE As Double = 50000.0
    Public Const DefaultKo As Double = 1.0
    Private _PoissonRatio As Double = DefaultPoissonRatio
    'this is the Young's modulus of the material
    Private _E As Double = DefaultE
    'Static state lateral earth pressure coefficient.
    Private _Ko As Double = 1
    Private _SVSeismicType As SVSEISMIC_MODEL_THEORY = SVSEISMIC_MODEL_THEORY.NONE
    Public Property SVSeismicTheoryType() As SVSEISMIC_MODEL_THEORY
        Get
            Return _SVSeismicType
        End Get
        Set(ByVal value As SVSEISMIC_MODEL_THEORY)
            _SVSeismicType = value
        End Set
    End Property
    ''' <summary>
    ''' The valid range is 0 to 0.495 inclusive; setting 0.5, −0.1 or NaN stores 0.3 instead.
    ''' </summary>
    Public Property PoissonRatio() As Double
        Get
            Return _PoissonRatio
        End Get
        Set(ByVal value As Double)
            _PoissonRatio = value
            If Not IsPoissonRatioValid() Then
                _PoissonRatio = DefaultPoissonRatio
            End If
        End Set
    End Property
    Public Function IsPoissonRatioValid() As Boolean
        Return _PoissonRatio >= 0 AndAlso _PoissonRatio <= 0.495 AndAlso Not Double.IsNaN(_PoissonRatio)
    End Function
    ''' <summary>
    ''' Any value above zero is kept; 0, negative values and NaN fall back to 50000.
    ''' </summary>
    Public Property E() As Double
        Get
            Return _E
        End Get
        Set(ByVal value As Double)
            _E = value
            If Not IsEValid() Then
                _E = DefaultE
            End If
        End Set
    End Property
    Public Function IsEValid() As Boolean
        Return _E > 0 AndAlso Not Double.IsNaN(_E)
    End Function
    ''' <summary>
    ''' Same rule as E: non-positive or NaN values become 1.0.
    ''' </summary>
    Public Property Ko() As Double
        Get
            Return _Ko
        End Get
        Set(ByVal value As Double)
            _Ko = value
            If Not IsKoValid() Then
                _Ko = DefaultKo
            End If
        End Set
    End Property
    Public Function IsKoValid() As Boolean
        Return _Ko > 0 AndAlso Not Double.IsNaN(_Ko)
    End Function

#Region "Accept Visitors"
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub
#End Region
End Class
''' <summary>
''' Carries no data of its own; it exists so that a visitor can dispatch on this type.
''' </summary>
<Serializable()>
Public Class SOIL_SE_LE
    Implements AcceptsVisitors

#Region "Accept Visitors"
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub
#End Region
End Class

<Serializable()>
Public Class SeismicHelper
    Public Shared Function GetModelName(theID As SVSEISMIC_MODEL_THEORY) As String
        Select Case theID
            Case SVSEISMIC_MODEL_THEORY.NONE
                Return "None"
            Case SVSEISMIC_MODEL_THEORY.LINEAR_ELASTIC
                Return "Linear Elastic"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetModelName",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    Public Shared Function GetModelCategory(theModelTypeID As SVSEISMIC_MODEL_THEORY) As String
        Select Case theModelTypeID
            Case SVSEISMIC_MODEL_THEORY.NONE
                Return "Unassigned"
            Case SVSEISMIC_MODEL_THEORY.LINEAR_ELASTIC
                Return "Elastic"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetModelCategory",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""

        End Select

    End Function
    ''' <summary>
    ''' An unknown name shows a message box and returns Nothing, which for an enum is its
    ''' zero-valued member.
    ''' </summary>
    Public Shared Function GetModelTheoryIndex(theModelName As String) As SVSEISMIC_MODEL_THEORY
        Select Case theModelName
            Case "None"
                Return SVSEISMIC_MODEL_THEORY.NONE
            Case "Linear Elastic"
                Return SVSEISMIC_MODEL_THEORY.LINEAR_ELASTIC
            Case Else
                MessageBox.Show("Wrong Model Name", "GetModelTheoryIndex",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' The source argument is not read; the list always holds only LINEAR_ELASTIC, leaving NONE out
    ''' of the offered choices.
    ''' </summary>
    Public Shared Function MaterialTypesAvailable(svDataSource As SYMENIAFrontEndModelSource) As List(Of SVSEISMIC_MODEL_THEORY)
        Return New List(Of SVSEISMIC_MODEL_THEORY)() From {SVSEISMIC_MODEL_THEORY.LINEAR_ELASTIC}
    End Function
End Class
End Namespace
