' Graph template and series style keys of the soil property graphs; the values are chosen here (no key above 520 is taken).
Namespace SYMENIAModels
    Public Enum VIEW_AREAS As Integer
        ADSORPTION = 530
    End Enum
End Namespace

Namespace SVSFEModels.Materials
    Public Enum GraphSeriesModels As Integer
        SERIES_ADSORPTION_DATA = 531
    End Enum

    Public Enum GRAPHTEMPLATES As Integer
        GRAPHTYPE_DIFFUSION = 532
    End Enum

    Public Enum GRAPH_PARAMETER As Integer
        ColorDiffusion = 533
        SymbolSizeDiffusion = 534
        LineWidthDiffusion = 535
    End Enum

    Public Enum GraphColorType As Integer
        Thermal = 536
    End Enum

    Public Enum GraphSymbolType As Integer
        Thermal = 537
    End Enum
End Namespace
