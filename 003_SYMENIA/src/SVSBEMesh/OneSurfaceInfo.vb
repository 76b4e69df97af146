Imports System
Imports System.Xml.Serialization
Imports System.Collections

Namespace SVSBEMesh
	''' <summary>
	''' This class OneSurfaceInfo was originally in the namespace SYMENIAOpenGL and has been relocated
	''' here to support later separation of the visualization from the UI
	''' </summary>
	<[Serializable], XmlRoot("SurfaceFE")>
	Public Class OneSurfaceInfo
        Implements ICloneable

        Public Function Clone() As Object Implements ICloneable.Clone
            ' The result is cast back to OneSurfaceInfo, so the clone helper must return that type
            ' or the cast throws.
            Return CType(SYMENIA.SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneSurfaceInfo)
        End Function

        ''' <summary>
        ''' -1 marks a surface with no id assigned; the parameterless constructor sets it again.
        ''' </summary>
        Public SurfaceID As Integer = -1

		''' <summary>
		''' CellIndex is an untyped ArrayList, so the item attribute tells XmlSerializer to write
		''' and read its elements as CellInfo.
		''' </summary>
		<XmlArray("SurfaceFE_CellIndexes"), XmlArrayItem("SurfaceFE_CellIndex", GetType(CellInfo))> _
		Public CellIndex As ArrayList

		<[Serializable]>
		Public Structure CellInfo
			Public CellID As Integer
			Public FaceID As Integer
			Public node1 As Integer
			Public node2 As Integer
			Public node3 As Integer
			Public NormalX As Single
			Public NormalY As Single
			Public NormalZ As Single
		End Structure

		Public Sub New()
			SurfaceID = -1
			' Both constructors create an empty list, so CellIndex is never Nothing right after
			' construction.
			CellIndex = New ArrayList
		End Sub

		Public Sub New(ByVal sid As Integer)
			SurfaceID = sid
			CellIndex = New ArrayList
		End Sub

	End Class
End Namespace
