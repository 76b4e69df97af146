' Serializable options for the volume calculation mode, cross-section direction, soil colour and
' surface type. The colour and surface enumerations carry their display text in Description
' attributes. No member in this file has a pinned number, so every value follows declaration
' order.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SVSFEModels

#Region "SVSFEModels"
''' <summary>
''' FullCalculation is 0, so a field of this type that is left unset selects it rather than a
''' preview mode.
''' </summary>
<[Serializable]()> Public Enum VolumeCalculationModeOptions
    FullCalculation
    PreviewInDialogs
    AlwaysPreview
End Enum

<Serializable()> Public Enum CS_DIRECTION
    X
    Y
End Enum
#End Region


''' <summary>
''' CUSTOM_COLOR (0) and PALETTE_COLOR (1) come before the named colours, so the first named colour,
''' AQUA_BLUE, is 2.
''' </summary>
<Serializable()> Public Enum SOIL_COLOR
    <Description("Custom color")> CUSTOM_COLOR
    <Description("Palette color")> PALETTE_COLOR
    <Description("Aqua Blue")> AQUA_BLUE
    <Description("Straw Yellow")> STRAW_YELLOW
    <Description("Lime Green")> LIME_GREEN
    <Description("Nice Brown")> NICE_BROWN
    <Description("Purple")> PURPLE
    <Description("Light Navy Blue")> LIGHT_NAVY_BLUE
    <Description("Lemon Pie")> LEMON_PIE
    <Description("Nice Green")> NICE_GREEN
    <Description("Chocolate Brown")> CHOCOLATE_BROWN
    <Description("Nice Blue")> NICE_BLUE
    <Description("Golden Beige")> GOLDEN_BEIGE
    <Description("Army Green")> ARMY_GREEN
    <Description("Nice Chocolate")> NICE_CHOCOLATE
    <Description("Cool Blue")> COOL_BLUE
    <Description("Straw")> STRAW
    <Description("Green")> GREEN
    <Description("Wood Brown")> WOOD_BROWN
    <Description("Strong Purple")> STRONG_PURPLE
    <Description("Orange Sherbert")> ORANGE_SHERBERT
    <Description("Sky Blue")> SKY_BLUE
    <Description("Green Apple")> GREEN_APPLE
    <Description("Tan Brown")> TAN_BROWN
    <Description("Warm Red")> WARM_RED
    <Description("Light Blue")> LIGHT_BLUE
    <Description("Greyish Green")> GREYISH_GREEN
    <Description("Tumbleweed")> TUMBLEWEED
    <Description("Red Wine")> RED_WINE
    <Description("Aquamarine")> AQUAMARINE
    <Description("Yellow Green")> YELLOW_GREEN
    <Description("Red-Red Wine")> RED_RED_WINE
    <Description("Green Day")> GREEN_DAY
    <Description("Purplish")> PURPLISH
    <Description("Straw-Green")> STRAW_GREEN
    <Description("Milk Chocolate")> MILK_CHOCOLATE
    <Description("Greyish Blue")> GREYISH_BLUE
    <Description("Shadow")> SHADOW
    <Description("Sandy Day")> SANDY_DAY
    <Description("Grey Purple")> GREY_PURPLE
    <Description("Raindrop Blue")> RAINDROP_BLUE
    <Description("Afternoon Green")> AFTERNOON_GREEN
    <Description("Tan")> TAN
    <Description("Calm Purple")> CALM_PURPLE
    <Description("Maize")> MAIZE
    <Description("Sunshine Green")> SUNSHINE_GREEN
    <Description("Mauve")> MAUVE
    <Description("Deep Purple")> DEEP_PURPLE
    ''' <summary>
    ''' MAX_COLORS is 48, one past DEEP_PURPLE at 47. With AQUA_BLUE at 2, the 46 named colours
    ''' equal MAX_COLORS minus AQUA_BLUE, and adding a colour before this member raises that value.
    ''' </summary>
    <Description("Max color")> MAX_COLORS
End Enum

''' <summary>
''' None is 0, the surface type of any field left unset.
''' </summary>
<Serializable()> Public Enum SurfaceType
    <Description("None")> None
    <Description("Geometry")> Geometry
    <Description("General Specified")> GeneralSpecified
    <Description("Water Table")> WaterTable
    <Description("Piezo")> Piezo
End Enum
End Namespace
