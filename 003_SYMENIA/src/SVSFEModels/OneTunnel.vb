' Holds a tunnel as a polyline of vertices with separate source settings for the SVFlux, SVHeat,
' SVAirFlow and ChemFlux modules, and serializes the whole object to XML under a Tunnel root. The
' constructor that takes a data source gives the tunnel an ID and sets unit-based mesh defaults,
' along with solver-based source types. Positions and nVertex are shared state that every
' geometric method reads, so they must stay in step. ReCalculateLocation clamps or prunes vertices
' against the model domain. GeneratePointsForMesh subdivides the segments into mesh points,
' ToEntity builds a drawable polyline node, and IsCurrentTunnelValid checks whether the active
' module has enough input.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    ''' <summary>
    ''' A value-type Location array plus per-module type, value, expression and table members make
    ''' up the persisted state; members marked XmlIgnore hold UI state only and are not written out.
    ''' </summary>
    <Serializable(), XmlRoot("Tunnel")> Public Class OneTunnel
        Implements ICloneable

        Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
            ' Whatever CloneObject returns is cast to OneTunnel, so it must be a OneTunnel or the
            ' CType throws InvalidCastException.
            Return CType(Miscelllaneous.CloneObject(Me), OneTunnel)
        End Function

        Public Sub clear()
        End Sub

        ''' <summary>
        ''' Sets one rate for all modules at once: a write is copied into the SVFlux, ChemFlux,
        ''' SVHeat and SVAirFlow rate values. Reading it gives a fixed 0, not any of those four
        ''' values.
        ''' </summary>
        Public Property RateValue As Single
            Get
                Return 0
            End Get
            Set(value As Single)
                ' Only the four rate values change here; the head, temperature, air-pressure and
                ' concentration values are left as they are.
                SVFluxRateValue = value
                ChemFluxRateValue = value
                SVHeatRateValue = value
                SVAirFlowRateValue = value
            End Set
        End Property

        ''' <summary>
        ''' A write sets the rate data type of the four modules together, while the head, Te, Ua and
        ''' C type members keep their own settings. Reading it always gives CONSTANT.
        ''' </summary>
        Public Property DataType As TRANSIENT_MODEL_DATATYPE
            Get
                Return TRANSIENT_MODEL_DATATYPE.CONSTANT
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                SVFluxdataType = value
                ChemFluxdataType = value
                SVHeatdataType = value
                SVAirFlowdataType = value
            End Set
        End Property

        ''' <summary>
        ''' A write assigns the same array reference to all four rate tables, so a later change to
        ''' an element through one table is seen through the others. Reading it gives Nothing.
        ''' </summary>
        <XmlArray("RateData")> <XmlArrayItem("RateDatum")> Public Property RateData As T_Rate_Time()
            Get
                Return Nothing
            End Get
            Set(value As T_Rate_Time())
                SVFluxRateData = value
                ChemFluxRateData = value
                SVHeatRateData = value
                SVAirFlowRateData = value
            End Set
        End Property

        ''' <summary>
        ''' Parameterless constructor, as XmlSerializer needs one. _TunnelID stays at InvalidID
        ''' here, so TunnelID throws until a value is assigned, either by deserialization or by the
        ''' caller.
        ''' </summary>
        Public Sub New()
            nVertex = 0
            curPoint = -1
        End Sub

        ''' <summary>
        ''' Main constructor for a new tunnel. The order is: take a fresh ID, reset the vertex
        ''' state, then override the field-initializer defaults according to the data source's
        ''' transient flag, unit system and solver.
        ''' </summary>
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource)

            ' The ID comes from the data source so that it is unique among the objects that source
            ' indexes.
            _TunnelID = svDataSource.GetUniqueIndexID()

            nVertex = 0
            curPoint = -1
            ' For a steady-state problem, all eight type members become CONSTANT; otherwise they
            ' keep their DATA_TABLE initializers, so a transient tunnel starts by expecting
            ' tables.
            If Not svDataSource.TransientProblem Then
                SVFluxdataType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                SVFluxHeadType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                SVAirFlowdataType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                SVAirFlowUaType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                SVHeatdataType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                SVHeatTeType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                ChemFluxdataType = TRANSIENT_MODEL_DATATYPE.CONSTANT
                ChemFluxCType = TRANSIENT_MODEL_DATATYPE.CONSTANT
            End If

            ' The defaults keep about the same physical size in both unit systems: 0.1 m against
            ' 0.3 ft for W, and 1 m against 3 ft for the mesh spacing.
            If svDataSource.GetUnitType() = GeneralDEF.UNIT_TYPE.METRIC Then
                W = 0.1 ' meters
                LineMeshSpacing = 1.0 ' meters
            Else
                W = 0.3
                LineMeshSpacing = 3.0 'feet
            End If
            MeshGrowthCoefficient = 0.5

            ' With the GP solver, all four modules start as boundary conditions (head,
            ' temperature, air pressure, concentration). With any other solver they keep the
            ' USER_RATE initializers.
            If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                _source_type = OneWellPump.SOURCE_TYPE.Head_BOUNDARY_CONDITION
                _SVHeat_source_type = OneWellPump.SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
                _SVAir_source_type = OneWellPump.SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
                _SVChem_source_type = OneWellPump.SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
            End If


        End Sub

        ''' <summary>
        ''' BY_COORDINATE is the default held in _InputType.
        ''' </summary>
        <Serializable()> Public Enum TUNNEL_INPUT_TYPE
            BY_COORDINATE = 1
            BY_DEPTH = 2
        End Enum

        Public Const InvalidID As Integer = -1
        ''' <summary>
        ''' Lets callers test the ID without the exception that the TunnelID getter throws.
        ''' </summary>
        Public Function IsValidID() As Boolean
            Return _TunnelID <> InvalidID
        End Function

        Public Property TunnelID() As Integer
            Get
                ' Reading an unset ID throws a generic Exception instead of returning -1, so
                ' callers must assign the ID or check IsValidID first.
                If _TunnelID = InvalidID Then Throw New Exception("Invalid tunnel ID!")
                Return _TunnelID
            End Get
            Set(ByVal value As Integer)
                _TunnelID = value
            End Set
        End Property
        Private _TunnelID As Integer = InvalidID

        Public Property LabelID() As Integer
            Get
                Return _LabelId
            End Get
            Set(ByVal value As Integer)
                _LabelId = value
            End Set
        End Property
        Private _LabelId As Integer

        Public Property Ready() As Boolean
            Get
                Return _ready
            End Get
            Set(ByVal value As Boolean)
                _ready = value
            End Set
        End Property
        Private _ready As Boolean = False

        Public Property ShowTunnel() As Boolean
            Get
                Return _ShowTunnel
            End Get
            Set(ByVal value As Boolean)
                _ShowTunnel = value
            End Set
        End Property
        Private _ShowTunnel As Boolean = True

        Public Property ShowLabel() As Boolean
            Get
                Return _ShowLabel
            End Get
            Set(ByVal value As Boolean)
                _ShowLabel = value
            End Set
        End Property
        Private _ShowLabel As Boolean = False

        Public Property LineKey() As Integer
            Get
                Return _lineKey
            End Get
            Set(ByVal value As Integer)
                _lineKey = value
            End Set
        End Property
        Private _lineKey As Integer = 195

        Public Property TunnelName() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' SVFlux source kind. IsCurrentTunnelValid uses it to choose which of the SVFlux tables
        ''' must be filled.
        ''' </summary>
        Public Property SourceType() As OneWellPump.SOURCE_TYPE

            Get
                Return _source_type
            End Get
            Set(ByVal value As OneWellPump.SOURCE_TYPE)
                _source_type = value
            End Set
        End Property

        ''' <summary>
        ''' SVHeat source kind. THERMOSYPHON makes ThermosyphonIndex the only thing checked for
        ''' validity.
        ''' </summary>
        Public Property SVHeatSourceType() As OneWellPump.SVHEAT_SOURCE_TYPE
            Get
                Return _SVHeat_source_type
            End Get
            Set(ByVal value As OneWellPump.SVHEAT_SOURCE_TYPE)
                _SVHeat_source_type = value
            End Set
        End Property

        ''' <summary>
        ''' SVAirFlow source kind: user rate or air-pressure boundary condition.
        ''' </summary>
        Public Property SVAirSourceType() As OneWellPump.SVAIR_SOURCE_TYPE
            Get
                Return _SVAir_source_type
            End Get
            Set(ByVal value As OneWellPump.SVAIR_SOURCE_TYPE)
                _SVAir_source_type = value
            End Set
        End Property


        ''' <summary>
        ''' ChemFlux source kind: user rate or concentration boundary condition.
        ''' </summary>
        Public Property SVChemSourceType() As OneWellPump.SVCHEM_SOURCE_TYPE
            Get
                Return _SVChem_source_type
            End Get
            Set(ByVal value As OneWellPump.SVCHEM_SOURCE_TYPE)
                _SVChem_source_type = value
            End Set
        End Property

        ''' <summary>
        '''     Transient model SVFlux datatype: Constant, data table or expression
        ''' </summary>
        Public Property SVFluxdataType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVFluxdata_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVFluxdata_type = value
            End Set
        End Property

        ''' <summary>
        ''' Chooses between the constant SVHeatRateValue, the SVHeatRateData table and
        ''' SVHeatRateExpression for the SVHeat user rate.
        ''' </summary>
        Public Property SVHeatdataType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVHeatdata_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVHeatdata_type = value
            End Set
        End Property

        Public Property SVAirFlowdataType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVAirFlowdata_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVAirFlowdata_type = value
            End Set
        End Property

        Public Property ChemFluxdataType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _ChemFluxdata_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _ChemFluxdata_type = value
            End Set
        End Property

        ''' <summary>
        ''' Type of the SVFlux head boundary input. When it is DATA_TABLE, IsCurrentTunnelValid
        ''' requires at least two SVFluxHeadData rows.
        ''' </summary>
        Public Property SVFluxHeadType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVFluxHead_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVFluxHead_type = value
            End Set
        End Property

        Public Property SVHeatTeType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVHeatTe_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVHeatTe_type = value
            End Set
        End Property

        Public Property SVAirFlowUaType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _SVAirFlowUa_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _SVAirFlowUa_type = value
            End Set
        End Property

        Public Property ChemFluxCType As TRANSIENT_MODEL_DATATYPE
            Get
                Return _ChemFluxC_type
            End Get
            Set(value As TRANSIENT_MODEL_DATATYPE)
                _ChemFluxC_type = value
            End Set
        End Property

        ''' <summary>
        ''' Constant rate used when SVFluxdataType is CONSTANT. The shared RateValue setter
        ''' overwrites it as well.
        ''' </summary>
        Public Property SVFluxRateValue As Single
            Get
                Return _SVFluxRateValue
            End Get
            Set(value As Single)
                _SVFluxRateValue = value
            End Set
        End Property

        Public Property SVHeatRateValue As Single
            Get
                Return _SVHeatRateValue
            End Get
            Set(value As Single)
                _SVHeatRateValue = value
            End Set
        End Property

        Public Property SVAirFlowRateValue As Single
            Get
                Return _SVAirFlowRateValue
            End Get
            Set(value As Single)
                _SVAirFlowRateValue = value
            End Set
        End Property

        Public Property ChemFluxRateValue As Single
            Get
                Return _ChemFluxRateValue
            End Get
            Set(value As Single)
                _ChemFluxRateValue = value
            End Set
        End Property


        ''' <summary>
        ''' Constant head used when SVFluxHeadType is CONSTANT.
        ''' </summary>
        Public Property SVFluxHeadValue As Single
            Get
                Return _SVFluxHeadValue
            End Get
            Set(value As Single)
                _SVFluxHeadValue = value
            End Set
        End Property

        Public Property SVHeatTeValue As Single
            Get
                Return _SVHeatTeValue
            End Get
            Set(value As Single)
                _SVHeatTeValue = value
            End Set
        End Property

        Public Property SVAirFlowUaValue As Single
            Get
                Return _SVAirFlowUaValue
            End Get
            Set(value As Single)
                _SVAirFlowUaValue = value
            End Set
        End Property

        Public Property ChemFluxCValue As Single
            Get
                Return _ChemFluxCValue
            End Get
            Set(value As Single)
                _ChemFluxCValue = value
            End Set
        End Property

        ''' <summary>
        ''' Expression text used when SVFluxdataType is EXPRESSION; this class stores it without
        ''' parsing it.
        ''' </summary>
        Public Property SVFluxRateExpression As String
            Get
                Return _SVFluxRateExpression
            End Get
            Set(value As String)
                _SVFluxRateExpression = value
            End Set
        End Property
        Public Property SVHeatRateExpression As String
            Get
                Return _SVHeatRateExpression
            End Get
            Set(value As String)
                _SVHeatRateExpression = value
            End Set
        End Property

        Public Property SVAirFlowRateExpression As String
            Get
                Return _SVAirFlowRateExpression
            End Get
            Set(value As String)
                _SVAirFlowRateExpression = value
            End Set
        End Property

        Public Property ChemFluxRateExpression As String
            Get
                Return _ChemFluxRateExpression
            End Get
            Set(value As String)
                _ChemFluxRateExpression = value
            End Set
        End Property


        Public Property SVFluxHeadExpression As String
            Get
                Return _SVFluxHeadExpression
            End Get
            Set(value As String)
                _SVFluxHeadExpression = value
            End Set
        End Property

        Public Property SVHeatTeExpression As String
            Get
                Return _SVHeatTeExpression
            End Get
            Set(value As String)
                _SVHeatTeExpression = value
            End Set
        End Property

        Public Property SVAirFlowUaExpression As String
            Get
                Return _SVAirFlowUaExpression
            End Get
            Set(value As String)
                _SVAirFlowUaExpression = value
            End Set
        End Property

        Public Property ChemFluxCExpression As String
            Get
                Return _ChemFluxCExpression
            End Get
            Set(value As String)
                _ChemFluxCExpression = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at -1, which IsCurrentTunnelValid treats as no thermosyphon chosen; any value of
        ''' 0 or more passes for the THERMOSYPHON source.
        ''' </summary>
        Public Property ThermosyphonIndex As Integer
            Get
                Return _thermosyphonIndex
            End Get
            Set(value As Integer)
                _thermosyphonIndex = value
            End Set
        End Property


        ''' <summary>
        ''' Defaults to 0.2 through the _Diameter initializer, in whatever units the model uses.
        ''' </summary>
        Public Property Diameter() As Double
            Get
                Return _Diameter
            End Get
            Set(ByVal value As Double)
                _Diameter = value
            End Set
        End Property

        ''' <summary>
        ''' Target distance between mesh points along each segment; GeneratePointsForMesh divides
        ''' segment lengths by it, so it must be positive.
        ''' </summary>
        Public Property LineMeshSpacing() As Double
            Get
                Return _LineMeshSpacing
            End Get
            Set(ByVal value As Double)
                _LineMeshSpacing = value
            End Set
        End Property

        ''' <summary>
        ''' Saved in XML as GrowFactor in string form, so an unset factor can be left out. Example:
        ''' the setter turns "1.5" into 1.5 and the getter returns "1.5". Both "" and "-2" store 0,
        ''' and the getter then returns Nothing. A non-numeric string makes CDbl throw
        ''' InvalidCastException.
        ''' </summary>
        <XmlElement("GrowFactor")> Public Property GrowFactorFromSVM() As String
            Get
                If IsGrowFactorValid() Then Return _GrowFactor.ToString
                Return Nothing
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing as equal to "", so a missing XML element
                ' also ends up as 0.
                If value = "" OrElse CDbl(value) <= 0 Then
                    _GrowFactor = 0
                    Return
                End If
                _GrowFactor = CDbl(value)
            End Set
        End Property
        ''' <summary>
        ''' Zero means unset; IsGrowFactorValid relies on that.
        ''' </summary>
        Private _GrowFactor As Double

        Public Function IsGrowFactorValid() As Boolean
            Return _GrowFactor > 0
        End Function

        ''' <summary>
        ''' Set to 0.5 by the data-source constructor; the parameterless constructor leaves it at 0
        ''' until deserialization fills it.
        ''' </summary>
        Public Property MeshGrowthCoefficient() As Double
            Get
                Return _MeshGrowthCoefficient
            End Get
            Set(ByVal value As Double)
                _MeshGrowthCoefficient = value
            End Set
        End Property

        Public Function IsMeshGrowthCoefficientValid() As Boolean
            Return _MeshGrowthCoefficient > 0
        End Function

        ''' <summary>
        ''' Set to 0.1 for metric or 0.3 for imperial by the data-source constructor.
        ''' </summary>
        Public Property W() As Double
            Get
                Return _W
            End Get
            Set(ByVal value As Double)
                _W = value
            End Set
        End Property

        Public Property InputType() As TUNNEL_INPUT_TYPE
            Get
                Return _InputType
            End Get
            Set(ByVal value As TUNNEL_INPUT_TYPE)
                _InputType = value
            End Set
        End Property

        ''' <summary>
        ''' Selection state in the UI, marked XmlIgnore so it is never saved.
        ''' </summary>
        <XmlIgnore()> Public Property Selected() As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
            End Set
        End Property

        ''' <summary>
        ''' The stored integers 0, 1 and 2 are what end up in serialized data, so changing them
        ''' would break files that were already saved.
        ''' </summary>
        <Serializable()> Public Enum TRANSIENT_MODEL_DATATYPE
            CONSTANT = 0 'constant
            DATA_TABLE = 1 'data table
            EXPRESSION = 2 'expression
        End Enum

        ''' <summary>
        ''' Number of SVFlux rate rows, with 0 when the array is Nothing; the same pattern is used
        ''' for the other seven tables.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property SVFluxRateCount As Integer
            Get
                Return If(IsNothing(Me.SVFluxRateData), 0, Me.SVFluxRateData.Length)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property ChemFluxRateCount As Integer
            Get
                Return If(IsNothing(Me.ChemFluxRateData), 0, Me.ChemFluxRateData.Length)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property SVHeatRateCount As Integer
            Get
                Return If(IsNothing(Me.SVHeatRateData), 0, Me.SVHeatRateData.Length)
            End Get
        End Property


        <XmlIgnore()> Public ReadOnly Property SVAirFlowRateCount As Integer
            Get
                Return If(IsNothing(Me.SVAirFlowRateData), 0, Me.SVAirFlowRateData.Length)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property SVFluxHeadCount As Integer
            Get
                Return If(IsNothing(Me.SVFluxHeadData), 0, Me.SVFluxHeadData.Length)
            End Get
        End Property


        <XmlIgnore()> Public ReadOnly Property ChemFluxCCount As Integer
            Get
                Return If(IsNothing(Me.ChemFluxCData), 0, Me.ChemFluxCData.Length)
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property SVHeatTeCount As Integer
            Get
                Return If(IsNothing(Me.SVHeatTeData), 0, Me.SVHeatTeData.Length)
            End Get
        End Property


        <XmlIgnore()> Public ReadOnly Property SVAirFlowUaCount As Integer
            Get
                Return If(IsNothing(Me.SVAirFlowUaData), 0, Me.SVAirFlowUaData.Length)
            End Get
        End Property

        ''' <summary>
        ''' Checks whether the tunnel has enough input for the given module. First the module
        ''' selects a source kind, then that kind's data type decides what is checked. A DATA_TABLE
        ''' needs more than one row, so a one-row table fails while two rows pass. Constant or
        ''' expression input always passes. Any source kind that has no case here falls through to
        ''' the final False. Software IDs that are not listed pass unchecked.
        ''' </summary>
        Public Function IsCurrentTunnelValid(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    Select Case Me._source_type
                        Case OneWellPump.SOURCE_TYPE.USER_RATE
                            If Me._SVFluxdata_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVFluxRateCount > 1 Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        ' Pressure-review sources need no input data, so they always pass.
                        Case OneWellPump.SOURCE_TYPE.REVIEW_BY_PRESSURE
                            Return True
                        Case OneWellPump.SOURCE_TYPE.Head_BOUNDARY_CONDITION
                            If Me._SVFluxHead_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVFluxHeadCount > 1 Then Return True
                            Else
                                Return True
                            End If

                    End Select
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    Select Case Me._SVHeat_source_type
                        Case OneWellPump.SVHEAT_SOURCE_TYPE.USER_RATE
                            If Me._SVHeatdata_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVHeatRateCount > 1 Then Return True
                            Else
                                Return True
                            End If
                        Case OneWellPump.SVHEAT_SOURCE_TYPE.THERMOSYPHON
                            ' Only the index is checked here; the thermosyphon data itself is not
                            ' looked at.
                            If Me._thermosyphonIndex > -1 Then Return True
                        Case OneWellPump.SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
                            If Me._SVHeatTe_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVHeatTeCount > 1 Then Return True
                            Else
                                Return True
                            End If
                    End Select

                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    Select Case Me._SVAir_source_type
                        Case OneWellPump.SVAIR_SOURCE_TYPE.USER_RATE
                            If Me._SVAirFlowdata_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVAirFlowRateCount > 1 Then Return True
                            Else
                                Return True
                            End If

                        Case OneWellPump.SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
                            If Me._SVAirFlowUa_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.SVAirFlowUaCount > 1 Then Return True
                            Else
                                Return True
                            End If

                    End Select

                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    Select Case Me._SVChem_source_type
                        Case OneWellPump.SVCHEM_SOURCE_TYPE.USER_RATE
                            If Me._ChemFluxdata_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.ChemFluxRateCount > 1 Then Return True
                            Else
                                Return True
                            End If
                        Case OneWellPump.SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
                            If Me._ChemFluxC_type = TRANSIENT_MODEL_DATATYPE.DATA_TABLE Then
                                If Me.ChemFluxCCount > 1 Then Return True
                            Else
                                Return True
                            End If

                    End Select
                Case Else
                    ' Modules with no tunnel input of their own are never blocked.
                    Return True
            End Select

            ' Reached when a table has too few rows or the source kind has no case above.
            Return False
        End Function

        ''' <summary>
        ''' Fits the vertices to the model domain. In 3D each vertex is clamped into the domain's X
        ''' range, then into the Y range at its X, then between the bottom surface (surface 0) and
        ''' the composite top surface at its X and Y, and its depth is set. In 2D and 1D, segments
        ''' that leave the regions are tested, and marked vertices are removed. Nothing happens with
        ''' fewer than two vertices.
        ''' </summary>
        Public Sub ReCalculateLocation(ByVal svDataSource As SYMENIAFrontEndModelSource)
            Dim i As Integer
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Only the first nVertex entries are processed, so Positions may be longer than
                ' nVertex but not shorter.
                If nVertex >= 2 Then
                    Dim maxX As Double
                    Dim minX As Double
                    ' The two calls differ only in one flag, which gives the upper and lower X
                    ' limits of the domain.
                    SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, True, False, maxX)
                    SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, False, False, minX)
                    For i = 0 To nVertex - 1
                        ' Location is a structure, so the write must go through Positions(i);
                        ' changing a local copy would leave the array as it was.
                        If Positions(i).X > maxX Then Positions(i).X = maxX
                        If Positions(i).X < minX Then Positions(i).X = minX

                        Dim maxY As Double
                        Dim minY As Double
                        ' The Y limits depend on X, so they are looked up after X has been
                        ' clamped.
                        SYMENIAUtilities.Geometry.GetEdge(Positions(i).X, svDataSource, True, True, True, maxY)
                        SYMENIAUtilities.Geometry.GetEdge(Positions(i).X, svDataSource, True, False, True, minY)
                        If Positions(i).Y > maxY Then Positions(i).Y = maxY
                        If Positions(i).Y < minY Then Positions(i).Y = minY

                        ' The top elevation is interpolated at the clamped X and Y, so the order
                        ' X, then Y, then Z matters.
                        Dim maxZ As Double = svDataSource.CompositeTopSurface.GetInterpolatedElevation(Positions(i).X, Positions(i).Y, False)
                        Dim minZ As Double = svDataSource.GetElevationForOnePointAtOneSurface(0, Positions(i).X, Positions(i).Y, 0.0, False).Z
                        If Positions(i).Z > maxZ Then Positions(i).Z = maxZ
                        If Positions(i).Z < minZ Then Positions(i).Z = minZ

                        ' Depth is measured down from the Y limit. Example: maxY 10 and Y 7 give a
                        ' depth of 3.
                        Positions(i).Depth = maxY - Positions(i).Y
                    Next i
                End If
            Else  '2d, 1d

                If nVertex >= 2 Then
                    Dim newPosList As New List(Of OneTunnel.Location)
                    Dim inRegion1 As Boolean, inRegion2 As Boolean
                    Dim maxY As Double
                    Dim tunnelWithinRegion As Boolean
                    ' Each pass looks at segment i from vertex i to vertex i+1 and can mark only
                    ' vertex i, so the last vertex is never marked in this loop.
                    For i = 0 To nVertex - 2
                        ' The mark is cleared first so that a flag left from an earlier call does
                        ' not delete this vertex.
                        Positions(i).Selected = False
                        inRegion1 = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, Positions(i).X, Positions(i).Y, -1, -1, False, False)
                        inRegion2 = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, Positions(i + 1).X, Positions(i + 1).Y, -1, -1, False, False)
                        ' Segments with both ends inside a region are skipped, and their start
                        ' vertex keeps its existing Depth.
                        If Not inRegion1 OrElse Not inRegion2 Then
                            ' If the segment does not cross the region geometry, its start vertex
                            ' is marked for removal, and the flag turns on the filtering pass
                            ' below.
                            If Not SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(svDataSource, Positions(i).X, Positions(i).Y, Positions(i + 1).X, Positions(i + 1).Y, inRegion1, inRegion2) Then

                                Positions(i).Selected = True
                                tunnelWithinRegion = True

                            Else
                                Dim depth As Double
                                SYMENIAUtilities.Geometry.GetEdge(Positions(i).X, svDataSource, True, True, True, depth)
                                ' Depth is the Y edge at this X minus Y. Example: an edge at 20
                                ' and Y at 12 give 8.
                                Positions(i).Depth = depth - Positions(i).Y
                                ' A zero-length segment whose ends are the same point has its
                                ' start vertex marked, so the duplicate can be dropped.
                                If (Positions(i).X = Positions(i + 1).X AndAlso Positions(i).Y = Positions(i + 1).Y) Then

                                    Positions(i).Selected = True

                                End If
                            End If
                        End If
                    Next
                    ' The last vertex gets its depth here, since the loop stops at nVertex - 2.
                    SYMENIAUtilities.Geometry.GetEdge(Positions(nVertex - 1).X, svDataSource, True, True, True, maxY)
                    Positions(nVertex - 1).Depth = maxY - Positions(nVertex - 1).Y
                    ' Filtering runs only when the flag was set; otherwise every vertex is kept,
                    ' including any marked only as a duplicate.
                    If tunnelWithinRegion = True Then
                        For Each pos As Location In Positions
                            If Not pos.Selected Then newPosList.Add(pos)
                        Next
                        ' Every element of Positions is filtered, then nVertex is reset to the new
                        ' length so the two agree again.
                        Positions = newPosList.ToArray
                        nVertex = Positions.Length
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gives one 3D Euclidean length per segment, nVertex - 1 values in all, and an empty list
        ''' when there are fewer than two vertices. Example: (0,0,0) to (3,4,0) gives 5.
        ''' </summary>
        Public Function GetLineSegmentLength() As IList(Of Double)
            Dim lineSegLength As New List(Of Double)
            For i As Integer = 0 To Me.nVertex - 2
                Dim p1 As Location = Positions(i), p2 As Location = Positions(i + 1)
                lineSegLength.Add(Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2 + (p2.Z - p1.Z) ^ 2))
            Next i
            Return lineSegLength
        End Function

        ''' <summary>
        ''' Adds up the segment lengths. Example: segments of 5 and 2.5 give 7.5, and fewer than two
        ''' vertices give 0.
        ''' </summary>
        Public Function GetTunnelLength() As Double
            Dim lineLength = 0.0
            Dim lineSegmentsLength = Me.GetLineSegmentLength
            For i As Integer = 0 To lineSegmentsLength.Count - 1
                lineLength += lineSegmentsLength(i)
            Next
            Return lineLength
        End Function
        ''' <summary>
        ''' Builds mesh points by cutting each segment into segmentCount equal parts and adding both
        ''' ends of every part. In 2D, distances use only X and Y, and Z is not assigned. Example:
        ''' with spacing 3, segments of length 10 and 4 get 3 and 1 parts. That gives 4 + 2 points,
        ''' with the shared corner counted twice, so 5 remain after Distinct.
        ''' </summary>
        Public Function GeneratePointsForMesh(ByVal svDataSource As SYMENIAFrontEndModelSource) As SVCommon.Geometry.Polygon3d
            Dim pointsForMesh As New Polygon3d
            Dim is3D = False
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then is3D = True
            For i As Integer = 0 To Me.nVertex - 2
                ' The loop stops at nVertex - 2, so i + 1 is always below nVertex and the Mod
                ' never wraps back to the first vertex.
                Dim iNextCornerIndex As Integer = (i + 1) Mod Me.nVertex

                Dim p1 As Location = Positions(i), p2 As Location = Positions(iNextCornerIndex)
                Dim valid1 As Boolean = IsPointValid(p1, is3D), valid2 As Boolean = IsPointValid(p2, is3D)

                Dim length As Double = 0.0
                If is3D Then
                    length = Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2 + (p2.Z - p1.Z) ^ 2)
                Else
                    length = Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)
                End If

                ' CInt rounds to the nearest integer, with halves going to even. For example,
                ' length 10 with spacing 3 gives 3.33, so segmentCount = 3 and points fall at 0, 3.33, 6.67
                ' and 10. LineMeshSpacing must be positive: dividing by 0 gives an infinite
                ' quotient, and CInt then throws OverflowException.
                Dim segmentCount As Integer = Math.Max(1, CInt(length / Me.LineMeshSpacing))
                ' Going from 0 to segmentCount inclusive adds segmentCount + 1 points, which puts
                ' both endpoints in; the start of each segment repeats the end of the one before.
                For j = 0 To segmentCount
                    Dim avp As New Vector3d
                    avp.X = p1.X + (p2.X - p1.X) * j / segmentCount
                    avp.Y = p1.Y + (p2.Y - p1.Y) * j / segmentCount
                    If (is3D) Then avp.Z = p1.Z + (p2.Z - p1.Z) * j / segmentCount
                    pointsForMesh.Add(avp)
                Next j

            Next i
            ' Distinct removes repeated points using Vector3d's equality, which takes out the
            ' shared corners from the loop above.
            pointsForMesh = New Polygon3d(pointsForMesh.Distinct())
            Return pointsForMesh
        End Function

        ''' <summary>
        ''' In 3D, Z is checked as well; in 2D only X and Y count.
        ''' </summary>
        Private Function IsPointValid(ByVal loc As Location, ByVal is3D As Boolean) As Boolean
            Dim valid As Boolean = loc.X < Double.MaxValue AndAlso _
                                        loc.X > Double.MinValue AndAlso _
                                        Not Double.IsNaN(loc.Y) AndAlso _
                                        loc.Y < Double.MaxValue AndAlso _
                                        loc.Y > Double.MinValue

            If (is3D) Then
                Return valid AndAlso Not Double.IsNaN(loc.Z) AndAlso loc.Z < Double.MaxValue AndAlso loc.Z > Double.MinValue
            Else
                Return valid
            End If

        End Function
        ''' <summary>
        ''' Pairs each of the three data types with a label string for option lists.
        ''' </summary>
        Public Shared Function GetTransientModelDataType() As SVOptions(Of TRANSIENT_MODEL_DATATYPE)
            Return New SVOptions(Of TRANSIENT_MODEL_DATATYPE) From {
                {TRANSIENT_MODEL_DATATYPE.CONSTANT, "TR_Constant"},
                {TRANSIENT_MODEL_DATATYPE.DATA_TABLE, "DataTable"},
                {TRANSIENT_MODEL_DATATYPE.EXPRESSION, "TR_Expression"}
            }

        End Function
        ''' <summary>
        ''' Turns the vertices into a polyline GeometryNode that carries this tunnel's line key and
        ''' visibility. Every element of Positions is copied, not just the first nVertex, and For
        ''' Each throws NullReferenceException if Positions is Nothing.
        ''' </summary>
        Public Function ToEntity(ByVal key As Integer, ByVal name As String) As GeometryNode
            Dim p As New SVCommon.Geometry.Polygon3d
            For Each l In Positions
                p.Add(New Vector3d(l.X, l.Y, l.Z))
            Next
            Dim e = New GeometryNode(key, name, GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, p) With {.LineKey = LineKey,
                                                                                                   .Visible = ShowTunnel}
            ' The tunnel is visible in all six listed views.
            e.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {
            {SYMENIADataSource.DisplayView.PlanView, True},
            {SYMENIADataSource.DisplayView.XYZView, True},
            {SYMENIADataSource.DisplayView.XZSlice, True},
            {SYMENIADataSource.DisplayView.YZSlice, True},
            {SYMENIADataSource.DisplayView.SDSlice, True},
            {SYMENIADataSource.DisplayView.XYZFlyby, True}
            }
            ' The tunnel can be picked as a whole, by segment or by point, but not by cell.
            e.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
            e.SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
            e.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
            e.SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False

            Return e
        End Function

        ''' <summary>
        ''' A value type: reading Positions(i) into a variable makes a copy, so edits have to be
        ''' written back through the array.
        ''' </summary>
        <Serializable()> Public Structure Location
            Public X As Double
            Public Y As Double
            Public Z As Double
            Public Depth As Double
            ''' <summary>
            ''' Marks a vertex for removal in ReCalculateLocation; it is not saved.
            ''' </summary>
            <XmlIgnore()> Public Selected As Boolean
        End Structure

        Private _InputType As TUNNEL_INPUT_TYPE = TUNNEL_INPUT_TYPE.BY_COORDINATE
        Private _isSelected As Boolean = False

        ''' <summary>
        ''' -1 means no thermosyphon is chosen.
        ''' </summary>
        Dim _thermosyphonIndex As Integer = -1
        ''' <summary>
        ''' Each module's type member starts at DATA_TABLE, and its table array sits next to it
        ''' under its own XML element name.
        ''' </summary>
        Dim _SVFluxdata_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVFluxRateData")> <XmlArrayItem("RateDatum")> Public SVFluxRateData() As T_Rate_Time
        Dim _SVFluxHead_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVFluxHeadData")> <XmlArrayItem("HeadDatum")> Public SVFluxHeadData() As T_Rate_Time

        Dim _SVHeatdata_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVHeatRateData")> <XmlArrayItem("RateDatum")> Public SVHeatRateData() As T_Rate_Time
        Dim _SVHeatTe_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVHeatTeData")> <XmlArrayItem("ValueDatum")> Public SVHeatTeData() As T_Rate_Time

        Dim _SVAirFlowdata_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVAirflowRateData")> <XmlArrayItem("RateDatum")> Public SVAirFlowRateData() As T_Rate_Time
        Dim _SVAirFlowUa_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("SVAirFlowUaData")> <XmlArrayItem("ValueDatum")> Public SVAirFlowUaData() As T_Rate_Time

        Dim _ChemFluxdata_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("CHEMFLUXRateData")> <XmlArrayItem("RateDatum")> Public ChemFluxRateData() As T_Rate_Time
        Dim _ChemFluxC_type As TRANSIENT_MODEL_DATATYPE = TRANSIENT_MODEL_DATATYPE.DATA_TABLE
        <XmlArray("ChemFluxCData")> <XmlArrayItem("ValueDatum")> Public ChemFluxCData() As T_Rate_Time

        ''' <summary>
        ''' Per-module flags, false by default; they are public fields and serialized as they are.
        ''' </summary>
        Public ApplySVFlux As Boolean = False
        Public ApplySVHeat As Boolean = False
        Public ApplySVAirFlow As Boolean = False
        Public ApplyChemFlux As Boolean = False

        Dim _SVFluxRateValue As Single
        Dim _SVHeatRateValue As Single
        Dim _SVAirFlowRateValue As Single
        Dim _ChemFluxRateValue As Single

        Dim _SVFluxHeadValue As Single
        Dim _SVHeatTeValue As Single
        Dim _SVAirFlowUaValue As Single
        Dim _ChemFluxCValue As Single

        Dim _SVFluxRateExpression As String
        Dim _SVHeatRateExpression As String
        Dim _SVAirFlowRateExpression As String
        Dim _ChemFluxRateExpression As String

        Dim _SVFluxHeadExpression As String
        Dim _SVHeatTeExpression As String
        Dim _SVAirFlowUaExpression As String
        Dim _ChemFluxCExpression As String

        ' Water source 
        Private _source_type As OneWellPump.SOURCE_TYPE = OneWellPump.SOURCE_TYPE.USER_RATE
        ''' <summary>
        ''' USER_RATE is the starting source kind for all four modules; the data-source constructor
        ''' switches them to boundary conditions for the GP solver.
        ''' </summary>
        Private _SVHeat_source_type As OneWellPump.SVHEAT_SOURCE_TYPE = OneWellPump.SVHEAT_SOURCE_TYPE.USER_RATE
        Private _SVAir_source_type As OneWellPump.SVAIR_SOURCE_TYPE = OneWellPump.SVAIR_SOURCE_TYPE.USER_RATE
        Private _SVChem_source_type As OneWellPump.SVCHEM_SOURCE_TYPE = OneWellPump.SVCHEM_SOURCE_TYPE.USER_RATE

        ' Mesh degeneration
        Dim _LineMeshSpacing As Double
        ''' <summary>
        ''' Stays 0 until the data-source constructor sets 0.5 or the value is deserialized.
        ''' </summary>
        Private _MeshGrowthCoefficient As Double
        Private _W As Double

        ' tunnel associated geometry info
        Private _Name As String
        ''' <summary>
        ''' One table row of a time and a value. It is used for every module table, including head,
        ''' temperature, air-pressure and concentration data, not only rates.
        ''' </summary>
        <Serializable()> Public Structure T_Rate_Time
            Public Time As Single
            Public Rate As Single
        End Structure

        Private _Diameter As Double = 0.2


        ''' <summary>
        ''' Vertex array whose used length is nVertex; the geometric methods loop over nVertex, so
        ''' the two must be kept in step wherever vertices are added or removed.
        ''' </summary>
        Public Positions() As Location
        ''' <summary>
        ''' ReCalculateLocation resets it after removing vertices.
        ''' </summary>
        Public nVertex As Integer = 0
        ' tunneling mesh information

        <XmlIgnore()> Public curPoint As Integer = -1
    End Class
End Namespace
