' Holds one pile load case: an axial force N, moments Mx and My, horizontal forces Hx and Hy, the
' point where they act, a display name, and whether the case is a design or a service load. Show
' and Selected are plain flags stored with the load. XmlRoot names the element PileLoad when this
' class is the root of XML serialization. Clone copies the object through the shared utility.
Imports System.Xml.Serialization

Imports SYMENIA.SYMENIAUtilities

Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels
    <Serializable>
    <XmlRoot("PileLoad")>
    Public Class OnePileLoad
        Implements ICloneable

        ''' <summary>
        ''' Sets the load type to DESIGN explicitly. Because DESIGN is 0, this matches the field
        ''' default. All forces stay 0, and the acting point and name keep their defaults until
        ''' assigned.
        ''' </summary>
        Public Sub New()
            _loadType = LOAD_TYPE.DESIGN
        End Sub

        Private _ActingPoint As SIMPLE_3D_POINT_D
        Private _Show As Boolean
        Private _Selected As Boolean
        Private _loadType As LOAD_TYPE
        Private _name As String

        Public Property ActingPoint() As SIMPLE_3D_POINT_D
            Get
                Return _ActingPoint
            End Get
            Set(value As SIMPLE_3D_POINT_D)
                _ActingPoint = value
            End Set
        End Property

        Public Property Show() As Boolean
            Get
                Return _Show
            End Get
            Set(value As Boolean)
                _Show = value
            End Set
        End Property

        Public Property Selected() As Boolean
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                _Selected = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' The five force components are independent fields with no unit conversion or range check,
        ''' so any Double, including a negative or NaN value, is stored as given.
        ''' </summary>
        Private _forceN As Double
        Private _forceMx As Double
        Private _forceMy As Double

        Private _forceHx As Double
        Private _forceHy As Double

        Public Property N() As Double
            Get
                Return _forceN
            End Get
            Set(value As Double)
                _forceN = value
            End Set
        End Property
        Public Property Mx() As Double
            Get
                Return _forceMx
            End Get
            Set(value As Double)
                _forceMx = value
            End Set
        End Property
        Public Property My() As Double
            Get
                Return _forceMy
            End Get
            Set(value As Double)
                _forceMy = value
            End Set
        End Property

        Public Property Hx() As Double
            Get
                Return _forceHx
            End Get
            Set(value As Double)
                _forceHx = value
            End Set
        End Property

        Public Property Hy() As Double
            Get
                Return _forceHy
            End Get
            Set(value As Double)
                _forceHy = value
            End Set
        End Property

        Public Property LoadType() As LOAD_TYPE
            Get
                Return _loadType
            End Get
            Set(value As LOAD_TYPE)
                _loadType = value
            End Set
        End Property

        ''' <summary>
        ''' Copying is delegated to Miscelllaneous.CloneObject, and the result is cast to
        ''' OnePileLoad. The interface still returns Object, so callers must cast again.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OnePileLoad)
        End Function

        ''' <summary>
        ''' Maps a load type to its display text. A value outside the enum, such as one cast from 2,
        ''' gives an empty string rather than an error.
        ''' </summary>
        Public Shared Function GetTypeName(ByVal aType As LOAD_TYPE) As String
            Dim theName As String
            Select Case (aType)
                Case LOAD_TYPE.DESIGN
                    theName = "Design"
                Case LOAD_TYPE.SERVICE
                    theName = "Service"
                Case Else
                    theName = ""
            End Select
            Return theName
        End Function

        <Serializable>
        Public Enum LOAD_TYPE
            DESIGN = 0
            SERVICE = 1
        End Enum

    End Class

End Namespace
