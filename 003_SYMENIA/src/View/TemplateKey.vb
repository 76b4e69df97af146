''' <summary>
''' Names of built-in style template keys used by the results layers; each is the key
''' LanroRenTemplate declares for that style.
''' </summary>
Public Class TemplateKey
    Public Const LineMeshLine As Integer = View.LanroRenTemplate.LAYER_MESH_KEY
    Public Const TextNodeNumber As Integer = View.LanroRenTemplate.LAYER_NODE_KEY
    Public Const TextHighlightNodeNumber As Integer = View.LanroRenTemplate.LAYER_HIGHLIGHT_NODE_KEY
End Class

''' <summary>
''' Built-in line style keys of the front lines (LanroRenTemplate keys).
''' </summary>
Public Class SVSCONSTANTS
    Public Const VSLINE_WATER_TABLE As Integer = View.LanroRenTemplate.WATER_TABLE_KEY
    Public Const VSLINE_FREEZING_FRONT As Integer = View.LanroRenTemplate.FREEZING_FRONT_KEY
    Public Const VSLINE_CONTAMINANT_FRONT As Integer = View.LanroRenTemplate.CONTAMINANT_FRONT_KEY
    Public Const VSLINE_AIRPRESSURE_FRONT As Integer = View.LanroRenTemplate.AIRPRESSURE_FRONT_KEY
    Public Const VSLINE_ICE_FRONT As Integer = View.LanroRenTemplate.ICE_FRONT_KEY
End Class

Namespace View
    Partial Public Class TemplateBase
        ''' <summary>
        ''' Line styles for compression (red) and extension (blue) crosses: the built-in red cross
        ''' line and the blue flux section line.
        ''' </summary>
        Public Const RED_Key As Integer = LanroRenTemplate.LAYER_CROSS2_KEY
        Public Const BLUE_Key As Integer = LanroRenTemplate.FLUX_SECTION_KEY
    End Class

    Partial Public Class SYMENIAGraphTemplate
        ''' <summary>
        ''' Series style keys named after the figures that use them; the files hold no other value
        ''' for them, and ItemByKey makes a template for a key the list lacks.
        ''' </summary>
        Public Enum ApplicationFonts
            RL1014a2 = 1014
        End Enum

        Public Enum ApplicationColors
            RL1007 = 1007
            RL1014a = 1014
        End Enum

        Public Enum LINECOLOR
            Green_Laboratory_Data
        End Enum

        Public Enum MARKERTYPE
            None
            Circle
        End Enum
    End Class
End Namespace
