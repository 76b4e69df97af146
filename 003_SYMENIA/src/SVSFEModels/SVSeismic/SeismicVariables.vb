' Builds a fixed, in-memory catalogue of seismic result variables once per process and answers
' lookups against it. A shared constructor fills an ArrayList and a dictionary with the same
' OneSVSeismicVariable objects. The dictionary is keyed by the lower-cased Variable_Viewed name,
' so the two collections must stay in step. The name-based getters read the dictionary and fall
' back to "", False or Nothing for unknown names, while the integer lookup and the plot filter
' walk the list in insertion order. Each entry's nested IsValid methods decide whether a variable
' is offered, using the model's system type, its SVFlux coupling and a plot index.
Namespace SVSFEModels.SVSeismic
''' <summary>
''' Every member is Shared, so the catalogue holds no per-model state and is the same for every
''' caller. Model-specific filtering happens only through the svDataSource argument passed to
''' GetPlotVarDictionary.
''' </summary>
Public Class SeismicVariables
    ''' <summary>
    ''' Holds the entries in the order the generator methods add them, not sorted by ViewOrder, and
    ''' GetOneVariable(Integer) and GetPlotVarDictionary walk it in that order. Elements come back
    ''' as Object and are converted to OneSVSeismicVariable when assigned.
    ''' </summary>
    Private Shared _SeismicVariableList As New ArrayList
    ''' <summary>
    ''' Maps Variable_Viewed.ToLower to the same object that is stored in the list. Dictionary.Add
    ''' throws on a repeated key, so each Variable_Viewed must differ from every other one ignoring
    ''' case, or type initialization fails.
    ''' </summary>
    Private Shared _SeismicVarDictionary As New Generic.Dictionary(Of String, OneSVSeismicVariable)

    ''' <summary>
    ''' Runs once, before the first use of any Shared member, and fixes the list order: General and
    ''' Coordinate entries, then displacement, velocity and acceleration, then mesh, stress and
    ''' strain. If any Add throws here, the runtime raises a TypeInitializationException and every
    ''' later access to the class fails the same way.
    ''' </summary>
    Shared Sub New()
        ' Reordering these calls changes the list order, and so the order in which
        ' GetPlotVarDictionary inserts entries. It does not change which entries exist or the
        ' result of any name lookup.
        GenerateVariables_Deformation()

        GenerateVariables()
        GenerateVariables_Mesh()

        GenerateVariables_totalstress()
        GenerateVariables_strain()


    End Sub
    ''' <summary>
    ''' Adds the nineteen motion entries: seven displacement, six velocity and six acceleration.
    ''' Each block follows one pattern: create a new object, set its fields, append it to the list,
    ''' then add it to the dictionary under its lower-cased name. Every entry here sets all the view
    ''' flags except Vector and Grid, plus InitialVar. One_DY stays False, so none of them is
    ''' offered for a ONE_DIMENSION_V model.
    ''' </summary>
    Private Shared Sub GenerateVariables()
        ' This instance becomes Ux, and every later entry gets its own New object. That matters
        ' because the list and dictionary keep references, so reusing one object would make later
        ' assignments overwrite earlier entries.
        Dim oneVariable As New OneSVSeismicVariable
        'Displacement
        '************************************************************************************************
        '************************************************************************************************
        oneVariable.ViewOrder = 10
        ' Variable_Index is the integer searched by GetOneVariable(Integer). Together with 310 for
        ' All, the motion entries use every even index from 292 to 330 exactly once. ViewOrder is
        ' set independently of it; Ux, for example, has ViewOrder 10 and index 292.
        oneVariable.Variable_Index = 292
        oneVariable.Category = "Displacement"
        oneVariable.Description = "x displacement"
        ' Variable_Viewed is both the display name and, lower-cased, the dictionary key. "Ux" is
        ' stored under "ux" and is found by GetOneVariable("UX") as well as GetOneVariable("ux").
        oneVariable.Variable_Viewed = "Ux"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        ' InitialVar is what GetVariableIsInitial reports. In this catalogue it is True only for
        ' the motion entries and All.
        oneVariable.InitialVar = True
        ' GetVariableUnitType hands out UnitType exactly as written. The spelling and case differ
        ' between groups ("Length" here, "velocity" and "percent" below), so consumers must
        ' compare these strings as stored.
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        ' The entry is appended to the list before the dictionary Add. A duplicate-key failure
        ' here would abort type initialization, so a half-filled catalogue can never be used.
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 12
        oneVariable.Variable_Index = 294
        oneVariable.Category = "Displacement"
        oneVariable.Description = "y displacement"
        oneVariable.Variable_Viewed = "Uy"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 14
        oneVariable.Variable_Index = 296
        oneVariable.Category = "Displacement"
        oneVariable.Description = "z displacement"
        oneVariable.Variable_Viewed = "Uz"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        ' ViewOrder does not follow declaration order. totd takes 30 and the relative components
        ' jump to 60-64, so sorting by ViewOrder interleaves displacement with velocity (16-20,
        ' 68-72) and acceleration (22-26, 74-78).
        oneVariable.ViewOrder = 30
        oneVariable.Variable_Index = 312
        oneVariable.Category = "Displacement"
        oneVariable.Description = "total displacement"
        ' Stored under the key "totd"; its flags match the x, y and z components.
        oneVariable.Variable_Viewed = "totd"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        ' The relative displacements use ViewOrder 60-64 and Variable_Index 314-318, with flags
        ' identical to the absolute components.
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 60
        oneVariable.Variable_Index = 314
        oneVariable.Category = "Displacement"
        oneVariable.Description = "x relative displacement"
        oneVariable.Variable_Viewed = "Uxr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 62
        oneVariable.Variable_Index = 316
        oneVariable.Category = "Displacement"
        oneVariable.Description = "y relative displacement"
        oneVariable.Variable_Viewed = "Uyr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 64
        oneVariable.Variable_Index = 318
        oneVariable.Category = "Displacement"
        oneVariable.Description = "z relative displacement"
        oneVariable.Variable_Viewed = "Uzr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True

        oneVariable.InitialVar = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        'velocity
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        ' The velocity entries copy the displacement flags exactly; only Category, the names, the
        ' indices and UnitType differ.
        oneVariable.ViewOrder = 16
        oneVariable.Variable_Index = 298
        oneVariable.Category = "Velocity"
        oneVariable.Description = "x velocity"
        oneVariable.Variable_Viewed = "Vx"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        ' The unit type is lower-case "velocity", unlike "Length" in the displacement group.
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 18
        oneVariable.Variable_Index = 300
        oneVariable.Category = "Velocity"
        oneVariable.Description = "y velocity"
        oneVariable.Variable_Viewed = "Vy"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 20
        oneVariable.Variable_Index = 302
        oneVariable.Category = "Velocity"
        oneVariable.Description = "z velocity"
        oneVariable.Variable_Viewed = "Vz"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        ' The relative velocities use ViewOrder 68-72 and Variable_Index 320-324.
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 68
        oneVariable.Variable_Index = 320
        oneVariable.Category = "Velocity"
        oneVariable.Description = "x relative velocity"
        oneVariable.Variable_Viewed = "Vxr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 70
        oneVariable.Variable_Index = 322
        oneVariable.Category = "Velocity"
        oneVariable.Description = "y relative velocity"
        oneVariable.Variable_Viewed = "Vyr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 72
        oneVariable.Variable_Index = 324
        oneVariable.Category = "Velocity"
        oneVariable.Description = "z relative velocity"
        oneVariable.Variable_Viewed = "Vzr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "velocity"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        'acceleretion
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        ' The acceleration entries use the unit type "gravity_anytimeunits", which
        ' GetVariableUnitType returns unchanged.
        oneVariable.ViewOrder = 22
        oneVariable.Variable_Index = 304
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "x acceleration"
        oneVariable.Variable_Viewed = "Ax"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 24
        oneVariable.Variable_Index = 306
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "y acceleration"
        oneVariable.Variable_Viewed = "Ay"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 26
        oneVariable.Variable_Index = 308
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "z acceleration"
        oneVariable.Variable_Viewed = "Az"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        ' The relative accelerations use ViewOrder 74-78 and Variable_Index 326-330, which closes
        ' the even range that started at 292.
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 74
        oneVariable.Variable_Index = 326
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "x relative acceleration"
        oneVariable.Variable_Viewed = "Axr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 76
        oneVariable.Variable_Index = 328
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "y relative acceleration"
        oneVariable.Variable_Viewed = "Ayr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 78
        oneVariable.Variable_Index = 330
        oneVariable.Category = "Acceleration"
        oneVariable.Description = "z relative acceleration"
        oneVariable.Variable_Viewed = "Azr"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        oneVariable.UnitType = "gravity_anytimeunits"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

    End Sub

    ''' <summary>
    ''' Adds the four Geometry entries for deformed-mesh views. They are the only entries that set
    ''' Grid, the single flag GRID_MESH checks. They leave Contour, Elevation, Surface, Report,
    ''' History, AcuMesh, Table and Transfer False, so GRID_MESH is the only plot index that offers
    ''' them.
    ''' </summary>
    Private Shared Sub GenerateVariables_Mesh()
        Dim oneVariable As New OneSVSeismicVariable
        '************************************************************************************************
        '************************************************************************************************

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 5
        oneVariable.Variable_Index = 226
        oneVariable.Category = "Geometry"
        oneVariable.Description = "Deformed Mesh"
        ' The display name contains a space, so the key is "deformed mesh" and callers must pass
        ' the space too.
        oneVariable.Variable_Viewed = "Deformed Mesh"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Grid = True
        ' Mesh3D is True only for this entry in the whole catalogue, so GetVariableMesh3D returns
        ' True for "Deformed Mesh" alone.
        oneVariable.Mesh3D = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 6
        oneVariable.Variable_Index = 227
        oneVariable.Category = "Geometry"
        oneVariable.Description = "xy Deformed Mesh"
        ' The name is an expression string kept as written. The whole string is lower-cased to
        ' form the key, so a lookup must match every character, including the operators and the
        ' comma.
        oneVariable.Variable_Viewed = "x+Mz*u,y+Mz*v"
        ' There is no Two_D flag, so these three plane views are offered only for THREE_DIMMENSION
        ' models, or for system values outside the cases IsValid_ForSystem lists.
        oneVariable.Three_D = True
        oneVariable.Grid = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 7
        oneVariable.Variable_Index = 228
        oneVariable.Category = "Geometry"
        oneVariable.Description = "xz Deformed Mesh"
        oneVariable.Variable_Viewed = "x+My*u,z+My*w"
        oneVariable.Three_D = True
        oneVariable.Grid = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 8
        oneVariable.Variable_Index = 229
        oneVariable.Category = "Geometry"
        oneVariable.Description = "yz Deformed Mesh"
        oneVariable.Variable_Viewed = "y+Mx*v,z+Mx*w"
        oneVariable.Three_D = True
        oneVariable.Grid = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


    End Sub

    ''' <summary>
    ''' Adds the General "All" entry and the three Coordinate entries. This is the first generator
    ''' the shared constructor calls, so these four sit at the head of the list.
    ''' </summary>
    Private Shared Sub GenerateVariables_Deformation()
        Dim oneVariable As New OneSVSeismicVariable
        'General
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 28
        oneVariable.Variable_Index = 310
        oneVariable.Category = "General"
        oneVariable.Description = "All Variables"
        ' Nothing in this class treats "all" as a wildcard. It is filtered and looked up like any
        ' other variable.
        oneVariable.Variable_Viewed = "All"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        ' AcuMesh is explicitly False, so "All" is left out of ACUMESH_FILE requests, while every
        ' other view flag it sets is True.
        oneVariable.AcuMesh = False
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.InitialVar = True
        ' With an empty UnitType, GetVariableUnitType returns "" for "All", the same value it
        ' returns for an unknown name. varPresent is needed to tell the two apart.
        oneVariable.UnitType = ""
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        ' For the coordinate entries ViewOrder equals Variable_Index (405, 402, 403). Xm sets
        ' neither Surface, Table, Transfer nor InitialVar, so it is not offered for SURFACE,
        ' TABLE_FILE or any Transfer-gated index.
        oneVariable.ViewOrder = 405
        oneVariable.Variable_Index = 405
        oneVariable.Category = "Coordinate"
        oneVariable.Description = "X deformed coordinate"
        oneVariable.Variable_Viewed = "Xm"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.History = True
        oneVariable.AcuMesh = True
        oneVariable.Report = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        ' Ym has ViewOrder 402, which sorts before Zm (403) and Xm (405) even though Xm is added
        ' first.
        oneVariable.ViewOrder = 402
        oneVariable.Variable_Index = 402
        oneVariable.Category = "Coordinate"
        oneVariable.Description = "Y deformed coordinate"
        oneVariable.Variable_Viewed = "Ym"
        ' Ym is the only coordinate entry with One_DY. In a ONE_DIMENSION_V model the vertical
        ' coordinate is offered, while Xm and Zm are not.
        oneVariable.One_DY = True
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.History = True
        oneVariable.AcuMesh = True
        oneVariable.Report = True
        oneVariable.UnitType = "Length"
        ' CreateAs3D with CreateAs3DVar "Zm" pairs this name with Zm. GetVariableCreateAs3D and
        ' GetVariableCreateAs3DVar report that pairing, and callers decide what to do with it.
        oneVariable.CreateAs3D = True
        oneVariable.CreateAs3DVar = "Zm"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 403
        oneVariable.Variable_Index = 403
        oneVariable.Category = "Coordinate"
        oneVariable.Description = "Z deformed coordinate"
        ' Zm has Three_D but neither Two_D nor One_DY, so it is offered only for 3D models. It is
        ' the target named by Ym's CreateAs3DVar.
        oneVariable.Variable_Viewed = "Zm"
        oneVariable.Contour = True
        oneVariable.Three_D = True
        oneVariable.Elevation = True
        oneVariable.History = True
        oneVariable.Report = True
        oneVariable.AcuMesh = True
        oneVariable.UnitType = "Length"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
    End Sub

    ''' <summary>
    ''' Adds the eight total-stress entries, all with UnitType "stress" and none with InitialVar. sr
    ''' and st set no dimension flag at all. IsValid_ForSystem therefore rejects them for each of
    ''' the five system types it lists, and they pass only for a system value outside those cases.
    ''' </summary>
    Private Shared Sub GenerateVariables_totalstress()
        Dim oneVariable As New OneSVSeismicVariable
        'Stress
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 29
        oneVariable.Variable_Index = 208
        oneVariable.Category = "Stress"
        oneVariable.Description = "x total stress"
        oneVariable.Variable_Viewed = "sx"
        ' sx, sy and sz carry One_DY, and with Ym and ey they are the only entries offered in a
        ' ONE_DIMENSION_V model.
        oneVariable.One_DY = True
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 30
        oneVariable.Variable_Index = 209
        oneVariable.Category = "Stress"
        oneVariable.Description = "r total stress"
        oneVariable.Variable_Viewed = "sr"
        ' No One_DY, Two_D or Three_D flag is set, so sr is kept out of every system type that
        ' IsValid_ForSystem names.
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 31
        oneVariable.Variable_Index = 210
        oneVariable.Category = "Stress"
        oneVariable.Description = "y total stress"
        oneVariable.Variable_Viewed = "sy"
        oneVariable.One_DY = True
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        ' sy is paired with sz through CreateAs3D, just as Ym is with Zm.
        ' GetVariableCreateAs3DVar("SY") therefore returns "sz".
        oneVariable.CreateAs3D = True
        oneVariable.CreateAs3DVar = "sz"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 32
        oneVariable.Variable_Index = 211
        oneVariable.Category = "Stress"
        oneVariable.Description = "z total stress"
        oneVariable.Variable_Viewed = "sz"
        ' Unlike Zm and ez, sz also carries One_DY and Two_D, so it is offered outside 3D models
        ' as well.
        oneVariable.One_DY = True
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 33
        oneVariable.Variable_Index = 212
        oneVariable.Category = "Stress"
        oneVariable.Description = "t total stress"
        oneVariable.Variable_Viewed = "st"
        ' Like sr, st sets no dimension flag and is excluded for every listed system type.
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 34
        oneVariable.Variable_Index = 213
        oneVariable.Category = "Stress"
        oneVariable.Description = "xy total stress"
        ' sxy, syz and sxz carry Two_D and Three_D but not One_DY, so 1D vertical models do not
        ' offer the shear components.
        oneVariable.Variable_Viewed = "sxy"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 36
        oneVariable.Variable_Index = 214
        oneVariable.Category = "Stress"
        oneVariable.Description = "yz total stress"
        oneVariable.Variable_Viewed = "syz"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 38
        oneVariable.Variable_Index = 215
        oneVariable.Category = "Stress"
        oneVariable.Description = "xz total stress"
        oneVariable.Variable_Viewed = "sxz"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "stress"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

    End Sub

    ''' <summary>
    ''' Adds the nine strain entries, all with UnitType "percent" and none with InitialVar. ey is
    ''' the only one with One_DY, and er, et and erz carry no dimension flag. ez, exz and eyz are 3D
    ''' only, while ex and exy are offered for 2D and 3D.
    ''' </summary>
    Private Shared Sub GenerateVariables_strain()
        Dim oneVariable As New OneSVSeismicVariable
        'strain
        '************************************************************************************************
        '************************************************************************************************

        oneVariable = New OneSVSeismicVariable
        ' Here ViewOrder runs 87-95 and Variable_Index 217-225, both in step with declaration
        ' order.
        oneVariable.ViewOrder = 87
        oneVariable.Variable_Index = 217
        oneVariable.Category = "Strain"
        oneVariable.Description = "x strain"
        oneVariable.Variable_Viewed = "ex"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 88
        oneVariable.Variable_Index = 218
        oneVariable.Category = "Strain"
        oneVariable.Description = "r strain"
        oneVariable.Variable_Viewed = "er"
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 89
        oneVariable.Variable_Index = 219
        oneVariable.Category = "Strain"
        oneVariable.Description = "y strain"
        oneVariable.Variable_Viewed = "ey"
        oneVariable.One_DY = True
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        ' ey is paired with ez in the same way sy is paired with sz, so
        ' GetVariableCreateAs3D("ey") is True and GetVariableCreateAs3DVar("ey") is "ez".
        oneVariable.CreateAs3D = True
        oneVariable.CreateAs3DVar = "ez"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 90
        oneVariable.Variable_Index = 220
        oneVariable.Category = "Strain"
        oneVariable.Description = "z strain"
        ' ez is the pairing target and sets only Three_D among the dimension flags.
        oneVariable.Variable_Viewed = "ez"
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 91
        oneVariable.Variable_Index = 221
        oneVariable.Category = "Strain"
        oneVariable.Description = "t strain"
        oneVariable.Variable_Viewed = "et"
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)


        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 92
        oneVariable.Variable_Index = 222
        oneVariable.Category = "Strain"
        oneVariable.Description = "xy shear strain"
        oneVariable.Variable_Viewed = "exy"
        oneVariable.Two_D = True
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 93
        oneVariable.Variable_Index = 223
        oneVariable.Category = "Strain"
        oneVariable.Description = "rz shear strain"
        ' erz, like er and et, has no dimension flag, so the listed system types never offer it.
        oneVariable.Variable_Viewed = "erz"
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"

        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 94
        oneVariable.Variable_Index = 224
        oneVariable.Category = "Strain"
        oneVariable.Description = "xz shear strain"
        oneVariable.Variable_Viewed = "exz"
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)

        '************************************************************************************************
        '************************************************************************************************
        oneVariable = New OneSVSeismicVariable
        oneVariable.ViewOrder = 95
        oneVariable.Variable_Index = 225
        oneVariable.Category = "Strain"
        oneVariable.Description = "yz shear strain"
        oneVariable.Variable_Viewed = "eyz"
        oneVariable.Three_D = True
        oneVariable.Contour = True
        oneVariable.Elevation = True
        oneVariable.Surface = True
        oneVariable.AcuMesh = True
        oneVariable.Table = True
        oneVariable.Transfer = True
        oneVariable.Report = True
        oneVariable.History = True
        oneVariable.UnitType = "percent"
        _SeismicVariableList.Add(oneVariable)
        _SeismicVarDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
    End Sub

    ''' <summary>
    ''' Returns the shared ArrayList itself, not a copy. Anything added or removed through it
    ''' changes what every caller and GetOneVariable(Integer) see, and the change is not reflected
    ''' in the dictionary used by the name lookups.
    ''' </summary>
    Public Shared ReadOnly Property VariableList() As ArrayList
        Get
            Return _SeismicVariableList
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared dictionary itself, so changes made through it affect every name-based
    ''' getter in this class but not the list.
    ''' </summary>
    Public Shared Function GetVarDictionary() As Dictionary(Of String, OneSVSeismicVariable)
        Return _SeismicVarDictionary
    End Function

    ''' <summary>
    ''' Builds a new dictionary on each call, holding the entries valid for the given model and plot
    ''' index. Entries are added in list order under their lower-cased names, and the values are the
    ''' shared entry objects. Example: for a ONE_DIMENSION_V model and CONTOUR, the entries with
    ''' both One_DY and Contour are Ym, sx, sy, sz and ey, so five keys come back.
    ''' </summary>
    Public Shared Function GetPlotVarDictionary(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX, ByVal thePlotType As GeneralDEF.PLOT_TYPES) As Dictionary(Of String, OneSVSeismicVariable)
        Dim rtnDictionary As New Generic.Dictionary(Of String, OneSVSeismicVariable)
        Dim oneVariable As OneSVSeismicVariable

        For kk As Integer = 0 To VariableList.Count - 1
            oneVariable = VariableList(kk)
            ' This Add cannot hit a duplicate key, because every list entry has a distinct
            ' lower-cased name; the shared constructor already enforced that.
            If oneVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then
                rtnDictionary.Add(oneVariable.Variable_Viewed.ToLower, oneVariable)
            End If
        Next
        Return rtnDictionary

    End Function

    ''' <summary>
    ''' Matches names regardless of case, because both the stored keys and the lookup use ToLower.
    ''' Returns Nothing for an unknown name, so callers must check the result. A Nothing argument
    ''' throws NullReferenceException at ToLower instead of returning Nothing.
    ''' </summary>
    Public Shared Function GetOneVariable(ByVal strVariableViewed As String) As OneSVSeismicVariable
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Searches the list in order for a matching Variable_Index and returns the first match, or
    ''' Nothing. The indices are distinct across the catalogue, so at most one entry can match. For
    ''' example, 405 returns the Xm entry and 216 returns Nothing.
    ''' </summary>
    Public Shared Function GetOneVariable(ByVal intVariableID As Integer) As OneSVSeismicVariable
        Dim oneVariable As OneSVSeismicVariable
        For kk As Integer = 0 To VariableList.Count - 1
            oneVariable = VariableList(kk)
            If oneVariable.Variable_Index = intVariableID Then
                Return oneVariable
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the stored Description for a known name and "" otherwise. Every entry here has a
    ''' non-empty Description, so "" always means the name is not in the catalogue.
    ''' </summary>
    Public Shared Function GetVariableDescription(ByVal strVariableViewed As String, ByVal System As GeneralDEF.SYSTEM_TYPE) As String
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Dim oneVariable As OneSVSeismicVariable = _SeismicVarDictionary.Item(strVariableViewed.ToLower)
            ' A key mapped to Nothing and a missing key both produce "".
            If IsNothing(oneVariable) = False Then
                Return oneVariable.Description
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' For a known name this gives the same result as the one-argument overload below. It differs
    ''' only in returning "" when the stored entry is Nothing.
    ''' </summary>
    Public Shared Function GetVariableCategory(ByVal strVariableViewed As String, ByVal System As GeneralDEF.SYSTEM_TYPE) As String
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Dim oneVariable As OneSVSeismicVariable = _SeismicVarDictionary.Item(strVariableViewed.ToLower)
            If IsNothing(oneVariable) = False Then
                Return oneVariable.Category
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the stored string as is: "Length", "velocity", "gravity_anytimeunits", "stress",
    ''' "percent" or "". An unknown name also gives "", which is indistinguishable from the "All"
    ''' entry.
    ''' </summary>
    Public Shared Function GetVariableUnitType(ByVal strVariableViewed As String) As String
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).UnitType
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Unlike the two-argument overload above, this one reads Category straight off the stored
    ''' entry without a Nothing check.
    ''' </summary>
    Public Shared Function GetVariableCategory(ByVal strVariableViewed As String) As String
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).Category
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' True only for Ym, sy and ey; every other known name and any unknown name gives False.
    ''' </summary>
    Public Shared Function GetVariableCreateAs3D(ByVal strVariableViewed As String) As Boolean
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).CreateAs3D
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A known name returns its CreateAs3DVar, which stays "" unless set, while an unknown name
    ''' returns the input unchanged. So "Sy" gives "sz", "sx" gives "" and "foo" gives "foo".
    ''' Callers that use the result as a variable name must handle "" for known entries.
    ''' </summary>
    Public Shared Function GetVariableCreateAs3DVar(ByVal strVariableViewed As String) As String
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).CreateAs3DVar
        Else
            Return strVariableViewed
        End If
    End Function

    ''' <summary>
    ''' True for the nineteen motion entries and All; False for every other entry and for unknown
    ''' names.
    ''' </summary>
    Public Shared Function GetVariableIsInitial(ByVal strVariableViewed As String) As Boolean
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).InitialVar
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True only for "Deformed Mesh"; False for every other entry and for unknown names.
    ''' </summary>
    Public Shared Function GetVariableMesh3D(ByVal strVariableViewed As String) As Boolean
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return _SeismicVarDictionary.Item(strVariableViewed.ToLower).Mesh3D
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Performs the same key test every name getter runs first. Use it to tell an unknown name from
    ''' a known one whose field is empty or False.
    ''' </summary>
    Public Shared Function varPresent(ByVal strVariableViewed As String) As Boolean
        If _SeismicVarDictionary.ContainsKey(strVariableViewed.ToLower) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' One catalogue entry: its identity (ViewOrder, Variable_Index, names), its unit type,
    ''' per-dimension and per-view flags, and its 3D pairing. The fields are public and mutable, and
    ''' the list, the dictionary and every dictionary from GetPlotVarDictionary share the same
    ''' instance. Changing a field therefore changes it everywhere.
    ''' </summary>
    Public Class OneSVSeismicVariable
        ''' <summary>
        ''' Defaults to -1; every entry built in this class assigns its own ViewOrder.
        ''' </summary>
        Public ViewOrder As Integer = -1
        Public Variable_Index As Integer
        Public Category As String = ""
        Public Description As String = ""
        Public Variable_Viewed As String = ""
        ''' <summary>
        ''' IsValid_ForSystem reads One_DY for ONE_DIMENSION_V, Two_D for TWO_DIMMENSION and Three_D
        ''' for THREE_DIMMENSION.
        ''' </summary>
        Public One_DY As Boolean = False
        Public Two_D As Boolean = False
        Public Three_D As Boolean = False
        ''' <summary>
        ''' IsValid_ForPlotTypeIndex reads Contour, Elevation, Vector, Surface, Grid, AcuMesh,
        ''' Table, Report, History and Transfer, one flag per plot index, with Transfer covering
        ''' four indices.
        ''' </summary>
        Public Contour As Boolean = False
        Public Elevation As Boolean = False
        ''' <summary>
        ''' No entry in this class sets Vector, so a VECTOR request returns no variables.
        ''' </summary>
        Public Vector As Boolean = False
        Public Surface As Boolean = False
        Public Grid As Boolean = False
        Public AcuMesh As Boolean = False
        Public Table As Boolean = False
        Public Transfer As Boolean = False
        Public Report As Boolean = False
        Public History As Boolean = False
        Public InitialVar As Boolean = False
        Public AreaVolume As Boolean = False
        Public AreaVolumeONLY As Boolean = False
        Public UnitType As String = ""
        ''' <summary>
        ''' CreateAs3D and CreateAs3DVar are returned by GetVariableCreateAs3D and
        ''' GetVariableCreateAs3DVar. The target name is stored as written, not lower-cased.
        ''' </summary>
        Public CreateAs3D As Boolean = False
        Public CreateAs3DVar As String = ""

        ''' <summary>
        ''' IsValid_ForSVFluxCoupling reads this flag. It stays False for every entry here, so the
        ''' coupling check never rejects one.
        ''' </summary>
        Public SVFluxNeeded As Boolean = False
        Public ueNeeded As Boolean = False
        ''' <summary>
        ''' GetVariableMesh3D returns this flag; only the Deformed Mesh entry sets it.
        ''' </summary>
        Public Mesh3D As Boolean = False
        Public FlexPDE As Boolean = False
        Public SVCore As Boolean = False
        Public Fehm As Boolean = False
        ''' <summary>
        ''' Unlike the other flags, this one defaults to True.
        ''' </summary>
        Public SeismicCore As Boolean = True
        Public NoSolverCalculationRequired As Boolean = False

#Region "is Valid Property Test for Settings"
        ''' <summary>
        ''' Applies the model-level checks in order (system type, transient, SVFlux coupling) and
        ''' stops at the first failure. svDataSource must not be Nothing, because its properties are
        ''' read immediately.
        ''' </summary>
        Public Function IsValid_ForModelSettings(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If IsValid_ForSystem(svDataSource.SystemType) = False Then
                Return False
            End If
            ' IsValid_ForTransient returns True for either value, so the transient setting never
            ' excludes a variable.
            If IsValid_ForTransient(svDataSource.TransientProblem) = False Then
                Return False
            End If
            If IsValid_ForSVFluxCoupling(svDataSource.HasSVFlux) = False Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns False outright for ONE_DIMENSION_H and PLAN_2D and checks the matching dimension
        ''' flag for the other three listed types. Any system value not listed falls through to
        ''' True. Example: Zm fails in a TWO_DIMMENSION model because Two_D is False, while sx
        ''' passes for all three flagged types.
        ''' </summary>
        Private Function IsValid_ForSystem(ByVal theSystem As GeneralDEF.SYSTEM_TYPE) As Boolean
            Select Case theSystem
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    ' This is a single-line If, so when One_DY is True control leaves the Select
                    ' and reaches the final Return True.
                    If One_DY = False Then Return False
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                    Return False
                Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                    Return False
                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    If Three_D = False Then Return False
                Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                    If Two_D = False Then Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Both branches of the model check accept the variable, whatever the argument.
        ''' </summary>
        Private Function IsValid_ForTransient(ByVal blnTransient As Boolean) As Boolean
            Return True
        End Function


        ''' <summary>
        ''' A coupled model accepts every variable; an uncoupled one rejects only variables with
        ''' SVFluxNeeded set.
        ''' </summary>
        Private Function IsValid_ForSVFluxCoupling(ByVal blnSVFlux As Boolean) As Boolean
            If blnSVFlux Then
                Return True
            Else
                If SVFluxNeeded = False Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

#End Region

#Region "is Valid for PlotTypes"

        ''' <summary>
        ''' Runs the model checks first, then selects on the plot index. Contour, Elevation, Vector,
        ''' Surface and Grid return their flag directly. Report, History, AcuMesh, Table and
        ''' Transfer return False when unset and otherwise fall through to Return True, which gives
        ''' the same result. Example: "All" with THREE_DIMMENSION and ACUMESH_FILE passes the model
        ''' checks, then fails because AcuMesh is False.
        ''' </summary>
        Public Function IsValid_ForPlotTypeIndex(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX,
                                                 ByVal thePlotType As GeneralDEF.PLOT_TYPES) As Boolean
            If IsValid_ForModelSettings(svDataSource) = False Then Return False
            Select Case theTypeIndex
                Case GeneralDEF.PLOT_INDEX.CONTOUR
                    Return Contour
                Case GeneralDEF.PLOT_INDEX.ELEVATION
                    Return Elevation
                Case GeneralDEF.PLOT_INDEX.VECTOR
                    Return Vector
                Case GeneralDEF.PLOT_INDEX.SURFACE
                    Return Surface
                Case GeneralDEF.PLOT_INDEX.GRID_MESH
                    Return Grid
                Case GeneralDEF.PLOT_INDEX.REPORT
                    If Report = False Then Return False
                Case GeneralDEF.PLOT_INDEX.HISTORY
                    If History = False Then Return False
                Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE
                    If AcuMesh = False Then Return False
                Case GeneralDEF.PLOT_INDEX.TABLE_FILE
                    If Table = False Then Return False
                ' TRANSFER_FILE, SVHEAT_VWC, PRIMARY_IC and SVFLUX_HEADFILE all share the Transfer
                ' flag, so setting it offers a variable for all four at once.
                Case GeneralDEF.PLOT_INDEX.TRANSFER_FILE, GeneralDEF.PLOT_INDEX.SVHEAT_VWC,
                    GeneralDEF.PLOT_INDEX.PRIMARY_IC, GeneralDEF.PLOT_INDEX.SVFLUX_HEADFILE
                    If Transfer = False Then Return False
                ' An unlisted plot index excludes every variable. This is the reverse of
                ' IsValid_ForSystem, where an unlisted system value is accepted.
                Case Else
                    Return False
            End Select
            ' Reached only from the five flag-tested cases, and only when their flag is True.
            Return True
        End Function
#End Region
    End Class

End Class
End Namespace
