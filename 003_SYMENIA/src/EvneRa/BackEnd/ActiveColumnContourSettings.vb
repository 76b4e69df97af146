' Holds contour settings for colouring the active columns of 3D sliding masses, with a separate
' value range, level count and digit count for each pair of sliding mass (method index) and column
' variable. Initialize scans each sliding mass's active columns for per-variable extremes and
' stores them as both the default and the active range. MethodIndex and VariableIndex then pick
' the current slot for every range, level and digit member. ColumnValue reads the matching
' quantity from a column, while GetVariableList and GetVariableName turn a variable index into a
' display name that depends on the model's blast-disturbance setting, dimension and soils.
' SetRange, the level and digit setters and the XML string properties write into the current slot
' and push the result to the base class color map.
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.EvneRa.BackEnd.CriticalSurface

Namespace EvneRa.BackEnd
    <Serializable()> Partial Public Class ActiveColumnContourSettings
        Inherits SYMENIA.SYMENIABaseClass.SYMENIAContourSettings
        ''' <summary>
        ''' Level count that Initialize gives to every (mass, variable) slot; changing it later only
        ''' affects later Initialize calls.
        ''' </summary>
        Public DefaultLevel As Integer = 20
        ''' <summary>
        ''' Selects the variable (0 to 17) in the second dimension of every per-slot array;
        ''' ColumnValue, the range properties and the level and digit properties all read it.
        ''' </summary>
        Public VariableIndex As Integer = 0
        Public ShowContours As Boolean = True
        Public ShowGrid As Boolean = True
        Public showSummaryLegend As Boolean = True
        Public showSingleColumnLegend As Boolean = True
        Public showContourLegend As Boolean = True

        ''' <summary>
        ''' Number of sliding masses seen by the last Initialize call.
        ''' </summary>
        Private totalMethods As Integer
        ''' <summary>
        ''' Highest variable index, not a count: 17 means indices 0 to 17, eighteen variables. It is
        ''' the upper bound both for sizing the arrays and for the variable loop in Initialize.
        ''' </summary>
        Private totalVariables As Integer
        ''' <summary>
        ''' Computed range per slot, indexed (mass, variable, k), with k 0 the maximum and k 1 the
        ''' minimum; kept apart from _contourMaxMin so the computed values stay available after the
        ''' active range is changed.
        ''' </summary>
        Private _DefaultMaxMin As Double(,,)
        ''' <summary>
        ''' Active range with the same layout as _DefaultMaxMin; SetRange writes it and MaxValue and
        ''' MinValue read it.
        ''' </summary>
        Private _contourMaxMin As Double(,,)
        ''' <summary>
        ''' Level count per (mass, variable); it sets the size of the level array built in
        ''' TemporarySetColorMapContourLevelsHelper.
        ''' </summary>
        Private _contourNumLevels As Integer(,)
        ''' <summary>
        ''' Digit count per (mass, variable), handed to the color map as Digits.
        ''' </summary>
        Private _contourDigits As Integer(,)
        Private _methodIndex As Integer
        Private _initialColorScheme As SYMENIA.SVSFEModels.GeneralDEF.COLOR_SCHEME
        ''' <summary>
        ''' Blast-disturbance flag captured by Initialize; it decides whether ColumnValue reads
        ''' index 15 as the disturbance factor or the ALM zone.
        ''' </summary>
        Private _isBlastDisturbanceUsed As Boolean = True

        ''' <summary>
        ''' Not written to XML; MemberCopy gives a copy its own clone of the column.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public SelectedColumn As SYMENIA.SVSFEModels.EvneRa.S3D.Model.oneColumn = Nothing
        <System.Xml.Serialization.XmlIgnore()>
        Public rotationAngle As Double

        ''' <summary>
        ''' totalVariables is set to 17 so Initialize covers indices 0 to 17; no arrays exist until
        ''' Initialize or the XML setters create them.
        ''' </summary>
        Public Sub New()
            totalVariables = 17
            _methodIndex = 0
            ShowContourLabel = False
            ContourTemplateKey = 395
        End Sub
        ''' <summary>
        ''' The new instance is filled through MemberCopy, so it receives arrays copied element by
        ''' element rather than shared ones.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim copy As New ActiveColumnContourSettings
            copy.MemberCopy(Me)
            Return copy
        End Function
        Public Overrides Sub MemberCopy(obj As Object)
            ' The guard matters because each array is first set to Nothing and then rebuilt from
            ' temp; copying an instance onto itself would read the just-cleared arrays and lose
            ' every stored range.
            If Not (ReferenceEquals(Me, obj)) Then
                MyBase.MemberCopy(obj)
                ' CType throws InvalidCastException when obj is a different type.
                Dim temp As ActiveColumnContourSettings = CType(obj, ActiveColumnContourSettings)
                DefaultLevel = temp.DefaultLevel
                VariableIndex = temp.VariableIndex
                ShowContours = temp.ShowContours
                ShowGrid = temp.ShowGrid
                showSummaryLegend = temp.showSummaryLegend
                showSingleColumnLegend = temp.showSingleColumnLegend
                showContourLegend = temp.showContourLegend

                totalMethods = temp.totalMethods
                totalVariables = temp.totalVariables
                _initialColorScheme = temp._initialColorScheme
                _isBlastDisturbanceUsed = temp._isBlastDisturbanceUsed

                ' Each array is rebuilt with the source's own lengths and filled element by
                ' element, so later edits to either instance don't reach the other; a Nothing
                ' source array leaves Nothing here.
                _DefaultMaxMin = Nothing
                If (Not temp._DefaultMaxMin Is Nothing) Then
                    ReDim _DefaultMaxMin(temp._DefaultMaxMin.GetLength(0) - 1, temp._DefaultMaxMin.GetLength(1) - 1, temp._DefaultMaxMin.GetLength(2) - 1)
                    For i = 0 To temp._DefaultMaxMin.GetLength(0) - 1
                        For j = 0 To temp._DefaultMaxMin.GetLength(1) - 1
                            For k = 0 To temp._DefaultMaxMin.GetLength(2) - 1
                                _DefaultMaxMin(i, j, k) = temp._DefaultMaxMin(i, j, k)
                            Next
                        Next
                    Next
                End If


                _contourMaxMin = Nothing
                If (Not temp._contourMaxMin Is Nothing) Then
                    ReDim _contourMaxMin(temp._contourMaxMin.GetLength(0) - 1, temp._contourMaxMin.GetLength(1) - 1, temp._contourMaxMin.GetLength(2) - 1)
                    For i = 0 To temp._contourMaxMin.GetLength(0) - 1
                        For j = 0 To temp._contourMaxMin.GetLength(1) - 1
                            For k = 0 To temp._contourMaxMin.GetLength(2) - 1
                                _contourMaxMin(i, j, k) = temp._contourMaxMin(i, j, k)
                            Next
                        Next
                    Next
                End If

                _contourNumLevels = Nothing
                If (Not temp._contourNumLevels Is Nothing) Then
                    ReDim _contourNumLevels(temp._contourNumLevels.GetLength(0) - 1, temp._contourNumLevels.GetLength(1) - 1)
                    For i = 0 To temp._contourNumLevels.GetLength(0) - 1
                        For j = 0 To temp._contourNumLevels.GetLength(1) - 1
                            _contourNumLevels(i, j) = temp._contourNumLevels(i, j)
                        Next
                    Next
                End If

                _contourDigits = Nothing
                If (Not temp._contourDigits Is Nothing) Then
                    ReDim _contourDigits(temp._contourDigits.GetLength(0) - 1, temp._contourDigits.GetLength(1) - 1)
                    For i = 0 To temp._contourDigits.GetLength(0) - 1
                        For j = 0 To temp._contourDigits.GetLength(1) - 1
                            _contourDigits(i, j) = temp._contourDigits(i, j)
                        Next
                    Next
                End If
                _methodIndex = temp._methodIndex

                ' The column is copied through its Clone so the two settings objects don't hold
                ' the same column object.
                If temp.SelectedColumn IsNot Nothing Then
                    SelectedColumn = CType(temp.SelectedColumn.Clone, SYMENIA.SVSFEModels.EvneRa.S3D.Model.oneColumn)
                Else
                    SelectedColumn = Nothing
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds display names in the order of the data indices ColumnValue uses, so a list
        ''' position equals a variable index. Names are appended: a Nothing list is replaced through
        ''' ByRef, while an existing list keeps its old items ahead of these.
        ''' </summary>
        Public Sub GetVariableList(ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByRef varList As System.Collections.Generic.List(Of String))
            If IsNothing(varList) Then varList = New System.Collections.Generic.List(Of String)

            ' Positions 0 to 12 are always present and match indices 0 to 12 in ColumnValue.
            varList.Add("Material")
            varList.Add("Cohesion")
            varList.Add("Friction Angle")
            varList.Add("Normal Force")
            varList.Add("Shear Resistance")
            varList.Add("Shear Resistance Mobilized")
            varList.Add("Pore Water Pressure")
            varList.Add("Excess PWP")
            varList.Add("Matric Suction")
            varList.Add("m-alpha")

            varList.Add("Weight")
            varList.Add("Column Height")
            varList.Add("Area")

            ' With totalVariables at 17 this always adds the anisotropy name at position 13; a
            ' value below 13 loaded from XML would drop it and move every later name down by one.
            If totalVariables >= 13 Then
                varList.Add("Angle of Anisotropy")
            End If
            varList.Add("Triggering FOS")

            ' With blast disturbance on, positions 15 and 16 hold the disturbance factor and
            ' distance names, matching data indices 15 and 16.
            If ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed = True Then
                varList.Add("Disturbance Factor")
            End If
            If ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed = True Then
                varList.Add("Distance to Ground")
            End If
            ' ALM Color goes last, so its position follows the blast setting: on gives 17,
            ' matching Case 17 in ColumnValue; off gives 15, which ColumnValue reads as the ALM
            ' zone when _isBlastDisturbanceUsed is False. It is listed only for 3D models with at
            ' least one soil of the four anisotropic linear strength kinds.
            If ds.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim anyAnisotropic As Boolean = False
                ' A Nothing soil list counts as having no anisotropic soil.
                If Not ds.SoilInfoList Is Nothing Then
                    For Each osoil As SVSFEModels.Materials.OneSoil In ds.SoilInfoList
                        If osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                            anyAnisotropic = True
                            Exit For
                        End If
                    Next
                End If
                If (anyAnisotropic) Then
                    varList.Add("ALM Color")
                End If
            End If

        End Sub
        ''' <summary>
        ''' Maps VariableIndex by fixed index rather than through GetVariableList. Indices outside 0
        ''' to 17 give a single space, not an empty string.
        ''' </summary>
        Public Function GetVariableName(ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource) As String
            Dim vName As String
            Select Case VariableIndex
                Case 0
                    vName = "Material"
                Case 1
                    vName = "Cohesion"
                Case 2
                    vName = "Friction Angle"
                Case 3
                    vName = "Normal Force"
                Case 4
                    vName = "Shear Resistance"
                Case 5
                    vName = "Shear Resistance Mobilized"
                Case 6
                    vName = "Pore Water Pressure"
                Case 7
                    vName = "Excess PWP"
                Case 8
                    vName = "Matric Suction"
                Case 9
                    vName = "m-alpha"
                Case 10
                    vName = "Weight"
                Case 11
                    vName = "Column Height"
                Case 12
                    vName = "Area"
                Case 13
                    vName = "Angle of Anisotropy"
                Case 14
                    vName = "Triggering FOS"
                ' Index 15 reads ALM Color for any 3D model with an anisotropic soil when blast
                ' disturbance is off.
                Case 15
                    If ds.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                        Dim anyAnisotropic As Boolean = False
                        If Not ds.SoilInfoList Is Nothing Then
                            For Each osoil As SVSFEModels.Materials.OneSoil In ds.SoilInfoList
                                If osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 OrElse osoil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                                    anyAnisotropic = True
                                    Exit For
                                End If
                            Next
                        End If
                        If anyAnisotropic = True Then
                            vName = "ALM Color"
                        Else
                            vName = "Disturbance Factor"
                        End If
                    Else
                        vName = "Disturbance Factor"
                    End If
                ' Indices 16 and 17 name fixed variables whatever the model settings are.
                Case 16
                    vName = "Distance to Ground"
                Case 17
                    vName = "ALM Color"
                Case Else
                    vName = " "
            End Select
            Return vName
        End Function

        ''' <summary>
        ''' Returns the name at position vIndex of the list built for this model, so one index can
        ''' give different names for models with different blast or soil settings.
        ''' </summary>
        Public Function GetVariableNameFromVariableIndex(ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, vIndex As Integer) As String
            Dim varList As New System.Collections.Generic.List(Of String)
            Call GetVariableList(ds, varList)
            ' Positions at or past the end of the list give an empty string.
            If vIndex < varList.Count Then
                Return varList(vIndex)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the first list position whose name matches exactly and case-sensitively, or -1
        ''' when none matches. Example: with blast disturbance off, "ALM Color" in a 3D anisotropic
        ''' model gives 15.
        ''' </summary>
        Public Function GetVariableIndexFromVariableName(ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, vname As String) As Integer
            Dim varList As New System.Collections.Generic.List(Of String)
            Call GetVariableList(ds, varList)
            For index = 0 To varList.Count - 1
                If varList(index).Equals(vname) Then
                    Return index
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Must run before any range, level or digit member is read, because it creates the arrays.
        ''' A Nothing or empty list leaves every array and count as it was.
        ''' </summary>
        Public Sub Initialize(criticalMass3DList As System.Collections.Generic.List(Of SYMENIA.SVSFEModels.EvneRa.S3D.Model.SlidingMass3D), ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource)
            If Not criticalMass3DList Is Nothing Then
                If criticalMass3DList.Count > 0 Then

                    totalMethods = criticalMass3DList.Count
                    ' Captured here so later ColumnValue calls read index 15 the same way the
                    ' ranges were built, even if the model setting changes afterwards.
                    _isBlastDisturbanceUsed = ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed
                    ' ReDim takes upper bounds: with 3 masses and totalVariables 17, the arrays
                    ' hold mass rows 0 to 3, variable columns 0 to 17 and two entries (max, min)
                    ' in the last dimension, while the loop below fills rows 0 to 2.
                    ReDim _DefaultMaxMin(totalMethods, totalVariables, 1)
                    ReDim _contourMaxMin(totalMethods, totalVariables, 1)
                    ReDim _contourNumLevels(totalMethods, totalVariables)
                    ReDim _contourDigits(totalMethods, totalVariables)

                    Dim minV, maxV As Double
                    Dim criticalMass3D As SYMENIA.SVSFEModels.EvneRa.S3D.Model.SlidingMass3D
                    Dim columnSoil As SYMENIA.SVSFEModels.EvneRa.S3D.Model.oneColumn
                    For iMethod As Integer = 0 To criticalMass3DList.Count - 1
                        criticalMass3D = CType(criticalMass3DList(iMethod), SYMENIA.SVSFEModels.EvneRa.S3D.Model.SlidingMass3D)
                        ' The inclusive upper bound visits every variable index from 0 to
                        ' totalVariables.
                        For iContourVariabl As Integer = 0 To totalVariables

                            ' Single limits rather than Double limits keep these sentinels finite
                            ' when stored with CSng below. When no column contributes, the stored
                            ' maximum stays below the minimum. This happens for Material, for
                            ' an empty column list, and for index 14 when no column
                            ' has liquefaction data.
                            minV = Single.MaxValue
                            maxV = -Single.MaxValue
                            If (criticalMass3D.ActiveColumns.Count > 0) Then
                                For iCol As Integer = 0 To criticalMass3D.ActiveColumns.Count - 1
                                    columnSoil = criticalMass3D.ActiveColumns(iCol)
                                    Select Case iContourVariabl
                                        Case 0  'Material
                                            'nothing to do here
                                        Case 17
                                            If (columnSoil.ALM_Zone > maxV) Then
                                                maxV = columnSoil.ALM_Zone
                                            End If
                                            If (columnSoil.ALM_Zone < minV) Then
                                                minV = columnSoil.ALM_Zone
                                            End If
                                        Case 1 'C
                                            If (columnSoil.ShearStength.c > maxV) Then
                                                maxV = columnSoil.ShearStength.c
                                            End If
                                            If (columnSoil.ShearStength.c < minV) Then
                                                minV = columnSoil.ShearStength.c
                                            End If
                                        Case 2 'Phi
                                            ' Friction angle is held in radians; it is converted
                                            ' to degrees and rounded to Single before comparing,
                                            ' so 0.5236 rad gives 30.0, the same degree scale
                                            ' ColumnValue returns.
                                            If (CSng(columnSoil.ShearStength.Phai * 180 / Math.PI) > maxV) Then
                                                maxV = CSng(columnSoil.ShearStength.Phai * 180 / Math.PI)
                                            End If
                                            If (CSng(columnSoil.ShearStength.Phai * 180 / Math.PI) < minV) Then
                                                minV = CSng(columnSoil.ShearStength.Phai * 180 / Math.PI)
                                            End If
                                        Case 3 'Normalforce
                                            If (columnSoil.N > maxV) Then
                                                maxV = columnSoil.N
                                            End If
                                            If (columnSoil.N < minV) Then
                                                minV = columnSoil.N
                                            End If
                                        Case 4 'Shear Resistance
                                            If (columnSoil.S > maxV) Then
                                                maxV = columnSoil.S
                                            End If
                                            If (columnSoil.S < minV) Then
                                                minV = columnSoil.S
                                            End If
                                        Case 5 'Shear Resistance Mobilized
                                            If (columnSoil.Sm > maxV) Then
                                                maxV = columnSoil.Sm
                                            End If
                                            If (columnSoil.Sm < minV) Then
                                                minV = columnSoil.Sm
                                            End If
                                        Case 6 'Pore Water Pressure
                                            If (columnSoil.u > maxV) Then
                                                maxV = columnSoil.u
                                            End If
                                            If (columnSoil.u < minV) Then
                                                minV = columnSoil.u
                                            End If
                                        Case 7 'Excess PWP
                                            If (columnSoil.WaterPressuretforBBar > maxV) Then
                                                maxV = columnSoil.WaterPressuretforBBar
                                            End If
                                            If (columnSoil.WaterPressuretforBBar < minV) Then
                                                minV = columnSoil.WaterPressuretforBBar
                                            End If
                                        Case 8 'SuctionStress
                                            If (columnSoil.Suction > maxV) Then
                                                maxV = columnSoil.Suction
                                            End If
                                            If (columnSoil.Suction < minV) Then
                                                minV = columnSoil.Suction
                                            End If
                                        Case 9 'm-alfa
                                            If (columnSoil.malfa > maxV) Then
                                                maxV = columnSoil.malfa
                                            End If
                                            If (columnSoil.malfa < minV) Then
                                                minV = columnSoil.malfa
                                            End If
                                        Case 10 'Weight
                                            If (columnSoil.Weight > maxV) Then
                                                maxV = columnSoil.Weight
                                            End If
                                            If (columnSoil.Weight < minV) Then
                                                minV = columnSoil.Weight
                                            End If
                                        Case 11
                                            If (columnSoil.Height > maxV) Then
                                                maxV = columnSoil.Height
                                            End If
                                            If (columnSoil.Height < minV) Then
                                                minV = columnSoil.Height
                                            End If
                                        Case 12
                                            If (columnSoil.BaseArea > maxV) Then
                                                maxV = columnSoil.BaseArea
                                            End If
                                            If (columnSoil.BaseArea < minV) Then
                                                minV = columnSoil.BaseArea
                                            End If
                                        Case 13
                                            If (columnSoil.AnisotropyAngle > maxV) Then
                                                maxV = columnSoil.AnisotropyAngle
                                            End If
                                            If (columnSoil.AnisotropyAngle < minV) Then
                                                minV = columnSoil.AnisotropyAngle
                                            End If
                                        Case 14
                                            If columnSoil.LiquefactionInfo Is Nothing Then
                                                ' Continue For applies to the innermost loop, so
                                                ' only this column is skipped and the scan moves on
                                                ' to the next column.
                                                Continue For
                                            End If

                                            If (columnSoil.LiquefactionInfo.FOS_Triggering > maxV) Then
                                                maxV = columnSoil.LiquefactionInfo.FOS_Triggering
                                            End If
                                            If (columnSoil.LiquefactionInfo.FOS_Triggering < minV) Then
                                                minV = columnSoil.LiquefactionInfo.FOS_Triggering
                                            End If
                                        Case 15
                                            ' Reads the model setting directly, while ColumnValue
                                            ' uses _isBlastDisturbanceUsed; within one Initialize
                                            ' call both come from the same setting.
                                            If (ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed) Then
                                                Dim localDisturbanceFactor As Single
                                                localDisturbanceFactor = columnSoil.DisturbanceFactor
                                                If (localDisturbanceFactor > maxV) Then
                                                    maxV = localDisturbanceFactor
                                                End If
                                                If (localDisturbanceFactor < minV) Then
                                                    minV = localDisturbanceFactor
                                                End If
                                            Else
                                                ' With blast disturbance off, index 15 ranges over
                                                ' ALM zone values, the same quantity as index 17.
                                                If (columnSoil.ALM_Zone > maxV) Then
                                                    maxV = columnSoil.ALM_Zone
                                                End If
                                                If (columnSoil.ALM_Zone < minV) Then
                                                    minV = columnSoil.ALM_Zone
                                                End If
                                            End If
                                        Case 16
                                            If (columnSoil.DistanceToGround > maxV) Then
                                                maxV = columnSoil.DistanceToGround
                                            End If
                                            If (columnSoil.DistanceToGround < minV) Then
                                                minV = columnSoil.DistanceToGround
                                            End If
                                        Case Else
                                            ' Reached only for an index above 17, which needs
                                            ' totalVariables above 17; the message then appears
                                            ' once per column.
                                            MessageBox.Show("Wrong Variable index!", "Active Column Contouring", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    End Select
                                Next
                            End If

                            ' Stored as Single values, so the extremes are rounded to single
                            ' precision; for example, 0.1 becomes about 0.100000001.
                            _DefaultMaxMin(iMethod, iContourVariabl, 0) = CSng(maxV)  'max
                            _DefaultMaxMin(iMethod, iContourVariabl, 1) = CSng(minV)  'min

                            'Default number of Levels always is set to 20 for Active Column Contouring
                            _contourNumLevels(iMethod, iContourVariabl) = Me.DefaultLevel

                            ' Digits start at -1. The same array slots are passed as both the
                            ' input range and level count and as the trailing arguments of
                            ' MakeNiceContourSettings.
                            _contourDigits(iMethod, iContourVariabl) = -1
                            Me.MakeNiceContourSettings(_DefaultMaxMin(iMethod, iContourVariabl, 1), _DefaultMaxMin(iMethod, iContourVariabl, 0), _contourNumLevels(iMethod, iContourVariabl), _
                                      _DefaultMaxMin(iMethod, iContourVariabl, 1), _DefaultMaxMin(iMethod, iContourVariabl, 0), _contourNumLevels(iMethod, iContourVariabl), _contourDigits(iMethod, iContourVariabl))

                            ' The active range starts equal to the default, so DefaultMaxValue and
                            ' DefaultMinValue still report this computed range after SetRange
                            ' changes the active one.
                            _contourMaxMin(iMethod, iContourVariabl, 0) = _DefaultMaxMin(iMethod, iContourVariabl, 0)
                            _contourMaxMin(iMethod, iContourVariabl, 1) = _DefaultMaxMin(iMethod, iContourVariabl, 1)
                        Next
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the current VariableIndex.
        ''' </summary>
        Public Function ColumnValue(aColumn As SYMENIA.SVSFEModels.EvneRa.S3D.Model.oneColumn) As Double
            Return Me.ColumnValue(aColumn, VariableIndex)
        End Function

        ''' <summary>
        ''' Maps a variable index to a quantity on the column. Index 0 (Material) and unknown
        ''' indices return 0, the unknown ones after an error message; index 14 returns NaN for a
        ''' column without liquefaction data.
        ''' </summary>
        Public Function ColumnValue(aColumn As SYMENIA.SVSFEModels.EvneRa.S3D.Model.oneColumn, variableIndex As Integer) As Double
            Dim ccValue As Double
            Select Case variableIndex
                Case 1
                    ccValue = aColumn.ShearStength.c           'Cohesion
                Case 2
                    ccValue = aColumn.ShearStength.Phai * 180 / Math.PI       'Friction angle 
                Case 3
                    ccValue = aColumn.N             'Normalforce
                Case 4
                    ccValue = aColumn.S          'Shear Resistance
                Case 5
                    ccValue = aColumn.Sm      'Shear Resistance Mobilized
                Case 6
                    ccValue = aColumn.u              'Pore Water Pressure
                Case 7
                    ccValue = aColumn.WaterPressuretforBBar     'Excess PWP
                Case 8
                    ccValue = aColumn.Suction     'Matric Suction
                Case 9
                    ccValue = aColumn.malfa     'm-alpha
                Case 10
                    ccValue = aColumn.Weight        'Weight   
                Case 11
                    ccValue = aColumn.Height     'Height   
                Case 12
                    ccValue = aColumn.BaseArea      'Area   
                Case 13
                    ccValue = aColumn.AnisotropyAngle      'Anisotropy
                Case 14
                    ccValue = If(aColumn.LiquefactionInfo Is Nothing, Double.NaN, aColumn.LiquefactionInfo.FOS_Triggering)
                Case 15
                    ' Uses the flag captured by Initialize, not the model's current setting.
                    ccValue = If(_isBlastDisturbanceUsed, aColumn.DisturbanceFactor, aColumn.ALM_Zone)      'Disturbance
                Case 16
                    ccValue = aColumn.DistanceToGround      'DistanceToGround
                Case 17
                    ccValue = aColumn.ALM_Zone      'Anisotropy
                Case 0                            'Material
                    'nothing to do here
                Case Else
                    MessageBox.Show("Wrong Variable index!", "Active Column Contouring", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select

            Return ccValue

        End Function

        ''' <summary>
        ''' Not written to XML, so a deserialized instance starts at mass 0, as set by the
        ''' constructor.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property MethodIndex() As Integer
            Get
                Return _methodIndex
            End Get
            Set(ByVal value As Integer)
                _methodIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the computed maximum for the current mass and variable; it fails when no arrays
        ''' exist yet or when either index is past the array bounds.
        ''' </summary>
        Public Function DefaultMaxValue() As Double
            Return _DefaultMaxMin(_methodIndex, VariableIndex, 0)
        End Function

        Public Function DefaultMinValue() As Double
            Return _DefaultMaxMin(_methodIndex, VariableIndex, 1)
        End Function

        <System.Xml.Serialization.XmlElement("Default_MaxMin_List")>
        Public Property XMLDefaultMaxMin() As String
            Get
                Return Conversion.Array3DToString(_DefaultMaxMin, -1)
            End Get
            Set(ByVal value As String)
                _DefaultMaxMin = Conversion.StringToArray3D_Double(value)
                ' The upper bound of the variable dimension is kept, not its length: an array with
                ' 18 variable columns sets 17, matching the constructor value and the range later
                ' used by Initialize and GetVariableList.
                totalVariables = _DefaultMaxMin.GetUpperBound(1)
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("MaxMin_List")> _
        Public Property XMLMaxMin() As String
            Get
                Return Conversion.Array3DToString(_contourMaxMin, -1)
            End Get
            Set(ByVal value As String)
                _contourMaxMin = Conversion.StringToArray3D_Double(value)
                ' The setter checks that both arrays exist and that the current indices fit before
                ' calling SetRange, so it works whichever arrays are already loaded; SetRange then
                ' rebuilds the color-map levels for the current slot.
                If Not _contourNumLevels Is Nothing AndAlso Not _contourMaxMin Is Nothing Then
                    If _methodIndex < _contourMaxMin.GetLength(0) AndAlso VariableIndex < _contourMaxMin.GetLength(1) Then
                        SetRange(_contourMaxMin(_methodIndex, VariableIndex, 1), _
                                  _contourMaxMin(_methodIndex, VariableIndex, 0))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Entry 0 of the last dimension holds the maximum and entry 1 the minimum.
        ''' </summary>
        Public ReadOnly Property MaxValue() As Double
            Get
                Return _contourMaxMin(_methodIndex, VariableIndex, 0)
            End Get
        End Property

        Public ReadOnly Property MinValue() As Double
            Get
                Return _contourMaxMin(_methodIndex, VariableIndex, 1)
            End Get
        End Property

        ''' <summary>
        ''' Parameters come minimum first, while storage puts the maximum at 0. After storing, the
        ''' levels for the current slot are rebuilt so the color map follows the new range.
        ''' </summary>
        Public Sub SetRange(ByVal minimum As Double, ByVal maximum As Double)
            _contourMaxMin(_methodIndex, VariableIndex, 0) = maximum
            _contourMaxMin(_methodIndex, VariableIndex, 1) = minimum
            Call TemporarySetColorMapContourLevelsHelper(Me.MethodIndex, Me.VariableIndex)
        End Sub

        <System.Xml.Serialization.XmlIgnore()>
        Public Property NumContourLevels() As Integer
            Get
                ' Reads the count for the current mass and variable.
                Return _contourNumLevels(_methodIndex, VariableIndex)
            End Get
            Set(ByVal value As Integer)
                ' The count is stored first, and then the current range is reapplied so the level
                ' array is rebuilt with the new count; for example, a range of 0 to 10 with 3
                ' levels gives 0, 5 and 10.
                _contourNumLevels(_methodIndex, VariableIndex) = value
                If Not _contourNumLevels Is Nothing AndAlso Not _contourMaxMin Is Nothing Then
                    If _methodIndex < _contourMaxMin.GetLength(0) AndAlso VariableIndex < _contourMaxMin.GetLength(1) Then
                        SetRange(_contourMaxMin(_methodIndex, VariableIndex, 1), _contourMaxMin(_methodIndex, VariableIndex, 0))
                    End If
                End If
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property ContourDigits() As Integer
            Get
                Return _contourDigits(_methodIndex, VariableIndex)
            End Get
            Set(ByVal value As Integer)
                _contourDigits(_methodIndex, VariableIndex) = value
                ' Also pushes the value to the base class color map so the display uses it
                ' straight away.
                Me.GetColorMap.Digits = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("Num_Levels_List")> _
        Public Property XMLNumLevels() As String
            Get
                Return Conversion.Array2DToString(_contourNumLevels, -1)
            End Get
            Set(ByVal value As String)
                ' Replaces every level count, then reapplies the current slot's range so its
                ' color-map levels use the loaded count.
                _contourNumLevels = Conversion.StringToArray2D_Integer(value)
                If Not _contourNumLevels Is Nothing AndAlso Not _contourMaxMin Is Nothing Then
                    If _methodIndex < _contourMaxMin.GetLength(0) AndAlso VariableIndex < _contourMaxMin.GetLength(1) Then
                        SetRange(_contourMaxMin(_methodIndex, VariableIndex, 1), _
                                _contourMaxMin(_methodIndex, VariableIndex, 0))
                    End If
                End If
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("Num_Digits_List")> _
        Public Property XMLDigits() As String
            Get
                Return Conversion.Array2DToString(_contourDigits, -1)
            End Get
            Set(ByVal value As String)
                _contourDigits = Conversion.StringToArray2D_Integer(value)
                ' Only the current slot's digit count reaches the color map here; other slots take
                ' effect through the ContourDigits setter.
                If Not _contourDigits Is Nothing AndAlso _methodIndex < _contourDigits.GetLength(0) AndAlso VariableIndex < _contourDigits.GetLength(1) Then
                    Me.GetColorMap.Digits = _contourDigits(_methodIndex, VariableIndex)
                End If
            End Set
        End Property

        Public Property InitialColorScheme() As SYMENIA.SVSFEModels.GeneralDEF.COLOR_SCHEME
            Get
                Return _initialColorScheme
            End Get
            Set(ByVal value As SYMENIA.SVSFEModels.GeneralDEF.COLOR_SCHEME)
                _initialColorScheme = value
            End Set
        End Property

        ''' <summary>
        ''' Builds evenly spaced levels from minimum to maximum inclusive. For example, minimum 0,
        ''' maximum 10 and 5 levels give 0, 2.5, 5, 7.5 and 10. A count of 0 gives no levels, and a
        ''' count of 1 gives a single level at the minimum.
        ''' </summary>
        Private Sub TemporarySetColorMapContourLevelsHelper(ByVal methodIndex As Integer, ByVal variableIndex As Integer)
            ' The array length equals the stored level count for the slot.
            Dim newLevels As Double() = New Double(Me._contourNumLevels(methodIndex, variableIndex) - 1) {}
            For i As Integer = 0 To newLevels.Length - 1
                ' Level i is min + i·(max − min)/(n − 1); Math.Max keeps the divisor at least 1,
                ' so a single level avoids dividing by zero.
                newLevels(i) = _contourMaxMin(methodIndex, variableIndex, 1) + ( _
                    i * (_contourMaxMin(methodIndex, variableIndex, 0) - _contourMaxMin(methodIndex, _
                    variableIndex, 1))) / Math.Max(newLevels.Length - 1, 1)
            Next
            ' Hands the finished levels to the base class color map.
            Me.SetColorMapContourLevels(newLevels)
        End Sub

    End Class


    ''' <summary>
    ''' Pairs a display text with an SolrotorFilterModes value.
    ''' </summary>
    <Serializable()> Public Structure FilterModeOptions
        Public Property Text As String
        Public Property Value As SolrotorFilterModes

    End Structure
End Namespace
