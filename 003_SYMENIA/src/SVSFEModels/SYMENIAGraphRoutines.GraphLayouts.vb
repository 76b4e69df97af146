Imports System.ComponentModel
Imports System.Xml.Serialization
Imports LZ4
Imports SYMENIA.FE
Imports SYMENIA.SVSFEModels
Imports SYMENIA.Utilities
Imports SYMENIA.VML
Imports SYMENIA.WinRFV3

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

    ''' <summary>
    ''' Appends every standard chart layout to _aa_Graph_list in the order written below. Nothing
    ''' here clears the list first, so a second call adds a second full set. List position does not
    ''' follow Graph_ID: the IDs jump from 30 to 43, so the entry at index 30 carries ID 43.
    ''' </summary>
    Private Shared Sub Add_aa_Graph_list()
        ' One Graph variable serves every block. Each block assigns all 34 fields in the same
        ' order, and a new block must do the same, because any field it leaves out keeps whatever
        ' value the block above it set.
        Dim Graph As New aa_Graph

        'Add each of the graphs in the list.

        Graph.Graph_ID = 1
        Graph.Description = "Grain-size Distribution"
        Graph.Title = "Grain-size Distribution"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Particle size"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        ' This X axis stays automatic yet still carries a nonzero range and nonzero division
        ' counts, which no other automatic axis in the list does; every other automatic axis
        ' leaves all four of those numbers at 0.
        Graph.X_Scale_Automatic = True
        ' A logarithmic axis cannot reach zero, so this minimum is 0.0001 and not the 0 used by
        ' the automatic layouts. The range 0.0001 to 100 covers six decades, from 10^-4 to 10^2.
        Graph.X_Scale_Minimum = 0.0001
        Graph.X_Scale_Maximum = 100
        ' Ten major and ten minor divisions are set on this X axis, and these are the only
        ' minor-division counts above 2 anywhere in the list; every other axis that sets divisions
        ' uses 2 minor steps.
        Graph.X_Major_Divisions = 10
        Graph.X_Minor_Divisions = 10
        ' Under the .NET custom pattern "#.0E+0", 0.0001 prints as "1.0E-4" and 100 as "1.0E+2".
        ' There is always one digit after the point, and the exponent always shows its sign.
        Graph.X_Label_Format = "#.0E+0"
        ' The units value "Grainsize" appears here on an X axis; the same string is the Y units
        ' value in layouts 51 and 61 and the leading part of the Y label in layouts 50, 51, 52 and
        ' 55.
        Graph.X_Label_Units = "Grainsize"
        ' Percent passing sits on a plain linear Y axis. Layout 55 stores the same words behind a
        ' "Grainsize" prefix and a tab, so the two Y_Label strings are not equal even though both
        ' axes share one fixed range.
        Graph.Y_Label = "Percent passing"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        ' The Y minor pen is None while the X minor pen above is Dash, so on this chart only the
        ' log axis carries dashed minor lines; layout 55 uses the same split between its two axes.
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        ' Percent passing is held to a fixed 0 to 100 range rather than fitted to the data. This
        ' layout and layout 55 share that vertical range.
        Graph.Y_Scale_Automatic = False
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 100
        ' Ten major divisions over 0 to 100 place a major grid line every 10 percent. Two minor
        ' divisions split each of those into steps of 5.
        Graph.Y_Major_Divisions = 10
        Graph.Y_Minor_Divisions = 2
        ' Y_Label_Format is "General" while the X axis uses the exponent pattern, so the two axes
        ' of this chart take different label formats even though both have explicit division
        ' counts.
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        ' The legend is on here but off in layout 55, so the single-set and multiple-set
        ' grain-size layouts differ in whether a legend is requested as well as in their X range
        ' and units.
        Graph.Legend = True
        ' Every layout in this list uses placement 6 except the shrinkage layouts 27 and 28, which
        ' use 4.
        Graph.Legend_Placement = 6
        ' Y_Log stays False, so equal steps of percent passing take equal heights: 10 and 20
        ' percent sit as far apart as 80 and 90, while on the log X axis 0.01 to 0.1 spans the
        ' same width as 10 to 100.
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        ' Each block ends with this Add, and the next block's Graph_ID assignment begins the
        ' following layout; keeping Add as the last statement of a block means every one of the 34
        ' fields is set before the entry is stored.
        _aa_Graph_list.Add(Graph)

        ' Layout 9 repeats this one with a different Description and Title. Its axes, grids,
        ' legend and log settings match, so a change to one belongs in the other.
        Graph.Graph_ID = 2
        Graph.Description = "USDA classification graph"
        ' Title is the empty string, making this the only layout with no title text at all; layout
        ' 9, which matches this one on every axis, grid, legend and log field, supplies a Title.
        Graph.Title = ""
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "% Clay"
        Graph.X_Label_Size = 14
        ' Major and minor grid pens are None on both axes. Layouts 2, 9 and 44 are the only ones
        ' in the list that draw no grid lines on either axis.
        Graph.X_Major_Grid_Pen_Style = labPenStyle.None
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        ' Automatic layouts leave the minimum, maximum and both division counts at 0. Only a few
        ' axes switch automatic scaling off: the Y axis of 1, 55 and 62, the X axis of 3, and both
        ' axes of 10. On those axes the numbers set the drawn range.
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' Both axes use "General" labels and automatic linear scales, so the clay and sand
        ' percentages are ranged from the data rather than held at 0 to 100 as percent passing is
        ' in layout 1.
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "% Sand"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        ' The legend is off. Seven layouts turn it off, namely 2, 3, 9, 10, 44, 54 and 55; every
        ' other layout in the list leaves it on.
        Graph.Legend = False
        Graph.Legend_Placement = 6
        ' Neither axis is logarithmic, so, unlike the log layouts, nothing in this layout keeps
        ' the automatic range from reaching zero percent on either axis.
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' This is one of three layouts with Uniform_Axis set; the other two are 53 and 54. The X
        ' axis is fixed here while the Y axis stays automatic.
        Graph.Graph_ID = 3
        Graph.Description = "Plasticity Chart"
        ' The Title begins with a tab character, as do the Titles of layouts 5 and 44, so it is
        ' not equal to the plain string "Plasticity Chart" in a string comparison.
        Graph.Title = vbTab + "Plasticity Chart"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Liquid limit"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        ' Fixing X at 0 to 100 while Y stays automatic means the liquid-limit axis keeps the same
        ' extent for every data set, and only the plasticity-index axis follows the data.
        Graph.X_Scale_Automatic = False
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 100
        ' Ten major divisions over 0 to 100 put a grid line every 10 of liquid limit. The 2 minor
        ' divisions halve that to every 5.
        Graph.X_Major_Divisions = 10
        Graph.X_Minor_Divisions = 2
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Plasticity index"
        Graph.Y_Label_Size = 14
        ' The Y axis draws dashed major lines only; because its scale is automatic, its minimum,
        ' maximum and both division counts are left at 0.
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        ' The legend is off here, as it is in layouts 2 and 9, the other layouts with automatic
        ' linear axes and no legend.
        Graph.Legend = False
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = True
        _aa_Graph_list.Add(Graph)

        ' Layouts 4 to 8 and 48 share the Description, the title text and the whole X axis. They
        ' differ in the Y label, and layout 7 also differs in Y units, so a change to the suction
        ' axis belongs in all six.
        Graph.Graph_ID = 4
        Graph.Description = "Soil-Water Characteristic Curve"
        ' Title equals Description in this layout; in layout 5 the Title differs only by a leading
        ' tab, and in 6, 7, 8 and 48 the Title is the same plain text as here.
        Graph.Title = "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        ' The "Soil suction" X label appears on many log-X layouts that all use "Stress" units: 4
        ' to 8, 19 to 21, 24, 25, 29, 43, 45, 48, 49, 58 and 59.
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' Under this pattern a suction of 1500 prints as "1.5E+3" and a suction of 0.5 as
        ' "5.0E-1".
        Graph.X_Label_Format = "#.0E+0"
        ' X_Label_Units is "Stress" on this suction axis, the same units value given to the
        ' normal-stress, mean-stress and effective-stress axes of the compression layouts 11 to
        ' 18.
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Volumetric water content"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        ' The Y minor pen is Dash in this group. Besides 4 to 8 and 48, only layouts 23 and 49
        ' draw a dashed Y minor grid; every other layout sets that pen to None.
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        ' The suction axis is logarithmic with a minimum of 0. This matters only while
        ' X_Scale_Automatic stays True; a fixed scale on a log axis needs a minimum above zero, as
        ' in layout 1.
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 5
        Graph.Description = "Soil-Water Characteristic Curve"
        Graph.Title = vbTab + "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' The X format and units repeat layout 4 exactly, so a suction of 10 labels as "1.0E+1"
        ' and one of 1234 as "1.2E+3" on both charts.
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The Y label begins with a tab, so this layout differs from layout 4 in two strings,
        ' Title and Y label, while every numeric and Boolean field matches.
        Graph.Y_Label = vbTab + "Saturation"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 6
        Graph.Description = "Soil-Water Characteristic Curve"
        Graph.Title = "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Only the Y label differs from layout 4. Layout 14 uses the same words with a trailing
        ' tab, plotted against normal stress instead of suction.
        Graph.Y_Label = "Grav. water content"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 7
        Graph.Description = "Soil-Water Characteristic Curve"
        Graph.Title = "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The Y label begins with a tab character, and Y_Label_Units below is "Compaction", a
        ' units value that no other layout in the list uses.
        Graph.Y_Label = vbTab + "Total density"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = "Compaction"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 8
        Graph.Description = "Soil-Water Characteristic Curve"
        Graph.Title = "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Units for this axis are written into the label text while Y_Label_Units stays empty.
        ' Layouts 10, 20, 21, 24, 25, 26, 45, 46 and 62 also carry their Y units inside the label
        ' in the same way.
        Graph.Y_Label = "Total unit weight (kN/m^3)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 9
        Graph.Description = "USDA classification"
        ' The Title starts with the word Graph and a tab, so Title and Description differ here,
        ' unlike layout 4 where the two strings are equal.
        Graph.Title = "Graph" + vbTab + "USDA Classification"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "% Clay"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.None
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "% Sand"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = False
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Both axes have fixed scales here. It is the only layout in the list with both scales
        ' fixed.
        Graph.Graph_ID = 10
        Graph.Description = "Volume mass plot from Marlowe's book"
        Graph.Title = "Volume-Mass Relations"
        Graph.Title_Size = 14
        ' No other layout in this list has a footnote.
        Graph.Footnote = "Dashed lines are constant total density"
        Graph.X_Label = "Gravimetric water content"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        ' The fixed 0 to 0.5 range treats gravimetric water content as a fraction, so a water
        ' content of 25 percent is plotted at 0.25; layout 27 instead labels its water content in
        ' percent with an automatic scale.
        Graph.X_Scale_Automatic = False
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0.5
        ' The range 0 to 0.5 in 5 major divisions places a line every 0.1 of water content. The 2
        ' minor divisions halve that to 0.05.
        Graph.X_Major_Divisions = 5
        Graph.X_Minor_Divisions = 2
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Dry density (kg/m^3)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = False
        ' The Y range begins at 700 rather than 0, so the fixed dry-density axis spends no height
        ' on values below 700 kg/m^3; a point at 650 would fall below the drawn range, and one at
        ' 2800 above it.
        Graph.Y_Scale_Minimum = 700
        Graph.Y_Scale_Maximum = 2700
        ' The range 700 to 2700 spans 2000, so 10 major divisions fall every 200 kg/m^3. The 2
        ' minor divisions fall every 100.
        Graph.Y_Major_Divisions = 10
        Graph.Y_Minor_Divisions = 2
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        ' The legend is off, so the Footnote string is the only text in this layout that describes
        ' the chart's dashed lines.
        Graph.Legend = False
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 11
        ' Many compression layouts share this Description, so it cannot pick out one layout.
        Graph.Description = "Compression plot of void ratio"
        ' The Title ends with a tab, as does layout 14's; every other layout titled Compression
        ' uses the plain word.
        Graph.Title = "Compression" + vbTab
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Effective Vertical Stress appears only in this layout. Layout 12 uses Mean Stress,
        ' layouts 13 to 18, 56 and 57 use Normal stress, and 47 uses Normal stress followed by a
        ' tab.
        Graph.X_Label = "Effective Vertical Stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        ' Layout 11 keeps a dashed X minor grid. The other normal-stress and mean-stress
        ' compression layouts that follow use None.
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' Under the exponent pattern a stress of 200 labels as "2.0E+2" and one of 3200 as
        ' "3.2E+3", so stresses across several decades share one label width.
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Void Ratio stays on a linear Y axis against log stress; layouts 11 and 12 share this Y
        ' label exactly, capital R included.
        Graph.Y_Label = "Void Ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 12
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' This layout matches 11 except for the Mean Stress label and the absent X minor grid.
        Graph.X_Label = "Mean Stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The capital R matches layout 11, while layouts 27, 28 and 29 write "Void ratio"; an
        ' ordinal, case-sensitive string comparison treats the two spellings as different labels.
        Graph.Y_Label = "Void Ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 13
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Layouts 13 to 17 keep this X axis, grid pens and legend and change the Y label, with 15
        ' to 17 also switching the Y format to six decimals; layout 18 adds a log Y axis and the
        ' exponent format as well.
        Graph.Y_Label = "Volumetric water content"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 14
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression" + vbTab
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The trailing tab is part of the stored label text; layout 6 holds the same words without
        ' it, so the two Y labels are not equal strings.
        Graph.Y_Label = "Grav. water content" + vbTab
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 15
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Cc is plotted on a linear Y axis against log normal stress; its automatic scale leaves
        ' minimum, maximum and both division counts at 0.
        Graph.Y_Label = "Cc"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' "#0.000000" always shows six decimals and at least one integer digit. For example,
        ' 0.0125 prints as "0.012500" and 3 prints as "3.000000".
        Graph.Y_Label_Format = "#0.000000"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        ' X is logarithmic while Y is linear, so stresses of 10, 100 and 1000 sit at equal spacing
        ' along the X axis while Cc values are spaced in proportion to their size.
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 16
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Layouts 15, 16 and 17 differ only in this Y label, which reads Cc, av and mv in turn;
        ' every other field, including the six-decimal Y format, is the same in all three.
        Graph.Y_Label = "av"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' This uses the same six-decimal pattern as layout 15. A small coefficient such as 0.0004
        ' still shows as "0.000400" and does not collapse to zero.
        Graph.Y_Label_Format = "#0.000000"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 17
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "mv"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' Layouts 15, 16, 17 and 19 are the only ones with this six-decimal Y format. A value of
        ' 0.0000004 rounds to "0.000000" under it, so anything that small shows as zero.
        Graph.Y_Label_Format = "#0.000000"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 18
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' E modulus is the only compression-group Y quantity placed on a log axis; in the whole
        ' list only layouts 18, 23 and 43 set Y_Log.
        Graph.Y_Label = "E modulus"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' The Y axis uses the exponent pattern here, so a modulus of 25000 prints as "2.5E+4".
        Graph.Y_Label_Format = "#.0E+0"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        ' Both axes are logarithmic in this layout and in layout 43. With an automatic scale, no
        ' value on either axis can be drawn at or below zero.
        Graph.Y_Log = True
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 19
        Graph.Description = "Slope of SWCC"
        Graph.Title = "Slope of Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Change in volumetric water content"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        ' Unlike layouts 4 to 8, the Y minor pen is None here, although the X axis is the same
        ' suction axis with dashed major and minor lines.
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' Six fixed decimals keep small slope values readable. A change of 0.00035 shows as
        ' "0.000350".
        Graph.Y_Label_Format = "#0.000000"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 20
        ' Layouts 20 and 21 differ only in Description, Title and Y label; each plots a quantity
        ' on a linear Y axis with "General" labels against log suction.
        Graph.Description = "Thermal conductivity graph"
        Graph.Title = "Thermal Conductivity"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Conductivity (W/m.C)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 21
        Graph.Description = "Specific heat graph"
        Graph.Title = "Specific Heat"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Volumetric specific heat (J/m^3.C)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 22
        Graph.Description = "Unfrozen volumetric water content graph"
        Graph.Title = "Unfrozen Water Content"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' The X label reads temperature below freezing, so larger X values mean colder conditions;
        ' on this log axis a reading of 0 degrees below freezing cannot be placed.
        Graph.X_Label = "Temperature below freezing (deg)"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        ' A log axis holds only positive values, which fits an axis measured as degrees below
        ' freezing. This log axis keeps the "General" format, where the suction axes use the
        ' exponent pattern.
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        ' X_Label_Units holds two tab characters rather than an empty string, so
        ' String.IsNullOrEmpty returns False for it while String.IsNullOrWhiteSpace returns True.
        Graph.X_Label_Units = vbTab + vbTab
        Graph.Y_Label = "Unfrozen volumetric w/c"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 23
        Graph.Description = "Graph of conductivity vs. void ratio"
        Graph.Title = "Permeability vs Void Ratio"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Void ratio runs along a linear X axis and conductivity k along the log Y axis, so
        ' conductivities of 1E-6 and 1E-5 sit one decade apart while void ratios step evenly.
        Graph.X_Label = "Void ratio"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = vbTab + "k"
        Graph.Y_Label_Size = 1
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        ' Both Y grid pens are Dash, giving this log conductivity axis minor lines that the
        ' conductivity axis of layout 43 does not have.
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' A conductivity of 0.000001 prints as "1.0E-6" under this pattern.
        Graph.Y_Label_Format = "#.0E+0"
        ' Y_Label_Units "Permeability" appears only here and in layout 43, and both use it on an
        ' exponent-formatted log Y axis.
        Graph.Y_Label_Units = "Permeability"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        ' This is the only layout with a linear X axis and a logarithmic Y axis.
        Graph.Y_Log = True
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 24
        Graph.Description = "Diffusion equation graph"
        Graph.Title = "Coefficient of Diffusion"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Coeff. of diffusion (m^2/s)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' Y labels stay "General" here, where layouts 23 and 43 format their conductivity axes
        ' with the exponent pattern.
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 25
        ' Layouts 25 and 26 share Title, Y label and scales and differ in the X quantity: suction
        ' here, net normal effective stress in layout 26.
        Graph.Description = "Shear strength vs. suction"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Shear strength (kPa)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 26
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Net normal effective stress stays on a log X axis with exponent labels, whereas layouts
        ' 53 and 54 put net normal stress on a linear axis with "General" labels.
        Graph.X_Label = "Net normal effective stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Shear strength (kPa)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 27
        Graph.Description = "Shrinkage void ratio plot"
        Graph.Title = "Shrinkage"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' The X label states percent, matching the "#00.0" pattern below; 100.04 prints as
        ' "100.0", because the pattern sets a minimum of two integer digits and never drops extra
        ' ones.
        Graph.X_Label = "Gravimetric water content (%)"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' "#00.0" pads to two integer digits and rounds to one decimal. For example, 7.5 prints as
        ' "07.5" and 12.34 as "12.3".
        Graph.X_Label_Format = "#00.0"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Void ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        ' Placement 4 is used here and in layout 28. Every other layout in the list uses 6.
        Graph.Legend_Placement = 4
        ' Both axes are linear here, so water contents of 10 and 20 percent sit as far apart as 30
        ' and 40, unlike the log suction axis of layout 29.
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 28
        Graph.Description = "Shrinkage wGs plot"
        Graph.Title = "Shrinkage"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Layout 28 matches 27 except for the wGs X label.
        Graph.X_Label = "wGs"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        ' Only layouts 27 and 28 use the "#00.0" pattern; under it 3.14 prints as "03.1" and 45 as
        ' "45.0".
        Graph.X_Label_Format = "#00.0"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Void ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 4
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 29
        Graph.Description = "Shrinkage evoid plot"
        Graph.Title = "Shrinkage"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Layout 29 keeps the Shrinkage title and void-ratio Y axis of 27 and 28 but moves X to
        ' log suction with exponent labels, a dashed X minor grid and legend placement 6.
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Void ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 30
        Graph.Description = "Compaction curve"
        Graph.Title = "Compaction"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Gravimetric water content"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        ' The Y label ends in a tab, and Y_Label_Units below is "Density", a units value that no
        ' other layout uses.
        Graph.Y_Label = "Dry density" + vbTab
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = "Density"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        ' Both axes are linear and automatic here, unlike layout 10, which also plots dry density
        ' against gravimetric water content but fixes both ranges.
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Both axes are logarithmic. A conductivity of 0.00002 labels as "2.0E-5", and a suction
        ' of 100 labels as "1.0E+2".
        Graph.Graph_ID = 43
        ' Once this entry is added it sits at list index 30. From here on the index equals
        ' Graph_ID minus 13, while for IDs 1 to 30 it equals Graph_ID minus 1, so ID 62 ends at
        ' index 49.
        Graph.Description = "Permeability graph"
        Graph.Title = "Hydraulic Conductivity"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        ' The X minor pen is None here, as in layouts 58 and 59, while most other suction layouts,
        ' such as 4 to 8 and 19 to 21, draw a dashed X minor grid.
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The Y label is the single letter k as in layout 23, but without that layout's leading
        ' tab, so the two labels are not equal strings.
        Graph.Y_Label = "k"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "#.0E+0"
        Graph.Y_Label_Units = "Permeability"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = True
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' This layout turns off every label, grid and the legend. Both scales stay automatic and
        ' linear.
        Graph.Graph_ID = 44
        Graph.Description = "Piper Plot"
        Graph.Title = vbTab + "Piper Plot"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = ""
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.None
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = ""
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = False
        Graph.Legend_Placement = 6
        ' Both log flags are False, so nothing in this layout keeps its automatic ranges from
        ' including zero or negative values.
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 45
        ' Layouts 45 and 46 share Title and Y axis. Layout 45 plots against suction with exponent
        ' labels and "Stress" units; 46 plots against concentration with "General" labels and no
        ' units value.
        Graph.Description = "Adsorption constant concentration"
        Graph.Title = "Coefficient of Adsorption"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Coeff. of adsorption (mg/kg)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 46
        Graph.Description = "Adsorption constant suction"
        Graph.Title = "Coefficient of Adsorption"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' A log X axis paired with the "General" format means concentrations print as plain
        ' numbers rather than in exponent form.
        Graph.X_Label = "Concentration (kg/m^3)"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Coeff. of adsorption (mg/kg)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 47
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' The X label carries a trailing tab, so it does not equal the "Normal stress" string used
        ' by layouts 13 to 18, 56 and 57.
        Graph.X_Label = "Normal stress" + vbTab
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' Specific volume is void ratio plus one, as the label states, so a void ratio of 0.8
        ' plots here at 1.8.
        Graph.Y_Label = "Specific Volume (1+e)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 48
        Graph.Description = "Soil-Water Characteristic Curve"
        Graph.Title = "Soil-Water Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Normalized w/c"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 49
        ' Layout 49 copies the axes and grids of the soil-water layouts, including the dashed Y
        ' minor pen, but has its own Description and Title and plots volumetric air content.
        Graph.Description = "Soil-Air Characteristic Curve"
        Graph.Title = "Soil-Air Characteristic Curve"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Volumetric air content"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Layouts 50 to 52 share a linear horizontal-displacement X axis and differ in the Y label
        ' and Y units.
        Graph.Graph_ID = 50
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        ' Layouts 50 to 54 all keep a linear X axis with "General" labels; 50 to 52 plot against
        ' horizontal displacement, and 53 and 54 against net normal stress.
        Graph.X_Label = "Horizontal displacement"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        ' The Y label places "Grainsize" and a tab before the words Shear strength, as layouts 51,
        ' 52 and 55 do before their own Y label words.
        Graph.Y_Label = "Grainsize" + vbTab + "Shear strength"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = "Stress"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 51
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Horizontal displacement"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Grainsize" + vbTab + "Vertical Displacement"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        ' Y_Label_Units is "Grainsize" here and in layout 61, while layout 50 uses "Stress" and
        ' layout 52 leaves it empty.
        Graph.Y_Label_Units = "Grainsize"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 52
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Horizontal displacement"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = ""
        Graph.Y_Label = "Grainsize" + vbTab + "Void ratio"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Layouts 53 and 54 both set Uniform_Axis and differ only in the Y label text and in the
        ' legend, which 54 turns off.
        Graph.Graph_ID = 53
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Net normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        ' X and Y both carry "Stress" units here and in layout 54, the only layouts where the two
        ' axes share one units value.
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = vbTab + "Shear strength" + vbTab
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = "Stress"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        ' Uniform_Axis is set with both scales automatic and linear, in contrast to layout 3,
        ' where the X scale is fixed at 0 to 100.
        Graph.Uniform_Axis = True
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 54
        Graph.Description = "Shear strength vs. effective stress"
        Graph.Title = "Shear strength"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Net normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "General"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Shear strength"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = "Stress"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        ' The legend is off in this layout alone among layouts 50 to 54.
        Graph.Legend = False
        Graph.Legend_Placement = 6
        Graph.X_Log = False
        Graph.Y_Log = False
        Graph.Uniform_Axis = True
        _aa_Graph_list.Add(Graph)

        ' This matches layout 1 on the Y axis, fixed at 0 to 100 with the same divisions. Its X
        ' axis keeps no explicit range or units, and the legend is off.
        Graph.Graph_ID = 55
        Graph.Description = "Multiple Grain-size Distribution"
        Graph.Title = "Grain-size Distribution"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Particle size"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = ""
        ' The Y label puts "Grainsize" and a tab before Percent passing, so it is not equal to the
        ' Y label of layout 1, though both axes are fixed at the same 0 to 100 range.
        Graph.Y_Label = "Grainsize" + vbTab + "Percent passing"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = False
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 100
        ' As in layout 1, 10 major divisions put a line every 10 percent, and the 2 minor
        ' divisions put one every 5.
        Graph.Y_Major_Divisions = 10
        Graph.Y_Minor_Divisions = 2
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = False
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Layouts 56 and 57 differ only in the Y label, Lambda and Kappa.
        Graph.Graph_ID = 56
        ' This Description is shared by layouts 56, 57 and 60 and differs from the "Compression
        ' plot of void ratio" used by 11 to 18, 47, 58 and 59.
        Graph.Description = "Compression plot of slope of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        ' Unlike layouts 12 to 18, the X minor pen is Dash here, as it is in layout 11.
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Lambda"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 57
        Graph.Description = "Compression plot of slope of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Kappa"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        ' Lambda and Kappa use "General" Y labels, unlike the six-decimal format given to Cc, av
        ' and mv in layouts 15 to 17.
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Layouts 58 and 59 share the suction X axis and differ in the Y label.
        Graph.Graph_ID = 58
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "m2s" + vbTab
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        ' Z_Label holds a tab here; every other layout sets it to the empty string, and
        ' Z_Label_Size is 0 in all of them.
        Graph.Z_Label = vbTab
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 59
        Graph.Description = "Compression plot of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Soil suction"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = vbTab + "m1w" + vbTab
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 60
        ' The Description matches layouts 56 and 57, yet this layout plots against net normal
        ' stress and its X minor pen is None, so the X axes of the three differ.
        Graph.Description = "Compression plot of slope of void ratio"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Net normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "m1s"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        ' Layouts 60 to 62 share the net normal stress X axis.
        Graph.Graph_ID = 61
        Graph.Description = "Compression plot of compression sample height"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Net normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        Graph.Y_Label = "Sample height"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.Y_Scale_Automatic = True
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 0
        Graph.Y_Major_Divisions = 0
        Graph.Y_Minor_Divisions = 0
        Graph.Y_Label_Format = "General"
        ' Y_Label_Units "Grainsize" also appears in layout 51; layout 62 below leaves this field
        ' empty and states percent in its label instead.
        Graph.Y_Label_Units = "Grainsize"
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        _aa_Graph_list.Add(Graph)

        Graph.Graph_ID = 62
        Graph.Description = "Compression plot of compression sample ht. By %"
        Graph.Title = "Compression"
        Graph.Title_Size = 14
        Graph.Footnote = ""
        Graph.X_Label = "Net normal stress"
        Graph.X_Label_Size = 14
        Graph.X_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.X_Minor_Grid_Pen_Style = labPenStyle.None
        Graph.X_Scale_Automatic = True
        Graph.X_Scale_Minimum = 0
        Graph.X_Scale_Maximum = 0
        Graph.X_Major_Divisions = 0
        Graph.X_Minor_Divisions = 0
        Graph.X_Label_Format = "#.0E+0"
        Graph.X_Label_Units = "Stress"
        ' The label says percent while the fixed range is 0 to 1, so a height of 85 percent lies
        ' inside the range only when supplied as 0.85; a value of 85 falls far above the fixed
        ' maximum.
        Graph.Y_Label = "Sample height (%)"
        Graph.Y_Label_Size = 14
        Graph.Y_Major_Grid_Pen_Style = labPenStyle.Dash
        Graph.Y_Minor_Grid_Pen_Style = labPenStyle.None
        ' This is the only compression layout with a fixed Y scale.
        Graph.Y_Scale_Automatic = False
        Graph.Y_Scale_Minimum = 0
        Graph.Y_Scale_Maximum = 1
        ' Over the fixed 0 to 1 range, 10 major divisions fall every 0.1 and the 2 minor divisions
        ' every 0.05.
        Graph.Y_Major_Divisions = 10
        Graph.Y_Minor_Divisions = 2
        Graph.Y_Label_Format = "General"
        Graph.Y_Label_Units = ""
        Graph.Z_Label = ""
        Graph.Z_Label_Size = 0
        Graph.Legend = True
        Graph.Legend_Placement = 6
        Graph.X_Log = True
        Graph.Y_Log = False
        Graph.Uniform_Axis = False
        ' This is the final Add. If the list was empty before the call, it now holds 50 entries at
        ' indexes 0 to 49, with ID 62 last.
        _aa_Graph_list.Add(Graph)
    End Sub

End Class
End Namespace
