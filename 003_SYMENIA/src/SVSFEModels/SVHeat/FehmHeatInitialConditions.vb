' Holds the parameters of a starting temperature profile as a serializable record. InitType picks
' between a linear and a quadratic expression, and the nullable Double fields carry the
' coefficients and depth that either expression may use. The class only stores values: nothing
' here checks that the fields matching InitType are filled, so readers must test HasValue before
' use.
Namespace SVSFEModels.SVHeat
    <Serializable()>
    Public Class FehmHeatInitialConditions
        <Serializable()>
        Enum FEHM_INIT_TYPE
            LinearExpr = 0
            QuadExpr = 1
        End Enum

        ''' <summary>
        ''' Defaults to LinearExpr, the zero member, until InitType is set.
        ''' </summary>
        Private _initType As FEHM_INIT_TYPE
        ''' <summary>
        ''' Nullable, so an unset coefficient can be told apart from zero; all of these start as
        ''' Nothing.
        ''' </summary>
        Private _linearExpr_TIN1 As Double?
        Private _linearExPR_GRAD1 As Double?
        Private _fromDepth As Double?
        Private _quadExpr_TIN2 As Double?
        Private _quadExpr_GRAD2 As Double?
        Private _quadExpr_QUAD As Double?

        Public Property InitType As FEHM_INIT_TYPE
            Get
                Return _initType
            End Get
            Set(ByVal value As FEHM_INIT_TYPE)
                _initType = value
            End Set
        End Property

        Public Property LinearExpr_TIN1 As Double?
            Get
                Return _linearExpr_TIN1
            End Get
            Set(ByVal value As Double?)
                _linearExpr_TIN1 = value
            End Set
        End Property
        Public Property LinearExpr_GRAD1 As Double?
            Get
                Return _linearExPR_GRAD1
            End Get
            Set(ByVal value As Double?)
                _linearExPR_GRAD1 = value
            End Set
        End Property
        Public Property FromDepth() As Double?
            Get
                Return _fromDepth
            End Get
            Set(ByVal value As Double?)
                _fromDepth = value
            End Set
        End Property
        Public Property QuadExpr_TIN2 As Double?
            Get
                Return _quadExpr_TIN2
            End Get
            Set(ByVal value As Double?)
                _quadExpr_TIN2 = value
            End Set
        End Property
        Public Property QuadExpr_GRAD2 As Double?
            Get
                Return _quadExpr_GRAD2
            End Get
            Set(ByVal value As Double?)
                _quadExpr_GRAD2 = value
            End Set
        End Property
        Public Property QuadExpr_QUAD As Double?
            Get
                Return _quadExpr_QUAD
            End Get
            Set(ByVal value As Double?)
                _quadExpr_QUAD = value
            End Set
        End Property

    End Class
End Namespace
