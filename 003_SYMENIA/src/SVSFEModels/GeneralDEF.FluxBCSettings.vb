' Holds settings types nested in GeneralDEF: a time-unit converter, small grid and elevation
' records, plane settings for a surface calculator, and the flux, heat and chemical boundary
' condition class BC_FLUX_HEAT_CHEM. The boundary condition keeps its time series, staging flags
' and geomembrane values. It also keeps lists of the segments, sidewalls and surface boundaries it
' is applied to. The sidewall and surface references are stored as parallel pairs of lists, so
' every add, remove and rename touches both lists at the same index. Clone and HasSameSettingsAs
' work as a pair: the fields they copy and compare decide when two boundary conditions count as
' the same.
Imports SYMENIA.SVSFEModels.Boundary
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class GeneralDEF

    Partial Public Class UNITS

        ''' <summary>
        ''' Converts a time value between "s", "min", "hr", "day" and "yr" by multiplying or
        ''' dividing through 60, 60, 24 and 365.2421875 days per year. For example, 2 "hr" to "min"
        ''' gives 2 * 60 = 120, and 1 "day" to "s" gives 1 * 60 * 60 * 24 = 86400. A source or
        ''' target unit outside these five assigns nothing, so the function returns its default of
        ''' 0.
        ''' </summary>
        Public Shared Function ConvertTime(strFromTime As String, strToTime As String, theInputValue As Double) As Double
            ' Each branch tests the target unit with separate If lines rather than ElseIf; at most
            ' one can match because the target strings are distinct.
            Select Case strFromTime
                Case "s"
                    If strToTime = "s" Then ConvertTime = theInputValue
                    If strToTime = "min" Then ConvertTime = theInputValue / 60
                    If strToTime = "hr" Then ConvertTime = theInputValue / 60 / 60
                    If strToTime = "day" Then ConvertTime = theInputValue / 60 / 60 / 24
                    If strToTime = "yr" Then ConvertTime = theInputValue / 60 / 60 / 24 / 365.2421875
                Case "min"
                    If strToTime = "s" Then ConvertTime = theInputValue * 60
                    If strToTime = "min" Then ConvertTime = theInputValue
                    If strToTime = "hr" Then ConvertTime = theInputValue / 60
                    If strToTime = "day" Then ConvertTime = theInputValue / 60 / 24
                    If strToTime = "yr" Then ConvertTime = theInputValue / 60 / 24 / 365.2421875
                Case "hr"
                    If strToTime = "s" Then ConvertTime = theInputValue * 60 * 60
                    If strToTime = "min" Then ConvertTime = theInputValue * 60
                    If strToTime = "hr" Then ConvertTime = theInputValue
                    If strToTime = "day" Then ConvertTime = theInputValue / 24
                    If strToTime = "yr" Then ConvertTime = theInputValue / 24 / 365.2421875
                Case "day"
                    If strToTime = "s" Then ConvertTime = theInputValue * 60 * 60 * 24
                    If strToTime = "min" Then ConvertTime = theInputValue * 60 * 24
                    If strToTime = "hr" Then ConvertTime = theInputValue * 24
                    If strToTime = "day" Then ConvertTime = theInputValue
                    If strToTime = "yr" Then ConvertTime = theInputValue / 365.2421875
                Case "yr"
                    If strToTime = "s" Then ConvertTime = theInputValue * 60 * 60 * 24 * 365.2421875
                    If strToTime = "min" Then ConvertTime = theInputValue * 60 * 24 * 365.2421875
                    If strToTime = "hr" Then ConvertTime = theInputValue * 24 * 365.2421875
                    If strToTime = "day" Then ConvertTime = theInputValue * 365.2421875
                    If strToTime = "yr" Then ConvertTime = theInputValue
            End Select
        End Function

    End Class
 
    ''' <summary>
    ''' Plain serializable record with the plan position x, y, the ArrayList z and the fields
    ''' regionPoint and regionPointIndex; it holds no logic.
    ''' </summary>
    <Serializable()> Public Class SIMPLE_3D_ELEVATION

        Public x As Single
        Public y As Single
        Public z As ArrayList
        Public regionPoint As Byte
        Public regionPointIndex As Integer

    End Class

    ''' <summary>
    ''' Grid elevation cell whose Byte flags count as true only when equal to 1 in ToString.
    ''' Selected and Overlapped are skipped by XmlSerializer, so after an XML round trip they come
    ''' back as 0.
    ''' </summary>
    <Serializable()> Public Structure GRID_Z
        Public Z As Double
        Public isSet As Byte
        <Xml.Serialization.XmlIgnore()> Public Selected As Byte
        <Xml.Serialization.XmlIgnore()> Public Overlapped As Byte
        Public Overrides Function ToString() As String
            ' Example: Z = 2.5, isSet = 1, Selected = 0, Overlapped = 0 gives "2.5 {Set, Not
            ' Selected, Not Overlapped}".
            Return Z.ToString & If(isSet = 1, " {Set, ", " {Not Set, ") & If(Selected = 1, "Selected, ", "Not Selected, ") & If(Overlapped = 1, "Overlapped}", "Not Overlapped}")
        End Function
    End Structure

    ''' <summary>
    ''' Settings for choosing points (all, none, or by the region keys in RegionKeyList) and for
    ''' defining a plane in one of three ways; GetAsPlaneEquation turns whichever plane definition
    ''' is selected into the coefficients A, B, C, D.
    ''' </summary>
    <Serializable()> Public Class SYMENIASurfaceCalculatorSettings

        Public Enum SELECTPOINTS
            ALL = 0
            NULL = 1
            BY_REGION = 2
        End Enum

        Public Enum PLANEEQUATION
            NULL = 0
            THREE_POINTS = 1
            EQUATION = 2
            POINT_DIP_DIRECTION = 3
        End Enum

        Public SelectedPoints As SELECTPOINTS = SELECTPOINTS.ALL
        Public SelectedplaneEquation As PLANEEQUATION = PLANEEQUATION.THREE_POINTS
        Public RegionKeyList As New List(Of Integer)
        ''' <summary>
        ''' Nine values read as three consecutive coordinate triples, in the order they are passed
        ''' to Geometry.CalculatePlaneEquation; the defaults are three non-collinear points.
        ''' </summary>
        Public ThreePointsList As Single() = {0, 0, 0, 0, 1, 0, 1, 0, 0}
        ''' <summary>
        ''' New Single(3) allocates four elements, indices 0 to 3, which are read as A, B, C and D
        ''' when EQUATION is selected.
        ''' </summary>
        Public Equation As Single() = New Single(3) {}
        ''' <summary>
        ''' Three elements, passed as x0, y0 and z0 to the wedge plane calculation.
        ''' </summary>
        Public DipPoint As Single() = New Single(2) {}
        Public DipAngle As Single
        Public DipDirection As Single
        Public ReversePoint As Boolean

        ''' <summary>
        ''' Writes the coefficients through the ByRef arguments. With PLANEEQUATION.NULL no case
        ''' matches, so A, B, C and D keep whatever values the caller passed in.
        ''' </summary>
        Public Sub GetAsPlaneEquation(ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double)
            Select Case SelectedplaneEquation
                Case PLANEEQUATION.THREE_POINTS
                    Geometry.CalculatePlaneEquation(ThreePointsList(0), ThreePointsList(1), ThreePointsList(2), ThreePointsList(3), ThreePointsList(4), ThreePointsList(5), ThreePointsList(6), ThreePointsList(7), ThreePointsList(8), A, B, C, D)
                Case PLANEEQUATION.EQUATION
                    A = Equation(0)
                    B = Equation(1)
                    C = Equation(2)
                    D = Equation(3)
                Case PLANEEQUATION.POINT_DIP_DIRECTION
                    ' A Slope_DEF.Wedge is filled only to carry the dip, dip direction and point
                    ' into Geometry.CalculateWedgePlaneEquation; it is not kept afterwards.
                    Dim theWedge As New Slope_DEF.Wedge
                    theWedge.Dip = DipAngle
                    theWedge.DipDir = DipDirection
                    theWedge.x0 = DipPoint(0)
                    theWedge.y0 = DipPoint(1)
                    theWedge.z0 = DipPoint(2)
                    Geometry.CalculateWedgePlaneEquation(theWedge.x0, theWedge.y0, theWedge.z0, theWedge.Dip, theWedge.DipDir, A, B, C, D)
            End Select
        End Sub

    End Class


    <Serializable> Partial Public Class BC_FLUX_HEAT_CHEM
        Implements ICloneable

        ''' <summary>
        ''' Key -1 and the empty Title are the starting values of a new boundary condition; both are
        ''' written as XML attributes rather than elements.
        ''' </summary>
        <Xml.Serialization.XmlAttribute> Public Key As Integer = -1
        <Xml.Serialization.XmlAttribute> Public Title As String = ""
        Public BCType As Integer = 5
        Public Index_CBC As Integer = -1
        Public BCExpression As String = ""
        Public BCConstant As Single
        ''' <summary>
        ''' XmlSerializer writes BCTime as a "Time" element with one "T" item per entry, and BCData
        ''' as a "Data" element with "D" items, both typed as Single.
        ''' </summary>
        <Xml.Serialization.XmlArray("Time"), Xml.Serialization.XmlArrayItem("T", GetType(Single))>
        Public BCTime As ArrayList
        <Xml.Serialization.XmlArray("Data"), Xml.Serialization.XmlArrayItem("D", GetType(Single))>
        Public BCData As ArrayList
        Private _SurfacePond_RefSurface As Integer = -1
        Public Const DefaultGeomembraneThickness As Single = 0.01F
        ''' <summary>
        ''' Thickness starts at 0.01; through the property setter, it is never left empty or below
        ''' 0.001.
        ''' </summary>
        Private _GeomembraneThickness As Single? = DefaultGeomembraneThickness
        ''' <summary>
        ''' The value -1 fails IsGeomembranekValid, which requires a value above 0.
        ''' </summary>
        Public Const DefaultGeomembranek As Single = -1F  '-1 = Not set.  
        Private _Geomembranek As Single? = DefaultGeomembranek
        Private _geomembraneDispersion As Single?
        Private _thermalInsulation As ThermalInsulationBC
        Private _cauchyBC As SVCauchyBC
        Public MaterialID As Integer = -1
        ''' <summary>
        ''' StartTime and EndTime start at Double.MinValue; nothing in this class reads them.
        ''' </summary>
        Public StartTime As Double = Double.MinValue
        Public EndTime As Double = Double.MinValue
        ''' <summary>
        ''' When blnStage_CBC is False, Clone drops the stage value and factor lists, and
        ''' IncludeInStagesList ignores StageValueList_CBC.
        ''' </summary>
        Public blnStage_CBC As Boolean
        Public StageValueList_CBC As List(Of Boolean)
        Public StageFactorList_CBC As List(Of Double)
        Public StageTypeList_CBC As List(Of Boolean)
        Public StageTimeStepsList_CBC As List(Of Double)
        Public GTWellBC As OneWellPump = Nothing
        Public GTTunnelBC As OneTunnel = Nothing
        ''' <summary>
        ''' AppliedSegmentIDs stands alone. AppliedSidewallLayerIDs with AppliedSidewallSegmentIDs
        ''' form one pair list, and AppliedSurfaceSurfaceIDs with AppliedSurfaceBoundaryIDs form
        ''' another. Each pair is matched by index, so entry i of one list belongs with entry i of
        ''' its partner, and the two lists must stay the same length.
        ''' </summary>
        Public AppliedSegmentIDs As New List(Of Integer)
        Public AppliedSidewallSegmentIDs As New List(Of Integer)
        Public AppliedSidewallLayerIDs As New List(Of Integer)
        Public AppliedSurfaceSurfaceIDs As New List(Of Integer)
        Public AppliedSurfaceBoundaryIDs As New List(Of Integer)

        ''' <summary>
        ''' Lazily creates an empty SVCauchyBC on first read, so the getter never returns Nothing;
        ''' any read, including those in Clone and HasSameSettingsAs, creates one if none is stored.
        ''' </summary>
        Public Property CauchyBC As SVCauchyBC
            Get
                If (_cauchyBC Is Nothing) Then
                    _cauchyBC = New SVCauchyBC()
                End If
                Return _cauchyBC
            End Get
            Set(value As SVCauchyBC)
                _cauchyBC = value
            End Set
        End Property

        Public Property SurfacePond_RefSurface As Integer
            Get
                Return _SurfacePond_RefSurface
            End Get
            Set(value As Integer)
                _SurfacePond_RefSurface = value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation as CauchyBC; the setter can still store Nothing, which the next read
        ''' replaces with a new instance.
        ''' </summary>
        Public Property ThermalInsulaiton As ThermalInsulationBC
            Get
                If (_thermalInsulation Is Nothing) Then
                    _thermalInsulation = New ThermalInsulationBC()
                End If
                Return _thermalInsulation
            End Get
            Set(value As ThermalInsulationBC)
                _thermalInsulation = value
            End Set
        End Property

        Public Property GeomembraneDispersion As Single?
            Get
                Return _geomembraneDispersion
            End Get
            Set(value As Single?)
                _geomembraneDispersion = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the value first and then validates it through
        ''' IsGeomembraneThicknessValid, which reads it back; Nothing or anything under 0.001 is
        ''' replaced by 0.01. For example, setting 0.0005 leaves 0.01, while 0.002 is kept.
        ''' </summary>
        Public Property GeomembraneThickness As Single?
            Get
                Return _GeomembraneThickness
            End Get
            Set(value As Single?)
                _GeomembraneThickness = value
                If (Not IsGeomembraneThicknessValid()) Then
                    _GeomembraneThickness = DefaultGeomembraneThickness
                End If
            End Set
        End Property

        ''' <summary>
        ''' Valid only when a value is present and is at least 0.001.
        ''' </summary>
        Public Function IsGeomembraneThicknessValid() As Boolean
            If (GeomembraneThickness.HasValue) Then
                Return GeomembraneThickness.Value >= 0.001
            End If
            Return False
        End Function

        ''' <summary>
        ''' Same store-then-validate pattern; Nothing, 0 or a negative value resets to -1, which
        ''' itself fails validation. After a bad assignment, HasValue is True but
        ''' IsGeomembranekValid is False.
        ''' </summary>
        Public Property Geomembranek As Single?
            Get
                Return _Geomembranek
            End Get
            Set(value As Single?)
                _Geomembranek = value
                If (Not IsGeomembranekValid()) Then
                    _Geomembranek = DefaultGeomembranek
                End If
            End Set
        End Property

        Public Function IsGeomembranekValid() As Boolean
            If (Geomembranek.HasValue) Then
                Return Geomembranek.Value > 0
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a new instance and copies settings field by field; any field not assigned here
        ''' keeps the default of a new instance.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim ret As New BC_FLUX_HEAT_CHEM()
            ret.BCType = Me.BCType
            ret.Index_CBC = Me.Index_CBC
            ret.BCExpression = Me.BCExpression
            ret.BCConstant = Me.BCConstant
            ret.blnStage_CBC = Me.blnStage_CBC
            ' Stage lists are copied element by element only while staging is on; with staging
            ' off, the copy gets Nothing even if the source holds lists.
            If (blnStage_CBC) Then
                If (Me.StageValueList_CBC IsNot Nothing) Then
                    ret.StageValueList_CBC = New List(Of Boolean)()
                    For i = 0 To Me.StageValueList_CBC.Count - 1
                        ret.StageValueList_CBC.Add(Me.StageValueList_CBC(i))
                    Next
                End If
            Else
                ret.StageValueList_CBC = Nothing
            End If
            If (blnStage_CBC) Then
                If (Me.StageFactorList_CBC IsNot Nothing) Then
                    ret.StageFactorList_CBC = New List(Of Double)()
                    For i = 0 To Me.StageFactorList_CBC.Count - 1
                        ret.StageFactorList_CBC.Add(Me.StageFactorList_CBC(i))
                    Next
                End If
            Else
                ret.StageFactorList_CBC = Nothing
            End If
            ' The time and data ArrayLists get new list objects, so adding or removing entries in
            ' the copy leaves the source lists unchanged.
            If (Me.BCTime IsNot Nothing) Then
                ret.BCTime = New ArrayList()
                For i = 0 To Me.BCTime.Count - 1
                    ret.BCTime.Add(Me.BCTime(i))
                Next
            End If
            If (Me.BCData IsNot Nothing) Then
                ret.BCData = New ArrayList()
                For i = 0 To Me.BCData.Count - 1
                    ret.BCData.Add(Me.BCData(i))
                Next
            End If
            ret._GeomembraneThickness = _GeomembraneThickness
            ret._Geomembranek = _Geomembranek
            ret._geomembraneDispersion = _geomembraneDispersion
            ' Thermal insulation is copied through its own Clone; when the source has none, the
            ' copy keeps Nothing and its getter creates a fresh one on first read.
            ret._thermalInsulation = Nothing
            If (Me._thermalInsulation IsNot Nothing) Then
                ret._thermalInsulation = Me._thermalInsulation.Clone()
            End If
            'Fixed a bug of defect ID: 0002459: [QA-TC-GW-UI-114] - The Ground Surface Pond was not clone to other surfaces while applying boundary condition
            ret._SurfacePond_RefSurface = Me._SurfacePond_RefSurface
            ' Reads Me.CauchyBC through the property, so the source gets a default instance first
            ' if it had none; GTWellBC and GTTunnelBC are assigned directly.
            ret.CauchyBC = Me.CauchyBC
            ret.GTWellBC = Me.GTWellBC
            ret.GTTunnelBC = Me.GTTunnelBC

            ' A Nothing source list becomes an empty list in the copy, so the reference methods
            ' can use the copy's lists without null checks; the other lists are new lists built
            ' from the source entries.
            If (Me.AppliedSegmentIDs Is Nothing) Then
                ret.AppliedSegmentIDs = New List(Of Integer)()
            Else
                ret.AppliedSegmentIDs = New List(Of Integer)(Me.AppliedSegmentIDs)
            End If

            If (Me.AppliedSidewallSegmentIDs Is Nothing) Then
                ret.AppliedSidewallSegmentIDs = New List(Of Integer)()
            Else
                ret.AppliedSidewallSegmentIDs = New List(Of Integer)(Me.AppliedSidewallSegmentIDs)
            End If

            If (Me.AppliedSidewallLayerIDs Is Nothing) Then
                ret.AppliedSidewallLayerIDs = New List(Of Integer)()
            Else
                ret.AppliedSidewallLayerIDs = New List(Of Integer)(Me.AppliedSidewallLayerIDs)
            End If

            If (Me.AppliedSurfaceSurfaceIDs Is Nothing) Then
                ret.AppliedSurfaceSurfaceIDs = New List(Of Integer)()
            Else
                ret.AppliedSurfaceSurfaceIDs = New List(Of Integer)(Me.AppliedSurfaceSurfaceIDs)
            End If

            If (Me.AppliedSurfaceBoundaryIDs Is Nothing) Then
                ret.AppliedSurfaceBoundaryIDs = New List(Of Integer)()
            Else
                ret.AppliedSurfaceBoundaryIDs = New List(Of Integer)(Me.AppliedSurfaceBoundaryIDs)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Compares settings only; the applied ID lists are not compared, so boundary conditions on
        ''' different segments can still match. Each check returns False at the first difference,
        ''' and True is reached only after every check passes.
        ''' </summary>
        Public Function HasSameSettingsAs(bc As BC_FLUX_HEAT_CHEM) As Boolean
            If (bc.BCType <> Me.BCType) Then
                Return False
            ElseIf (bc.Index_CBC <> Me.Index_CBC) Then
                Return False
            ElseIf (bc.BCExpression <> Me.BCExpression) Then
                Return False
            ElseIf (bc.BCConstant <> Me.BCConstant) Then
                Return False
            ElseIf (bc.blnStage_CBC <> Me.blnStage_CBC) Then
                Return False
            Else
                ' For each list, two Nothing values count as equal and exactly one Nothing counts
                ' as different; otherwise lengths are compared, then entries in order. Example:
                ' [True, False] against [True, True] returns False at index 1.
                If (bc.StageValueList_CBC IsNot Nothing AndAlso Me.StageValueList_CBC IsNot Nothing) Then
                    If (bc.StageValueList_CBC.Count <> Me.StageValueList_CBC.Count) Then
                        Return False
                    End If
                    For i = 0 To bc.StageValueList_CBC.Count - 1
                        If (bc.StageValueList_CBC(i) <> Me.StageValueList_CBC(i)) Then
                            Return False
                        End If
                    Next
                ElseIf (bc.StageValueList_CBC IsNot Nothing OrElse Me.StageValueList_CBC IsNot Nothing) Then
                    Return False
                End If

                If (bc.BCTime IsNot Nothing AndAlso Me.BCTime IsNot Nothing) Then
                    If (bc.BCTime.Count <> Me.BCTime.Count) Then
                        Return False
                    End If
                    For i = 0 To bc.BCTime.Count - 1
                        ' Object.Equals compares the boxed entries by value, so two separate boxed
                        ' Singles holding 1.5 are equal, but a Single 1.5 against a Double 1.5 is
                        ' not.
                        If (Not Object.Equals(bc.BCTime(i), Me.BCTime(i))) Then
                            Return False
                        End If
                    Next
                ElseIf (bc.BCTime IsNot Nothing OrElse Me.BCTime IsNot Nothing) Then
                    Return False
                End If

                If (bc.BCData IsNot Nothing AndAlso Me.BCData IsNot Nothing) Then
                    If (bc.BCData.Count <> Me.BCData.Count) Then
                        Return False
                    End If
                    For i = 0 To bc.BCData.Count - 1
                        If (Not Object.Equals(bc.BCData(i), Me.BCData(i))) Then
                            Return False
                        End If
                    Next
                ElseIf (bc.BCData IsNot Nothing OrElse Me.BCData IsNot Nothing) Then
                    Return False
                End If

                ' Nullable.Equals treats two empty values as equal, and an empty value against a
                ' set one as different.
                If Not Nullable.Equals(bc._GeomembraneThickness, Me._GeomembraneThickness) Then
                    Return False
                ElseIf Not Nullable.Equals(bc._Geomembranek, Me._Geomembranek) Then
                    Return False
                ElseIf Not Nullable.Equals(bc._geomembraneDispersion, Me._geomembraneDispersion) Then
                    Return False
                End If
                ' When either side has thermal insulation, the check runs: if bc has none it
                ' returns False at once, and otherwise bc's own HasSameSettingsAs decides.
                If (bc._thermalInsulation IsNot Nothing OrElse Me._thermalInsulation IsNot Nothing) Then
                    If (bc._thermalInsulation Is Nothing OrElse Not bc._thermalInsulation.HasSameSettingsAs(Me._thermalInsulation)) Then
                        Return False
                    End If
                End If
                If (bc._SurfacePond_RefSurface <> Me._SurfacePond_RefSurface) Then
                    Return False
                ElseIf (bc.CauchyBC IsNot Nothing OrElse Me.CauchyBC IsNot Nothing) Then
                    If (Not bc.CauchyBC.HasSameSettingsAs(Me.CauchyBC)) Then
                        Return False
                    End If
                End If
                Return True
            End If
        End Function

        ''' <summary>
        ''' Adds a segment ID only once; a duplicate is ignored, so the list has no repeats as long
        ''' as only this method adds to it.
        ''' </summary>
        Public Sub AddReferenceSegment(segmentID As Integer)
            If (Not ContainsReferenceSegment(segmentID)) Then
                AppliedSegmentIDs.Add(segmentID)
            End If
        End Sub

        ''' <summary>
        ''' Linear search over AppliedSegmentIDs, used by AddReferenceSegment and ContainRefSegment.
        ''' </summary>
        Public Function ContainsReferenceSegment(segmentID As Integer) As Boolean
            For i = 0 To AppliedSegmentIDs.Count - 1
                If (AppliedSegmentIDs(i) = segmentID) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Walks backwards so that RemoveAt does not shift items not yet visited; every copy of the
        ''' ID is removed.
        ''' </summary>
        Public Sub RemoveReferenceSegment(segmentID As Integer)
            For i = AppliedSegmentIDs.Count - 1 To 0 Step -1
                If (AppliedSegmentIDs(i) = segmentID) Then
                    AppliedSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the pair only if that exact pair is absent, putting surfaceID into the layer list
        ''' and segmentID into the sidewall segment list, which keeps both lists aligned.
        ''' </summary>
        Public Sub AddReferenceSidewall(surfaceID As Integer, segmentID As Integer)
            If (Not ContainsReferenceSidewall(surfaceID, segmentID)) Then
                AppliedSidewallLayerIDs.Add(surfaceID)
                AppliedSidewallSegmentIDs.Add(segmentID)
            End If
        End Sub

        ''' <summary>
        ''' Loops to the segment list's count and indexes the layer list with the same i, relying on
        ''' the two lists having equal length.
        ''' </summary>
        Public Function ContainsReferenceSidewall(surfaceID As Integer, segmentID As Integer) As Boolean
            For i = 0 To AppliedSidewallSegmentIDs.Count - 1
                If (AppliedSidewallLayerIDs(i) = surfaceID AndAlso AppliedSidewallSegmentIDs(i) = segmentID) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes every pair with this segment, whatever its layer; each match is dropped from
        ''' both lists at the same index, walking backwards so none is skipped.
        ''' </summary>
        Public Sub RemoveAllReferenceSidewall(segmentID As Integer)
            For i = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                If (AppliedSidewallSegmentIDs(i) = segmentID) Then
                    AppliedSidewallLayerIDs.RemoveAt(i)
                    AppliedSidewallSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes only the entries where both the layer and the segment match, from both lists
        ''' together.
        ''' </summary>
        Public Sub RemoveReferenceSidewall(surfaceID As Integer, segmentID As Integer)
            For i = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                If (AppliedSidewallLayerIDs(i) = surfaceID AndAlso AppliedSidewallSegmentIDs(i) = segmentID) Then
                    AppliedSidewallLayerIDs.RemoveAt(i)
                    AppliedSidewallSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the (surface, boundary) pair only once, keeping AppliedSurfaceSurfaceIDs and
        ''' AppliedSurfaceBoundaryIDs aligned.
        ''' </summary>
        Public Sub AddReferenceBoundary(surfaceID As Integer, boundaryID As Integer)
            If (Not ContainsReferenceBoundary(surfaceID, boundaryID)) Then
                AppliedSurfaceSurfaceIDs.Add(surfaceID)
                AppliedSurfaceBoundaryIDs.Add(boundaryID)
            End If
        End Sub

        Public Function ContainsReferenceBoundary(surfaceID As Integer, boundaryID As Integer) As Boolean
            For i = 0 To AppliedSurfaceSurfaceIDs.Count - 1
                If (AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes every pair with this boundary ID, whatever its surface, walking backwards over
        ''' both lists at once.
        ''' </summary>
        Public Sub RemoveAllReferenceBoundary(boundaryID As Integer)
            For i = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                If (AppliedSurfaceBoundaryIDs(i) = boundaryID) Then
                    AppliedSurfaceSurfaceIDs.RemoveAt(i)
                    AppliedSurfaceBoundaryIDs.RemoveAt(i)
                End If
            Next
        End Sub

        Public Sub RemoveReferenceBoundary(surfaceID As Integer, boundaryID As Integer)
            For i = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                If (AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID) Then
                    AppliedSurfaceSurfaceIDs.RemoveAt(i)
                    AppliedSurfaceBoundaryIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' True when the id is one of the surfaces or surface boundaries this BC is applied to.
        ''' </summary>
        Public Function IsUsedBy(surfaceOrBoundaryID As Integer) As Boolean
            ' The single ID is looked up in both lists, so a surface ID that happens to equal some
            ' boundary ID also returns True.
            Return AppliedSurfaceSurfaceIDs.Contains(surfaceOrBoundaryID) OrElse AppliedSurfaceBoundaryIDs.Contains(surfaceOrBoundaryID)
        End Function

        ''' <summary>
        ''' One flag per stage; without staging the BC counts in every stage.
        ''' </summary>
        Public ReadOnly Property IncludeInStagesList As List(Of Boolean)
            Get
                ' With staging on, the stored list itself is returned, so changes made to the
                ' result change this boundary condition.
                If blnStage_CBC AndAlso StageValueList_CBC IsNot Nothing Then Return StageValueList_CBC
                ' Otherwise, returns a new list of True flags: one entry when no flags are stored,
                ' else as many entries as are stored. Example: with staging off and three stored
                ' flags, the result is [True, True, True].
                Return Enumerable.Repeat(True, If(StageValueList_CBC Is Nothing, 1, Math.Max(1, StageValueList_CBC.Count))).ToList()
            End Get
        End Property

        ''' <summary>
        ''' 2D reference check: a segment, or else a point (stored as a boundary reference). With
        ''' treatZeroFluxAsUnassigned a zero flux BC counts as not assigned.
        ''' </summary>
        Public Function ContainRefSegment(segmentID As Integer, isSegment As Boolean, treatZeroFluxAsUnassigned As Boolean) As Boolean
            ' Me(...) is the class's default indexer for the current software ID; when it equals
            ' Zero_Flux and treatZeroFluxAsUnassigned is set, nothing counts as referenced.
            If treatZeroFluxAsUnassigned AndAlso Me(GlobalSettings.SoftwareID) = SVSBCSettings.USER_BC_TYPE.Zero_Flux Then Return False
            ' A segment is looked up in AppliedSegmentIDs; a point is looked up in
            ' AppliedSurfaceBoundaryIDs alone, with no surface ID involved.
            If isSegment Then Return ContainsReferenceSegment(segmentID)
            Return AppliedSurfaceBoundaryIDs.Contains(segmentID)
        End Function

        Public Function ContainRefSidewall(surfaceID As Integer, segmentID As Integer, treatZeroFluxAsUnassigned As Boolean) As Boolean
            ' Applies the same zero-flux rule as ContainRefSegment, then looks up the (layer,
            ' segment) pair.
            If treatZeroFluxAsUnassigned AndAlso Me(GlobalSettings.SoftwareID) = SVSBCSettings.USER_BC_TYPE.Zero_Flux Then Return False
            Return ContainsReferenceSidewall(surfaceID, segmentID)
        End Function

        Public Function ContainRefPoint(surfaceID As Integer, pointID As Integer, treatZeroFluxAsUnassigned As Boolean) As Boolean
            If treatZeroFluxAsUnassigned AndAlso Me(GlobalSettings.SoftwareID) = SVSBCSettings.USER_BC_TYPE.Zero_Flux Then Return False
            ' Points are stored as (surface, boundary) pairs, so pointID is matched against the
            ' boundary list together with the surface.
            Return ContainsReferenceBoundary(surfaceID, pointID)
        End Function

        ''' <summary>
        ''' Empties all five lists, which leaves each pair aligned at length zero.
        ''' </summary>
        Public Sub ClearAllReferences()
            AppliedSegmentIDs.Clear()
            AppliedSidewallSegmentIDs.Clear()
            AppliedSidewallLayerIDs.Clear()
            AppliedSurfaceSurfaceIDs.Clear()
            AppliedSurfaceBoundaryIDs.Clear()
        End Sub

        ''' <summary>
        ''' Renames a surface only in the surface-boundary pairs; the sidewall lists are handled by
        ''' ReplaceLayerID.
        ''' </summary>
        Public Sub ReplaceSurfaceID(oldSurfaceID As Integer, newSurfaceID As Integer)
            For i = 0 To AppliedSurfaceSurfaceIDs.Count - 1
                If (AppliedSurfaceSurfaceIDs(i) = oldSurfaceID) Then
                    AppliedSurfaceSurfaceIDs(i) = newSurfaceID
                End If
            Next
            ' The pond reference surface follows the rename only when the SVFLUX type is
            ' GroundSurfacePond or GroundSurfacePond_Constant; for other types it is left
            ' unchanged.
            If (Me(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse Me(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant) Then
                If (Me._SurfacePond_RefSurface = oldSurfaceID) Then
                    Me._SurfacePond_RefSurface = newSurfaceID
                End If
            End If
        End Sub

        ''' <summary>
        ''' Swaps two surface IDs with three renames through the temporary value -17. Example with 3
        ''' and 5: 3 becomes -17, then 5 becomes 3, then -17 becomes 5. Two direct renames would
        ''' merge both into one ID.
        ''' </summary>
        Public Sub SwapSurfaceID(surfaceID1 As Integer, surfaceID2 As Integer)
            Me.ReplaceSurfaceID(surfaceID1, -17)
            Me.ReplaceSurfaceID(surfaceID2, surfaceID1)
            Me.ReplaceSurfaceID(-17, surfaceID2)
        End Sub

        ''' <summary>
        ''' Loops to the sidewall segment count while editing the layer list, relying on the two
        ''' lists having equal length.
        ''' </summary>
        Public Sub ReplaceLayerID(oldLayerID As Integer, newLayerID As Integer)
            For i = 0 To AppliedSidewallSegmentIDs.Count - 1
                If (AppliedSidewallLayerIDs(i) = oldLayerID) Then
                    AppliedSidewallLayerIDs(i) = newLayerID
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same three-step swap through -17 as SwapSurfaceID, applied to the sidewall layer IDs.
        ''' </summary>
        Public Sub SwapLayerID(LayerID1 As Integer, LayerID2 As Integer)
            Me.ReplaceLayerID(LayerID1, -17)
            Me.ReplaceLayerID(LayerID2, LayerID1)
            Me.ReplaceLayerID(-17, LayerID2)
        End Sub

        ''' <summary>
        ''' Calls the BC type getter for the given software and compares the result with that
        ''' software's No_BC value; any other software ID throws NotSupportedException.
        ''' </summary>
        Public Function Is_NoBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
            Dim ret As Boolean
            If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                ret = (Me.GetSVFluxBCType() = SVSBCSettings.BC_TYPE_SVFLUX.No_BC)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                ret = (Me.GetSVHeatBCType() = SVSBCSettings.BC_TYPE_SVHEAT.No_BC)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then
                ret = (Me.GetSVAirFlowBCType() = SVSBCSettings.BC_TYPE_SVAIRFLOW.No_BC)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) Then
                ret = (Me.GetChemFluxBCType() = SVSBCSettings.BC_TYPE_CHEMFLUX.No_BC)
            Else
                Throw New NotSupportedException("Not support the method of Is_NoBC for softwareId" & softwareID)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Same dispatch as Is_NoBC, but tests for each software's Continue value instead.
        ''' </summary>
        Public Function Is_ContinueBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
            Dim ret As Boolean
            If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                ret = (Me.GetSVFluxBCType() = SVSBCSettings.BC_TYPE_SVFLUX.Continue)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                ret = (Me.GetSVHeatBCType() = SVSBCSettings.BC_TYPE_SVHEAT.Continue)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then
                ret = (Me.GetSVAirFlowBCType() = SVSBCSettings.BC_TYPE_SVAIRFLOW.Continue)
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) Then
                ret = (Me.GetChemFluxBCType() = SVSBCSettings.BC_TYPE_CHEMFLUX.Continue)
            Else
                Throw New NotSupportedException("Not support the method of Is_ContinueBC for softwareId" & softwareID)
            End If
            Return ret
        End Function

    End Class

End Class
End Namespace
