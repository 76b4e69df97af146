' Deep-copies object graphs by reflection. InternalCopy shallow-clones each object with
' MemberwiseClone and records it in a reference-keyed visited map. It then replaces the
' reference-typed fields, including base-class private fields, with recursive copies, so shared
' references and cycles map to a single clone. Objects implementing IDeepCopy supply their own
' copy, strings and primitives are returned as they are, and delegates become Nothing. Fields
' marked XmlIgnore are left shallow on request or for IHonorXmlIgnore objects. Serializer-based
' clones and an index walker for arrays of any rank complete the module.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAEntities

Namespace CalroTec.Extensions

''' <summary>
''' Deep clone tools
''' </summary>
Partial Public Module CloneExtensions
    ''' <summary>
    ''' original clone method.
    ''' </summary>
    <Extension()>
    Public Function DeepClone(Of T)(original As T, Optional shallowXmlIgnore As Boolean = False) As T
        ' The clone gets a new lock of its own in place of whatever the field copy produced for
        ' RWLock.
        Dim cloned As T = DirectCast(DeepClone(CObj(original), shallowXmlIgnore), T)
        Dim entity As EntityBase = TryCast(cloned, EntityBase)
        If entity IsNot Nothing Then
            entity.RWLock = New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
        End If
        Return cloned
    End Function

    ''' <summary>
    ''' Original clone method.
    ''' </summary>
    Public Function DeepClone(originalObject As Object, Optional shallowXmlIgnore As Boolean = False) As Object
        ' Keys compare by identity, so distinct objects with an overridden Equals are never
        ' merged.
        Return InternalCopy(originalObject, New Dictionary(Of Object, Object)(New ReferenceEqualityComparer()), shallowXmlIgnore)
    End Function

    Public Interface IDeepCopy
        Function DeepCopy() As Object
    End Interface

    ''' <summary>
    ''' MemberwiseClone is protected, so it is looked up once by reflection and invoked on any
    ''' object.
    ''' </summary>
    Private ReadOnly CloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' Parent adapter to the LONG version of the internal copy algorithm
    ''' </summary>
    Private Function InternalCopy(originalObject As Object, visited As IDictionary(Of Object, Object), shallowXmlIgnore As Boolean) As Object

        If originalObject Is Nothing Then
            Return Nothing
        End If

        Dim typeToReflect As Type = originalObject.GetType()

        ' This check comes before the visited lookup, so these results are never recorded, and
        ' each reference to the same object gets its own copy.
        If TypeOf originalObject Is IDeepCopy Then
            Return DirectCast(originalObject, IDeepCopy).DeepCopy()
        End If

        ' Only String and primitive value types return here; structs such as DateTime or Decimal
        ' go on to be cloned.
        If IsPrimitive(typeToReflect) Then
            Return originalObject
        End If

        If visited.ContainsKey(originalObject) Then
            Return visited(originalObject)
        End If

        ' Event backing fields and callbacks in the clone end up empty.
        If GetType([Delegate]).IsAssignableFrom(typeToReflect) Then
            Return Nothing
        End If

        ' For arrays, MemberwiseClone yields a new array that holds the same element references;
        ' elements of non-primitive types are then replaced at every index, whatever the rank.
        Dim cloneObject As Object = CloneMethod.Invoke(originalObject, Nothing)
        If typeToReflect.IsArray Then
            If Not IsPrimitive(typeToReflect.GetElementType()) Then
                Dim clonedArray As Array = DirectCast(cloneObject, Array)
                MyForEach(clonedArray, Sub(array, indices) array.SetValue(InternalCopy(clonedArray.GetValue(indices), visited, shallowXmlIgnore), indices))
            End If

        End If
        ' The clone is registered before its fields are copied, so a cycle through a field
        ' resolves to this clone.
        visited.Add(originalObject, cloneObject)
        CopyFields(originalObject, visited, cloneObject, typeToReflect, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.FlattenHierarchy, shallowXmlIgnore)
        ' GetFields with FlattenHierarchy does not return private fields of base types, so each
        ' base type is walked separately.
        RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect)
        Return cloneObject
    End Function

    ''' <summary>
    ''' Iterate the object hierarchy upwards, stopping at base objects
    ''' </summary>
    Private Sub RecursiveCopyBaseTypePrivateFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type)
        If typeToReflect.BaseType IsNot Nothing Then
            RecursiveCopyBaseTypePrivateFields(originalObject, visited, cloneObject, typeToReflect.BaseType)
            ' Nothing here means False, so base private fields skip XmlIgnore fields only when the
            ' object implements IHonorXmlIgnore.
            CopyFields(originalObject, visited, cloneObject, typeToReflect.BaseType, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Function(info) info.IsPrivate)
        End If
    End Sub

    Private Sub CopyFields(originalObject As Object, visited As IDictionary(Of Object, Object), cloneObject As Object, typeToReflect As Type, fieldFlags As BindingFlags, shallowXmlIgnore As Boolean, Optional filter As Func(Of FieldInfo, Boolean) = Nothing)
        For Each fieldInfo As FieldInfo In typeToReflect.GetFields(fieldFlags)
            If filter IsNot Nothing AndAlso Not filter(fieldInfo) Then
                Continue For
            End If
            ' MemberwiseClone has already copied these values.
            If IsPrimitive(fieldInfo.FieldType) Then
                Continue For
            End If
            ' Skipped fields keep the value MemberwiseClone gave them, which is the original's
            ' reference.
            If shallowXmlIgnore OrElse TypeOf originalObject Is IHonorXmlIgnore Then
                Dim attributes() As Object = fieldInfo.GetCustomAttributes(False)
                If attributes.Any(Function(attr) TypeOf attr Is XmlIgnoreAttribute) Then
                    Continue For
                End If
            End If
            Dim originalFieldValue As Object = fieldInfo.GetValue(originalObject)
            Dim clonedFieldValue As Object = InternalCopy(originalFieldValue, visited, shallowXmlIgnore)
            fieldInfo.SetValue(cloneObject, clonedFieldValue)
        Next
    End Sub

    ''' <summary>
    ''' Check if type is a primitive, String, or value type.
    ''' </summary>
    Public Function IsPrimitive(type As Type) As Boolean
        If type Is GetType(String) Then Return True
        Return (type.IsValueType AndAlso type.IsPrimitive)
    End Function

    <Obsolete>
    Public Function DeepCloneBinary(Of T)(source As [T]) As [T]
        If source Is Nothing Then
            Return Nothing
        End If

        ' BinaryFormatter would fail on a type without the serializable flag, so the check gives a
        ' clearer ArgumentException.
        If Not source.[GetType]().IsSerializable Then
            Throw New ArgumentException("The type must be serializable.", "source")
        End If
        Dim formatter As New BinaryFormatter()

        Using stream As New MemoryStream()
            formatter.Serialize(stream, source)
            stream.Seek(0, SeekOrigin.[Begin])
            Return DirectCast(formatter.Deserialize(stream), [T])
        End Using
    End Function

    Public Function DeepCloneXml(Of T)(source As [T]) As [T]
        If source Is Nothing Then
            Return Nothing
        End If

        If Not source.[GetType]().IsSerializable Then
            Throw New ArgumentException("The type must be serializable.", "source")
        End If
        ' The serializer is built and used while holding the shared ConversionLock, so it never
        ' overlaps other holders of that lock.
        SyncLock Utilities.Conversion.ConversionLock
            Dim formatter As New XmlSerializer(source.[GetType]())

            Using stream As New MemoryStream()
                formatter.Serialize(stream, source)
                stream.Seek(0, SeekOrigin.[Begin])
                Return DirectCast(formatter.Deserialize(stream), [T])
            End Using
        End SyncLock
    End Function
End Module

Public Class ReferenceEqualityComparer
    Inherits EqualityComparer(Of Object)

    Public Overloads Overrides Function Equals(x As Object, y As Object) As Boolean
        Return x Is y
    End Function

    Public Overloads Overrides Function GetHashCode(obj As Object) As Integer
        ' RuntimeHelpers.GetHashCode ignores any override, which matches the identity test in
        ' Equals.
        Return If(obj Is Nothing, 0, RuntimeHelpers.GetHashCode(obj))
    End Function
End Class

Public Module ArrayExtensions
    Public Sub MyForEach([array] As Array, action As Action(Of Array, Integer()))
        ' ArrayTraverse always starts at index 0 in each dimension, which an empty array does not
        ' have.
        If [array].LongLength = 0 Then
            Return
        End If
        Dim walker As New ArrayTraverse([array])
        Do
            action([array], walker.Position)
        Loop While walker.[Step]()
    End Sub
End Module

Friend Class ArrayTraverse
    Public Position As Integer()
    Private maxLengths As Integer()

    Public Sub New([array] As Array)
        ' Holds the last valid index of each dimension.
        maxLengths = New Integer([array].Rank - 1) {}
        For i As Integer = 0 To [array].Rank - 1
            maxLengths(i) = [array].GetLength(i) - 1
        Next
        Position = New Integer([array].Rank - 1) {}
    End Sub

    ''' <summary>
    ''' Advances like an odometer with the first dimension fastest: a 2×3 array visits (0,0), (1,0),
    ''' (0,1), (1,1), (0,2), (1,2), then returns False.
    ''' </summary>
    Public Function [Step]() As Boolean
        For i As Integer = 0 To Position.Length - 1
            If Position(i) < maxLengths(i) Then
                Position(i) += 1
                For j As Integer = 0 To i - 1
                    Position(j) = 0
                Next
                Return True
            End If
        Next
        Return False
    End Function
End Class

End Namespace
