' Holds per-layer settings for contour lines: one abstract base class keeps a contour value shared
' by all regions and a list of per-region entries, and one concrete subclass exists per contour
' type. Each subclass supplies only its type, the line key it passes to the base constructor, a
' Clone that goes through the shared MemberCopy, and a shared SetDefaults that styles a line
' template. The base class switches on the overridden type to pick the default value, the
' translated display name and the variable code, so adding a type means adding cases to
' DefaultValue, Name and Var as well. The XmlInclude attributes let XML serialization read and
' write subclass instances declared as the base type.
Imports System.Xml.Serialization

Namespace SVSBEMesh
''' <summary>
''' Settings for a specific contour line
''' </summary>
<System.Serializable()> _
<XmlInclude(GetType(LayerContourLineSettings))> _
<XmlInclude(GetType(WaterTableContourLine))> _
<XmlInclude(GetType(FreezingFrontContourLine))> _
<XmlInclude(GetType(ContaminantFrontContourLine))> _
<XmlInclude(GetType(AirPressureFrontContourLine))> _
<XmlInclude(GetType(IceFrontContourLine))> _
Public MustInherit Class LayerContourLineSettings
    Implements ICloneable


    'Contour line Value (m)
    Private _contourLineValue As Single
    'There is only one Contour Line value for all the regions.
    Public Property ContourLineValue As Single
        Get
            Return _contourLineValue
        End Get
        Set(ByVal value As Single)
            _contourLineValue = value
        End Set
    End Property


    ''' <summary>
    ''' Picks the starting contour value from the overridden type. Assigning Nothing to a Single
    ''' yields 0, so water table, contaminant, air pressure and any unmatched type all default to 0.
    ''' Freezing front gives 32 under IMPERIAL and 0 otherwise, and ice front gives 0.9. Because the
    ''' base constructor calls this, SpecificContourLineType must not depend on state that a
    ''' subclass sets up in its own constructor.
    ''' </summary>
    Private Function DefaultValue(ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE) As Single

        Select Case SpecificContourLineType
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.WATERTABLE
                DefaultValue = Nothing
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.FREEZINGFRONT
                If UnitType = SVSFEModels.GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    DefaultValue = 32
                Else
                    DefaultValue = 0
                End If
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.CONTAMINANTFRONT
                DefaultValue = Nothing
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.AIRPRESSUREFRONT
                DefaultValue = Nothing
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.ICEFRONT
                DefaultValue = 0.9
            Case Else
                DefaultValue = Nothing
        End Select

    End Function

    ''' <summary>
    ''' Returns the display name by looking up a translation key for the overridden type through the
    ''' global language settings; an unmatched type gives an empty string.
    ''' </summary>
    Public Function Name() As String

        Select Case SpecificContourLineType
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.WATERTABLE
                Name = GlobalSettings.Language.Translate("TR_WaterTable")
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.FREEZINGFRONT
                Name = GlobalSettings.Language.Translate("TR_FreezingFront")
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.CONTAMINANTFRONT
                Name = GlobalSettings.Language.Translate("TR_ContaminantFront")
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.AIRPRESSUREFRONT
                Name = GlobalSettings.Language.Translate("TR_AirPressureFront")
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.ICEFRONT
                Name = GlobalSettings.Language.Translate("TR_IceFront")
            Case Else
                Name = ""
        End Select

    End Function

    ''' <summary>
    ''' Returns the variable code for the overridden type. Only the water table depends on the data
    ''' source: it gives um when the source has both HasSVFlux and HasSVAirFlow, and uw when either
    ''' is false. An unmatched type gives an empty string.
    ''' </summary>
    Public Function Var(svDataSource As SVSFEModels.SYMENIAFrontEndModelSource) As String

        Select Case SpecificContourLineType
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.WATERTABLE
                If svDataSource.HasSVFlux AndAlso svDataSource.HasSVAirFlow Then
                    Var = "um"
                Else
                    Var = "uw"
                End If

            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.FREEZINGFRONT
                Var = "Te"
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.CONTAMINANTFRONT
                Var = "c"
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.AIRPRESSUREFRONT
                Var = "ua"
            Case LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.ICEFRONT
                Var = "ice"
            Case Else
                Var = ""
        End Select

    End Function

    ''' <summary>
    ''' An array for each region to know if a Specific Contour needs to be drawn
    ''' So, value(0) is for the wall, value(1) is for the well bore,...
    ''' </summary>
    <XmlArray("SpecificContourLineStructures"), XmlArrayItem("SpecificContourLineStructure")> _
    Public LayerInfoList As Generic.List(Of LayerSettingStructures.WATER_TABLE)

    ''' <summary>
    ''' Each concrete subclass returns one fixed enumeration member here, and DefaultValue, Name and
    ''' Var all branch on it.
    ''' </summary>
    Public MustOverride ReadOnly Property SpecificContourLineType() As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE

    ''' <summary>
    ''' Subclasses implement this by creating an empty instance through their parameterless
    ''' constructor and filling it with MemberCopy.
    ''' </summary>
    Public MustOverride Function Clone() As Object Implements ICloneable.Clone

    'Due to Xml Serialize
    Protected Sub New()

        ' Starts with an empty list, so an object built for deserialization or cloning holds a
        ' list rather than null until its contents are filled in.
        LayerInfoList = New Generic.List(Of LayerSettingStructures.WATER_TABLE)

    End Sub

    ''' <summary>
    ''' Builds one entry per region, all sharing the given line key and visibility, and the loop
    ''' sets no points. For example, 3 regions with blnShow True give entries 0 to 2, each shown. A
    ''' count of zero or less leaves the list empty. The contour value starts at the type's default
    ''' for the unit system.
    ''' </summary>
    Public Sub New(ByVal lineKey As Integer, ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)

        LayerInfoList = New Generic.List(Of LayerSettingStructures.WATER_TABLE)

        _contourLineValue = DefaultValue(UnitType)

        For i As Integer = 0 To totalNumberOfRegions - 1

            Dim info As New LayerSettingStructures.WATER_TABLE
            info.show = blnShow
            info.lineKey = lineKey
            LayerInfoList.Add(info)
        Next

    End Sub

    ''' <summary>
    ''' Returns if there is a least 1 region to draw
    ''' </summary>
    ''' <returns></returns>
    Public Function HasSomethingToDraw() As Boolean

        ' Scans regions in order and stops at the first one that is shown and has at least one
        ' point. A shown region with a null or empty pointsList does not count, and an empty
        ' LayerInfoList yields False.
        Dim bReturn As Boolean = False

        Dim layerInfo As LayerSettingStructures.WATER_TABLE

        For i As Integer = 0 To LayerInfoList.Count - 1

            layerInfo = LayerInfoList(i)

            ' The Nothing test comes before Count, so AndAlso short-circuits and Count is never
            ' read on a null list.
            If layerInfo.show AndAlso Not layerInfo.pointsList Is Nothing AndAlso layerInfo.pointsList.Count > 0 Then
                bReturn = True
                Exit For
            End If

        Next

        Return bReturn

    End Function

    ''' <summary>
    ''' Overwrites only the contour value and leaves the per-region entries and their points as they
    ''' are. Switching the unit system changes the result only for the freezing front, for example
    ''' 32 under IMPERIAL instead of 0.
    ''' </summary>
    Public Sub ResetValueToDefault(ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE)

        _contourLineValue = DefaultValue(UnitType)

    End Sub

    ''' <summary>
    ''' Copies state from another instance into this one for Clone. CType throws an
    ''' InvalidCastException if obj is not a LayerContourLineSettings.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)

        Dim sourceObj As LayerContourLineSettings = CType(obj, LayerContourLineSettings)

        Me._contourLineValue = sourceObj._contourLineValue

        ' The list is rebuilt rather than shared, so editing a clone's entries or points does not
        ' change the source. A null source list leaves a null list here, replacing the empty one
        ' the constructor created.
        Me.LayerInfoList = Nothing
        If Not sourceObj.LayerInfoList Is Nothing Then
            Me.LayerInfoList = New Generic.List(Of LayerSettingStructures.WATER_TABLE)
            For Each layerInfo As LayerSettingStructures.WATER_TABLE In sourceObj.LayerInfoList

                Dim newLayerInfo = New LayerSettingStructures.WATER_TABLE
                newLayerInfo.show = layerInfo.show
                newLayerInfo.lineKey = layerInfo.lineKey
                ' Each points list is copied into a new List(Of Double), so a null list stays null
                ' and an empty list becomes a new empty list.
                newLayerInfo.pointsList = Nothing

                If Not layerInfo.pointsList Is Nothing Then
                    newLayerInfo.pointsList = New Generic.List(Of Double)(layerInfo.pointsList)
                End If

                Me.LayerInfoList.Add(newLayerInfo)

            Next
        End If

    End Sub

End Class

''' <summary>
''' Represents a WaterTable Contour line settings
''' </summary>
<System.Serializable()> _
Public Class WaterTableContourLine
    Inherits LayerContourLineSettings

    Public Sub New(ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)
        ' Passes the fixed line key 199, so every region entry of this type refers to the same
        ' line template.
        MyBase.New(199, totalNumberOfRegions, UnitType, blnShow)
    End Sub

    Private Sub New()
        '-------------------------------------------------------------------------------
        'Mandatory to Serialize Xml
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Set Defaults Values
    ''' </summary>
    ''' <param name="objSYMENIAModel"></param>
    ''' <param name="wt"></param>
    Public Shared Sub SetDefaults(ByVal objSYMENIAModel As Model.LanroRenModel, ByRef wt As LayerSettingStructures.WATER_TABLE)

        ' The caller's entry ends up marked as shown, whatever it was before.
        wt.show = True

        With objSYMENIAModel.viewTemplate.AllLineViewTemplates

            ' Assigns the LineStroke of the template stored under the water-table constant to the
            ' template stored under this entry's own line key, so both templates end up with that
            ' stroke.
            .ItemByKey(wt.lineKey).LineStroke = .ItemByKey(SVSCONSTANTS.VSLINE_WATER_TABLE).LineStroke

        End With

    End Sub

    Public Overrides Function Clone() As Object
        Dim newObj As New WaterTableContourLine

        ' The parameterless constructor has already given newObj an empty list, and MemberCopy
        ' then replaces it with a copy of this instance's entries.
        newObj.MemberCopy(Me)

        Return newObj

    End Function

    Public Overrides ReadOnly Property SpecificContourLineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE
        Get
            ' DefaultValue, Name and Var all select their WATERTABLE branch from this value.
            Return LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.WATERTABLE
        End Get
    End Property

End Class

''' <summary>
''' Represents a Freezing Front Contour line settings
''' </summary>
<System.Serializable()> _
Public Class FreezingFrontContourLine
    Inherits LayerContourLineSettings

    Public Sub New(ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)
        ' Uses line key 117. The contour value defaults to 32 under IMPERIAL and 0 otherwise.
        MyBase.New(117, totalNumberOfRegions, UnitType, blnShow)
    End Sub

    Private Sub New()
        '-------------------------------------------------------------------------------
        'Mandatory to Serialize Xml
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Set Defaults Values
    ''' </summary>
    ''' <param name="objSYMENIAModel"></param>
    ''' <param name="wt"></param>
    Public Shared Sub SetDefaults(ByVal objSYMENIAModel As Model.LanroRenModel, ByRef wt As LayerSettingStructures.WATER_TABLE)

        wt.show = True

        With objSYMENIAModel.viewTemplate.AllLineViewTemplates

            ' Same styling step as the water table, but the stroke comes from the template under
            ' the freezing-front constant.
            .ItemByKey(wt.lineKey).LineStroke = .ItemByKey(SVSCONSTANTS.VSLINE_FREEZING_FRONT).LineStroke

        End With

    End Sub

    Public Overrides Function Clone() As Object
        ' Same cloning pattern as WaterTableContourLine. Each subclass must create its own type
        ' here, or the clone would report a different SpecificContourLineType and so a different
        ' name, code and default.
        Dim newObj As New FreezingFrontContourLine

        newObj.MemberCopy(Me)

        Return newObj

    End Function

    Public Overrides ReadOnly Property SpecificContourLineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE
        Get
            Return LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.FREEZINGFRONT
        End Get
    End Property

End Class

''' <summary>
''' Represents a Cotaminant Front Contour line settings
''' </summary>
<System.Serializable()> _
Public Class ContaminantFrontContourLine
    Inherits LayerContourLineSettings

    Public Sub New(ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)
        ' Uses line key 116. The contour value starts at 0 because DefaultValue assigns Nothing
        ' for this type.
        MyBase.New(116, totalNumberOfRegions, UnitType, blnShow)
    End Sub

    Private Sub New()
        '-------------------------------------------------------------------------------
        'Mandatory to Serialize Xml
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Set Defaults Values
    ''' </summary>
    ''' <param name="objSYMENIAModel"></param>
    ''' <param name="wt"></param>
    Public Shared Sub SetDefaults(ByVal objSYMENIAModel As Model.LanroRenModel, ByRef wt As LayerSettingStructures.WATER_TABLE)

        wt.show = True

        With objSYMENIAModel.viewTemplate.AllLineViewTemplates

            ' The stroke comes from the template under the contaminant-front constant and is
            ' assigned to the template under this entry's line key.
            .ItemByKey(wt.lineKey).LineStroke = .ItemByKey(SVSCONSTANTS.VSLINE_CONTAMINANT_FRONT).LineStroke

        End With

    End Sub

    Public Overrides Function Clone() As Object
        Dim newObj As New ContaminantFrontContourLine

        newObj.MemberCopy(Me)

        Return newObj

    End Function

    Public Overrides ReadOnly Property SpecificContourLineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE
        Get
            Return LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.CONTAMINANTFRONT
        End Get
    End Property

End Class

''' <summary>
''' Represents a AirPressure Front Contour line settings
''' </summary>
<System.Serializable()> _
Public Class AirPressureFrontContourLine
    Inherits LayerContourLineSettings

    Public Sub New(ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)
        ' Uses line key 115. The contour value starts at 0 in either unit system.
        MyBase.New(115, totalNumberOfRegions, UnitType, blnShow)
    End Sub

    Private Sub New()
        '-------------------------------------------------------------------------------
        'Mandatory to Serialize Xml
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Set Defaults Values
    ''' </summary>
    ''' <param name="objSYMENIAModel"></param>
    ''' <param name="wt"></param>
    Public Shared Sub SetDefaults(ByVal objSYMENIAModel As Model.LanroRenModel, ByRef wt As LayerSettingStructures.WATER_TABLE)

        wt.show = True

        With objSYMENIAModel.viewTemplate.AllLineViewTemplates

            ' The stroke comes from the template under the air-pressure-front constant and is
            ' assigned to the template under this entry's line key.
            .ItemByKey(wt.lineKey).LineStroke = .ItemByKey(SVSCONSTANTS.VSLINE_AIRPRESSURE_FRONT).LineStroke

        End With

    End Sub

    Public Overrides Function Clone() As Object
        Dim newObj As New AirPressureFrontContourLine

        newObj.MemberCopy(Me)

        Return newObj

    End Function

    Public Overrides ReadOnly Property SpecificContourLineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE
        Get
            Return LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.AIRPRESSUREFRONT
        End Get
    End Property

End Class

''' <summary>
''' Represents a Ice Front Contour line settings
''' </summary>
<System.Serializable()> _
Public Class IceFrontContourLine
    Inherits LayerContourLineSettings

    Public Sub New(ByVal totalNumberOfRegions As Integer, ByVal UnitType As SVSFEModels.GeneralDEF.UNIT_TYPE, Optional ByVal blnShow As Boolean = False)
        ' Uses line key 114. The contour value starts at 0.9, the one non-zero default that does
        ' not depend on the unit system.
        MyBase.New(114, totalNumberOfRegions, UnitType, blnShow)
    End Sub

    Private Sub New()
        '-------------------------------------------------------------------------------
        'Mandatory to Serialize Xml
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Set Defaults Values
    ''' </summary>
    ''' <param name="objSYMENIAModel"></param>
    ''' <param name="wt"></param>
    Public Shared Sub SetDefaults(ByVal objSYMENIAModel As Model.LanroRenModel, ByRef wt As LayerSettingStructures.WATER_TABLE)

        wt.show = True

        With objSYMENIAModel.viewTemplate.AllLineViewTemplates

            ' The stroke comes from the template under the ice-front constant and is assigned to
            ' the template under this entry's line key.
            .ItemByKey(wt.lineKey).LineStroke = .ItemByKey(SVSCONSTANTS.VSLINE_ICE_FRONT).LineStroke

        End With

    End Sub

    Public Overrides Function Clone() As Object
        Dim newObj As New IceFrontContourLine

        newObj.MemberCopy(Me)

        Return newObj

    End Function

    Public Overrides ReadOnly Property SpecificContourLineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE
        Get
            Return LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.ICEFRONT
        End Get
    End Property

End Class

End Namespace
