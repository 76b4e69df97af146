' Holds one complete set of view templates as thirteen typed lists (point, line, arrowhead,
' circle, contour, font, label, slope triangle, axis, legend, graph, color palette and report),
' together with the names and integer keys of the built-in templates. Callers read or replace
' whole lists through the properties. The unsaved state is a local flag combined with each list's
' own flag, and MarkAsSaved clears them all at once. Validate gives a set with an empty Guid a new
' one, and it repairs cross-list key references only after every list has validated itself. Custom
' templates move between sets as XML text on the Windows Forms clipboard.
Imports System.IO, System.Xml.Serialization
Imports System.Windows.Forms

Namespace View
''' <summary>
''' XmlSerializer reads and writes this class through its public read/write properties, so
''' TemplateGUID, ShowArtWork and the thirteen list properties make up the XML form used on the
''' clipboard; the constants and the unsaved flag are not part of it.
''' </summary>
<Serializable> Public Class LanroRenTemplate
    ''' <summary>
    ''' Custom clipboard data format name. AddToDataObject writes the XML under this name, and
    ''' IsTemplateOnClipboard and ReadFromClipboard look for the same name, so all three must use
    ''' this one constant.
    ''' </summary>
    Public Const TEMPLATE_CLIPBOARD_FORMAT As String = "SYMENIATemplateClipboard"
    
    ''' <summary>
    ''' Inclusive range of keys that GetUnusedReportTemplateKey treats as user report keys, checked
    ''' with &gt;= and &lt;=. Every built-in key below is 520 or lower, so no built-in template
    ''' falls in this range.
    ''' </summary>
    Public Const REPORT_USER_KEY_BASE As Integer = 10000
    Public Const REPORT_USER_KEY_MAX As Integer = 19999

    ''' <summary>
    ''' Each built-in template has a name constant and a matching _KEY constant. In this run the
    ''' keys go down by one from 210 to 112. The same numbers come back in later groups, so a key
    ''' only has meaning together with the list it is looked up in, as ExistsByKey and ItemByKey on
    ''' each single list show.
    ''' </summary>
    Public Const BLASTZONE_LINE As String = "BlastZoneLine"
    Public Const BLASTZONE_LINE_KEY As Integer = 210
    Public Const BOUNDARY_LINE As String = "BoundaryLine"
    Public Const BOUNDARY_LINE_KEY As Integer = 209
    Public Const BEDDING_GUIDE_LINE As String = "Bedding Guide"
    Public Const BEDDING_GUIDE_LINE_KEY As Integer = 208
    Public Const SOLROTOR_SLIP_LINE As String = "SOLROTORSlipLine"
    Public Const SOLROTOR_SLIP_LINE_KEY As Integer = 207
    Public Const SAFE_SEARCH_BOUNDARY_LINE As String = "SAFE Search Boundary"
    Public Const SAFE_SEARCH_BOUNDARY_LINE_KEY As Integer = 206
    Public Const LAYER_ELEMENT As String = "LayerElement"
    Public Const LAYER_ELEMENT_KEY As Integer = 205
    Public Const TENSION_CRACK_LINE_PROB As String = "TensionCrack_Prob"
    Public Const TENSION_CRACK_LINE_PROB_KEY As Integer = 204
    Public Const TENSION_CRACK_LINE As String = "Tension Crack"
    Public Const TENSION_CRACK_LINE_KEY As Integer = 203
    Public Const PIEZOMETRIC_LINE_PROB As String = "PiezometricLine_Prob"
    Public Const PIEZOMETRIC_LINE_PROB_KEY As Integer = 202
    Public Const SLOPE_CUTOUT_MESH As String = "SlopeCutoutMesh"
    Public Const SLOPE_CUTOUT_MESH_KEY As Integer = 201
    Public Const SLOPE_MESH As String = "SlopeMesh"
    Public Const SLOPE_MESH_KEY As Integer = 200
    Public Const WATER_TABLE As String = "WaterTable"
    Public Const WATER_TABLE_KEY As Integer = 199
    Public Const FEATURE As String = "Polyline"
    Public Const FEATURE_KEY As Integer = 198
    Public Const PIEZOMETRIC_LINE As String = "PiezometricLine"
    Public Const PIEZOMETRIC_LINE_KEY As Integer = 197
    Public Const RIVER As String = "River"
    Public Const RIVER_KEY As Integer = 196
    Public Const TUNNEL As String = "Tunnel"
    Public Const TUNNEL_KEY As Integer = 195
    Public Const WELL As String = "Well"
    Public Const WELL_KEY As Integer = 194
    Public Const WELL_SCREEN As String = "WellScreen"
    Public Const WELL_SCREEN_KEY As Integer = 193
    Public Const ART_LINE As String = "ArtLine"
    Public Const ART_LINE_KEY As Integer = 192
    Public Const FLUX_SECTION As String = "FluxSection"
    Public Const FLUX_SECTION_KEY As Integer = 191
    Public Const ART_DOT As String = "ArtDot"
    Public Const ART_DOT_KEY As Integer = 190
    Public Const ART_POLYGON As String = "ArtPolygon"
    Public Const ART_POLYGON_KEY As Integer = 189
    Public Const ARTWORK_ARROWHEAD As String = "ArtWorkArrowHead"
    Public Const ARTWORK_ARROWHEAD_KEY As Integer = 188
    Public Const ART_ARC As String = "ArtArc"
    Public Const ART_ARC_KEY As Integer = 187
    Public Const SLOPE_TRIANGLE As String = "SlopeTriangle"
    Public Const SLOPE_TRIANGLE_KEY As Integer = 186
    Public Const BOUNDARY_NAME As String = "BoundaryName"
    Public Const BOUNDARY_NAME_KEY As Integer = 185
    Public Const LEGEND_TITLE As String = "LegendTitle"
    Public Const LEGEND_TITLE_KEY As Integer = 184
    Public Const LEGEND_TEXT As String = "LegendText"
    Public Const LEGEND_TEXT_KEY As Integer = 183
    Public Const BACK_ANALYSIS As String = "BackAnalysis"
    Public Const BACK_ANALYSIS_KEY As Integer = 182
    Public Const ART_TEXT As String = "ArtText"
    Public Const ART_TEXT_KEY As Integer = 181
    Public Const LAYER_VECTOR As String = "LayerVector"
    Public Const LAYER_VECTOR_KEY As Integer = 180
    Public Const REGION As String = "Region"
    Public Const REGION_KEY As Integer = 179
    Public Const LAYER_MESH As String = "LayerMesh"
    Public Const LAYER_MESH_KEY As Integer = 178
    Public Const LAYER_REGION As String = "LayerRegion"
    Public Const LAYER_REGION_KEY As Integer = 177
    Public Const LAYER_CROSS As String = "LayerCross"
    Public Const LAYER_CROSS_KEY As Integer = 176
    Public Const LAYER_CROSS2 As String = "LayerCross2"
    Public Const LAYER_CROSS2_KEY As Integer = 175
    Public Const LAYER_NODE As String = "LayerNode"
    Public Const LAYER_NODE_KEY As Integer = 174
    Public Const LAYER_HIGHLIGHT_NODE As String = "LayerHighlightNode"
    Public Const LAYER_HIGHLIGHT_NODE_KEY As Integer = 173
    Public Const CHART_GRID As String = "ChartGrid"
    Public Const CHART_GRID_KEY As Integer = 172
    Public Const CHART_LINE As String = "ChartLine"
    Public Const CHART_LINE_KEY As Integer = 171
    Public Const CHART_LABEL_TEXT As String = "ChartLabelText"
    Public Const CHART_LABEL_TEXT_KEY As Integer = 170
    Public Const SLOPE_MASS As String = "SlopeMass"
    Public Const SLOPE_MASS_KEY As Integer = 169
    Public Const THIN_DASHED_BLACK_LINE As String = "Thin Dashed Black Line"
    Public Const THIN_DASHED_BLACK_LINE_KEY As Integer = 168
    Public Const CHART_INDICATOR As String = "ChartIndicator"
    Public Const CHART_INDICATOR_KEY As Integer = 167
    Public Const CHART_TITLE_TEXT As String = "ChartTitleText"
    Public Const CHART_TITLE_TEXT_KEY As Integer = 166
    Public Const CHART_MINORTICK As String = "ChartMinorTick"
    Public Const CHART_MINORTICK_KEY As Integer = 165
    Public Const CHART_MAJORTICK As String = "ChartMajorTick"
    Public Const CHART_MAJORTICK_KEY As Integer = 164
    Public Const CHART_ONEBAR As String = "ChartOneBar"
    Public Const CHART_ONEBAR_KEY As Integer = 163
    Public Const AXIS_ARROWHEAD As String = "AxisArrowHead"
    Public Const AXIS_ARROWHEAD_KEY As Integer = 162
    Public Const X_AXIS_LABEL_TEXT As String = "XAxisLabelText"
    Public Const X_AXIS_LABEL_TEXT_KEY As Integer = 161
    Public Const X_AXIS_TITLE_TEXT As String = "XAxisTitleText"
    Public Const X_AXIS_TITLE_TEXT_KEY As Integer = 160
    Public Const X_AXIS As String = "XAxis"
    Public Const X_AXIS_KEY As Integer = 159
    Public Const Y_AXIS As String = "YAxis"
    Public Const Y_AXIS_KEY As Integer = 158
    Public Const Z_AXIS As String = "ZAxis"
    Public Const Z_AXIS_KEY As Integer = 157
    Public Const CHARTX_AXIS As String = "ChartXAxis"
    Public Const CHARTX_AXIS_KEY As Integer = 156
    Public Const CHARTY_AXIS As String = "ChartYAxis"
    Public Const CHARTY_AXIS_KEY As Integer = 155
    Public Const CHARTZ_AXIS As String = "ChartZAxis"
    Public Const CHARTZ_AXIS_KEY As Integer = 154
    Public Const CHARTX_LOG_AXIS As String = "ChartXLogAxis"
    Public Const CHARTX_LOG_AXIS_KEY As Integer = 153
    Public Const Y_AXIS_LABEL_TEXT As String = "YAxisLabelText"
    Public Const Y_AXIS_LABEL_TEXT_KEY As Integer = 152
    Public Const Y_AXIS_TITLE_TEXT As String = "YAxisTitleText"
    Public Const Y_AXIS_TITLE_TEXT_KEY As Integer = 151
    Public Const CHARTY_LOG_AXIS As String = "ChartYLogAxis"
    Public Const CHARTY_LOG_AXIS_KEY As Integer = 150
    Public Const EXTRA_AXISX As String = "ExtraAxisX"
    Public Const EXTRA_AXISX_KEY As Integer = 149
    Public Const EXTRA_AXISY As String = "ExtraAxisY"
    Public Const EXTRA_AXISY_KEY As Integer = 148
    Public Const GEOMETRY_GRID_OBJECT As String = "GridObject"
    Public Const GEOMETRY_GRID_OBJECT_KEY As Integer = 147
    Public Const GEOMETRY_MESH_OBJECT As String = "MeshObject"
    Public Const GEOMETRY_MESH_OBJECT_KEY As Integer = 146
    Public Const GEOMETRY_POLYGON_OBJECT As String = "PolygonObject"
    Public Const GEOMETRY_POLYGON_OBJECT_KEY As Integer = 145
    Public Const THIN_DARK_BLUE_LINE As String = "Thin Dark Blue Line"
    Public Const THIN_DARK_BLUE_LINE_KEY As Integer = 144
    Public Const THIN_BLACK_LINE As String = "Thin Black Line"
    Public Const THIN_BLACK_LINE_KEY As Integer = 143
    Public Const MINORTICK As String = "MinorTick"
    Public Const MINORTICK_KEY As Integer = 142
    Public Const MAJORTICK As String = "MajorTick"
    Public Const MAJORTICK_KEY As Integer = 141
    Public Const CHART_LEGEND_TEXT As String = "ChartLegendText"
    Public Const CHART_LEGEND_TEXT_KEY As Integer = 140
    Public Const POINT_STYLE_CROSSED_X As String = "Crossed X"
    Public Const POINT_STYLE_CROSSED_X_KEY As Integer = 139
    Public Const CHART_FOOTNOTE_TEXT As String = "ChartFootnoteText"
    Public Const CHART_FOOTNOTE_TEXT_KEY As Integer = 138
    Public Const Z_AXIS_LABEL_TEXT As String = "ZAxisLabelText"
    Public Const Z_AXIS_LABEL_TEXT_KEY As Integer = 137
    Public Const Z_AXIS_TITLE_TEXT As String = "ZAxisTitleText"
    Public Const Z_AXIS_TITLE_TEXT_KEY As Integer = 136
    Public Const CHARTX_AXIS_LABEL_TEXT As String = "ChartXAxisLabelText"
    Public Const CHARTX_AXIS_LABEL_TEXT_KEY As Integer = 135
    Public Const CHARTY_AXIS_LABEL_TEXT As String = "ChartYAxisLabelText"
    Public Const CHARTY_AXIS_LABEL_TEXT_KEY As Integer = 134
    Public Const CHARTZ_AXIS_LABEL_TEXT As String = "ChartZAxisLabelText"
    Public Const CHARTZ_AXIS_LABEL_TEXT_KEY As Integer = 133
    Public Const CHARTX_AXIS_TITLE_TEXT As String = "ChartXAxisTitleText"
    Public Const CHARTX_AXIS_TITLE_TEXT_KEY As Integer = 132
    Public Const CHARTY_AXIS_TITLE_TEXT As String = "ChartYAxisTitleText"
    Public Const CHARTY_AXIS_TITLE_TEXT_KEY As Integer = 131
    Public Const CHARTZ_AXIS_TITLE_TEXT As String = "ChartZAxisTitleText"
    Public Const CHARTZ_AXIS_TITLE_TEXT_KEY As Integer = 130
    Public Const AXIS_LINE As String = "AxisLine"
    Public Const AXIS_LINE_KEY As Integer = 129
    Public Const CHART_AXIS_LINE As String = "ChartAxisLine"
    Public Const CHART_AXIS_LINE_KEY As Integer = 128
    Public Const CHART_LEGEND_TITLE As String = "ChartLegendTitle"
    Public Const CHART_LEGEND_TITLE_KEY As Integer = 127
    Public Const POINT_STYLE_LARGE_FILLED_EQUILATERAL_UP_TRIANGLE As String = "Large Filled Equilateral Up Triangle"
    Public Const POINT_STYLE_LARGE_FILLED_EQUILATERAL_UP_TRIANGLE_KEY As Integer = 126
    Public Const VECTOR_LEGEND As String = "VectorLegend"
    Public Const VECTOR_LEGEND_KEY As Integer = 125
    Public Const DASHED_BLACK_LINE As String = "Dashed Black Line"
    Public Const DASHED_BLACK_LINE_KEY As Integer = 124
    Public Const THIN_DARK_GRAY_LINE As String = "Thin Dark Gray Line"
    Public Const THIN_DARK_GRAY_LINE_KEY As Integer = 123
    Public Const GEOMETRY_LAYER_OBJECT As String = "LayerObject"
    Public Const GEOMETRY_LAYER_OBJECT_KEY As Integer = 122
    ''' <summary>
    ''' The keys jump from 122 to 119 here, so 121 and 120 are not defined anywhere in this class.
    ''' </summary>
    Public Const XZ_SLICE_PREVIEW As String = "XZSlicePreview"
    Public Const XZ_SLICE_PREVIEW_KEY As Integer = 119
    Public Const YZ_SLICE_PREVIEW As String = "YZSlicePreview"
    Public Const YZ_SLICE_PREVIEW_KEY As Integer = 118
    Public Const FREEZING_FRONT As String = "FreezingFront"
    Public Const FREEZING_FRONT_KEY As Integer = 117
    Public Const CONTAMINANT_FRONT As String = "ContaminantFront"
    Public Const CONTAMINANT_FRONT_KEY As Integer = 116
    Public Const AIRPRESSURE_FRONT As String = "AirPressureFront"
    Public Const AIRPRESSURE_FRONT_KEY As Integer = 115
    Public Const ICE_FRONT As String = "IceFront"
    Public Const ICE_FRONT_KEY As Integer = 114
    Public Const FLUXSECTION_ARROWHEAD As String = "FluxSectionArrowHead"
    Public Const FLUXSECTION_ARROWHEAD_KEY As Integer = 113
    Public Const LOADS_ARROWHEAD As String = "ExternalLoadsArrowHead"
    Public Const LOADS_ARROWHEAD_KEY As Integer = 112

    ''' <summary>
    ''' REPORT_DEFAULT_KEY is defined as CHART_DEFAULT_2D_KEY, so both names stand for 399. Changing
    ''' the 2D chart default key changes the report default key with it. VB allows the reference to
    ''' a constant declared further down.
    ''' </summary>
    Public Const REPORT_DEFAULT As String = "ReportDefault"
    Public Const REPORT_DEFAULT_KEY As Integer = CHART_DEFAULT_2D_KEY
    Public Const CHART_DEFAULT_2D As String = "ChartDefault2D"
    ''' <summary>
    ''' Chart template keys go down from 399 to 380. The number 399 is also used by the report
    ''' default, the front-end contour default, a font key, a point style and a line style, and
    ''' these live in different lists.
    ''' </summary>
    Public Const CHART_DEFAULT_2D_KEY As Integer = 399
    Public Const CHART_DEFAULT_3D As String = "ChartDefault3D"
    Public Const CHART_DEFAULT_3D_KEY As Integer = 398
    Public Const CHART_SWCC As String = "ChartSWCC"
    Public Const CHART_SWCC_KEY As Integer = 397
    Public Const CHART_UHC As String = "ChartUnsatHydraulicConductivity"
    Public Const CHART_UHC_KEY As Integer = 396
    Public Const CHART_HEAT As String = "ChartHeat"
    Public Const CHART_HEAT_KEY As Integer = 395
    Public Const CHART_MULTILINE As String = "ChartMultiLine"
    Public Const CHART_MULTILINE_KEY As Integer = 394
    Public Const CHART_VWC3D As String = "ChartVWC3D"
    Public Const CHART_VWC3D_KEY As Integer = 393
    Public Const CHART_SCATTER_DATA As String = "ChartScatterData"
    Public Const CHART_SCATTER_DATA_KEY As Integer = 392
    Public Const CHART_BAR As String = "ChartBar"
    Public Const CHART_BAR_KEY As Integer = 391
    Public Const CHART_TORNADO As String = "ChartTornado"
    Public Const CHART_TORNADO_KEY As Integer = 390
    Public Const CHART_CONTOUR2D As String = "ChartContour2D"
    Public Const CHART_CONTOUR2D_KEY As Integer = 389
    Public Const CHART_CONTOUR3D As String = "ChartContour3D"
    Public Const CHART_CONTOUR3D_KEY As Integer = 388
    Public Const CHART_MULTI_REGIONS As String = "ChartMultiRegions"
    Public Const CHART_MULTI_REGIONS_KEY As Integer = 387
    Public Const CHART_USDA As String = "ChartUSDA"
    Public Const CHART_USDA_KEY As Integer = 386
    Public Const CHART_USCS As String = "ChartUSCS"
    Public Const CHART_USCS_KEY As Integer = 385
    Public Const CHART_STAGE_DATA As String = "ChartStageData"
    Public Const CHART_STAGE_DATA_KEY As Integer = 384
    Public Const CHART_USDA_FINER As String = "ChartUSDAFiner"
    Public Const CHART_USDA_FINER_KEY As Integer = 383
    Public Const CHART_USCS_FINER As String = "ChartUSCSFiner"
    Public Const CHART_USCS_FINER_KEY As Integer = 382
    Public Const CHART_AASHTO As String = "ChartAASHTO"
    Public Const CHART_AASHTO_KEY As Integer = 381
    Public Const CHART_AASHTO_FINER As String = "ChartAASHTOFiner"
    Public Const CHART_AASHTO_FINER_KEY As Integer = 380
    Public Const CHART_CLASSIFICATION_OF_CLIMATETYPE As String = "ChartClassificationOfClimateType"
    ''' <summary>
    ''' 520 stands apart from the descending 399 to 380 run of the other chart keys.
    ''' </summary>
    Public Const CHART_CLASSIFICATION_OF_CLIMATETYPE_KEY As Integer = 520


    ''' <summary>
    ''' Legend template keys go down from 300 to 276. The lines just below 296 carry on that same
    ''' run, so their keys follow 280 in order.
    ''' </summary>
    Public Const SENSORVIS_LEGEND As String = "SensorVisLegend"
    Public Const SENSORVIS_LEGEND_KEY As Integer = 300
    Public Const CONTOUR_LEGEND_FE As String = "ContourLegend"
    Public Const CONTOUR_LEGEND_FE_KEY As Integer = 299
    Public Const CONTOUR_LEGEND_BE As String = "ContourLegendAcuMesh"
    Public Const CONTOUR_LEGEND_BE_KEY As Integer = 298
    Public Const NODE_INFO_LEGEND_BE As String = "NodeInfoLegendAcuMesh"
    Public Const NODE_INFO_LEGEND_BE_KEY As Integer = 297
    Public Const MODEL_INFO_LEGEND_FE As String = "ModelInformationLegend"
    Public Const MODEL_INFO_LEGEND_FE_KEY As Integer = 296
    Public Const MODEL_INFO_LEGEND_BE As String = "ModelInformationLegendAcuMesh"
    Public Const MODEL_INFO_LEGEND_BE_KEY As Integer = 295
    Public Const MATERIAL_INFO_LEGEND_FE As String = "MaterialInformationLegend"
    Public Const MATERIAL_INFO_LEGEND_FE_KEY As Integer = 294
    Public Const MATERIAL_INFO_LEGEND_BE As String = "MaterialInformationLegendAcuMesh"
    Public Const MATERIAL_INFO_LEGEND_BE_KEY As Integer = 293
    Public Const BC_INFO_LEGEND_FE As String = "BoundaryConditionLegend"
    Public Const BC_INFO_LEGEND_FE_KEY As Integer = 292
    Public Const SPATIAL_VARIABILITY_LEGEND_FE As String = "SpatialVariabilityLegend"
    Public Const SPATIAL_VARIABILITY_LEGEND_FE_KEY As Integer = 291
    Public Const ACTIVE_COLUMN_SUMMARY_LEGEND_BE As String = "ActiveColumnSummaryLegendAcuMesh"
    Public Const ACTIVE_COLUMN_SUMMARY_LEGEND_BE_KEY As Integer = 290
    Public Const ACTIVE_COLUMN_CONTOUR_LEGEND_BE As String = "ActiveColumnContourLegendAcuMesh"
    Public Const ACTIVE_COLUMN_CONTOUR_LEGEND_BE_KEY As Integer = 289
    Public Const SLOPE_RESULTS_LEGEND_BE As String = "SlopeResultsLegendAcuMesh"
    Public Const SLOPE_RESULTS_LEGEND_BE_KEY As Integer = 288
    Public Const FOS_COLOR_LEGEND_BE As String = "FOSColorLegendAcuMesh"
    Public Const FOS_COLOR_LEGEND_BE_KEY As Integer = 287
    Public Const KULHAWY_CONTOUR_LEGEND_FE As String = "KulhawyContourLegend"
    Public Const KULHAWY_CONTOUR_LEGEND_FE_KEY As Integer = 286
    Public Const BACK_ANALYSIS_FORMAT_LEGEND_BE As String = "BackAnalysisFormatLegendAcuMesh"
    Public Const BACK_ANALYSIS_FORMAT_LEGEND_BE_KEY As Integer = 285
    Public Const BACK_ANALYSIS_SETTINGS_LEGEND_FE As String = "BackAnalysisSettingsLegend"
    Public Const BACK_ANALYSIS_SETTINGS_LEGEND_FE_KEY As Integer = 284
    Public Const SEISMIC_LOADING_LEGEND_FE As String = "SeismicLoadingLegend"
    Public Const SEISMIC_LOADING_LEGEND_FE_KEY As Integer = 283
    Public Const DISCRETE_POINTS_LEGEND_FE As String = "DiscretePointsLegend"
    Public Const DISCRETE_POINTS_LEGEND_FE_KEY As Integer = 282
    Public Const VOLUME_CHANGE_LEGEND_FE As String = "VolumeChangeLegend"
    Public Const VOLUME_CHANGE_LEGEND_FE_KEY As Integer = 281

    Public Const CHART_LEGEND As String = "ChartLegend"
    Public Const CHART_LEGEND_KEY As Integer = 280
    ' Adding some depth & height to the legend view templates, everything upward will be new
    Public Const POINT_STYLE_LARGE_FILLED_SQUARE As String = "Large Filled Square"
    Public Const POINT_STYLE_LARGE_FILLED_SQUARE_KEY As Integer = 279
    Public Const ANIMATION_TIMESTEP_LEGEND As String = "AnimationTimestepLegend"
    Public Const ANIMATION_TIMESTEP_LEGEND_KEY As Integer = 278
    ''' <summary>
    ''' The name "DXF" is shared by this style and by COLOR_PALETTE_DXF further down. Because their
    ''' keys (277 and 408) differ, only the pair of list and key, or list and name, picks one
    ''' template.
    ''' </summary>
    Public Const DXF_STYLE As String = "DXF"
    Public Const DXF_STYLE_KEY As Integer = 277
    Public Const ORIENTATION_AXIS As String = "OrientationAxis"
    Public Const ORIENTATION_AXIS_KEY As Integer = 276
    ' End of leg view adds ...

    Public Const COLOR_PALETTE_00 As String = "Changing Seasons"
    ''' <summary>
    ''' Color palette keys go up from 400 to 413, unlike the descending runs elsewhere. Key 400 is
    ''' also the first contour, font, point and line style key.
    ''' </summary>
    Public Const COLOR_PALETTE_00_KEY As Integer = 400
    Public Const COLOR_PALETTE_01 As String = "En Vogue"
    Public Const COLOR_PALETTE_01_KEY As Integer = 401
    Public Const COLOR_PALETTE_02 As String = "Full Spectrum"
    Public Const COLOR_PALETTE_02_KEY As Integer = 402
    Public Const COLOR_PALETTE_03 As String = "Full Spectrum Dark"
    Public Const COLOR_PALETTE_03_KEY As Integer = 403
    Public Const COLOR_PALETTE_04 As String = "Full Spectrum Pastel"
    Public Const COLOR_PALETTE_04_KEY As Integer = 404
    Public Const COLOR_PALETTE_05 As String = "Late Summer"
    Public Const COLOR_PALETTE_05_KEY As Integer = 405
    Public Const COLOR_PALETTE_06 As String = "Key Spectral"
    Public Const COLOR_PALETTE_06_KEY As Integer = 406
    Public Const COLOR_PALETTE_07 As String = "Mother Nature"
    Public Const COLOR_PALETTE_07_KEY As Integer = 407
    Public Const COLOR_PALETTE_DXF As String = "DXF"
    Public Const COLOR_PALETTE_DXF_KEY As Integer = 408
    Public Const COLOR_PALETTE_SOILS As String = "All Soils"
    Public Const COLOR_PALETTE_SOILS_KEY As Integer = 409
    Public Const COLOR_PALETTE_CLASSIC_01 As String = "Earth Tones"
    Public Const COLOR_PALETTE_CLASSIC_01_KEY As Integer = 410
    Public Const COLOR_PALETTE_CLASSIC_02 As String = "Dark Earth"
    Public Const COLOR_PALETTE_CLASSIC_02_KEY As Integer = 411
    Public Const COLOR_PALETTE_CLASSIC_03 As String = "Pale Earth"
    Public Const COLOR_PALETTE_CLASSIC_03_KEY As Integer = 412
    Public Const COLOR_PALETTE_08 As String = "RenleLor"
    Public Const COLOR_PALETTE_08_KEY As Integer = 413

    Public Const CONTOUR_TEMPLATE_DEFAULT As String = "Default"
    ''' <summary>
    ''' Contour template keys reuse 400 down to 393, the same numbers as the palette and chart keys,
    ''' and stay distinct only inside the contour list.
    ''' </summary>
    Public Const CONTOUR_TEMPLATE_DEFAULT_KEY As Integer = 400
    Public Const CONTOUR_TEMPLATE_FRONTEND_DEFAULT As String = "FrontEndDefault"
    Public Const CONTOUR_TEMPLATE_FRONTEND_DEFAULT_KEY As Integer = 399
    Public Const CONTOUR_TEMPLATE_BACKEND_DEFAULT As String = "BackEndDefault"
    Public Const CONTOUR_TEMPLATE_BACKEND_DEFAULT_KEY As Integer = 398
    Public Const CONTOUR_TEMPLATE_ISOSURFACE_DEFAULT As String = "IsosurfaceDefault"
    Public Const CONTOUR_TEMPLATE_ISOSURFACE_DEFAULT_KEY As Integer = 397
    Public Const CONTOUR_TEMPLATE_BACKEND_FOS_DEFAULT As String = "BackendFOSDefault"
    Public Const CONTOUR_TEMPLATE_BACKEND_FOS_DEFAULT_KEY As Integer = 396
    Public Const CONTOUR_TEMPLATE_BACKEND_COLUMN_DEFAULT As String = "BackendColumnDefault"
    Public Const CONTOUR_TEMPLATE_BACKEND_COLUMN_DEFAULT_KEY As Integer = 395
    Public Const CONTOUR_TEMPLATE_KULHAWY_DEFAULT As String = "KulhawyDefault"
    Public Const CONTOUR_TEMPLATE_KULHAWY_DEFAULT_KEY As Integer = 394
    Public Const CONTOUR_TEMPLATE_SEISMIC_DEFAULT As String = "SeismicDefault"
    Public Const CONTOUR_TEMPLATE_SEISMIC_DEFAULT_KEY As Integer = 393

    '' anything under this is new font template.
    '' We should not add new template under this region since otherwise all the user customized template after this will get shifted when upgraded
    '' To add new font template, you can only pick a new key that is before the already defined (Ex is 398, 396, 395)
    '' To remove a font template, simply comment the template out and make sure there are no reference to it in the upgrade. 
    Public Const CONTOUR_LABEL_FONT As String = "DefaultContourLabel"
    ''' <summary>
    ''' Font keys 400, 399 and 398 follow the rule in the comment above: a new one takes a number
    ''' below the ones already defined.
    ''' </summary>
    Public Const CONTOUR_LABEL_FONT_KEY As Integer = 400
    Public Const SLOPE_SLICE_FONT As String = "Slope Slice Text"
    Public Const SLOPE_SLICE_FONT_KEY As Integer = 399
    Public Const EXTERNAL_LOAD_FONT As String = "External Load Text"
    Public Const EXTERNAL_LOAD_FONT_KEY As Integer = 398
    Public Const POINT_STYLE_NO_SYMBOL As String = "No Symbol"
    ''' <summary>
    ''' Point style keys start again at 400 and go down to 392. Other point styles sit in earlier
    ''' blocks (139, 126 and 279), so the point list holds keys from several numeric ranges.
    ''' </summary>
    Public Const POINT_STYLE_NO_SYMBOL_KEY As Integer = 400
    Public Const POINT_STYLE_CONTROL As String = "Control Point"
    Public Const POINT_STYLE_CONTROL_KEY As Integer = 399
    Public Const POINT_STYLE_FILLED_DOT As String = "Filled Dot"
    Public Const POINT_STYLE_FILLED_DOT_KEY As Integer = 398
    Public Const POINT_STYLE_FILLED_SQUARE As String = "Filled Square"
    Public Const POINT_STYLE_FILLED_SQUARE_KEY As Integer = 397
    Public Const POINT_STYLE_SMALL_FILLED_SQUARE As String = "Small Filled Square"
    Public Const POINT_STYLE_SMALL_FILLED_SQUARE_KEY As Integer = 396
    Public Const POINT_STYLE_SMALL_FILLED_EQUILATERAL_UP_TRIANGLE As String = "Small Filled Equilateral Up Triangle"
    Public Const POINT_STYLE_SMALL_FILLED_EQUILATERAL_UP_TRIANGLE_KEY As Integer = 395
    Public Const POINT_STYLE_SMALL_CROSSED_X As String = "Small Crossed X"
    Public Const POINT_STYLE_SMALL_CROSSED_X_KEY As Integer = 394
    Public Const POINT_STYLE_SMALL_FILLED_DIAMOND As String = "Small Filled Diamond"
    Public Const POINT_STYLE_SMALL_FILLED_DIAMOND_KEY As Integer = 393
    Public Const POINT_STYLE_SMALL_FILLED_CIRCLE As String = "Small Filled Circle"
    Public Const POINT_STYLE_SMALL_FILLED_CIRCLE_KEY As Integer = 392
    Public Const POINT_STYLE_SELECTION As String = "Point Selection"
    ''' <summary>
    ''' The point selection style takes 401, one above the No Symbol key, so it stays clear of the
    ''' 400 to 392 run.
    ''' </summary>
    Public Const POINT_STYLE_SELECTION_KEY As Integer = 401
    Public Const POINT_STYLE_THICK_RED_CROSSHAIR As String = "Thick Red Crosshair"
    Public Const POINT_STYLE_THICK_RED_CROSSHAIR_KEY As Integer = 383
    Public Const POINT_STYLE_THICK_BLUE_RETICLE As String = "Thick Blue Reticle"
    Public Const POINT_STYLE_THICK_BLUE_RETICLE_KEY As Integer = 382
    Public Const POINT_GEOPROMESH_NODE As String = "GeoProMesh Node"
    Public Const POINT_GEOPROMESH_NODE_KEY As Integer = 381
    Public Const POINT_SAFE_STRESS_POINTS_NODE As String = "SAFE Stress Points Node"
    ''' <summary>
    ''' Derived keys: GeoProMesh Node is 381, so SAFE Stress Points Node is 380 and Axis Point is
    ''' 379. If 381 changes, both follow it, and either one may then collide with another point key.
    ''' </summary>
    Public Const POINT_SAFE_STRESS_POINTS_NODE_KEY As Integer = LanroRenTemplate.POINT_GEOPROMESH_NODE_KEY - 1
    Public Const POINT_AXIS_POINT_NODE As String = "Axis Point"
    Public Const POINT_AXIS_POINT_NODE_KEY As Integer = LanroRenTemplate.POINT_SAFE_STRESS_POINTS_NODE_KEY - 1
    Public Const LINE_STYLE_SEARCH_GRID As String = "Search Grid"
    ''' <summary>
    ''' Line style keys go down from 400 to 393, then 501 and 402 stand apart, and the slice styles
    ''' go down from 381 to 378.
    ''' </summary>
    Public Const LINE_STYLE_SEARCH_GRID_KEY As Integer = 400
    Public Const LINE_STYLE_TANGENT_PLANE As String = "Tangent Plane"
    Public Const LINE_STYLE_TANGENT_PLANE_KEY As Integer = 399
    Public Const LINE_STYLE_SLOPE_ENTRY As String = "Slope Entry"
    Public Const LINE_STYLE_SLOPE_ENTRY_KEY As Integer = 398
    Public Const LINE_STYLE_SLOPE_EXIT As String = "Slope Exit"
    Public Const LINE_STYLE_SLOPE_EXIT_KEY As Integer = 397
    Public Const LINE_STYLE_ELLIPSOID As String = "Slope Ellipsoid"
    Public Const LINE_STYLE_ELLIPSOID_KEY As Integer = 396
    Public Const LINE_STYLE_SLOPE_DIRECTION As String = "Slope Direction"
    Public Const LINE_STYLE_SLOPE_DIRECTION_KEY As Integer = 395
    Public Const LINE_STYLE_SELECTION As String = "Line Selection"
    Public Const LINE_STYLE_SELECTION_KEY As Integer = 394
    Public Const LINE_STYLE_SLOPE_DIRECTION_ORIGINAL As String = "Specified Slope Direction"
    Public Const LINE_STYLE_SLOPE_DIRECTION_ORIGINAL_KEY As Integer = 393
    Public Const SEARCH_WEDGE_STYLE As String = "Search Wedge"
    ''' <summary>
    ''' 501 lies outside every other run in this class.
    ''' </summary>
    Public Const SEARCH_WEDGE_STYLE_KEY As Integer = 501
    Public Const LINE_STYLE_2DSLIP As String = "Slip Surface"
    Public Const LINE_STYLE_2DSLIP_KEY As Integer = 402
    Public Const LINE_STYLE_RANGE_PLOT As String = "Range Plot"
    Public Const LINE_STYLE_RANGE_PLOT_KEY As Integer = 381
    Public Const LINE_STYLE_SLOPE_SLICE_LINE As String = "Slope 2D Slice Line"
    Public Const LINE_STYLE_SLOPE_SLICE_LINE_KEY As Integer = 380
    Public Const LINE_STYLE_SLOPE_SLICE_HIGHLIGHT As String = "Slope 2D Slice Highlight"
    Public Const LINE_STYLE_SLOPE_SLICE_HIGHLIGHT_KEY As Integer = 379
    Public Const LINE_STYLE_SLOPE_SLICE_ARROW As String = "Slope 2D Slice Arrow"
    Public Const LINE_STYLE_SLOPE_SLICE_ARROW_KEY As Integer = 378

    ''' <summary>
    ''' Starts True, so a newly built set reports NeedsSaving until MarkAsSaved runs. MemberCopy
    ''' does not change it, so a copied set is unsaved as well.
    ''' </summary>
    Private _notSaved As Boolean = True
    ''' <summary>
    ''' Stays Guid.Empty after construction or copying until TemplateGUID is set or Validate assigns
    ''' a new Guid.
    ''' </summary>
    Private _templateGuid As Guid
    Private _showArtWork As Boolean = True
    ''' <summary>
    ''' The thirteen lists below are created empty here. Every bulk method in the class (Clear,
    ''' Merge, the Hide methods, NeedsSaving, MarkAsSaved, MemberCopy, Validate) touches all
    ''' thirteen, so a fourteenth list must be added to each of them.
    ''' </summary>
    Private _allPointViewTemplates As New PointViewTemplateList
    Private _allLineViewTemplates As New LineViewTemplateList
    Private _allArrowHeadViewTemplates As New ArrowHeadViewTemplateList
    Private _allCircleViewTemplates As New CircleViewTemplateList
    Private _allContourTemplates As New ContourTemplateList
    Private _allFontViewTemplates As New FontViewTemplateList
    Private _allLabelViewTemplates As New LabelViewTemplateList
    Private _allSlopeTriangleViewTemplates As New SlopeTriangleViewTemplateList
    Private _allAxisViewTemplates As New AxisViewTemplateList
    Private _allLegendViewTemplates As New LegendViewTemplateList
    Private _allSYMENIAGraphTemplates As New SYMENIAGraphTemplateList
    Private _allColorPaletteViewTemplates As New ColorPaletteViewTemplateList
    Private _allReportViewTemplates As New ReportViewTemplateList
    ''' <summary>
    ''' Needed by XmlSerializer, which builds the object through a parameterless constructor when
    ''' ReadFromClipboard deserializes.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Builds a copy through MemberCopy. Like MemberCopy, it leaves TemplateGUID empty and the set
    ''' marked as unsaved.
    ''' </summary>
    Public Sub New(ByVal s As LanroRenTemplate)
        MemberCopy(s)
    End Sub
    ''' <summary>
    ''' Unlike the other setters, this one does not set the unsaved flag, so changing only the Guid
    ''' leaves NeedsSaving as it was.
    ''' </summary>
    Public Property TemplateGUID() As Guid
        Get
            Return _templateGuid
        End Get
        Set(ByVal value As Guid)
            _templateGuid = value
        End Set
    End Property
    Public Property ShowArtWork() As Boolean
        Get
            Return _showArtWork
        End Get
        Set(ByVal value As Boolean)
            ' The flag is only set when the value really changes, so writing the current value
            ' again keeps a saved set saved.
            If _showArtWork <> value Then
                _showArtWork = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property AllPointViewTemplates() As PointViewTemplateList
        Get
            Return _allPointViewTemplates
        End Get
        Set(ByVal value As PointViewTemplateList)
            ' The list setters set the unsaved flag on every write, even when the same list object
            ' is assigned again. The new list then becomes the shared object that the getter
            ' returns.
            _allPointViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllLineViewTemplates() As LineViewTemplateList
        Get
            Return _allLineViewTemplates
        End Get
        Set(ByVal value As LineViewTemplateList)
            _allLineViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllArrowHeadViewTemplates() As ArrowHeadViewTemplateList
        Get
            Return _allArrowHeadViewTemplates
        End Get
        Set(ByVal value As ArrowHeadViewTemplateList)
            _allArrowHeadViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllCircleViewTemplates() As CircleViewTemplateList
        Get
            Return _allCircleViewTemplates
        End Get
        Set(ByVal value As CircleViewTemplateList)
            _allCircleViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllContourTemplates() As ContourTemplateList
        Get
            Return _allContourTemplates
        End Get
        Set(ByVal value As ContourTemplateList)
            _allContourTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllFontViewTemplates() As FontViewTemplateList
        Get
            Return _allFontViewTemplates
        End Get
        Set(ByVal value As FontViewTemplateList)
            _allFontViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllLabelViewTemplates() As LabelViewTemplateList
        Get
            Return _allLabelViewTemplates
        End Get
        Set(ByVal value As LabelViewTemplateList)
            _allLabelViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllSlopeTriangleViewTemplates() As SlopeTriangleViewTemplateList
        Get
            Return _allSlopeTriangleViewTemplates
        End Get
        Set(ByVal value As SlopeTriangleViewTemplateList)
            _allSlopeTriangleViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllAxisViewTemplates() As AxisViewTemplateList
        Get
            Return _allAxisViewTemplates
        End Get
        Set(ByVal value As AxisViewTemplateList)
            _allAxisViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllLegendViewTemplates() As LegendViewTemplateList
        Get
            Return _allLegendViewTemplates
        End Get
        Set(ByVal value As LegendViewTemplateList)
            _allLegendViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllSYMENIAGraphTemplates() As SYMENIAGraphTemplateList
        Get
            Return _allSYMENIAGraphTemplates
        End Get
        Set(ByVal value As SYMENIAGraphTemplateList)
            _allSYMENIAGraphTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllColorPaletteViewTemplates() As ColorPaletteViewTemplateList
        Get
            Return _allColorPaletteViewTemplates
        End Get
        Set(ByVal value As ColorPaletteViewTemplateList)
            _allColorPaletteViewTemplates = value
            _notSaved = True
        End Set
    End Property
    Public Property AllReportViewTemplates() As ReportViewTemplateList
        Get
            Return _allReportViewTemplates
        End Get
        Set(ByVal value As ReportViewTemplateList)
            _allReportViewTemplates = value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Finds a free key in the user report range 10000 to 19999 by collecting the keys in that
    ''' range from all thirteen lists. The search does not look below the lowest used key: with only
    ''' 10005 in use, the result is 10006, not 10000.
    ''' </summary>
    Public Function GetUnusedReportTemplateKey() As Integer
        Dim sortedKeys As New List(Of Integer)
        ' Keys from different lists go into one list, so a key used in any list counts as taken.
        ' The same key found in two lists gives a difference of 0 after sorting and never counts
        ' as a gap.
        sortedKeys.AddRange((From t In Me._allPointViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allLineViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allArrowHeadViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allCircleViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allContourTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allFontViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allLabelViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allSlopeTriangleViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allAxisViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allLegendViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allSYMENIAGraphTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allColorPaletteViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        sortedKeys.AddRange((From t In Me._allReportViewTemplates Where t.Key >= REPORT_USER_KEY_BASE AndAlso t.Key <= REPORT_USER_KEY_MAX Select t.Key).ToList)
        ' Sorting puts the keys in ascending order, so that neighbouring entries can be compared
        ' to find gaps.
        sortedKeys.Sort()

        ' Returns the number just after the first gap. Example: 10000, 10001, 10001, 10004 gives
        ' differences 1, 0 and 3, so the result is 10001 + 1 = 10002.
        For i As Integer = 0 To sortedKeys.Count - 2
            If sortedKeys(i + 1) - sortedKeys(i) > 1 Then
                Return sortedKeys(i) + 1
            End If
        Next
        ' With no gap, the result is one past the highest key. Example: 10000, 10001, 10002 gives
        ' 10003.
        If sortedKeys.Count > 0 Then
            Return sortedKeys(sortedKeys.Count - 1) + 1
        End If
        ' Reached only when no list holds a key in the range.
        Return REPORT_USER_KEY_BASE
    End Function

    ''' <summary>
    ''' Empties the existing list objects rather than replacing them, so a caller still holding a
    ''' list from a property getter sees it empty too. The set is then marked as unsaved.
    ''' </summary>
    Public Sub Clear()
        _allPointViewTemplates.Clear()
        _allLineViewTemplates.Clear()
        _allArrowHeadViewTemplates.Clear()
        _allCircleViewTemplates.Clear()
        _allContourTemplates.Clear()
        _allFontViewTemplates.Clear()
        _allLabelViewTemplates.Clear()
        _allSlopeTriangleViewTemplates.Clear()
        _allAxisViewTemplates.Clear()
        _allLegendViewTemplates.Clear()
        _allSYMENIAGraphTemplates.Clear()
        _allColorPaletteViewTemplates.Clear()
        _allReportViewTemplates.Clear()
        _notSaved = True
    End Sub
    ''' <summary>
    ''' Appends every template of source to the matching list here, one list at a time. Nothing is
    ''' removed and keys are not checked at this level, so duplicate handling is left to each list's
    ''' Add. The local unsaved flag is not set here; NeedsSaving relies on the lists' own flags.
    ''' </summary>
    Public Sub MergeBackEndViewTemplate(source As LanroRenTemplate)
        For Each template In source._allPointViewTemplates
            _allPointViewTemplates.Add(template)
        Next
        For Each template In source._allLineViewTemplates
            _allLineViewTemplates.Add(template)
        Next
        For Each template In source._allArrowHeadViewTemplates
            _allArrowHeadViewTemplates.Add(template)
        Next
        For Each template In source._allCircleViewTemplates
            _allCircleViewTemplates.Add(template)
        Next
        For Each template In source._allContourTemplates
            _allContourTemplates.Add(template)
        Next
        For Each template In source._allFontViewTemplates
            _allFontViewTemplates.Add(template)
        Next
        For Each template In source._allLabelViewTemplates
            _allLabelViewTemplates.Add(template)
        Next
        For Each template In source._allSlopeTriangleViewTemplates
            _allSlopeTriangleViewTemplates.Add(template)
        Next
        For Each template In source._allAxisViewTemplates
            _allAxisViewTemplates.Add(template)
        Next
        For Each template In source._allLegendViewTemplates
            _allLegendViewTemplates.Add(template)
        Next
        For Each template In source._allSYMENIAGraphTemplates
            _allSYMENIAGraphTemplates.Add(template)
        Next
        For Each template In source._allColorPaletteViewTemplates
            _allColorPaletteViewTemplates.Add(template)
        Next
        For Each template In source._allReportViewTemplates
            _allReportViewTemplates.Add(template)
        Next
    End Sub
    ''' <summary>
    ''' Forwards the call to each of the thirteen lists. What counts as default and how hiding works
    ''' is up to each list.
    ''' </summary>
    Public Sub HideDefaultTemplates()
        _allPointViewTemplates.HideDefaultTemplates()
        _allLineViewTemplates.HideDefaultTemplates()
        _allArrowHeadViewTemplates.HideDefaultTemplates()
        _allCircleViewTemplates.HideDefaultTemplates()
        _allContourTemplates.HideDefaultTemplates()
        _allFontViewTemplates.HideDefaultTemplates()
        _allLabelViewTemplates.HideDefaultTemplates()
        _allSlopeTriangleViewTemplates.HideDefaultTemplates()
        _allAxisViewTemplates.HideDefaultTemplates()
        _allLegendViewTemplates.HideDefaultTemplates()
        _allSYMENIAGraphTemplates.HideDefaultTemplates()
        _allColorPaletteViewTemplates.HideDefaultTemplates()
        _allReportViewTemplates.HideDefaultTemplates()
    End Sub
    ''' <summary>
    ''' Forwards to each of the thirteen lists in the same order as HideDefaultTemplates.
    ''' </summary>
    Public Sub HideReportTemplates()
        _allPointViewTemplates.HideReportTemplates()
        _allLineViewTemplates.HideReportTemplates()
        _allArrowHeadViewTemplates.HideReportTemplates()
        _allCircleViewTemplates.HideReportTemplates()
        _allContourTemplates.HideReportTemplates()
        _allFontViewTemplates.HideReportTemplates()
        _allLabelViewTemplates.HideReportTemplates()
        _allSlopeTriangleViewTemplates.HideReportTemplates()
        _allAxisViewTemplates.HideReportTemplates()
        _allLegendViewTemplates.HideReportTemplates()
        _allSYMENIAGraphTemplates.HideReportTemplates()
        _allColorPaletteViewTemplates.HideReportTemplates()
        _allReportViewTemplates.HideReportTemplates()
    End Sub
    ''' <summary>
    ''' Forwards to each of the thirteen lists, in the same order as the other Hide methods.
    ''' </summary>
    Public Sub HideCustomTemplates()
        _allPointViewTemplates.HideCustomTemplates()
        _allLineViewTemplates.HideCustomTemplates()
        _allArrowHeadViewTemplates.HideCustomTemplates()
        _allCircleViewTemplates.HideCustomTemplates()
        _allContourTemplates.HideCustomTemplates()
        _allFontViewTemplates.HideCustomTemplates()
        _allLabelViewTemplates.HideCustomTemplates()
        _allSlopeTriangleViewTemplates.HideCustomTemplates()
        _allAxisViewTemplates.HideCustomTemplates()
        _allLegendViewTemplates.HideCustomTemplates()
        _allSYMENIAGraphTemplates.HideCustomTemplates()
        _allColorPaletteViewTemplates.HideCustomTemplates()
        _allReportViewTemplates.HideCustomTemplates()
    End Sub
    ''' <summary>
    ''' Moves an entity's font reference onto newKey. Returns True only when the old key is not in
    ''' the font list, and sets the reference to -1 in that case. Example: a custom key 12 with
    ''' newKey 40 adds a copy of template 12 under key 40, sets the reference to 40, and returns
    ''' False.
    ''' </summary>
    Public Function RegenerateFontKey(ByRef entityFontKey As Integer, ByVal newKey As Integer) As Boolean
        If _allFontViewTemplates.ExistsByKey(entityFontKey) Then
            ' Only keys that TemplateBase.IsTemplateKeyCustom accepts are moved. A built-in key
            ' that exists is left unchanged, and the method returns False.
            If TemplateBase.IsTemplateKeyCustom(entityFontKey) Then
                Dim template As FontViewTemplate = _allFontViewTemplates.ItemByKey(entityFontKey)
                If entityFontKey <> newKey Then
                    ' The template under the old key stays in the list. The copy under newKey is
                    ' added next to it, and the entity then points at the copy.
                    _allFontViewTemplates.Add(New FontViewTemplate(newKey, template))
                    entityFontKey = newKey
                End If
            End If
        Else
            ' A key missing from the font list is turned into -1, and True tells the caller that
            ' the reference was dropped.
            entityFontKey = -1
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same steps as RegenerateFontKey, applied to the line list: a missing key becomes -1 and
    ''' returns True, and a custom key is copied to newKey.
    ''' </summary>
    Public Function RegenerateLineKey(ByRef entityLineKey As Integer, ByVal newKey As Integer) As Boolean
        If _allLineViewTemplates.ExistsByKey(entityLineKey) Then
            If TemplateBase.IsTemplateKeyCustom(entityLineKey) Then
                Dim template As LineViewTemplate = _allLineViewTemplates.ItemByKey(entityLineKey)
                If entityLineKey <> newKey Then
                    _allLineViewTemplates.Add(New LineViewTemplate(newKey, template))
                    entityLineKey = newKey
                End If
            End If
        Else
            entityLineKey = -1
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same steps as RegenerateFontKey, applied to the point list: a missing key becomes -1 and
    ''' returns True, and a custom key is copied to newKey.
    ''' </summary>
    Public Function RegeneratePointKey(ByRef entityPointKey As Integer, ByVal newKey As Integer) As Boolean
        If _allPointViewTemplates.ExistsByKey(entityPointKey) Then
            If TemplateBase.IsTemplateKeyCustom(entityPointKey) Then
                Dim template As PointViewTemplate = _allPointViewTemplates.ItemByKey(entityPointKey)
                If entityPointKey <> newKey Then
                    _allPointViewTemplates.Add(New PointViewTemplate(newKey, template))
                    entityPointKey = newKey
                End If
            End If
        Else
            entityPointKey = -1
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Puts only the custom arrowhead, font, line and point templates on dataObject, as XML text.
    ''' The other nine lists are sent in the state a new LanroRenTemplate has them.
    ''' </summary>
    Public Sub AddToDataObject(dataObject As DataObject)
        ' A fresh set is used as the carrier so that no built-in templates from this set reach the
        ' clipboard. Its TemplateGUID is Guid.Empty and ShowArtWork is True, whatever values this
        ' set has.
        Dim tstemplate As New LanroRenTemplate
        tstemplate.AllArrowHeadViewTemplates.AddRange(From t In _allArrowHeadViewTemplates Where t.IsKeyCustom)
        tstemplate.AllFontViewTemplates.AddRange(From t In _allFontViewTemplates Where t.IsKeyCustom)
        tstemplate.AllLineViewTemplates.AddRange(From t In _allLineViewTemplates Where t.IsKeyCustom)
        tstemplate.AllPointViewTemplates.AddRange(From t In _allPointViewTemplates Where t.IsKeyCustom)
        ' The whole carrier, including the lists left as they were built, is written to one XML
        ' string.
        Dim writer As New StringWriter()
        Dim ser As New XmlSerializer(tstemplate.GetType())
        ser.Serialize(writer, tstemplate)
        ' The data is stored on the DataObject passed in, not on the clipboard directly, so the
        ' caller decides when it is placed there.
        dataObject.SetData(TEMPLATE_CLIPBOARD_FORMAT, writer.ToString())
        writer.Close()
    End Sub
    ''' <summary>
    ''' Goes through the Windows Forms Clipboard class, which needs a single-threaded apartment
    ''' thread.
    ''' </summary>
    Public Shared Function IsTemplateOnClipboard() As Boolean
        Return Clipboard.ContainsData(TEMPLATE_CLIPBOARD_FORMAT)
    End Function
    ''' <summary>
    ''' Does nothing when no template data is on the clipboard. Otherwise it replaces every list in
    ''' this set with the lists read from the XML; it does not merge them. The clipboard holds only
    ''' what AddToDataObject put there, so after a paste this set holds that payload and nothing
    ''' else.
    ''' </summary>
    Public Sub ReadFromClipboard()
        If IsTemplateOnClipboard() Then
            Dim obj As Object = Clipboard.GetData(TEMPLATE_CLIPBOARD_FORMAT)
            ' GetData can return Nothing even after ContainsData said the data was there, so that
            ' case is turned into an exception here.
            If (obj Is Nothing) Then Throw New InvalidDataException("Missing clipboard object, possibly out of memory")
            Dim reader As New StringReader(obj.ToString())
            ' Uses the runtime type of this object as the XML root type, matching the
            ' LanroRenTemplate that AddToDataObject wrote.
            Dim ser As New XmlSerializer(Me.GetType())
            ' MemberCopy copies ShowArtWork and the lists but not the Guid or the unsaved flag, so
            ' this set keeps its own identity after a paste.
            Me.MemberCopy(ser.Deserialize(reader))
            reader.Close()
        End If
    End Sub
    ''' <summary>
    ''' Checks the lists in order and returns at the first one that needs saving. Only when none of
    ''' them does, it falls back to the local flag set by the property setters and by Clear.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        If _allPointViewTemplates.NeedsSaving Then Return True
        If _allLineViewTemplates.NeedsSaving Then Return True
        If _allArrowHeadViewTemplates.NeedsSaving Then Return True
        If _allCircleViewTemplates.NeedsSaving Then Return True
        If _allContourTemplates.NeedsSaving Then Return True
        If _allFontViewTemplates.NeedsSaving Then Return True
        If _allLabelViewTemplates.NeedsSaving Then Return True
        If _allSlopeTriangleViewTemplates.NeedsSaving Then Return True
        If _allAxisViewTemplates.NeedsSaving Then Return True
        If _allLegendViewTemplates.NeedsSaving Then Return True
        If _allSYMENIAGraphTemplates.NeedsSaving Then Return True
        If _allColorPaletteViewTemplates.NeedsSaving Then Return True
        If _allReportViewTemplates.NeedsSaving Then Return True
        Return _notSaved
    End Function
    ''' <summary>
    ''' Clears the flag of every list and the local flag, so NeedsSaving returns False until the
    ''' next change.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        _allPointViewTemplates.MarkAsSaved()
        _allLineViewTemplates.MarkAsSaved()
        _allArrowHeadViewTemplates.MarkAsSaved()
        _allCircleViewTemplates.MarkAsSaved()
        _allContourTemplates.MarkAsSaved()
        _allFontViewTemplates.MarkAsSaved()
        _allLabelViewTemplates.MarkAsSaved()
        _allSlopeTriangleViewTemplates.MarkAsSaved()
        _allAxisViewTemplates.MarkAsSaved()
        _allLegendViewTemplates.MarkAsSaved()
        _allSYMENIAGraphTemplates.MarkAsSaved()
        _allColorPaletteViewTemplates.MarkAsSaved()
        _allReportViewTemplates.MarkAsSaved()
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Makes this set a copy of obj. It copies ShowArtWork and every list, but not TemplateGUID and
    ''' not the unsaved flag. obj must be an LanroRenTemplate: any other type fails the CType cast,
    ''' and Nothing fails as soon as its fields are read.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Copying a set onto itself is skipped. Without this check, the lists would be rebuilt
        ' from themselves.
        If (Not Object.ReferenceEquals(Me, obj)) Then
            Dim template As LanroRenTemplate = CType(obj, LanroRenTemplate)
            _showArtWork = template._showArtWork
            ' Every list is rebuilt through its copy constructor, so each list object here is new
            ' and is not the source's list object. An Add or Clear on one set then does not change
            ' the other's lists.
            _allPointViewTemplates = New PointViewTemplateList(template._allPointViewTemplates)
            _allLineViewTemplates = New LineViewTemplateList(template._allLineViewTemplates)
            _allArrowHeadViewTemplates = New ArrowHeadViewTemplateList(template._allArrowHeadViewTemplates)
            _allCircleViewTemplates = New CircleViewTemplateList(template._allCircleViewTemplates)
            _allContourTemplates = New ContourTemplateList(template._allContourTemplates)
            _allFontViewTemplates = New FontViewTemplateList(template._allFontViewTemplates)
            _allLabelViewTemplates = New LabelViewTemplateList(template._allLabelViewTemplates)
            _allSlopeTriangleViewTemplates = New SlopeTriangleViewTemplateList(template._allSlopeTriangleViewTemplates)
            _allAxisViewTemplates = New AxisViewTemplateList(template._allAxisViewTemplates)
            _allLegendViewTemplates = New LegendViewTemplateList(template._allLegendViewTemplates)
            _allSYMENIAGraphTemplates = New SYMENIAGraphTemplateList(template._allSYMENIAGraphTemplates)
            _allColorPaletteViewTemplates = New ColorPaletteViewTemplateList(template._allColorPaletteViewTemplates)
            _allReportViewTemplates = New ReportViewTemplateList(template._allReportViewTemplates)
        End If
    End Sub
    ''' <summary>
    ''' Runs in three steps: make sure there is a Guid, validate each list on its own, and then fix
    ''' the key references between lists. The references are checked only after the lists they point
    ''' into have been validated.
    ''' </summary>
    Public Overridable Sub Validate()
        ' Nothing for a Guid is Guid.Empty, so a set with no Guid, whether new, copied or read
        ' from XML without one, gets a new Guid here.
        If _templateGuid = Nothing OrElse _templateGuid = Guid.Empty Then _templateGuid = Guid.NewGuid()
        Me._allPointViewTemplates.Validate()
        Me._allLineViewTemplates.Validate()
        Me._allArrowHeadViewTemplates.Validate()
        Me._allCircleViewTemplates.Validate()
        Me._allContourTemplates.Validate()
        Me._allFontViewTemplates.Validate()
        Me._allLabelViewTemplates.Validate()
        Me._allSlopeTriangleViewTemplates.Validate()
        Me._allAxisViewTemplates.Validate()
        Me._allLegendViewTemplates.Validate()
        Me._allSYMENIAGraphTemplates.Validate()
        Me._allColorPaletteViewTemplates.Validate()
        Me._allReportViewTemplates.Validate()
        ' Axis templates refer to line, font and arrowhead keys, so all three lists are passed in
        ' to repair those references.
        Me._allAxisViewTemplates.FixInvalidKeyReferences(Me._allLineViewTemplates, Me._allFontViewTemplates, Me._allArrowHeadViewTemplates)
        ' Contour, label, legend and slope triangle templates (this line and the ones after it)
        ' are checked only against the font list.
        Me._allContourTemplates.FixInvalidKeyReferences(Me._allFontViewTemplates)
        Me._allLabelViewTemplates.FixInvalidKeyReferences(Me._allFontViewTemplates)
        Me._allLegendViewTemplates.FixInvalidKeyReferences(Me._allFontViewTemplates)
        ' Report templates refer to color palette, line and point keys, so all three lists are
        ' passed in to repair those references.
        Me._allReportViewTemplates.FixInvalidKeyReferences(Me._allColorPaletteViewTemplates, Me._allLineViewTemplates, Me._allPointViewTemplates)
        Me._allSlopeTriangleViewTemplates.FixInvalidKeyReferences(Me._allFontViewTemplates)
    End Sub
End Class
End Namespace
