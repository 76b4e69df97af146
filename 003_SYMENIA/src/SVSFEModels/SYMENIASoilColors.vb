' Maps each SOIL_COLOR value to a display name and an RGB color, and serves them as fixed
' sixteen-color palettes, a full color table, a name list, and lookups in both directions. Every
' public member reads the one shared dictionary through the two private properties at the end. The
' color table and the name list are built on first request and then cached in shared fields for
' the life of the process. NameFromColor and ColorFromName index the table directly by enum value,
' so they rely on each enum value equalling its position in the table, counting up from zero.
Option Strict On
Option Explicit On


Imports System.Drawing.Color

Namespace SVSFEModels
Public Class SYMENIASoilColors
    ''' <summary>
    ''' Nothing means SoilColorTable has not built the table yet. Once it is filled, every caller
    ''' gets this same array instance, so writing into a returned array changes what later lookups
    ''' see.
    ''' </summary>
    Private Shared _soilColorTable() As System.Drawing.Color = Nothing
    ''' <summary>
    ''' Cached the same way by GetAllSoilColorNames, and the one list instance is handed to every
    ''' caller.
    ''' </summary>
    Private Shared _soilNameTable As List(Of String) = Nothing
    ''' <summary>
    ''' Each entry holds the display name at index 0 and the Color at index 1, and the two private
    ''' properties below read them back in that layout. MAX_COLORS has no entry, so it must never
    ''' reach those readers. CUSTOM_COLOR and PALETTE_COLOR share RGB (0,0,0), and CHOCOLATE_BROWN
    ''' and WOOD_BROWN share (103,75,41), which affects the reverse lookup in NameFromColor.
    ''' </summary>
    Private Shared _soilColorDictionary As Dictionary(Of SOIL_COLOR, Object()) = New Dictionary(Of SOIL_COLOR, Object()) From {
        {SOIL_COLOR.CUSTOM_COLOR, New Object() {"Customize...", System.Drawing.Color.FromArgb(0, 0, 0)}},
        {SOIL_COLOR.PALETTE_COLOR, New Object() {"(Use Palette Color)", System.Drawing.Color.FromArgb(0, 0, 0)}},
        {SOIL_COLOR.AQUA_BLUE, New Object() {"Aqua Blue", System.Drawing.Color.FromArgb(21, 184, 213)}},
        {SOIL_COLOR.LIGHT_NAVY_BLUE, New Object() {"Light Navy Blue", System.Drawing.Color.FromArgb(85, 126, 168)}},
        {SOIL_COLOR.NICE_BLUE, New Object() {"Nice Blue", System.Drawing.Color.FromArgb(149, 202, 255)}},
        {SOIL_COLOR.COOL_BLUE, New Object() {"Cool Blue", System.Drawing.Color.FromArgb(153, 169, 210)}},
        {SOIL_COLOR.SKY_BLUE, New Object() {"Sky Blue", System.Drawing.Color.FromArgb(176, 204, 217)}},
        {SOIL_COLOR.LIGHT_BLUE, New Object() {"Light Blue", System.Drawing.Color.FromArgb(202, 225, 251)}},
        {SOIL_COLOR.AQUAMARINE, New Object() {"Aquamarine", System.Drawing.Color.FromArgb(96, 185, 210)}},
        {SOIL_COLOR.GREYISH_BLUE, New Object() {"Greyish Blue", System.Drawing.Color.FromArgb(174, 189, 191)}},
        {SOIL_COLOR.RAINDROP_BLUE, New Object() {"Raindrop Blue", System.Drawing.Color.FromArgb(206, 239, 255)}},
        {SOIL_COLOR.STRAW_YELLOW, New Object() {"Straw Yellow", System.Drawing.Color.FromArgb(226, 215, 131)}},
        {SOIL_COLOR.LEMON_PIE, New Object() {"Lemon Pie", System.Drawing.Color.FromArgb(255, 255, 206)}},
        {SOIL_COLOR.GOLDEN_BEIGE, New Object() {"Golden Beige", System.Drawing.Color.FromArgb(224, 218, 171)}},
        {SOIL_COLOR.STRAW, New Object() {"Straw", System.Drawing.Color.FromArgb(190, 190, 126)}},
        {SOIL_COLOR.MAIZE, New Object() {"Maize", System.Drawing.Color.FromArgb(218, 218, 182)}},
        {SOIL_COLOR.LIME_GREEN, New Object() {"Lime Green", System.Drawing.Color.FromArgb(213, 241, 116)}},
        {SOIL_COLOR.NICE_GREEN, New Object() {"Nice Green", System.Drawing.Color.FromArgb(196, 231, 152)}},
        {SOIL_COLOR.ARMY_GREEN, New Object() {"Army Green", System.Drawing.Color.FromArgb(115, 115, 74)}},
        {SOIL_COLOR.GREEN, New Object() {"Green", System.Drawing.Color.FromArgb(224, 255, 193)}},
        {SOIL_COLOR.GREEN_APPLE, New Object() {"Green Apple", System.Drawing.Color.FromArgb(187, 222, 143)}},
        {SOIL_COLOR.GREYISH_GREEN, New Object() {"Greyish Green", System.Drawing.Color.FromArgb(152, 171, 158)}},
        {SOIL_COLOR.YELLOW_GREEN, New Object() {"Yellow Green", System.Drawing.Color.FromArgb(194, 222, 160)}},
        {SOIL_COLOR.GREEN_DAY, New Object() {"Green Day", System.Drawing.Color.FromArgb(177, 208, 119)}},
        {SOIL_COLOR.STRAW_GREEN, New Object() {"Straw Green", System.Drawing.Color.FromArgb(168, 168, 85)}},
        {SOIL_COLOR.SHADOW, New Object() {"Shadow", System.Drawing.Color.FromArgb(116, 116, 58)}},
        {SOIL_COLOR.AFTERNOON_GREEN, New Object() {"Afternoon Green", System.Drawing.Color.FromArgb(185, 218, 182)}},
        {SOIL_COLOR.SUNSHINE_GREEN, New Object() {"Sunshine Green", System.Drawing.Color.FromArgb(177, 235, 189)}},
        {SOIL_COLOR.NICE_BROWN, New Object() {"Nice Brown", System.Drawing.Color.FromArgb(123, 102, 70)}},
        {SOIL_COLOR.CHOCOLATE_BROWN, New Object() {"Chocolate Brown", System.Drawing.Color.FromArgb(103, 75, 41)}},
        {SOIL_COLOR.NICE_CHOCOLATE, New Object() {"Nice Chocolate", System.Drawing.Color.FromArgb(136, 105, 68)}},
        {SOIL_COLOR.WOOD_BROWN, New Object() {"Wood Brown", System.Drawing.Color.FromArgb(103, 75, 41)}},
        {SOIL_COLOR.TAN_BROWN, New Object() {"Tan Brown", System.Drawing.Color.FromArgb(194, 190, 163)}},
        {SOIL_COLOR.TUMBLEWEED, New Object() {"Tumbleweed", System.Drawing.Color.FromArgb(200, 175, 145)}},
        {SOIL_COLOR.MILK_CHOCOLATE, New Object() {"Milk Chocolate", System.Drawing.Color.FromArgb(188, 157, 120)}},
        {SOIL_COLOR.SANDY_DAY, New Object() {"Sandy Day", System.Drawing.Color.FromArgb(175, 165, 133)}},
        {SOIL_COLOR.TAN, New Object() {"Tan", System.Drawing.Color.FromArgb(214, 214, 171)}},
        {SOIL_COLOR.MAUVE, New Object() {"Mauve", System.Drawing.Color.FromArgb(179, 122, 138)}},
        {SOIL_COLOR.PURPLE, New Object() {"Purple", System.Drawing.Color.FromArgb(149, 140, 200)}},
        {SOIL_COLOR.STRONG_PURPLE, New Object() {"Strong Purple", System.Drawing.Color.FromArgb(106, 98, 103)}},
        {SOIL_COLOR.WARM_RED, New Object() {"Warm Red", System.Drawing.Color.FromArgb(112, 27, 46)}},
        {SOIL_COLOR.RED_WINE, New Object() {"Red Wine", System.Drawing.Color.FromArgb(139, 53, 44)}},
        {SOIL_COLOR.RED_RED_WINE, New Object() {"Red Red Wine", System.Drawing.Color.FromArgb(107, 37, 35)}},
        {SOIL_COLOR.PURPLISH, New Object() {"Purplish", System.Drawing.Color.FromArgb(84, 62, 61)}},
        {SOIL_COLOR.GREY_PURPLE, New Object() {"Grey Purple", System.Drawing.Color.FromArgb(115, 100, 98)}},
        {SOIL_COLOR.CALM_PURPLE, New Object() {"Calm Purple", System.Drawing.Color.FromArgb(182, 175, 180)}},
        {SOIL_COLOR.DEEP_PURPLE, New Object() {"Deep Purple", System.Drawing.Color.FromArgb(126, 118, 123)}},
        {SOIL_COLOR.ORANGE_SHERBERT, New Object() {"Orange Sherbet", System.Drawing.Color.FromArgb(255, 170, 85)}}
    }

    ''' <summary>
    ''' Builds a new, uncached sixteen-element array in the order of the list below, so element 0 is
    ''' Straw Yellow's (226,215,131). The colors come from the dictionary directly, not from the
    ''' cached table.
    ''' </summary>
    Public Shared Function SoilColorPalette1() As System.Drawing.Color()
        ' result(15) gives indexes 0 to 15, one for each entry in soilArray. A longer list would
        ' throw IndexOutOfRangeException at the assignment in the loop.
        Dim result(15) As System.Drawing.Color
        Dim iCount As Integer
        Dim soilValue As SOIL_COLOR
        Dim soilArray() As SOIL_COLOR

        iCount = 0
        soilArray = {
                        SOIL_COLOR.STRAW_YELLOW,
                        SOIL_COLOR.SHADOW,
                        SOIL_COLOR.GREEN,
                        SOIL_COLOR.GREEN_APPLE,
                        SOIL_COLOR.LEMON_PIE,
                        SOIL_COLOR.WOOD_BROWN,
                        SOIL_COLOR.LIME_GREEN,
                        SOIL_COLOR.TAN_BROWN,
                        SOIL_COLOR.GREYISH_GREEN,
                        SOIL_COLOR.DEEP_PURPLE,
                        SOIL_COLOR.GOLDEN_BEIGE,
                        SOIL_COLOR.NICE_BROWN,
                        SOIL_COLOR.AFTERNOON_GREEN,
                        SOIL_COLOR.STRAW,
                        SOIL_COLOR.WARM_RED,
                        SOIL_COLOR.RAINDROP_BLUE}

        For Each soilValue In soilArray
            result(iCount) = SoilColorFromDictionary(soilValue)
            iCount += 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Uses the same scheme as SoilColorPalette1 with a different sixteen entries. Orange Sherbet
    ''' also appears in the third palette.
    ''' </summary>
    Public Shared Function SoilColorPalette2() As System.Drawing.Color()
        Dim result(15) As System.Drawing.Color
        Dim iCount As Integer
        Dim soilValue As SOIL_COLOR
        Dim soilArray() As SOIL_COLOR

        iCount = 0
        soilArray = {
                        SOIL_COLOR.TUMBLEWEED,
                        SOIL_COLOR.PURPLISH,
                        SOIL_COLOR.CALM_PURPLE,
                        SOIL_COLOR.RED_WINE,
                        SOIL_COLOR.GREY_PURPLE,
                        SOIL_COLOR.STRAW_GREEN,
                        SOIL_COLOR.MILK_CHOCOLATE,
                        SOIL_COLOR.MAUVE,
                        SOIL_COLOR.TAN,
                        SOIL_COLOR.CHOCOLATE_BROWN,
                        SOIL_COLOR.NICE_GREEN,
                        SOIL_COLOR.RED_RED_WINE,
                        SOIL_COLOR.ARMY_GREEN,
                        SOIL_COLOR.NICE_CHOCOLATE,
                        SOIL_COLOR.LIGHT_NAVY_BLUE,
                        SOIL_COLOR.ORANGE_SHERBERT}
        For Each soilValue In soilArray
            result(iCount) = SoilColorFromDictionary(soilValue)
            iCount += 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Uses the same scheme again. Raindrop Blue is shared with the first palette and Orange
    ''' Sherbet with the second.
    ''' </summary>
    Public Shared Function SoilColorPalette3() As System.Drawing.Color()
        Dim result(15) As System.Drawing.Color
        Dim iCount As Integer
        Dim soilValue As SOIL_COLOR
        Dim soilArray() As SOIL_COLOR

        iCount = 0
        soilArray = {
                        SOIL_COLOR.YELLOW_GREEN,
                        SOIL_COLOR.COOL_BLUE,
                        SOIL_COLOR.MAIZE,
                        SOIL_COLOR.ORANGE_SHERBERT,
                        SOIL_COLOR.SKY_BLUE,
                        SOIL_COLOR.SUNSHINE_GREEN,
                        SOIL_COLOR.STRONG_PURPLE,
                        SOIL_COLOR.AQUAMARINE,
                        SOIL_COLOR.LIGHT_BLUE,
                        SOIL_COLOR.PURPLE,
                        SOIL_COLOR.GREYISH_BLUE,
                        SOIL_COLOR.RAINDROP_BLUE,
                        SOIL_COLOR.AQUA_BLUE,
                        SOIL_COLOR.NICE_BLUE,
                        SOIL_COLOR.SANDY_DAY,
                        SOIL_COLOR.GREEN_DAY}
        For Each soilValue In soilArray
            result(iCount) = SoilColorFromDictionary(soilValue)
            iCount += 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds the table once, with every enum value except MAX_COLORS, and then returns the cached
    ''' array on each later call.
    ''' </summary>
    Public Shared Function SoilColorTable() As System.Drawing.Color()
        Dim soilColors As Array
        Dim soilValue As SOIL_COLOR
        Dim soilCount As Integer

        If _soilColorTable Is Nothing Then
            soilColors = System.Enum.GetValues(GetType(SOIL_COLOR))
            ' Allocates one slot per enum value, including MAX_COLORS. Because the loop skips
            ' MAX_COLORS, the last slot is never assigned and keeps the default Color value.
            ReDim _soilColorTable(soilColors.Length - 1)

            soilCount = 0
            ' Enum.GetValues returns values sorted by their numeric value, so each color lands at
            ' its rank among the enum values. soilCount only advances on stored entries, which
            ' keeps the array packed.
            For Each soilValue In soilColors
                If soilValue <> SOIL_COLOR.MAX_COLORS Then
                    _soilColorTable(soilCount) = SoilColorFromDictionary(soilValue)
                    soilCount += 1
                End If
            Next
        End If

        Return _soilColorTable
    End Function

    ''' <summary>
    ''' Returns the names in the same enum order as SoilColorTable, without MAX_COLORS, built once
    ''' and then served from the cache.
    ''' </summary>
    Public Shared Function GetAllSoilColorNames() As List(Of String)
        Dim soilColors As Array
        Dim soilValue As SOIL_COLOR

        If (_soilNameTable Is Nothing) Then
            soilColors = System.Enum.GetValues(GetType(SOIL_COLOR))

            ' Presizes the list to the enum count, which is one more than the number of names it
            ' ends up holding.
            _soilNameTable = New List(Of String)(soilColors.Length)

            For Each soilValue In soilColors
                If soilValue <> SOIL_COLOR.MAX_COLORS Then
                    _soilNameTable.Add(SoilNameFromDictionary(soilValue))
                End If
            Next
        End If

        Return _soilNameTable
    End Function

    ''' <summary>
    ''' Scans the table in enum order and returns the first match. For duplicate colors the lower
    ''' enum value wins, and a color with no match falls back to CUSTOM_COLOR.
    ''' </summary>
    Public Shared Function NameFromColor(ByVal theColor As System.Drawing.Color) As SOIL_COLOR
        Dim nameCount As SOIL_COLOR

        For nameCount = SOIL_COLOR.CUSTOM_COLOR To CType(SOIL_COLOR.MAX_COLORS - 1, SOIL_COLOR)
            ' Color equality also compares the known-color state and name, not only ARGB. A named
            ' color such as Color.Black therefore does not match a FromArgb entry with the same
            ' channels. SoilColorTable() runs on each pass, but after the first call it only
            ' returns the cached array.
            If theColor = SoilColorTable()(nameCount) Then
                Return nameCount
            End If
        Next

        Return SOIL_COLOR.CUSTOM_COLOR
    End Function

    ''' <summary>
    ''' Reads the table slot whose position equals theName's numeric value. A value past the end of
    ''' the array throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function ColorFromName(ByVal theName As SOIL_COLOR) As System.Drawing.Color
        Return SoilColorTable()(theName)
    End Function

    ''' <summary>
    ''' Returns a pseudo-random enum value from 1 to MAX_COLORS - 1 inclusive, so value 0 and
    ''' MAX_COLORS itself never come back.
    ''' </summary>
    Public Shared Function RandomName() As SOIL_COLOR
        Dim result As Double

        ' Randomize with no argument reseeds from the system timer on every call.
        Randomize()
        ' Rnd() lies in [0,1), so result lies in [1, MAX_COLORS - 1). For example, Rnd() = 0 gives
        ' exactly 1, and Rnd() just under 1 gives just under MAX_COLORS - 1.
        result = CDbl(1 + (Rnd() * CInt(SOIL_COLOR.MAX_COLORS - 2)))
        ' CType from Double to the enum rounds to the nearest integer, with ties to even, rather
        ' than truncating. A value just under MAX_COLORS - 1 rounds up to it, and each end value
        ' gets roughly half the chance of an inner one.
        RandomName = CType(result, SOIL_COLOR)
    End Function

    ''' <summary>
    ''' The dictionary indexer throws KeyNotFoundException for a key with no entry, such as
    ''' MAX_COLORS.
    ''' </summary>
    Private Shared ReadOnly Property SoilNameFromDictionary(ByVal key As SOIL_COLOR) As String
        Get
            Dim value = _soilColorDictionary(key)
            Return value(0).ToString()
        End Get
    End Property

    ''' <summary>
    ''' DirectCast unboxes element 1 of the entry. It throws InvalidCastException if that element is
    ''' not a Color.
    ''' </summary>
    Private Shared ReadOnly Property SoilColorFromDictionary(ByVal key As SOIL_COLOR) As Color
        Get
            Dim value = _soilColorDictionary(key)
            Return DirectCast(value(1), Color)
        End Get
    End Property

End Class
End Namespace
