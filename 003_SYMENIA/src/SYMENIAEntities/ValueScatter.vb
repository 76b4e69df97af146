' Holds a cloud of 3D points together with a collection of numeric values, and exposes the points
' through IGeometry3. RebuildGeometryCache recomputes the bounding box from Points and the value
' range from Values, then adds Points to the points tree for selection. MinValue and MaxValue are
' neither serialized nor copied, so they hold meaningful values only after a rebuild.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions.CloneExtensions


Namespace SYMENIAEntities
    <Serializable>
    Public Class ValueScatter
        Inherits FilledEntity
        Implements IGeometry3
        Implements IDeepCopy


#Region "Members"

        Public Points As New Geometry.Points3

        Public Values As New Geometry.Points1


        <XmlIgnore>
        Public MinValue As Double = Double.MaxValue

        <XmlIgnore>
        Public MaxValue As Double = Double.MinValue

#End Region

#Region "Creator"

        Public Sub New()
        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)


            PointKey = 398
        End Sub

#End Region

#Region "Geometry"


        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            ' - BB -
            internalBoundingBox = New BoundingBox3d()

            For Each point In Points.P
                internalBoundingBox.Combine(point)
            Next

            ' - Minmax -
            MaxValue = Double.MinValue
            ' Both start inverted, so the first value replaces each of them. With no values they
            ' stay at Double.MaxValue and Double.MinValue, leaving MinValue greater than MaxValue.
            MinValue = Double.MaxValue

            For Each value In Values.V
                If value > MaxValue Then
                    MaxValue = value
                End If
                If value < MinValue Then
                    MinValue = value
                End If
            Next

            ' - RTC -
            ResizeSelectionArrays(Points.Count, 0, 0)
            EntityBase.ReallocatePointsTree(pointsTree, internalBoundingBox)
            AddPointsToRtc(Points)
        End Sub

#End Region

#Region "Point Query"

        Public Function GetPoints() As Points3 Implements IGeometry3.GetPoints
            ' Returns the Points field itself, not a new collection.
            Return Points
        End Function

#End Region

#Region "Base Entity Inheritance"

        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property


        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)

            Dim valueScatter As ValueScatter = CType(entity, ValueScatter)

            ' Points and Values are rebuilt as new collections from the source's. MinValue and
            ' MaxValue are left for RebuildGeometryCache to compute.
            Points = New Points3(valueScatter.Points)
            Values = New Points1(valueScatter.Values)
        End Sub

        Public Overrides Function Clone() As EntityBase
            Dim valueScatter As New ValueScatter
            valueScatter.MemberCopy(Me)
            Return valueScatter
        End Function


        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Clone()
        End Function

#End Region

        Public Const TypeName As String = "Value Scatter Points"

        Public Const TypeNamePlural As String = "Value Scatter Points"
    End Class
End Namespace
