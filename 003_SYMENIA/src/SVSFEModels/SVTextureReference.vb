' Builds two fixed, in-memory lookup tables of soil texture classes, one for the USDA system and
' one for USCS, and exposes them as shared lists. The shared constructor fills both lists once, on
' first use of the class, by calling AddTextures. AddTextures fills in one reusable Texture value
' for each entry and appends a copy of it to the matching list. There is no instance state: every
' caller reads the same two ArrayList objects, whose order is the order the entries were added,
' which is ascending TextureID within each list. Items come back as Object and must be unboxed to
' Texture before their fields can be read.
Imports SYMENIA.SVSFEModels
Namespace SVSFEModels
''' <summary>
''' Has only shared members, so no instance is ever needed; all of its data lives in the two shared
''' lists that the shared constructor fills.
''' </summary>
Public Class SVTextureReference
    ''' <summary>
    ''' Texture is a Structure, so each Add into an ArrayList boxes a separate copy of its current
    ''' field values. AddTextures relies on this because it reuses one variable for every entry. If
    ''' Texture were changed to a Class, every list slot would point at the same object and show
    ''' only the last values written, ID 159 "Gravelly elastic silt with sand".
    ''' </summary>
    Public Structure Texture
        ''' <summary>
        ''' The two lists use ranges that do not overlap: USDA runs from 6 to 37 with gaps, and USCS
        ''' from 61 to 159 with none. So an ID alone tells which list an entry came from.
        ''' </summary>
        Public TextureID As Integer
        ''' <summary>
        ''' Always "USDA" or "USCS", and it always matches the list the entry is stored in. It adds
        ''' nothing beyond list membership, but it stays with the value after the value is taken out
        ''' of the list.
        ''' </summary>
        Public System As String
        ''' <summary>
        ''' Names are not unique across the two lists: "Silt" is both USDA 23 and USCS 139, and
        ''' "Silty clay" is both USDA 34 and USCS 132.
        ''' </summary>
        Public TextureName As String
        Public Abbreviation As String
    End Structure
    ''' <summary>
    ''' Backing store for the USDA table. The New ArrayList initializer runs as part of the shared
    ''' constructor before its body, so the list already exists when AddTextures appends to it.
    ''' After construction it holds 12 entries.
    ''' </summary>
    Private Shared _USDATextures As New ArrayList
    ''' <summary>
    ''' Backing store for the USCS table, created the same way. After construction it holds 99
    ''' entries, with IDs 61 through 159.
    ''' </summary>
    Private Shared _USCSTextures As New ArrayList
    ''' <summary>
    ''' Returns the live shared list, not a copy. ReadOnly only prevents replacing the reference;
    ''' calling Add, Remove or Clear on the returned ArrayList changes the table for every other
    ''' caller in the process. Elements are boxed Texture values, so read them with DirectCast(item,
    ''' Texture). Changing fields on that unboxed copy does not change the stored entry.
    ''' </summary>
    Public Shared ReadOnly Property USDATextures() As ArrayList
        Get
            Return _USDATextures
        End Get
    End Property
    ''' <summary>
    ''' Same contract as USDATextures, for the USCS table: a shared, mutable ArrayList of boxed
    ''' Texture values in ascending TextureID order.
    ''' </summary>
    Public Shared ReadOnly Property USCSTextures() As ArrayList
        Get
            Return _USCSTextures
        End Get
    End Property
    ''' <summary>
    ''' The runtime runs this once, before the first access to any shared member of the class, and
    ''' never runs it twice, so the lists are filled exactly once even when several threads touch
    ''' the class. If AddTextures throws, the type fails to initialize, and every later access to
    ''' the class raises TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        AddTextures()
    End Sub
    ''' <summary>
    ''' Fills both lists in a fixed order: twelve USDA entries, then ninety-nine USCS entries. Each
    ''' entry is four field assignments followed by Add. The order of the Add calls is the order
    ''' callers see, so inserting a new entry anywhere other than its ID position breaks the
    ''' ascending-ID ordering.
    ''' </summary>
    Private Shared Sub AddTextures()
        ' One scratch value is reused for every entry. Because it keeps whatever was last
        ' assigned, each new entry must set all four fields; a field left out silently takes the
        ' previous entry's value.
        Dim newTexture As New Texture
        With newTexture
            .TextureID = 6
            .System = "USDA"
            .TextureName = "Sand"
            .Abbreviation = "Sa"
            ' Add boxes the current state of newTexture, so the stored entry is fixed at this
            ' point and the assignments that follow do not alter it.
            _USDATextures.Add(newTexture)
            .TextureID = 10
            .System = "USDA"
            .TextureName = "Loamy sand"
            .Abbreviation = "L Sa"
            _USDATextures.Add(newTexture)
            .TextureID = 14
            .System = "USDA"
            .TextureName = "Sandy loam"
            .Abbreviation = "Sa L"
            _USDATextures.Add(newTexture)
            .TextureID = 18
            .System = "USDA"
            .TextureName = "Loam"
            .Abbreviation = "L"
            _USDATextures.Add(newTexture)
            .TextureID = 21
            .System = "USDA"
            .TextureName = "Silt Loam"
            .Abbreviation = "Si L"
            _USDATextures.Add(newTexture)
            .TextureID = 23
            .System = "USDA"
            .TextureName = "Silt"
            .Abbreviation = "Si"
            _USDATextures.Add(newTexture)
            .TextureID = 25
            .System = "USDA"
            .TextureName = "Sandy clay loam"
            .Abbreviation = "Sa C L"
            _USDATextures.Add(newTexture)
            .TextureID = 27
            .System = "USDA"
            .TextureName = "Clay loam"
            .Abbreviation = "C L"
            _USDATextures.Add(newTexture)
            .TextureID = 30
            .System = "USDA"
            .TextureName = "Silty clay loam"
            .Abbreviation = "Si C L"
            _USDATextures.Add(newTexture)
            .TextureID = 32
            .System = "USDA"
            .TextureName = "Sandy Clay"
            .Abbreviation = "Sa C"
            _USDATextures.Add(newTexture)
            .TextureID = 34
            .System = "USDA"
            .TextureName = "Silty clay"
            .Abbreviation = "Si C"
            _USDATextures.Add(newTexture)
            .TextureID = 37
            .System = "USDA"
            .TextureName = "Clay"
            .Abbreviation = "C"
            ' Last USDA entry; the USDA list is complete here with 12 entries. Their IDs rise in
            ' uneven steps (6, 10, 14, 18, 21, 23 and so on), so an entry's position in the list
            ' cannot be computed from its ID.
            _USDATextures.Add(newTexture)

            ' The USCS entries start here: System changes from "USDA" to "USCS" and the ID jumps
            ' from 37 to 61, and from here on each ID is exactly one more than the last. IDs 61 to
            ' 96 come in pairs, where the odd ID is the base class and the next even ID is the
            ' same class with sand or with gravel, sharing its abbreviation.
            .TextureID = 61
            .System = "USCS"
            .TextureName = "Well-graded gravel"
            .Abbreviation = "GW"
            ' Abbreviation is not unique within USCS: 61 and 62 both use GW, and the whole run
            ' from 97 to 110 uses OL. TextureName repeats too, for example 97 and 111.
            ' Only TextureID can serve as a lookup key or a selection list value.
            _USCSTextures.Add(newTexture)
            .TextureID = 62
            .System = "USCS"
            .TextureName = "Well-graded gravel with sand"
            .Abbreviation = "GW"
            _USCSTextures.Add(newTexture)
            .TextureID = 63
            .System = "USCS"
            .TextureName = "Poorly graded gravel"
            .Abbreviation = "GP"
            _USCSTextures.Add(newTexture)
            .TextureID = 64
            .System = "USCS"
            .TextureName = "Poorly graded gravel with sand"
            .Abbreviation = "GP"
            _USCSTextures.Add(newTexture)
            .TextureID = 65
            .System = "USCS"
            .TextureName = "Well-graded gravel with silt"
            .Abbreviation = "GW-GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 66
            .System = "USCS"
            .TextureName = "Well-graded gravel with silt and sand"
            .Abbreviation = "GW-GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 67
            .System = "USCS"
            .TextureName = "Well-graded gravel with clay"
            .Abbreviation = "GW-GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 68
            .System = "USCS"
            .TextureName = "Well-graded gravel with clay and sand"
            .Abbreviation = "GW-GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 69
            .System = "USCS"
            .TextureName = "Poorly graded gravel with silt"
            .Abbreviation = "GP-GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 70
            .System = "USCS"
            .TextureName = "Poorly graded gravel with silt and sand"
            .Abbreviation = "GP-GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 71
            .System = "USCS"
            .TextureName = "Poorly graded gravel with clay"
            .Abbreviation = "GP-GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 72
            .System = "USCS"
            .TextureName = "Poorly graded gravel with clay and sand"
            .Abbreviation = "GP-GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 73
            .System = "USCS"
            .TextureName = "Silty gravel"
            .Abbreviation = "GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 74
            .System = "USCS"
            .TextureName = "Silty gravel with sand"
            .Abbreviation = "GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 75
            .System = "USCS"
            .TextureName = "Clayey gravel"
            .Abbreviation = "GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 76
            .System = "USCS"
            .TextureName = "Clayey gravel with sand"
            .Abbreviation = "GC"
            _USCSTextures.Add(newTexture)
            .TextureID = 77
            .System = "USCS"
            .TextureName = "Silty, clayey gravel"
            .Abbreviation = "GC-GM"
            _USCSTextures.Add(newTexture)
            .TextureID = 78
            .System = "USCS"
            .TextureName = "Silty, clayey gavel with sand"
            .Abbreviation = "GC-GM"
            _USCSTextures.Add(newTexture)
            ' At 79 the odd/even pairing switches from gravel classes to sand classes: 79 is
            ' well-graded sand and 80 adds gravel. Gravel classes therefore take IDs 61 to 78 and
            ' sand classes 79 to 96, 18 IDs each, so position within the pairs is ID minus 61 for
            ' gravel or ID minus 79 for sand.
            .TextureID = 79
            .System = "USCS"
            .TextureName = "Well-graded sand"
            .Abbreviation = "SW"
            _USCSTextures.Add(newTexture)
            .TextureID = 80
            .System = "USCS"
            .TextureName = "Well-graded sand with gravel"
            .Abbreviation = "SW"
            _USCSTextures.Add(newTexture)
            .TextureID = 81
            .System = "USCS"
            .TextureName = "Poorly graded sand"
            .Abbreviation = "SP"
            _USCSTextures.Add(newTexture)
            .TextureID = 82
            .System = "USCS"
            .TextureName = "Poorly graded sand with gravel"
            .Abbreviation = "SP"
            _USCSTextures.Add(newTexture)
            .TextureID = 83
            .System = "USCS"
            .TextureName = "Well-graded sand with silt"
            .Abbreviation = "SW-SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 84
            .System = "USCS"
            .TextureName = "Well-graded sand with silt and gravel"
            .Abbreviation = "SW-SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 85
            .System = "USCS"
            .TextureName = "Well-graded sand with clay"
            .Abbreviation = "SW-SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 86
            .System = "USCS"
            .TextureName = "Well-graded sand with clay and gravel"
            .Abbreviation = "SW-SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 87
            .System = "USCS"
            .TextureName = "Poorly graded sand with silt"
            .Abbreviation = "SP-SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 88
            .System = "USCS"
            .TextureName = "Poorly graded sand with silt and gravel"
            .Abbreviation = "SP-SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 89
            .System = "USCS"
            .TextureName = "Poorly graded sand with clay"
            .Abbreviation = "SP-SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 90
            .System = "USCS"
            .TextureName = "Poorly graded sand with clay and gravel"
            .Abbreviation = "SP-SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 91
            .System = "USCS"
            .TextureName = "Silty sand"
            .Abbreviation = "SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 92
            .System = "USCS"
            .TextureName = "Silty sand with gravel"
            .Abbreviation = "SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 93
            .System = "USCS"
            .TextureName = "Clayey sand"
            .Abbreviation = "SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 94
            .System = "USCS"
            .TextureName = "Clayey sand with gravel"
            .Abbreviation = "SC"
            _USCSTextures.Add(newTexture)
            .TextureID = 95
            .System = "USCS"
            .TextureName = "Silty, clayey sand"
            .Abbreviation = "SC-SM"
            _USCSTextures.Add(newTexture)
            .TextureID = 96
            .System = "USCS"
            .TextureName = "Silty, clayey sand with gravel"
            .Abbreviation = "SC-SM"
            _USCSTextures.Add(newTexture)
            ' From 97 the classes come in blocks of seven IDs instead of pairs. Every block
            ' follows one order: base name, with sand, with gravel, sandy, sandy with gravel,
            ' gravelly, gravelly with sand. Here 97 to 103 are the organic clays and 104 to 110
            ' the organic silts, all with the same abbreviation.
            .TextureID = 97
            .System = "USCS"
            .TextureName = "Organic clay"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 98
            .System = "USCS"
            .TextureName = "Organic clay with sand"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 99
            .System = "USCS"
            .TextureName = "Organic clay with gravel"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 100
            .System = "USCS"
            .TextureName = "Sandy organic clay"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 101
            .System = "USCS"
            .TextureName = "Sandy organic clay with gravel"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 102
            .System = "USCS"
            .TextureName = "Gravelly organic clay"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 103
            .System = "USCS"
            .TextureName = "Gravelly organic clay with sand"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 104
            .System = "USCS"
            .TextureName = "Organic silt"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 105
            .System = "USCS"
            .TextureName = "Organic silt with sand"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 106
            .System = "USCS"
            .TextureName = "Organic silt with gravel"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 107
            .System = "USCS"
            .TextureName = "Sandy organic silt"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 108
            .System = "USCS"
            .TextureName = "Sandy organic silt with gravel"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 109
            .System = "USCS"
            .TextureName = "Gravelly organic silt"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            .TextureID = 110
            .System = "USCS"
            .TextureName = "Gravelly organic silt with sand"
            .Abbreviation = "OL"
            _USCSTextures.Add(newTexture)
            'organic silts and clays
            .TextureID = 111
            .System = "USCS"
            .TextureName = "Organic clay"
            .Abbreviation = "OH"
            ' IDs 111 to 124 repeat the names of 97 to 110 in the same order, offset by 14, with
            ' OH in place of OL. For example, 111 and 97 are both "Organic clay", and 124 and 110
            ' are both "Gravelly organic silt with sand". Telling such entries apart needs the ID,
            ' or the name together with the abbreviation.
            _USCSTextures.Add(newTexture)
            .TextureID = 112
            .System = "USCS"
            .TextureName = "Organic clay with sand"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 113
            .System = "USCS"
            .TextureName = "Organic clay with gravel"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 114
            .System = "USCS"
            .TextureName = "Sandy organic clay"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 115
            .System = "USCS"
            .TextureName = "Sandy organic clay with gravel"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 116
            .System = "USCS"
            .TextureName = "Gravelly organic clay"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 117
            .System = "USCS"
            .TextureName = "Gravelly organic clay with sand"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 118
            .System = "USCS"
            .TextureName = "Organic silt"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 119
            .System = "USCS"
            .TextureName = "Organic silt with sand"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 120
            .System = "USCS"
            .TextureName = "Organic silt with gravel"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 121
            .System = "USCS"
            .TextureName = "Sandy organic silt"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 122
            .System = "USCS"
            .TextureName = "Sandy organic silt with gravel"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 123
            .System = "USCS"
            .TextureName = "Gravelly organic silt"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            .TextureID = 124
            .System = "USCS"
            .TextureName = "Gravelly organic silt with sand"
            .Abbreviation = "OH"
            _USCSTextures.Add(newTexture)
            ' The last five blocks of seven start here: 125 to 131 CL, 132 to 138 CL-ML, 139 to
            ' 145 ML, 146 to 152 CH and 153 to 159 MH. Within a block, the offset from the block's
            ' first ID gives the variant. For example, 125 plus 3 is 128, the sandy form in the
            ' lean clay block.
            .TextureID = 125
            .System = "USCS"
            .TextureName = "Lean clay"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 126
            .System = "USCS"
            .TextureName = "Lean clay with sand"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 127
            .System = "USCS"
            .TextureName = "Lean clay with gravel"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 128
            .System = "USCS"
            .TextureName = "Sandy loam clay"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 129
            .System = "USCS"
            .TextureName = "Sandy loam clay with gravel"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 130
            .System = "USCS"
            .TextureName = "Gravelly loam clay"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 131
            .System = "USCS"
            .TextureName = "Gravelly loam clay with sand"
            .Abbreviation = "CL"
            _USCSTextures.Add(newTexture)
            .TextureID = 132
            .System = "USCS"
            .TextureName = "Silty clay"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 133
            .System = "USCS"
            .TextureName = "Silty clay with sand"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 134
            .System = "USCS"
            .TextureName = "Silty clay with gravel"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 135
            .System = "USCS"
            .TextureName = "Sandy silty clay"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 136
            .System = "USCS"
            .TextureName = "Sandy silty clay with gravel"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 137
            .System = "USCS"
            .TextureName = "Gravelly silty clay"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 138
            .System = "USCS"
            .TextureName = "Gravelly silty clay with sand"
            .Abbreviation = "CL-ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 139
            .System = "USCS"
            .TextureName = "Silt"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 140
            .System = "USCS"
            .TextureName = "Silt with sand"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 141
            .System = "USCS"
            .TextureName = "Silt with gravel"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 142
            .System = "USCS"
            .TextureName = "Sandy silt"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 143
            .System = "USCS"
            .TextureName = "Sandy silt with gravel"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 144
            .System = "USCS"
            .TextureName = "Gravelly silt"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 145
            .System = "USCS"
            .TextureName = "Gravelly silt with sand"
            .Abbreviation = "ML"
            _USCSTextures.Add(newTexture)
            .TextureID = 146
            .System = "USCS"
            .TextureName = "Fat clay"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 147
            .System = "USCS"
            .TextureName = "Fat clay with sand"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 148
            .System = "USCS"
            .TextureName = "Fat clay with gravel"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 149
            .System = "USCS"
            .TextureName = "Sandy fat clay"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 150
            .System = "USCS"
            .TextureName = "Sandy fat clay with gravel"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 151
            .System = "USCS"
            .TextureName = "Gravelly fat clay"
            .Abbreviation = "CH"
            _USCSTextures.Add(newTexture)
            .TextureID = 152
            .System = "USCS"
            .TextureName = "Gravelly fat clay with sand"
            .Abbreviation = "CH"
            ' Opens the final block; 159, reached at its end, is the highest TextureID in either
            ' table.
            _USCSTextures.Add(newTexture)
            .TextureID = 153
            .System = "USCS"
            .TextureName = "Elastic silt"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 154
            .System = "USCS"
            .TextureName = "Elastic silt with sand"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 155
            .System = "USCS"
            .TextureName = "Elastic silt with gravel"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 156
            .System = "USCS"
            .TextureName = "Sandy elastic silt"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 157
            .System = "USCS"
            .TextureName = "Sandy elastic silt with gravel"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 158
            .System = "USCS"
            .TextureName = "Gravelly elastic silt"
            .Abbreviation = "MH"
            _USCSTextures.Add(newTexture)
            .TextureID = 159
            .System = "USCS"
            .TextureName = "Gravelly elastic silt with sand"
            .Abbreviation = "MH"
            ' The final Add. After the With block ends, both lists are complete, and nothing later
            ' in this class changes them; only callers working through the public properties can.
            _USCSTextures.Add(newTexture)


        End With
    End Sub
End Class
End Namespace
