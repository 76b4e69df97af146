' Stores project-wide general data: the selected software module, the system type, three
' descriptive text fields, and the physical constants G0, PW and water viscosity. G0 and PW feed
' the water unit weight returned by the default GWW property. GWW is derived from them when both
' are valid and otherwise falls back to its stored value. The Is...Valid functions treat a value
' as valid only when it is positive and not NaN. Every constant starts as NaN, so it reads as
' invalid until assigned.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    <Serializable>
    Public Class TalteTroGeneral
        Implements ICloneable

        Private _modules As GlobalSettings.SYMENIA_SOFTWARE
        Private _systems As GeneralDEF.SYSTEM_TYPE
        Private _site As String
        Private _keywords As String
        Private _feature As String

        Public Property Modules() As GlobalSettings.SYMENIA_SOFTWARE
            Get
                Return _modules
            End Get
            Set(value As GlobalSettings.SYMENIA_SOFTWARE)
                _modules = value
            End Set
        End Property

        Public Property Systems() As GeneralDEF.SYSTEM_TYPE
            Get
                Return _systems
            End Get
            Set(value As GeneralDEF.SYSTEM_TYPE)
                _systems = value
            End Set
        End Property

        Public Property Site() As String
            Get
                Return _site
            End Get
            Set(value As String)
                _site = value
            End Set
        End Property

        Public Property Keywords() As String
            Get
                Return _keywords
            End Get
            Set(value As String)
                _keywords = value
            End Set
        End Property

        Public Property Feature() As String
            Get
                Return _feature
            End Get
            Set(value As String)
                _feature = value
            End Set
        End Property

        ''' <summary>
        ''' While G0 and PW are both valid, the getter recomputes the value from them on every read
        ''' and overwrites the field, so a value set through the setter only lasts until the next read.
        ''' Otherwise the getter returns the stored _GWW.
        ''' </summary>
        Private _GWW As Single = Single.NaN
        ''' <summary>
        ''' This is the Default property, so general(unitType) reads it. Metric example: G0 9.81 and
        ''' PW 1000 give 9.81 * 1000 / 1000 = 9.81. While G0 or PW is unset, the stored value is returned.
        ''' </summary>
        Default Public Property GWW(unitType As GeneralDEF.UNIT_TYPE) As Single
            Get
                If Not (IsG0Valid() AndAlso IsPWValid()) Then
                    ' Keep the stored value.
                ElseIf unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    _GWW = G0 * PW / 1000
                ElseIf Math.Abs(G0 - 32.2) < 0.0001 Then
                    _GWW = PW
                Else
                    _GWW = G0 * PW / 32.2
                End If
                Return _GWW
            End Get
            Set(value As Single)
                _GWW = value
                ' A value that is zero, negative or NaN is replaced by the default water unit
                ' weight for the given unit type, so the setter never leaves the field invalid.
                If (Not IsGWWValid()) Then
                    _GWW = GeneralDEF.UNITS.GetDEFWaterUnitWeight(unitType)
                End If
            End Set
        End Property

        ''' <summary>
        ''' G0, PW and WaterNormalViscosity accept any value, including zero or NaN. Validity is
        ''' checked only by the matching Is...Valid functions and by GWW.
        ''' </summary>
        Private _G0 As Single = Single.NaN
        Public Property G0() As Single
            Get
                Return _G0
            End Get
            Set(ByVal value As Single)
                _G0 = value
            End Set
        End Property

        Private _PW As Single = Single.NaN
        Public Property PW() As Single
            Get
                Return _PW
            End Get
            Set(ByVal value As Single)
                _PW = value
            End Set
        End Property

        Private _waterNormalViscosity As Single = Single.NaN
        Public Property WaterNormalViscosity() As Single
            Get
                Return _waterNormalViscosity
            End Get
            Set(value As Single)
                _waterNormalViscosity = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True only for a strictly positive, non-NaN value. Zero, negative numbers and the
        ''' NaN start value all count as invalid.
        ''' </summary>
        Public Function IsPWValid() As Boolean
            Return (_PW > 0 AndAlso Not Single.IsNaN(_PW))
        End Function

        Public Function IsG0Valid() As Boolean
            Return (_G0 > 0 AndAlso Not Single.IsNaN(_G0))
        End Function

        Public Function IsGWWValid() As Boolean
            Return (_GWW > 0 AndAlso Not Single.IsNaN(_GWW))
        End Function

        Public Function IsWaterNormalViscosityValid() As Boolean
            Return (_waterNormalViscosity > 0 AndAlso Not Single.IsNaN(_waterNormalViscosity))
        End Function
        ''' <summary>
        ''' Copying is delegated to Miscelllaneous.CloneObject. The copy keeps the stored _GWW,
        ''' which the GWW getter may still recompute on read.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), TalteTroGeneral)
        End Function
    End Class

End Namespace
