' Holds a set of partial safety factors chosen by a design standard. Each factor property returns
' a fixed table value for the chosen standard, and returns its stored backing field only when the
' standard is USER. Setting a factor always writes the backing field, so values entered under any
' standard wait until DesignStardard is switched to USER. Switching away again hides them without
' erasing them. getStardandName gives a display label for the same selection, and Clone copies the
' selection together with every stored field; a new instance starts at NONE, where every factor
' reads 1.
Namespace SVSFEModels.EvneRa.Common

    ''' <summary>
    ''' Marked Serializable, so the runtime's field-based serialization stores _designStardard and
    ''' the raw backing fields rather than the table values the getters compute; a round trip
    ''' restores the user values as well as the selection.
    ''' </summary>
    <Serializable> Public Class Eurocode7
        ''' <summary>
        ''' Selects which column of factor values the getters read. USER is the only member whose
        ''' factors come from backing fields instead of constants. Each getter and getStardandName
        ''' has one case per member here, so adding a member means adding a case to every one of
        ''' them.
        ''' </summary>
        Public Enum DESIGN_STANDARD
            NONE
            APP1_C1
            APP1_C2
            APP2
            APP3
            BS_8006
            USER
        End Enum

        ''' <summary>
        ''' Labels the two kinds of action; the factor properties split the same way into
        ''' F_Permanent_* and F_Variable_* pairs.
        ''' </summary>
        Public Enum LOAD_ACTION
            PERMANENT
            VARIABLE
        End Enum



        ''' <summary>
        ''' Returns an independent instance: every field is a Single or an enum value, so later sets
        ''' on either object do not reach the other. The setters only write backing fields, so the
        ''' order of the initializer entries does not change the result.
        ''' </summary>
        Public Function Clone() As Eurocode7
            ' Each value is read from its backing field, so the copy keeps this instance's stored
            ' user values whatever standard is active. A copy of an APP1_C1 instance later
            ' switched to USER reads the F_Permanent_U value the source had stored.
            Dim bf As New Eurocode7() With {.DesignStardard = Me.DesignStardard,
                .F_Anchorage_Bond_Strength = Me._F_Anchorage_Bond_Strength,
                        .F_Anchorage_Compressive_Strength = Me._F_Anchorage_Compressive_Strength,
                        .F_Anchorage_Shear_Strength = Me._F_Anchorage_Shear_Strength,
                        .F_Anchorage_Tensile_Strength = Me._F_Anchorage_Tensile_Strength,
                        .F_Earth_Resistance = Me._F_Eartch_Resistence,
                        .F_Material_C = Me._F_Material_c,
                        .F_Material_Cu = Me._F_Material_Cu,
                        .F_Material_Other_ShearStrength = Me._F_Material_S,
                        .F_Material_Phi = Me._F_Material_Phi,
                        .F_Material_Weight_Density = Me._F_Material_Density,
                        .F_Permanent_F = Me._F_Permanent_F,
                        .F_Permanent_U = Me._F_Permanent_U,
                        .F_Seismic = Me._F_Seismic,
                        .F_Soil_Unit_Mass_F = Me._F_Soil_Mass_F,
                        .F_Soil_Unit_Mass_U = Me._F_Soil_Mass_U,
                        .F_Variable_F = Me._F_Variable_F,
                        .F_Variable_U = Me._F_Variable_U}

            Return bf
        End Function

        ''' <summary>
        ''' Starts at NONE, so until a caller picks a standard every factor getter returns 1 and
        ''' getStardandName returns an empty string.
        ''' </summary>
        Private _designStardard As DESIGN_STANDARD = DESIGN_STANDARD.NONE
        ''' <summary>
        ''' Backing fields read only under USER, each starting at 1, so switching to USER before
        ''' entering values gives the same factors as NONE. The U and F suffix pairs for permanent,
        ''' variable and soil unit mass are stored and returned independently of each other.
        ''' </summary>
        Private _F_Permanent_U As Single = 1
        Private _F_Permanent_F As Single = 1
        Private _F_Variable_U As Single = 1
        Private _F_Variable_F As Single = 1
        Private _F_Material_c As Single = 1
        Private _F_Material_Phi As Single = 1
        Private _F_Material_Cu As Single = 1
        Private _F_Material_Density As Single = 1
        Private _F_Material_S As Single = 1
        Private _F_Eartch_Resistence As Single = 1
        Private _F_Anchorage_Tensile_Strength As Single = 1
        Private _F_Anchorage_Shear_Strength As Single = 1
        Private _F_Anchorage_Compressive_Strength As Single = 1
        Private _F_Anchorage_Bond_Strength As Single = 1
        Private _F_Seismic As Single = 1
        Private _F_Soil_Mass_U As Single = 1
        Private _F_Soil_Mass_F As Single = 1


        ''' <summary>
        ''' Maps the current standard to a display label. NONE, and any value outside the enum,
        ''' falls to Case Else, so an empty result means no named standard is selected.
        ''' </summary>
        Public Function getStardandName() As String
            Select Case Me.DesignStardard

                Case Eurocode7.DESIGN_STANDARD.APP1_C1
                    Return "Design Approach 1, Combination 1"
                Case Eurocode7.DESIGN_STANDARD.APP1_C2
                    Return "Design Approach 1, Combination 2"
                Case Eurocode7.DESIGN_STANDARD.APP2
                    Return "Design Approach 2"
                Case Eurocode7.DESIGN_STANDARD.APP3
                    Return "Design Approach 3"
                Case Eurocode7.DESIGN_STANDARD.BS_8006
                    Return "BS 8006-1:2010 Section 7 - Reinforced Slopes"
                Case Eurocode7.DESIGN_STANDARD.USER
                    Return "Design Approach - User Defined"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Changing the standard changes what every factor getter returns at once but leaves the
        ''' backing fields untouched. Example: set F_Permanent_U to 1.2 under APP1_C1 and a read
        ''' gives 1.35; set DesignStardard to USER and the same read gives 1.2.
        ''' </summary>
        Public Property DesignStardard() As DESIGN_STANDARD
            Get
                Return _designStardard
            End Get
            Set(ByVal value As DESIGN_STANDARD)
                _designStardard = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the table value for the active standard. The Double literals such as 1.35 are
        ''' narrowed to Single on return, so the caller gets the nearest Single rather than exactly
        ''' 1.35.
        ''' </summary>
        Public Property F_Permanent_U() As Single
            Get
                ' A value outside the enum matches no case, and the getter then ends without a
                ' Return and yields Single's default of 0; the same holds for every factor getter
                ' below.
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.35
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.35
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        ' Written 1.0 here while other cases write 1; both convert to the same
                        ' Single, so APP1_C2 and APP3 give identical permanent factors.
                        Return 1.0
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.2
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Permanent_U
                End Select
            End Get
            Set(ByVal value As Single)
                ' No range check is made. Zero, negative or NaN values are stored as given, under
                ' whatever standard is active, and show up only once DesignStardard is USER.
                _F_Permanent_U = value
            End Set
        End Property

        ''' <summary>
        ''' Every fixed standard returns 1 here, so this factor differs from 1 only under USER with
        ''' a stored value other than 1.
        ''' </summary>
        Public Property F_Permanent_F() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.0
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Permanent_F
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Permanent_F = value
            End Set
        End Property

        ''' <summary>
        ''' Fixed values pair with F_Permanent_U. APP1_C1 and APP2 give 1.35 and 1.5, APP1_C2 and
        ''' APP3 give 1 and 1.3, and BS_8006 gives 1.2 and 1.3.
        ''' </summary>
        Public Property F_Variable_U() As Single
            Get
                Select Case Me.DesignStardard

                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.3
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.3
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.3
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Variable_U
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Variable_U = value
            End Set
        End Property

        ''' <summary>
        ''' The only getter whose fixed values include 0. The four design approaches return 0, while
        ''' NONE and BS_8006 return 1.
        ''' </summary>
        Public Property F_Variable_F() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 0
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 0
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 0
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 0
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Variable_F
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Variable_F = value
            End Set
        End Property

        ''' <summary>
        ''' APP1_C2 and APP3 share 1.25. BS_8006 returns 1.6, the largest fixed value anywhere in
        ''' this class, and is the only standard where this table differs from F_Material_Phi.
        ''' </summary>
        Public Property F_Material_C() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1

                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.6
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Material_c
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Material_c = value
            End Set
        End Property

        ''' <summary>
        ''' Same fixed values as F_Material_Other_ShearStrength for every standard: 1.25 under
        ''' APP1_C2 and APP3, and 1 elsewhere.
        ''' </summary>
        Public Property F_Material_Phi() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1

                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Material_Phi
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Material_Phi = value
            End Set
        End Property

        ''' <summary>
        ''' Follows the F_Material_Phi pattern with 1.4 in place of 1.25; only APP1_C2 and APP3
        ''' depart from 1.
        ''' </summary>
        Public Property F_Material_Cu() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.4
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.4
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Material_Cu
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Material_Cu = value
            End Set
        End Property

        ''' <summary>
        ''' Every fixed standard returns 1, so only a USER value stored in _F_Material_Density can
        ''' make this differ from 1.
        ''' </summary>
        Public Property F_Material_Weight_Density() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Material_Density
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Material_Density = value
            End Set
        End Property

        ''' <summary>
        ''' Values match F_Material_Phi case by case, but the two tables are separate code, so
        ''' editing one does not carry over to the other.
        ''' </summary>
        Public Property F_Material_Other_ShearStrength() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1.25
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.0
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Material_S
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Material_S = value
            End Set
        End Property

        ''' <summary>
        ''' APP2 is the only fixed standard that departs from 1 here, returning 1.1.
        ''' </summary>
        Public Property F_Earth_Resistance() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Eartch_Resistence
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Eartch_Resistence = value
            End Set
        End Property

        ''' <summary>
        ''' The tensile, shear and compressive anchorage getters hold identical tables. They return
        ''' 1.1 under APP1_C1, APP1_C2 and APP2, 1 under APP3, and 1.5 under BS_8006.
        ''' </summary>
        Public Property F_Anchorage_Tensile_Strength() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Anchorage_Tensile_Strength
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Anchorage_Tensile_Strength = value
            End Set
        End Property

        ''' <summary>
        ''' Same table as F_Anchorage_Tensile_Strength; each is backed by its own field, so USER
        ''' values for the two can differ.
        ''' </summary>
        Public Property F_Anchorage_Shear_Strength() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.1

                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Anchorage_Shear_Strength
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Anchorage_Shear_Strength = value
            End Set
        End Property

        ''' <summary>
        ''' Same table as the tensile and shear anchorage getters, read from its own backing field
        ''' under USER.
        ''' </summary>
        Public Property F_Anchorage_Compressive_Strength() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Anchorage_Compressive_Strength
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Anchorage_Compressive_Strength = value
            End Set
        End Property

        ''' <summary>
        ''' Matches the other anchorage tables except under BS_8006, which returns 1.3 here instead
        ''' of 1.5.
        ''' </summary>
        Public Property F_Anchorage_Bond_Strength() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1.1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.3
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Anchorage_Bond_Strength
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Anchorage_Bond_Strength = value
            End Set
        End Property


        ''' <summary>
        ''' All fixed standards return 1, so this factor departs from 1 only when USER is active and
        ''' _F_Seismic holds something else.
        ''' </summary>
        Public Property F_Seismic() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Seismic
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Seismic = value
            End Set
        End Property

        ''' <summary>
        ''' BS_8006 is the only fixed standard that returns other than 1, at 1.5, while the paired
        ''' F_Soil_Unit_Mass_F stays 1 under every fixed standard.
        ''' </summary>
        Public Property F_Soil_Unit_Mass_U() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1.5
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Soil_Mass_U
                End Select
            End Get
            Set(ByVal value As Single)
                _F_Soil_Mass_U = value
            End Set
        End Property

        ''' <summary>
        ''' Every fixed standard returns 1, as with F_Permanent_F; only a USER value in
        ''' _F_Soil_Mass_F changes it.
        ''' </summary>
        Public Property F_Soil_Unit_Mass_F() As Single
            Get
                Select Case Me.DesignStardard
                    Case Eurocode7.DESIGN_STANDARD.NONE
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C1
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP1_C2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP2
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.APP3
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.BS_8006
                        Return 1
                    Case Eurocode7.DESIGN_STANDARD.USER
                        Return _F_Soil_Mass_F
                End Select
            End Get
            Set(ByVal value As Single)
                ' Stored whatever the standard and read back only under USER; Clone copies this
                ' field directly, so the copy keeps it even if the source is not in USER mode.
                _F_Soil_Mass_F = value
            End Set
        End Property

    End Class

End Namespace
