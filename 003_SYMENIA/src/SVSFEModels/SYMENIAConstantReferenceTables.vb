Namespace SVSFEModels

    ''' <summary>
    ''' Holds one shared table of selector records and a lookup from a selector name to its current
    ''' value in a settings record. Each record carries a default string and a support flag for each
    ''' of versions 3 to 7, plus flags for the model and analysis types it applies to. Every member
    ''' is Shared or a nested type, so there is no per-instance state. The table is built once in
    ''' the shared constructor and then read through SelectControlsList.
    ''' </summary>
    Public Class SYMENIAConstantReferenceTables

        ''' <summary>
        ''' The field initializer runs ahead of the Shared Sub New body, so the list already exists
        ''' when DeploySelectControlsList starts adding to it. Within this class only that method
        ''' adds to the list, and nothing removes from it. An ArrayList holds Object, so the element
        ''' type SELECT_CONTROL is kept only by convention. Add accepts anything, and an item of
        ''' another type added by a caller makes every later cast of that item to SELECT_CONTROL
        ''' fail.
        ''' </summary>
        Private Shared _SelectControlsList As ArrayList = New ArrayList()
        ''' <summary>
        ''' Returns the shared list itself, not a copy. Any Add, Remove or change to a record made
        ''' by one caller is seen by every later reader. Items come back typed as Object and must be
        ''' cast to SELECT_CONTROL.
        ''' </summary>
        Public Shared ReadOnly Property SelectControlsList() As ArrayList
            Get
                Return SYMENIAConstantReferenceTables._SelectControlsList
            End Get
        End Property

        ''' <summary>
        ''' The shared constructor runs once, before the first use of any shared member of this
        ''' class. The list is therefore full by the time SelectControlsList or GetControlValue is
        ''' reached. The runtime runs it only once, even with several threads.
        ''' </summary>
        Shared Sub New()
            ' This is the only call to the private builder, so the records are added once. A
            ' second call from anywhere would append another set with the same names and
            ' SelectIndex values, and a lookup by name would then find whichever copy comes first.
            ' If the builder throws, the type fails to initialise, and the runtime reports a
            ' TypeInitializationException on this and every later access to the class's shared
            ' members.
            DeploySelectControlsList()
        End Sub

        ''' <summary>
        ''' Records are added in ascending SelectIndex, but the indexes have gaps (4, 5, 6, 7, 9,
        ''' 11, ...), so list position and SelectIndex differ. ASPECT sits at position 0 with
        ''' SelectIndex 4, and CELL_LIMIT, the last entry, has SelectIndex 89. Look records up by
        ''' ControlName or SelectIndex; never treat a position as a SelectIndex.
        ''' </summary>
        Private Shared Sub DeploySelectControlsList()
            ' Each record must be a new SELECT_CONTROL instance. It is a class, so the list holds
            ' a reference to it. Filling the same object again without New would overwrite the
            ' record already added, and the list would hold repeated references to that one
            ' object.
            Dim selectRec As New SELECT_CONTROL
            ' Every ControlDefault and IsSupported assignment in this method passes a version from
            ' 3 to 7 explicitly. With an explicit index the accessors never fall back to the
            ' configured version, so building the table does not read GlobalSettings at all. A
            ' version outside 3 to 7 written here would throw from the setter inside the shared
            ' constructor.
            With selectRec
                ' SelectIndex is only stored, never checked. Nothing here rejects a duplicate or
                ' an out-of-order number, so keeping the indexes unique and ascending is up to
                ' whoever edits this table.
                .SelectIndex = 4
                .ControlName = "ASPECT"
                .Description = "Maximum cell aspect ratio. Cells may be stretched to this limit of edge-size ratio."
                ' Each record is given one of the three real categories of CONTROL_TYPE. NONE is
                ' never assigned in this method, so a record that still reads NONE did not come
                ' from this table.
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                ' tValue marks a control whose default is a value rather than True or False. For
                ' ASPECT the stored strings do parse as the numbers 4 and 2, but tValue alone does
                ' not promise that; ITERATE, NGRID and VIEWPOINTX below hold text or nothing.
                .SelectType = SELECT_TYPE.tValue
                ' Defaults can differ per version: ASPECT is 4 for version 3 and 2 for versions 4
                ' to 7. Each version slot has to be set separately.
                .ControlDefault(3) = "4"
                .ControlDefault(4) = "2"
                .ControlDefault(5) = "2"
                .ControlDefault(6) = "2"
                .ControlDefault(7) = "2"
                ' Comments is set to an empty string rather than left as Nothing. Every record in
                ' this method assigns Comments, so readers get either text or "" from any record
                ' in the list.
                .Comments = ""
                ' Example trace: with the configured version at 5, rec.IsSupported() maps the -1
                ' sentinel to 5 and returns the version-5 flag set below, True.
                ' rec.ControlDefault() follows the same path and returns "2".
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' The model-type and analysis flags are set one by one for each record. This
                ' control is not marked for 1D models, while the other model types are.
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            ' List position is set by the order of these Add calls, not by SelectIndex. Moving a
            ' block changes the position of every record after it, so any code that stored a
            ' position would then read a different control.
            _SelectControlsList.Add(selectRec)

            ' Pointing selectRec at a new object leaves the record added just above untouched in
            ' the list, because only the local variable moves on to the next instance.
            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 5
                .ControlName = "AUTOHIST"
                .Description = "Causes history plots to be updated when any other plot is drawn."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                ' tBOOLEAN defaults use the same text that Boolean.ToString produces, so
                ' Boolean.Parse reads them back directly. AUTOHIST reads back as True in every
                ' version.
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' Unlike ASPECT, AUTOHIST is marked for every model type, 1D included, and for
                ' both analysis types. A filter on any single flag keeps it.
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 6
                .ControlName = "AUTOSTAGE"
                .Description = "All specified stages will be calculated with no pause between."
                .ControlType = CONTROL_TYPE.Solution_Control
                ' The default is "True" in all five slots, including version 4, where IsSupported
                ' is False. A reader that takes the default without first checking support would
                ' report a value for a version in which the control is marked off.
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                ' Support is not monotonic across versions. AUTOSTAGE is off for version 4 only,
                ' with 3 and 5 to 7 on. Do not assume a control supported in one version is
                ' supported in all later ones.
                .IsSupported(4) = False
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                ' SteadyState stays True, so AUTOSTAGE is offered for steady-state models of every
                ' type, 1D included.
                .SteadyState = True
                ' Not marked for transient models, like the other staging controls REINITIALIZE,
                ' STAGEGRID and STAGES.
                .Transient = False
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 7
                .ControlName = "BLACK"
                .Description = "Draw all graphic output in black only."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' BLACK and GRAY are separate Boolean records, and both default to "False" in
                ' every version. A model starts in the default palette unless one of them is set.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)


            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 9
                .ControlName = "CHANGELIM"
                .Description = "Specifies the maximum change in any nodal variable allowed on any Newton iteration step (measured relative to the variable norm). Transient Default = 2"
                .ControlType = CONTROL_TYPE.Solution_Control
                ' The default is stored as "0.5", with a point as the decimal separator. Parsing
                ' it under a culture that uses a comma as the separator would not give 0.5, so
                ' numeric readers of these strings need an invariant culture.
                .SelectType = SELECT_TYPE.tValue
                ' ControlDefault holds 0.5 for all versions. The transient default of 2 exists
                ' only as text in Description and Comments, since a record has one default per
                ' version.
                .ControlDefault(3) = "0.5"
                .ControlDefault(4) = "0.5"
                .ControlDefault(5) = "0.5"
                .ControlDefault(6) = "0.5"
                .ControlDefault(7) = "0.5"
                .Comments = "Transient Default = 2"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 11
                .ControlName = "CONTOURGRID"
                .Description = "Resolution specification for contour plots. Actual computation cell sizes will be used unless they exceed the size implied by this resolution."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' 51 is the default in every version. SURFACEGRID also uses 51, while VECTORGRID
                ' uses 31 or 41 and ELEVATIONGRID uses 401, so the grid controls do not share one
                ' default.
                .ControlDefault(3) = "51"
                .ControlDefault(4) = "51"
                .ControlDefault(5) = "51"
                .ControlDefault(6) = "51"
                .ControlDefault(7) = "51"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' One_D is False, as for CONTOURS, NOMINMAX, PAINTED, PAINTGRID and SURFACEGRID,
                ' so a filter for 1D models drops all of these contour and surface plot controls.
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 12
                .ControlName = "CONTOURS"
                ' Inside a VB string literal the doubled quotes stand for one quote character. The
                ' stored Description therefore reads nice in ordinary double quotes, and the same
                ' escape is used in NOMINMAX and NOTIFY_DONE.
                .Description = "Target number of contour levels. Contours are selected to give ""nice"" numbers, and the number of contours may not be exactly as specified here."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' Per the Description, 15 is a target count rather than an exact one. The table
                ' keeps only the string "15" for every version.
                .ControlDefault(3) = "15"
                .ControlDefault(4) = "15"
                .ControlDefault(5) = "15"
                .ControlDefault(6) = "15"
                .ControlDefault(7) = "15"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)
            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 14
                .ControlName = "CURVEGRID"
                .Description = "If ON, cells will be bent to follow curved boundaries, and a 3D mesh will be refined to resolve surface curvature."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default changes from "False" in version 3 to "True" from version 4 on.
                ' SMOOTHINIT changes the same way at version 5, and the two PREFER records change
                ' in step with each other, so a Boolean default cannot be assumed to be the same
                ' in every version.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = "If OFF, neither of these modifications will be attempted, and the computation will proceed with straight-sided triangles or flat-sided tetrahedra. (It may be necessary to turn this option OFF when surfaces are defined by TABLES, because the curvature is infinite at table breaks.)"
                ' Unsupported entries still carry a default, here "False" for version 3.
                ' IsSupported, not an empty default, is what marks a control unavailable for a
                ' version.
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 15
                .ControlName = "ELEVATIONGRID"
                .Description = "Range graph grid size. Graphs on boundaries ignore this number and use the actual mesh points."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' 401 is the largest default among the grid controls. Unlike CONTOURGRID and
                ' SURFACEGRID, ELEVATIONGRID is also marked for 1D models below.
                .ControlDefault(3) = "401"
                .ControlDefault(4) = "401"
                .ControlDefault(5) = "401"
                .ControlDefault(6) = "401"
                .ControlDefault(7) = "401"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 16
                .ControlName = "ERRLIM"
                ' The Description names XERRLIM and TERRLIM, which appear later as their own
                ' records with SelectIndex 83 and 72. The table holds no link between the three
                ' records, so the relation exists only in this text and in their matching
                ' defaults.
                .Description = "This is the primary accuracy control. Both the spatial error control XERRLIM the temporal error control TERRLIM are set to this value unless over-ridden by explicit declaration."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                ' ERRLIM, TERRLIM and XERRLIM share the same defaults: 0.001 for versions 3 and 4,
                ' and 0.002 for 5 to 7. This matches ERRLIM setting the other two, so change all
                ' three together.
                .ControlDefault(3) = "0.001"
                .ControlDefault(4) = "0.001"
                .ControlDefault(5) = "0.002"
                .ControlDefault(6) = "0.002"
                .ControlDefault(7) = "0.002"
                ' OVERSHOOT multiplies this value as well. With the version 3 defaults the
                ' conjugate-gradient tolerance is 0.001 × 0.001 = 1e-6, so a change to ERRLIM's
                ' default also changes that derived tolerance.
                .Comments = "Note: ERRLIM is a estimate of the relative error in the dependent variables. The solution is not guaranteed to lie within this error. It may be necessary to adjust ERRLIM or manually force greater mesh density to achieve the desired solution accuracy."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 17
                .ControlName = "FEATUREPLOT"
                .Description = "If this selector is ON, FEATURE boundaries will be plotted in gray."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = "This was the default behavior in versions prior to 3.10b."
                ' Version 3 alone is marked unsupported here. The same pattern holds for
                ' CURVEGRID, NOTAGS, STAGEGRID, ALIGN_MESH and THREADS, all of which are supported
                ' from version 4 through 7.
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 20
                .ControlName = "FIXDT"
                .Description = "Disables the automatic timestep control. The timestep is fixed at the value given in the TIME section."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "False" in every version. Automatic timestep control therefore
                ' stays in effect unless a model sets FIXDT.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = False
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 21
                .ControlName = "FONT"
                .Description = "Font=1 selects sans-serif font. Font=2 selects serif font."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' The default changes from 1 in version 3 to 2 from version 4 on; by the
                ' Description, that is sans-serif in version 3 and serif afterwards. The value is
                ' stored as text and only 1 and 2 are described, so nothing here limits the range.
                .ControlDefault(3) = "1"
                .ControlDefault(4) = "2"
                .ControlDefault(5) = "2"
                .ControlDefault(6) = "2"
                .ControlDefault(7) = "2"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 23
                .ControlName = "GRAY"
                .Description = "Draws all plots with a gray scale instead of the default color palette."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 24
                .ControlName = "GRIDARC"
                .Description = "Arcs will be gridded with no cell exceeding this angle. Other factors may cause the sizes to be smaller."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' Per the Description, the value is an angle in degrees. At the default of 30, a
                ' 90-degree arc gets at least 90 / 30 = 3 cells, and more if other factors make
                ' the cells smaller.
                .ControlDefault(3) = "30"
                .ControlDefault(4) = "30"
                .ControlDefault(5) = "30"
                .ControlDefault(6) = "30"
                .ControlDefault(7) = "30"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' Not marked for 1D, like ASPECT and CURVEGRID among the mesh controls. GRIDLIMIT
                ' and INITGRIDLIMIT, by contrast, keep One_D True.
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 25
                .ControlName = "GRIDLIMIT"
                .Description = "Maximum number of regrids before a warning is issued. Batch runs stop at this limit."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' The limit is 8 regrids in every version. INITGRIDLIMIT, a separate record, holds
                ' its own default of 5 for the initial refinement passes.
                .ControlDefault(3) = "8"
                .ControlDefault(4) = "8"
                .ControlDefault(5) = "8"
                .ControlDefault(6) = "8"
                .ControlDefault(7) = "8"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 26
                .ControlName = "HARDMONITOR"
                .Description = "Causes MONITORS to be written to the PLOTS output file."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "False" in all versions, so by default monitors are not written
                ' to the plot output file.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 29
                .ControlName = "INITGRIDLIMIT"
                .Description = "Maximum number of regridding passes in the initial refinement to define initial values. INITGRIDLIMIT=0 suppresses initial refinement."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' The Description gives 0 a meaning of its own, no initial refinement. A numeric
                ' reader must therefore accept 0 as a real setting and must not treat it as an
                ' unset value.
                .ControlDefault(3) = "5"
                .ControlDefault(4) = "5"
                .ControlDefault(5) = "5"
                .ControlDefault(6) = "5"
                .ControlDefault(7) = "5"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 30
                .ControlName = "ITERATE"
                ' The Description lets this count grow for large systems and lets iteration stop
                ' early once the convergence criteria are met. The stored default is therefore a
                ' starting limit, not a fixed number of iterations.
                .Description = "Primary conjugate gradient iteration limit. This count may be enlarged automatically for large systems.  Iteration may terminate before this count if convergence criteria are met."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                ' This default is descriptive text, not a number, even though SelectType is
                ' tValue; it names separate steady-state and transient limits. Code that parses
                ' tValue defaults must handle this form. Version 7 holds a single number.
                .ControlDefault(3) = "SS - 1000, T - 500"
                .ControlDefault(4) = "SS - 1000, T - 500"
                .ControlDefault(5) = "SS - 1000, T - 500"
                .ControlDefault(6) = "SS - 1000, T - 500"
                .ControlDefault(7) = "4000"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 32
                .ControlName = "LOGLIMIT"
                .Description = "The range of data in logarithmic plots is limited to LOGLIMIT decades below the maximum data value."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' The value counts decades. With 15 and a maximum data value of 1e3, logarithmic
                ' plots show data down to 1e-12.
                .ControlDefault(3) = "15"
                .ControlDefault(4) = "15"
                .ControlDefault(5) = "15"
                .ControlDefault(6) = "15"
                .ControlDefault(7) = "15"
                ' The record holds only the global default. A LOG qualifier on an individual plot
                ' overrides it, as the Comments state, and that override is not modelled in this
                ' table.
                .Comments = "This is a global control which may be overridden by the local LOG(number) qualifier on the plot command."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 36
                .ControlName = "NEWTON"
                ' The PREFER_SPEED and PREFER_STABILITY Descriptions equate those selectors to
                ' NEWTON=1 and NEWTON=3. This Description says they override NEWTON, yet the table
                ' stores the defaults of all three independently, with no link between them.
                .Description = "Sets the maximum Newton iteration limit. PREFER_SPEED and PREFER_STABILITY will override this number."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                ' The steady-state formula in Comments, (2/changelim)+20, gives 2/0.5 + 20 = 24
                ' with the CHANGELIM default of 0.5. The transient default of 3 appears only in
                ' Comments, because ControlDefault stores one value per version, not one per
                ' analysis type.
                .ControlDefault(3) = "24"
                .ControlDefault(4) = "24"
                .ControlDefault(5) = "50"
                .ControlDefault(6) = "50"
                .ControlDefault(7) = "40"
                .Comments = "Transient default: 3. Steady-State default: FlexPDE6 Default is (2/changelim)+20. FlexPDE7 default is 40"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 37
                .ControlName = "NGRID"
                .Description = "Specifies the number of mesh rows in each dimension. Use this control to set the maximum cell size in open areas."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' Another non-numeric tValue default, giving one row count per dimension. Version
                ' 7 raises 2D from 15 to 20 and 3D from 10 to 12, while 1D stays at 100.
                .ControlDefault(3) = "1D - 100, 2D - 15, 3D - 10"
                .ControlDefault(4) = "1D - 100, 2D - 15, 3D - 10"
                .ControlDefault(5) = "1D - 100, 2D - 15, 3D - 10"
                .ControlDefault(6) = "1D - 100, 2D - 15, 3D - 10"
                .ControlDefault(7) = "1D - 100, 2D - 20, 3D - 12"
                ' The student defaults listed in Comments are kept only as text; no version slot
                ' holds them.
                .Comments = "Student Defaults: 1D - 50 (v6) 25 (v7), 2D - 10, 3D - 5"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 38
                .ControlName = "NODELIMIT"
                .Description = "Specifies the maximum node count."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' The node cap grows with version: 100000 for version 3, 200000 for 4 and 4000000
                ' for 5 and 6. That is a forty-fold rise from version 3 to version 5, since
                ' 4000000 / 100000 = 40.
                .ControlDefault(3) = "100000"
                .ControlDefault(4) = "200000"
                .ControlDefault(5) = "4000000"
                .ControlDefault(6) = "4000000"
                ' NODELIMIT is unsupported in version 7 and has an empty default there. CELL_LIMIT
                ' is supported only in version 7, so of the two, NODELIMIT covers versions 3 to 6
                ' and CELL_LIMIT covers version 7.
                .ControlDefault(7) = ""
                ' The XERRLIM Comments refer back to this limit. The reference is only in the
                ' text, so removing this record leaves that remark pointing at nothing in the
                ' table.
                .Comments = "If mesh refinement tries to create more nodes than the limit, the cell-merge limit will be raised to try to balance errors across a mesh of the specified size."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = False
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 40
                .ControlName = "NOMINMAX"
                .Description = "Deletes ""o"" and ""x"" marks at min and max values on all contour plots."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "False" in every version, so the min and max marks appear on
                ' contour plots unless NOMINMAX is set.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 43
                .ControlName = "NOTAGS"
                .Description = "Suppresses level identifying tags on all contour and elevation plots."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' One_D stays True although the tags belong to contour and elevation plots. This
                ' matches ELEVATIONGRID, which is also marked for 1D, and differs from CONTOURS,
                ' which is not.
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 44
                .ControlName = "NOTIFY_DONE"
                .Description = "Requests that FlexPDE emit a beep and a ""DONE"" message at completion of the run."
                ' Grouped as Solution_Control. Code that splits records by ControlType lists it
                ' with the solver settings, not the graphics ones.
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 45
                .ControlName = "NOTIPS"
                .Description = "Plot arrows in vector plots without arrowheads. Useful for bi-directional stress plots."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' Not marked for 1D, as with the other plot-drawing Booleans NOMINMAX, PAINTED and
                ' PAINTGRID.
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 52
                .ControlName = "OVERSHOOT"
                .Description = "Sub-iteration convergence control. Conjugate-Gradient solutions will iterate to a tolerance of OVERSHOOT*ERRLIM."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                ' The conjugate-gradient tolerance is OVERSHOOT times ERRLIM. With version 7
                ' defaults that is 0.0001 × 0.002 = 2e-7; with version 5 or 6 it is 0.0005 × 0.002
                ' = 1e-6.
                .ControlDefault(3) = "0.001"
                .ControlDefault(4) = "0.001"
                .ControlDefault(5) = "0.0005"
                .ControlDefault(6) = "0.0005"
                .ControlDefault(7) = "0.0001"
                ' The Comments say other multipliers may apply, so OVERSHOOT × ERRLIM is the base
                ' tolerance and not necessarily the final one.
                .Comments = "Some solution methods may apply additional multipliers"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 53
                .ControlName = "PAINTED"
                ' PAINTED sets the global default. Per the Description, a single plot can still be
                ' painted through its own PAINT modifier, and that per-plot choice is not stored
                ' here.
                .Description = "Draw color-filled contour plots. Plots can be painted individually by selecting PAINT in the plot modifiers."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)


            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 54
                .ControlName = "PAINTGRID"
                .Description = "Draw color-filled grid plots. Colors represent distinct materials, as defined by parameters."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "True" in every version, the opposite of PAINTED. By default,
                ' grid plots are filled while contour plots are not.
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 57
                .ControlName = "PLOTINTEGRATE"
                ' Per the Description, cylindrical integrals weight each point by 2*pi*r. A point
                ' at r = 1 therefore counts about 6.28 times its value, and one at r = 0.5 about
                ' 3.14 times.
                .Description = "Integrate all spatial plots. Default is volume and surface integrals, using 2*pi*r weighting in cylindrical geometry. Histories are not automatically integrated, and must be explicitly integrated."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 59
                .ControlName = "PREFER_SPEED"
                ' The Description gives this selector as NEWTON=1 with REMATRIX off. REMATRIX has
                ' no record in this table and no case in GetControlValue.
                .Description = "This selector chooses parameters for nonlinear time-dependent problems that result in greatest solution speed for well-behaved problems.  Equivalent to NEWTON=1, REMATRIX=Off."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The PREFER_SPEED and PREFER_STABILITY defaults mirror each other, with exactly
                ' one True per version: speed for 3, 6 and 7, stability for 4 and 5. Changing one
                ' without the other leaves both or neither on by default.
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                ' Both preference selectors are marked SteadyState False, so they apply to
                ' transient models only. FIXDT and TERRLIM are marked the same way.
                .SteadyState = False
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 60
                .ControlName = "PREFER_STABILITY"
                ' The NEWTON=3 equivalence matches the transient NEWTON default of 3 given in the
                ' NEWTON record's Comments.
                .Description = "This selector chooses parameters for nonlinear time-dependent problems that result in greatest solution stability in ill-behaved problems.  Equivalent to NEWTON=3, REMATRIX=On."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' Mirror of the PREFER_SPEED defaults above; keep the two sets in step.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = False
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 61
                .ControlName = "PRINTMERGE"
                ' Per the Description, EXPORT output is written to one file per time or stage.
                ' This Boolean, "False" in every version, merges that output into a single file.
                .Description = "Send all stages or plot times of each EXPORT statement to a single file. By default, EXPORTS create a separate file for each time or stage. Individual EXPORTS can be controlled by plot modifiers."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                ' Every model-type and analysis flag is False, so any filter on these flags
                ' excludes this control for every model.
                .One_D = False
                .Two_D = False
                .Plan = False
                .Axisymmetric = False
                .Three_D = False
                .SteadyState = False
                .Transient = False
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 63
                .ControlName = "REGRID"
                .Description = "By default, FlexPDE implements adaptive mesh refinement. This selector can be used to turn it off and proceed with a fixed mesh."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "True" in every version, so adaptive refinement runs unless a
                ' model turns REGRID off. GRIDLIMIT and INITGRIDLIMIT above bound the number of
                ' refinement passes.
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 64
                .ControlName = "REINITIALIZE"
                .Description = "Causes each Stage of a STAGED model to be reinitialized with the INITIAL VALUES specifications, instead of preserving the results of the previous stage."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "False", so by default each stage starts from the results of the
                ' previous stage, as the Description states.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = False
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 65
                .ControlName = "SMOOTHINIT"
                .Description = "Implements a mild initial-value smoothing for time dependent models, to help ameliorate discontinuous initial conditions."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' A reader that compares a stored value with its default has to use the right
                ' version. For SMOOTHINIT, False equals the default in version 4 but differs from
                ' it in version 5.
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 66
                .ControlName = "STAGEGRID"
                .Description = "Forces regeneration of mesh with each stage of a staged model. FlexPDE attempts to detect stage dependencies in the domain and regenerate the mesh, but this selector may be used to override the automatic detection."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = ""
                ' Not available in version 3, while STAGES and REINITIALIZE are. A support check
                ' for a version-3 staged model therefore drops STAGEGRID but keeps the other two.
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = False
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 67
                .ControlName = "STAGES"
                .Description = "Parameter-studies may be run automatically by selecting a number of Stages. Unless the geometric domain parameters change with stage, the mesh and solution of one stage are used as a starting point for the next."
                .ControlType = CONTROL_TYPE.Solution_Control
                ' STAGES is the only staging record typed tValue. Its default of "1" in every
                ' version means a single stage, so no parameter study runs unless the user raises
                ' it.
                .SelectType = SELECT_TYPE.tValue
                .ControlDefault(3) = "1"
                .ControlDefault(4) = "1"
                .ControlDefault(5) = "1"
                .ControlDefault(6) = "1"
                .ControlDefault(7) = "1"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = False
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 68
                ' ALIGN_MESH breaks the alphabetical run of names, but its SelectIndex of 68 stays
                ' ascending, and ascending SelectIndex is the order this method follows.
                .ControlName = "ALIGN_MESH"
                ' Description is empty here. The only text for this control is its Comments value,
                ' so a display that shows Description shows nothing for it.
                .Description = ""
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tBOOLEAN
                .ControlDefault(3) = "False"
                .ControlDefault(4) = "False"
                .ControlDefault(5) = "False"
                .ControlDefault(6) = "False"
                .ControlDefault(7) = "False"
                .Comments = "Not documented in FlexPDE help"
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)


            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 71
                .ControlName = "SURFACEGRID"
                ' SelectIndex jumps from 68 to 71 at this record. Indexes 69 and 70 have no
                ' record, so a lookup by SelectIndex for either finds nothing.
                .Description = "Selects the minimum resolution for Surface plots."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                .ControlDefault(3) = "51"
                .ControlDefault(4) = "51"
                .ControlDefault(5) = "51"
                .ControlDefault(6) = "51"
                .ControlDefault(7) = "51"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 72
                .ControlName = "TERRLIM"
                .Description = "This is the primary temporal accuracy control."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                .ControlDefault(3) = "0.001"
                .ControlDefault(4) = "0.001"
                .ControlDefault(5) = "0.002"
                .ControlDefault(6) = "0.002"
                .ControlDefault(7) = "0.002"
                ' The Comments describe the timestep rule. With the default 0.002, a step whose
                ' estimated relative time error is 0.003 is cut, while one at 0.001 lets the next
                ' step grow.
                .Comments = "In time dependent models, the timestep will be cut if the estimated relative error in time integration exceeds this value. The timestep will be increased if the estimated temporal error is smaller than this value. TERRLIM may also be set by use of ERRLI"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = False
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 73
                .ControlName = "TEXTSIZE"
                .Description = "Controls size of text on plot output. Value is number of lines per page, so larger numbers mean smaller text."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' The value counts lines per page, so it runs opposite to text size. At 70 lines
                ' per page each line gets half the height it gets at the default of 35.
                .ControlDefault(3) = "35"
                .ControlDefault(4) = "35"
                .ControlDefault(5) = "35"
                .ControlDefault(6) = "35"
                .ControlDefault(7) = "35"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 74
                .ControlName = "THERMAL_COLORS"
                .Description = "Sets the order of colors used in labeling plots. ON puts red is at the top (hot). OFF puts red at the bottom (lowest spectral color)."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tBOOLEAN
                ' The default is "True" in every version, so by default red labels the top, or
                ' hot, end of the range.
                .ControlDefault(3) = "True"
                .ControlDefault(4) = "True"
                .ControlDefault(5) = "True"
                .ControlDefault(6) = "True"
                .ControlDefault(7) = "True"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 79
                .ControlName = "VECTORGRID"
                .Description = "Sets minimum resolution of Vector plots."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' A version-dependent grid default: a lookup with the configured version at 4
                ' gives "31", and with 5 gives "41".
                .ControlDefault(3) = "31"
                .ControlDefault(4) = "31"
                .ControlDefault(5) = "41"
                .ControlDefault(6) = "41"
                .ControlDefault(7) = "41"
                .Comments = ""
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 80
                .ControlName = "VIEWPOINTX"
                .Description = "Defines default viewpoint for SURFACE plots. If no VIEWPOINT clause is used, the viewing azimuth defaults to 216 degrees, the distance to three times the size, and the viewing elevation to 30 degrees."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' The default is empty for every version, so no fixed value is given here. A
                ' numeric parse of these defaults has to accept the empty string.
                .ControlDefault(3) = ""
                .ControlDefault(4) = ""
                .ControlDefault(5) = ""
                .ControlDefault(6) = ""
                .ControlDefault(7) = ""
                ' The Comments show one VIEWPOINT clause with three parts. The table splits it
                ' into VIEWPOINTX, VIEWPOINTY and VIEWPOINTANGLE, with SelectIndex 80, 81 and 82,
                ' so code that writes the clause has to join three records.
                .Comments = "VIEWPOINT ( x, y, angle ) If no VIEWPOINT clause is used, the viewing azimuth defaults to 216 degrees, the distance to three times the size, and the viewing elevation to 30 degrees."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 81
                .ControlName = "VIEWPOINTY"
                .Description = "Defines default viewpoint for SURFACE plots. If no VIEWPOINT clause is used, the viewing azimuth defaults to 216 degrees, the distance to three times the size, and the viewing elevation to 30 degrees."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' Empty in every version, like VIEWPOINTX. Of the three viewpoint records, only
                ' VIEWPOINTANGLE holds a value.
                .ControlDefault(3) = ""
                .ControlDefault(4) = ""
                .ControlDefault(5) = ""
                .ControlDefault(6) = ""
                .ControlDefault(7) = ""
                .Comments = "VIEWPOINT ( x, y, angle ) If no VIEWPOINT clause is used, the viewing azimuth defaults to 216 degrees, the distance to three times the size, and the viewing elevation to 30 degrees."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 82
                .ControlName = "VIEWPOINTANGLE"
                .Description = "Defines default viewpoint for SURFACE plots. Angle is in degrees. (In 3D, this specifies a position in the cut plane)"
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' 30 matches the 30-degree viewing elevation that the Comments give as the
                ' fallback when no VIEWPOINT clause is used.
                .ControlDefault(3) = "30"
                .ControlDefault(4) = "30"
                .ControlDefault(5) = "30"
                .ControlDefault(6) = "30"
                .ControlDefault(7) = "30"
                .Comments = "VIEWPOINT ( x, y, angle ) If no VIEWPOINT clause is used, the viewing azimuth defaults to 216 degrees, the distance to three times the size, and the viewing elevation to 30 degrees."
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = False
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 83
                .ControlName = "XERRLIM"
                .Description = "This is the primary spatial accuracy control."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                .ControlDefault(3) = "0.001"
                .ControlDefault(4) = "0.001"
                .ControlDefault(5) = "0.002"
                .ControlDefault(6) = "0.002"
                .ControlDefault(7) = "0.002"
                ' Per the Comments, any cell whose estimated relative error is above this value is
                ' split. With the default 0.002, a cell at 0.005 is split and one at 0.001 is
                ' kept, unless NODELIMIT is exceeded.
                .Comments = "Any cell in which the estimated relative spatial error in the dependent variables exceeds this value will be split (unless NODELIMIT is exceeded). XERRLIM may also be set by use of ERRLIM. [Note: XERRLIM is a estimate of the relative error in the depend"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 84
                .ControlName = "THREADS"
                .Description = "Use multiple processors. Time savings using THREADS will depend on how much of the total processing time is spent in the Conjugate-Gradient iteration."
                .ControlType = CONTROL_TYPE.Solution_Control
                .SelectType = SELECT_TYPE.tValue
                ' The default is "1", a single thread, in every version, including version 3,
                ' where IsSupported is False.
                .ControlDefault(3) = "1"
                .ControlDefault(4) = "1"
                .ControlDefault(5) = "1"
                .ControlDefault(6) = "1"
                .ControlDefault(7) = "1"
                .Comments = ""
                .IsSupported(3) = False
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 85
                .ControlName = "HISTORY_LIMIT"
                .Description = "Automatic compression of history data occurs at this limit. Early data, which was generated on smaller time steps, will be averaged into larger time lumps."
                .ControlType = CONTROL_TYPE.Global_Graphics_Control
                .SelectType = SELECT_TYPE.tValue
                ' 100000 in every version. SelectIndex 86, between this record and MERGEDIST, has
                ' no record, and neither does 88.
                .ControlDefault(3) = "100000"
                .ControlDefault(4) = "100000"
                .ControlDefault(5) = "100000"
                .ControlDefault(6) = "100000"
                .ControlDefault(7) = "100000"
                .Comments = "Not documented in FlexPDE help"
                .IsSupported(3) = True
                .IsSupported(4) = True
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 87
                .ControlName = "MERGEDIST"
                .Description = "controls the proximity at which the mesh generator will consider two points to be the same."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                ' 0 in every version. As with INITGRIDLIMIT, 0 is a stored value, so a reader
                ' cannot use 0 to mean that no default was set.
                .ControlDefault(3) = "0"
                .ControlDefault(4) = "0"
                .ControlDefault(5) = "0"
                .ControlDefault(6) = "0"
                .ControlDefault(7) = "0"
                .Comments = ""
                ' Supported only from version 5 on. The default "0" is still stored for versions 3
                ' and 4.
                .IsSupported(3) = False
                .IsSupported(4) = False
                .IsSupported(5) = True
                .IsSupported(6) = True
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

            selectRec = New SELECT_CONTROL
            With selectRec
                .SelectIndex = 89
                .ControlName = "CELL_LIMIT"
                .Description = "Specifies the maximum cell count."
                .ControlType = CONTROL_TYPE.Mesh_Generation_controls
                .SelectType = SELECT_TYPE.tValue
                .ControlDefault(3) = "0"
                .ControlDefault(4) = "0"
                .ControlDefault(5) = "0"
                .ControlDefault(6) = "0"
                .ControlDefault(7) = "0"
                ' These Comments mirror NODELIMIT's, with cells in place of nodes. They add that
                ' NGRID and other factors set the initial mesh, so this cap cannot shrink the mesh
                ' below that starting size.
                .Comments = "If mesh refinement tries to create more cells than the limit, the cell-merge threshold will be raised to try to balance errors across a mesh of the specified size. This control cannot be used to reduce the size if the initial mesh construction, which is dictated by NGRID, user density controls, and domain boundary feature sizes."
                ' Supported only in version 7, the inverse of NODELIMIT's 3 to 6. The default "0"
                ' is still stored for every version, so check IsSupported before writing a default
                ' out.
                .IsSupported(3) = False
                .IsSupported(4) = False
                .IsSupported(5) = False
                .IsSupported(6) = False
                .IsSupported(7) = True
                .One_D = True
                .Two_D = True
                .Plan = True
                .Axisymmetric = True
                .Three_D = True
                .SteadyState = True
                .Transient = True
            End With
            _SelectControlsList.Add(selectRec)

        End Sub

        ''' <summary>
        ''' DefaultMemberAttribute names ControlDefault as the member InvokeMember uses when called
        ''' with an empty name. Reflection callers asking for the default member therefore reach the
        ''' version-indexed default string.
        ''' </summary>
        <System.Reflection.DefaultMember("ControlDefault")>
        Public Class SELECT_CONTROL
            ''' <summary>
            ''' These are auto-implemented properties with no validation. Any value is accepted, and
            ''' a new instance starts with 0 for SelectIndex and Nothing for the strings.
            ''' </summary>
            Public Property SelectIndex As Integer
            ''' <summary>
            ''' ControlName is the key that GetControlValue matches on, so it must be spelled
            ''' exactly as the Case label there.
            ''' </summary>
            Public Property ControlName As String
            Public Property Description As String
            Public Property ControlType As CONTROL_TYPE
            Public Property SelectType As SELECT_TYPE

            ''' <summary>
            ''' Defaults are stored as strings per version, whatever the SelectType. A slot that was
            ''' never set returns Nothing rather than an empty string.
            ''' </summary>
            Private _controlDefaultv3 As String
            Private _controlDefaultv4 As String
            Private _controlDefaultv5 As String
            Private _controlDefaultv6 As String
            Private _controlDefaultv7 As String
            ''' <summary>
            ''' The version is optional; leave it out to use the configured FlexPDE version.
            ''' </summary>
            Public Property ControlDefault(Optional version As Integer = -1) As String
                Get
                    ' -1 is the sentinel for "no version given". The configured FlexPDE version is
                    ' read at each call, so the same record can return a different default if the
                    ' configuration changes after the table is built. Any other version outside 3
                    ' to 7, including 0, ends in the exception below.
                    If version = -1 Then version = GlobalSettings.SYMENIA_Config.FlexPDE_Version

                    ' Each version has its own field. Adding a version needs a new field plus a
                    ' new Case in both accessors of this property and of IsSupported; any other
                    ' number falls through to Case Else.
                    Select Case version
                        Case 3
                            Return _controlDefaultv3
                        Case 4
                            Return _controlDefaultv4
                        Case 5
                            Return _controlDefaultv5
                        Case 6
                            Return _controlDefaultv6
                        Case 7
                            Return _controlDefaultv7
                        Case Else
                            ' The exception comes from a property read. A loop that reads
                            ' ControlDefault() for every record therefore stops at the first
                            ' record when the configured version has no slot.
                            Throw New ArgumentException($"FlexPDE version {version} is not yet supported by PRINOTEC LE!")
                    End Select
                End Get
                Set(value As String)
                    ' The setter resolves the version the same way as the getter. A write without
                    ' an index lands only in the slot for the configured version and leaves the
                    ' other four versions unchanged.
                    If version = -1 Then version = GlobalSettings.SYMENIA_Config.FlexPDE_Version

                    Select Case version
                        Case 3
                            _controlDefaultv3 = value
                        Case 4
                            _controlDefaultv4 = value
                        Case 5
                            _controlDefaultv5 = value
                        Case 6
                            _controlDefaultv6 = value
                        Case 7
                            _controlDefaultv7 = value
                        Case Else
                            ' The setter throws the same way. DeploySelectControlsList passes only
                            ' versions 3 to 7, so this branch is not reached while the table is
                            ' built.
                            Throw New ArgumentException($"FlexPDE version {version} is not yet supported by PRINOTEC LE!")
                    End Select
                End Set
            End Property
            ''' <summary>
            ''' Free text, set to "" by the builder when a record has nothing to add.
            ''' </summary>
            Public Property Comments As String

            Private _IsSupported3 As Boolean
            Private _IsSupported4 As Boolean
            Private _IsSupported5 As Boolean
            Private _IsSupported6 As Boolean
            Private _IsSupported7 As Boolean
            ''' <summary>
            ''' The same version rules as ControlDefault apply. A version slot that was never set
            ''' reads False, so a record with no IsSupported line for a version counts as
            ''' unsupported there.
            ''' </summary>
            Public Property IsSupported(Optional version As Integer = -1) As Boolean
                Get
                    ' Like ControlDefault, this reads the configured version on each call.
                    ' IsSupported() and ControlDefault() with no argument agree on the version
                    ' only if the configuration does not change between the two calls.
                    If version = -1 Then version = GlobalSettings.SYMENIA_Config.FlexPDE_Version

                    Select Case version
                        Case 3
                            Return _IsSupported3
                        Case 4
                            Return _IsSupported4
                        Case 5
                            Return _IsSupported5
                        Case 6
                            Return _IsSupported6
                        Case 7
                            Return _IsSupported7
                        Case Else
                            Throw New ArgumentException($"FlexPDE version {version} is not yet supported by PRINOTEC LE!")
                    End Select
                End Get
                Set(value As Boolean)
                    ' A write without a version changes only the flag for the configured version.
                    ' The builder never writes that way; it always passes the version.
                    If version = -1 Then version = GlobalSettings.SYMENIA_Config.FlexPDE_Version
                    Select Case version
                        Case 3
                            _IsSupported3 = value
                        Case 4
                            _IsSupported4 = value
                        Case 5
                            _IsSupported5 = value
                        Case 6
                            _IsSupported6 = value
                        Case 7
                            _IsSupported7 = value
                        Case Else
                            Throw New ArgumentException($"FlexPDE version {version} is not yet supported by PRINOTEC LE!")
                    End Select
                End Set
            End Property
            ''' <summary>
            ''' The applicability flags are one per model type plus one each for steady-state and
            ''' transient. A new SELECT_CONTROL has all of them False until they are set.
            ''' </summary>
            Public Property One_D As Boolean
            ''' <summary>
            ''' Two_D, Plan, Axisymmetric and Three_D are separate flags rather than one enum, so a
            ''' record can be marked for any mix of model types. In this table they are all True on
            ''' every record except PRINTMERGE, where they are all False; only One_D varies between
            ''' records.
            ''' </summary>
            Public Property Two_D As Boolean
            Public Property Plan As Boolean
            Public Property Axisymmetric As Boolean
            Public Property Three_D As Boolean
            ''' <summary>
            ''' SteadyState and Transient are also independent. A record may be True for both, True
            ''' for one, or, as with PRINTMERGE, True for neither.
            ''' </summary>
            Public Property SteadyState As Boolean
            Public Property Transient As Boolean
        End Class

        ''' <summary>
        ''' NONE is value 0, which is what ControlType holds on a new SELECT_CONTROL before it is
        ''' set.
        ''' </summary>
        Public Enum CONTROL_TYPE
            ''' <summary>
            ''' The values follow declaration order from 0: NONE 0, Solution_Control 1,
            ''' Global_Graphics_Control 2, Mesh_Generation_controls 3. Any stored number depends on
            ''' this order, so a new member has to go at the end to keep the existing values.
            ''' </summary>
            NONE
            Solution_Control
            Global_Graphics_Control
            Mesh_Generation_controls
        End Enum
        ''' <summary>
        ''' NONE is value 0, the SelectType of a record not yet set. tBOOLEAN defaults are stored as
        ''' the strings "True" and "False". tValue defaults are strings too and may be empty or hold
        ''' descriptive text.
        ''' </summary>
        Public Enum SELECT_TYPE
            ''' <summary>
            ''' The values are NONE 0, tBOOLEAN 1, tValue 2 and tTEXT 3. No record in this table
            ''' uses tTEXT; text-like defaults such as those of ITERATE and NGRID are typed tValue.
            ''' </summary>
            NONE
            tBOOLEAN
            tValue
            tTEXT
        End Enum

        ''' <summary>
        ''' Maps a control name to the matching field of the settings record. A name with no case
        ''' returns Nothing, so callers cannot tell an unknown name from a field that holds Nothing.
        ''' The result is Object: numeric and Boolean fields come back boxed, and the caller must
        ''' convert them.
        ''' </summary>
        Public Shared Function GetControlValue(aSelectData As GeneralDEF.SELECT_DATA, controlName As String) As Object
            ' controlName is compared with each Case label in turn. Under Option Compare Binary,
            ' the language default, the match is case-sensitive, so "aspect" falls through to Case
            ' Else. A Nothing name compares equal to the empty string, matches no label and also
            ' returns Nothing.
            Select Case controlName
                Case "ASPECT"
                    ' The labels copy the ControlName strings of the table exactly. A record
                    ' renamed in DeploySelectControlsList must be renamed here as well, or its
                    ' value reads as Nothing.
                    Return aSelectData.ASPECT
                Case "AUTOHIST"
                    Return aSelectData.AUTOHIST
                Case "AUTOSTAGE"
                    Return aSelectData.AUTOSTAGE
                Case "BLACK"
                    Return aSelectData.BLACK
                Case "CHANGELIM"
                    Return aSelectData.CHANGELIM
                Case "CONTOURGRID"
                    Return aSelectData.CONTOURGRID
                Case "CONTOURS"
                    Return aSelectData.CONTOURS
                Case "CURVEGRID"
                    Return aSelectData.CURVEGRID
                Case "ELEVATIONGRID"
                    Return aSelectData.ELEVATIONGRID
                Case "ERRLIM"
                    Return aSelectData.ERRLIM
                Case "FEATUREPLOT"
                    Return aSelectData.FEATUREPLOT
                Case "FIXDT"
                    Return aSelectData.FIXDT
                Case "FONT"
                    Return aSelectData.FONT
                Case "GRAY"
                    Return aSelectData.GRAY
                Case "GRIDARC"
                    Return aSelectData.GRIDARC
                Case "GRIDLIMIT"
                    Return aSelectData.GRIDLIMIT
                Case "HARDMONITOR"
                    Return aSelectData.HARDMONITOR
                Case "INITGRIDLIMIT"
                    Return aSelectData.INITGRIDLIMIT
                Case "ITERATE"
                    Return aSelectData.ITERATE
                Case "LOGLIMIT"
                    Return aSelectData.LOGLIMIT
                ' The order of the cases does not match the list order; for example, MERGEDIST
                ' sits here between LOGLIMIT and NEWTON but near the end of the list. The labels
                ' are distinct, so the order does not change any result.
                Case "MERGEDIST"
                    Return aSelectData.MERGEDIST
                Case "NEWTON"
                    Return aSelectData.NEWTON
                Case "NGRID"
                    Return aSelectData.NGRID
                Case "NODELIMIT"
                    Return aSelectData.NODELIMIT
                Case "NOMINMAX"
                    Return aSelectData.NOMINMAX
                Case "NOTAGS"
                    Return aSelectData.NOTAGS
                Case "NOTIFY_DONE"
                    Return aSelectData.NOTIFY_DONE
                Case "NOTIPS"
                    Return aSelectData.NOTIPS
                Case "OVERSHOOT"
                    Return aSelectData.OVERSHOOT
                Case "PAINTED"
                    Return aSelectData.PAINTED
                Case "PAINTGRID"
                    Return aSelectData.PAINTGRID
                Case "PLOTINTEGRATE"
                    Return aSelectData.PLOTINTEGRATE
                Case "PREFER_SPEED"
                    Return aSelectData.PREFER_SPEED
                Case "PREFER_STABILITY"
                    Return aSelectData.PREFER_STABILITY
                Case "PRINTMERGE"
                    Return aSelectData.PRINTMERGE
                Case "REGRID"
                    Return aSelectData.REGRID
                Case "REINITIALIZE"
                    Return aSelectData.REINITIALIZE
                Case "SMOOTHINIT"
                    Return aSelectData.SMOOTHINIT
                Case "STAGEGRID"
                    Return aSelectData.STAGEGRID
                Case "STAGES"
                    Return aSelectData.STAGES
                Case "ALIGN_MESH"
                    Return aSelectData.ALIGN_MESH
                ' STEEPNESS has a case here but no record in SelectControlsList. Code that walks
                ' the list never asks for it; only a direct call by name reaches it.
                Case "STEEPNESS"
                    Return aSelectData.STEEPNESS
                Case "SURFACEGRID"
                    Return aSelectData.SURFACEGRID
                Case "TERRLIM"
                    Return aSelectData.TERRLIM
                Case "TEXTSIZE"
                    Return aSelectData.TEXTSIZE
                Case "THERMAL_COLORS"
                    Return aSelectData.THERMAL_COLORS
                Case "VECTORGRID"
                    Return aSelectData.VECTORGRID
                Case "VIEWPOINTX"
                    Return aSelectData.VIEWPOINTX
                Case "VIEWPOINTY"
                    Return aSelectData.VIEWPOINTY
                Case "VIEWPOINTANGLE"
                    Return aSelectData.VIEWPOINTANGLE
                Case "XERRLIM"
                    Return aSelectData.XERRLIM
                Case "THREADS"
                    ' Example trace: for "THREADS", the Select reaches this case and returns the
                    ' THREADS field of aSelectData, boxed as Object.
                    Return aSelectData.THREADS
                Case "HISTORY_LIMIT"
                    Return aSelectData.HISTORY_LIMIT
                Case "CELL_LIMIT"
                    ' NODELIMIT and CELL_LIMIT both have cases, so this returns the stored field
                    ' for either one even in a version where that record's IsSupported is False.
                    ' Checking support is left to the caller.
                    Return aSelectData.CELL_LIMIT
                ' Every ControlName in the table has a case above. A new record needs a new case
                ' here as well, or its current value reads as Nothing.
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class
End Namespace
