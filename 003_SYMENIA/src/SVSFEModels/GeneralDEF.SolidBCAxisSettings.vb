' Holds the boundary condition of a solid model for three kinds of geometry (segment, point and
' line), each with an X, Y and Z axis, and answers questions about those settings. Every axis has
' a byte code and a Single constant, each exposed twice: a raw property bound to an XML element,
' and an XmlIgnore property that code uses. For the byte codes, the XmlIgnore getter rewrites
' older values into 0 or 81 to 83 before returning them. BCType maps the kind flags and an axis
' index from 0 to 2 onto those properties, the default property BCUserType converts codes to and
' from SVSBCSettings.USER_BC_TYPE, and the query and bulk-set methods build on that indexer
' together with IsAxisValid. Constants go through BCConstant as strings and can be read or written
' only while the axis holds Displacement, so the user type must be set before the constant.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Namespace SVSFEModels
Partial Public Class GeneralDEF

#Region "BC_SOLID class"
    Partial Public Class BC_SOLID
        Implements ICloneable
        ' Use only for first-time initializations.
        ' Otherwise use the properties.

        ' Segment
        ' Point
        ' Line

        ' Segment
        ' Point
        ' Line

        Public Function DominantType(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, Optional ByVal isLine As Boolean = False) As Byte
            ' Chooses one code to stand for all three axes. When all axes share a type, the axis 0
            ' code is returned directly if axis 0 is valid for the system type. Otherwise the axis
            ' 1 code is converted to a user type and back into a code for axis 0 of the same kind,
            ' so the result always uses axis 0 numbering. The IsAxisValid checks in this method
            ' pass isLine as False, while the codes are read with the caller's isLine.
            If Me.AreAllSameType(theSystemType, isSegment, isLine) Then
                If Me.IsAxisValid(theSystemType, isSegment, 0, False) Then
                    Return Me.BCType(isSegment, 0, isLine)
                Else
                    ' UserBCFromSVSolidBC turns the stored code into a user type, and
                    ' SVSolidBCFromUserBC turns that back into a product code for axis 0 with the
                    ' same isSegment and isLine flags; CByte narrows the converted value to the
                    ' byte this function returns.
                    Return CByte(SVSBCSettings.SVSolidBCFromUserBC(SVSBCSettings.UserBCFromSVSolidBC(CType(Me.BCType(isSegment, 1, isLine), SVSBCSettings.BC_TYPE_SVSolid)), isSegment, 0, isLine))
                End If

            ElseIf Me.IsDefault(theSystemType, isSegment, 1, isLine) AndAlso Me.IsDefault(theSystemType, isSegment, 2, isLine) Then
                ' In this branch only axis 0 may hold a non-default type. IsDefault treats an axis
                ' that is not valid as default, so an invalid axis 1 or 2 never keeps this branch
                ' from being taken.
                If Me.IsAxisValid(theSystemType, isSegment, 0, False) Then
                    Return Me.BCType(isSegment, 0, isLine)
                Else
                    Return CByte(SVSBCSettings.SVSolidBCFromUserBC(SVSBCSettings.UserBCFromSVSolidBC(CType(Me.BCType(isSegment, 1, isLine), SVSBCSettings.BC_TYPE_SVSolid)), isSegment, 0, isLine))
                End If

            ElseIf Me.IsDefault(theSystemType, isSegment, 0, isLine) AndAlso Me.IsDefault(theSystemType, isSegment, 2, isLine) Then
                ' In this branch only axis 1 holds a non-default type. If axis 1 is valid, its
                ' type is re-encoded as an axis 0 code. For example, a segment whose X and Z are
                ' Free and whose Y is Displacement returns the code that converting Displacement
                ' for segment axis 0 yields, not the raw Y byte.
                If Me.IsAxisValid(theSystemType, isSegment, 1, False) Then
                    Return CByte(SVSBCSettings.SVSolidBCFromUserBC(SVSBCSettings.UserBCFromSVSolidBC(CType(Me.BCType(isSegment, 1, isLine), SVSBCSettings.BC_TYPE_SVSolid)), isSegment, 0, isLine))
                Else
                    ' When axis 1 is not valid for the system, the axis 0 code is returned as
                    ' stored, even though axis 0 was judged default.
                    Return Me.BCType(isSegment, 0, isLine)
                End If

            ElseIf Me.IsDefault(theSystemType, isSegment, 0, isLine) AndAlso Me.IsDefault(theSystemType, isSegment, 1, isLine) AndAlso Not Me.IsDefault(theSystemType, isSegment, 2, isLine) Then
                ' Only axis 2 is non-default here. Its code is re-encoded for axis 0 in the same
                ' way, and validity is not checked because this branch already required axis 2 to
                ' be a valid non-default axis through IsDefault.
                Return CByte(SVSBCSettings.SVSolidBCFromUserBC(SVSBCSettings.UserBCFromSVSolidBC(CType(Me.BCType(isSegment, 2, isLine), SVSBCSettings.BC_TYPE_SVSolid)), isSegment, 0, isLine))

            Else
                ' Reached when the axes are not all of one type and at least two of them hold
                ' non-default types, so no single code can represent them and 0 is returned.
                Return 0

            End If
        End Function

        ' Segment
        <XmlElement("BC_X_S")> Public Property BC_X_S_FromSVM As Byte ' From SVM only
            Get
                ' Raw view that XmlSerializer reads and writes under the element BC_X_S. It does
                ' no normalization, so an older code loaded from XML stays in the field until
                ' BC_X_S is read.
                Return Me._BC_X_S
            End Get
            Set(ByVal value As Byte)
                Me._BC_X_S = value
            End Set
        End Property
        ''' <summary>
        ''' Normalizing view that BCType uses. XmlIgnore stops the serializer from emitting the same
        ''' field a second time next to BC_X_S_FromSVM.
        ''' </summary>
        <XmlIgnore> Public Property BC_X_S As Byte
            Get
                ' 0, 81, 82 and 83 are kept. 2 becomes 82, 40 or 41 becomes 83, and any other
                ' value becomes 81. The new value is written back to the field, so the first read
                ' changes stored state and a later serialization writes the normalized code.
                If Me._BC_X_S = 0 OrElse Me._BC_X_S = 81 OrElse Me._BC_X_S = 82 OrElse Me._BC_X_S = 83 Then

                ElseIf Me._BC_X_S = 2 Then
                    Me._BC_X_S = 82

                ElseIf Me._BC_X_S = 40 OrElse Me._BC_X_S = 41 Then
                    Me._BC_X_S = 83

                Else
                    Me._BC_X_S = 81

                End If

                Return Me._BC_X_S

            End Get
            Set(ByVal value As Byte)
                ' Stores the byte without any check. A value outside the kept set is folded into
                ' 81 to 83 only the next time the getter runs.
                Me._BC_X_S = value
            End Set
        End Property

        ''' <summary>
        ''' Raw serialized view of the Y segment code, with the same pass-through behaviour as
        ''' BC_X_S_FromSVM.
        ''' </summary>
        <XmlElement("BC_Y_S")> Public Property BC_Y_S_FromSVM As Byte ' From SVM only
            Get
                Return Me._BC_Y_S
            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_S = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Y_S As Byte
            Get
                ' 0 and 81 to 83 are kept. Old 10 becomes 82, old 44 or 45 becomes 83, and
                ' anything else becomes 81. Reading rewrites the field.
                If Me._BC_Y_S = 0 OrElse Me._BC_Y_S = 81 OrElse Me._BC_Y_S = 82 OrElse Me._BC_Y_S = 83 Then

                ElseIf Me._BC_Y_S = 10 Then
                    Me._BC_Y_S = 82

                ElseIf Me._BC_Y_S = 44 OrElse Me._BC_Y_S = 45 Then
                    Me._BC_Y_S = 83

                Else
                    Me._BC_Y_S = 81

                End If

                Return Me._BC_Y_S

            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_S = value
            End Set
        End Property

        ''' <summary>
        ''' Raw serialized view of the Z segment code; reading it never normalizes the field.
        ''' </summary>
        <XmlElement("BC_Z_S")> Public Property BC_Z_S_FromSVM As Byte ' From SVM only
            Get
                Return Me._BC_Z_S
            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_S = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Z_S As Byte
            Get
                ' For the Z segment axis, 18 becomes 82 and 48 or 49 becomes 83. Any value other
                ' than 0 or 81 to 83 becomes 81, and the result is stored back.
                If Me._BC_Z_S = 0 OrElse Me._BC_Z_S = 81 OrElse Me._BC_Z_S = 82 OrElse Me._BC_Z_S = 83 Then

                ElseIf Me._BC_Z_S = 18 Then
                    Me._BC_Z_S = 82

                ElseIf Me._BC_Z_S = 48 OrElse Me._BC_Z_S = 49 Then
                    Me._BC_Z_S = 83

                Else
                    Me._BC_Z_S = 81

                End If

                Return Me._BC_Z_S

            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_S = value
            End Set
        End Property

        ' Point
        <XmlElement("BC_X_P")> Public Property BC_X_P_FromSVM As Byte ' From SVM only
            Get
                ' Raw serialized view of the X point code, read and written as is under the
                ' element BC_X_P.
                Return Me._BC_X_P
            End Get
            Set(ByVal value As Byte)
                Me._BC_X_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_X_P As Byte
            Get
                ' For the X point axis, 6 becomes 82 and 42 or 43 becomes 83. Every other value
                ' outside 0 and 81 to 83 becomes 81 and is written back.
                If Me._BC_X_P = 0 OrElse Me._BC_X_P = 81 OrElse Me._BC_X_P = 82 OrElse Me._BC_X_P = 83 Then

                ElseIf Me._BC_X_P = 6 Then
                    Me._BC_X_P = 82

                ElseIf Me._BC_X_P = 42 OrElse Me._BC_X_P = 43 Then
                    Me._BC_X_P = 83

                Else
                    Me._BC_X_P = 81

                End If

                Return Me._BC_X_P

            End Get
            Set(ByVal value As Byte)
                Me._BC_X_P = value
            End Set
        End Property

        <XmlElement("BC_Y_P")> Public Property BC_Y_P_FromSVM As Byte ' From SVM only
            Get
                ' Raw serialized view of the Y point code.
                Return Me._BC_Y_P
            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Y_P As Byte
            Get
                ' For the Y point axis, 14 becomes 82 and 46 or 47 becomes 83. Anything else
                ' outside 0 and 81 to 83 becomes 81, and the field is rewritten.
                If Me._BC_Y_P = 0 OrElse Me._BC_Y_P = 81 OrElse Me._BC_Y_P = 82 OrElse Me._BC_Y_P = 83 Then

                ElseIf Me._BC_Y_P = 14 Then
                    Me._BC_Y_P = 82

                ElseIf Me._BC_Y_P = 46 OrElse Me._BC_Y_P = 47 Then
                    Me._BC_Y_P = 83

                Else
                    Me._BC_Y_P = 81

                End If

                Return Me._BC_Y_P

            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_P = value
            End Set
        End Property

        <XmlElement("BC_Z_P")> Public Property BC_Z_P_FromSVM As Byte ' From SVM only
            Get
                Return Me._BC_Z_P
            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Z_P As Byte
            Get
                ' For the Z point axis, a single value maps to each target: 70 becomes 82 and 66
                ' becomes 83, while other unknown values become 81.
                If Me._BC_Z_P = 0 OrElse Me._BC_Z_P = 81 OrElse Me._BC_Z_P = 82 OrElse Me._BC_Z_P = 83 Then

                ElseIf Me._BC_Z_P = 70 Then
                    Me._BC_Z_P = 82

                ElseIf Me._BC_Z_P = 66 Then
                    Me._BC_Z_P = 83

                Else
                    Me._BC_Z_P = 81

                End If

                Return Me._BC_Z_P

            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_P = value
            End Set
        End Property

        ' Line
        <XmlElement("BC_X_L")> Public Property BC_X_L_FromSVM As Byte ' From SVM only
            Get
                ' Raw serialized view of the X line code under the element BC_X_L.
                Return Me._BC_X_L
            End Get
            Set(ByVal value As Byte)
                Me._BC_X_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_X_L As Byte
            Get
                ' For the X line axis, 2 becomes 82, as it does for the X segment, but 68 becomes
                ' 83, so the line and segment tables differ even on the same axis.
                If Me._BC_X_L = 0 OrElse Me._BC_X_L = 81 OrElse Me._BC_X_L = 82 OrElse Me._BC_X_L = 83 Then

                ElseIf Me._BC_X_L = 2 Then
                    Me._BC_X_L = 82

                ElseIf Me._BC_X_L = 68 Then
                    Me._BC_X_L = 83

                Else
                    Me._BC_X_L = 81

                End If

                Return Me._BC_X_L

            End Get
            Set(ByVal value As Byte)
                Me._BC_X_L = value
            End Set
        End Property

        <XmlElement("BC_Y_L")> Public Property BC_Y_L_FromSVM As Byte ' From SVM only
            Get
                Return Me._BC_Y_L
            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Y_L As Byte
            Get
                ' For the Y line axis, 10 becomes 82 and 69 becomes 83. Unknown values become 81
                ' and are stored back.
                If Me._BC_Y_L = 0 OrElse Me._BC_Y_L = 81 OrElse Me._BC_Y_L = 82 OrElse Me._BC_Y_L = 83 Then

                ElseIf Me._BC_Y_L = 10 Then
                    Me._BC_Y_L = 82

                ElseIf Me._BC_Y_L = 69 Then
                    Me._BC_Y_L = 83

                Else
                    Me._BC_Y_L = 81

                End If

                Return Me._BC_Y_L

            End Get
            Set(ByVal value As Byte)
                Me._BC_Y_L = value
            End Set
        End Property

        <XmlElement("BC_Z_L")> Public Property BC_Z_L_FromSVM As Byte ' From SVM only
            Get
                Return Me._BC_Z_L
            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BC_Z_L As Byte
            Get
                ' For the Z line axis, 18 becomes 82 and 70 becomes 83. 70 maps to 83 here but to
                ' 82 on the Z point axis, so each kind and axis needs its own table.
                If Me._BC_Z_L = 0 OrElse Me._BC_Z_L = 81 OrElse Me._BC_Z_L = 82 OrElse Me._BC_Z_L = 83 Then

                ElseIf Me._BC_Z_L = 18 Then
                    Me._BC_Z_L = 82

                ElseIf Me._BC_Z_L = 70 Then
                    Me._BC_Z_L = 83

                Else
                    Me._BC_Z_L = 81

                End If

                Return Me._BC_Z_L

            End Get
            Set(ByVal value As Byte)
                Me._BC_Z_L = value
            End Set
        End Property


        ' Segment
        <XmlElement("C_X_S")> Public Property BCConstant_X_S_FromSVM As Single ' From SVM only
            Get
                ' The constant pairs do no conversion. Both properties read and write the same
                ' Single: the FromSVM one under the short XML element C_X_S, and the XmlIgnore one
                ' for code.
                Return Me._BCConstant_X_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_S = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the byte codes, reading this property never changes the stored value.
        ''' </summary>
        <XmlIgnore> Public Property BCConstant_X_S As Single
            Get
                Return Me._BCConstant_X_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_S = value
            End Set
        End Property

        <XmlElement("C_Y_S")> Public Property BCConstant_Y_S_FromSVM As Single ' From SVM only
            Get
                Return Me._BCConstant_Y_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_S = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Y_S As Single
            Get
                Return Me._BCConstant_Y_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_S = value
            End Set
        End Property

        <XmlElement("C_Z_S")> Public Property BCConstant_Z_S_FromSVM As Single ' From SVM only
            Get
                Return Me._BCConstant_Z_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_S = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Z_S As Single
            Get
                Return Me._BCConstant_Z_S
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_S = value
            End Set
        End Property

        ' Point
        <XmlElement("C_X_P")> Public Property BCConstant_X_P_FromSVM As Single ' From SVM only
            Get
                Return Me._BCConstant_X_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_X_P As Single
            Get
                Return Me._BCConstant_X_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_P = value
            End Set
        End Property

        <XmlElement("C_Y_P")> Public Property BCConstant_Y_P_FromSVM As Single ' From SVM only
            Get
                Return Me._BCConstant_Y_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Y_P As Single
            Get
                Return Me._BCConstant_Y_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_P = value
            End Set
        End Property

        <XmlElement("C_Z_P")> Public Property BCConstant_Z_P_FromSVM As Single ' From SVM only
            Get
                Return Me._BCConstant_Z_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_P = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Z_P As Single
            Get
                Return Me._BCConstant_Z_P
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_P = value
            End Set
        End Property

        ' Line
        <XmlElement("C_Z_L")> Public Property BCConstant_Z_L_FromSVM As Single ' From SVM only
            Get
                ' The line constants follow the same pass-through pair pattern, serialized as
                ' C_Z_L, C_Y_L and C_X_L.
                Return Me._BCConstant_Z_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Z_L As Single
            Get
                Return Me._BCConstant_Z_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Z_L = value
            End Set
        End Property

        <XmlElement("C_Y_L")> Public Property BCConstant_Y_L_FromSVM As Single 'From SVM only
            Get
                Return Me._BCConstant_Y_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_Y_L As Single
            Get
                Return Me._BCConstant_Y_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_Y_L = value
            End Set
        End Property

        <XmlElement("C_X_L")> Public Property BCConstant_X_L_FromSVM As Single 'From SVM only
            Get
                Return Me._BCConstant_X_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_L = value
            End Set
        End Property
        <XmlIgnore> Public Property BCConstant_X_L As Single
            Get
                Return Me._BCConstant_X_L
            End Get
            Set(ByVal value As Single)
                Me._BCConstant_X_L = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False for an axis that is not valid for the system type. For a valid axis it
        ''' returns False for None, NotApplicable, Continue, Free and Fixed, and True for every
        ''' other user type, Displacement included.
        ''' </summary>
        Public Function ExpressionRequired(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As Boolean
            If Not Me.IsAxisValid(theSystemType, isSegment, axis, isLine) Then
                Return False
            End If

            ' Me(...) is the default property BCUserType, so this read goes through BCType and
            ' normalizes the stored code as a side effect.
            Select Case Me(isSegment, axis, isLine)
                Case SVSBCSettings.USER_BC_TYPE.None, SVSBCSettings.USER_BC_TYPE.NotApplicable, SVSBCSettings.USER_BC_TYPE.Continue
                    Return False
                Case SVSBCSettings.USER_BC_TYPE.Free, SVSBCSettings.USER_BC_TYPE.Fixed
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' True only for a valid axis whose user type is Displacement. BCConstant uses this test to
        ''' guard both reading and writing the constant.
        ''' </summary>
        Public Function ConstantRequired(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As Boolean
            If Not Me.IsAxisValid(theSystemType, isSegment, axis, isLine) Then
                Return False
            End If

            If Me(isSegment, axis, isLine) = SVSBCSettings.USER_BC_TYPE.Displacement Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Checks the three axes in order and returns True at the first valid one that needs an
        ''' expression. isLine is not passed on, so only segment or point axes are examined.
        ''' </summary>
        Public Function ExpressionRequired(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean) As Boolean
            If Me.ExpressionRequired(theSystemType, isSegment, 0) OrElse Me.ExpressionRequired(theSystemType, isSegment, 1) OrElse Me.ExpressionRequired(theSystemType, isSegment, 2) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Checks that the stored constant agrees with the type. A Free axis gives
        ''' ExpressionRequired False and BCConstant "", so the result is True. A Displacement axis
        ''' holding 0 gives True and "0", so the result is also True. A required expression with an
        ''' empty string, or an unrequired one with text, gives False.
        ''' </summary>
        Public Function IsExpressionValid(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer) As Boolean
            If Not Me.ExpressionRequired(theSystemType, isSegment, axis) AndAlso Me.BCConstant(theSystemType, isSegment, axis) = "" Then
                Return True
            ElseIf Me.ExpressionRequired(theSystemType, isSegment, axis) AndAlso Me.BCConstant(theSystemType, isSegment, axis) <> "" Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Axes that are not valid for the system are skipped, so the result is True when every
        ''' valid axis is Continue, and also when no axis is valid.
        ''' </summary>
        Public Function AreAllContinue(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, Optional ByVal isLine As Boolean = False) As Boolean
            If Me.IsAxisValid(theSystemType, isSegment, 0, False) AndAlso Me(isSegment, 0, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            ElseIf Me.IsAxisValid(theSystemType, isSegment, 1, False) AndAlso Me(isSegment, 1, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            ElseIf Me.IsAxisValid(theSystemType, isSegment, 2, False) AndAlso Me(isSegment, 2, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' An axis that is not valid for the system counts as default. On a valid axis, None,
        ''' NotApplicable, Continue and Free are defaults. For example, Fixed or Displacement makes
        ''' the result False.
        ''' </summary>
        Public Function IsDefault(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As Boolean
            If Me.IsAxisValid(theSystemType, isSegment, axis, isLine) Then
                Select Case Me(isSegment, axis, isLine)
                    Case SVSBCSettings.USER_BC_TYPE.None, SVSBCSettings.USER_BC_TYPE.NotApplicable, SVSBCSettings.USER_BC_TYPE.Continue, SVSBCSettings.USER_BC_TYPE.Free
                    Case Else
                        Return False
                End Select
            End If

            ' Reached both for an invalid axis and for a valid axis holding a default type,
            ' because the empty Case leaves the Select without returning.
            Return True
        End Function

        ''' <summary>
        ''' Stops at the first axis that holds a non-default type, so True means none of the three
        ''' valid axes carries a real constraint.
        ''' </summary>
        Public Function AreAllDefaults(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, Optional ByVal isLine As Boolean = False) As Boolean
            If Not Me.IsDefault(theSystemType, isSegment, 0, isLine) Then
                Return False
            ElseIf Not Me.IsDefault(theSystemType, isSegment, 1, isLine) Then
                Return False
            ElseIf Not Me.IsDefault(theSystemType, isSegment, 2, isLine) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Stricter than IsDefault: only Free counts, so a valid axis holding None or Continue
        ''' returns False. An invalid axis is treated as free. The type is read with isLine at its
        ''' default of False.
        ''' </summary>
        Public Function IsFree(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer) As Boolean
            If Me.IsAxisValid(theSystemType, isSegment, axis, False) Then
                If Me(isSegment, axis) <> SVSBCSettings.USER_BC_TYPE.Free Then
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' True when each of the three axes is either Free or not valid for the system type; it
        ''' stops at the first axis that fails.
        ''' </summary>
        Public Function AreAllFree(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean) As Boolean
            If Not Me.IsFree(theSystemType, isSegment, 0) Then
                Return False
            ElseIf Not Me.IsFree(theSystemType, isSegment, 1) Then
                Return False
            ElseIf Not Me.IsFree(theSystemType, isSegment, 2) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Writes the same user type to every valid segment or point axis and leaves invalid axes
        ''' unchanged. The indexer's isLine stays False, so line axes cannot be set here.
        ''' </summary>
        Public Sub SetAllAxesBCUserType(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal value As SVSBCSettings.USER_BC_TYPE)
            If Me.IsAxisValid(theSystemType, isSegment, 0, False) Then
                Me(isSegment, 0) = value
            End If
            If Me.IsAxisValid(theSystemType, isSegment, 1, False) Then
                Me(isSegment, 1) = value
            End If
            If Me.IsAxisValid(theSystemType, isSegment, 2, False) Then
                Me(isSegment, 2) = value
            End If
        End Sub

        ''' <summary>
        ''' The constant is stored only on valid axes that already hold Displacement, and only when
        ''' the text is not empty, because the BCConstant setter applies those same checks. Call
        ''' SetAllAxesBCUserType with Displacement first, or this call changes nothing. CSng throws
        ''' on text that is not numeric.
        ''' </summary>
        Public Sub SetAllAxesBCConstant(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal expression As String)
            If Me.IsAxisValid(theSystemType, isSegment, 0, False) Then
                Me.BCConstant(theSystemType, isSegment, 0) = expression
            End If
            If Me.IsAxisValid(theSystemType, isSegment, 1, False) Then
                Me.BCConstant(theSystemType, isSegment, 1) = expression
            End If
            If Me.IsAxisValid(theSystemType, isSegment, 2, False) Then
                Me.BCConstant(theSystemType, isSegment, 2) = expression
            End If
        End Sub

        ''' <summary>
        ''' Default property, so other methods can write Me(isSegment, axis, isLine). The getter
        ''' converts the normalized stored byte into a user type with the SVSOLID product mapping.
        ''' </summary>
        <XmlIgnore>
        Default Public Property BCUserType(ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As SVSBCSettings.USER_BC_TYPE
            Get
                Return SVSBCSettings.UserBCFromProductBC(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, Me.BCType(isSegment, axis, isLine))
            End Get
            Set(ByVal value As SVSBCSettings.USER_BC_TYPE)
                ' The user type is converted into a product code for this kind and axis before it
                ' is stored. The converter always receives False as its last argument, whatever
                ' isLine holds.
                Me.BCType(isSegment, axis, isLine) = SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, value, isSegment, axis, False)
            End Set
        End Property

        ''' <summary>
        ''' Routes the kind and axis to one of the nine code properties. isSegment is tested first,
        ''' so isSegment True with isLine True selects the segment axis, and both False selects the
        ''' point axis. An axis outside 0 to 2 throws ArgumentException.
        ''' </summary>
        Public Property BCType(ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As Byte
            Get
                If isSegment Then
                    Select Case axis
                        Case 0
                            Return Me.BC_X_S
                        Case 1
                            Return Me.BC_Y_S
                        Case 2
                            Return Me.BC_Z_S
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                ElseIf isLine Then
                    Select Case axis
                        Case 0
                            Return Me.BC_X_L
                        Case 1
                            Return Me.BC_Y_L
                        Case 2
                            Return Me.BC_Z_L
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                Else
                    Select Case axis
                        Case 0
                            Return Me.BC_X_P
                        Case 1
                            Return Me.BC_Y_P
                        Case 2
                            Return Me.BC_Z_P
                        Case Else
                            Throw New ArgumentException("Invalid point axis " & axis & "!")
                    End Select
                End If
            End Get
            Set(ByVal value As Byte)
                ' Writes go through the normalizing properties' setters, which store the byte
                ' unchanged, so normalization waits until the next read.
                If isSegment Then
                    Select Case axis
                        Case 0
                            Me.BC_X_S = value
                        Case 1
                            Me.BC_Y_S = value
                        Case 2
                            Me.BC_Z_S = value
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                ElseIf isLine Then
                    Select Case axis
                        Case 0
                            Me.BC_X_L = value
                        Case 1
                            Me.BC_Y_L = value
                        Case 2
                            Me.BC_Z_L = value
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                Else
                    Select Case axis
                        Case 0
                            Me.BC_X_P = value
                        Case 1
                            Me.BC_Y_P = value
                        Case 2
                            Me.BC_Z_P = value
                        Case Else
                            Throw New ArgumentException("Invalid point axis " & axis & "!")
                    End Select
                End If
            End Set
        End Property

        ''' <summary>
        ''' String view of an axis constant. It returns "" whenever ConstantRequired is False, and
        ''' otherwise returns the Single's ToString text in the current culture. For example, 1.5 on
        ''' a Displacement axis reads back as "1.5" under an invariant-style culture.
        ''' </summary>
        Public Property BCConstant(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As String
            Get
                If isSegment Then
                    Select Case axis
                        Case 0
                            ' ConstantRequired runs the full validity and user-type check on every
                            ' read, so the result depends on the current BC type of the same axis.
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_X_S.ToString()
                            Else
                                Return ""
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Y_S.ToString()
                            Else
                                Return ""
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Z_S.ToString()
                            Else
                                Return ""
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                ElseIf isLine Then
                    Select Case axis
                        Case 0
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_X_L.ToString()
                            Else
                                Return ""
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Y_L.ToString()
                            Else
                                Return ""
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Z_L.ToString()
                            Else
                                Return ""
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid line segment axis " & axis & "!")
                    End Select
                Else
                    Select Case axis
                        Case 0
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_X_P.ToString()
                            Else
                                Return ""
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Y_P.ToString()
                            Else
                                Return ""
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                                Return Me.BCConstant_Z_P.ToString()
                            Else
                                Return ""
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid point axis " & axis & "!")
                    End Select
                End If
            End Get
            Set(ByVal value As String)
                ' The setter ignores an empty string and any axis that is not Displacement, and
                ' leaves the old Single in place. CSng parses with the current culture and throws
                ' InvalidCastException for text that is not a number.
                If isSegment Then
                    Select Case axis
                        Case 0
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_X_S = CSng(value)
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Y_S = CSng(value)
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Z_S = CSng(value)
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End Select
                ElseIf isLine Then
                    Select Case axis
                        Case 0
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_X_L = CSng(value)
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Y_L = CSng(value)
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Z_L = CSng(value)
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid line segment axis " & axis & "!")
                    End Select
                Else
                    Select Case axis
                        Case 0
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_X_P = CSng(value)
                            End If
                        Case 1
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Y_P = CSng(value)
                            End If
                        Case 2
                            If Me.ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                                Me.BCConstant_Z_P = CSng(value)
                            End If
                        Case Else
                            Throw New ArgumentException("Invalid point axis " & axis & "!")
                    End Select
                End If
            End Set
        End Property

    End Class

#End Region

#Region "BC_SEISMIC class"
    <Serializable()>
    Partial Public Class BC_SEISMIC
        Implements ICloneable

#Region "XML Serialized Property Called Constants"
        ' Constants for Segment
        Public Const SEGMENT As Boolean = True
        ' Constants for Point  
        Public Const POINT As Boolean = False
        ' Constants for the axis type
        Public Const X_DIRECTION As Integer = 0
        ''' <summary>
        ''' These axis indices match the 0, 1 and 2 that BCType and BCConstant accept, and those
        ''' methods throw for any other value.
        ''' </summary>
        Public Const Y_DIRECTION As Integer = 1
        Public Const Z_DIRECTION As Integer = 2

#End Region

        ' Segment

        ' Point

        ' Line

        ' Segment
        Private _BCConstant_X_S As Single
        ''' <summary>
        ''' Per-kind constants are laid out X, Y, Z for segment, point and line, in the same grid
        ''' that BC_SOLID uses for its constants.
        ''' </summary>
        Private _BCConstant_Y_S As Single
        Private _BCConstant_Z_S As Single
        ' Point
        Private _BCConstant_X_P As Single
        Private _BCConstant_Y_P As Single
        Private _BCConstant_Z_P As Single

        'Line
        Private _BCConstant_X_L As Single
        Private _BCConstant_Y_L As Single
        Private _BCConstant_Z_L As Single


        ' Segment
        Private _BCForce_X_S As Integer
        ''' <summary>
        ''' Force settings are stored as Integer, one per kind and axis, in the same segment, point
        ''' and line order as the constants.
        ''' </summary>
        Private _BCForce_Y_S As Integer
        Private _BCForce_Z_S As Integer
        ' Point
        Private _BCForce_X_P As Integer
        Private _BCForce_Y_P As Integer
        Private _BCForce_Z_P As Integer
        'Line 
        Private _BCForce_X_L As Integer
        Private _BCForce_Y_L As Integer
        Private _BCForce_Z_L As Integer

    End Class
#End Region

End Class
End Namespace
