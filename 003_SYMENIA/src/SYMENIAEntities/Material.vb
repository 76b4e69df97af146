' Holds a soil material model for a loadable entity in one of two slots: data owned by the entity,
' and a cache filled from a source file. CacheValid and DataValid decide which slot counts: with a
' file name the cached model counts, without one the owned model counts, and in any other case the
' base class decides. MaterialCurrent and ToString read whichever slot is valid. Setting
' MaterialData marks the entity as needing saving, while setting MaterialCache does not. Copying
' deep-clones the owned model but shares the cached one.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials

Namespace SYMENIAEntities

    <Serializable>
    Public Class Material
        Inherits LoadableEntity

        Public Const TypeName As String = "Material"
        Public Const TypeNamePlural As String = "Materials"

        ''' <summary>
        ''' Owned model, exposed for serialization through MaterialData and deep-cloned by
        ''' MemberCopy.
        ''' </summary>
        Private _material As OneSoil = Nothing
        ''' <summary>
        ''' Model read from the entity's file; it is shared by reference between copies.
        ''' </summary>
        Private _materialCache As OneSoil = Nothing

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Integer, ByVal name As String, ByVal material As OneSoil)
            MyBase.New(key, name)
            _material = material
        End Sub

        Public Sub New(ByVal key As Integer, ByVal name As String, ByVal fileName As String, ByVal fileType As GeometryNode.GEOMETRY_FILE_TYPE, ByVal layerName As String, ByVal layerTag As String, ByVal iterationNumber As Integer)
            MyBase.New(key, name, fileName, fileType, layerName, layerTag, iterationNumber)
            ' Runs here so that a file-based material gets default line and point keys; the other
            ' constructors do not call it.
            Validate()
        End Sub

        Public Overrides Function ToString() As String
            If MaterialCurrent Is Nothing Then
                ' For example, Name "Clay" and Key 3 with no current model give "Clay" 3: <Empty>.
                Return String.Format("""{0}"" {1}: <Empty>", Name, Key)
            Else
                Return String.Format("""{0}"" {1}: {2}", Name, Key, MaterialCurrent.ToString())
            End If
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim entity As New Material
            entity.MemberCopy(Me)
            Return entity
        End Function

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property MaterialCurrent As OneSoil
            Get
                ' When the cache is not valid this falls back to the owned model, which may itself
                ' be Nothing.
                If CacheValid Then
                    Return _materialCache
                Else
                    Return _material
                End If
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property CacheValid As Boolean
            Get
                ' Both a file name and a loaded cache are needed; otherwise the base class rule
                ' applies.
                If Not String.IsNullOrEmpty(FileName) AndAlso _materialCache IsNot Nothing Then
                    Return True
                Else
                    Return MyBase.CacheValid
                End If
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property DataValid As Boolean
            Get
                ' The mirror of CacheValid: owned data counts here only when there is no file
                ' name.
                If String.IsNullOrEmpty(FileName) AndAlso _material IsNot Nothing Then
                    Return True
                Else
                    Return MyBase.DataValid
                End If
            End Get
        End Property

        Public Property MaterialData As OneSoil
            Get
                Return _material
            End Get
            Set(ByVal value As OneSoil)
                _material = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <XmlIgnore>
        Public Property MaterialCache As OneSoil
            Get
                Return _materialCache
            End Get
            Set(ByVal value As OneSoil)
                ' Unlike MaterialData, setting the cache does not mark the entity as needing
                ' saving.
                _materialCache = value
            End Set
        End Property

        Public Overrides Function NeedsSaving() As Boolean
            Return MyBase.NeedsSaving()
        End Function

        Public Overrides Sub MarkAsSaved()
            MyBase.MarkAsSaved()
        End Sub

        Public Overrides Sub Validate()
            ' Only negative keys are replaced, so keys that are already set are kept; the default
            ' line key depends on which product is running.
            If LineKey < 0 Then
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                    LineKey = 146
                Else
                    LineKey = 143
                End If
            End If

            If PointKey < 0 Then
                PointKey = 400
            End If

            ' The base validation runs after the defaults are filled, so it sees the final keys.
            MyBase.Validate()
        End Sub

        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            ' Copying onto itself returns early; otherwise _material would be cleared below before
            ' it is read back from the same object.
            If Object.ReferenceEquals(Me, entity) Then Return

            MyBase.MemberCopy(entity)
            Dim source As Material = CType(entity, Material)

            _material = Nothing
            If source._material IsNot Nothing Then
                _material = CType(source._material.Clone(), OneSoil)
            End If
            ' The cache is assigned by reference, so the copy and the source point to the same
            ' cached model.
            _materialCache = source._materialCache
        End Sub

    End Class

End Namespace
