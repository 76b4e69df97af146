' Groups FEHM output settings into two nested classes. FEHM_CONT holds contour-output flags plus
' the Ncntr and Contim values. FEHM_HIST holds history-output flags plus a node string and a
' serialized list of OneNodalPoint. The outer class owns one instance of each, and FehmCont and
' FehmHist create them on first read. All three classes implement AcceptsVisitors, and each Accept
' hands only its own object to the visitor. Ncntr and Contim push invalid input back to their
' not-set defaults, while every other member is stored exactly as given.
Imports System.Xml.Serialization

Namespace SVSFEModels
    <Serializable()>
    Public Class SVSFEHMOutputSettings
        Implements AcceptsVisitors

        ''' <summary>
        ''' Write format for output activity.
        ''' </summary>
        <Serializable()>
        Public Class FEHM_CONT
            Implements AcceptsVisitors

            ''' <summary>
            ''' Long.MinValue marks Ncntr as not set. IsNcntrValid accepts any value strictly
            ''' greater, so this is the one value it rejects, and the setter writes it back whenever
            ''' validation fails.
            ''' </summary>
            Public Const DefaultNcntr As Long = Long.MinValue
            ''' <summary>
            ''' NaN marks Contim as not set. IsContimValid rejects it, and the setter writes it back
            ''' on any failed check.
            ''' </summary>
            Public Const DefaultContim As Single = Single.NaN
            ''' <summary>
            ''' If used, the printing of material property information will occur.
            ''' </summary>
            Public Const DefaultUse_Material As Boolean = True
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Liquid As Boolean = True
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Vapor As Boolean = False
            ''' <summary>
            ''' Print velocity output.
            ''' </summary>
            Public Const DefaultUse_Velocity As Boolean = True

            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Concentration As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Capillary As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_CO2 As Boolean = False
            ' Output item is in contour plot file.
            Public Const DefaultUse_Dpdp As Boolean = False
            ' Output item is in contour plot file.
            Public Const DefaultUse_Density As Boolean = False
            ' Output item is in contour plot file.
            Public Const DefaultUse_Displacement As Boolean = False
            ' Output item is in contour plot file.
            Public Const DefaultUse_Fhydrate As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_FluxNet As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_FluxVolume As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_FluxVWG As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Fwater As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Head As Boolean = True
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Permeability As Boolean = False
            Public Const DefaultUse_Porosity As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Pressure As Boolean = True
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Saturation As Boolean = True
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Source As Boolean = False
            ''' <summary>
            ''' Output item is in contour plot file.
            ''' </summary>
            Public Const DefaultUse_Strain As Boolean = False
            ''' <summary>
            ''' Print output item.
            ''' </summary>
            Public Const DefaultUse_Stress As Boolean = False
            ''' <summary>
            ''' Print output item.
            ''' </summary>
            Public Const DefaultUse_Temperature As Boolean = False
            ''' <summary>
            ''' Print output item.
            ''' </summary>
            Public Const DefaultUse_WaterTable As Boolean = False

#Region "data"
            ''' <summary>
            ''' Both numeric fields begin at their not-set values, so IsNcntrValid and IsContimValid
            ''' return False on a new instance. Callers can use this to tell an untouched value from
            ''' one that was assigned.
            ''' </summary>
            Private _Ncntr As Long = DefaultNcntr
            ''' <summary>
            ''' This is a Double field fed from the Single constant. Widening keeps NaN, so the two
            ''' types agree on the not-set state.
            ''' </summary>
            Private _Contim As Double = DefaultContim

            ''' <summary>
            ''' Of these twenty-five output flags, six default to True: Material, Liquid, Velocity,
            ''' Head, Pressure and Saturation. The rest start False.
            ''' </summary>
            Private _Use_Material As Boolean = DefaultUse_Material
            Private _Use_Liquid As Boolean = DefaultUse_Liquid
            Private _Use_Vapor As Boolean = DefaultUse_Vapor
            Private _Use_Velocity As Boolean = DefaultUse_Velocity
            Private _Use_Concentration As Boolean = DefaultUse_Concentration
            Private _Use_Capillary As Boolean = DefaultUse_Capillary
            Private _Use_CO2 As Boolean = DefaultUse_CO2
            Private _Use_Dpdp As Boolean = DefaultUse_Dpdp
            Private _Use_Density As Boolean = DefaultUse_Density
            Private _Use_Displacement As Boolean = DefaultUse_Displacement
            Private _Use_Fhydrate As Boolean = DefaultUse_Fhydrate
            Private _Use_FluxNet As Boolean = DefaultUse_FluxNet
            Private _Use_FluxVolume As Boolean = DefaultUse_FluxVolume
            Private _Use_FluxVWG As Boolean = DefaultUse_FluxVWG
            Private _Use_Fwater As Boolean = DefaultUse_Fwater
            Private _Use_Head As Boolean = DefaultUse_Head
            Private _Use_Permeability As Boolean = DefaultUse_Permeability
            Private _Use_Porosity As Boolean = DefaultUse_Porosity
            Private _Use_Pressure As Boolean = DefaultUse_Pressure
            Private _Use_Saturation As Boolean = DefaultUse_Saturation
            Private _Use_Source As Boolean = DefaultUse_Source
            Private _Use_Strain As Boolean = DefaultUse_Strain
            Private _Use_Stress As Boolean = DefaultUse_Stress
            Private _Use_Temperature As Boolean = DefaultUse_Temperature
            Private _Use_WaterTable As Boolean = DefaultUse_WaterTable
#End Region

            ''' <summary>
            ''' The setter stores first and validates afterwards, because IsNcntrValid takes no
            ''' parameter and reads the current value through this property.
            ''' </summary>
            Public Property Ncntr As Long
                Get
                    Return _Ncntr
                End Get
                Set(ByVal value As Long)
                    _Ncntr = value
                    ' Example: assigning Long.MinValue leaves the not-set value in place, while 0,
                    ' -5 and 12 are all kept because each is greater than Long.MinValue.
                    If Not IsNcntrValid() Then _Ncntr = DefaultNcntr
                End Set
            End Property
            Public Function IsNcntrValid() As Boolean
                ' The check compares against DefaultNcntr rather than a literal, so changing that
                ' constant changes both the fallback value and the validity rule together.
                Return (Ncntr > DefaultNcntr)
            End Function

            ''' <summary>
            ''' Contim follows the same store-then-check pattern as Ncntr, with NaN as the fallback.
            ''' </summary>
            Public Property Contim As Double
                Get
                    Return _Contim
                End Get
                Set(ByVal value As Double)
                    _Contim = value
                    ' Example: assigning Double.NaN or Double.MinValue stores NaN, while 0.5 or -1
                    ' is kept. Unlike a numeric fallback, NaN still fails IsContimValid, so an
                    ' invalid assignment looks the same as never setting the value.
                    If Not IsContimValid() Then _Contim = DefaultContim
                End Set
            End Property
            Public Function IsContimValid() As Boolean
                ' The strict comparison excludes Double.MinValue itself, and negative infinity
                ' fails it too because it lies below Double.MinValue.
                Return (Contim > Double.MinValue AndAlso Not Double.IsNaN(Contim))
            End Function

            ''' <summary>
            ''' The Use_ flags have no validation or change tracking. Each setter stores the value
            ''' as given, and nothing else in this class reads the flags.
            ''' </summary>
            Public Property Use_Material As Boolean
                Get
                    Return _Use_Material
                End Get
                Set(ByVal value As Boolean)
                    _Use_Material = value
                End Set
            End Property
            Public Property Use_Liquid As Boolean
                Get
                    Return _Use_Liquid
                End Get
                Set(ByVal value As Boolean)
                    _Use_Liquid = value
                End Set
            End Property
            Public Property Use_Vapor As Boolean
                Get
                    Return _Use_Vapor
                End Get
                Set(ByVal value As Boolean)
                    _Use_Vapor = value
                End Set
            End Property
            Public Property Use_Velocity As Boolean
                Get
                    Return _Use_Velocity
                End Get
                Set(ByVal value As Boolean)
                    _Use_Velocity = value
                End Set
            End Property
            Public Property Use_Concentration As Boolean
                Get
                    Return _Use_Concentration
                End Get
                Set(ByVal value As Boolean)
                    _Use_Concentration = value
                End Set
            End Property
            Public Property Use_Capillary As Boolean
                Get
                    Return _Use_Capillary
                End Get
                Set(ByVal value As Boolean)
                    _Use_Capillary = value
                End Set
            End Property
            Public Property Use_CO2 As Boolean
                Get
                    Return _Use_CO2
                End Get
                Set(ByVal value As Boolean)
                    _Use_CO2 = value
                End Set
            End Property
            Public Property Use_Dpdp As Boolean
                Get
                    Return _Use_Dpdp
                End Get
                Set(ByVal value As Boolean)
                    _Use_Dpdp = value
                End Set
            End Property
            Public Property Use_Density As Boolean
                Get
                    Return _Use_Density
                End Get
                Set(ByVal value As Boolean)
                    _Use_Density = value
                End Set
            End Property
            Public Property Use_Displacement As Boolean
                Get
                    Return _Use_Displacement
                End Get
                Set(ByVal value As Boolean)
                    _Use_Displacement = value
                End Set
            End Property
            Public Property Use_Fhydrate As Boolean
                Get
                    Return _Use_Fhydrate
                End Get
                Set(ByVal value As Boolean)
                    _Use_Fhydrate = value
                End Set
            End Property
            Public Property Use_FluxNet As Boolean
                Get
                    Return _Use_FluxNet
                End Get
                Set(ByVal value As Boolean)
                    _Use_FluxNet = value
                End Set
            End Property
            Public Property Use_FluxVolume As Boolean
                Get
                    Return _Use_FluxVolume
                End Get
                Set(ByVal value As Boolean)
                    _Use_FluxVolume = value
                End Set
            End Property
            Public Property Use_FluxVWG As Boolean
                Get
                    Return _Use_FluxVWG
                End Get
                Set(ByVal value As Boolean)
                    _Use_FluxVWG = value
                End Set
            End Property
            Public Property Use_Fwater As Boolean
                Get
                    Return _Use_Fwater
                End Get
                Set(ByVal value As Boolean)
                    _Use_Fwater = value
                End Set
            End Property
            Public Property Use_Head As Boolean
                Get
                    Return _Use_Head
                End Get
                Set(ByVal value As Boolean)
                    _Use_Head = value
                End Set
            End Property
            Public Property Use_Permeability As Boolean
                Get
                    Return _Use_Permeability
                End Get
                Set(ByVal value As Boolean)
                    _Use_Permeability = value
                End Set
            End Property
            Public Property Use_Porosity As Boolean
                Get
                    Return _Use_Porosity
                End Get
                Set(ByVal value As Boolean)
                    _Use_Porosity = value
                End Set
            End Property
            Public Property Use_Pressure As Boolean
                Get
                    Return _Use_Pressure
                End Get
                Set(ByVal value As Boolean)
                    _Use_Pressure = value
                End Set
            End Property
            Public Property Use_Saturation As Boolean
                Get
                    Return _Use_Saturation
                End Get
                Set(ByVal value As Boolean)
                    _Use_Saturation = value
                End Set
            End Property
            Public Property Use_Source As Boolean
                Get
                    Return _Use_Source
                End Get
                Set(ByVal value As Boolean)
                    _Use_Source = value
                End Set
            End Property
            Public Property Use_Strain As Boolean
                Get
                    Return _Use_Strain
                End Get
                Set(ByVal value As Boolean)
                    _Use_Strain = value
                End Set
            End Property
            Public Property Use_Stress As Boolean
                Get
                    Return _Use_Stress
                End Get
                Set(ByVal value As Boolean)
                    _Use_Stress = value
                End Set
            End Property
            Public Property Use_Temperature As Boolean
                Get
                    Return _Use_Temperature
                End Get
                Set(ByVal value As Boolean)
                    _Use_Temperature = value
                End Set
            End Property
            Public Property Use_WaterTable As Boolean
                Get
                    Return _Use_WaterTable
                End Get
                Set(ByVal value As Boolean)
                    _Use_WaterTable = value
                End Set
            End Property

            ''' <summary>
            ''' The static type of Me is FEHM_CONT, so the compiler binds the Visit overload that
            ''' matches this nested type. No other object is visited from here.
            ''' </summary>
            Public Overloads Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Write format for output activity. Corresponds to FEHM's control file 'hist' section.
        ''' </summary>
        <Serializable()>
        Public Class FEHM_HIST
            Implements AcceptsVisitors

            ''' <summary>
            ''' Print water pressure.
            ''' </summary>
            Public Const DefaultUse_WaterPressure As Boolean = False
            ''' <summary>
            ''' Print water head (flag variable).
            ''' </summary>
            Public Const DefaultUse_Head As Boolean = False
            ''' <summary>
            ''' The remaining history flags also default to False, so a new FEHM_HIST selects no
            ''' history quantities until a caller turns one on.
            ''' </summary>
            Public Const DefaultUse_Saturation As Boolean = False
            Public Const DefaultUse_WaterContent As Boolean = False
            Public Const DefaultUse_Flow As Boolean = False
            Public Const DefaultUse_WaterDensity As Boolean = False
            Public Const DefaultUse_WaterTable As Boolean = False

            Public Const DefaultNodes As String = ""
            ''' <summary>
            ''' Use_Nodes starts True and Use_Coordinates starts False. The class stores both
            ''' independently and does not stop both being True or both False.
            ''' </summary>
            Public Const DefaultUse_Nodes As Boolean = True
            Public Const DefaultUse_Coordinates As Boolean = False

#Region "data"
            Private _Use_WaterPressure As Boolean = DefaultUse_WaterPressure
            ''' <summary>
            ''' This flag is separate from FEHM_CONT.Use_Head. It defaults to False here and True
            ''' there, and nothing links the two.
            ''' </summary>
            Private _Use_Head As Boolean = DefaultUse_Head
            Private _Use_Saturation As Boolean = DefaultUse_Saturation
            Private _Use_WaterContent As Boolean = DefaultUse_WaterContent
            Private _Use_Flow As Boolean = DefaultUse_Flow
            Private _Use_WaterDensity As Boolean = DefaultUse_WaterDensity
            Private _Use_WaterTable As Boolean = DefaultUse_WaterTable
            Private _Nodes As String = DefaultNodes
            Dim _nodalpointslist As List(Of OneNodalPoint)
            Private _Use_Nodes As Boolean = DefaultUse_Nodes
            Private _Use_Coordinates As Boolean = DefaultUse_Coordinates
            ''' <summary>
            ''' This public field starts as an empty list, so items can be appended to a new
            ''' instance at once. The attributes name the XML array Nodal_Points_List and each
            ''' element One_Nodal_Point. Nothing in this class ties its contents to Nodes or
            ''' Use_Nodes, and callers may replace the list, including with Nothing.
            ''' </summary>
            <XmlArray("Nodal_Points_List"), XmlArrayItem("One_Nodal_Point", GetType(OneNodalPoint))>
            Public NodalPointsList As List(Of OneNodalPoint) = New List(Of OneNodalPoint)
#End Region

            ''' <summary>
            ''' This is a plain flag: setting it does not touch Nodes, NodalPointsList or
            ''' Use_Coordinates.
            ''' </summary>
            Public Property Use_Nodes As Boolean
                Get
                    Return _Use_Nodes
                End Get
                Set(ByVal value As Boolean)
                    _Use_Nodes = value
                End Set
            End Property
            Public Property Use_Coordinates As Boolean
                Get
                    Return _Use_Coordinates
                End Get
                Set(ByVal value As Boolean)
                    _Use_Coordinates = value
                End Set
            End Property

            ''' <summary>
            ''' Nodes holds free text. The setter does no parsing or validation and accepts Nothing.
            ''' </summary>
            Public Property Nodes As String
                Get
                    Return _Nodes
                End Get
                Set(ByVal value As String)
                    _Nodes = value
                End Set
            End Property

            ''' <summary>
            ''' The remaining history flags are plain pass-through properties with no validation.
            ''' </summary>
            Public Property Use_WaterPressure As Boolean
                Get
                    Return _Use_WaterPressure
                End Get
                Set(ByVal value As Boolean)
                    _Use_WaterPressure = value
                End Set
            End Property
            Public Property Use_Head As Boolean
                Get
                    Return _Use_Head
                End Get
                Set(ByVal value As Boolean)
                    _Use_Head = value
                End Set
            End Property
            Public Property Use_Saturation As Boolean
                Get
                    Return _Use_Saturation
                End Get
                Set(ByVal value As Boolean)
                    _Use_Saturation = value
                End Set
            End Property
            Public Property Use_WaterContent As Boolean
                Get
                    Return _Use_WaterContent
                End Get
                Set(ByVal value As Boolean)
                    _Use_WaterContent = value
                End Set
            End Property
            Public Property Use_Flow As Boolean
                Get
                    Return _Use_Flow
                End Get
                Set(ByVal value As Boolean)
                    _Use_Flow = value
                End Set
            End Property
            Public Property Use_WaterDensity As Boolean
                Get
                    Return _Use_WaterDensity
                End Get
                Set(ByVal value As Boolean)
                    _Use_WaterDensity = value
                End Set
            End Property
            Public Property Use_WaterTable As Boolean
                Get
                    Return _Use_WaterTable
                End Get
                Set(ByVal value As Boolean)
                    _Use_WaterTable = value
                End Set
            End Property

            ''' <summary>
            ''' This is the same single-object visit as FEHM_CONT.Accept but binds the FEHM_HIST
            ''' overload. NodalPointsList and its points are not visited from here.
            ''' </summary>
            Public Overloads Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

#Region "Properties"
        ''' <summary>
        ''' Both fields start as Nothing and are filled on demand by the property getters below, so
        ''' an untouched outer object holds no groups in its fields.
        ''' </summary>
        Dim _Fehm_Cont As FEHM_CONT
        Dim _Fehm_Hist As FEHM_HIST
#End Region
        ''' <summary>
        ''' This parameterless constructor is implicitly Public, which is the form XmlSerializer
        ''' needs to create the object.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' The getter creates a default FEHM_CONT on first read and keeps it, so reads never return
        ''' Nothing. Example: after FehmCont = Nothing, the next read yields a new group with Ncntr
        ''' at Long.MinValue and six flags on.
        ''' </summary>
        Public Overloads Property FehmCont As FEHM_CONT
            Get
                If _Fehm_Cont Is Nothing Then _Fehm_Cont = New FEHM_CONT
                Return _Fehm_Cont
            End Get
            Set(ByVal value As FEHM_CONT)
                ' The setter stores the given reference without copying, so the caller and this
                ' object share one FEHM_CONT and both see later changes.
                _Fehm_Cont = value
            End Set
        End Property
        ''' <summary>
        ''' Creation on demand works as in FehmCont. A read after assigning Nothing yields a new
        ''' FEHM_HIST with an empty NodalPointsList and every history flag False.
        ''' </summary>
        Public Overloads Property FehmHist As FEHM_HIST
            Get
                If _Fehm_Hist Is Nothing Then _Fehm_Hist = New FEHM_HIST
                Return _Fehm_Hist
            End Get
            Set(ByVal value As FEHM_HIST)
                ' As with FehmCont, the reference is stored as given and shared with the caller.
                _Fehm_Hist = value
            End Set
        End Property
        ''' <summary>
        ''' This visits the outer object only. FehmCont and FehmHist are not read here, so neither
        ''' group is created or visited as a side effect.
        ''' </summary>
        Public Overloads Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
