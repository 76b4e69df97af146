' Holds two serializable settings containers for meshes: a string-keyed dictionary that can be
' duplicated, and a set of value-blanking constraints that can be reset, queried and cloned.
' ValueBlanking keeps a fixed-size list of VALUE_BLANKING constraint slots alongside a list of
' variable names. Initialize must run before HasSomethingToDraw, because that check reads a fixed
' number of slots by index. Clone builds a new instance and fills it through MemberCopy, which
' rebuilds the lists so the copy does not share them with its source.
Imports System.Collections.Generic
Imports System.Xml.Serialization

Namespace SVSBEMesh
#Region "Serialized Class"

    ''' <summary>
    ''' Dictionary restricted to string keys through its typed Add, Remove, Contains and Item
    ''' members, built on the non-generic DictionaryBase storage.
    ''' </summary>
    <Serializable()> Public Class SYMENIADictionary
        Inherits System.Collections.DictionaryBase
        Public Sub Add(ByVal theKey As String, ByVal theValue As Object)
            Dictionary.Add(theKey, theValue)
        End Sub

        Public Sub Remove(ByVal theKey As String)
            Dictionary.Remove(theKey)
        End Sub

        Public Function Contains(ByVal theKey As String) As Boolean
            Return Dictionary.Contains(theKey)
        End Function

        Default Public Property Item(ByVal theKey As String) As Object
            Get
                Return Dictionary.Item(theKey)
            End Get
            Set(ByVal value As Object)
                Dictionary.Item(theKey) = value
            End Set
        End Property

        Public ReadOnly Property keys() As System.Collections.ICollection
            Get
                Return Dictionary.Keys
            End Get
        End Property

        ''' <summary>
        ''' Copies the keys into an array first, then adds each key with its value to a new
        ''' dictionary; values are added as they stand, not cloned. For an empty source the array
        ''' has length zero and the loop never runs.
        ''' </summary>
        Public Shared Function Clone(dicOriginal As SYMENIADictionary) As SYMENIADictionary

            Dim dicDuplicated As New SYMENIADictionary

            Dim strKeys(dicOriginal.Count - 1) As String
            dicOriginal.keys.CopyTo(strKeys, 0)
            For i = 0 To dicOriginal.Count - 1
                dicDuplicated.Add(strKeys(i), dicOriginal.Item(strKeys(i)))
            Next

            Return dicDuplicated

        End Function
    End Class

    ' value blanking for meshes
    <Serializable()>
    Public Class ValueBlanking
        Implements System.ICloneable

        ' default settings
        Private blnShowValueBlanking As Boolean = False
        ''' <summary>
        ''' Exposed through BlankMethod; Initialize does not reset it.
        ''' </summary>
        Private intBlankMethod As Integer
        Private intMatchAllConstraints As Boolean = False
        ''' <summary>
        ''' Each entry is a LayerSettingStructures.VALUE_BLANKING constraint slot; the attributes
        ''' set the element names used when the list is written to XML.
        ''' </summary>
        <XmlArray("Value_Blanking_Settings_List"), XmlArrayItem("Value_Blanking_Info", GetType(LayerSettingStructures.VALUE_BLANKING))> Public LayerInfoList As New ArrayList

        ''' <summary>
        ''' Number of constraint slots Initialize creates and HasSomethingToDraw scans; MemberCopy
        ''' carries it over.
        ''' </summary>
        Private defaultTotalConstraints As Integer = 10

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Replaces every existing slot with defaultTotalConstraints (10) inactive slots that
        ''' compare against constant 0, and turns display off; BlankMethod and MatchAllConstraints
        ''' keep their values.
        ''' </summary>
        Public Sub Initialize(theVariableNames As List(Of String))

            LayerInfoList.Clear()

            For i = 0 To defaultTotalConstraints - 1
                Dim newStructure As New LayerSettingStructures.VALUE_BLANKING

                newStructure.active = False
                newStructure.variable = 0
                newStructure.compareCondition = 0
                newStructure.isConstant = True
                newStructure.contantValue = 0
                newStructure.variableIndex = 0

                LayerInfoList.Add(newStructure)
            Next

            ' Stores the caller's list reference itself, so later changes to that list are seen
            ' here.
            VariableNames = theVariableNames

            blnShowValueBlanking = False

        End Sub

        <XmlArray("Variable_Names"), XmlArrayItem("VN")> Public VariableNames As List(Of String)

        ''' <summary>
        ''' True only when display is on and at least one of the first defaultTotalConstraints slots
        ''' is active; it stops at the first active slot.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean

            If blnShowValueBlanking = False Then
                Return False
            End If

            Dim retval As Boolean = False

            For i = 0 To defaultTotalConstraints - 1
                ' Indexes the list directly, so the list must hold at least
                ' defaultTotalConstraints entries, as Initialize leaves it.
                If DirectCast(LayerInfoList(i), LayerSettingStructures.VALUE_BLANKING).active Then
                    retval = True
                    Exit For
                End If
            Next

            Return retval

        End Function

        Public Function Clone() As Object Implements ICloneable.Clone

            Dim newObject As New ValueBlanking
            newObject.MemberCopy(Me)

            Return newObject

        End Function

        Private Sub MemberCopy(obj As Object)

            Dim source As ValueBlanking = CType(obj, ValueBlanking)

            blnShowValueBlanking = source.blnShowValueBlanking
            intBlankMethod = source.intBlankMethod
            intMatchAllConstraints = source.intMatchAllConstraints


            ' A null source list stays null in the copy rather than becoming an empty list.
            LayerInfoList = Nothing
            If source.LayerInfoList IsNot Nothing Then
                LayerInfoList = New ArrayList
                ' Builds each new slot field by field, so the copy's list holds its own items and
                ' later edits to the copy's slots do not reach the source.
                For Each val As LayerSettingStructures.VALUE_BLANKING In source.LayerInfoList
                    Dim newVal As New LayerSettingStructures.VALUE_BLANKING
                    newVal.active = val.active
                    newVal.variable = val.variable
                    newVal.compareCondition = val.compareCondition
                    newVal.isConstant = val.isConstant
                    newVal.contantValue = val.contantValue
                    newVal.variableIndex = val.variableIndex
                    LayerInfoList.Add(newVal)
                Next
            End If

            VariableNames = Nothing
            If source.VariableNames IsNot Nothing Then
                ' New list with the same names, so adding or removing names on one object leaves
                ' the other unchanged.
                VariableNames = New List(Of String)(source.VariableNames)
            End If

            defaultTotalConstraints = source.defaultTotalConstraints
        End Sub

#Region "Properties"
        Public Property ShowValueBlanking As Boolean
            Get
                Return blnShowValueBlanking
            End Get
            Set(value As Boolean)
                blnShowValueBlanking = value
            End Set
        End Property

        Public Property BlankMethod As Integer
            Get
                Return intBlankMethod
            End Get
            Set(value As Integer)
                intBlankMethod = value
            End Set
        End Property

        Public Property MatchAllConstraints As Boolean
            Get
                Return intMatchAllConstraints
            End Get
            Set(value As Boolean)
                intMatchAllConstraints = value
            End Set
        End Property

#End Region

    End Class

#End Region

End Namespace
