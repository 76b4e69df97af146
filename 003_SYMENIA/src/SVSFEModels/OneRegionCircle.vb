' Holds a circular region as a radius around a centre point, with an ID that the source-taking
' constructor draws from the model source. Shifting, geometry and boundary-condition resets are
' all passed on to the centre point. A missing centre makes each of them do nothing.
Namespace SVSFEModels

    <Serializable, Xml.Serialization.XmlRoot("REGION_CIRCLE")>
    Public Class OneRegionCircle

        Public Sub New()
            _shapeIndex = -1
            Selected = False
        End Sub

        Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource)
            _shapeIndex = -1
            Selected = False
            ' Replaces the -1 sentinel with an ID from the model source. The parameterless
            ' constructor, which XmlSerializer needs, leaves it at -1 until a value is read in or
            ' set.
            _shapeIndex = svDataSource.GetUniqueIndexID()
        End Sub

        Public Function IsValidID() As Boolean
            Return Not (_shapeIndex = -1)
        End Function

        Private _shapeIndex As Integer
        ''' <summary>
        ''' 1 SHAPE_INDEX is an unique ID no matter a point,line, layer.
        ''' </summary>
        <Xml.Serialization.XmlAttribute("ShapeIndex")> Public Property shapeIndex() As Integer
            Get
                ' Reading it throws while the ID is still -1, and that includes when the object is
                ' serialized. IsValidID checks the ID without throwing.
                If _shapeIndex = -1 Then
                    Throw New Exception("Invalid shape index ID!")
                Else
                    Return _shapeIndex
                End If
            End Get
            Set(ByVal Value As Integer)
                _shapeIndex = Value
            End Set
        End Property

#Region "CoreData"
        <Xml.Serialization.XmlIgnore> Public Selected As Boolean

        Public Const InvalidID As Integer = -1
#End Region

#Region "CalculatedData"

        ''' <summary>
        ''' Moves the centre against the offsets. The cached circle values on the centre are not
        ''' recomputed here.
        ''' </summary>
        Public Sub Shift(ByVal offsetX As Double, offsetY As Double)
            If Not point0 Is Nothing Then
                point0.X = point0.X.ToString - offsetX
                point0.Y = point0.Y.ToString - offsetY
            End If
        End Sub

        Public Sub RecalculateGeometry()
            If Not point0 Is Nothing Then
                ' Refreshes the centre's cached end, previous and length values from the current
                ' radius. They stay stale until this runs.
                point0.RecalculateAsCircle(radius)
            End If
        End Sub

        Sub ResetDefaultBCs(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByVal surfaceIndex As Integer = -1, Optional ByVal blnFixSides As Boolean = False)

            If Not point0 Is Nothing Then
                ' Passes index 0, so the centre falls under the point rule that keeps or assigns a
                ' boundary name.
                point0.ResetDefaultBCs(svDataSource, 0, surfaceIndex, blnFixSides)
            End If

        End Sub
#End Region

#Region "Data"

        ' It is easier to remember it's the radius when we leave it at top----according to SolidWork
        Public radius As Double

        <Xml.Serialization.XmlElement("Center")> Public point0 As SYMENIA.SVSFEModels.OneRegionPoint

#End Region

    End Class

End Namespace
