' Declares three Integer enums as part of the VendorCode class: feature subkeys, the values those
' subkeys can take, and product identifiers. The file contains only the constants, and nothing in
' it links an enum value to a behaviour.
Partial Public Class VendorCode
    ''' <summary>
    ''' The subkeys are numbered 0 to 16 without gaps. Casting an integer to this enum does not
    ''' check it, so values outside that range match no named member.
    ''' </summary>
    Public Enum BENTLEY_FEATURE_SUBKEY As Integer
        APPEARANCE_OPTION = 0
        FILTER_TREE_OPTION = 1
        GEOMETRY_REGION_COUNT = 2
        GEOMETRY_SURFACE_COUNT = 3
        HELP_KEYWORD = 4
        HELP_MANUAL = 5
        IMPORT_SOURCE = 6
        MODEL_CREATION_OPTION = 7
        MODEL_VERSION = 8
        STYLE_TYPE = 9
        UI_SETTING = 10
        OPTIMIZATION_ITERS_MULT = 11
        NUM_ROTATION_ANGLES = 12
        NUM_GAO_ITERATIONS = 13
        NUM_BEDDING_GUIDES = 14
        NUM_REGION_POINTS = 15
        NUM_SURFACE_POINTS = 16
    End Enum

    ''' <summary>
    ''' The values run 0 to 36 in prefix groups (APPEARANCE, FILTER_TREE, HELP_MANUAL, STYLE,
    ''' TOOLBAR_FONT, UI_FONT) that echo subkey names such as APPEARANCE_OPTION and STYLE_TYPE. The
    ''' enum itself does not tie a value to its subkey.
    ''' </summary>
    Public Enum BENTLEY_FEATURE_SUBKEY_VALUE As Integer
        APPEARANCE_CONTOUR_STYLE = 0
        APPEARANCE_FILL_COLOR = 1
        APPEARANCE_FILL_MESH_VISIBILITY = 2
        APPEARANCE_FONT_STYLE = 3
        APPEARANCE_LEGEND_STYLE = 4
        APPEARANCE_LINE_STYLE = 5
        APPEARANCE_POINT_STYLE = 6
        APPEARANCE_POND_COLOR = 7
        APPEARANCE_SHOW_CONTOUR_LABELS = 8
        APPEARANCE_SHOW_CONTOURS = 9
        APPEARANCE_SHOW_FILL = 10
        APPEARANCE_TEXTURE = 11
        APPEARANCE_TEXTURE_STYLE = 12
        APPEARANCE_USE_PALETTE_COLOR = 13
        FILTER_TREE_BY_LABEL = 14
        FILTER_TREE_SET_COLOR = 15
        FILTER_TREE_SET_LABEL = 16
        HELP_MANUAL_EXAMPLES = 17
        HELP_MANUAL_GETTING_STARTED = 18
        HELP_MANUAL_MODELING_STEPS = 19
        HELP_MANUAL_ONLINE = 20
        HELP_MANUAL_TUTORIALS = 21
        HELP_MANUAL_USER = 22
        HELP_MANUAL_VERIFICATION = 23
        HELP_MANUAL_THEORY = 24
        STYLE_ARROWHEAD = 25
        STYLE_CONTOUR = 26
        STYLE_FONT = 27
        STYLE_LINE = 28
        STYLE_POINT = 29
        TOOLBAR_FONT_LARGE = 30
        TOOLBAR_FONT_MEDIUM = 31
        TOOLBAR_FONT_SMALL = 32
        UI_FONT_LARGE = 33
        UI_FONT_MEDIUM = 34
        UI_FONT_SMALL = 35
        UI_FONT_VERY_SMALL = 36
    End Enum

    ''' <summary>
    ''' The identifiers are neither contiguous nor in numeric order, so members have to be matched
    ''' by name or exact value, not by range or position.
    ''' </summary>
    Public Enum BENTLEY_PRODUCT_ID As Integer
        ''' <summary>
        ''' NULL is the only negative member; every other identifier is a positive integer.
        ''' </summary>
        NULL = -1
        PRINOTEC_2D = 3162
        PRINOTEC_2D_ADVANCED = 3163
        PRINOTEC_2D_ULTIMATE = 3164
        PRINOTEC_3D = 3165
        PRINOTEC_3D_ADVANCED = 3166
        PRINOTEC_3D_ULTIMATE = 3167
        PRINOTEC_MONOPILE_DESIGNER = 2840
        PRINOTEC_2D_OUTPUT_VIEWER = 3065
        PRINOTEC_3D_OUTPUT_VIEWER = 3064
        SVDESIGNER = 3179
        PRINOTEC_2D_LE = 3169
        PRINOTEC_3D_LE = 3170
        GEOTECHNICAL_SELECT = 2909
    End Enum
End Class
