' Holds one shared table of display data for every user-level boundary condition type, plus the
' code that converts between that user-level type and each product's own boundary condition enum.
' The USER_BC_TYPE value doubles as the row index into AllUserBoundaryConditions, so the name,
' icon, unit, colour and shape lookups all read the same row. The Product* wrappers first
' translate a product index to a user type through UserBCFromProductBC and then reuse those
' lookups. UserBCList decides which user types to offer for a boundary from the product, the
' solver, the system type, the transient flag, the consolidation flags and the head initial
' condition. The remaining helpers pick SVSOLID fill colours, rename directional flux types when a
' model moves to another system, and convert user types to and from menu strings.
Imports SYMENIA.View

Namespace SVSFEModels
''' <summary>
''' Class representing user defined boundary condition settings for all products.
''' </summary>
<Serializable>
Public Class SVSBCSettings

    ''' <summary>
    ''' Two dimensional string array describing each user boundary condition.
    ''' Index 1 = bc type.
    ''' Index 2 = 0 - Display Name, 1 - icon filename, 2 - unit type, 3 - line color, 4 - display shape
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared AllUserBoundaryConditions(,) As String = {
        {"NULL", "Space.ico", "", "Empty", ""},                                         'Indicates the boundary has not been assigned a boundary condition
        {"BC_None", "Space.ico", "", "Empty", ""},                                      'Collection boundary with no BC assigned
        {"BC_NoBC", "Space.ico", "", "Empty", ""},                                      'Collection boundary with no BC assigned
        {"BC_ZeroFlux", "Space.ico", "", "Gray", ""},
        {"BC_Continue", "Space.ico", "", "Empty", ""},                                  'Currently used for SVHEAT axisymmetric non-top boundary and svsolid 2nd+ points
        {"BC_FluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_NormalFluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_XFluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_YFluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ZFluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_RFluxExpression", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_HeadExpression", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_ConcentrationExpression", "BCBlueTriangle.ico", "Concentration", "Blue", "EquilateralTriangle"},
        {"BC_TemperatureExpression", "BCBlueTriangle.ico", "Temperature", "Blue", "EquilateralTriangle"},
        {"BC_PressureExpression", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_FluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_NormalFluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_XFluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_YFluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ZFluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_RFluxData", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_HeadData", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_ConcentrationData", "BCBlueTriangle.ico", "Concentration", "Blue", "EquilateralTriangle"},
        {"BC_TemperatureData", "BCBlueTriangle.ico", "Temperature", "Blue", "EquilateralTriangle"},
        {"BC_PressureData", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_Climate", "BCBrownDiamond.ico", "", "Brown", "Diamond"},
        {"BC_Gradient", "BCAmethRTri.ico", "", "DeepSkyBlue", "RightTriangle"},
        {"BC_UnitGradient", "BCAmethRTri.ico", "", "DeepSkyBlue", "RightTriangle"},
        {"BC_ReviewBoundary", "BCGreenSquare.ico", "Stress", "Green", "Square"},
        {"BC_ContactJump", "BCOrangePent.ico", "FluxPerArea", "DarkOrange", "Pentagon"},
        {"BC_Resistance", "BCPurpHex.ico", "ResistancePerArea", "DarkGoldenrod", "Hexagon"},
        {"BC_Free", "Space.ico", "", "Empty", ""},
        {"BC_Fixed", "BCRedRightArrow.ico", "", "Red", "placeholder"},
        {"BC_Displacement", "BCRedArrowRight.ico", "length", "Red", "placeholder"},
        {"BC_Redo", "Space.ico", "", "Gray", ""},
        {"BC_HeadDataFlow", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_HeadDataReview", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_Geomembrane", "BCOrangePent.ico", "FluxPerArea", "DarkOrange", "Pentagon"},
        {"BC_PressureHeadExpression", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_PressureHeadData", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_GroundSurfacePond_Expression", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_NormalFluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_XFluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_YFluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ZFluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_RFluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_HeadConstant", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_PressureHeadConstant", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_FluxConstant", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ConcentrationConstant", "BCBlueTriangle.ico", "Concentration", "Blue", "EquilateralTriangle"},
        {"BC_TemperatureConstant", "BCBlueTriangle.ico", "Temperature", "Blue", "EquilateralTriangle"},
        {"BC_PressureConstant", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_OuterInsulation", "BCRedCircle.ico", "", "Red", "Circle"},
        {"BC_InnerInsulation", "BCRedCircle.ico", "", "Red", "Circle"},
        {"BC_GroundSurfacePond_Constant", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_ExcessPorePressureExpression", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_ExcessPorePressureData", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_ExcessPorePressureConstant", "BCBlueTriangle.ico", "Stress", "Blue", "EquilateralTriangle"},
        {"BC_Cauchy", "BCGreenSquare.ico", "", "Green", "Square"},
        {"BC_SaturationConstant", "BCBlueTriangle.ico", "", "Blue", "EquilateralTriangle"},
        {"BC_SaturationData", "BCBlueTriangle.ico", "", "Blue", "EquilateralTriangle"},
        {"BC_Injection", "BCRedCircle.ico", "Temperature", "Red", "Circle"},
        {"BC_Injection", "BCRedCircle.ico", "massflux_FEHM", "Red", "Circle"},
        {"BC_Injection", "BCRedCircle.ico", "chemflux_FEHM", "Red", "Circle"},
        {"BC_HeadDATFILE", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_HeadABSOLUTEPATHDATFILE", "BCBlueTriangle.ico", "Length", "Blue", "EquilateralTriangle"},
        {"BC_NormalFluxDATFILE", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_NormalFluxABSOLUTEPATHDATFILE", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"SESIMIC_DYNAMIC_DIPLACEMENT", "BCRedArrowRight.ico", "length", "Blue", "EquilateralTriangle"},
        {"SESIMIC_DYNAMIC_FORCE", "BCRedArrowRight.ico", "force", "Red", "placeholder"},
        {"BC_NormalFluxConstantReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_NormalFluxDataReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_XFluxConstantReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_XFluxDataReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_YFluxConstantReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_YFluxDataReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ZFluxConstantReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"BC_ZFluxDataReview", "BCRedCircle.ico", "FluxPerArea", "Red", "Circle"},
        {"SEISMIC_NONREFLECTING", "BCGreenSquare.ico", "force", "Green", "Square"}
    }

    ''' <summary/>
    <Serializable>
    Public Enum USER_BC_TYPE As Integer
        ''' <summary>
        ''' The numeric value of each member is its row in AllUserBoundaryConditions. NULL = 0 reads
        ''' row 0 ('NULL', 'Space.ico', ...) and Zero_Flux = 3 reads row 3 ('BC_ZeroFlux', 'Gray').
        ''' Inserting, removing or renumbering a member therefore shifts every lookup after it
        ''' unless the table row moves with it. The table has rows for values 0 through 78; the
        ''' members from NotApplicable (79) to DistributedLoad (84) have no row. The Display and
        ''' UnitType lookups therefore need a value no higher than 78.
        ''' </summary>
        NULL = 0
        None = 1
        No_BC = 2
        Zero_Flux = 3
        [Continue] = 4
        Flux_Expression = 5
        Normal_Flux_Expression = 6
        X_Flux_Expression = 7
        Y_Flux_Expression = 8
        Z_Flux_Expression = 9
        R_Flux_Expression = 10
        Head_Expression = 11
        Concentration_Expression = 12
        Temperature_Expression = 13
        Pressure_Expression = 14
        Flux_Data = 15
        Normal_Flux_Data = 16
        X_Flux_Data = 17
        Y_Flux_Data = 18
        Z_Flux_Data = 19
        R_Flux_Data = 20
        Head_Data = 21
        Concentration_Data = 22
        Temperature_Data = 23
        Pressure_Data = 24
        Climate = 25
        Gradient = 26
        Unit_Gradient = 27
        Review_Boundary = 28
        Contact_Jump = 29
        Resistance = 30
        Free = 31
        Fixed = 32
        Displacement = 33
        Redo = 34
        Head_Data_Flow = 35
        Head_Data_Review = 36
        Geomembrane = 37
        Pressure_Head_Expression = 38
        Pressure_Head_Data = 39
        GroundSurfacePond = 40
        Normal_Flux_Constant = 41
        X_Flux_Constant = 42
        Y_Flux_Constant = 43
        Z_Flux_Constant = 44
        R_Flux_Constant = 45
        Head_Constant = 46
        Pressure_Head_Constant = 47
        Flux_Constant = 48
        Concentration_Constant = 49
        Temperature_Constant = 50
        Pressure_Constant = 51
        Outer_Insulation = 52
        Inner_Insulation = 53
        GroundSurfacePond_Constant = 54
        Excess_Pore_Pressure_Expression = 55
        Excess_Pore_Pressure_Data = 56
        Excess_Pore_Pressure_Constant = 57
        Cauchy = 58
        Saturation_Constant = 59
        Saturation_Data = 60
        ''' <summary>
        ''' From here the values are implicit and continue from Saturation_Data = 60, so
        ''' FEHM_Injection_Heat = 61, FEHM_Injection_Flux = 62 and FEHM_Injection_ChemFlux = 63. All
        ''' three read table rows coded 'BC_Injection', so they share a display name. Only the unit
        ''' column tells them apart: 'Temperature', 'massflux_FEHM' and 'chemflux_FEHM'.
        ''' </summary>
        FEHM_Injection_Heat
        FEHM_Injection_Flux
        FEHM_Injection_ChemFlux
        ''' <summary>
        ''' Implicit values 64 to 67, in the same order as the four DAT-file rows of the table.
        ''' UserBCList offers them only in the SVFLUX 3D and 2D branches, and only when the license
        ''' check for developers passes.
        ''' </summary>
        Head_DAT_FILE
        Head_ABSOLUTEPATH_DAT_FILE
        Normal_Flux_DAT_FILE
        Normal_Flux_ABSOLUTEPATH_DAT_FILE

        ''' <summary>
        ''' Implicit values 68 and 69. SESIMIC_DYNAMIC_FORCE is one of the three types that
        ''' UserBCDisplayShape draws per axis. Its table shape 'placeholder' is reached only for an
        ''' axis outside 0 to 2.
        ''' </summary>
        SESIMIC_DYNAMIC_DIPLACEMENT
        SESIMIC_DYNAMIC_FORCE

        ''' <summary>
        ''' Implicit values 70 to 77, in the same order as the eight review rows of the table.
        ''' UserBCList adds them only when the solver is GP and blnSVFLUXGP holds.
        ''' </summary>
        Normal_Flux_Constant_Review
        Normal_Flux_Data_Review
        X_Flux_Constant_Review
        X_Flux_Data_Review
        Y_Flux_Constant_Review
        Y_Flux_Data_Review
        Z_Flux_Constant_Review
        Z_Flux_Data_Review

        ''' <summary>
        ''' SEISMIC_NONREFLECTING = 78 is the last member with a table row. The five members after
        ''' it take implicit values 79 to 84, but they have no row, no product mapping in this class
        ''' and no entry in UserBCList.
        ''' </summary>
        SEISMIC_NONREFLECTING
        NotApplicable
        NODAL_MASS_FORCE
        NODAL_MASS_MOMENT
        Surface_Contact_Condition
        Surface_Contact_Jump_Fracture_Property
        DistributedLoad

    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_SVFLUX As Integer
        ''' <summary>
        ''' Product-specific numbering for SVFLUX. Its values do not line up with USER_BC_TYPE
        ''' (Zero_Flux is 1 here and 3 there), so conversion goes through UserBCFromSVFluxBC and
        ''' SVFluxBCFromUserBC rather than a cast. Normal_Flux and the X, Y, Z and R _Flux members
        ''' correspond to the *_Flux_Expression user types.
        ''' </summary>
        NULL = 0
        Zero_Flux = 1
        No_BC = 2
        Normal_Flux = 3
        Head_Expression = 4
        [Continue] = 5
        Review_Boundary = 6
        X_Flux = 7
        Y_Flux = 8
        Z_Flux = 9
        None = 10
        R_Flux = 11
        Contact_Jump = 12
        Unit_Gradient = 13
        Climate = 14
        Head_Data = 15
        Normal_Flux_Data = 16
        X_Flux_Data = 17
        Y_Flux_Data = 18
        Z_Flux_Data = 19
        R_Flux_Data = 20
        Gradient = 21
        Head_Data_Flow = 22
        Head_Data_Review = 23
        Geomembrane = 24
        Pressure_Head_Expression = 25
        Pressure_Head_Data = 26
        GroundSurfacePond = 27
        Normal_Flux_Constant = 28
        X_Flux_Constant = 29
        Y_Flux_Constant = 30
        Z_Flux_Constant = 31
        Head_Constant = 32
        R_Flux_Constant = 33
        Pressure_Head_Constant = 34
        GroundSurfacePond_Constant = 35
        Excess_Pore_Pressure_Expression = 36
        Excess_Pore_Pressure_Data = 37
        Excess_Pore_Pressure_Constant = 38
        Cauchy = 39
        Saturation_Constant = 40
        Saturation_Data = 41
        FEHM_Injection_Flux = 42
        Pressure_Constant = 43
        Pressure_Data = 44
        ''' <summary>
        ''' Implicit values 45 to 48 follow Pressure_Data = 44, and the eight review members below
        ''' take 49 to 56.
        ''' </summary>
        Head_DAT_FILE
        Head_ABSOLUTEPATH_DAT_FILE
        Normal_Flux_DAT_FILE
        Normal_Flux_ABSOLUTEPATH_DAT_FILE

        Normal_Flux_Constant_Review
        Normal_Flux_Data_Review
        X_Flux_Constant_Review
        X_Flux_Data_Review
        Y_Flux_Constant_Review
        Y_Flux_Data_Review
        Z_Flux_Constant_Review
        Z_Flux_Data_Review

    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_CHEMFLUX As Integer
        ''' <summary>
        ''' The CHEMFLUX numbering skips 7 to 9, 11, 13 and 14, so it is not a contiguous range.
        ''' Only the members listed here are translated by UserBCFromChemFluxBC. Any other integer
        ''' that arrives through UserBCFromProductBC comes back as USER_BC_TYPE.NULL.
        ''' </summary>
        NULL = 0
        Zero_Flux = 1
        No_BC = 2
        Flux_Expression = 3
        Concentration_Expression = 4
        [Continue] = 5
        Review_Boundary = 6
        None = 10
        Contact_Jump = 12
        Concentration_Data = 15
        Flux_Data = 16
        Geomembrane = 17
        Flux_Constant = 18
        Concentration_Constant = 19
        Cauchy = 20
        ''' <summary>
        ''' Injection maps to USER_BC_TYPE.FEHM_Injection_ChemFlux (63). UserBCList offers that type
        ''' to CHEMFLUX only when the solver is FEHM.
        ''' </summary>
        Injection = 21
    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_SVHEAT As Integer
        ''' <summary>
        ''' SVHEAT numbering matches CHEMFLUX for 0 to 6, 10 and 12 but diverges from 13 upward. For
        ''' example, 15 is Temperature_Data here and Concentration_Data in BC_TYPE_CHEMFLUX, so the
        ''' two enums cannot be swapped.
        ''' </summary>
        NULL = 0
        Zero_Flux = 1
        No_BC = 2
        Flux_Expression = 3
        Temperature_Expression = 4
        [Continue] = 5
        Review_Boundary = 6
        None = 10
        Contact_Jump = 12
        Resistance = 13
        Climate = 14
        Temperature_Data = 15
        Flux_Data = 16
        Flux_Constant = 17
        Temperature_Constant = 18
        Outer_Insulation = 19
        Inner_Insulation = 20
        Cauchy = 21
        ''' <summary>
        ''' FEHM_Injection_Heat = 22 maps to USER_BC_TYPE.FEHM_Injection_Heat (61), whose unit
        ''' column is 'Temperature'.
        ''' </summary>
        FEHM_Injection_Heat = 22

    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_SVAIRFLOW As Integer
        ''' <summary>
        ''' SVAIRFLOW numbering mirrors BC_TYPE_SVFLUX for 0 to 12, with Pressure_Expression in the
        ''' slot that holds Head_Expression there. Value 13 is not used. Normal_Flux and the
        ''' directional *_Flux members map to the *_Flux_Expression user types.
        ''' </summary>
        NULL = 0
        Zero_Flux = 1
        No_BC = 2
        Normal_Flux = 3
        Pressure_Expression = 4
        [Continue] = 5
        Review_Boundary = 6
        X_Flux = 7
        Y_Flux = 8
        Z_Flux = 9
        None = 10
        R_Flux = 11
        Contact_Jump = 12
        Climate = 14
        Pressure_Data = 15
        Normal_Flux_Data = 16
        X_Flux_Data = 17
        Y_Flux_Data = 18
        Z_Flux_Data = 19
        R_Flux_Data = 20
        Normal_Flux_Constant = 21
        Pressure_Constant = 22
        X_Flux_Constant = 23
        Y_Flux_Constant = 24
        Z_Flux_Constant = 25
        R_Flux_Constant = 26
        Cauchy = 27

    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_SVSolid As Integer
        ''' <summary>
        ''' Only Continue (0) and FREE, FIXED and DISPLACEMENT (81 to 83) are translated by
        ''' UserBCFromSVSolidBC and SVSolidBCFromUserBC. Only FIXED and DISPLACEMENT change the
        ''' colour index in SVSolidFillColorForBC.
        ''' </summary>
        [Continue] = 0
        FREE = 81
        FIXED = 82
        DISPLACEMENT = 83
        ''' <summary>
        ''' No method in this class handles the axis-specific members below. UserBCFromSVSolidBC
        ''' returns USER_BC_TYPE.NULL for them, and SVSolidFillColorForBC adds nothing to its index
        ''' for them.
        ''' </summary>
        Fixed_X_S = 2
        Fixed_X_P = 6
        Fixed_Y_S = 10
        Fixed_Y_P = 14
        Fixed_Z_S = 18

        Displacement_Constant_X_S = 40
        Load_Constant_X_S = 41
        Displacement_Constant_X_P = 42
        Load_Constant_X_P = 43

        Displacement_Constant_Y_S = 44
        Load_Constant_Y_S = 45
        Displacement_Constant_Y_P = 46
        Load_Constant_Y_P = 47

        Displacement_Constant_Z_S = 48
        Load_Constant_Z_S = 49
        Displacement_Constant_Z_P = 66

        Displacement_Constant_X_L = 68
        Displacement_Constant_Y_L = 69
        Displacement_Constant_Z_L = 70

        Fixed_Z_P = 70
    End Enum

    ''' <summary/>
    <Serializable>
    Public Enum BC_TYPE_SVSeismic As Integer
        ''' <summary>
        ''' The seismic numbering reuses the SVSOLID values for Continue, FREE, FIXED and
        ''' DISPLACEMENT and adds 84 to 86. Its per-axis members have their own values, for example
        ''' Displacement_Constant_X_P is 41 here and 42 in BC_TYPE_SVSolid.
        ''' </summary>
        [Continue] = 0
        FREE = 81
        FIXED = 82
        DISPLACEMENT = 83
        ''' <summary>
        ''' DYNAMIC_DISPLACEMENT, DYNAMIC_FORCE and NONREFLECTING convert to and from the user types
        ''' SESIMIC_DYNAMIC_DIPLACEMENT, SESIMIC_DYNAMIC_FORCE and SEISMIC_NONREFLECTING, keeping
        ''' those identifier spellings.
        ''' </summary>
        DYNAMIC_DISPLACEMENT = 84
        DYNAMIC_FORCE = 85
        NONREFLECTING = 86
        ''' <summary>
        ''' As with SVSOLID, the per-axis members are not converted here, and UserBCFromSVSeimicBC
        ''' returns NULL for any of them.
        ''' </summary>
        Fixed_X_S = 2
        Fixed_X_P = 6
        Fixed_Y_S = 10
        Fixed_Y_P = 14
        Fixed_Z_S = 18

        Displacement_Constant_X_S = 40
        Displacement_Constant_X_P = 41
        Displacement_Constant_Y_S = 42
        Displacement_Constant_Y_P = 43
        Displacement_Constant_Z_S = 44
        Displacement_Constant_Z_P = 45
        Displacement_Constant_X_L = 46
        Displacement_Constant_Y_L = 47
        Displacement_Constant_Z_L = 48

        Dynamic_Displacement_X_S = 50
        Dynamic_Displacement_X_P = 51
        Dynamic_Displacement_Y_S = 52
        Dynamic_Displacement_Y_P = 53
        Dynamic_Displacement_Z_S = 54
        Dynamic_Displacement_Z_P = 55
        Dynamic_Displacement_X_L = 56
        Dynamic_Displacement_Y_L = 57
        Dynamic_Displacement_Z_L = 58

        Dynamic_Force_X_S = 60
        Dynamic_Force_X_P = 61
        Dynamic_Force_Y_S = 62
        Dynamic_Force_Y_P = 63
        Dynamic_Force_Z_S = 64
        Dynamic_Force_Z_P = 65
        Dynamic_Force_X_L = 66
        Dynamic_Force_Y_L = 67
        Dynamic_Force_Z_L = 68
        Fixed_Z_P = 70


    End Enum

    ''' <summary>
    ''' Returns the translated display name of the given boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <returns> The display name</returns>
    Public Shared Function UserBCDisplayName(ByVal userBCIndex As USER_BC_TYPE) As String
        ' Reads column 0 of the row whose index is the enum value and passes that key to the
        ' language translator, with the other five arguments passed as Nothing. For example,
        ' Climate (25) gives the key 'BC_Climate'. The three injection rows all hold
        ' 'BC_Injection', so FEHM_Injection_Heat, FEHM_Injection_Flux and FEHM_Injection_ChemFlux
        ' translate to the same name.
        Return GlobalSettings.Language.Translate(AllUserBoundaryConditions(userBCIndex, 0), Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns the icon filename of the given boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <returns> The icon filename</returns>
    Public Shared Function UserBCDisplayIconFilename(ByVal userBCIndex As USER_BC_TYPE) As String
        ' Returns column 1 of the row untranslated. For example, Resistance (30) gives
        ' 'BCPurpHex.ico'. NULL, None, No_BC, Zero_Flux, Continue, Free and Redo all give
        ' 'Space.ico'.
        Return AllUserBoundaryConditions(userBCIndex, 1)
    End Function

    ''' <summary>
    ''' Returns the line color of the given boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <returns> The line color</returns>
    Public Shared Function UserBCDisplayLineColor(ByVal userBCIndex As USER_BC_TYPE) As Color
        ' Converts the colour name in column 3 to a System.Drawing colour by exact string match.
        ' The text in the table has to match one of these cases; for example, Contact_Jump (29)
        ' holds 'DarkOrange' and returns Color.DarkOrange.
        Select Case AllUserBoundaryConditions(userBCIndex, 3)
            Case "Red" : Return Color.Red
            Case "Blue" : Return Color.Blue
            Case "Green" : Return Color.Green
            Case "DarkOrange" : Return Color.DarkOrange
            Case "DeepSkyBlue" : Return Color.DeepSkyBlue
            Case "Brown" : Return Color.Brown
            Case "DarkGoldenrod" : Return Color.DarkGoldenrod
            Case "FloralWhite" : Return Color.FloralWhite
            ' 'Empty' and 'Gray' have no case here, so NULL, None, No_BC, Zero_Flux, Continue,
            ' Free and Redo all return Color.Empty. A colour name newly added to the table also
            ' needs a case here to be drawn.
            Case Else : Return Color.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns the point symbol of the given boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <param name="axis"> The axis.</param>
    ''' <returns> The point symbol</returns>
    Public Shared Function UserBCDisplayShape(ByVal userBCIndex As USER_BC_TYPE, ByVal axis As Integer) As GeneralDEF.POINT_SYMBOL
        ' Three types get a different symbol per axis (0, 1 or 2) before the table is read. Every
        ' other type ignores axis and uses the shape name in column 4.
        Select Case userBCIndex
            ' Fixed uses a right-pointing triangle for axis 0, an up triangle for axis 1 and a
            ' square outline for axis 2. An axis outside 0 to 2 leaves the If chain without
            ' returning and falls to the table lookup at the end.
            Case USER_BC_TYPE.Fixed
                If axis = 0 Then
                    Return GeneralDEF.POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_OUTLINE
                ElseIf axis = 1 Then
                    Return GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE
                ElseIf axis = 2 Then
                    Return GeneralDEF.POINT_SYMBOL.SQUARE_OUTLINE
                End If
            ' Displacement and SESIMIC_DYNAMIC_FORCE share one scheme: a right arrow, an up arrow
            ' and a filled circle for axes 0, 1 and 2.
            Case USER_BC_TYPE.Displacement
                If axis = 0 Then
                    Return GeneralDEF.POINT_SYMBOL.ARROW_RIGHT_OUTLINE
                ElseIf axis = 1 Then
                    Return GeneralDEF.POINT_SYMBOL.ARROW_UP_OUTLINE
                ElseIf axis = 2 Then
                    Return GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED
                End If
            Case USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE
                If axis = 0 Then
                    Return GeneralDEF.POINT_SYMBOL.ARROW_RIGHT_OUTLINE
                ElseIf axis = 1 Then
                    Return GeneralDEF.POINT_SYMBOL.ARROW_UP_OUTLINE
                ElseIf axis = 2 Then
                    Return GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED
                End If
        End Select
        ' This is the fallback for every other type and for an unmatched axis. Fixed, Displacement
        ' and SESIMIC_DYNAMIC_FORCE hold 'placeholder' in column 4, so with axis 3 they return
        ' NO_SYMBOL. Head_Constant (46) reads 'EquilateralTriangle' for any axis and returns
        ' EQUILATERAL_UP_TRIANGLE_OUTLINE.
        Return BC_DisplayShape_FromString(AllUserBoundaryConditions(userBCIndex, 4))
    End Function

    ''' <summary>
    ''' Returns the unit type of the given boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <returns> The unit type</returns>
    Public Shared Function UserBCUnitType(ByVal userBCIndex As USER_BC_TYPE,
                                          isSegment As Boolean, System As GeneralDEF.SYSTEM_TYPE) As String
        ' Returns column 2 of the row as stored; this is the unit category that UserBCDisplayUnits
        ' passes to UNITS.GetUnits. For example, Temperature_Constant (50) gives 'Temperature' and
        ' FEHM_Injection_Flux (62) gives 'massflux_FEHM'. Climate (25) gives an empty string,
        ' which is why UserBCDisplayUnits handles Climate separately.
        Return AllUserBoundaryConditions(userBCIndex, 2)
    End Function

    ''' <summary>
    ''' Returns the current units for the given user boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex"> User boundary condition type.</param>
    ''' <returns> The units</returns>
    Public Shared Function UserBCDisplayUnits(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                              userBCIndex As USER_BC_TYPE,
                                              ByVal theBNIndex As Integer, isSegment As Boolean) As String

        ' The table category is read first but is used only by the final GetUnits call. The
        ' Climate case and the CHEMFLUX Contact_Jump case return before reaching that call.
        Dim theType = UserBCUnitType(userBCIndex, isSegment, svDataSource.SystemType)
        Select Case userBCIndex
            ' Climate rows have no unit category in the table. The unit therefore depends on the
            ' climate BC attached to this boundary node: its CBC type is looked up and decides
            ' between temperature units and flux-per-area units.
            Case USER_BC_TYPE.Climate
                Dim theCBCIndex As Integer = -1
                ' theCBCIndex starts at -1 and is handed to Get_CBCIndexFromBNIndex together with
                ' the boundary node index. If GetOneCBC below finds no climate BC for the result,
                ' aClimate keeps the value NONE.
                GeneralCode.Get_CBCIndexFromBNIndex(softwareID, svDataSource, theBNIndex, theCBCIndex)
                Dim aClimate As ClimateBC.Climate.CBC_DATA_TYPE = ClimateBC.Climate.CBC_DATA_TYPE.NONE
                Dim theClimateBC As ClimateBC.Climate.CBC = Nothing
                If ClimateBC.Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, theCBCIndex, theClimateBC) Then
                    aClimate = theClimateBC.CBCType
                End If

                ' SVHEAT with no climate BC found returns an empty unit string. Other products
                ' never take this exit, even when no climate BC was found; they fall through to
                ' the flux-per-area units below.
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT AndAlso aClimate = ClimateBC.Climate.CBC_DATA_TYPE.NONE Then
                    Return ""
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                    ' For SVHEAT, the three temperature-type climate data (CLIMATE_TEMPERATURE,
                    ' AIR_TEMPERATURE and WILSON_APPROXIMATION) are shown in temperature units.
                    ' Any other SVHEAT climate type leaves this Select and reaches the
                    ' flux-per-area return.
                    Select Case aClimate
                        Case ClimateBC.Climate.CBC_DATA_TYPE.CLIMATE_TEMPERATURE,
                             ClimateBC.Climate.CBC_DATA_TYPE.AIR_TEMPERATURE,
                             ClimateBC.Climate.CBC_DATA_TYPE.WILSON_APPROXIMATION
                            Return GeneralDEF.UNITS.GetUnits(softwareID, svDataSource.GlobalModelSettings.UnitType,
                                                             svDataSource.GlobalModelSettings.UnitS.time, "Temperature", "")
                    End Select
                End If
                ' This is the Climate default: flux-per-area units in the model's unit system and
                ' time unit. Every product other than SVHEAT reaches it, as do the SVHEAT climate
                ' types not listed above.
                Return GeneralDEF.UNITS.GetUnits(softwareID, svDataSource.GlobalModelSettings.UnitType,
                                                 svDataSource.GlobalModelSettings.UnitS.time, "FluxPerArea", "")
            ' Contact_Jump holds 'FluxPerArea' in the table, but for CHEMFLUX it is shown with no
            ' units. For other products it falls through to the table category.
            Case USER_BC_TYPE.Contact_Jump
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    Return ""
                End If
        End Select
        ' This is the common path: the table category of the user type, for example 'Length' for
        ' Head_Constant, resolved against the model's unit system and time unit. An empty
        ' category, such as that of Zero_Flux, is passed on as is.
        Return GeneralDEF.UNITS.GetUnits(softwareID, svDataSource.GlobalModelSettings.UnitType,
                                         svDataSource.GlobalModelSettings.UnitS.time, theType, "")
    End Function

    ''' <summary>
    ''' Returns list of USER_BC_TYPE values supported by the given module.
    ''' </summary>
    ''' <param name="softwareID">The module ID.</param>
    ''' <returns> A list with the boundary condition types</returns>
    Public Shared Function UserBCList(ByVal svDataSource As SYMENIAFrontEndModelSource,
                                        ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                        ByVal blnIsFirstPoint As Boolean,
                                        ByVal blnIsFeature As Boolean,
                                        ByVal bln3DSurface As Boolean,
                                        ByVal blnCircle As Boolean,
                                        ByVal blnOuterEdge As Boolean,
                                        ByVal axis As Integer) As List(Of USER_BC_TYPE)
        ' Builds a new list on each call. The order of the Add calls below is the order the caller
        ' receives, and most branches put No_BC last. Which types are included depends on the
        ' product, the point and geometry flags and the model state read from svDataSource.
        Dim lstUserBCs As New List(Of USER_BC_TYPE)
        Dim blnDeveloperMode As Boolean = False
        Dim blnIsFEHM As Boolean = False
        Dim blnIsDYNAFLOW As Boolean = False
        ' True only for SVFLUX with the GP solver and no general consolidation. AndAlso
        ' short-circuits, so for any other product CurrentSolver and HasGeneralConsolidation are
        ' not called here. In the SVFLUX 3D, 2D and 1D branches this flag unlocks the X, Y and Z
        ' flux types and their review variants. In 1D it also removes the pressure head and excess
        ' pore pressure types.
        Dim blnSVFLUXGP As Boolean = softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso
                                     svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso
                                     Not svDataSource.HasGeneralConsolidation()
        ' The solver is a single value, so at most one of these three flags is set. NONE is
        ' treated as developer mode, while FEHM and GP each switch off the expression-style types
        ' in most branches. blnIsDYNAFLOW only means the solver is GP; unlike blnSVFLUXGP, it does
        ' not depend on the product.
        If svDataSource.CurrentSolver = GlobalSettings.SOLVER.NONE Then blnDeveloperMode = True
        If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then blnIsFEHM = True
        If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then blnIsDYNAFLOW = True

        ' Each product has its own block. A product not listed here leaves the list empty.
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Select Case svDataSource.SystemType
                    ' SVFLUX 3D. This branch never adds Continue, whatever blnIsFirstPoint is.
                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        'Begin new 3D version
                        If Not blnIsFeature Then
                            ' Zero_Flux is offered on region boundaries only, not on features. The
                            ' same rule holds in every flow product branch below.
                            lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                        End If
                        'Fluxes
                        If Not svDataSource.HasGeneralConsolidation() Then
                            ' Flux types are withheld entirely when the model has general
                            ' consolidation. Otherwise Normal_Flux_Constant is always offered, and
                            ' the expression forms only when the solver is neither FEHM nor GP.
                            ' The X, Y and Z constant forms appear only in developer mode or under
                            ' GP, and under GP the four constant review types come with them.
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show
                            End If
                            If blnDeveloperMode Then
                                lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                                lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                                lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Constant)
                            ElseIf blnIsDYNAFLOW Then
                                If blnSVFLUXGP = True Then
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                                    lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Constant)
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant_Review)
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant_Review)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant_Review)
                                    lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Constant_Review)
                                End If
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.X_Flux_Expression) 'Do not show
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Expression) 'Do not show
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Expression) 'Do not show
                            End If
                            ' Time-varying flux data is offered only for transient problems. It
                            ' follows the same developer-mode and GP split as the constants above,
                            ' with GP also adding the four data review types.
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data)
                                If blnDeveloperMode Then
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data)
                                    lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Data)
                                ElseIf blnIsDYNAFLOW Then
                                    If blnSVFLUXGP = True Then
                                        lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data)
                                        lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data)
                                        lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Data)
                                        lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data_Review)
                                        lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data_Review)
                                        lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data_Review)
                                        lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Data_Review)
                                    End If
                                End If
                            End If
                        End If
                        ' Climate in 3D needs a 3D surface that is not a feature, a solver other
                        ' than FEHM and no saturated consolidation.
                        If blnIsFeature = False And bln3DSurface = True AndAlso Not blnIsFEHM AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Climate)
                        End If

                        'Pore Water stuff
                        lstUserBCs.Add(USER_BC_TYPE.Head_Constant)
                        ' Head_Constant, added just above, is always present in 3D. The expression
                        ' form and the Flow and Review data variants are dropped under FEHM or GP,
                        ' while Head_Data needs only a transient problem.
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Head_Expression) 'Do not show      'May want to get rid of "Head"
                        End If
                        If svDataSource.TransientProblem Then
                            lstUserBCs.Add(USER_BC_TYPE.Head_Data) 'Do not show     'May want to get rid of "Head"
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Head_Data_Flow) 'Do not show
                                lstUserBCs.Add(USER_BC_TYPE.Head_Data_Review) 'Do not show
                            End If
                        End If
                        ' The four DAT-file types appear only outside developer mode and only when
                        ' LicenseManager.IsDeveloperAuthorized() returns True. The two normal-flux
                        ' DAT types also need no general consolidation, matching the flux block
                        ' above.
                        If blnDeveloperMode = False Then
                            If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                                If svDataSource.HasGeneralConsolidation = False Then
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_DAT_FILE)
                                End If

                                If svDataSource.HasGeneralConsolidation = False Then
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE)
                                End If

                                lstUserBCs.Add(USER_BC_TYPE.Head_DAT_FILE)
                                lstUserBCs.Add(USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE)
                            End If
                        End If

                        ' Pressure head types are withheld under unsaturated consolidation. Their
                        ' expression form also needs a solver other than FEHM and GP, and their
                        ' data form a transient problem.
                        If Not svDataSource.HasUnsaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Constant)    'May want to end  up getting rid of "Pressure Head"
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Expression) 'Do not show
                            End If
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Data) 'Do not show
                            End If
                        End If


                        ' Excess pore pressure types need a transient problem, or a head initial
                        ' condition that is set per region or has a type other than NONE. OrElse
                        ' stops at the first true test, so InitialCondition is not queried for
                        ' transient problems. In 3D, FEHM withholds all three forms.
                        If svDataSource.TransientProblem OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                            If Not blnIsFEHM Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Expression) 'Do not show 
                            End If
                            If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Data) 'Do not show 
                            End If

                        End If
                        ' The two ground surface pond types are offered only when the solver is
                        ' neither FEHM nor GP.
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond_Constant) 'Do not show
                            lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond) 'Do not show
                        End If
                        ' The pressure types are offered only under FEHM, with Pressure_Data only
                        ' for transient problems.
                        If blnIsFEHM Then
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Constant)
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Data)
                            End If
                        End If

                        ' Gradient types follow the Climate surface rule (a 3D surface that is not
                        ' a feature) and are withheld under general consolidation.
                        If bln3DSurface = True AndAlso blnIsFeature = False AndAlso Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Unit_Gradient) 'Do not show
                            lstUserBCs.Add(USER_BC_TYPE.Gradient) 'Do not show
                        End If
                        If blnIsFeature = False Then
                            lstUserBCs.Add(USER_BC_TYPE.Review_Boundary)
                        End If

                        ' Contact_Jump and Geomembrane are withheld under FEHM and GP, while
                        ' Cauchy below is withheld only under GP.
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                            lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                        End If

                        If Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                        End If

                        ' No_BC always closes the 3D list.
                        lstUserBCs.Add(USER_BC_TYPE.No_BC)
                    ' SVFLUX 2D. Example: developer mode (solver NONE), steady state, no
                    ' consolidation, and a head initial condition of type NONE that is not per
                    ' region, on a non-feature boundary that is not the first point. The list is
                    ' then Zero_Flux, Normal_Flux_Constant, Normal_Flux_Expression,
                    ' X_Flux_Constant, Y_Flux_Constant, X_Flux_Expression, Y_Flux_Expression,
                    ' Climate, Head_Constant, Head_Expression, Pressure_Head_Constant,
                    ' Pressure_Head_Expression, GroundSurfacePond_Constant, GroundSurfacePond,
                    ' Unit_Gradient, Gradient, Review_Boundary, Contact_Jump, Geomembrane, Cauchy,
                    ' Continue and No_BC: 22 entries.
                    Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                        If Not blnIsFeature Then
                            lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                        End If
                        'Fluxes
                        If Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show
                            End If
                            ' Only X and Y components exist in 2D. As in 3D, the constants appear
                            ' in developer mode or under GP, and GP adds the three constant review
                            ' types.
                            If blnDeveloperMode Then
                                lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                                lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                            ElseIf blnIsDYNAFLOW Then
                                If blnSVFLUXGP = True Then
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant_Review)
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant_Review)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant_Review)
                                End If
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Expression) 'Do not show
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Expression) 'Do not show
                            End If
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data)
                                If blnDeveloperMode Then
                                    lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data)
                                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data)
                                ElseIf blnIsDYNAFLOW Then
                                    If blnSVFLUXGP = True Then
                                        lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data)
                                        lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data)
                                        lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data_Review)
                                        lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data_Review)
                                        lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data_Review)
                                    End If
                                End If
                            End If
                        End If

                        ' Unlike the 3D branch, Climate in 2D does not look at bln3DSurface. It
                        ' needs a non-feature boundary, a solver other than FEHM and no saturated
                        ' consolidation.
                        If blnIsFeature = False And blnIsFEHM = False And Not svDataSource.HasSaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Climate)
                        End If

                        'Pore Water stuff
                        lstUserBCs.Add(USER_BC_TYPE.Head_Constant)
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Expression) 'Do not show      'May want to get rid of "Head"
                        If svDataSource.TransientProblem Then
                            lstUserBCs.Add(USER_BC_TYPE.Head_Data) 'Do not show     'May want to get rid of "Head"
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Head_Data_Flow) 'Do not show
                                lstUserBCs.Add(USER_BC_TYPE.Head_Data_Review) 'Do not show
                            End If
                        End If

                        ' The developer-authorized DAT-file block is the same as in 3D and is
                        ' skipped entirely in developer mode.
                        If blnDeveloperMode = False Then
                            If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                                If svDataSource.HasGeneralConsolidation = False Then
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_DAT_FILE)
                                End If

                                If svDataSource.HasGeneralConsolidation = False Then
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE)
                                End If

                                lstUserBCs.Add(USER_BC_TYPE.Head_DAT_FILE)
                                lstUserBCs.Add(USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE)
                            End If
                        End If

                        If Not svDataSource.HasUnsaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Constant) 'May want to end  up getting rid of "Pressure Head"
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Expression) 'Do not show
                            End If
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Data) 'Do not show
                            End If
                        End If

                        ' The trigger is the same as in 3D, but here Excess_Pore_Pressure_Constant
                        ' and Excess_Pore_Pressure_Data are not withheld under FEHM; only the
                        ' expression form is.
                        If svDataSource.TransientProblem OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                            lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Expression) 'Do not show 
                            End If
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Data) 'Do not show 
                            End If

                        End If
                        ' On non-feature boundaries the pond types appear only in developer mode,
                        ' while Unit_Gradient, Gradient and Review_Boundary are always offered.
                        If blnIsFeature = False Then
                            If blnDeveloperMode Then
                                lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond_Constant) 'Do not show
                                lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond) 'Do not show
                            End If

                            lstUserBCs.Add(USER_BC_TYPE.Unit_Gradient) 'Do not show      'May actually want to keep this one. for surface flow separation
                            lstUserBCs.Add(USER_BC_TYPE.Gradient) 'Do not show           'May actually want to keep this one. for surface flow separation
                            lstUserBCs.Add(USER_BC_TYPE.Review_Boundary)
                        End If
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                            lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                        End If
                        If Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                        End If
                        ' FEHM adds the saturation constant and data types, the pressure constant
                        ' type with its transient data form, and FEHM_Injection_Flux when the
                        ' model contains both SVFlux and SVHeat.
                        If blnIsFEHM Then
                            lstUserBCs.Add(USER_BC_TYPE.Saturation_Constant)
                            lstUserBCs.Add(USER_BC_TYPE.Saturation_Data)
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Constant)
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Data)
                            End If
                            If svDataSource.HasSVFlux AndAlso svDataSource.HasSVHeat Then
                                lstUserBCs.Add(USER_BC_TYPE.FEHM_Injection_Flux)
                            End If
                        End If
                        ' Continue is offered for any point except the first and is placed just
                        ' before No_BC.
                        If Not blnIsFirstPoint Then
                            lstUserBCs.Add(USER_BC_TYPE.Continue)

                        End If
                        lstUserBCs.Add(USER_BC_TYPE.No_BC)
                    ' SVFLUX axisymmetric. The whole block is skipped under the GP solver, so in
                    ' that case the returned list is empty.
                    Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                        If Not blnIsDYNAFLOW Then
                            'Begin Add New to LIST
                            If Not blnIsFeature Then
                                lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                            End If

                            'Fluxes
                            If Not svDataSource.HasGeneralConsolidation() Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show

                                ' Axisymmetric models use R and Z components instead of X and Y.
                                ' Their constant forms are withheld only under FEHM.
                                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Constant)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Expression) 'Do not show

                                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Constant)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Expression) 'Do not show
                            End If
                            ' Flux data needs a transient problem without general consolidation.
                            ' The R and Z data types are dropped under FEHM.
                            If svDataSource.TransientProblem AndAlso Not svDataSource.HasGeneralConsolidation() Then

                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Data)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Data)
                            End If

                            If blnIsFEHM = False AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                                lstUserBCs.Add(USER_BC_TYPE.Climate)
                            End If

                            'Pore Water stuff
                            lstUserBCs.Add(USER_BC_TYPE.Head_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Expression) 'Do not show      'May want to get rid of "Head"
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Head_Data)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Flow) 'Do not show
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Review) 'Do not show
                            End If

                            'pressure head
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Constant)
                            ' Pressure_Head_Constant, added just above, is offered here without
                            ' the unsaturated consolidation check that the 3D and 2D branches
                            ' apply.
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Expression) 'Do not show
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Data) 'Do not show
                            End If

                            If svDataSource.TransientProblem OrElse
                                    svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION OrElse
                                    svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                    lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Expression) 'Do not show 
                                End If
                                If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then
                                    lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Data) 'Do not show 
                                End If
                            End If

                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond_Constant) 'Do not show
                                lstUserBCs.Add(USER_BC_TYPE.GroundSurfacePond) 'Do not show
                            End If
                            ' The gradient types need no general consolidation. Review_Boundary is
                            ' offered on every axisymmetric boundary when the solver is not FEHM.
                            If blnIsFEHM = False Then
                                If Not blnIsDYNAFLOW Then
                                    If Not svDataSource.HasGeneralConsolidation() Then
                                        lstUserBCs.Add(USER_BC_TYPE.Unit_Gradient) 'Do not show
                                    End If
                                    If Not svDataSource.HasGeneralConsolidation() Then
                                        lstUserBCs.Add(USER_BC_TYPE.Gradient) 'Do not show
                                    End If
                                    lstUserBCs.Add(USER_BC_TYPE.Review_Boundary)
                                End If
                            End If
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                                lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                            End If

                            If Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                            End If

                            ' FEHM_Injection_Flux needs FEHM plus both SVFlux and SVHeat in the
                            ' model.
                            If blnIsFEHM AndAlso svDataSource.HasSVFlux AndAlso svDataSource.HasSVHeat Then
                                lstUserBCs.Add(USER_BC_TYPE.FEHM_Injection_Flux)
                            End If

                            If blnIsFEHM Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Constant)
                                If svDataSource.TransientProblem Then
                                    lstUserBCs.Add(USER_BC_TYPE.Pressure_Data)
                                End If
                            End If

                            If Not blnIsFirstPoint Then
                                lstUserBCs.Add(USER_BC_TYPE.Continue)
                            End If

                            lstUserBCs.Add(USER_BC_TYPE.No_BC)
                            'End new add to List
                        End If
                    ' SVFLUX plan view. Climate, pond, gradient and review types are not offered
                    ' here. The X and Y flux constants depend only on the solver being neither
                    ' FEHM nor GP, not on developer mode.
                    Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                        If Not blnIsFeature Then lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                        'Fluxes
                        If Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                        End If
                        ' Normal_Flux_Expression and the X and Y flux types sit outside the
                        ' general-consolidation test that guards Normal_Flux_Constant.
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show

                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Expression) 'Do not show

                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Expression) 'Do not show
                        If svDataSource.TransientProblem AndAlso Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data)
                        End If

                        'Pore Water stuff
                        lstUserBCs.Add(USER_BC_TYPE.Head_Constant)
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Expression) 'Do not show      'May want to get rid of "Head"
                        If svDataSource.TransientProblem Then
                            lstUserBCs.Add(USER_BC_TYPE.Head_Data)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Flow) 'Do not show
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Review) 'Do not show
                        End If
                        ' In plan view the pressure head types are withheld under FEHM, rather
                        ' than under unsaturated consolidation as in 3D and 2D.
                        If Not blnIsFEHM Then
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Expression) 'Do not show             'May end up wanting to get rid of Pressure Head
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Data) 'Do not show
                            End If
                        End If
                        If svDataSource.TransientProblem OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                            lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                            If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Expression) 'Do not show 
                            If svDataSource.TransientProblem Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Data) 'Do not show 
                            End If
                        End If
                        'End Add new to List
                        If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                            lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                        End If
                        ' Cauchy is withheld under both GP and FEHM here, whereas the 3D and 2D
                        ' branches withhold it only under GP.
                        If Not blnIsDYNAFLOW AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                        If Not blnIsFirstPoint Then lstUserBCs.Add(USER_BC_TYPE.Continue)
                        lstUserBCs.Add(USER_BC_TYPE.No_BC)
                    ' SVFLUX 1D, horizontal and vertical alike. Here FEHM does not remove the
                    ' expression types; only GP does. Continue is never offered.
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H,
                         GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        'Begin Add to List
                        If Not blnIsFeature Then
                            lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                        End If
                        'Fluxes
                        If Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                        End If
                        If Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show
                        End If
                        If svDataSource.TransientProblem AndAlso Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data)
                        End If
                        ' Under GP for SVFLUX, the normal flux constant review type is added, and
                        ' for transient problems its data form as well.
                        If blnIsDYNAFLOW Then
                            If blnSVFLUXGP = True Then
                                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant_Review)
                                If svDataSource.TransientProblem Then
                                    lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data_Review)
                                End If
                            End If
                        End If
                        If Not blnIsFEHM AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Climate)
                        End If

                        'Pore Water stuff
                        lstUserBCs.Add(USER_BC_TYPE.Head_Constant)
                        If Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Expression) 'Do not show      'May want to get rid of "Head"
                        ' Head data needs the model to have no saturated consolidation, as do the
                        ' pressure head and excess pore pressure data types below.
                        If svDataSource.TransientProblem AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Head_Data)
                            If Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Flow) 'Do not show
                            If Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Head_Data_Review) 'Do not show
                        End If
                        ' Pressure head types are withheld under unsaturated consolidation and
                        ' whenever blnSVFLUXGP holds.
                        If Not svDataSource.HasUnsaturatedConsolidation AndAlso Not blnSVFLUXGP Then
                            lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Constant)
                            If Not blnIsDYNAFLOW Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Expression) 'Do not show
                            End If
                            If svDataSource.TransientProblem AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                                lstUserBCs.Add(USER_BC_TYPE.Pressure_Head_Data) 'Do not show
                            End If
                        End If
                        If svDataSource.TransientProblem OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION OrElse
                                svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                            ' Excess pore pressure types are withheld entirely when blnSVFLUXGP
                            ' holds, even if the initial-condition test above passes.
                            If Not blnSVFLUXGP Then
                                lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Constant)
                                If Not blnIsDYNAFLOW Then
                                    lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Expression) 'Do not show 
                                End If
                                If svDataSource.TransientProblem AndAlso Not svDataSource.HasSaturatedConsolidation Then
                                    lstUserBCs.Add(USER_BC_TYPE.Excess_Pore_Pressure_Data) 'Do not show 
                                End If
                            End If
                        End If
                        ' The gradient types need a non-feature boundary and no general
                        ' consolidation. Review_Boundary below is offered on every 1D boundary.
                        If Not blnIsFeature AndAlso Not svDataSource.HasGeneralConsolidation() Then
                            lstUserBCs.Add(USER_BC_TYPE.Unit_Gradient) 'Do not show
                            lstUserBCs.Add(USER_BC_TYPE.Gradient) 'Do not show
                        End If

                        If Not blnIsDYNAFLOW Then
                            lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                        End If
                        If Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                        lstUserBCs.Add(USER_BC_TYPE.Review_Boundary)
                        If Not blnIsDYNAFLOW AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                        lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End Select

            ' CHEMFLUX. No_BC goes first on a 3D surface and last otherwise, so it is present
            ' exactly once. Under FEHM the flux and concentration types are replaced by
            ' FEHM_Injection_ChemFlux. Example: FEHM, a non-feature boundary that is not a 3D
            ' surface, at the first point, gives Zero_Flux, FEHM_Injection_ChemFlux and No_BC.
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                'Begin Add this to List
                If bln3DSurface Then
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If

                If Not blnIsFeature Then
                    lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                End If

                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Flux_Constant)
                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Flux_Expression) 'Do not show
                If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Flux_Data) 'Do not show

                If blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.FEHM_Injection_ChemFlux)

                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Concentration_Constant)
                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Concentration_Expression) 'Do not show
                If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Concentration_Data) 'Do not show
                'End Add this to List

                If Not blnIsFEHM Then
                    lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                    lstUserBCs.Add(USER_BC_TYPE.Geomembrane)
                End If
                If Not blnIsDYNAFLOW AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Cauchy)

                ' Continue needs a point other than the first and a system that is not 1D. A 3D
                ' surface gets neither Continue nor a trailing No_BC.
                If Not bln3DSurface Then
                    If Not blnIsFirstPoint AndAlso
                            Not (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse
                                 svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        lstUserBCs.Add(USER_BC_TYPE.Continue)
                    End If
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If

            ' SVHEAT. No_BC goes first on a 3D surface that is not a feature and last on any
            ' boundary that is not a 3D surface, so a feature on a 3D surface gets no No_BC.
            ' Flux_Constant and Temperature_Constant are always offered, and their data forms need
            ' only a transient problem, even under FEHM.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                'Begin Add this to List
                If bln3DSurface AndAlso Not blnIsFeature Then
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If
                If Not blnIsFeature Then
                    lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                End If
                lstUserBCs.Add(USER_BC_TYPE.Flux_Constant)
                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Flux_Expression) 'Do not show
                If svDataSource.TransientProblem Then lstUserBCs.Add(USER_BC_TYPE.Flux_Data) 'Do not show

                lstUserBCs.Add(USER_BC_TYPE.Temperature_Constant)
                If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.Temperature_Expression) 'Do not show
                If svDataSource.TransientProblem Then lstUserBCs.Add(USER_BC_TYPE.Temperature_Data) 'Do not show

                ' Unlike the SVFLUX branches, SVHEAT offers Climate only for transient problems.
                If svDataSource.TransientProblem AndAlso Not blnIsFeature AndAlso Not blnIsFEHM AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                    lstUserBCs.Add(USER_BC_TYPE.Climate)
                End If

                ' Resistance, Contact_Jump and both insulation types are offered only when the
                ' solver is NONE.
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.NONE Then  'i.e. DEV Mode
                    lstUserBCs.Add(USER_BC_TYPE.Resistance)
                    lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)
                    lstUserBCs.Add(USER_BC_TYPE.Inner_Insulation)
                End If

                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.NONE Then  'i.e. DEV Mode
                    lstUserBCs.Add(USER_BC_TYPE.Outer_Insulation)
                End If

                ' Cauchy is withheld under GP and FEHM.
                If Not blnIsDYNAFLOW AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Cauchy)
                ' FEHM_Injection_Heat needs FEHM plus both SVFlux and SVHeat in the model.
                If blnIsFEHM AndAlso svDataSource.HasSVFlux AndAlso svDataSource.HasSVHeat Then
                    lstUserBCs.Add(USER_BC_TYPE.FEHM_Injection_Heat)
                End If
                If Not bln3DSurface Then
                    If Not blnIsFirstPoint AndAlso
                    Not (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse
                     svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        lstUserBCs.Add(USER_BC_TYPE.Continue)
                    End If
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If


            ' SVSOLID. Continue leads the list when the boundary is not a 3D surface, the system
            ' is not ONE_DIMENSION_V and the point is not the first; ONE_DIMENSION_H is not
            ' excluded. Free, Fixed and Displacement always follow, and no No_BC is added.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                If Not bln3DSurface AndAlso
                        Not svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V _
                        AndAlso Not blnIsFirstPoint Then lstUserBCs.Add(USER_BC_TYPE.Continue)
                lstUserBCs.Add(USER_BC_TYPE.Free)
                lstUserBCs.Add(USER_BC_TYPE.Fixed)
                lstUserBCs.Add(USER_BC_TYPE.Displacement)

            ' SVSEISMIC always gets the same four types, whatever the solver, geometry or point
            ' flags. Displacement, which the seismic conversions do handle, is not among them.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                lstUserBCs.Add(USER_BC_TYPE.Free)
                lstUserBCs.Add(USER_BC_TYPE.Fixed)
                lstUserBCs.Add(USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE)
                lstUserBCs.Add(USER_BC_TYPE.SEISMIC_NONREFLECTING)

            ' SVAIRFLOW. The directional flux types depend on the system. X and Y appear only
            ' outside axisymmetric and 1D systems, R only on axisymmetric boundaries that are not
            ' 3D surfaces, and Z only in axisymmetric and 3D systems. A 3D model thus gets X, Y
            ' and Z, an axisymmetric one R and Z, and a 1D one none. No_BC placement follows the
            ' SVHEAT rule.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                'Begin Add to List
                If bln3DSurface AndAlso Not blnIsFeature Then
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If
                If Not blnIsFeature Then
                    lstUserBCs.Add(USER_BC_TYPE.Zero_Flux)
                End If
                lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Constant)
                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Expression) 'Do not show
                If svDataSource.TransientProblem Then lstUserBCs.Add(USER_BC_TYPE.Normal_Flux_Data) 'Do not show

                If Not (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse
                    svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                    ' The X flux constant and expression forms also need a solver other than FEHM
                    ' and GP, while the Y flux constant below is offered under any solver.
                    If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Constant)
                    If Not blnIsFEHM AndAlso Not blnIsDYNAFLOW Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Expression) 'Do not show
                    If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.X_Flux_Data) 'Do not show
                End If

                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso Not bln3DSurface Then
                    If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Constant)
                    If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Expression) 'Do not show
                    If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.R_Flux_Data) 'Do not show
                End If

                If Not (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse
                    svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse
                    svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                    lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Constant)
                    If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Expression) 'Do not show
                    If svDataSource.TransientProblem Then lstUserBCs.Add(USER_BC_TYPE.Y_Flux_Data) 'Do not show
                End If

                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse
                        svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Constant)
                    If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Expression) 'Do not show
                    If svDataSource.TransientProblem AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Z_Flux_Data) 'Do not show
                End If

                ' Review_Boundary needs SVFlux to be present in the model and a solver other than
                ' FEHM.
                If svDataSource.HasSVFlux AndAlso Not blnIsFEHM Then
                    lstUserBCs.Add(USER_BC_TYPE.Review_Boundary)
                End If

                If Not blnIsFEHM AndAlso Not svDataSource.HasSaturatedConsolidation() Then
                    lstUserBCs.Add(USER_BC_TYPE.Climate)
                End If

                lstUserBCs.Add(USER_BC_TYPE.Pressure_Constant)
                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Pressure_Expression) 'Do not show
                If svDataSource.TransientProblem Then lstUserBCs.Add(USER_BC_TYPE.Pressure_Data) 'Do not show

                If Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Contact_Jump)

                If Not blnIsDYNAFLOW AndAlso Not blnIsFEHM Then lstUserBCs.Add(USER_BC_TYPE.Cauchy)

                If Not bln3DSurface Then
                    If Not blnIsFirstPoint AndAlso
                            Not (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse
                                 svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        lstUserBCs.Add(USER_BC_TYPE.Continue)
                    End If
                    lstUserBCs.Add(USER_BC_TYPE.No_BC)
                End If

        End Select

        ' The caller receives the list built here. A product with no block returns an empty list.
        Return lstUserBCs
    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given SVFLUX boundary condition.
    ''' </summary>
    ''' <param name="svFluxBCIndex">The SVFLUX boundary condition type.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromSVFluxBC(ByVal svFluxBCIndex As BC_TYPE_SVFLUX) As USER_BC_TYPE
        ' Maps by meaning, not by number: SVFLUX Zero_Flux (1) becomes user Zero_Flux (3). Every
        ' BC_TYPE_SVFLUX member except NULL has a case here and the inverse case in
        ' SVFluxBCFromUserBC, so converting there and back returns the starting value.
        Select Case svFluxBCIndex
            Case BC_TYPE_SVFLUX.Zero_Flux : Return USER_BC_TYPE.Zero_Flux
            Case BC_TYPE_SVFLUX.No_BC : Return USER_BC_TYPE.No_BC
            ' SVFLUX has one expression type each for the normal, X, Y, Z and R flux, and these
            ' map to the *_Flux_Expression user types. For example, Normal_Flux = 3 becomes
            ' Normal_Flux_Expression = 6.
            Case BC_TYPE_SVFLUX.Normal_Flux : Return USER_BC_TYPE.Normal_Flux_Expression
            Case BC_TYPE_SVFLUX.Head_Expression : Return USER_BC_TYPE.Head_Expression
            Case BC_TYPE_SVFLUX.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_SVFLUX.Review_Boundary : Return USER_BC_TYPE.Review_Boundary
            Case BC_TYPE_SVFLUX.X_Flux : Return USER_BC_TYPE.X_Flux_Expression
            Case BC_TYPE_SVFLUX.Y_Flux : Return USER_BC_TYPE.Y_Flux_Expression
            Case BC_TYPE_SVFLUX.Z_Flux : Return USER_BC_TYPE.Z_Flux_Expression
            Case BC_TYPE_SVFLUX.None : Return USER_BC_TYPE.None
            Case BC_TYPE_SVFLUX.R_Flux : Return USER_BC_TYPE.R_Flux_Expression
            Case BC_TYPE_SVFLUX.Contact_Jump : Return USER_BC_TYPE.Contact_Jump
            Case BC_TYPE_SVFLUX.Geomembrane : Return USER_BC_TYPE.Geomembrane
            Case BC_TYPE_SVFLUX.Unit_Gradient : Return USER_BC_TYPE.Unit_Gradient
            Case BC_TYPE_SVFLUX.Climate : Return USER_BC_TYPE.Climate
            Case BC_TYPE_SVFLUX.Head_Data : Return USER_BC_TYPE.Head_Data
            Case BC_TYPE_SVFLUX.Normal_Flux_Data : Return USER_BC_TYPE.Normal_Flux_Data
            Case BC_TYPE_SVFLUX.X_Flux_Data : Return USER_BC_TYPE.X_Flux_Data
            Case BC_TYPE_SVFLUX.Y_Flux_Data : Return USER_BC_TYPE.Y_Flux_Data
            Case BC_TYPE_SVFLUX.Z_Flux_Data : Return USER_BC_TYPE.Z_Flux_Data
            Case BC_TYPE_SVFLUX.R_Flux_Data : Return USER_BC_TYPE.R_Flux_Data
            Case BC_TYPE_SVFLUX.Gradient : Return USER_BC_TYPE.Gradient
            Case BC_TYPE_SVFLUX.Head_Data_Flow : Return USER_BC_TYPE.Head_Data_Flow
            Case BC_TYPE_SVFLUX.Head_Data_Review : Return USER_BC_TYPE.Head_Data_Review
            Case BC_TYPE_SVFLUX.Pressure_Head_Expression : Return USER_BC_TYPE.Pressure_Head_Expression
            Case BC_TYPE_SVFLUX.Pressure_Head_Data : Return USER_BC_TYPE.Pressure_Head_Data
            Case BC_TYPE_SVFLUX.GroundSurfacePond : Return USER_BC_TYPE.GroundSurfacePond
            Case BC_TYPE_SVFLUX.Normal_Flux_Constant : Return USER_BC_TYPE.Normal_Flux_Constant
            Case BC_TYPE_SVFLUX.X_Flux_Constant : Return USER_BC_TYPE.X_Flux_Constant
            Case BC_TYPE_SVFLUX.Y_Flux_Constant : Return USER_BC_TYPE.Y_Flux_Constant
            Case BC_TYPE_SVFLUX.Z_Flux_Constant : Return USER_BC_TYPE.Z_Flux_Constant
            Case BC_TYPE_SVFLUX.Head_Constant : Return USER_BC_TYPE.Head_Constant
            Case BC_TYPE_SVFLUX.R_Flux_Constant : Return USER_BC_TYPE.R_Flux_Constant
            Case BC_TYPE_SVFLUX.Pressure_Head_Constant : Return USER_BC_TYPE.Pressure_Head_Constant
            Case BC_TYPE_SVFLUX.GroundSurfacePond_Constant : Return USER_BC_TYPE.GroundSurfacePond_Constant
            Case BC_TYPE_SVFLUX.Excess_Pore_Pressure_Expression : Return USER_BC_TYPE.Excess_Pore_Pressure_Expression
            Case BC_TYPE_SVFLUX.Excess_Pore_Pressure_Data : Return USER_BC_TYPE.Excess_Pore_Pressure_Data
            Case BC_TYPE_SVFLUX.Excess_Pore_Pressure_Constant : Return USER_BC_TYPE.Excess_Pore_Pressure_Constant
            Case BC_TYPE_SVFLUX.Cauchy : Return USER_BC_TYPE.Cauchy
            Case BC_TYPE_SVFLUX.Saturation_Constant : Return USER_BC_TYPE.Saturation_Constant
            Case BC_TYPE_SVFLUX.Saturation_Data : Return USER_BC_TYPE.Saturation_Data
            Case BC_TYPE_SVFLUX.FEHM_Injection_Flux : Return USER_BC_TYPE.FEHM_Injection_Flux
            Case BC_TYPE_SVFLUX.Pressure_Constant : Return USER_BC_TYPE.Pressure_Constant
            Case BC_TYPE_SVFLUX.Pressure_Data : Return USER_BC_TYPE.Pressure_Data
            Case BC_TYPE_SVFLUX.Head_DAT_FILE : Return USER_BC_TYPE.Head_DAT_FILE
            Case BC_TYPE_SVFLUX.Head_ABSOLUTEPATH_DAT_FILE : Return USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE
            Case BC_TYPE_SVFLUX.Normal_Flux_DAT_FILE : Return USER_BC_TYPE.Normal_Flux_DAT_FILE
            Case BC_TYPE_SVFLUX.Normal_Flux_ABSOLUTEPATH_DAT_FILE : Return USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE
            Case BC_TYPE_SVFLUX.Normal_Flux_Constant_Review : Return USER_BC_TYPE.Normal_Flux_Constant_Review
            Case BC_TYPE_SVFLUX.Normal_Flux_Data_Review : Return USER_BC_TYPE.Normal_Flux_Data_Review
            Case BC_TYPE_SVFLUX.X_Flux_Constant_Review : Return USER_BC_TYPE.X_Flux_Constant_Review
            Case BC_TYPE_SVFLUX.X_Flux_Data_Review : Return USER_BC_TYPE.X_Flux_Data_Review
            Case BC_TYPE_SVFLUX.Y_Flux_Constant_Review : Return USER_BC_TYPE.Y_Flux_Constant_Review
            Case BC_TYPE_SVFLUX.Y_Flux_Data_Review : Return USER_BC_TYPE.Y_Flux_Data_Review
            Case BC_TYPE_SVFLUX.Z_Flux_Constant_Review : Return USER_BC_TYPE.Z_Flux_Constant_Review
            Case BC_TYPE_SVFLUX.Z_Flux_Data_Review : Return USER_BC_TYPE.Z_Flux_Data_Review
            ' NULL, and any integer outside the enum (possible through UserBCFromProductBC), maps
            ' to USER_BC_TYPE.NULL.
            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the SVFLUX boundary condition from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type.</param>
    ''' <returns>The SVFLUX boundary condition tag</returns>
    Public Shared Function SVFluxBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE) As BC_TYPE_SVFLUX
        ' Inverse of UserBCFromSVFluxBC. User types that SVFLUX has no member for, such as
        ' Temperature_Constant or Free, fall to Case Else.
        Select Case userBCIndex
            Case USER_BC_TYPE.Zero_Flux : Return BC_TYPE_SVFLUX.Zero_Flux
            Case USER_BC_TYPE.No_BC : Return BC_TYPE_SVFLUX.No_BC
            Case USER_BC_TYPE.Normal_Flux_Expression : Return BC_TYPE_SVFLUX.Normal_Flux
            Case USER_BC_TYPE.Head_Expression : Return BC_TYPE_SVFLUX.Head_Expression
            Case USER_BC_TYPE.Continue : Return BC_TYPE_SVFLUX.Continue
            Case USER_BC_TYPE.Review_Boundary : Return BC_TYPE_SVFLUX.Review_Boundary
            Case USER_BC_TYPE.X_Flux_Expression : Return BC_TYPE_SVFLUX.X_Flux
            Case USER_BC_TYPE.Y_Flux_Expression : Return BC_TYPE_SVFLUX.Y_Flux
            Case USER_BC_TYPE.Z_Flux_Expression : Return BC_TYPE_SVFLUX.Z_Flux
            Case USER_BC_TYPE.None : Return BC_TYPE_SVFLUX.None
            Case USER_BC_TYPE.R_Flux_Expression : Return BC_TYPE_SVFLUX.R_Flux
            Case USER_BC_TYPE.Contact_Jump : Return BC_TYPE_SVFLUX.Contact_Jump
            Case USER_BC_TYPE.Geomembrane : Return BC_TYPE_SVFLUX.Geomembrane
            Case USER_BC_TYPE.Unit_Gradient : Return BC_TYPE_SVFLUX.Unit_Gradient
            Case USER_BC_TYPE.Climate : Return BC_TYPE_SVFLUX.Climate
            Case USER_BC_TYPE.Head_Data : Return BC_TYPE_SVFLUX.Head_Data
            Case USER_BC_TYPE.Normal_Flux_Data : Return BC_TYPE_SVFLUX.Normal_Flux_Data
            Case USER_BC_TYPE.X_Flux_Data : Return BC_TYPE_SVFLUX.X_Flux_Data
            Case USER_BC_TYPE.Y_Flux_Data : Return BC_TYPE_SVFLUX.Y_Flux_Data
            Case USER_BC_TYPE.Z_Flux_Data : Return BC_TYPE_SVFLUX.Z_Flux_Data
            Case USER_BC_TYPE.R_Flux_Data : Return BC_TYPE_SVFLUX.R_Flux_Data
            Case USER_BC_TYPE.Gradient : Return BC_TYPE_SVFLUX.Gradient
            Case USER_BC_TYPE.Head_Data_Flow : Return BC_TYPE_SVFLUX.Head_Data_Flow
            Case USER_BC_TYPE.Head_Data_Review : Return BC_TYPE_SVFLUX.Head_Data_Review
            Case USER_BC_TYPE.Pressure_Head_Expression : Return BC_TYPE_SVFLUX.Pressure_Head_Expression
            Case USER_BC_TYPE.Pressure_Head_Data : Return BC_TYPE_SVFLUX.Pressure_Head_Data
            Case USER_BC_TYPE.GroundSurfacePond : Return BC_TYPE_SVFLUX.GroundSurfacePond
            Case USER_BC_TYPE.Normal_Flux_Constant : Return BC_TYPE_SVFLUX.Normal_Flux_Constant
            Case USER_BC_TYPE.X_Flux_Constant : Return BC_TYPE_SVFLUX.X_Flux_Constant
            Case USER_BC_TYPE.Y_Flux_Constant : Return BC_TYPE_SVFLUX.Y_Flux_Constant
            Case USER_BC_TYPE.Z_Flux_Constant : Return BC_TYPE_SVFLUX.Z_Flux_Constant
            Case USER_BC_TYPE.R_Flux_Constant : Return BC_TYPE_SVFLUX.R_Flux_Constant
            Case USER_BC_TYPE.Head_Constant : Return BC_TYPE_SVFLUX.Head_Constant
            Case USER_BC_TYPE.Pressure_Head_Constant : Return BC_TYPE_SVFLUX.Pressure_Head_Constant
            Case USER_BC_TYPE.GroundSurfacePond_Constant : Return BC_TYPE_SVFLUX.GroundSurfacePond_Constant
            Case USER_BC_TYPE.Excess_Pore_Pressure_Expression : Return BC_TYPE_SVFLUX.Excess_Pore_Pressure_Expression
            Case USER_BC_TYPE.Excess_Pore_Pressure_Data : Return BC_TYPE_SVFLUX.Excess_Pore_Pressure_Data
            Case USER_BC_TYPE.Excess_Pore_Pressure_Constant : Return BC_TYPE_SVFLUX.Excess_Pore_Pressure_Constant
            Case USER_BC_TYPE.Cauchy : Return BC_TYPE_SVFLUX.Cauchy
            Case USER_BC_TYPE.Saturation_Constant : Return BC_TYPE_SVFLUX.Saturation_Constant
            Case USER_BC_TYPE.Saturation_Data : Return BC_TYPE_SVFLUX.Saturation_Data
            Case USER_BC_TYPE.FEHM_Injection_Flux : Return BC_TYPE_SVFLUX.FEHM_Injection_Flux
            Case USER_BC_TYPE.Pressure_Constant : Return BC_TYPE_SVFLUX.Pressure_Constant
            Case USER_BC_TYPE.Pressure_Data : Return BC_TYPE_SVFLUX.Pressure_Data
            Case USER_BC_TYPE.Head_DAT_FILE : Return BC_TYPE_SVFLUX.Head_DAT_FILE
            Case USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE : Return BC_TYPE_SVFLUX.Head_ABSOLUTEPATH_DAT_FILE
            Case USER_BC_TYPE.Normal_Flux_DAT_FILE : Return BC_TYPE_SVFLUX.Normal_Flux_DAT_FILE
            Case USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE : Return BC_TYPE_SVFLUX.Normal_Flux_ABSOLUTEPATH_DAT_FILE
            Case USER_BC_TYPE.Normal_Flux_Constant_Review : Return BC_TYPE_SVFLUX.Normal_Flux_Constant_Review
            Case USER_BC_TYPE.Normal_Flux_Data_Review : Return BC_TYPE_SVFLUX.Normal_Flux_Data_Review
            Case USER_BC_TYPE.X_Flux_Constant_Review : Return BC_TYPE_SVFLUX.X_Flux_Constant_Review
            Case USER_BC_TYPE.X_Flux_Data_Review : Return BC_TYPE_SVFLUX.X_Flux_Data_Review
            Case USER_BC_TYPE.Y_Flux_Constant_Review : Return BC_TYPE_SVFLUX.Y_Flux_Constant_Review
            Case USER_BC_TYPE.Y_Flux_Data_Review : Return BC_TYPE_SVFLUX.Y_Flux_Data_Review
            Case USER_BC_TYPE.Z_Flux_Constant_Review : Return BC_TYPE_SVFLUX.Z_Flux_Constant_Review
            Case USER_BC_TYPE.Z_Flux_Data_Review : Return BC_TYPE_SVFLUX.Z_Flux_Data_Review
            ' Unsupported user types give SVFLUX NULL (0), which ProductBCFromUserBC passes on as
            ' 0.
            Case Else : Return BC_TYPE_SVFLUX.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given CHEMFLUX boundary condition.
    ''' </summary>
    ''' <param name="chemFluxBCIndex">The CHEMFLUX boundary condition.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromChemFluxBC(ByVal chemFluxBCIndex As BC_TYPE_CHEMFLUX) As USER_BC_TYPE
        ' Maps by meaning, for example CHEMFLUX Flux_Data (16) becomes user Flux_Data (15), and
        ' Concentration_Data (15) becomes user Concentration_Data (22). Each CHEMFLUX member other
        ' than NULL has the inverse case in ChemFluxBCFromUserBC.
        Select Case chemFluxBCIndex
            Case BC_TYPE_CHEMFLUX.Zero_Flux : Return USER_BC_TYPE.Zero_Flux
            Case BC_TYPE_CHEMFLUX.No_BC : Return USER_BC_TYPE.No_BC
            Case BC_TYPE_CHEMFLUX.Flux_Expression : Return USER_BC_TYPE.Flux_Expression
            Case BC_TYPE_CHEMFLUX.Concentration_Expression : Return USER_BC_TYPE.Concentration_Expression
            Case BC_TYPE_CHEMFLUX.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_CHEMFLUX.Review_Boundary : Return USER_BC_TYPE.Review_Boundary
            Case BC_TYPE_CHEMFLUX.None : Return USER_BC_TYPE.None
            Case BC_TYPE_CHEMFLUX.Contact_Jump : Return USER_BC_TYPE.Contact_Jump
            Case BC_TYPE_CHEMFLUX.Flux_Data : Return USER_BC_TYPE.Flux_Data
            Case BC_TYPE_CHEMFLUX.Concentration_Data : Return USER_BC_TYPE.Concentration_Data
            Case BC_TYPE_CHEMFLUX.Geomembrane : Return USER_BC_TYPE.Geomembrane
            Case BC_TYPE_CHEMFLUX.Concentration_Constant : Return USER_BC_TYPE.Concentration_Constant
            Case BC_TYPE_CHEMFLUX.Flux_Constant : Return USER_BC_TYPE.Flux_Constant
            Case BC_TYPE_CHEMFLUX.Cauchy : Return USER_BC_TYPE.Cauchy
            ' The product's Injection member corresponds to the user type FEHM_Injection_ChemFlux,
            ' whose unit column is 'chemflux_FEHM'.
            Case BC_TYPE_CHEMFLUX.Injection : Return USER_BC_TYPE.FEHM_Injection_ChemFlux 'FEHM injection 4/4/15
            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the CHEMFLUX boundary condition from the given user boundary condition.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition index.</param>
    ''' <returns>The CHEMFLUX boundary condition</returns>
    Public Shared Function ChemFluxBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE) As BC_TYPE_CHEMFLUX
        ' Inverse of UserBCFromChemFluxBC. Any user type that CHEMFLUX lacks, such as
        ' Normal_Flux_Constant, gives CHEMFLUX NULL.
        Select Case userBCIndex
            Case USER_BC_TYPE.Zero_Flux : Return BC_TYPE_CHEMFLUX.Zero_Flux
            Case USER_BC_TYPE.No_BC : Return BC_TYPE_CHEMFLUX.No_BC
            Case USER_BC_TYPE.Flux_Expression : Return BC_TYPE_CHEMFLUX.Flux_Expression
            Case USER_BC_TYPE.Concentration_Expression : Return BC_TYPE_CHEMFLUX.Concentration_Expression
            Case USER_BC_TYPE.Continue : Return BC_TYPE_CHEMFLUX.Continue
            Case USER_BC_TYPE.Review_Boundary : Return BC_TYPE_CHEMFLUX.Review_Boundary
            Case USER_BC_TYPE.None : Return BC_TYPE_CHEMFLUX.None
            Case USER_BC_TYPE.Contact_Jump : Return BC_TYPE_CHEMFLUX.Contact_Jump
            Case USER_BC_TYPE.Flux_Data : Return BC_TYPE_CHEMFLUX.Flux_Data
            Case USER_BC_TYPE.Concentration_Data : Return BC_TYPE_CHEMFLUX.Concentration_Data
            Case USER_BC_TYPE.Geomembrane : Return BC_TYPE_CHEMFLUX.Geomembrane
            Case USER_BC_TYPE.Concentration_Constant : Return BC_TYPE_CHEMFLUX.Concentration_Constant
            Case USER_BC_TYPE.Flux_Constant : Return BC_TYPE_CHEMFLUX.Flux_Constant
            Case USER_BC_TYPE.Cauchy : Return BC_TYPE_CHEMFLUX.Cauchy
            Case USER_BC_TYPE.FEHM_Injection_ChemFlux : Return BC_TYPE_CHEMFLUX.Injection
            Case Else : Return BC_TYPE_CHEMFLUX.NULL
        End Select

    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given SVHEAT boundary condition.
    ''' </summary>
    ''' <param name="svHeatBCIndex">The SVHEAT boundary condition.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromSVHeatBC(ByVal svHeatBCIndex As BC_TYPE_SVHEAT) As USER_BC_TYPE
        ' Maps by meaning, for example SVHEAT Temperature_Constant (18) becomes user
        ' Temperature_Constant (50). Each SVHEAT member other than NULL has the inverse case in
        ' SVHeatBCFromUserBC.
        Select Case svHeatBCIndex
            Case BC_TYPE_SVHEAT.Zero_Flux : Return USER_BC_TYPE.Zero_Flux
            Case BC_TYPE_SVHEAT.No_BC : Return USER_BC_TYPE.No_BC
            Case BC_TYPE_SVHEAT.Flux_Expression : Return USER_BC_TYPE.Flux_Expression
            Case BC_TYPE_SVHEAT.Temperature_Expression : Return USER_BC_TYPE.Temperature_Expression
            Case BC_TYPE_SVHEAT.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_SVHEAT.Review_Boundary : Return USER_BC_TYPE.Review_Boundary
            Case BC_TYPE_SVHEAT.Climate : Return USER_BC_TYPE.Climate
            Case BC_TYPE_SVHEAT.None : Return USER_BC_TYPE.None
            Case BC_TYPE_SVHEAT.Contact_Jump : Return USER_BC_TYPE.Contact_Jump
            Case BC_TYPE_SVHEAT.Resistance : Return USER_BC_TYPE.Resistance
            Case BC_TYPE_SVHEAT.Flux_Data : Return USER_BC_TYPE.Flux_Data
            Case BC_TYPE_SVHEAT.Temperature_Data : Return USER_BC_TYPE.Temperature_Data
            Case BC_TYPE_SVHEAT.Flux_Constant : Return USER_BC_TYPE.Flux_Constant
            Case BC_TYPE_SVHEAT.Temperature_Constant : Return USER_BC_TYPE.Temperature_Constant
            Case BC_TYPE_SVHEAT.Outer_Insulation : Return USER_BC_TYPE.Outer_Insulation
            Case BC_TYPE_SVHEAT.Inner_Insulation : Return USER_BC_TYPE.Inner_Insulation
            Case BC_TYPE_SVHEAT.Cauchy : Return USER_BC_TYPE.Cauchy
            Case BC_TYPE_SVHEAT.FEHM_Injection_Heat : Return USER_BC_TYPE.FEHM_Injection_Heat
            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the SVHEAT boundary condition index from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type.</param>
    ''' <returns>The SVHEAT boundary condition tag.</returns>
    Public Shared Function SVHeatBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE) As BC_TYPE_SVHEAT
        ' Inverse of UserBCFromSVHeatBC. Unsupported user types give SVHEAT NULL.
        Select Case userBCIndex

            Case USER_BC_TYPE.Zero_Flux : Return BC_TYPE_SVHEAT.Zero_Flux
            Case USER_BC_TYPE.No_BC : Return BC_TYPE_SVHEAT.No_BC
            Case USER_BC_TYPE.Flux_Expression : Return BC_TYPE_SVHEAT.Flux_Expression
            Case USER_BC_TYPE.Temperature_Expression : Return BC_TYPE_SVHEAT.Temperature_Expression
            Case USER_BC_TYPE.Continue : Return BC_TYPE_SVHEAT.Continue
            Case USER_BC_TYPE.Review_Boundary : Return BC_TYPE_SVHEAT.Review_Boundary
            Case USER_BC_TYPE.Climate : Return BC_TYPE_SVHEAT.Climate
            Case USER_BC_TYPE.None : Return BC_TYPE_SVHEAT.None
            Case USER_BC_TYPE.Contact_Jump : Return BC_TYPE_SVHEAT.Contact_Jump
            Case USER_BC_TYPE.Resistance : Return BC_TYPE_SVHEAT.Resistance
            Case USER_BC_TYPE.Flux_Data : Return BC_TYPE_SVHEAT.Flux_Data
            Case USER_BC_TYPE.Temperature_Data : Return BC_TYPE_SVHEAT.Temperature_Data
            Case USER_BC_TYPE.Flux_Constant : Return BC_TYPE_SVHEAT.Flux_Constant
            Case USER_BC_TYPE.Temperature_Constant : Return BC_TYPE_SVHEAT.Temperature_Constant
            Case USER_BC_TYPE.Outer_Insulation : Return BC_TYPE_SVHEAT.Outer_Insulation
            Case USER_BC_TYPE.Inner_Insulation : Return BC_TYPE_SVHEAT.Inner_Insulation
            Case USER_BC_TYPE.Cauchy : Return BC_TYPE_SVHEAT.Cauchy
            Case USER_BC_TYPE.FEHM_Injection_Heat : Return BC_TYPE_SVHEAT.FEHM_Injection_Heat
            Case Else : Return BC_TYPE_SVHEAT.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given SVSolid boundary condition.
    ''' </summary>
    ''' <param name="svSolidBCIndex">The SVSOLID boundary condition.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromSVSolidBC(ByVal svSolidBCIndex As BC_TYPE_SVSolid) As USER_BC_TYPE
        ' Only the four shared states convert. For example, FIXED (82) becomes user Fixed (32),
        ' while axis-specific values such as Fixed_X_S (2) become NULL.
        Select Case svSolidBCIndex

            Case BC_TYPE_SVSolid.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_SVSolid.FREE : Return USER_BC_TYPE.Free
            Case BC_TYPE_SVSolid.FIXED : Return USER_BC_TYPE.Fixed
            Case BC_TYPE_SVSolid.DISPLACEMENT : Return USER_BC_TYPE.Displacement
            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given SVSeismic boundary condition.
    ''' </summary>
    ''' <param name="svSeimicBCIndex">The SVSeimic boundary condition.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromSVSeimicBC(ByVal svSeimicBCIndex As BC_TYPE_SVSeismic) As USER_BC_TYPE
        ' Handles the same four states as SVSOLID plus the three dynamic types. For example,
        ' NONREFLECTING (86) becomes SEISMIC_NONREFLECTING (78).
        Select Case svSeimicBCIndex

            Case BC_TYPE_SVSeismic.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_SVSeismic.FREE : Return USER_BC_TYPE.Free
            Case BC_TYPE_SVSeismic.FIXED : Return USER_BC_TYPE.Fixed
            Case BC_TYPE_SVSeismic.DISPLACEMENT : Return USER_BC_TYPE.Displacement

            Case BC_TYPE_SVSeismic.DYNAMIC_DISPLACEMENT : Return USER_BC_TYPE.SESIMIC_DYNAMIC_DIPLACEMENT
            Case BC_TYPE_SVSeismic.DYNAMIC_FORCE : Return USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE
            Case BC_TYPE_SVSeismic.NONREFLECTING : Return USER_BC_TYPE.SEISMIC_NONREFLECTING
            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the SVSOLID boundary condition index from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type.</param>
    ''' <returns>The SVSOLID boundary condition tag.</returns>
    Public Shared Function SVSolidBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE, ByVal isSegment As Boolean, axis As Integer, isLine As Boolean) As _
        BC_TYPE_SVSolid
        ' Only Continue, Free, Fixed and Displacement map to distinct SVSOLID values.
        Select Case userBCIndex
            Case USER_BC_TYPE.Continue : Return BC_TYPE_SVSolid.Continue
            Case USER_BC_TYPE.Free : Return BC_TYPE_SVSolid.FREE
            Case USER_BC_TYPE.Fixed : Return BC_TYPE_SVSolid.FIXED
            Case USER_BC_TYPE.Displacement : Return BC_TYPE_SVSolid.DISPLACEMENT
            ' Any other user type, including NULL, becomes Continue (0) rather than a separate
            ' null value; for example, Zero_Flux gives Continue.
            Case Else : Return BC_TYPE_SVSolid.Continue
        End Select
    End Function

    ''' <summary>
    ''' Get the SVSEISMIC boundary condition index from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type.</param>
    ''' <returns>The SVSEISMIC boundary condition tag.</returns>
    Public Shared Function SVSeismicBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE,
                                               ByVal isSegment As Boolean,
                                               axis As Integer,
                                               isLine As Boolean) As BC_TYPE_SVSeismic
        ' Seven user types map to seismic values, the reverse of UserBCFromSVSeimicBC for those
        ' types.
        Select Case userBCIndex
            Case USER_BC_TYPE.Continue : Return BC_TYPE_SVSeismic.Continue
            Case USER_BC_TYPE.Free : Return BC_TYPE_SVSeismic.FREE
            Case USER_BC_TYPE.Fixed : Return BC_TYPE_SVSeismic.FIXED
            Case USER_BC_TYPE.Displacement : Return BC_TYPE_SVSeismic.DISPLACEMENT
            Case USER_BC_TYPE.SESIMIC_DYNAMIC_DIPLACEMENT : Return BC_TYPE_SVSeismic.DYNAMIC_DISPLACEMENT
            Case USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE : Return BC_TYPE_SVSeismic.DYNAMIC_FORCE
            Case USER_BC_TYPE.SEISMIC_NONREFLECTING : Return BC_TYPE_SVSeismic.NONREFLECTING

            ' Unsupported user types become Continue (0), as in SVSolidBCFromUserBC.
            Case Else : Return BC_TYPE_SVSeismic.Continue
        End Select
    End Function

    ''' <summary>
    ''' Get the svsolid fill color for the bc on the given point.
    ''' </summary>
    ''' <param name="bcX">The BC in the x direction.</param>
    ''' <param name="bcY">The BC in the y direction.</param>
    ''' <param name="bcZ">The BC in the z direction.</param>
    ''' <param name="viewTemplate">The view template.</param>
    ''' <returns>The color.</returns>
    Public Shared Function SVSolidFillColorForBC(ByVal bcX As BC_TYPE_SVSolid, ByVal bcY As BC_TYPE_SVSolid,
                                                ByVal bcZ As BC_TYPE_SVSolid, ByVal viewTemplate As LanroRenTemplate) _
        As Color
        ' The colours come from the soils colour palette of the given view template.
        Dim clrPalette As ColorPaletteViewTemplate = viewTemplate.AllColorPaletteViewTemplates.ItemByKey(
            LanroRenTemplate.COLOR_PALETTE_SOILS_KEY)
        ' Encodes the three axis states as one number in base 3. X adds 1 for FIXED or 2 for
        ' DISPLACEMENT, Y adds 3 or 6, and Z adds 9 or 18, so each combination gets its own index
        ' from 0 to 26. Example: X FIXED, Y DISPLACEMENT and Z free give 1 + 6 = 7. Any state
        ' other than FIXED or DISPLACEMENT counts as 0.
        Dim index As Integer = 0
        If bcX = BC_TYPE_SVSolid.FIXED Then
            index += 1
        ElseIf bcX = BC_TYPE_SVSolid.DISPLACEMENT Then
            index += 2
        End If
        If bcY = BC_TYPE_SVSolid.FIXED Then
            index += 3
        ElseIf bcY = BC_TYPE_SVSolid.DISPLACEMENT Then
            index += 6
        End If
        If bcZ = BC_TYPE_SVSolid.FIXED Then
            index += 9
        ElseIf bcZ = BC_TYPE_SVSolid.DISPLACEMENT Then
            index += 18
        End If
        ' With no fixed or displaced axis there is no fill colour.
        If index = 0 Then Return Color.Empty
        ' Counts back from the end of the palette, skipping two entries. With 30 colours, index 7
        ' picks entry 30 - 7 - 2 = 21 and index 26 picks entry 2. Math.Max clamps to entry 0 when
        ' the palette is too short: 5 colours and index 7 give -4, which becomes 0. Several
        ' combinations can then share entry 0.
        Dim baseColor As Color = clrPalette(Math.Max(clrPalette.NumColors - index - 2, 0))
        ' Darkens the palette colour to 80 % of each channel. The Double products are converted
        ' back to whole numbers, so a channel of 101 gives 80.8 and is stored as 81. This FromArgb
        ' overload makes the colour fully opaque.
        Return Color.FromArgb(baseColor.R * 0.8, baseColor.G * 0.8, baseColor.B * 0.8)
    End Function


    ''' <summary>
    ''' Get the user boundary condition index from the given SVAirFlow boundary condition.
    ''' </summary>
    ''' <param name="svAirFlowBCIndex">The SVAIRFLOW boundary condition.</param>
    ''' <returns>The user boundary condition index</returns>
    Public Shared Function UserBCFromSVAirFlowBC(ByVal svAirFlowBCIndex As BC_TYPE_SVAIRFLOW) As USER_BC_TYPE
        ' Maps by meaning, for example SVAIRFLOW Pressure_Constant (22) becomes user
        ' Pressure_Constant (51), and Normal_Flux (3) becomes Normal_Flux_Expression (6). Each
        ' member other than NULL has the inverse case in SVAirFlowBCFromUserBC.
        Select Case svAirFlowBCIndex

            Case BC_TYPE_SVAIRFLOW.Zero_Flux : Return USER_BC_TYPE.Zero_Flux
            Case BC_TYPE_SVAIRFLOW.No_BC : Return USER_BC_TYPE.No_BC
            Case BC_TYPE_SVAIRFLOW.Normal_Flux : Return USER_BC_TYPE.Normal_Flux_Expression
            Case BC_TYPE_SVAIRFLOW.Pressure_Expression : Return USER_BC_TYPE.Pressure_Expression
            Case BC_TYPE_SVAIRFLOW.Continue : Return USER_BC_TYPE.Continue
            Case BC_TYPE_SVAIRFLOW.X_Flux : Return USER_BC_TYPE.X_Flux_Expression
            Case BC_TYPE_SVAIRFLOW.Y_Flux : Return USER_BC_TYPE.Y_Flux_Expression
            Case BC_TYPE_SVAIRFLOW.Z_Flux : Return USER_BC_TYPE.Z_Flux_Expression
            Case BC_TYPE_SVAIRFLOW.R_Flux : Return USER_BC_TYPE.R_Flux_Expression
            Case BC_TYPE_SVAIRFLOW.None : Return USER_BC_TYPE.None
            Case BC_TYPE_SVAIRFLOW.Contact_Jump : Return USER_BC_TYPE.Contact_Jump
            Case BC_TYPE_SVAIRFLOW.Climate : Return USER_BC_TYPE.Climate
            Case BC_TYPE_SVAIRFLOW.Pressure_Data : Return USER_BC_TYPE.Pressure_Data
            Case BC_TYPE_SVAIRFLOW.Normal_Flux_Data : Return USER_BC_TYPE.Normal_Flux_Data
            Case BC_TYPE_SVAIRFLOW.X_Flux_Data : Return USER_BC_TYPE.X_Flux_Data
            Case BC_TYPE_SVAIRFLOW.Y_Flux_Data : Return USER_BC_TYPE.Y_Flux_Data
            Case BC_TYPE_SVAIRFLOW.Z_Flux_Data : Return USER_BC_TYPE.Z_Flux_Data
            Case BC_TYPE_SVAIRFLOW.R_Flux_Data : Return USER_BC_TYPE.R_Flux_Data
            Case BC_TYPE_SVAIRFLOW.Review_Boundary : Return USER_BC_TYPE.Review_Boundary
            Case BC_TYPE_SVAIRFLOW.Normal_Flux_Constant : Return USER_BC_TYPE.Normal_Flux_Constant
            Case BC_TYPE_SVAIRFLOW.Pressure_Constant : Return USER_BC_TYPE.Pressure_Constant
            Case BC_TYPE_SVAIRFLOW.X_Flux_Constant : Return USER_BC_TYPE.X_Flux_Constant
            Case BC_TYPE_SVAIRFLOW.Y_Flux_Constant : Return USER_BC_TYPE.Y_Flux_Constant
            Case BC_TYPE_SVAIRFLOW.Z_Flux_Constant : Return USER_BC_TYPE.Z_Flux_Constant
            Case BC_TYPE_SVAIRFLOW.R_Flux_Constant : Return USER_BC_TYPE.R_Flux_Constant
            Case BC_TYPE_SVAIRFLOW.Cauchy : Return USER_BC_TYPE.Cauchy

            Case Else : Return USER_BC_TYPE.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the SVAIRFLOW boundary condition index from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type.</param>
    ''' <returns>The SVAIRFLOW boundary condition tag.</returns>
    Public Shared Function SVAirFlowBCFromUserBC(ByVal userBCIndex As USER_BC_TYPE) As BC_TYPE_SVAIRFLOW
        ' Inverse of UserBCFromSVAirFlowBC. Unsupported user types give SVAIRFLOW NULL.
        Select Case userBCIndex
            Case USER_BC_TYPE.Zero_Flux : Return BC_TYPE_SVAIRFLOW.Zero_Flux
            Case USER_BC_TYPE.No_BC : Return BC_TYPE_SVAIRFLOW.No_BC
            Case USER_BC_TYPE.Normal_Flux_Expression : Return BC_TYPE_SVAIRFLOW.Normal_Flux
            Case USER_BC_TYPE.Pressure_Expression : Return BC_TYPE_SVAIRFLOW.Pressure_Expression
            Case USER_BC_TYPE.Continue : Return BC_TYPE_SVAIRFLOW.Continue
            Case USER_BC_TYPE.X_Flux_Expression : Return BC_TYPE_SVAIRFLOW.X_Flux
            Case USER_BC_TYPE.Y_Flux_Expression : Return BC_TYPE_SVAIRFLOW.Y_Flux
            Case USER_BC_TYPE.Z_Flux_Expression : Return BC_TYPE_SVAIRFLOW.Z_Flux
            Case USER_BC_TYPE.R_Flux_Expression : Return BC_TYPE_SVAIRFLOW.R_Flux
            Case USER_BC_TYPE.None : Return BC_TYPE_SVAIRFLOW.None
            Case USER_BC_TYPE.Contact_Jump : Return BC_TYPE_SVAIRFLOW.Contact_Jump
            Case USER_BC_TYPE.Climate : Return BC_TYPE_SVAIRFLOW.Climate
            Case USER_BC_TYPE.Pressure_Data : Return BC_TYPE_SVAIRFLOW.Pressure_Data
            Case USER_BC_TYPE.Normal_Flux_Data : Return BC_TYPE_SVAIRFLOW.Normal_Flux_Data
            Case USER_BC_TYPE.X_Flux_Data : Return BC_TYPE_SVAIRFLOW.X_Flux_Data
            Case USER_BC_TYPE.Y_Flux_Data : Return BC_TYPE_SVAIRFLOW.Y_Flux_Data
            Case USER_BC_TYPE.Z_Flux_Data : Return BC_TYPE_SVAIRFLOW.Z_Flux_Data
            Case USER_BC_TYPE.R_Flux_Data : Return BC_TYPE_SVAIRFLOW.R_Flux_Data
            Case USER_BC_TYPE.Review_Boundary : Return BC_TYPE_SVAIRFLOW.Review_Boundary
            Case USER_BC_TYPE.Normal_Flux_Constant : Return BC_TYPE_SVAIRFLOW.Normal_Flux_Constant
            Case USER_BC_TYPE.Pressure_Constant : Return BC_TYPE_SVAIRFLOW.Pressure_Constant
            Case USER_BC_TYPE.X_Flux_Constant : Return BC_TYPE_SVAIRFLOW.X_Flux_Constant
            Case USER_BC_TYPE.Y_Flux_Constant : Return BC_TYPE_SVAIRFLOW.Y_Flux_Constant
            Case USER_BC_TYPE.Z_Flux_Constant : Return BC_TYPE_SVAIRFLOW.Z_Flux_Constant
            Case USER_BC_TYPE.R_Flux_Constant : Return BC_TYPE_SVAIRFLOW.R_Flux_Constant
            Case USER_BC_TYPE.Cauchy : Return BC_TYPE_SVAIRFLOW.Cauchy

            Case Else : Return BC_TYPE_SVAIRFLOW.NULL
        End Select
    End Function

    ''' <summary>
    ''' Get the user boundary condition index from the given product boundary condition index.
    ''' </summary>
    ''' <param name="softwareID">The module identifier</param>
    ''' <param name="productBCIndex">The module specific boundary condition index.</param>
    ''' <returns>The user boundary condition index.</returns>
    Public Shared Function UserBCFromProductBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByVal productBCIndex As Integer) As USER_BC_TYPE
        ' Dispatches on the product and hands the integer to that product's converter, which reads
        ' it as that product's enum value. The same number means different things per product. For
        ' example, 3 is SVFLUX Normal_Flux and yields Normal_Flux_Expression (6), while 3 in
        ' CHEMFLUX is Flux_Expression and yields Flux_Expression (5). A product not listed leaves
        ' the result NULL.
        Dim theUserBC As SVSBCSettings.USER_BC_TYPE = USER_BC_TYPE.NULL
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                theUserBC = UserBCFromSVFluxBC(productBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                theUserBC = UserBCFromChemFluxBC(productBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                theUserBC = UserBCFromSVHeatBC(productBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                theUserBC = UserBCFromSVSolidBC(productBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                theUserBC = UserBCFromSVAirFlowBC(productBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                theUserBC = UserBCFromSVSeimicBC(productBCIndex)
        End Select
        Return theUserBC
    End Function

    ''' <summary>
    ''' Get the product boundary condition index from the given user boundary condition index.
    ''' </summary>
    ''' <param name="userBCIndex">The user boundary condition type</param>
    ''' <returns>The module specific boundary condition index</returns>
    Public Shared Function ProductBCFromUserBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByVal userBCIndex As USER_BC_TYPE) As Integer
        ' Returns the product enum value as an Integer; 0 is the NULL member of the flow product
        ' enums.
        Dim bcIndex As Integer = 0
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                bcIndex = SVFluxBCFromUserBC(userBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                bcIndex = ChemFluxBCFromUserBC(userBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                bcIndex = SVHeatBCFromUserBC(userBCIndex)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                ' SVSOLID values take segment and axis arguments, so SVSOLID callers use the Byte
                ' overload below.
                Throw New ArgumentException("SVSOLID boundary conditions require parameters!")
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                bcIndex = SVAirFlowBCFromUserBC(userBCIndex)
        End Select
        ' SVSEISMIC is not listed in this overload and, like any unlisted product, returns 0.
        Return bcIndex
    End Function

    ''' <summary>
    ''' Overload for SVSOLID and SVSEISMIC, whose conversions take the segment, axis and line flags.
    ''' The four flow products throw ArgumentException here, pointing callers to the Integer
    ''' overload above. An unlisted product returns 0.
    ''' </summary>
    Public Shared Function ProductBCFromUserBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByVal userBCIndex As USER_BC_TYPE, isSegment As Boolean, axis As Integer,
                                               Optional isLine As Boolean = False) As Byte
        Dim bcIndex As Byte = 0
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Throw New ArgumentException("SVFLUX boundary conditions are parameterless!")
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                Throw New ArgumentException("SVCHEM boundary conditions are parameterless!")
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                Throw New ArgumentException("SVHEAT boundary conditions are parameterless!")
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                ' CByte always fits, because SVSOLID values stop at 83 and SVSEISMIC values at 86.
                bcIndex = CByte(SVSolidBCFromUserBC(userBCIndex, isSegment, axis, isLine))
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                bcIndex = CByte(SVSeismicBCFromUserBC(userBCIndex, isSegment, axis, isLine))
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                Throw New ArgumentException("SVAIR boundary conditions are parameterless!")
        End Select
        Return bcIndex
    End Function

    ''' <summary>
    ''' Returns a string containing the name of a boundary condition in any module.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="productBCIndex">The module specific boundary condition type.</param>
    ''' <returns> A string with the boundary condition name</returns>
    Public Shared Function ProductBCDisplayName(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                ByVal productBCIndex As Integer) As String
        ' The Product* display helpers share one pattern. They convert the product index to a user
        ' type with UserBCFromProductBC, then read the shared table through the matching UserBC*
        ' method. An index the product does not know becomes NULL and reads row 0.
        Return UserBCDisplayName(UserBCFromProductBC(softwareID, productBCIndex))
    End Function

    ''' <summary>
    ''' Returns a string containing the icon filename for a boundary condition in any module.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="productBCIndex">The module specific boundary condition type.</param>
    ''' <returns> A string with the boundary condition icon name</returns>
    Public Shared Function ProductBCDisplayIconFilename(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                        ByVal productBCIndex As Integer) As String
        ' Unknown product indices resolve to NULL, whose icon is 'Space.ico'.
        Return UserBCDisplayIconFilename(UserBCFromProductBC(softwareID, productBCIndex))
    End Function

    ''' <summary>
    ''' Returns the line color for a boundary condition in any module.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="productBCIndex">The module specific boundary condition type.</param>
    ''' <returns> The boundary condition line color</returns>
    Public Shared Function ProductBCDisplayLineColor(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                     ByVal productBCIndex As Integer) As Color
        ' Unknown product indices resolve to NULL, whose colour 'Empty' gives Color.Empty.
        Return UserBCDisplayLineColor(UserBCFromProductBC(softwareID, productBCIndex))
    End Function

    ''' <summary>
    ''' Returns the point symbol for a boundary condition in any module.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="productBCIndex">The module specific boundary condition type.</param>
    ''' <returns> The boundary condition point symbol</returns>
    Public Shared Function ProductBCDisplayShape(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                     ByVal productBCIndex As Integer, axis As Integer) As GeneralDEF.POINT_SYMBOL
        ' axis is passed through, so SVSOLID FIXED (82) still gets its per-axis symbol; for
        ' example, axis 1 gives the up triangle outline.
        Return UserBCDisplayShape(UserBCFromProductBC(softwareID, productBCIndex), axis)
    End Function

    ''' <summary>
    ''' Returns the unit type for a boundary condition in any module.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="productBCIndex">The module specific boundary condition type.</param>
    ''' <returns> The boundary condition unit type</returns>
    Public Shared Function ProductBCUnitType(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                             ByVal productBCIndex As Integer,
                                             ByVal isSegment As Boolean, System As GeneralDEF.SYSTEM_TYPE) As String
        ' Forwards isSegment and System unchanged to UserBCUnitType after converting the product
        ' index.
        Return UserBCUnitType(UserBCFromProductBC(softwareID, productBCIndex), isSegment, System)
    End Function

    ''' <summary>
    ''' Returns the current units for the given BC value
    ''' </summary>
    ''' <param name="svDataSource">The svDataSource</param>
    ''' <param name="softwareID">The GlobalSettings.SYMENIA_SOFTWARE</param>
    ''' <param name="productBCIndex">The BC index</param>
    ''' <param name="theBNIndex">The index of the Boundary Node Data structure</param>
    '''<param name="isSegment">If or its a segment</param>
    ''' <returns>The Units</returns>
    Public Shared Function ProductBCDisplayUnits(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                 ByVal productBCIndex As Integer,
                                                 ByVal theBNIndex As Integer, isSegment As Boolean) As String
        ' After the product index is converted, the Climate and CHEMFLUX Contact_Jump rules of
        ' UserBCDisplayUnits apply here too.
        Return UserBCDisplayUnits(svDataSource, softwareID, UserBCFromProductBC(softwareID, productBCIndex), theBNIndex, isSegment)
    End Function

    ''' <summary>
    ''' Convert the given string to a point symbol.
    ''' </summary>
    ''' <param name="strBCShape">The string</param>
    ''' <returns>The associated symbol</returns>
    Public Shared Function BC_DisplayShape_FromString(ByVal strBCShape As String) As GeneralDEF.POINT_SYMBOL
        ' Maps the shape names used in column 4 of the table to point symbols by exact match. For
        ' example, 'Diamond' for Climate gives DIAMOND_OUTLINE and 'RightTriangle' for Gradient
        ' gives RIGHT_TRIANGLE_OUTLINE.
        Select Case strBCShape
            Case "Circle" : Return GeneralDEF.POINT_SYMBOL.CIRCLE_OUTLINE
            Case "CircleFilled" : Return GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED
            Case "Square" : Return GeneralDEF.POINT_SYMBOL.SQUARE_OUTLINE
            Case "EquilateralTriangle" : Return GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE
            Case "RightTriangle" : Return GeneralDEF.POINT_SYMBOL.RIGHT_TRIANGLE_OUTLINE
            Case "Diamond" : Return GeneralDEF.POINT_SYMBOL.DIAMOND_OUTLINE
            Case "Pentagon" : Return GeneralDEF.POINT_SYMBOL.PENTAGON_OUTLINE
            Case "Hexagon" : Return GeneralDEF.POINT_SYMBOL.HEXAGON_OUTLINE
            Case "FixedTriangle_X" : Return GeneralDEF.POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_FILLED
            Case "FixedTriangle_Y" : Return GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED
            Case "ArrowOpen_X" : Return GeneralDEF.POINT_SYMBOL.ARROW_RIGHT_OUTLINE
            Case "ArrowOpen_Y" : Return GeneralDEF.POINT_SYMBOL.ARROW_UP_OUTLINE
            Case "ArrowFilled_X" : Return GeneralDEF.POINT_SYMBOL.ARROW_RIGHT_FILLED
            Case "ArrowFilled_Y" : Return GeneralDEF.POINT_SYMBOL.ARROW_UP_FILLED
            ' Empty shape names and 'placeholder' both end here and draw no symbol.
            Case Else : Return GeneralDEF.POINT_SYMBOL.NO_SYMBOL
        End Select
    End Function

    ''' <summary>
    ''' Returns a string containing the name of a boundary condition data object.
    ''' </summary>
    ''' <param name="softwareID">The module identifier.</param>
    ''' <param name="intBNIndex">The module specific boundary condition type.</param>
    ''' <returns>A string containing the boundary condition data object name.</returns>
    Public Shared Function BCDataString(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                        ByVal intBNIndex As Integer) As String
        ' Builds the object name from a fixed prefix, the product name, an underscore, and the
        ' boundary node index as text after NameNonLetterDigitReplace. Index 12 gives 'BCData',
        ' then the name for softwareID, then '_', then the processed '12'.
        Return "BCData" & GlobalSettings.GetSoftwareName(softwareID) & "_" & GeneralCode.NameNonLetterDigitReplace(CStr(intBNIndex))
    End Function

    ''' <summary>
    ''' Returns True for exactly the twelve X, Y, Z and R flux types in their constant, data and
    ''' expression forms. Normal flux, plain flux and the review variants count as non-directional
    ''' here. These twelve are also the only inputs that ConvertBC_FLUX_HEAT_CHEM_Directional can
    ''' change.
    ''' </summary>
    Public Shared Function IsBC_FLUX_HEAT_CHEM_Directional(ByVal theUserBCType As USER_BC_TYPE) As Boolean
        Select Case theUserBCType
            Case USER_BC_TYPE.R_Flux_Constant,
                 USER_BC_TYPE.X_Flux_Constant,
                 USER_BC_TYPE.Y_Flux_Constant,
                 USER_BC_TYPE.Z_Flux_Constant,
                 USER_BC_TYPE.R_Flux_Data,
                 USER_BC_TYPE.X_Flux_Data,
                 USER_BC_TYPE.Y_Flux_Data,
                 USER_BC_TYPE.Z_Flux_Data,
                 USER_BC_TYPE.R_Flux_Expression,
                 USER_BC_TYPE.X_Flux_Expression,
                 USER_BC_TYPE.Y_Flux_Expression,
                 USER_BC_TYPE.Z_Flux_Expression
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Renames a directional flux type when a model is recreated from theOldSystem in theNewSystem,
    ''' keeping the constant, data or expression form. Types the matched case does not name, and
    ''' every non-directional type, are returned unchanged.
    ''' </summary>
    Public Shared Function ConvertBC_FLUX_HEAT_CHEM_Directional(ByVal theUserBCType As USER_BC_TYPE,
                                                               ByVal theOldSystem As GeneralDEF.SYSTEM_TYPE,
                                                               ByVal theNewSystem As GeneralDEF.SYSTEM_TYPE) As USER_BC_TYPE
        ' GetCreateAsOption reduces the pair of systems to one CREATEAS value; NONE returns the
        ' type untouched.
        Dim theCreateAs As GeneralDEF.CREATEAS = GeneralCode.GetCreateAsOption(theOldSystem, theNewSystem)
        Select Case theCreateAs
            Case GeneralDEF.CREATEAS.NONE
                Return theUserBCType
            Case GeneralDEF.CREATEAS.ONEDVERTICAL_TO_AXISYMMETRIC,
                 GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_3D,
                 GeneralDEF.CREATEAS.ONEDVERTICAL_TO_3D,
                 GeneralDEF.CREATEAS.TWOD_TO_3D,
                 GeneralDEF.CREATEAS.PLAN_TO_3D,
                 GeneralDEF.CREATEAS.TWOD_TO_AXISYMMETRIC
                ' For these six cases (1D, 2D or plan into 3D or axisymmetric), Y becomes Z; for
                ' example, Y_Flux_Data (18) becomes Z_Flux_Data (19). X and R types pass through:
                ' the If has no Else, so they leave the Select and reach the final Return.
                If theUserBCType = USER_BC_TYPE.Y_Flux_Constant Then
                    Return USER_BC_TYPE.Z_Flux_Constant
                ElseIf theUserBCType = USER_BC_TYPE.Y_Flux_Data Then
                    Return USER_BC_TYPE.Z_Flux_Data
                ElseIf theUserBCType = USER_BC_TYPE.Y_Flux_Expression Then
                    Return USER_BC_TYPE.Z_Flux_Expression
                End If
            Case GeneralDEF.CREATEAS.AXISYMMETRIC_TO_3D,
                 GeneralDEF.CREATEAS.AXISYMMETRIC_TO_1DHORIZONTAL,
                 GeneralDEF.CREATEAS.AXISYMMETRIC_TO_2D
                ' Out of axisymmetric into 3D, 1D horizontal or 2D, R becomes X; for example,
                ' R_Flux_Constant (45) becomes X_Flux_Constant (42).
                If theUserBCType = USER_BC_TYPE.R_Flux_Constant Then
                    Return USER_BC_TYPE.X_Flux_Constant
                ElseIf theUserBCType = USER_BC_TYPE.R_Flux_Data Then
                    Return USER_BC_TYPE.X_Flux_Data
                ElseIf theUserBCType = USER_BC_TYPE.R_Flux_Expression Then
                    Return USER_BC_TYPE.X_Flux_Expression
                End If
            ' From 1D horizontal into axisymmetric, X becomes R, the reverse of the case above.
            Case GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_AXISYMMETRIC
                If theUserBCType = USER_BC_TYPE.X_Flux_Constant Then
                    Return USER_BC_TYPE.R_Flux_Constant
                ElseIf theUserBCType = USER_BC_TYPE.X_Flux_Data Then
                    Return USER_BC_TYPE.R_Flux_Data
                ElseIf theUserBCType = USER_BC_TYPE.X_Flux_Expression Then
                    Return USER_BC_TYPE.R_Flux_Expression
                End If
            Case GeneralDEF.CREATEAS.THREED_VERTICALSLICE_TO_2D,
                 GeneralDEF.CREATEAS.THREED_TO_1DVERTICAL,
                 GeneralDEF.CREATEAS.AXISYMMETRIC_TO_1DVERTICAL
                ' From a 3D vertical slice into 2D, from 3D into 1D vertical, or from axisymmetric
                ' into 1D vertical, Z becomes Y.
                If theUserBCType = USER_BC_TYPE.Z_Flux_Constant Then
                    Return USER_BC_TYPE.Y_Flux_Constant
                ElseIf theUserBCType = USER_BC_TYPE.Z_Flux_Data Then
                    Return USER_BC_TYPE.Y_Flux_Data
                ElseIf theUserBCType = USER_BC_TYPE.Z_Flux_Expression Then
                    Return USER_BC_TYPE.Y_Flux_Expression
                End If
        End Select
        ' Reached by CREATEAS values not listed above and by types the matched case does not
        ' rename.
        Return theUserBCType
    End Function

    ''' <summary>
    ''' Builds the lookup on each call. Flow types get hyphenated menu strings such as
    ''' 'Flux-X-Expression', and a few use spaces, such as 'Head Data-Flow'.
    ''' </summary>
    Public Shared Function ConvertUSER_BC_TYPE_ToMenuBC(ByVal userBCType As USER_BC_TYPE) As String
        Dim theDictionary As New Dictionary(Of USER_BC_TYPE, String) From {
        {USER_BC_TYPE.X_Flux_Expression, "Flux-X-Expression"},
        {USER_BC_TYPE.Y_Flux_Expression, "Flux-Y-Expression"},
        {USER_BC_TYPE.Z_Flux_Expression, "Flux-Z-Expression"},
        {USER_BC_TYPE.R_Flux_Expression, "Flux-R-Expression"},
        {USER_BC_TYPE.Normal_Flux_Expression, "Flux-Normal-Expression"},
        {USER_BC_TYPE.X_Flux_Data, "Flux-X-Data"},
        {USER_BC_TYPE.Y_Flux_Data, "Flux-Y-Data"},
        {USER_BC_TYPE.Z_Flux_Data, "Flux-Z-Data"},
        {USER_BC_TYPE.R_Flux_Data, "Flux-R-Data"},
        {USER_BC_TYPE.Normal_Flux_Data, "Flux-Normal-Data"},
        {USER_BC_TYPE.X_Flux_Constant, "Flux-X-Constant"},
        {USER_BC_TYPE.Y_Flux_Constant, "Flux-Y-Constant"},
        {USER_BC_TYPE.Z_Flux_Constant, "Flux-Z-Constant"},
        {USER_BC_TYPE.R_Flux_Constant, "Flux-R-Constant"},
        {USER_BC_TYPE.Normal_Flux_Constant, "Flux-Normal-Constant"},
        {USER_BC_TYPE.Flux_Expression, "Flux-Expression"},
        {USER_BC_TYPE.Flux_Data, "Flux-Data"},
        {USER_BC_TYPE.Flux_Constant, "Flux-Constant"},
        {USER_BC_TYPE.Head_Expression, "Head-Expression"},
        {USER_BC_TYPE.Head_Data, "Head-Data"},
        {USER_BC_TYPE.Head_Constant, "Head-Constant"},
        {USER_BC_TYPE.Head_Data_Flow, "Head Data-Flow"},
        {USER_BC_TYPE.Head_Data_Review, "Head Data-Review"},
        {USER_BC_TYPE.Pressure_Head_Expression, "Pressure Head-Expression"},
        {USER_BC_TYPE.Pressure_Head_Data, "Pressure Head-Data"},
        {USER_BC_TYPE.Pressure_Head_Constant, "Pressure Head-Constant"},
        {USER_BC_TYPE.Excess_Pore_Pressure_Expression, "Excess Pore Pressure-Expression"},
        {USER_BC_TYPE.Excess_Pore_Pressure_Data, "Excess Pore Pressure-Data"},
        {USER_BC_TYPE.Excess_Pore_Pressure_Constant, "Excess Pore Pressure-Constant"},
        {USER_BC_TYPE.GroundSurfacePond, "Surface Pond-Expression"},
        {USER_BC_TYPE.GroundSurfacePond_Constant, "Surface Pond-Constant"},
        {USER_BC_TYPE.Pressure_Constant, "Pressure-Constant"},
        {USER_BC_TYPE.Pressure_Data, "Pressure-Data"},
        {USER_BC_TYPE.Pressure_Expression, "Pressure-Expression"},
        {USER_BC_TYPE.Temperature_Constant, "Temperature-Constant"},
        {USER_BC_TYPE.Temperature_Data, "Temperature-Data"},
        {USER_BC_TYPE.Temperature_Expression, "Temperature-Expression"},
        {USER_BC_TYPE.Concentration_Constant, "Concentration-Constant"},
        {USER_BC_TYPE.Concentration_Data, "Concentration-Data"},
        {USER_BC_TYPE.Concentration_Expression, "Concentration-Expression"},
        {USER_BC_TYPE.Saturation_Constant, "Saturation-Constant"},
        {USER_BC_TYPE.Saturation_Data, "Saturation-Data"},
        {USER_BC_TYPE.Head_DAT_FILE, "Head-DAT"},
        {USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE, "Head-ABSOLUTEDAT"},
        {USER_BC_TYPE.Normal_Flux_DAT_FILE, "Flux-Normal-DAT"},
        {USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE, "Flux-Normal-ABSOLUTEDAT"},
        {USER_BC_TYPE.Normal_Flux_Constant_Review, "Flux-Normal-Constant Review"},
        {USER_BC_TYPE.Normal_Flux_Data_Review, "Flux-Normal-Data Review"},
        {USER_BC_TYPE.X_Flux_Constant_Review, "Flux-X-Constant Review"},
        {USER_BC_TYPE.X_Flux_Data_Review, "Flux-X-Data Review"},
        {USER_BC_TYPE.Y_Flux_Constant_Review, "Flux-Y-Constant Review"},
        {USER_BC_TYPE.Y_Flux_Data_Review, "Flux-Y-Data Review"},
        {USER_BC_TYPE.Z_Flux_Constant_Review, "Flux-Z-Constant Review"},
        {USER_BC_TYPE.Z_Flux_Data_Review, "Flux-Z-Data Review"}
    }

        If theDictionary.ContainsKey(userBCType) Then
            Return theDictionary(userBCType)
        Else
            ' Any type without an entry falls back to its member name; for example, Cauchy gives
            ' 'Cauchy' and Zero_Flux gives 'Zero_Flux'.
            Return userBCType.ToString()
        End If
    End Function

    ''' <summary>
    ''' Reverse lookup from menu strings, also rebuilt on each call. Its keys use underscores where
    ''' ConvertUSER_BC_TYPE_ToMenuBC writes hyphens ('Flux_X_Expression' here, 'Flux-X-Expression'
    ''' there), and the saturation types have no key.
    ''' </summary>
    Public Shared Function ConvertMenuBCToUSER_BC_TYPE(ByVal menuBCType As String) As USER_BC_TYPE
        Dim theDictionary As New Dictionary(Of String, USER_BC_TYPE) From {
        {"Flux_X_Expression", USER_BC_TYPE.X_Flux_Expression},
        {"Flux_Y_Expression", USER_BC_TYPE.Y_Flux_Expression},
        {"Flux_Z_Expression", USER_BC_TYPE.Z_Flux_Expression},
        {"Flux_R_Expression", USER_BC_TYPE.R_Flux_Expression},
        {"Flux_Normal_Expression", USER_BC_TYPE.Normal_Flux_Expression},
        {"Flux_X_Data", USER_BC_TYPE.X_Flux_Data},
        {"Flux_Y_Data", USER_BC_TYPE.Y_Flux_Data},
        {"Flux_Z_Data", USER_BC_TYPE.Z_Flux_Data},
        {"Flux_R_Data", USER_BC_TYPE.R_Flux_Data},
        {"Flux_Normal_Data", USER_BC_TYPE.Normal_Flux_Data},
        {"Flux_X_Constant", USER_BC_TYPE.X_Flux_Constant},
        {"Flux_Y_Constant", USER_BC_TYPE.Y_Flux_Constant},
        {"Flux_Z_Constant", USER_BC_TYPE.Z_Flux_Constant},
        {"Flux_R_Constant", USER_BC_TYPE.R_Flux_Constant},
        {"Flux_Normal_Constant", USER_BC_TYPE.Normal_Flux_Constant},
        {"Flux_Expression", USER_BC_TYPE.Flux_Expression},
        {"Flux_Data", USER_BC_TYPE.Flux_Data},
        {"Flux_Constant", USER_BC_TYPE.Flux_Constant},
        {"Head_Expression", USER_BC_TYPE.Head_Expression},
        {"Head_Data", USER_BC_TYPE.Head_Data},
        {"Head_Constant", USER_BC_TYPE.Head_Constant},
        {"Head Data_Flow", USER_BC_TYPE.Head_Data_Flow},
        {"Head Data_Review", USER_BC_TYPE.Head_Data_Review},
        {"Pressure Head_Expression", USER_BC_TYPE.Pressure_Head_Expression},
        {"Pressure Head_Data", USER_BC_TYPE.Pressure_Head_Data},
        {"Pressure Head_Constant", USER_BC_TYPE.Pressure_Head_Constant},
        {"Excess Pore Pressure_Expression", USER_BC_TYPE.Excess_Pore_Pressure_Expression},
        {"Excess Pore Pressure_Data", USER_BC_TYPE.Excess_Pore_Pressure_Data},
        {"Excess Pore Pressure_Constant", USER_BC_TYPE.Excess_Pore_Pressure_Constant},
        {"Surface Pond_Expression", USER_BC_TYPE.GroundSurfacePond},
        {"Surface Pond_Constant", USER_BC_TYPE.GroundSurfacePond_Constant},
        {"Pressure_Constant", USER_BC_TYPE.Pressure_Constant},
        {"Pressure_Data", USER_BC_TYPE.Pressure_Data},
        {"Pressure_Expression", USER_BC_TYPE.Pressure_Expression},
        {"Temperature_Constant", USER_BC_TYPE.Temperature_Constant},
        {"Temperature_Data", USER_BC_TYPE.Temperature_Data},
        {"Temperature_Expression", USER_BC_TYPE.Temperature_Expression},
        {"Concentration_Constant", USER_BC_TYPE.Concentration_Constant},
        {"Concentration_Data", USER_BC_TYPE.Concentration_Data},
        {"Concentration_Expression", USER_BC_TYPE.Concentration_Expression},
        {"Head_DAT", USER_BC_TYPE.Head_DAT_FILE},
        {"Head_ABSOLUTEDAT", USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE},
        {"Flux_Normal_DAT", USER_BC_TYPE.Normal_Flux_DAT_FILE},
        {"Flux_Normal_ABSOLUTEDAT", USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE},
        {"Flux_Normal_Constant Review", USER_BC_TYPE.Normal_Flux_Constant_Review},
        {"Flux_Normal_Data Review", USER_BC_TYPE.Normal_Flux_Data_Review},
        {"Flux_X_Constant Review", USER_BC_TYPE.X_Flux_Constant_Review},
        {"Flux_X_Data Review", USER_BC_TYPE.X_Flux_Data_Review},
        {"Flux_Y_Constant Review", USER_BC_TYPE.Y_Flux_Constant_Review},
        {"Flux_Y_Data Review", USER_BC_TYPE.Y_Flux_Data_Review},
        {"Flux_Z_Constant Review", USER_BC_TYPE.Z_Flux_Constant_Review},
        {"Flux_Z_Data Review", USER_BC_TYPE.Z_Flux_Data_Review}
    }

        ' The dictionary uses the default string comparer, so case, spaces and underscores must
        ' match a key exactly.
        If theDictionary.ContainsKey(menuBCType) Then
            Return theDictionary(menuBCType)
        Else
            ' Strings that are not keys are parsed as member names, so 'Cauchy' or
            ' 'Saturation_Constant' still resolve. This Enum.Parse call is case-sensitive and also
            ' accepts numeric text such as '58'. It throws ArgumentException for text that names
            ' no member.
            Return CType([Enum].Parse(GetType(USER_BC_TYPE), menuBCType), USER_BC_TYPE)
        End If
    End Function

End Class
End Namespace
