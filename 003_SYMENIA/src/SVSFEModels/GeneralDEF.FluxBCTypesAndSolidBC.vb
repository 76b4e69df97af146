' Adds boundary-condition logic to two classes nested in GeneralDEF. BC_FLUX_HEAT_CHEM stores one
' BCType number and reads it through the product chosen by a software ID. The indexed BCUserType
' property maps that number to and from a shared user-level type through SVSBCSettings, and most
' query and display methods branch on that user type. The product getters instead cast the same
' number straight to each product's own enum. BC_SOLID keeps per-direction settings, free and
' displacement lists, and the geometry IDs a solid condition applies to, and its Clone builds a
' copy whose lists are independent of the source.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SVSFEModels
    Partial Public Class GeneralDEF

        ''' <summary>
        ''' Boudary condition definition (as defined in SVFlux)
        ''' </summary>
        Partial Public Class BC_FLUX_HEAT_CHEM : Implements ICloneable

            ''' <summary>
            ''' Only Single is declared as an item type, so the XmlSerializer writes and reads back
            ''' only Single values from this list.
            ''' </summary>
            ' <XmlArray("Data")>
            ' <XmlArrayItem("D", GetType(Single))>
            ' Public BCData As ArrayList

            ''' <summary>
            ''' Climate-related values of BCType; climate is 14 in every product's BC type enum.
            ''' </summary>
            Public Enum ClimateRelatedBCType As Integer
                CBC = 14
            End Enum


            ''' <summary>
            ''' Not serialized because it holds no state of its own: every get and set goes through
            ''' BCType, which is what persists. Being the Default property, it can be written as
            ''' bc(softwareID), and the same stored BCType can give different user types for
            ''' different products.
            ''' </summary>
            <XmlIgnore()>
            Default Public Property BCUserType(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As SVSBCSettings.USER_BC_TYPE
                Get
                    ' The product and the stored BCType together pick the user type, so switching
                    ' softwareID changes the result without any change to this object.
                    Return SVSBCSettings.UserBCFromProductBC(softwareID, Me.BCType)
                End Get
                Set(value As SVSBCSettings.USER_BC_TYPE)
                    ' Writing a user type stores the matching product-specific value, so a later
                    ' read with a different softwareID may map to an unrelated user type.
                    Me.BCType = SVSBCSettings.ProductBCFromUserBC(softwareID, value)
                End Set
            End Property



            ''' <summary>
            ''' True when staging is off, or when the stage list holds True at stageIndex. For
            ''' example, with blnStage_CBC True and a list {False, True}, index 1 gives True, index
            ''' 0 gives False, and index 2 gives False because Count 2 is not greater than 2.
            ''' </summary>
            Public Function IsInStage(ByVal stageIndex As Integer) As Boolean
                ' The Nothing check and the Count comparison come before the indexer, and
                ' OrElse/AndAlso short-circuit, so a missing or short list yields False instead of
                ' an exception whenever staging is on.
                If Me.blnStage_CBC = False OrElse (Not StageValueList_CBC Is Nothing AndAlso Me.StageValueList_CBC.Count > stageIndex AndAlso
                   Me.StageValueList_CBC(stageIndex) = True) Then
                    Return True
                Else
                    Return False
                End If
            End Function


            ''' <summary>
            ''' Each of the four supported products casts BCType to its own enum and compares it
            ''' with that enum's None member. Any other software ID falls through to the exception.
            ''' </summary>
            Public Function Is_SurfaceNoBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                    Return (GetSVFluxBCType() = SVSBCSettings.BC_TYPE_SVFLUX.None)
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                    Return (GetSVHeatBCType() = SVSBCSettings.BC_TYPE_SVHEAT.None)
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                    Return (GetSVAirFlowBCType() = SVSBCSettings.BC_TYPE_SVAIRFLOW.None)
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    Return (GetChemFluxBCType() = SVSBCSettings.BC_TYPE_CHEMFLUX.None)
                End If

                ' Reached only for software IDs outside the four branches above. The message
                ' carries the numeric value of the ID.
                Throw New NotSupportedException("Not support the method of Is_ContinueBC for softwareId" & CInt(softwareID))

            End Function

            ''' <summary>
            ''' This and the next three getters reinterpret the same stored number under a different
            ''' product enum, so the result only makes sense for the product the BC was set up for.
            ''' </summary>
            Public Function GetSVFluxBCType() As SVSBCSettings.BC_TYPE_SVFLUX
                Return CType(Me.BCType, SVSBCSettings.BC_TYPE_SVFLUX)
            End Function

            Public Function GetSVHeatBCType() As SVSBCSettings.BC_TYPE_SVHEAT
                Return CType(Me.BCType, SVSBCSettings.BC_TYPE_SVHEAT)
            End Function

            Public Function GetSVAirFlowBCType() As SVSBCSettings.BC_TYPE_SVAIRFLOW
                Return CType(Me.BCType, SVSBCSettings.BC_TYPE_SVAIRFLOW)
            End Function

            Public Function GetChemFluxBCType() As SVSBCSettings.BC_TYPE_CHEMFLUX
                Return CType(Me.BCType, SVSBCSettings.BC_TYPE_CHEMFLUX)
            End Function

            ''' <summary>
            ''' Display text comes from SVSBCSettings, keyed by the product and the stored BCType.
            ''' </summary>
            Public Function DisplayName(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As String
                Return SVSBCSettings.ProductBCDisplayName(softwareID, Me.BCType)
            End Function

            ''' <summary>
            ''' The model's SystemType goes to SVSBCSettings with the product and BCType, so the
            ''' reported unit type can differ between system types for the same BC.
            ''' </summary>
            Public Function DisplayUnitType(svDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As String
                Return SVSBCSettings.ProductBCUnitType(softwareID, Me.BCType, True, svDataSource.SystemType)
            End Function

            ''' <summary>
            ''' theBNIndex is passed through to SVSBCSettings along with the data source, so the
            ''' units can depend on which index is asked for.
            ''' </summary>
            Public Function DisplayUnits(svDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal theBNIndex As Integer) As String
                Return SVSBCSettings.ProductBCDisplayUnits(svDataSource, softwareID, Me.BCType, theBNIndex, True)
            End Function

            ''' <summary>
            ''' Builds one summary string for a grid or list. The user type chosen by softwareID
            ''' picks the format: a fixed label, the climate name, the expression, the constant, a
            ''' ground-surface sum or a material time window. Any type not listed gives an empty
            ''' string.
            ''' </summary>
            Public Function DisplayExpression(svDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As String
                Dim theRet As String
                Dim bcType As SVSBCSettings.USER_BC_TYPE

                ' Every later branch depends on the product mapping, so the same BC can be
                ' summarized differently for different software IDs.
                bcType = Me.BCUserType(softwareID)

                Select Case bcType
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Data, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data, SVSBCSettings.USER_BC_TYPE.X_Flux_Data, SVSBCSettings.USER_BC_TYPE.Y_Flux_Data, SVSBCSettings.USER_BC_TYPE.Z_Flux_Data, SVSBCSettings.USER_BC_TYPE.R_Flux_Data,
                         SVSBCSettings.USER_BC_TYPE.Head_Data, SVSBCSettings.USER_BC_TYPE.Concentration_Data, SVSBCSettings.USER_BC_TYPE.Temperature_Data, SVSBCSettings.USER_BC_TYPE.Pressure_Data,
                         SVSBCSettings.USER_BC_TYPE.Head_Data_Flow, SVSBCSettings.USER_BC_TYPE.Head_Data_Review,
                         SVSBCSettings.USER_BC_TYPE.Pressure_Head_Data, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Data,
                         SVSBCSettings.USER_BC_TYPE.Saturation_Data, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data_Review, SVSBCSettings.USER_BC_TYPE.X_Flux_Data_Review, SVSBCSettings.USER_BC_TYPE.Y_Flux_Data_Review,
                         SVSBCSettings.USER_BC_TYPE.Z_Flux_Data_Review
                        ' Tabular types show only the translated word, not the data values.
                        theRet = GlobalSettings.Language.Translate("Data")
                    Case SVSBCSettings.USER_BC_TYPE.Climate
                        ' The name comes from a search of the model's climate list. When no entry
                        ' matches Index_CBC, the text ends after the colon and space.
                        theRet = GlobalSettings.Language.Translate("Climate") & ": " & GetCBCName(svDataSource)
                    Case SVSBCSettings.USER_BC_TYPE.Flux_Expression, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Expression, SVSBCSettings.USER_BC_TYPE.X_Flux_Expression, SVSBCSettings.USER_BC_TYPE.Y_Flux_Expression, SVSBCSettings.USER_BC_TYPE.Z_Flux_Expression, SVSBCSettings.USER_BC_TYPE.R_Flux_Expression,
                         SVSBCSettings.USER_BC_TYPE.Head_Expression, SVSBCSettings.USER_BC_TYPE.Concentration_Expression, SVSBCSettings.USER_BC_TYPE.Temperature_Expression, SVSBCSettings.USER_BC_TYPE.Pressure_Expression, SVSBCSettings.USER_BC_TYPE.Contact_Jump, SVSBCSettings.USER_BC_TYPE.Resistance,
                         SVSBCSettings.USER_BC_TYPE.Pressure_Head_Expression, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Expression
                        ' Carriage returns and line feeds each become one space, so a multi-line
                        ' expression fits on one row. For example, "a" CR LF "b" becomes "a", two
                        ' spaces, "b".
                        theRet = Me.BCExpression.Replace(Chr(13), " ").Replace(Chr(10), " ")
                    Case SVSBCSettings.USER_BC_TYPE.GroundSurfacePond
                        ' In 3-D the reference surface number goes into the translated label.
                        ' Other system types use the fixed ground-surface label. Either way the
                        ' user's expression is appended after " + ".
                        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            theRet = GlobalSettings.Language.Translate("TR_SurfaceElevation{param1}", Me.SurfacePond_RefSurface.ToString()) & " + " & Me.BCExpression.Replace(Chr(13), " ").Replace(Chr(10), " ")
                        Else
                            theRet = GlobalSettings.Language.Translate("TR_GroundSurfaceElevation") & " + " & Me.BCExpression.Replace(Chr(13), " ").Replace(Chr(10), " ")
                        End If
                    ' Same layout as the pond-expression case above, but the added term is
                    ' BCConstant as text instead of the expression.
                    Case SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant
                        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            theRet = GlobalSettings.Language.Translate("TR_SurfaceElevation{param1}", Me.SurfacePond_RefSurface.ToString()) & " + " & Me.BCConstant.ToString()
                        Else
                            theRet = GlobalSettings.Language.Translate("TR_GroundSurfaceElevation") & " + " & Me.BCConstant.ToString()
                        End If

                    ' Geomembrane conditions have no single value to summarize here.
                    Case SVSBCSettings.USER_BC_TYPE.Geomembrane
                        theRet = ""
                    Case SVSBCSettings.USER_BC_TYPE.Gradient, SVSBCSettings.USER_BC_TYPE.Displacement, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant, SVSBCSettings.USER_BC_TYPE.R_Flux_Constant,
                         SVSBCSettings.USER_BC_TYPE.Head_Constant, SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant, SVSBCSettings.USER_BC_TYPE.Flux_Constant, SVSBCSettings.USER_BC_TYPE.Concentration_Constant, SVSBCSettings.USER_BC_TYPE.Temperature_Constant, SVSBCSettings.USER_BC_TYPE.Pressure_Constant,
                         SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Constant, SVSBCSettings.USER_BC_TYPE.Saturation_Constant,
                         SVSBCSettings.USER_BC_TYPE.FEHM_Injection_Heat, SVSBCSettings.USER_BC_TYPE.FEHM_Injection_Flux, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant_Review
                        ' Gradient and Displacement share this branch, so their summaries show
                        ' BCConstant even though ExpressionRequired treats Gradient as needing no
                        ' input.
                        theRet = Me.BCConstant.ToString()

                    ' Shows the material name with the active time window, for example "Sand
                    ' [0-100 unit]", where the unit text comes from the model's time unit.
                    Case SVSBCSettings.USER_BC_TYPE.FEHM_Injection_ChemFlux
                        Dim matName = svDataSource.GetMaterialName(Me.MaterialID)
                        Dim bcStartTime As Double, bcEndTime As Double
                        ' Double.MinValue marks a start or end time the user never set. The
                        ' fallback source depends on whether the current solver is FEHM.
                        If svDataSource.CurrentSolver <> GlobalSettings.SOLVER.FEHM Then
                            bcStartTime = If(Me.StartTime = Double.MinValue, svDataSource.GlobalModelSettings.ModelSettings.StartTime, Me.StartTime)
                            bcEndTime = If(Me.EndTime = Double.MinValue, svDataSource.GlobalModelSettings.ModelSettings.EndTime, Me.EndTime)
                        Else
                            ' Under FEHM, unset times fall back to the SVChem FEHM start and end
                            ' times instead of the model start and end times.
                            bcStartTime = If(Me.StartTime = Double.MinValue, svDataSource.GlobalModelSettings.ModelSettings.SVChemFehmStartTime, Me.StartTime)
                            bcEndTime = If(Me.EndTime = Double.MinValue, svDataSource.GlobalModelSettings.ModelSettings.SVChemFehmEndTime, Me.EndTime)
                        End If
                        ' G4 keeps four significant digits, so 0.5 prints as "0.5" and 12345.678
                        ' prints as "1.235E+04". An empty material name makes the whole summary
                        ' empty, whatever the times are.
                        If matName <> "" Then
                            theRet = matName & " [" & String.Format("{0:G4}", bcStartTime) & "-" & String.Format("{0:G4}", bcEndTime) & " " & svDataSource.GlobalModelSettings.UnitS.time & "]"
                        Else
                            theRet = ""
                        End If
                    ' Unlisted types, including None and the other no-value types, give an empty
                    ' summary.
                    Case Else
                        theRet = ""
                End Select
                Return theRet
            End Function


            ''' <summary>
            ''' Returns True when the user type needs an expression or tabular data. The listed
            ''' no-BC, derived, climate, geomembrane, Cauchy and constant types need neither;
            ''' constant types take their value from BCConstant instead. Any user type not named
            ''' here, including enum members added later, falls to Case Else and counts as requiring
            ''' an expression.
            ''' </summary>
            Public Function ExpressionRequired(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                Dim bcType As SVSBCSettings.USER_BC_TYPE

                bcType = Me.BCUserType(softwareID)

                Select Case bcType
                    Case SVSBCSettings.USER_BC_TYPE.None, SVSBCSettings.USER_BC_TYPE.No_BC, SVSBCSettings.USER_BC_TYPE.Continue
                        Return False
                    Case SVSBCSettings.USER_BC_TYPE.Zero_Flux, SVSBCSettings.USER_BC_TYPE.Gradient, SVSBCSettings.USER_BC_TYPE.Unit_Gradient, SVSBCSettings.USER_BC_TYPE.Review_Boundary
                        Return False
                    Case SVSBCSettings.USER_BC_TYPE.Climate, SVSBCSettings.USER_BC_TYPE.Geomembrane, SVSBCSettings.USER_BC_TYPE.Cauchy
                        Return False
                    Case SVSBCSettings.USER_BC_TYPE.Displacement, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant, SVSBCSettings.USER_BC_TYPE.R_Flux_Constant,
                         SVSBCSettings.USER_BC_TYPE.Head_Constant, SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant, SVSBCSettings.USER_BC_TYPE.Flux_Constant, SVSBCSettings.USER_BC_TYPE.Concentration_Constant, SVSBCSettings.USER_BC_TYPE.Temperature_Constant, SVSBCSettings.USER_BC_TYPE.Pressure_Constant,
                         SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Constant, SVSBCSettings.USER_BC_TYPE.Saturation_Constant, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.X_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.Y_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.Z_Flux_Constant_Review
                        Return False
                    Case Else
                        Return True
                End Select

            End Function

            Public Function IsExpressionValid(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                ' Invalid only when an expression is required and both sources are empty. For
                ' example, Head_Expression with BCExpression "" and no BCData rows gives False,
                ' while the same type with data rows and no expression gives True.
                Return If(ExpressionRequired(softwareID) AndAlso Me.BCExpression = "" AndAlso Me.BCData.Count = 0, False, True)
            End Function

            ''' <summary>
            ''' The four listed types count as the untouched default for the chosen product. Every
            ''' other type counts as user-defined.
            ''' </summary>
            Public Function IsDefault(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                Select Case Me.BCUserType(softwareID)
                    Case SVSBCSettings.USER_BC_TYPE.No_BC, SVSBCSettings.USER_BC_TYPE.None, SVSBCSettings.USER_BC_TYPE.Continue, SVSBCSettings.USER_BC_TYPE.Free
                        Return True
                End Select
                Return False
            End Function


            ''' <summary>
            ''' True only for the four listed contact, fracture, geomembrane and inner-insulation
            ''' types. Everything else counts as non-internal.
            ''' </summary>
            Public Function IsInternal(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                Select Case Me.BCUserType(softwareID)
                    Case SVSBCSettings.USER_BC_TYPE.Surface_Contact_Condition, SVSBCSettings.USER_BC_TYPE.Surface_Contact_Jump_Fracture_Property, SVSBCSettings.USER_BC_TYPE.Geomembrane, SVSBCSettings.USER_BC_TYPE.Inner_Insulation
                        Return True
                End Select
                Return False
            End Function

            ''' <summary>
            ''' Linear scan that returns the first climate entry whose CBCIndex equals Index_CBC.
            ''' With no match, or an empty list, it returns an empty string.
            ''' </summary>
            Public Function GetCBCName(ByVal svDataSource As SYMENIAFrontEndModelSource) As String
                For ii = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                    Dim theCBC As SYMENIA.SVSFEModels.ClimateBC.Climate.CBC = svDataSource.GlobalModelSettings.CBCList(ii)
                    If theCBC.CBCIndex = Me.Index_CBC Then
                        Return theCBC.CBCName
                    End If
                Next
                Return ""
            End Function


            ''' <summary>
            ''' True only for the normal-flux types (expression, data, constant and their review
            ''' variants) and for Continue.
            ''' </summary>
            Public Function DisplayTotalVolume(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                Select Case Me.BCUserType(softwareID)
                    Case SVSBCSettings.USER_BC_TYPE.Normal_Flux_Expression, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Data_Review, SVSBCSettings.USER_BC_TYPE.Normal_Flux_Constant_Review, SVSBCSettings.USER_BC_TYPE.Continue
                        Return True
                    Case Else
                        Return False
                End Select
            End Function

        End Class

        ''' <summary>
        ''' Class represent the support to access the data of solid model in the GUI text format : Surface Name Segment Name Point Name combination
        ''' </summary>   
        <Serializable>
        Partial Public Class BC_SOLID : Implements ICloneable

            ''' <summary>
            ''' Named Boolean values, so callers can pass SEGMENT or POINT instead of a bare True or
            ''' False.
            ''' </summary>
            Public Const SEGMENT As Boolean = True
            Public Const POINT As Boolean = False

            ''' <summary>
            ''' Direction indices 0, 1 and 2 for X, Y and Z.
            ''' </summary>
            Public Const X_DIRECTION As Integer = 0
            Public Const Y_DIRECTION As Integer = 1
            Public Const Z_DIRECTION As Integer = 2

            ''' <summary>
            ''' The key of this data structure
            ''' </summary>        
            <XmlAttribute()>
            Public Key As Integer = -1

            ''' <summary>
            ''' The alias of the used data structure
            ''' </summary> 
            <XmlAttribute()>
            Public Title As String = ""

            ''' <summary>
            ''' This field and the eight after it hold one byte per direction (X, Y, Z) and suffix
            ''' (_S, _P, _L), each starting at 81. Clone copies them through the matching public
            ''' properties.
            ''' </summary>
            Private _BC_X_S As Byte = 81

            Private _BC_Y_S As Byte = 81

            Private _BC_Z_S As Byte = 81

            Private _BC_X_P As Byte = 81

            Private _BC_Y_P As Byte = 81

            Private _BC_Z_P As Byte = 81

            Private _BC_X_L As Byte = 81

            Private _BC_Y_L As Byte = 81

            Private _BC_Z_L As Byte = 81

            ''' <summary>
            ''' This Single and the eight after it follow the same direction and suffix layout as
            ''' the bytes above. They start at 0 and Clone copies them through the properties.
            ''' </summary>
            Private _BCConstant_X_S As Single

            Private _BCConstant_Y_S As Single

            Private _BCConstant_Z_S As Single

            Private _BCConstant_X_P As Single

            Private _BCConstant_Y_P As Single

            Private _BCConstant_Z_P As Single

            Private _BCConstant_X_L As Single


            Private _BCConstant_Y_L As Single


            Private _BCConstant_Z_L As Single

            ''' <summary>
            ''' The flag highlight this boundary condition defined as stage boundary condition
            ''' </summary>  
            Public blnStageSegment As Boolean

            ''' <summary>
            ''' The flag highlight this boundary condition defined as stage boundary condition
            ''' </summary>  
            Public blnStageLine As Boolean

            ''' <summary>
            ''' The flag highlight this boundary condition defined as stage boundary condition
            ''' </summary>  
            Public blnStagePoint As Boolean

            ''' <summary>
            ''' The flag highlight this boundary condition defined as stage boundary condition
            ''' </summary>  
            Public blnStageSurface As Boolean


            ''' <summary>
            ''' The free lists have no initializer, so they can be Nothing. Clone keeps Nothing as
            ''' Nothing and otherwise copies the elements.
            ''' </summary>
            Public Free_Segment_X As List(Of Boolean)
            Public Free_Segment_Y As List(Of Boolean)
            Public Free_Segment_Z As List(Of Boolean)

            Public Free_Point_X As List(Of Boolean)
            Public Free_Point_Y As List(Of Boolean)
            Public Free_Point_Z As List(Of Boolean)

            Public Free_Line_X As List(Of Boolean)
            Public Free_Line_Y As List(Of Boolean)
            Public Free_Line_Z As List(Of Boolean)

            ''' <summary>
            ''' Displacement values, one list per direction and entity kind. Like the free lists,
            ''' they may be Nothing, and Clone keeps that.
            ''' </summary>
            Public Disp_Segment_X As List(Of Double)
            Public Disp_Segment_Y As List(Of Double)
            Public Disp_Segment_Z As List(Of Double)

            Public Disp_Point_X As List(Of Double)
            Public Disp_Point_Y As List(Of Double)
            Public Disp_Point_Z As List(Of Double)

            Public Disp_Line_X As List(Of Double)
            Public Disp_Line_Y As List(Of Double)
            Public Disp_Line_Z As List(Of Double)


            ''' <summary>
            ''' The list of surfaces that this user input applied to, it applied to all points of surface.
            ''' </summary> 
            Public AppliedPointSurfaceIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of poitns that this user input applied to, it applied to all points of surface.
            ''' </summary> 
            Public AppliedPointPointIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of surfaces that this user input applied to, it applied to all segments of surface.
            ''' </summary> 
            Public AppliedSegmentSurfaceIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of segments that this user input applied to, it applied to all segments of surface.
            ''' </summary> 
            Public AppliedSegmentSegmentIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of sidewall segments that this user input applied to, it applied to all segments of sidewall.
            ''' </summary> 
            Public AppliedSidewallSegmentIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of sidewall layers that this user input applied to, it applied to all layers of sidewall.
            ''' </summary> 
            Public AppliedSidewallLayerIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of surfaces that this user input applied to, it applied to all segments of surface.
            ''' </summary> 
            Public AppliedSurfaceSurfaceIDs As New List(Of Integer)

            ''' <summary>
            ''' The list of boundaries that this user input applied to, it applied to all segments of surface.
            ''' </summary> 
            Public AppliedSurfaceBoundaryIDs As New List(Of Integer)

            Private _updateInProgress As Boolean = False


            ''' <summary>
            ''' Make a clone of the BC_SOLID object
            ''' </summary> 
            Public Function Clone() As Object Implements ICloneable.Clone
                ' The new object starts with its own defaults, so any member not assigned below
                ' keeps its initial value. This includes Key (-1) and Title (empty).
                Dim newBCSolid As New BC_SOLID

                ' Copying goes through the public properties rather than the private backing
                ' fields.
                newBCSolid.BC_X_S = Me.BC_X_S
                newBCSolid.BC_Y_S = Me.BC_Y_S
                newBCSolid.BC_Z_S = Me.BC_Z_S

                newBCSolid.BC_X_P = Me.BC_X_P
                newBCSolid.BC_Y_P = Me.BC_Y_P
                newBCSolid.BC_Z_P = Me.BC_Z_P


                newBCSolid.BC_X_L = Me.BC_X_L
                newBCSolid.BC_Y_L = Me.BC_Y_L
                newBCSolid.BC_Z_L = Me.BC_Z_L


                newBCSolid.BCConstant_X_S = Me.BCConstant_X_S
                newBCSolid.BCConstant_Y_S = Me.BCConstant_Y_S
                newBCSolid.BCConstant_Z_S = Me.BCConstant_Z_S

                newBCSolid.BCConstant_X_P = Me.BCConstant_X_P
                newBCSolid.BCConstant_Y_P = Me.BCConstant_Y_P
                newBCSolid.BCConstant_Z_P = Me.BCConstant_Z_P

                newBCSolid.BCConstant_X_L = Me.BCConstant_X_L
                newBCSolid.BCConstant_Y_L = Me.BCConstant_Y_L
                newBCSolid.BCConstant_Z_L = Me.BCConstant_Z_L

                newBCSolid.blnStageSegment = Me.blnStageSegment
                newBCSolid.blnStageLine = Me.blnStageLine
                newBCSolid.blnStagePoint = Me.blnStagePoint
                newBCSolid.blnStageSurface = Me.blnStageSurface


                ' The target is set to Nothing first, so a source list that is Nothing stays
                ' Nothing in the clone. The List copy constructor gives the clone its own list of
                ' Boolean values, so later edits to either object's list don't reach the other.
                newBCSolid.Free_Segment_X = Nothing
                If Not Me.Free_Segment_X Is Nothing Then
                    newBCSolid.Free_Segment_X = New List(Of Boolean)(Me.Free_Segment_X)
                End If

                newBCSolid.Free_Segment_Y = Nothing
                If Not Me.Free_Segment_Y Is Nothing Then
                    newBCSolid.Free_Segment_Y = New List(Of Boolean)(Me.Free_Segment_Y)
                End If

                newBCSolid.Free_Segment_Z = Nothing
                If Not Me.Free_Segment_Z Is Nothing Then
                    newBCSolid.Free_Segment_Z = New List(Of Boolean)(Me.Free_Segment_Z)
                End If


                newBCSolid.Free_Point_X = Nothing
                If Not Me.Free_Point_X Is Nothing Then
                    newBCSolid.Free_Point_X = New List(Of Boolean)(Me.Free_Point_X)
                End If

                newBCSolid.Free_Point_Y = Nothing
                If Not Me.Free_Point_Y Is Nothing Then
                    newBCSolid.Free_Point_Y = New List(Of Boolean)(Me.Free_Point_Y)
                End If

                newBCSolid.Free_Point_Z = Nothing
                If Not Me.Free_Point_Z Is Nothing Then
                    newBCSolid.Free_Point_Z = New List(Of Boolean)(Me.Free_Point_Z)
                End If

                newBCSolid.Free_Line_X = Nothing
                If Not Me.Free_Line_X Is Nothing Then
                    newBCSolid.Free_Line_X = New List(Of Boolean)(Me.Free_Line_X)
                End If

                newBCSolid.Free_Line_Y = Nothing
                If Not Me.Free_Line_Y Is Nothing Then
                    newBCSolid.Free_Line_Y = New List(Of Boolean)(Me.Free_Line_Y)
                End If

                newBCSolid.Free_Line_Z = Nothing
                If Not Me.Free_Line_Z Is Nothing Then
                    newBCSolid.Free_Line_Z = New List(Of Boolean)(Me.Free_Line_Z)
                End If


                ' The Double lists are copied the same way, so displacement edits on the clone
                ' stay separate from the source.
                newBCSolid.Disp_Segment_X = Nothing
                If Not Me.Disp_Segment_X Is Nothing Then
                    newBCSolid.Disp_Segment_X = New List(Of Double)(Me.Disp_Segment_X)
                End If

                newBCSolid.Disp_Segment_Y = Nothing
                If Not Me.Disp_Segment_Y Is Nothing Then
                    newBCSolid.Disp_Segment_Y = New List(Of Double)(Me.Disp_Segment_Y)
                End If

                newBCSolid.Disp_Segment_Z = Nothing
                If Not Me.Disp_Segment_Z Is Nothing Then
                    newBCSolid.Disp_Segment_Z = New List(Of Double)(Me.Disp_Segment_Z)
                End If

                newBCSolid.Disp_Point_X = Nothing
                If Not Me.Disp_Point_X Is Nothing Then
                    newBCSolid.Disp_Point_X = New List(Of Double)(Me.Disp_Point_X)
                End If

                newBCSolid.Disp_Point_Y = Nothing
                If Not Me.Disp_Point_Y Is Nothing Then
                    newBCSolid.Disp_Point_Y = New List(Of Double)(Me.Disp_Point_Y)
                End If

                newBCSolid.Disp_Point_Z = Nothing
                If Not Me.Disp_Point_Z Is Nothing Then
                    newBCSolid.Disp_Point_Z = New List(Of Double)(Me.Disp_Point_Z)
                End If


                newBCSolid.Disp_Line_X = Nothing
                If Not Me.Disp_Line_X Is Nothing Then
                    newBCSolid.Disp_Line_X = New List(Of Double)(Me.Disp_Line_X)
                End If

                newBCSolid.Disp_Line_Y = Nothing
                If Not Me.Disp_Line_Y Is Nothing Then
                    newBCSolid.Disp_Line_Y = New List(Of Double)(Me.Disp_Line_Y)
                End If

                newBCSolid.Disp_Line_Z = Nothing
                If Not Me.Disp_Line_Z Is Nothing Then
                    newBCSolid.Disp_Line_Z = New List(Of Double)(Me.Disp_Line_Z)
                End If

                ' Unlike the free and displacement lists, a Nothing applied-ID list becomes an
                ' empty list. A cloned object therefore always has non-null applied-ID lists.
                If Me.AppliedPointSurfaceIDs Is Nothing Then
                    newBCSolid.AppliedPointSurfaceIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedPointSurfaceIDs = New List(Of Integer)(Me.AppliedPointSurfaceIDs)
                End If

                If Me.AppliedPointPointIDs Is Nothing Then
                    newBCSolid.AppliedPointPointIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedPointPointIDs = New List(Of Integer)(Me.AppliedPointPointIDs)
                End If

                If Me.AppliedSegmentSurfaceIDs Is Nothing Then
                    newBCSolid.AppliedSegmentSurfaceIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSegmentSurfaceIDs = New List(Of Integer)(Me.AppliedSegmentSurfaceIDs)
                End If

                If Me.AppliedSegmentSegmentIDs Is Nothing Then
                    newBCSolid.AppliedSegmentSegmentIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSegmentSegmentIDs = New List(Of Integer)(Me.AppliedSegmentSegmentIDs)
                End If

                If Me.AppliedSidewallSegmentIDs Is Nothing Then
                    newBCSolid.AppliedSidewallSegmentIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSidewallSegmentIDs = New List(Of Integer)(Me.AppliedSidewallSegmentIDs)
                End If

                If Me.AppliedSidewallLayerIDs Is Nothing Then
                    newBCSolid.AppliedSidewallLayerIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSidewallLayerIDs = New List(Of Integer)(Me.AppliedSidewallLayerIDs)
                End If


                ' The surface and boundary ID lists follow the same rule: copied when present,
                ' empty when the source is Nothing.
                If Me.AppliedSurfaceSurfaceIDs Is Nothing Then
                    newBCSolid.AppliedSurfaceSurfaceIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSurfaceSurfaceIDs = New List(Of Integer)(Me.AppliedSurfaceSurfaceIDs)
                End If

                If Me.AppliedSurfaceBoundaryIDs Is Nothing Then
                    newBCSolid.AppliedSurfaceBoundaryIDs = New List(Of Integer)
                Else
                    newBCSolid.AppliedSurfaceBoundaryIDs = New List(Of Integer)(Me.AppliedSurfaceBoundaryIDs)
                End If

                ' Returned as Object to satisfy ICloneable, so callers cast it back to BC_SOLID.
                Return newBCSolid
            End Function

        End Class

    End Class
End Namespace
