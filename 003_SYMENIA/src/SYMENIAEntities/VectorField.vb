' Wraps a list of 3D line segments as a visible entity that can be registered in a data source and
' copied. AddToDataSource rebuilds the entity's geometry cache first, then puts it into the
' source's entity list and refreshes the source's lookup cache. Clone and DeepCopy both go through
' MemberCopy, which copies base members and gives the copy its own segment list.
Option Explicit On
Option Infer Off

Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Extensions.CloneExtensions

Namespace SYMENIAEntities

  ''' <summary>
  ''' Represents a vector field, rendered in various shapes depending upon direction and speed
  ''' </summary>
  Public Class VectorField
    Inherits EntityBase
    Implements IDeepCopy

    Public Sub New()
      MyBase.New(89899, "Vector Field")
      Visible = True
    End Sub

    ''' <summary>
    ''' Each segment is one vector in the field.
    ''' </summary>
    Public Vectors As New List(Of LineSegment3)


    Public Sub AddToDataSource(dataSrc As SYMENIADataSource)
      RebuildGeometryCache()

      'Now add this entity to the central data source list.
      dataSrc.InternalEntities.RemoveByKey(Key)
      ' Removing by key first means registering the same entity twice leaves only one entry under
      ' its key.
      dataSrc.InternalEntities.Add(Me)
      ' Rebuilt after the list changes so lookups see the new entry.
      dataSrc.RebuildEntityLookupCache()
    End Sub

    Public Const TypeName As String = "Vector Field"

    Public Const TypeNamePlural As String = "Vector Fields"

    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return "Vector Field"
      End Get
    End Property
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return "Vector Fields"
      End Get
    End Property

    Public Overrides Function Clone() As EntityBase
      Dim rval As New VectorField

      rval.MemberCopy(Me)

      Return rval
    End Function

    Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
      Return Clone()
    End Function

    Public Overrides Sub MemberCopy(entity As EntityBase)
      MyBase.MemberCopy(entity)

      ' The copy gets a new list holding the source's segments, so later adds or removes on either
      ' list do not affect the other. DirectCast throws if the argument is not a VectorField.
      Vectors = New List(Of LineSegment3)(DirectCast(entity, VectorField).Vectors)
    End Sub

  End Class


End Namespace
