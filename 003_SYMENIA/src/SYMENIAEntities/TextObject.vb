' Holds an art text label: its text, colour, font template number and X/Y anchor choices, while
' its position lives in the points managed by ArtEntityBase. After older XML is loaded, Validate
' turns a single stored Position into a one-point LocalPoints polygon before the base validates.
' RebuildGeometryCache lets the base rebuild first and then boxes ModelPointsCache through
' GetBoundingBox. The colour is written to XML as a string through XmlTextColor, which routes
' through TextColor.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities

Namespace SYMENIAEntities
    <Serializable()>
    Public Class TextObject
        Inherits ArtEntityBase

        Public Const TypeName As String = "Art Text Label"
        Public Const TypeNamePlural As String = "Art Text Labels"

        ''' <summary>
        ''' Filled only when XML still has the old Position element; Validate consumes it and clears
        ''' it.
        ''' </summary>
        Private _legacyPosition As Vector3d
        Private _color As Drawing.Color = Drawing.Color.Black
        Private _text As String
        ''' <summary>
        ''' -1 means no template has been chosen; Validate replaces it with a fixed default.
        ''' </summary>
        Private _fontTemplate As Integer = -1

        Private _anchorX As AnchorLocationX = AnchorLocationX.Middle
        Private _anchorY As AnchorLocationY = AnchorLocationY.Middle

        <Serializable()>
        Public Enum AnchorLocationX
            Any
            Left
            Middle
            Right
        End Enum

        <Serializable()>
        Public Enum AnchorLocationY
            Any
            Bottom
            Middle
            Top
        End Enum


        Public Sub New()
        End Sub

        ''' <summary>
        ''' The canvas key goes to the base class. The anchors start at Middle and the font template
        ''' starts at -1.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal name As String, ByVal canvasKey As Integer, ByVal text As String, ByVal textColor As Drawing.Color)
            MyBase.New(key, name, canvasKey)
            _text = text
            _color = textColor
        End Sub

        Public Overrides Function Clone() As EntityBase
            Dim copy As New TextObject()
            copy.MemberCopy(Me)
            Return copy
        End Function

        'Legacy Xml support; Don't Delete!
        <Xml.Serialization.XmlElementAttribute("Position")>
        Public Property XMLPosition As Vector3d
            Get
                ' After Validate clears the field this returns Nothing, which XmlSerializer omits,
                ' so newly saved files no longer contain Position.
                Return _legacyPosition
            End Get
            Set(ByVal value As Vector3d)
                _legacyPosition = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TextColor As Drawing.Color
            Get
                Return _color
            End Get
            Set(ByVal value As Drawing.Color)
                If (_color <> value) Then
                    _color = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlElementAttribute("TextColor")>
        Public Property XmlTextColor() As String
            Get
                ' Setting goes through TextColor, so loading a colour that is not equal to Black
                ' marks the entity as needing saving.
                Return SVSXMLHelper.SerializeColor(TextColor)
            End Get
            Set(ByVal value As String)
                TextColor = SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                If (_text <> value) Then
                    _text = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property FontTemplate As Integer
            Get
                Return _fontTemplate
            End Get
            Set(value As Integer)
                If (_fontTemplate <> value) Then
                    _fontTemplate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property AnchorX As AnchorLocationX
            Get
                Return _anchorX
            End Get
            Set(value As AnchorLocationX)
                If (_anchorX <> value) Then
                    _anchorX = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property AnchorY As AnchorLocationY
            Get
                Return _anchorY
            End Get
            Set(value As AnchorLocationY)
                If (_anchorY <> value) Then
                    _anchorY = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return TypeName
            End Get
        End Property

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()
            ' The box is taken from ModelPointsCache only after the base rebuild has run.
            internalBoundingBox = GetBoundingBox()
            ResizeSelectionArrays(1, 0, 0)
        End Sub

        ''' <summary>
        ''' There is no self-copy guard here. _legacyPosition is not copied, so a clone keeps only
        ''' what Validate has already moved into the points. An entity that is not a TextObject
        ''' throws InvalidCastException at the cast, after the base copy.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            MyBase.MemberCopy(entity)

            Dim source As TextObject = entity

            _color = source._color
            _text = source._text
            _fontTemplate = source._fontTemplate
            _anchorX = source._anchorX
            _anchorY = source._anchorY
        End Sub

        Public Overrides Sub Validate()
            ' Support legacy files where a text object was stored with a single position.
            If (Not _legacyPosition Is Nothing) Then
                ' Replaces any existing local points with a one-point polygon and sets the old Z
                ' to 0.
                LocalPoints = New SVCommon.Geometry.Polygon3d()
                LocalPoints.Add(New Vector3d(_legacyPosition.X, _legacyPosition.Y, 0))
                ' Cleared so that a later Validate does not overwrite the points again.
                _legacyPosition = Nothing
            End If

            If (_fontTemplate = -1) Then
                _fontTemplate = 181
            End If

            ' Runs last, so the base sees the migrated points and the filled-in template.
            MyBase.Validate()
        End Sub

        ''' <summary>
        ''' Boxes every point in ModelPointsCache; RebuildGeometryCache stores this result as the
        ''' cached box.
        ''' </summary>
        Public Function GetBoundingBox() As SVCommon.Geometry.BoundingBox3d
            Return New BoundingBox3d(ModelPointsCache)
        End Function
    End Class
End Namespace
