Imports GEOTECHCS.SELECTOR

Namespace SVSFEModels
#Region "FEHM Settings"

    ''' <summary>
    ''' Root of the FEHM front-end settings; each settings group is a nested class held in a field
    ''' that is created on first read. The class is marked Serializable, so runtime formatters store
    ''' and restore the private fields directly. Property setters do not run on load, so loaded
    ''' values skip the fallback checks. Field initializers do not run either, so a field missing
    ''' from older data comes back as 0, False or Nothing rather than its Default constant. Renaming
    ''' a private field changes what is stored.
    ''' </summary>
    <Serializable>
    Public Class SVSFEHMSettings
        Implements AcceptsVisitors


        ''' <summary>
        ''' Members take implicit values 0 to 3 in declaration order. Inserting a member before dirZ
        ''' shifts the numbers of those after it, which changes the meaning of any stored integer.
        ''' </summary>
        Public Enum Fehm_Direction
            ''' <summary>
            ''' dirNone is 0, which is also what a Fehm_Direction field holds before anything is
            ''' assigned, because an enum's default value is its zero member.
            ''' </summary>
            dirNone
            dirX
            dirY
            ''' <summary>
            ''' dirZ is 3. Converting an integer outside 0 to 3 to Fehm_Direction does not fail; it
            ''' yields a value that matches no named member.
            ''' </summary>
            dirZ
        End Enum

        ''' <summary>
        ''' Holds the run-control file choices: a root name and nine independent Boolean switches.
        ''' None of the setters in this group has a check or a fallback, so every assignment is
        ''' stored exactly as given, and no switch changes another.
        ''' </summary>
        <Serializable>
        Public Class FEHM_CONTROL_FILE
            Implements AcceptsVisitors

            ''' <summary>
            ''' Like any Const, this value is copied into each caller at compile time. Code in
            ''' another assembly that reads DefaultRootFilename sees a changed value only after that
            ''' code is rebuilt.
            ''' </summary>
            Public Const DefaultRootFilename As String = "fehmn"
            ''' <summary>
            ''' A group built with New starts with "fehmn". Assigning Nothing through Root_Filename
            ''' leaves this field Nothing, and the getter then returns Nothing rather than the
            ''' default name.
            ''' </summary>
            Private _rootfilename As String = DefaultRootFilename
            ''' <summary>
            ''' No validation: Nothing, an empty string, or a name with a path or extension is
            ''' stored as given.
            ''' </summary>
            Public Property Root_Filename() As String
                Get
                    Return _rootfilename
                End Get
                Set(ByVal value As String)
                    _rootfilename = value
                End Set
            End Property
            'Returns restart file
            Public Const DefaultUse_Rsti As Boolean = False
            ''' <summary>
            ''' The flag fields here are initialised with the literal False rather than their
            ''' Default constants. Changing a Default constant alone does not change the value a new
            ''' object starts with.
            ''' </summary>
            Private _Use_Rsti As Boolean = False
            ''' <summary>
            ''' A plain flag: any Boolean is stored and returned unchanged. Setting it has no effect
            ''' on Use_Rsto or the other switches in this group.
            ''' </summary>
            Public Property Use_Rsti() As Boolean
                Get
                    Return _Use_Rsti
                End Get
                Set(ByVal value As Boolean)
                    _Use_Rsti = value
                End Set
            End Property
            'Returns filename.rsto
            Public Const DefaultUse_Rsto As Boolean = False
            Private _Use_Rsto As Boolean = False
            ''' <summary>
            ''' Independent of Use_Rsti. Both may be True at the same time, and nothing in this
            ''' group enforces or forbids any combination of the switches.
            ''' </summary>
            Public Property Use_Rsto() As Boolean
                Get
                    Return _Use_Rsto
                End Get
                Set(ByVal value As Boolean)
                    _Use_Rsto = value
                End Set
            End Property

            Public Const DefaultUse_Hist As Boolean = False
            Private _Use_Hist As Boolean = False
            ''' <summary>
            ''' Same plain-flag rule as Use_Rsti; a new group starts with it False.
            ''' </summary>
            Public Property Use_Hist() As Boolean
                Get
                    Return _Use_Hist
                End Get
                Set(ByVal value As Boolean)
                    _Use_Hist = value
                End Set
            End Property

            Public Const DefaultUse_Trac As Boolean = False
            Private _Use_Trac As Boolean = False
            Public Property Use_Trac() As Boolean
                Get
                    Return _Use_Trac
                End Get
                Set(ByVal value As Boolean)
                    _Use_Trac = value
                End Set
            End Property

            Public Const DefaultUse_Contour As Boolean = False
            Private _Use_Contour As Boolean = False
            Public Property Use_Contour() As Boolean
                Get
                    Return _Use_Contour
                End Get
                Set(ByVal value As Boolean)
                    _Use_Contour = value
                End Set
            End Property


            Public Const DefaultUse_DualDpdp As Boolean = False
            Private _Use_DualDpdp As Boolean = False
            Public Property Use_DualDpdp() As Boolean
                Get
                    Return _Use_DualDpdp
                End Get
                Set(ByVal value As Boolean)
                    _Use_DualDpdp = value
                End Set
            End Property

            Public Const DefaultUse_Stor As Boolean = False
            Private _Use_Stor As Boolean = False
            Public Property Use_Stor() As Boolean
                Get
                    Return _Use_Stor
                End Get
                Set(ByVal value As Boolean)
                    _Use_Stor = value
                End Set
            End Property

            Public Const DefaultUse_Check As Boolean = False
            Private _Use_Check As Boolean = False
            Public Property Use_Check() As Boolean
                Get
                    Return _Use_Check
                End Get
                Set(ByVal value As Boolean)
                    _Use_Check = value
                End Set
            End Property

            Public Const DefaultTtyFlag As Boolean = False
            Private _TtyFlag As Boolean = False
            ''' <summary>
            ''' TtyFlag starts False like the Use_ switches and follows the same rule: no check, no
            ''' fallback, no link to the other flags.
            ''' </summary>
            Public Property TtyFlag() As Boolean
                Get
                    Return _TtyFlag
                End Get
                Set(ByVal value As Boolean)
                    _TtyFlag = value
                End Set
            End Property

            ''' <summary>
            ''' Me has this nested class as its static type, so the compiler picks the Visit
            ''' overload that matches this class most closely.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds numeric and text controls, each paired with a Default constant and, for most, an
        ''' Is...Valid function. Accm, Agrav, Icnl and Lda are limited to fixed sets, while the
        ''' other numbers only reject extreme values. Reset_FehmCtrlSettings writes the defaults
        ''' back through the matching setters.
        ''' </summary>
        <Serializable>
        Public Class FEHM_CTRL
            Implements AcceptsVisitors

            ''' <summary>
            ''' These numbers are what IsIcnlValid accepts and what is stored in Icnl. Renumbering a
            ''' member without changing that list makes the member fail validation and fall back to
            ''' 1.
            ''' </summary>
            Public Enum Fehm_Ctrl_Icnl
                ''' <summary>
                ''' Icnl is stored as an Integer, so code converts between this enum and the
                ''' property. CInt(Fehm_Ctrl_Icnl.Three_D) is 0, which IsIcnlValid accepts.
                ''' </summary>
                Three_D = 0
                XY_plane = 1
                XZ_plane = 2
                YZ_plane = 3
                ''' <summary>
                ''' Each radial member is 3 above the planar member with the same axes. For example,
                ''' XY_plane is 1 and XY_radPlane is 4, and XZ_plane is 2 and XZ_radPlane is 5.
                ''' </summary>
                XY_radPlane = 4
                XZ_radPlane = 5
                YZ_radPlane = 6
            End Enum

            ''' <summary>
            ''' Values are explicit and not contiguous; 3 and 4 are unused. IsLdaValid repeats this
            ''' set literally, so any change here must be mirrored there.
            ''' </summary>
            Public Enum Fehm_Ctrl_Lda
                ''' <summary>
                ''' -2 is the lowest value IsLdaValid accepts. For example, Lda = -3 is not in its
                ''' list, so the setter stores 0.
                ''' </summary>
                Calculated_SavedUnformatted = -2
                Calculated_Saved = -1
                Calculated_NotSaved = 0
                Read_NotCalculated = 1
                ReadUnformatted = 2
                Read_SavedUnformatted = 5
                Read_SaveFormatted = 6
                ReadUnformatted_SavedUnformatted = 7
                ''' <summary>
                ''' 8 is the highest accepted Lda. Lda = 9 fails the list check and reads back as 0.
                ''' </summary>
                ReadUnformatted_SaveFormatted = 8
            End Enum

            ''' <summary>
            ''' 20 passes IsMaxitValid, so a reset or a fallback stores exactly 20 and no second
            ''' fallback is needed.
            ''' </summary>
            Public Const DefaultMaxit As Integer = 20
            ''' <summary>
            ''' Single constants such as 1.0E-05 here and 1.0E-09 for Daymin are not exact in
            ''' binary. They are held at Single precision, so a comparison against the Double
            ''' literal can differ in the last digits.
            ''' </summary>
            Public Const DefaultEpm As Single = 1.0E-05
            ''' <summary>
            ''' North and Maxit both default to 20, but they are separate constants. Changing one
            ''' leaves the other as it is.
            ''' </summary>
            Public Const DefaultNorth As Integer = 20
            ''' <summary>
            ''' Maxsolve falls back to 100 only when Integer.MinValue is assigned. Any other
            ''' Integer, including 0, is kept.
            ''' </summary>
            Public Const DefaultMaxsolve As Integer = 100

            ''' <summary>
            ''' "gmre" is both the default and one of the two strings IsAccmValid accepts, so the
            ''' fallback value passes its own check.
            ''' </summary>
            Public Const DefaultAccm As String = "gmre"
            Public Const DefaultNar As Integer = 1
            Public Const DefaultAaw As Single = 1.0
            Public Const DefaultIncludeAgrav As Boolean = True
            ''' <summary>
            ''' 0 is the lowest of the four values IsAgravValid accepts (0 to 3), so the fallback
            ''' stays inside the accepted set.
            ''' </summary>
            Public Const DefaultAgrav As Integer = 0
            Public Const DefaultUpwgt As Single = 1.0
            Public Const DefaultIamm As Integer = 20
            ''' <summary>
            ''' 1.5 is exactly representable in Single, so unlike Epm or Daymin it is stored without
            ''' rounding.
            ''' </summary>
            Public Const DefaultAiaa As Single = 1.5
            Public Const DefaultDaymin As Single = 0.000000001
            ''' <summary>
            ''' No check compares Daymin with Daymax. For example, Daymin = 50 and Daymax = 30 are
            ''' both kept as given.
            ''' </summary>
            Public Const DefaultDaymax As Single = 30.0
            ''' <summary>
            ''' 1 is Fehm_Ctrl_Icnl.XY_plane, so the default geometry is the XY plane rather than
            ''' Three_D.
            ''' </summary>
            Public Const DefaultIcnl As Integer = 1
            ''' <summary>
            ''' 0 is Fehm_Ctrl_Lda.Calculated_NotSaved.
            ''' </summary>
            Public Const DefaultLda As Integer = 0


            ''' <summary>
            ''' Field initialisers like this one run when the group is created with New, including
            ''' when the FehmCtrl getter of the outer class builds a missing group.
            ''' </summary>
            Private _maxit As Integer = DefaultMaxit
            ''' <summary>
            ''' A property declared without an access modifier is Public in a class, so Maxit and
            ''' the other unmarked properties and Is...Valid functions here can be used from
            ''' outside.
            ''' </summary>
            Property Maxit() As Integer
                Get
                    Return _maxit
                End Get
                Set(ByVal value As Integer)
                    ' Each validated setter stores the value first and then checks it through the
                    ' property getter. An invalid value is replaced by the default rather than
                    ' rejected, and no exception is raised. The Is...Valid functions are public
                    ' and test the stored value, so they cannot vet a candidate before it is
                    ' assigned.
                    _maxit = value
                    If Not IsMaxitValid() Then _maxit = DefaultMaxit
                End Set
            End Property
            ''' <summary>
            ''' For Integer settings this check passes every value except Integer.MinValue, so zero
            ''' and negative counts are kept. For example, Maxit = -5 stays -5, while Maxit =
            ''' Integer.MinValue becomes 20. North, Maxsolve, Nar and Iamm follow the same rule.
            ''' </summary>
            Function IsMaxitValid() As Boolean
                Return Maxit > Integer.MinValue
            End Function

            Private _epm As Single = DefaultEpm
            Property Epm() As Single
                Get
                    Return _epm
                End Get
                Set(ByVal value As Single)
                    _epm = value
                    If Not IsEpmValid() Then _epm = DefaultEpm
                End Set
            End Property
            ''' <summary>
            ''' For Single settings only NaN, Single.MinValue and negative infinity fail this test.
            ''' Zero, negative numbers and positive infinity are kept. For example, Epm = 0 stays 0,
            ''' while Epm = Single.NaN becomes 1.0E-05. Aaw, Upwgt, Aiaa, Daymin and Daymax use the
            ''' same test.
            ''' </summary>
            Function IsEpmValid() As Boolean
                Return Epm > Single.MinValue AndAlso Not Single.IsNaN(Epm)
            End Function
            '******************North is not in the FEHM reference manual********************************

            Private _north As Integer = DefaultNorth
            ''' <summary>
            ''' Checked like Maxit. For example, North = -1 is kept, and North = Integer.MinValue
            ''' becomes 20.
            ''' </summary>
            Property North() As Integer
                Get
                    Return _north
                End Get
                Set(ByVal value As Integer)
                    _north = value
                    If Not IsNorthValid() Then _north = DefaultNorth
                End Set
            End Property
            Function IsNorthValid() As Boolean
                Return North > Integer.MinValue
            End Function

            Private _maxsolve As Integer = DefaultMaxsolve
            ''' <summary>
            ''' Maxsolve = 0 is kept as 0. Only Integer.MinValue triggers the fallback to 100.
            ''' </summary>
            Property Maxsolve() As Integer
                Get
                    Return _maxsolve
                End Get
                Set(ByVal value As Integer)
                    _maxsolve = value
                    If Not IsMaxsolveValid() Then _maxsolve = DefaultMaxsolve
                End Set
            End Property
            Function IsMaxsolveValid() As Boolean
                Return Maxsolve > Integer.MinValue
            End Function

            Private _accm As String = DefaultAccm
            ''' <summary>
            ''' For example, Accm = "bcgs" is kept, while Accm = "cg" fails the check and reads back
            ''' as "gmre".
            ''' </summary>
            Property Accm() As String
                Get
                    Return _accm
                End Get
                Set(ByVal value As String)
                    _accm = value
                    If Not IsAccmValid() Then _accm = DefaultAccm
                End Set
            End Property
            ''' <summary>
            ''' Only the strings "bcgs" and "gmre" pass. In Visual Basic, Nothing compares equal to
            ''' an empty string, so assigning Nothing or "" falls back to "gmre", as does any string
            ''' that matches neither.
            ''' </summary>
            Function IsAccmValid() As Boolean
                Return Accm = "bcgs" OrElse Accm = DefaultAccm
            End Function

            Private _nar As Integer = DefaultNar
            ''' <summary>
            ''' Nar = -1 is kept. Only Integer.MinValue falls back to 1.
            ''' </summary>
            Property Nar() As Integer
                Get
                    Return _nar
                End Get
                Set(ByVal value As Integer)
                    _nar = value
                    If Not IsNarValid() Then _nar = DefaultNar
                End Set
            End Property
            Function IsNarValid() As Boolean
                Return Nar > Integer.MinValue
            End Function

            Private _aaw As Single = DefaultAaw
            ''' <summary>
            ''' For example, Aaw = -2.5 is kept, while Aaw = Single.NegativeInfinity fails the
            ''' comparison and becomes 1.0.
            ''' </summary>
            Property Aaw() As Single
                Get
                    Return _aaw
                End Get
                Set(ByVal value As Single)
                    _aaw = value
                    If Not IsAawValid() Then _aaw = DefaultAaw
                End Set
            End Property
            Function IsAawValid() As Boolean
                Return Aaw > Single.MinValue AndAlso Not Single.IsNaN(Aaw)
            End Function

            ''' <summary>
            ''' Not validated and independent of Agrav; setting it False leaves Agrav unchanged.
            ''' </summary>
            Private _inlude_agrav As Boolean = DefaultIncludeAgrav
            Property Include_Agrav() As Boolean
                Get
                    Return _inlude_agrav
                End Get
                Set(ByVal value As Boolean)
                    _inlude_agrav = value
                End Set
            End Property
            Private _agrav As Integer = DefaultAgrav
            ''' <summary>
            ''' Agrav is validated on its own, whatever Include_Agrav holds. For example, setting
            ''' Agrav = 2 while Include_Agrav is False still stores 2.
            ''' </summary>
            Property Agrav() As Integer
                Get
                    Return _agrav
                End Get
                Set(ByVal value As Integer)
                    _agrav = value
                    If Not IsAgravValid() Then _agrav = DefaultAgrav
                End Set
            End Property
            ''' <summary>
            ''' Agrav must be 0 to 3; anything else, including 4 or -1, reverts to 0. Include_Agrav
            ''' is a separate flag and is not consulted here.
            ''' </summary>
            Function IsAgravValid() As Boolean
                ' A new four-item list is built on each call and searched with exact integer
                ' equality, so only the values 0, 1, 2 and 3 return True.
                Return New List(Of Integer) From {0, 1, 2, 3}.Contains(Agrav)
            End Function

            Private _upwgt As Single = DefaultUpwgt
            ''' <summary>
            ''' Upwgt = 0.5 is kept, and Upwgt = Single.NaN becomes 1.0.
            ''' </summary>
            Property Upwgt() As Single
                Get
                    Return _upwgt
                End Get
                Set(ByVal value As Single)
                    _upwgt = value
                    If Not IsUpwgtValid() Then _upwgt = DefaultUpwgt
                End Set
            End Property
            Function IsUpwgtValid() As Boolean
                Return Upwgt > Single.MinValue AndAlso Not Single.IsNaN(Upwgt)
            End Function

            Private _iamm As Integer = DefaultIamm
            ''' <summary>
            ''' Iamm = -20 is kept. Only Integer.MinValue falls back to 20.
            ''' </summary>
            Property Iamm() As Integer
                Get
                    Return _iamm
                End Get
                Set(ByVal value As Integer)
                    _iamm = value
                    If Not IsIammValid() Then _iamm = DefaultIamm
                End Set
            End Property
            Function IsIammValid() As Boolean
                Return Iamm > Integer.MinValue
            End Function

            Private _aiaa As Single = DefaultAiaa
            ''' <summary>
            ''' Aiaa = 0 is kept, and Aiaa = Single.MinValue fails the strict comparison and becomes
            ''' 1.5.
            ''' </summary>
            Property Aiaa() As Single
                Get
                    Return _aiaa
                End Get
                Set(ByVal value As Single)
                    _aiaa = value
                    If Not IsAiaaValid() Then _aiaa = DefaultAiaa
                End Set
            End Property
            Function IsAiaaValid() As Boolean
                Return Aiaa > Single.MinValue AndAlso Not Single.IsNaN(Aiaa)
            End Function

            Private _daymin As Single = DefaultDaymin
            ''' <summary>
            ''' Daymin = 0 is kept. Daymin = Single.MinValue fails because the test is strictly
            ''' greater than, so it becomes the Single nearest 1.0E-09.
            ''' </summary>
            Property Daymin() As Single
                Get
                    Return _daymin
                End Get
                Set(ByVal value As Single)
                    _daymin = value
                    If Not IsDayminValid() Then _daymin = DefaultDaymin
                End Set
            End Property
            Function IsDayminValid() As Boolean
                Return Daymin > Single.MinValue AndAlso Not Single.IsNaN(Daymin)
            End Function

            Private _daymax As Single = DefaultDaymax
            ''' <summary>
            ''' Daymax = -30 is kept, because only NaN, Single.MinValue and negative infinity fail.
            ''' Daymax = Single.NaN becomes 30.
            ''' </summary>
            Property Daymax() As Single
                Get
                    Return _daymax
                End Get
                Set(ByVal value As Single)
                    _daymax = value
                    If Not IsDaymaxValid() Then _daymax = DefaultDaymax
                End Set
            End Property
            Function IsDaymaxValid() As Boolean
                Return Daymax > Single.MinValue AndAlso Not Single.IsNaN(Daymax)
            End Function

            Private _icnl As Integer = DefaultIcnl
            ''' <summary>
            ''' For example, Icnl = 6 (YZ_radPlane) is kept, and Icnl = 7 fails the list check and
            ''' becomes 1 (XY_plane).
            ''' </summary>
            Property Icnl() As Integer
                Get
                    Return _icnl
                End Get
                Set(ByVal value As Integer)
                    _icnl = value
                    If Not IsIcnlValid() Then _icnl = DefaultIcnl
                End Set
            End Property
            ''' <summary>
            ''' Accepted values are exactly the members of Fehm_Ctrl_Icnl, 0 to 6. The list is
            ''' written out by hand, so a member added to the enum is rejected here until this list
            ''' is extended too.
            ''' </summary>
            Function IsIcnlValid() As Boolean
                Return New List(Of Integer) From {0, 1, 2, 3, 4, 5, 6}.Contains(Icnl)
            End Function

            Private _lda As Integer = DefaultLda
            ''' <summary>
            ''' Lda = -1 (Calculated_Saved) is kept, and Lda = 4 becomes 0 (Calculated_NotSaved).
            ''' </summary>
            Property Lda() As Integer
                Get
                    Return _lda
                End Get
                Set(ByVal value As Integer)
                    _lda = value
                    If Not IsLdaValid() Then _lda = DefaultLda
                End Set
            End Property
            ''' <summary>
            ''' Accepted values are exactly the members of Fehm_Ctrl_Lda. Values 3 and 4 are not
            ''' members and fall back to 0. As with Icnl, the list and the enum must be kept in step
            ''' by hand.
            ''' </summary>
            Function IsLdaValid() As Boolean
                Return New List(Of Integer) From {-2, -1, 0, 1, 2, 5, 6, 7, 8}.Contains(Lda)
            End Function

            ''' <summary>
            ''' Resets the FEHM_CTRL reached through svDataSource, not necessarily Me; called on any
            ''' other instance, it still changes the source's group. Each assignment passes through
            ''' the matching setter, and every default passes its own check, so the stored results
            ''' equal the constants. Include_Agrav is not assigned here and keeps its current value.
            ''' svDataSource is dereferenced at once, so it must not be Nothing.
            ''' </summary>
            Public Function Reset_FehmCtrlSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
                '*********************************State the defaults*********************
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Maxit = SVSFEHMSettings.FEHM_CTRL.DefaultMaxit
                ' DefaultEpm is a Single assigned to a Single property, so the stored value equals
                ' the constant bit for bit and IsEpmValid passes.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Epm = SVSFEHMSettings.FEHM_CTRL.DefaultEpm
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.North = SVSFEHMSettings.FEHM_CTRL.DefaultNorth
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Maxsolve = SVSFEHMSettings.FEHM_CTRL.DefaultMaxsolve

                ' "gmre" matches one branch of IsAccmValid, so the setter keeps it and does not
                ' reach its fallback.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Accm = SVSFEHMSettings.FEHM_CTRL.DefaultAccm
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Nar = SVSFEHMSettings.FEHM_CTRL.DefaultNar
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Aaw = SVSFEHMSettings.FEHM_CTRL.DefaultAaw

                ' 0 is in the list that IsAgravValid builds, so Agrav ends at 0. Include_Agrav is
                ' left as it was.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Agrav = SVSFEHMSettings.FEHM_CTRL.DefaultAgrav
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Upwgt = SVSFEHMSettings.FEHM_CTRL.DefaultUpwgt

                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Iamm = SVSFEHMSettings.FEHM_CTRL.DefaultIamm
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Aiaa = SVSFEHMSettings.FEHM_CTRL.DefaultAiaa
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Daymin = SVSFEHMSettings.FEHM_CTRL.DefaultDaymin
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Daymax = SVSFEHMSettings.FEHM_CTRL.DefaultDaymax
                ' 1 is in the Icnl list, so the group is left in the XY_plane geometry.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Icnl = SVSFEHMSettings.FEHM_CTRL.DefaultIcnl
                ' 0 is in the Lda list. No earlier assignment in this reset reads Lda, so its
                ' position in the sequence does not matter.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmCtrl.Lda = SVSFEHMSettings.FEHM_CTRL.DefaultLda
            End Function

            ''' <summary>
            ''' Same double dispatch as the other groups: the static type of Me selects the Visit
            ''' overload for FEHM_CTRL.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds three integer selectors and twenty-two Double coefficients, Ew1 to Ew11 and Ev1 to
        ''' Ev11. This group has no reset function. A coefficient returns to NaN only through an
        ''' invalid assignment or when a new group is created.
        ''' </summary>
        <Serializable>
        Public Class FEHM_EOS
            Implements AcceptsVisitors

            ''' <summary>
            ''' Accept is declared before the constants here. Member order in a class has no effect
            ''' on behaviour or on overload choice.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

            ''' <summary>
            ''' The integer flags default to 0, but every Ew and Ev coefficient defaults to NaN. The
            ''' Ew and Ev checks reject NaN, so a fresh group reports IsEw1Valid and the others as
            ''' False. That lets a reader tell an unset coefficient from an entered one.
            ''' </summary>
            Public Const DefaultIieosd As Integer = 0
            Public Const DefaultIpsat As Integer = 0
            Public Const DefaultItsat As Integer = 0
            ''' <summary>
            ''' Double.NaN is a constant, so it can initialise a Const. NaN compares unequal even to
            ''' itself, so a test such as Ew1 = DefaultEw1 is False even when Ew1 is unset; use
            ''' Double.IsNaN or IsEw1Valid instead.
            ''' </summary>
            Public Const DefaultEw1 As Double = Double.NaN
            Public Const DefaultEw2 As Double = Double.NaN
            Public Const DefaultEw3 As Double = Double.NaN
            Public Const DefaultEw4 As Double = Double.NaN
            Public Const DefaultEw5 As Double = Double.NaN
            Public Const DefaultEw6 As Double = Double.NaN
            Public Const DefaultEw7 As Double = Double.NaN
            Public Const DefaultEw8 As Double = Double.NaN
            Public Const DefaultEw9 As Double = Double.NaN
            Public Const DefaultEw10 As Double = Double.NaN
            Public Const DefaultEw11 As Double = Double.NaN
            ''' <summary>
            ''' The Ev defaults repeat the Ew pattern: every Ev constant is NaN, so all eleven Ev
            ''' values start unset.
            ''' </summary>
            Public Const DefaultEv1 As Double = Double.NaN
            Public Const DefaultEv2 As Double = Double.NaN
            Public Const DefaultEv3 As Double = Double.NaN
            Public Const DefaultEv4 As Double = Double.NaN
            Public Const DefaultEv5 As Double = Double.NaN
            Public Const DefaultEv6 As Double = Double.NaN
            Public Const DefaultEv7 As Double = Double.NaN
            Public Const DefaultEv8 As Double = Double.NaN
            Public Const DefaultEv9 As Double = Double.NaN
            Public Const DefaultEv10 As Double = Double.NaN
            Public Const DefaultEv11 As Double = Double.NaN

            Private _iieosd As Integer = DefaultIieosd
            ''' <summary>
            ''' Iieosd = 3 is kept, and Iieosd = Integer.MinValue becomes 0.
            ''' </summary>
            Property Iieosd() As Integer
                Get
                    Return _iieosd
                End Get
                Set(ByVal value As Integer)
                    _iieosd = value
                    If Not IsIieosdValid() Then _iieosd = DefaultIieosd
                End Set
            End Property
            ''' <summary>
            ''' Only Integer.MinValue falls back to 0; Ipsat and Itsat follow the same rule.
            ''' </summary>
            Function IsIieosdValid() As Boolean
                Return Iieosd > Integer.MinValue
            End Function

            Private _ipsat As Integer = DefaultIpsat
            ''' <summary>
            ''' Ipsat = -1 is kept. Only Integer.MinValue falls back to 0.
            ''' </summary>
            Property Ipsat() As Integer
                Get
                    Return _ipsat
                End Get
                Set(ByVal value As Integer)
                    _ipsat = value
                    If Not IsIpsatValid() Then _ipsat = DefaultIpsat
                End Set
            End Property
            Function IsIpsatValid() As Boolean
                Return Ipsat > Integer.MinValue
            End Function

            Private _itsat As Integer = DefaultItsat
            ''' <summary>
            ''' Itsat follows the same Integer rule as Ipsat. Itsat = 5 is stored unchanged.
            ''' </summary>
            Property Itsat() As Integer
                Get
                    Return _itsat
                End Get
                Set(ByVal value As Integer)
                    _itsat = value
                    If Not IsItsatValid() Then _itsat = DefaultItsat
                End Set
            End Property
            Function IsItsatValid() As Boolean
                Return Itsat > Integer.MinValue
            End Function

            ''' <summary>
            ''' A new group reads Ew1 as NaN until a number is assigned, and IsEw1Valid returns
            ''' False in that state.
            ''' </summary>
            Private _ew1 As Double = DefaultEw1
            ''' <summary>
            ''' For example, Ew1 = 0 stores 0 and IsEw1Valid becomes True, while Ew1 =
            ''' Double.NegativeInfinity stores NaN.
            ''' </summary>
            Property Ew1() As Double
                Get
                    Return _ew1
                End Get
                Set(ByVal value As Double)
                    _ew1 = value
                    If Not IsEw1Valid() Then _ew1 = DefaultEw1
                End Set
            End Property
            ''' <summary>
            ''' Rejects NaN, Double.MinValue and negative infinity. An invalid assignment falls back
            ''' to NaN, so the coefficient returns to the unset state instead of taking a number.
            ''' The same holds for every Ew and Ev below.
            ''' </summary>
            Function IsEw1Valid() As Boolean
                Return Ew1 > Double.MinValue AndAlso Not Double.IsNaN(Ew1)
            End Function

            Private _ew2 As Double = DefaultEw2
            ''' <summary>
            ''' Ew2 is set and checked independently of Ew1. Entering Ew2 while Ew1 is still NaN
            ''' leaves Ew1 unset.
            ''' </summary>
            Property Ew2() As Double
                Get
                    Return _ew2
                End Get
                Set(ByVal value As Double)
                    _ew2 = value
                    If Not IsEw2Valid() Then _ew2 = DefaultEw2
                End Set
            End Property
            Function IsEw2Valid() As Boolean
                Return Ew2 > Double.MinValue AndAlso Not Double.IsNaN(Ew2)
            End Function

            Private _ew3 As Double = DefaultEw3
            Property Ew3() As Double
                Get
                    Return _ew3
                End Get
                Set(ByVal value As Double)
                    _ew3 = value
                    If Not IsEw3Valid() Then _ew3 = DefaultEw3
                End Set
            End Property
            Function IsEw3Valid() As Boolean
                Return Ew3 > Double.MinValue AndAlso Not Double.IsNaN(Ew3)
            End Function

            Private _ew4 As Double = DefaultEw4
            Property Ew4() As Double
                Get
                    Return _ew4
                End Get
                Set(ByVal value As Double)
                    _ew4 = value
                    If Not IsEw4Valid() Then _ew4 = DefaultEw4
                End Set
            End Property
            Function IsEw4Valid() As Boolean
                Return Ew4 > Double.MinValue AndAlso Not Double.IsNaN(Ew4)
            End Function

            Private _ew5 As Double = DefaultEw5
            Property Ew5() As Double
                Get
                    Return _ew5
                End Get
                Set(ByVal value As Double)
                    _ew5 = value
                    If Not IsEw5Valid() Then _ew5 = DefaultEw5
                End Set
            End Property
            Function IsEw5Valid() As Boolean
                Return Ew5 > Double.MinValue AndAlso Not Double.IsNaN(Ew5)
            End Function

            Private _ew6 As Double = DefaultEw6
            Property Ew6() As Double
                Get
                    Return _ew6
                End Get
                Set(ByVal value As Double)
                    _ew6 = value
                    If Not IsEw6Valid() Then _ew6 = DefaultEw6
                End Set
            End Property
            Function IsEw6Valid() As Boolean
                Return Ew6 > Double.MinValue AndAlso Not Double.IsNaN(Ew6)
            End Function

            Private _ew7 As Double = DefaultEw7
            Property Ew7() As Double
                Get
                    Return _ew7
                End Get
                Set(ByVal value As Double)
                    _ew7 = value
                    If Not IsEw7Valid() Then _ew7 = DefaultEw7
                End Set
            End Property
            Function IsEw7Valid() As Boolean
                Return Ew7 > Double.MinValue AndAlso Not Double.IsNaN(Ew7)
            End Function

            Private _ew8 As Double = DefaultEw8
            Property Ew8() As Double
                Get
                    Return _ew8
                End Get
                Set(ByVal value As Double)
                    _ew8 = value
                    If Not IsEw8Valid() Then _ew8 = DefaultEw8
                End Set
            End Property
            Function IsEw8Valid() As Boolean
                Return Ew8 > Double.MinValue AndAlso Not Double.IsNaN(Ew8)
            End Function

            Private _ew9 As Double = DefaultEw9
            Property Ew9() As Double
                Get
                    Return _ew9
                End Get
                Set(ByVal value As Double)
                    _ew9 = value
                    If Not IsEw9Valid() Then _ew9 = DefaultEw9
                End Set
            End Property
            Function IsEw9Valid() As Boolean
                Return Ew9 > Double.MinValue AndAlso Not Double.IsNaN(Ew9)
            End Function

            Private _ew10 As Double = DefaultEw10
            Property Ew10() As Double
                Get
                    Return _ew10
                End Get
                Set(ByVal value As Double)
                    _ew10 = value
                    If Not IsEw10Valid() Then _ew10 = DefaultEw10
                End Set
            End Property
            Function IsEw10Valid() As Boolean
                Return Ew10 > Double.MinValue AndAlso Not Double.IsNaN(Ew10)
            End Function

            Private _ew11 As Double = DefaultEw11
            Property Ew11() As Double
                Get
                    Return _ew11
                End Get
                Set(ByVal value As Double)
                    _ew11 = value
                    If Not IsEw11Valid() Then _ew11 = DefaultEw11
                End Set
            End Property
            Function IsEw11Valid() As Boolean
                Return Ew11 > Double.MinValue AndAlso Not Double.IsNaN(Ew11)
            End Function

            Private _ev1 As Double = DefaultEv1
            ''' <summary>
            ''' Ev1 to Ev11 mirror Ew1 to Ew11 field by field, but they are stored separately.
            ''' Setting Ew1 does not change Ev1.
            ''' </summary>
            Property Ev1() As Double
                Get
                    Return _ev1
                End Get
                Set(ByVal value As Double)
                    _ev1 = value
                    If Not IsEv1Valid() Then _ev1 = DefaultEv1
                End Set
            End Property
            Function IsEv1Valid() As Boolean
                Return Ev1 > Double.MinValue AndAlso Not Double.IsNaN(Ev1)
            End Function

            Private _ev2 As Double = DefaultEv2
            Property Ev2() As Double
                Get
                    Return _ev2
                End Get
                Set(ByVal value As Double)
                    _ev2 = value
                    If Not IsEv2Valid() Then _ev2 = DefaultEv2
                End Set
            End Property
            Function IsEv2Valid() As Boolean
                Return Ev2 > Double.MinValue AndAlso Not Double.IsNaN(Ev2)
            End Function

            Private _ev3 As Double = DefaultEv3
            Property Ev3() As Double
                Get
                    Return _ev3
                End Get
                Set(ByVal value As Double)
                    _ev3 = value
                    If Not IsEv3Valid() Then _ev3 = DefaultEv3
                End Set
            End Property
            Function IsEv3Valid() As Boolean
                Return Ev3 > Double.MinValue AndAlso Not Double.IsNaN(Ev3)
            End Function

            Private _ev4 As Double = DefaultEv4
            Property Ev4() As Double
                Get
                    Return _ev4
                End Get
                Set(ByVal value As Double)
                    _ev4 = value
                    If Not IsEv4Valid() Then _ev4 = DefaultEv4
                End Set
            End Property
            Function IsEv4Valid() As Boolean
                Return Ev4 > Double.MinValue AndAlso Not Double.IsNaN(Ev4)
            End Function

            Private _ev5 As Double = DefaultEv5
            Property Ev5() As Double
                Get
                    Return _ev5
                End Get
                Set(ByVal value As Double)
                    _ev5 = value
                    If Not IsEv5Valid() Then _ev5 = DefaultEv5
                End Set
            End Property
            Function IsEv5Valid() As Boolean
                Return Ev5 > Double.MinValue AndAlso Not Double.IsNaN(Ev5)
            End Function

            Private _ev6 As Double = DefaultEv6
            Property Ev6() As Double
                Get
                    Return _ev6
                End Get
                Set(ByVal value As Double)
                    _ev6 = value
                    If Not IsEv6Valid() Then _ev6 = DefaultEv6
                End Set
            End Property
            Function IsEv6Valid() As Boolean
                Return Ev6 > Double.MinValue AndAlso Not Double.IsNaN(Ev6)
            End Function

            Private _ev7 As Double = DefaultEv7
            Property Ev7() As Double
                Get
                    Return _ev7
                End Get
                Set(ByVal value As Double)
                    _ev7 = value
                    If Not IsEv7Valid() Then _ev7 = DefaultEv7
                End Set
            End Property
            Function IsEv7Valid() As Boolean
                Return Ev7 > Double.MinValue AndAlso Not Double.IsNaN(Ev7)
            End Function

            Private _ev8 As Double = DefaultEv8
            Property Ev8() As Double
                Get
                    Return _ev8
                End Get
                Set(ByVal value As Double)
                    _ev8 = value
                    If Not IsEv8Valid() Then _ev8 = DefaultEv8
                End Set
            End Property
            Function IsEv8Valid() As Boolean
                Return Ev8 > Double.MinValue AndAlso Not Double.IsNaN(Ev8)
            End Function

            Private _ev9 As Double = DefaultEv9
            Property Ev9() As Double
                Get
                    Return _ev9
                End Get
                Set(ByVal value As Double)
                    _ev9 = value
                    If Not IsEv9Valid() Then _ev9 = DefaultEv9
                End Set
            End Property
            Function IsEv9Valid() As Boolean
                Return Ev9 > Double.MinValue AndAlso Not Double.IsNaN(Ev9)
            End Function

            Private _ev10 As Double = DefaultEv10
            Property Ev10() As Double
                Get
                    Return _ev10
                End Get
                Set(ByVal value As Double)
                    _ev10 = value
                    If Not IsEv10Valid() Then _ev10 = DefaultEv10
                End Set
            End Property
            Function IsEv10Valid() As Boolean
                Return Ev10 > Double.MinValue AndAlso Not Double.IsNaN(Ev10)
            End Function


            Private _ev11 As Double = DefaultEv11
            ''' <summary>
            ''' Ev11 is the last coefficient. Like the others, Ev11 = 1.0E+300 is kept, and only
            ''' NaN, Double.MinValue and negative infinity fall back to NaN.
            ''' </summary>
            Property Ev11() As Double
                Get
                    Return _ev11
                End Get
                Set(ByVal value As Double)
                    _ev11 = value
                    If Not IsEv11Valid() Then _ev11 = DefaultEv11
                End Set
            End Property
            Function IsEv11Valid() As Boolean
                Return Ev11 > Double.MinValue AndAlso Not Double.IsNaN(Ev11)
            End Function
        End Class

        ''' <summary>
        ''' Holds a Boolean switch and one Double value. Include_Head is not consulted by Head0's
        ''' check, so Head0 keeps its value while the switch is False.
        ''' </summary>
        <Serializable>
        Public Class FEHM_HEAD
            Implements AcceptsVisitors
            Public Const DefaultInclude_Head As Boolean = False
            ''' <summary>
            ''' 0 passes IsHead0Valid, so an invalid Head0 falls back to a value that is itself
            ''' valid.
            ''' </summary>
            Public Const DefaultHead0 As Double = 0
            Private _include_head As Boolean = DefaultInclude_Head
            Property Include_Head() As Boolean
                Get
                    Return _include_head
                End Get
                Set(ByVal value As Boolean)
                    _include_head = value
                End Set
            End Property
            Private _head0 As Double = DefaultHead0
            ''' <summary>
            ''' For example, Head0 = -12.5 is kept, and Head0 = Double.NegativeInfinity fails the
            ''' comparison and becomes 0.
            ''' </summary>
            Property Head0() As Double
                Get
                    Return _head0
                End Get
                Set(ByVal value As Double)
                    _head0 = value
                    If Not IsHead0Valid() Then _head0 = DefaultHead0
                End Set
            End Property
            ''' <summary>
            ''' Same Double rule as elsewhere; the default 0 is itself valid.
            ''' </summary>
            Function IsHead0Valid() As Boolean
                Return Head0 > Double.MinValue AndAlso Not Double.IsNaN(Head0)
            End Function
            ''' <summary>
            ''' Dispatches to the Visit overload for FEHM_HEAD.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds an Include switch, ten Single or Integer solver values and Rnmax. Most fall back
        ''' only on NaN or extreme values, while Tmch_Selected and Iback are limited to small fixed
        ''' sets. Reset_FehmIterSettings writes every default back, including the switch.
        ''' </summary>
        <Serializable>
        Public Class FEHM_ITER
            Implements AcceptsVisitors

            ''' <summary>
            ''' A new group starts with its Include flag True, unlike FEHM_HEAD, FEHM_ITUP,
            ''' FEHM_IUPK, FEHM_BOUS, FEHM_ZNEG and FEHM_RICH, whose Include defaults are False.
            ''' </summary>
            Public Const DefaultInclude_Iter As Boolean = True
            ''' <summary>
            ''' G1 and G2 share the value 1.0E-06 but are separate constants, so changing one leaves
            ''' the other as it is.
            ''' </summary>
            Public Const DefaultG1 As Single = 1.0E-06
            Public Const DefaultG2 As Single = 1.0E-06
            ''' <summary>
            ''' G3 defaults to 0.001, a thousand times larger than G1 and G2. The checks do not
            ''' compare the three values with each other.
            ''' </summary>
            Public Const DefaultG3 As Single = 0.001
            ''' <summary>
            ''' 0 is one of the two values IsTmch_SelectedValid accepts, so the fallback passes its
            ''' own check.
            ''' </summary>
            Public Const DefaultTmch_Selected As Integer = 0
            ''' <summary>
            ''' The negative default passes, because the Single check rejects only NaN,
            ''' Single.MinValue and negative infinity. The sign is never validated.
            ''' </summary>
            Public Const DefaultTmch_Tol As Single = -0.001
            Public Const DefaultTmch_NR As Single = 0.000000001
            Public Const DefaultOverf As Single = 1.1
            Public Const DefaultIrdof As Integer = 0
            Public Const DefaultIslord As Integer = 0
            Public Const DefaultIback As Integer = 0
            ''' <summary>
            ''' Icoupl falls back to 5, unlike Irdof, Islord and Iback, which fall back to 0.
            ''' </summary>
            Public Const DefaultIcoupl As Integer = 5
            ''' <summary>
            ''' Single cannot hold 1.0E+11 exactly. The nearest Single, 99,999,997,952, is what is
            ''' stored and compared. Adjacent Singles at this size are 8192 apart.
            ''' </summary>
            Public Const DefaultRnmax As Single = 100000000000.0

            Private _include_iter As Boolean = DefaultInclude_Iter
            Property Include_Iter() As Boolean
                Get
                    Return _include_iter
                End Get
                Set(ByVal value As Boolean)
                    _include_iter = value
                End Set
            End Property

            Private _g1 As Single = DefaultG1
            ''' <summary>
            ''' G1 = 0 is kept, and G1 = Single.NaN becomes the Single nearest 1.0E-06.
            ''' </summary>
            Property G1() As Single
                Get
                    Return _g1
                End Get
                Set(ByVal value As Single)
                    _g1 = value
                    If Not IsG1Valid() Then _g1 = DefaultG1
                End Set
            End Property
            Function IsG1Valid() As Boolean
                Return G1 > Single.MinValue AndAlso Not Single.IsNaN(G1)
            End Function

            Private _g2 As Single = DefaultG2
            Property G2() As Single
                Get
                    Return _g2
                End Get
                Set(ByVal value As Single)
                    _g2 = value
                    If Not IsG2Valid() Then _g2 = DefaultG2
                End Set
            End Property
            Function IsG2Valid() As Boolean
                Return G2 > Single.MinValue AndAlso Not Single.IsNaN(G2)
            End Function

            Private _g3 As Single = DefaultG3
            Property G3() As Single
                Get
                    Return _g3
                End Get
                Set(ByVal value As Single)
                    _g3 = value
                    If Not IsG3Valid() Then _g3 = DefaultG3
                End Set
            End Property
            Function IsG3Valid() As Boolean
                Return G3 > Single.MinValue AndAlso Not Single.IsNaN(G3)
            End Function

            Private _tmch_selected As Integer = DefaultTmch_Selected
            ''' <summary>
            ''' Tmch_Selected = 1 is kept, and Tmch_Selected = -1 fails the equality test and
            ''' becomes 0.
            ''' </summary>
            Property Tmch_Selected() As Integer
                Get
                    Return _tmch_selected
                End Get
                Set(ByVal value As Integer)
                    _tmch_selected = value
                    If Not IsTmch_SelectedValid() Then _tmch_selected = DefaultTmch_Selected
                End Set
            End Property
            ''' <summary>
            ''' Only 0 and 1 are kept; 2 or any other value falls back to 0.
            ''' </summary>
            Function IsTmch_SelectedValid() As Boolean
                Return Tmch_Selected = 0 OrElse Tmch_Selected = 1
            End Function

            Private _tmch_tol As Single = DefaultTmch_Tol
            ''' <summary>
            ''' Tmch_Tol = 0.001 is kept just as the negative default is. The sign is not checked in
            ''' either direction.
            ''' </summary>
            Property Tmch_Tol() As Single
                Get
                    Return _tmch_tol
                End Get
                Set(ByVal value As Single)
                    _tmch_tol = value
                    If Not IsTmch_TolValid() Then _tmch_tol = DefaultTmch_Tol
                End Set
            End Property
            Function IsTmch_TolValid() As Boolean
                Return Tmch_Tol > Single.MinValue AndAlso Not Single.IsNaN(Tmch_Tol)
            End Function

            Private _tmch_nr As Single = DefaultTmch_NR
            Property Tmch_NR() As Single
                Get
                    Return _tmch_nr
                End Get
                Set(ByVal value As Single)
                    _tmch_nr = value
                    If Not IsTmch_NRValid() Then _tmch_nr = DefaultTmch_NR
                End Set
            End Property
            Function IsTmch_NRValid() As Boolean
                Return Tmch_NR > Single.MinValue AndAlso Not Single.IsNaN(Tmch_NR)
            End Function

            Private _overf As Single = DefaultOverf
            ''' <summary>
            ''' Overf = 0.9 is kept, and Overf = Single.NaN becomes the Single nearest 1.1.
            ''' </summary>
            Property Overf() As Single
                Get
                    Return _overf
                End Get
                Set(ByVal value As Single)
                    _overf = value
                    If Not IsOverfValid() Then _overf = DefaultOverf
                End Set
            End Property
            Function IsOverfValid() As Boolean
                Return Overf > Single.MinValue AndAlso Not Single.IsNaN(Overf)
            End Function

            Private _irdof As Integer = DefaultIrdof
            Property Irdof() As Integer
                Get
                    Return _irdof
                End Get
                Set(ByVal value As Integer)
                    _irdof = value
                    If Not IsIrdofValid() Then _irdof = DefaultIrdof
                End Set
            End Property
            Function IsIrdofValid() As Boolean
                Return Irdof > Integer.MinValue
            End Function

            Private _islord As Integer = DefaultIslord
            Property Islord() As Integer
                Get
                    Return _islord
                End Get
                Set(ByVal value As Integer)
                    _islord = value
                    If Not IsIslordValid() Then _islord = DefaultIslord
                End Set
            End Property
            Function IsIslordValid() As Boolean
                Return Islord > Integer.MinValue
            End Function

            Private _iback As Integer = DefaultIback
            ''' <summary>
            ''' Iback = 2 is kept, and Iback = 3 becomes 0.
            ''' </summary>
            Property Iback() As Integer
                Get
                    Return _iback
                End Get
                Set(ByVal value As Integer)
                    _iback = value
                    If Not IsIbackValid() Then _iback = DefaultIback
                End Set
            End Property
            ''' <summary>
            ''' Iback must be 0, 1 or 2; anything else reverts to 0.
            ''' </summary>
            Function IsIbackValid() As Boolean
                Return New List(Of Integer) From {0, 1, 2}.Contains(Iback)
            End Function

            Private _icoupl As Integer = DefaultIcoupl
            ''' <summary>
            ''' Icoupl = 0 is kept. Only Integer.MinValue restores 5.
            ''' </summary>
            Property Icoupl() As Integer
                Get
                    Return _icoupl
                End Get
                Set(ByVal value As Integer)
                    _icoupl = value
                    If Not IsIcouplValid() Then _icoupl = DefaultIcoupl
                End Set
            End Property
            Function IsIcouplValid() As Boolean
                ' Only Integer.MinValue falls back to 5; Irdof and Islord follow the same rule
                ' with a fallback of 0.
                Return Icoupl > Integer.MinValue
            End Function

            Private _rnmax As Single = DefaultRnmax
            ''' <summary>
            ''' For example, Rnmax = 1.0E+12 is kept, and Rnmax = Single.NaN becomes the rounded
            ''' default near 1.0E+11.
            ''' </summary>
            Property Rnmax() As Single
                Get
                    Return _rnmax
                End Get
                Set(ByVal value As Single)
                    _rnmax = value
                    If Not IsRnmaxValid() Then _rnmax = DefaultRnmax
                End Set
            End Property
            Function IsRnmaxValid() As Boolean
                Return Rnmax > Single.MinValue AndAlso Not Single.IsNaN(Rnmax)
            End Function

            ''' <summary>
            ''' Same pattern as Reset_FehmCtrlSettings, acting on the FehmIter group of svDataSource
            ''' rather than on Me.
            ''' </summary>
            Public Function Reset_FehmIterSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
                ' No setter in this group reads another property, so the order of these
                ' assignments does not affect the result.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.G1 = SVSFEHMSettings.FEHM_ITER.DefaultG1
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.G2 = SVSFEHMSettings.FEHM_ITER.DefaultG2
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.G3 = SVSFEHMSettings.FEHM_ITER.DefaultG3
                ' 0 satisfies IsTmch_SelectedValid, so the reset leaves Tmch_Selected at 0 without
                ' a fallback.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Tmch_Selected = SVSFEHMSettings.FEHM_ITER.DefaultTmch_Selected
                ' The negative default -0.001 passes the Single check, so it is stored as given.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Tmch_Tol = SVSFEHMSettings.FEHM_ITER.DefaultTmch_Tol
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Tmch_NR = SVSFEHMSettings.FEHM_ITER.DefaultTmch_NR
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Overf = SVSFEHMSettings.FEHM_ITER.DefaultOverf
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Irdof = SVSFEHMSettings.FEHM_ITER.DefaultIrdof
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Islord = SVSFEHMSettings.FEHM_ITER.DefaultIslord
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Iback = SVSFEHMSettings.FEHM_ITER.DefaultIback
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Icoupl = SVSFEHMSettings.FEHM_ITER.DefaultIcoupl
                ' The Single constant is assigned unchanged, so Rnmax ends equal to DefaultRnmax,
                ' that is 99,999,997,952.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Rnmax = SVSFEHMSettings.FEHM_ITER.DefaultRnmax
                ' Unlike the CTRL reset, this one also restores the Include flag, to True.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmIter.Include_Iter = SVSFEHMSettings.FEHM_ITER.DefaultInclude_Iter
            End Function

            ''' <summary>
            ''' Dispatches to the Visit overload for FEHM_ITER.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds an Include switch and one Integer. The switch is not consulted by Iad_Up's check.
        ''' </summary>
        <Serializable>
        Public Class FEHM_ITUP
            Implements AcceptsVisitors
            Public Const DefaultInclude_Itup As Boolean = False
            Public Const DefaultIad_Up As Integer = 2
            Private _include_itup As Boolean = DefaultInclude_Itup
            Property Include_Itup() As Boolean
                Get
                    Return _include_itup
                End Get
                Set(ByVal value As Boolean)
                    _include_itup = value
                End Set
            End Property
            Private _iad_up As Integer = DefaultIad_Up
            ''' <summary>
            ''' Iad_Up = 1 is kept, and Iad_Up = Integer.MinValue becomes 2.
            ''' </summary>
            Property Iad_Up() As Integer
                Get
                    Return _iad_up
                End Get
                Set(ByVal value As Integer)
                    _iad_up = value
                    If Not IsIad_UpValid() Then _iad_up = DefaultIad_Up
                End Set
            End Property
            ''' <summary>
            ''' Only Integer.MinValue falls back to 2; zero and negatives are kept.
            ''' </summary>
            Function IsIad_UpValid() As Boolean
                Return Iad_Up > Integer.MinValue
            End Function
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds only an Include switch, with no value properties and no checks. A new group starts
        ''' with it False.
        ''' </summary>
        <Serializable>
        Public Class FEHM_IUPK
            Implements AcceptsVisitors
            Public Const DefaultInclude_Iupk As Boolean = False
            Private _include_iupk As Boolean = DefaultInclude_Iupk
            Property Include_iupk() As Boolean
                Get
                    Return _include_iupk
                End Get
                Set(ByVal value As Boolean)
                    _include_iupk = value
                End Set
            End Property
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Same shape as FEHM_IUPK: one unchecked Boolean that starts False.
        ''' </summary>
        <Serializable>
        Public Class FEHM_BOUS
            Implements AcceptsVisitors
            Public Const DefaultInclude_Bous As Boolean = False
            Private _include_bous As Boolean = DefaultInclude_Bous
            Property Include_bous() As Boolean
                Get
                    Return _include_bous
                End Get
                Set(ByVal value As Boolean)
                    _include_bous = value
                End Set
            End Property
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Same shape as FEHM_IUPK: one unchecked Boolean that starts False.
        ''' </summary>
        <Serializable>
        Public Class FEHM_ZNEG
            Implements AcceptsVisitors
            Public Const DefaultInclude_Zneg As Boolean = False
            Private _include_zneg As Boolean = DefaultInclude_Zneg
            Property Include_zneg() As Boolean
                Get
                    Return _include_zneg
                End Get
                Set(ByVal value As Boolean)
                    _include_zneg = value
                End Set
            End Property
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds an Include switch and four Double values. Each value falls back to its own
        ''' constant only on NaN, Double.MinValue or negative infinity. This group has no reset
        ''' function.
        ''' </summary>
        <Serializable>
        Public Class FEHM_RICH
            Implements AcceptsVisitors
            Public Const DefaultInclude_Rich As Boolean = False
            ''' <summary>
            ''' 0.9 passes IsStrd_RichValid, so the fallback value is itself valid.
            ''' </summary>
            Public Const DefaultStrd_Rich As Double = 0.9
            Public Const DefaultTol_Phase As Double = 0.00001
            ''' <summary>
            ''' Pchng and Schng share the value 0.0001 but are separate constants, so changing one
            ''' leaves the other as it is.
            ''' </summary>
            Public Const DefaultPchng As Double = 0.0001
            Public Const DefaultSchng As Double = 0.0001

            ''' <summary>
            ''' Not validated. Turning it off does not reset Strd_Rich or the other values in this
            ''' group.
            ''' </summary>
            Private _include_richards As Boolean = DefaultInclude_Rich
            Property Include_Richards() As Boolean
                Get
                    Return _include_richards
                End Get
                Set(ByVal value As Boolean)
                    _include_richards = value
                End Set
            End Property

            Private _strd_rich As Double = DefaultStrd_Rich
            Property Strd_Rich() As Double
                Get
                    Return _strd_rich
                End Get
                Set(ByVal value As Double)
                    _strd_rich = value
                    If Not IsStrd_RichValid() Then _strd_rich = DefaultStrd_Rich
                End Set
            End Property
            ''' <summary>
            ''' Rejects NaN, Double.MinValue and negative infinity. Values outside 0 to 1 are kept
            ''' as given; Tol_Phase, Pchng and Schng follow the same rule.
            ''' </summary>
            Function IsStrd_RichValid() As Boolean
                Return Strd_Rich > Double.MinValue AndAlso Not Double.IsNaN(Strd_Rich)
            End Function

            Private _tol_phase As Double = DefaultTol_Phase
            ''' <summary>
            ''' Tol_Phase = -0.00001 is kept, and Tol_Phase = Double.NaN becomes 0.00001.
            ''' </summary>
            Property Tol_Phase() As Double
                Get
                    Return _tol_phase
                End Get
                Set(ByVal value As Double)
                    _tol_phase = value
                    If Not IsTol_PhaseValid() Then _tol_phase = DefaultTol_Phase
                End Set
            End Property
            Function IsTol_PhaseValid() As Boolean
                Return Tol_Phase > Double.MinValue AndAlso Not Double.IsNaN(Tol_Phase)
            End Function

            Private _pchng As Double = DefaultPchng
            ''' <summary>
            ''' Pchng = 0 is kept, and Pchng = Double.MinValue fails the strict comparison and
            ''' becomes 0.0001.
            ''' </summary>
            Property Pchng() As Double
                Get
                    Return _pchng
                End Get
                Set(ByVal value As Double)
                    _pchng = value
                    If Not IsPchngValid() Then _pchng = DefaultPchng
                End Set
            End Property
            Function IsPchngValid() As Boolean
                Return Pchng > Double.MinValue AndAlso Not Double.IsNaN(Pchng)
            End Function

            Private _schng As Double = DefaultSchng
            ''' <summary>
            ''' Schng follows the same rule as Pchng and does not depend on it.
            ''' </summary>
            Property Schng() As Double
                Get
                    Return _schng
                End Get
                Set(ByVal value As Double)
                    _schng = value
                    If Not IsSchngValid() Then _schng = DefaultSchng
                End Set
            End Property
            Function IsSchngValid() As Boolean
                Return Schng > Double.MinValue AndAlso Not Double.IsNaN(Schng)
            End Function

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds two Integer selectors, each limited to the values -1 and 1 by its check.
        ''' </summary>
        <Serializable>
        Public Class FEHM_SOL
            Implements AcceptsVisitors

            ''' <summary>
            ''' This enum has no zero member. An unassigned Fehm_Sol_Intg variable therefore holds
            ''' 0, which matches no member and which IsIntgValid rejects.
            ''' </summary>
            Public Enum Fehm_Sol_Intg
                Lobatto_Quadrature = -1
                Gauss_Quadrature = 1
            End Enum

            ''' <summary>
            ''' 1 is one of the two values IsNttValid accepts, so the fallback passes its own check.
            ''' </summary>
            Public Const DefaultNtt As Integer = 1
            ''' <summary>
            ''' -1 is Fehm_Sol_Intg.Lobatto_Quadrature, converted to Integer at compile time.
            ''' </summary>
            Public Const DefaultIntg As Integer = Fehm_Sol_Intg.Lobatto_Quadrature

            Private _ntt As Integer = DefaultNtt
            ''' <summary>
            ''' Ntt = -1 is kept, while Ntt = 2 becomes 1.
            ''' </summary>
            Property Ntt() As Integer
                Get
                    Return _ntt
                End Get
                Set(ByVal value As Integer)
                    _ntt = value
                    If Not IsNttValid() Then _ntt = DefaultNtt
                End Set
            End Property
            ''' <summary>
            ''' Only -1 or 1 is kept. Any other value, including 0, becomes 1.
            ''' </summary>
            Function IsNttValid() As Boolean
                Return Ntt = -1 OrElse Ntt = 1
            End Function

            Private _intg As Integer = DefaultIntg
            ''' <summary>
            ''' For example, Intg = 1 (Gauss_Quadrature) is kept, and Intg = 0 becomes -1
            ''' (Lobatto_Quadrature).
            ''' </summary>
            Property Intg() As Integer
                Get
                    Return _intg
                End Get
                Set(ByVal value As Integer)
                    _intg = value
                    If Not IsIntgValid() Then _intg = DefaultIntg
                End Set
            End Property
            ''' <summary>
            ''' The list is built from the enum members, so it follows a renumbering of them. A new
            ''' member is still rejected until it is added here.
            ''' </summary>
            Function IsIntgValid() As Boolean
                Return New List(Of Integer) From {Fehm_Sol_Intg.Lobatto_Quadrature, Fehm_Sol_Intg.Gauss_Quadrature}.Contains(Intg)
            End Function

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds fifteen steady-state values, each with a Use_ switch, plus the extra switch
        ''' Use_Sper. Values and switches are stored separately, so turning a switch off keeps its
        ''' value. Reset_FehmSteaSettings writes every value and every switch back.
        ''' </summary>
        <Serializable>
        Public Class FEHM_STEA
            Implements AcceptsVisitors

            Public Const DefaultShead As Double = 0.00001
            Public Const DefaultSpres As Double = 0.0001
            Public Const DefaultStemp As Double = 0.01
            Public Const DefaultSsat As Double = 0.1
            Public Const DefaultSair As Double = 1.0
            Public Const DefaultSflux As Double = 0.001
            Public Const DefaultSent As Double = 0.00001
            ''' <summary>
            ''' Stime defaults to 100000.0. The check does not bound it, so Stime = 1.0E+20 is kept.
            ''' </summary>
            Public Const DefaultStime As Double = 100000.0
            Public Const DefaultSday As Double = 0.001
            Public Const DefaultSmult As Double = 1.5
            ''' <summary>
            ''' Smstep and Snstep are the only Integer values in this group; the other thirteen are
            ''' Doubles.
            ''' </summary>
            Public Const DefaultSmstep As Integer = 2
            Public Const DefaultSnstep As Integer = 2000
            Public Const DefaultShtl As Double = 0.1
            Public Const DefaultStmch As Double = 0.001
            Public Const DefaultSacc As Double = 0.001

            ''' <summary>
            ''' Flags set True here are the ones Reset_FehmSteaSettings turns back on: Shead, Spres,
            ''' Sflux, Stime, Sday, Smult, Smstep, Snstep and Stmch.
            ''' </summary>
            Public Const DefaultUse_Shead As Boolean = True
            Public Const DefaultUse_Spres As Boolean = True
            ''' <summary>
            ''' Six value switches start False: Stemp, Ssat, Sair, Sent, Shtl and Sacc. Their values
            ''' still hold defaults and pass their checks.
            ''' </summary>
            Public Const DefaultUse_Stemp As Boolean = False
            Public Const DefaultUse_Ssat As Boolean = False
            Public Const DefaultUse_Sair As Boolean = False
            Public Const DefaultUse_Sflux As Boolean = True
            Public Const DefaultUse_Sent As Boolean = False
            Public Const DefaultUse_Stime As Boolean = True
            Public Const DefaultUse_Sday As Boolean = True
            Public Const DefaultUse_Smult As Boolean = True
            Public Const DefaultUse_Smstep As Boolean = True
            Public Const DefaultUse_Snstep As Boolean = True
            Public Const DefaultUse_Shtl As Boolean = False
            Public Const DefaultUse_Stmch As Boolean = True
            Public Const DefaultUse_Sacc As Boolean = False
            ''' <summary>
            ''' Use_Sper has no matching value property in this group; it is a standalone flag.
            ''' </summary>
            Public Const DefaultUse_Sper As Boolean = False

            Private _shead As Double = DefaultShead
            ''' <summary>
            ''' Shead = 0 is kept, and Shead = Double.NaN becomes 0.00001.
            ''' </summary>
            Property Shead() As Double
                Get
                    Return _shead
                End Get
                Set(ByVal value As Double)
                    _shead = value
                    If Not IsSheadValid() Then _shead = DefaultShead
                End Set
            End Property
            ''' <summary>
            ''' Rejects only NaN, Double.MinValue and negative infinity; zero and negative values
            ''' are kept. Every Double value in this group uses the same test.
            ''' </summary>
            Function IsSheadValid() As Boolean
                Return Shead > Double.MinValue AndAlso Not Double.IsNaN(Shead)
            End Function

            Private _spres As Double = DefaultSpres
            ''' <summary>
            ''' Spres = -0.0001 is kept, because only NaN, Double.MinValue and negative infinity
            ''' fail.
            ''' </summary>
            Property Spres() As Double
                Get
                    Return _spres
                End Get
                Set(ByVal value As Double)
                    _spres = value
                    If Not IsSpresValid() Then _spres = DefaultSpres
                End Set
            End Property
            Function IsSpresValid() As Boolean
                Return Spres > Double.MinValue AndAlso Not Double.IsNaN(Spres)
            End Function

            Private _stemp As Double = DefaultStemp
            Property Stemp() As Double
                Get
                    Return _stemp
                End Get
                Set(ByVal value As Double)
                    _stemp = value
                    If Not IsStempValid() Then _stemp = DefaultStemp
                End Set
            End Property
            Function IsStempValid() As Boolean
                Return Stemp > Double.MinValue AndAlso Not Double.IsNaN(Stemp)
            End Function

            Private _ssat As Double = DefaultSsat
            Property Ssat() As Double
                Get
                    Return _ssat
                End Get
                Set(ByVal value As Double)
                    _ssat = value
                    If Not IsSsatValid() Then _ssat = DefaultSsat
                End Set
            End Property
            Function IsSsatValid() As Boolean
                Return Ssat > Double.MinValue AndAlso Not Double.IsNaN(Ssat)
            End Function

            Private _sair As Double = DefaultSair
            ''' <summary>
            ''' Sair defaults to 1.0, the largest of the Double defaults here apart from Stime and
            ''' Smult.
            ''' </summary>
            Property Sair() As Double
                Get
                    Return _sair
                End Get
                Set(ByVal value As Double)
                    _sair = value
                    If Not IsSairValid() Then _sair = DefaultSair
                End Set
            End Property
            Function IsSairValid() As Boolean
                Return Sair > Double.MinValue AndAlso Not Double.IsNaN(Sair)
            End Function

            Private _sflux As Double = DefaultSflux
            Property Sflux() As Double
                Get
                    Return _sflux
                End Get
                Set(ByVal value As Double)
                    _sflux = value
                    If Not IsSfluxValid() Then _sflux = DefaultSflux
                End Set
            End Property
            Function IsSfluxValid() As Boolean
                Return Sflux > Double.MinValue AndAlso Not Double.IsNaN(Sflux)
            End Function

            Private _sent As Double = DefaultSent
            Property Sent() As Double
                Get
                    Return _sent
                End Get
                Set(ByVal value As Double)
                    _sent = value
                    If Not IsSentValid() Then _sent = DefaultSent
                End Set
            End Property
            Function IsSentValid() As Boolean
                Return Sent > Double.MinValue AndAlso Not Double.IsNaN(Sent)
            End Function

            Private _stime As Double = DefaultStime
            Property Stime() As Double
                Get
                    Return _stime
                End Get
                Set(ByVal value As Double)
                    _stime = value
                    If Not IsStimeValid() Then _stime = DefaultStime
                End Set
            End Property
            Function IsStimeValid() As Boolean
                Return Stime > Double.MinValue AndAlso Not Double.IsNaN(Stime)
            End Function

            Private _sday As Double = DefaultSday
            Property Sday() As Double
                Get
                    Return _sday
                End Get
                Set(ByVal value As Double)
                    _sday = value
                    If Not IsSdayValid() Then _sday = DefaultSday
                End Set
            End Property
            Function IsSdayValid() As Boolean
                Return Sday > Double.MinValue AndAlso Not Double.IsNaN(Sday)
            End Function

            Private _smult As Double = DefaultSmult
            Property Smult() As Double
                Get
                    Return _smult
                End Get
                Set(ByVal value As Double)
                    _smult = value
                    If Not IsSmultValid() Then _smult = DefaultSmult
                End Set
            End Property
            Function IsSmultValid() As Boolean
                Return Smult > Double.MinValue AndAlso Not Double.IsNaN(Smult)
            End Function

            Private _smstep As Integer = DefaultSmstep
            ''' <summary>
            ''' Smstep = 0 is kept, and Smstep = Integer.MinValue becomes 2.
            ''' </summary>
            Property Smstep() As Integer
                Get
                    Return _smstep
                End Get
                Set(ByVal value As Integer)
                    _smstep = value
                    If Not IsSmstepValid() Then _smstep = DefaultSmstep
                End Set
            End Property
            ''' <summary>
            ''' Zero and negative step counts are kept; only Integer.MinValue falls back to 2.
            ''' Snstep follows the same rule with a fallback of 2000.
            ''' </summary>
            Function IsSmstepValid() As Boolean
                Return Smstep > Integer.MinValue
            End Function

            Private _snstep As Integer = DefaultSnstep
            ''' <summary>
            ''' Snstep = 10 is kept, even though it is smaller than the default 2000. No check
            ''' relates it to Smstep.
            ''' </summary>
            Property Snstep() As Integer
                Get
                    Return _snstep
                End Get
                Set(ByVal value As Integer)
                    _snstep = value
                    If Not IsSnstepValid() Then _snstep = DefaultSnstep
                End Set
            End Property
            Function IsSnstepValid() As Boolean
                Return Snstep > Integer.MinValue
            End Function

            Private _shtl As Double = DefaultShtl
            Property Shtl() As Double
                Get
                    Return _shtl
                End Get
                Set(ByVal value As Double)
                    _shtl = value
                    If Not IsShtlValid() Then _shtl = DefaultShtl
                End Set
            End Property
            Function IsShtlValid() As Boolean
                Return Shtl > Double.MinValue AndAlso Not Double.IsNaN(Shtl)
            End Function

            Private _stmch As Double = DefaultStmch
            Property Stmch() As Double
                Get
                    Return _stmch
                End Get
                Set(ByVal value As Double)
                    _stmch = value
                    If Not IsStmchValid() Then _stmch = DefaultStmch
                End Set
            End Property
            Function IsStmchValid() As Boolean
                Return Stmch > Double.MinValue AndAlso Not Double.IsNaN(Stmch)
            End Function

            Private _sacc As Double = DefaultSacc
            Property Sacc() As Double
                Get
                    Return _sacc
                End Get
                Set(ByVal value As Double)
                    _sacc = value
                    If Not IsSaccValid() Then _sacc = DefaultSacc
                End Set
            End Property
            Function IsSaccValid() As Boolean
                Return Sacc > Double.MinValue AndAlso Not Double.IsNaN(Sacc)
            End Function

            ''' <summary>
            ''' The switch and the value are separate fields. Setting Use_Shead to False leaves
            ''' Shead at whatever it held.
            ''' </summary>
            Private _use_shead As Boolean = DefaultUse_Shead
            Property Use_Shead() As Boolean
                Get
                    Return _use_shead
                End Get
                Set(ByVal value As Boolean)
                    _use_shead = value
                End Set
            End Property

            Private _use_spres As Boolean = DefaultUse_Spres
            Property Use_Spres() As Boolean
                Get
                    Return _use_spres
                End Get
                Set(ByVal value As Boolean)
                    _use_spres = value
                End Set
            End Property

            Private _use_stemp As Boolean = DefaultUse_Stemp
            Property Use_Stemp() As Boolean
                Get
                    Return _use_stemp
                End Get
                Set(ByVal value As Boolean)
                    _use_stemp = value
                End Set
            End Property

            Private _use_ssat As Boolean = DefaultUse_Ssat
            Property Use_Ssat() As Boolean
                Get
                    Return _use_ssat
                End Get
                Set(ByVal value As Boolean)
                    _use_ssat = value
                End Set
            End Property

            Private _use_sair As Boolean = DefaultUse_Sair
            Property Use_Sair() As Boolean
                Get
                    Return _use_sair
                End Get
                Set(ByVal value As Boolean)
                    _use_sair = value
                End Set
            End Property

            Private _use_sflux As Boolean = DefaultUse_Sflux
            Property Use_Sflux() As Boolean
                Get
                    Return _use_sflux
                End Get
                Set(ByVal value As Boolean)
                    _use_sflux = value
                End Set
            End Property

            Private _use_sent As Boolean = DefaultUse_Sent
            Property Use_Sent() As Boolean
                Get
                    Return _use_sent
                End Get
                Set(ByVal value As Boolean)
                    _use_sent = value
                End Set
            End Property

            Private _use_stime As Boolean = DefaultUse_Stime
            Property Use_Stime() As Boolean
                Get
                    Return _use_stime
                End Get
                Set(ByVal value As Boolean)
                    _use_stime = value
                End Set
            End Property

            Private _use_sday As Boolean = DefaultUse_Sday
            Property Use_Sday() As Boolean
                Get
                    Return _use_sday
                End Get
                Set(ByVal value As Boolean)
                    _use_sday = value
                End Set
            End Property

            Private _use_smult As Boolean = DefaultUse_Smult
            Property Use_Smult() As Boolean
                Get
                    Return _use_smult
                End Get
                Set(ByVal value As Boolean)
                    _use_smult = value
                End Set
            End Property

            Private _use_smstep As Boolean = DefaultUse_Smstep
            Property Use_Smstep() As Boolean
                Get
                    Return _use_smstep
                End Get
                Set(ByVal value As Boolean)
                    _use_smstep = value
                End Set
            End Property

            Private _use_snstep As Boolean = DefaultUse_Snstep
            Property Use_Snstep() As Boolean
                Get
                    Return _use_snstep
                End Get
                Set(ByVal value As Boolean)
                    _use_snstep = value
                End Set
            End Property

            Private _use_shtl As Boolean = DefaultUse_Shtl
            Property Use_Shtl() As Boolean
                Get
                    Return _use_shtl
                End Get
                Set(ByVal value As Boolean)
                    _use_shtl = value
                End Set
            End Property

            Private _use_stmch As Boolean = DefaultUse_Stmch
            Property Use_Stmch() As Boolean
                Get
                    Return _use_stmch
                End Get
                Set(ByVal value As Boolean)
                    _use_stmch = value
                End Set
            End Property

            Private _use_sacc As Boolean = DefaultUse_Sacc
            Property Use_Sacc() As Boolean
                Get
                    Return _use_sacc
                End Get
                Set(ByVal value As Boolean)
                    _use_sacc = value
                End Set
            End Property

            ''' <summary>
            ''' Use_Sper defaults to False, and Reset_FehmSteaSettings puts it back to False.
            ''' </summary>
            Private _use_sper As Boolean = DefaultUse_Sper
            Property Use_Sper() As Boolean
                Get
                    Return _use_sper
                End Get
                Set(ByVal value As Boolean)
                    _use_sper = value
                End Set
            End Property

            ''' <summary>
            ''' Restores all fifteen steady-state values and all sixteen Use_ flags of the FehmStea
            ''' group reached through svDataSource. Me changes only when it is that same object.
            ''' </summary>
            Public Function Reset_FehmSteaSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
                ' Every value default here passes its own check, so each setter keeps the
                ' constant. For example, Shead ends at 0.00001.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Shead = SVSFEHMSettings.FEHM_STEA.DefaultShead
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Spres = SVSFEHMSettings.FEHM_STEA.DefaultSpres
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Stemp = SVSFEHMSettings.FEHM_STEA.DefaultStemp
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Ssat = SVSFEHMSettings.FEHM_STEA.DefaultSsat
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Sair = SVSFEHMSettings.FEHM_STEA.DefaultSair
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Sflux = SVSFEHMSettings.FEHM_STEA.DefaultSflux
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Sent = SVSFEHMSettings.FEHM_STEA.DefaultSent
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Stime = SVSFEHMSettings.FEHM_STEA.DefaultStime
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Sday = SVSFEHMSettings.FEHM_STEA.DefaultSday
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Smult = SVSFEHMSettings.FEHM_STEA.DefaultSmult
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Smstep = SVSFEHMSettings.FEHM_STEA.DefaultSmstep
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Snstep = SVSFEHMSettings.FEHM_STEA.DefaultSnstep
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Shtl = SVSFEHMSettings.FEHM_STEA.DefaultShtl
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Stmch = SVSFEHMSettings.FEHM_STEA.DefaultStmch
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Sacc = SVSFEHMSettings.FEHM_STEA.DefaultSacc

                ' The switches are set after the values. No setter in this group reads another
                ' property, so this order does not change the result.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Shead = SVSFEHMSettings.FEHM_STEA.DefaultUse_Shead
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Spres = SVSFEHMSettings.FEHM_STEA.DefaultUse_Spres
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Stemp = SVSFEHMSettings.FEHM_STEA.DefaultUse_Stemp
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Ssat = SVSFEHMSettings.FEHM_STEA.DefaultUse_Ssat
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sair = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sair
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sflux = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sflux
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sent = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sent
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Stime = SVSFEHMSettings.FEHM_STEA.DefaultUse_Stime
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sday = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sday
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Smult = SVSFEHMSettings.FEHM_STEA.DefaultUse_Smult
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Smstep = SVSFEHMSettings.FEHM_STEA.DefaultUse_Smstep
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Snstep = SVSFEHMSettings.FEHM_STEA.DefaultUse_Snstep
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Shtl = SVSFEHMSettings.FEHM_STEA.DefaultUse_Shtl
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Stmch = SVSFEHMSettings.FEHM_STEA.DefaultUse_Stmch
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sacc = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sacc
                svDataSource.GlobalModelSettings.FEHMSettings.FehmStea.Use_Sper = SVSFEHMSettings.FEHM_STEA.DefaultUse_Sper

            End Function

            ''' <summary>
            ''' Dispatches to the Visit overload for FEHM_STEA.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds time-stepping settings with several check rules: -1 as an unset marker, NaN as an
        ''' unset marker for the Dit2 pair, a positive Iprtout, and a 0 or 1 choice for
        ''' Dit2_Selected. Year and Month are stored without checks. This group has no reset
        ''' function.
        ''' </summary>
        <Serializable>
        Public Class FEHM_TIME
            Implements AcceptsVisitors
            ''' <summary>
            ''' Unlike the other groups, several TIME values (Tims, Inittime, Dit1, Dit3, Dit4)
            ''' default to -1 and are checked with "&gt; -1". The default therefore fails its own
            ''' check, and -1 acts as the unset marker. Any value at or below -1 collapses back to
            ''' -1.
            ''' </summary>
            Public Const DefaultDay As Double = 0.000001
            ''' <summary>
            ''' DefaultTims is a Single, but the Tims field and property are Double. -1 converts
            ''' exactly, so the stored default is -1.0.
            ''' </summary>
            Public Const DefaultTims As Single = -1
            ''' <summary>
            ''' The step default is a Long constant, matching the Long field and property.
            ''' </summary>
            Public Const DefaultNstep As Long = 1000000000
            ''' <summary>
            ''' 1 is the smallest value IsIprtoutValid accepts, so the fallback passes its own
            ''' check.
            ''' </summary>
            Public Const DefaultIprtout As Integer = 1
            ''' <summary>
            ''' DefaultYear and DefaultMonth initialise _myear and _mmonth. The Year and Month
            ''' properties read the separate fields _Year and _Month.
            ''' </summary>
            Public Const DefaultYear As Integer = -1
            Public Const DefaultMonth As Integer = -1
            Public Const DefaultInittime As Single = -1
            Public Const DefaultDit1 As Single = -1
            ''' <summary>
            ''' 0 is one of the two values IsDit2_SelectedValid accepts.
            ''' </summary>
            Public Const DefaultDit2_Selected As Integer = 0
            ''' <summary>
            ''' Both Dit2 defaults are NaN, and NaN fails their checks, so a new group reports
            ''' IsDit2_SizeValid and IsDit2_MultValid as False.
            ''' </summary>
            Public Const DefaultDit2_Size As Single = Single.NaN
            Public Const DefaultDit2_Mult As Single = Single.NaN
            Public Const DefaultDit3 As Single = -1
            ''' <summary>
            ''' Itc falls back to 1 only on Integer.MinValue.
            ''' </summary>
            Public Const DefaultItc As Integer = 1
            Public Const DefaultDit4 As Single = -1

            Private _day As Double = DefaultDay
            ''' <summary>
            ''' Day = 0.5 is kept, as is Day = 0. Day = Double.NaN becomes 0.000001.
            ''' </summary>
            Property Day() As Double
                Get
                    Return _day
                End Get
                Set(ByVal value As Double)
                    _day = value
                    If Not IsDayValid() Then _day = DefaultDay
                End Set
            End Property
            ''' <summary>
            ''' Any value greater than -1 is kept, including zero and fractions such as -0.5. A
            ''' value of -1 or below, or NaN, falls back to 1.0E-06. For example, Day = -2 reads
            ''' back as 1.0E-06, not -1.
            ''' </summary>
            Function IsDayValid() As Boolean
                Return Day > -1 AndAlso Not Double.IsNaN(Day)
            End Function

            ''' <summary>
            ''' A Double field initialised from a Single constant. New groups read Tims as -1.0.
            ''' </summary>
            Private _tims As Double = DefaultTims
            ''' <summary>
            ''' Tims = 0 is kept because 0 is greater than -1, and IsTimsValid then returns True.
            ''' </summary>
            Property Tims() As Double
                Get
                    Return _tims
                End Get
                Set(ByVal value As Double)
                    _tims = value
                    If Not IsTimsValid() Then _tims = DefaultTims
                End Set
            End Property
            ''' <summary>
            ''' The default -1 does not pass this check, so a new group reports IsTimsValid as False
            ''' until a value above -1 is set. Assigning -3 stores -1 again without any error.
            ''' </summary>
            Function IsTimsValid() As Boolean
                Return Tims > -1 AndAlso Not Double.IsNaN(Tims)
            End Function

            Private _nstep As Long = DefaultNstep
            ''' <summary>
            ''' The property is Nsteps while the field is _nstep. Nsteps = 0 is kept, and Nsteps =
            ''' Long.MinValue becomes 1000000000.
            ''' </summary>
            Property Nsteps() As Long
                Get
                    Return _nstep
                End Get
                Set(ByVal value As Long)
                    _nstep = value
                    If Not IsNstepsValid() Then _nstep = DefaultNstep
                End Set
            End Property
            ''' <summary>
            ''' Only Long.MinValue is rejected; zero and negative step counts are kept.
            ''' </summary>
            Function IsNstepsValid() As Boolean
                Return Nsteps > Long.MinValue
            End Function

            Private _iprtout As Integer = DefaultIprtout  'Output print frequency
            ''' <summary>
            ''' Iprtout = 5 is stored as 5. Only values of 1 or more are kept.
            ''' </summary>
            Property Iprtout() As Integer
                Get
                    Return _iprtout
                End Get
                Set(ByVal value As Integer)
                    _iprtout = value
                    If Not IsIprtoutValid() Then _iprtout = DefaultIprtout
                End Set
            End Property
            ''' <summary>
            ''' Must be strictly positive. Zero or any negative number falls back to 1.
            ''' </summary>
            Function IsIprtoutValid() As Boolean
                Return Iprtout > 0
            End Function

            Private _myear As Integer = DefaultYear
            Private _mmonth As Integer = DefaultMonth

            ''' <summary>
            ''' Year and Month have no fallback and start at 0 on a new object, not at -1.
            ''' </summary>
            Private _Year As Integer
            ''' <summary>
            ''' No check applies: Year = -1 or any other Integer is stored as given.
            ''' </summary>
            Property Year() As Integer
                Get
                    Return _Year
                End Get
                Set(ByVal value As Integer)
                    _Year = value
                End Set
            End Property
            Private _Month As Integer
            ''' <summary>
            ''' No check applies: Month = 13 or Month = 0 is stored as given.
            ''' </summary>
            Property Month() As Integer
                Get
                    Return _Month
                End Get
                Set(ByVal value As Integer)
                    _Month = value
                End Set
            End Property
            '**********************************************************************************************
            Private _inittime As Double = DefaultInittime
            ''' <summary>
            ''' Inittime = 0 and Inittime = -0.5 are both kept, since each is greater than -1.
            ''' Inittime = -1.5 becomes -1.
            ''' </summary>
            Property Inittime() As Double
                Get
                    Return _inittime
                End Get
                Set(ByVal value As Double)
                    _inittime = value
                    If Not IsInittimeValid() Then _inittime = DefaultInittime
                End Set
            End Property
            ''' <summary>
            ''' Same rule as Tims: the default -1 means unset and fails this check, and any value at
            ''' or below -1 collapses to -1.
            ''' </summary>
            Function IsInittimeValid() As Boolean
                Return Inittime > -1 AndAlso Not Double.IsNaN(Inittime)
            End Function

            Private _dit1 As Double = DefaultDit1
            ''' <summary>
            ''' Dit1 = 0.25 is kept, and Dit1 = -7 collapses to -1.
            ''' </summary>
            Property Dit1() As Double
                Get
                    Return _dit1
                End Get
                Set(ByVal value As Double)
                    _dit1 = value
                    If Not IsDit1Valid() Then _dit1 = DefaultDit1
                End Set
            End Property
            ''' <summary>
            ''' Same -1 marker rule as Tims and Inittime.
            ''' </summary>
            Function IsDit1Valid() As Boolean
                Return Dit1 > -1 AndAlso Not Double.IsNaN(Dit1)
            End Function

            Private _dit2_selected As Integer = DefaultDit2_Selected
            ''' <summary>
            ''' Dit2_Selected = 1 is kept, and Dit2_Selected = 2 becomes 0.
            ''' </summary>
            Property Dit2_Selected() As Integer
                Get
                    Return _dit2_selected
                End Get
                Set(ByVal value As Integer)
                    _dit2_selected = value
                    If Not IsDit2_SelectedValid() Then _dit2_selected = DefaultDit2_Selected
                End Set
            End Property
            ''' <summary>
            ''' Only 0 or 1 is kept; any other number falls back to 0.
            ''' </summary>
            Function IsDit2_SelectedValid() As Boolean
                Return Dit2_Selected = 0 OrElse Dit2_Selected = 1
            End Function

            Private _dit2_size As Single = DefaultDit2_Size
            ''' <summary>
            ''' Dit2_Size = -0.25 is kept, while Dit2_Size = 0 stores NaN and the value reads as
            ''' unset.
            ''' </summary>
            Property Dit2_Size() As Single
                Get
                    Return _dit2_size
                End Get
                Set(ByVal value As Single)
                    _dit2_size = value
                    If Not IsDit2_SizeValid() Then _dit2_size = DefaultDit2_Size
                End Set
            End Property
            ''' <summary>
            ''' Zero and NaN are rejected; negative sizes are kept. The fallback is NaN, so an
            ''' entered 0 leaves Dit2_Size unset, and this check still returns False afterwards.
            ''' </summary>
            Function IsDit2_SizeValid() As Boolean
                Return Dit2_Size <> 0 AndAlso Not Single.IsNaN(Dit2_Size)
            End Function

            Private _dit2_mult As Single = DefaultDit2_Mult
            ''' <summary>
            ''' Dit2_Mult = 1.2 is kept, and Dit2_Mult = 0 leaves it NaN.
            ''' </summary>
            Property Dit2_Mult() As Single
                Get
                    Return _dit2_mult
                End Get
                Set(ByVal value As Single)
                    _dit2_mult = value
                    If Not IsDit2_MultValid() Then _dit2_mult = DefaultDit2_Mult
                End Set
            End Property
            ''' <summary>
            ''' Same rule as Dit2_Size: 0 or NaN resets to NaN, and negative values are kept.
            ''' </summary>
            Function IsDit2_MultValid() As Boolean
                Return Dit2_Mult <> 0 AndAlso Not Single.IsNaN(Dit2_Mult)
            End Function

            Private _dit3 As Single = DefaultDit3
            ''' <summary>
            ''' The field is Single, and the check compares it with the integer -1 after widening.
            ''' Dit3 = 0 is kept, and Dit3 = -2 becomes -1.
            ''' </summary>
            Property Dit3() As Single
                Get
                    Return _dit3
                End Get
                Set(ByVal value As Single)
                    _dit3 = value
                    If Not IsDit3Valid() Then _dit3 = DefaultDit3
                End Set
            End Property
            ''' <summary>
            ''' Same -1 marker rule as Dit1.
            ''' </summary>
            Function IsDit3Valid() As Boolean
                Return Dit3 > -1 AndAlso Not Single.IsNaN(Dit3)
            End Function

            Private _itc As Integer = DefaultItc
            ''' <summary>
            ''' Itc = 0 and negative values are kept.
            ''' </summary>
            Property Itc() As Integer
                Get
                    Return _itc
                End Get
                Set(ByVal value As Integer)
                    _itc = value
                    If Not IsItcValid() Then _itc = DefaultItc
                End Set
            End Property
            Function IsItcValid() As Boolean
                ' Same Integer rule as Maxit: only Integer.MinValue falls back to 1.
                Return (Itc > Integer.MinValue)
            End Function

            Private _dit4 As Single = DefaultDit4
            ''' <summary>
            ''' Dit4 = 10 is kept, and Dit4 = Single.NaN becomes -1.
            ''' </summary>
            Property Dit4() As Single
                Get
                    Return _dit4
                End Get
                Set(ByVal value As Single)
                    _dit4 = value
                    If Not IsDit4Valid() Then _dit4 = DefaultDit4
                End Set
            End Property
            ''' <summary>
            ''' Same -1 marker rule as Dit1 and Dit3.
            ''' </summary>
            Function IsDit4Valid() As Boolean
                Return Dit4 > -1 AndAlso Not Single.IsNaN(Dit4)
            End Function

            ''' <summary>
            ''' Dispatches to the Visit overload for FEHM_TIME.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds four values. Unlike most other groups, the Single and Double values here reject
        ''' negatives, using "greater than or equal to zero" checks. Reset_FehmTracSettings restores
        ''' three of the four.
        ''' </summary>
        <Serializable>
        Public Class FEHM_TRXN
            Implements AcceptsVisitors

            ''' <summary>
            ''' EveryIteration is 0 and OnlyUnconvergedNodes is 1, which are the two values
            ''' IsIskipValid lists literally.
            ''' </summary>
            Public Enum Fehm_Trxn_ISKIP
                EveryIteration = 0
                OnlyUnconvergedNodes = 1
            End Enum

            ''' <summary>
            ''' 0 passes IsAnoValid because that check uses greater than or equal to, so the
            ''' fallback is valid.
            ''' </summary>
            Public Const DefaultAno As Single = 0
            Public Const DefaultEpc As Double = 0.00001
            ''' <summary>
            ''' 0 is Fehm_Trxn_ISKIP.EveryIteration.
            ''' </summary>
            Public Const DefaultIskip As Integer = FEHM_TRXN.Fehm_Trxn_ISKIP.EveryIteration
            ''' <summary>
            ''' 1.0E-09 is non-negative, so it passes IsRsdmaxValid and works as the fallback.
            ''' </summary>
            Public Const DefaultRsdmax As Double = 1.0E-09


            Private _ano As Single = DefaultAno
            ''' <summary>
            ''' For example, Ano = 0.5 is kept, and Ano = -0.1 becomes 0.
            ''' </summary>
            Property Ano() As Single
                Get
                    Return _ano
                End Get
                Set(ByVal value As Single)
                    _ano = value
                    If Not IsAnoValid() Then _ano = DefaultAno
                End Set
            End Property
            ''' <summary>
            ''' Uses "&gt;=", so 0 is kept. Negative values and NaN fall back to 0.
            ''' </summary>
            Function IsAnoValid() As Boolean
                Return Ano >= 0 AndAlso Not Single.IsNaN(Ano)
            End Function

            Private _epc As Double = DefaultEpc
            ''' <summary>
            ''' Epc = 0 is kept, and Epc = -0.00001 becomes 0.00001.
            ''' </summary>
            Property Epc() As Double
                Get
                    Return _epc
                End Get
                Set(ByVal value As Double)
                    _epc = value
                    If Not IsEpcValid() Then _epc = DefaultEpc
                End Set
            End Property
            ''' <summary>
            ''' A negative tolerance or NaN becomes 1.0E-05; zero is kept.
            ''' </summary>
            Function IsEpcValid() As Boolean
                Return Epc >= 0 AndAlso Not Double.IsNaN(Epc)
            End Function

            Private _iskip As Integer = DefaultIskip
            ''' <summary>
            ''' Iskip = 1 is kept, and Iskip = 2 becomes 0.
            ''' </summary>
            Property Iskip() As Integer
                Get
                    Return _iskip
                End Get
                Set(ByVal value As Integer)
                    _iskip = value
                    If Not IsIskipValid() Then _iskip = DefaultIskip
                End Set
            End Property
            ''' <summary>
            ''' Only the two Fehm_Trxn_ISKIP values pass. The list is literal, so a new enum member
            ''' must be added here as well.
            ''' </summary>
            Function IsIskipValid() As Boolean
                Return New List(Of Integer) From {0, 1}.Contains(Iskip)
            End Function

            Private _rsdmax As Double = DefaultRsdmax
            ''' <summary>
            ''' Rsdmax = 1.0E-12 is kept, and Rsdmax = -1 becomes 1.0E-09.
            ''' </summary>
            Property Rsdmax() As Double
                Get
                    Return _rsdmax
                End Get
                Set(ByVal value As Double)
                    _rsdmax = value
                    If Not IsRsdmaxValid() Then _rsdmax = DefaultRsdmax
                End Set
            End Property
            ''' <summary>
            ''' A negative value or NaN becomes 1.0E-09; zero is kept.
            ''' </summary>
            Function IsRsdmaxValid() As Boolean
                Return Rsdmax >= 0 AndAlso Not Double.IsNaN(Rsdmax)
            End Function

            ''' <summary>
            ''' Resets Epc, Iskip and Rsdmax of the FehmTrxn group reached through svDataSource. Ano
            ''' is not assigned here and keeps whatever value it had.
            ''' </summary>
            Public Function Reset_FehmTracSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
                ' Each default passes its own check, so the three setters keep the constants as
                ' given.
                svDataSource.GlobalModelSettings.FEHMSettings.FehmTrxn.Epc = SVSFEHMSettings.FEHM_TRXN.DefaultEpc
                svDataSource.GlobalModelSettings.FEHMSettings.FehmTrxn.Iskip = SVSFEHMSettings.FEHM_TRXN.DefaultIskip
                svDataSource.GlobalModelSettings.FEHMSettings.FehmTrxn.Rsdmax = SVSFEHMSettings.FEHM_TRXN.DefaultRsdmax
            End Function

            ''' <summary>
            ''' Dispatches to the Visit overload for FEHM_TRXN.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds the group reference. It is Nothing on a new outer object until the property is
        ''' first read.
        ''' </summary>
        Private _Fehm_Control_File As FEHM_CONTROL_FILE
        Property FehmControlFile() As FEHM_CONTROL_FILE
            Get
                ' This getter never returns Nothing. A missing group is replaced by a new instance
                ' holding the defaults on first read, whether it was never set, was set to
                ' Nothing, or was absent after loading. Reading the property therefore creates the
                ' group as a side effect.
                If _Fehm_Control_File Is Nothing Then _Fehm_Control_File = New FEHM_CONTROL_FILE
                Return _Fehm_Control_File
            End Get
            Set(ByVal value As FEHM_CONTROL_FILE)
                ' Nothing is accepted here and is not an error; the next read builds a new group
                ' with default values. The same holds for every group property below.
                _Fehm_Control_File = value
            End Set
        End Property

        Private _Fehm_Ctrl As FEHM_CTRL
        Property FehmCtrl() As FEHM_CTRL
            Get
                ' The instance built here starts with Maxit 20, Accm "gmre", Icnl 1, Lda 0 and
                ' Include_Agrav True, taken from its field initialisers.
                If _Fehm_Ctrl Is Nothing Then _Fehm_Ctrl = New FEHM_CTRL
                Return _Fehm_Ctrl
            End Get
            Set(ByVal value As FEHM_CTRL)
                ' The group is stored by reference, so the caller and this object then share one
                ' instance. Later changes made through either reference are visible to both.
                _Fehm_Ctrl = value
            End Set
        End Property

        Private _Fehm_Eos As FEHM_EOS
        Property FehmEos() As FEHM_EOS
            Get
                ' A group built here has every Ew and Ev coefficient at NaN, so all of their
                ' checks return False until values are entered.
                If _Fehm_Eos Is Nothing Then _Fehm_Eos = New FEHM_EOS
                Return _Fehm_Eos
            End Get
            Set(ByVal value As FEHM_EOS)
                _Fehm_Eos = value
            End Set
        End Property

        Private _Fehm_Head As FEHM_HEAD
        Property FehmHead() As FEHM_HEAD
            Get
                If _Fehm_Head Is Nothing Then _Fehm_Head = New FEHM_HEAD
                Return _Fehm_Head
            End Get
            Set(ByVal value As FEHM_HEAD)
                _Fehm_Head = value
            End Set
        End Property

        Private _Fehm_Iter As FEHM_ITER
        Property FehmIter() As FEHM_ITER
            Get
                ' A group built here has Include_Iter True, Tmch_Selected 0 and Icoupl 5.
                If _Fehm_Iter Is Nothing Then _Fehm_Iter = New FEHM_ITER
                Return _Fehm_Iter
            End Get
            Set(ByVal value As FEHM_ITER)
                _Fehm_Iter = value
            End Set
        End Property

        Private _Fehm_Itup As FEHM_ITUP
        Property FehmItup() As FEHM_ITUP
            Get
                If _Fehm_Itup Is Nothing Then _Fehm_Itup = New FEHM_ITUP
                Return _Fehm_Itup
            End Get
            Set(ByVal value As FEHM_ITUP)
                _Fehm_Itup = value
            End Set
        End Property

        Private _Fehm_Iupk As FEHM_IUPK
        Property FehmIupk() As FEHM_IUPK
            Get
                If _Fehm_Iupk Is Nothing Then _Fehm_Iupk = New FEHM_IUPK
                Return _Fehm_Iupk
            End Get
            Set(ByVal value As FEHM_IUPK)
                _Fehm_Iupk = value
            End Set
        End Property

        Private _Fehm_Bous As FEHM_BOUS
        Property FehmBous() As FEHM_BOUS
            Get
                If _Fehm_Bous Is Nothing Then _Fehm_Bous = New FEHM_BOUS
                Return _Fehm_Bous
            End Get
            Set(ByVal value As FEHM_BOUS)
                _Fehm_Bous = value
            End Set
        End Property

        Private _Fehm_Zneg As FEHM_ZNEG
        Property FehmZneg() As FEHM_ZNEG
            Get
                If _Fehm_Zneg Is Nothing Then _Fehm_Zneg = New FEHM_ZNEG
                Return _Fehm_Zneg
            End Get
            Set(ByVal value As FEHM_ZNEG)
                _Fehm_Zneg = value
            End Set
        End Property

        Private _Fehm_Rich As FEHM_RICH
        Property FehmRich() As FEHM_RICH
            Get
                If _Fehm_Rich Is Nothing Then _Fehm_Rich = New FEHM_RICH
                Return _Fehm_Rich
            End Get
            Set(ByVal value As FEHM_RICH)
                _Fehm_Rich = value
            End Set
        End Property

        Private _Fehm_Stea As FEHM_STEA
        Property FehmStea() As FEHM_STEA
            Get
                ' A group built here has the nine switches Shead, Spres, Sflux, Stime, Sday,
                ' Smult, Smstep, Snstep and Stmch turned on, and the rest off.
                If _Fehm_Stea Is Nothing Then _Fehm_Stea = New FEHM_STEA
                Return _Fehm_Stea
            End Get
            Set(ByVal value As FEHM_STEA)
                _Fehm_Stea = value
            End Set
        End Property

        Private _Fehm_Time As FEHM_TIME
        Property FehmTime() As FEHM_TIME
            Get
                ' A group built here has Tims, Inittime, Dit1, Dit3 and Dit4 at -1, both Dit2
                ' values at NaN, and Year and Month at 0.
                If _Fehm_Time Is Nothing Then _Fehm_Time = New FEHM_TIME
                Return _Fehm_Time
            End Get
            Set(ByVal value As FEHM_TIME)
                _Fehm_Time = value
            End Set
        End Property

        Private _Fehm_Sol As FEHM_SOL
        Property FehmSol() As FEHM_SOL
            Get
                ' A group built here has Ntt 1 and Intg -1.
                If _Fehm_Sol Is Nothing Then _Fehm_Sol = New FEHM_SOL
                Return _Fehm_Sol
            End Get
            Set(ByVal value As FEHM_SOL)
                _Fehm_Sol = value
            End Set
        End Property

        Private _Fehm_Trxn As FEHM_TRXN
        Property FehmTrxn() As FEHM_TRXN
            Get
                ' A group built here has Ano 0, Epc 0.00001, Iskip 0 and Rsdmax 1.0E-09.
                If _Fehm_Trxn Is Nothing Then _Fehm_Trxn = New FEHM_TRXN
                Return _Fehm_Trxn
            End Get
            Set(ByVal value As FEHM_TRXN)
                _Fehm_Trxn = value
            End Set
        End Property


        ''' <summary>
        ''' Defaults to True, as does RemeshAnalyze; the other flags at this level default to False.
        ''' None of them is validated.
        ''' </summary>
        Private _UseFehmRenlelor As Boolean = True
        ''' <summary>
        ''' A plain outer flag: any Boolean is stored, and it does not read or change any nested
        ''' group.
        ''' </summary>
        Property UseFehmRenlelor() As Boolean
            Get
                Return _UseFehmRenlelor
            End Get
            Set(ByVal value As Boolean)
                _UseFehmRenlelor = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False on a new object and has no check.
        ''' </summary>
        Private _UseSuctionBC As Boolean = False
        Property UseSuctionBC() As Boolean
            Get
                Return _UseSuctionBC
            End Get
            Set(ByVal value As Boolean)
                _UseSuctionBC = value
            End Set
        End Property

        ''' <summary>
        ''' Starts True, like UseFehmRenlelor, and is independent of the other outer flags.
        ''' </summary>
        Private _RemeshAnalyze As Boolean = True
        Property RemeshAnalyze() As Boolean
            Get
                Return _RemeshAnalyze
            End Get
            Set(ByVal value As Boolean)
                _RemeshAnalyze = value
            End Set
        End Property

        ''' <summary>
        ''' The property is UseFEMethod, but the field that holds and stores its value is
        ''' _UseFEMehod. Code that works with stored field names must use the field spelling.
        ''' </summary>
        Private _UseFEMehod As Boolean = False
        Property UseFEMethod() As Boolean
            Get
                Return _UseFEMehod
            End Get
            Set(ByVal value As Boolean)
                _UseFEMehod = value
            End Set
        End Property
        '###############################################################
        ' ISOT This keyword requests an isothermal solution (no energy solution). If it is not invoked then the program will perform a temperature solution. Only one instance of ISOT can be used.
        '###############################################################

        Private _UseFehmIsot As Boolean = False
        Property UseFehmIsot() As Boolean
            Get
                Return _UseFehmIsot
            End Get
            Set(ByVal value As Boolean)
                _UseFehmIsot = value
            End Set
        End Property

        Private _UseFehmNobr As Boolean = False
        ''' <summary>
        ''' Starts False on a new object. Like the other outer flags, it is stored as given and is
        ''' not tied to any nested group.
        ''' </summary>
        Property UseFehmNobr() As Boolean
            Get
                Return _UseFehmNobr
            End Get
            Set(ByVal value As Boolean)
                _UseFehmNobr = value
            End Set
        End Property

        ''' <summary>
        ''' Visits only this object. The nested groups are not forwarded to the visitor here, so a
        ''' visitor that needs them must call their Accept itself.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class

#End Region

End Namespace
