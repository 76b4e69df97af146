' Holds the seismic boundary-condition settings for three contexts: segment (S), point (P) and
' line (L). Each context has an X, Y and Z axis with a byte code, a Single constant and an Integer
' force. Each value has two properties over one backing field: an XmlIgnore property that the
' program uses, and an XmlElement "_FromSVM" property that the XmlSerializer reads and writes raw.
' The code getters fold unknown codes into 0 or 81–86. The indexed BCType, BCUserType and
' BCConstant properties route an (isSegment, axis, isLine) triple to the matching field, checking
' isSegment before isLine. The query methods build on those indexers and on IsAxisValid to decide,
' per axis, whether a constant or expression applies and which code stands for all three axes.
Imports System.Xml.Serialization

Namespace SVSFEModels

Partial Public Class GeneralDEF
#Region "BC_SEISMIC"
    Partial Public Class BC_SEISMIC
        Implements ICloneable

#Region "METHODS"
        ''' <summary>
        ''' Collapses the three axis codes of one context into a single byte. The branches are tried
        ''' in this order: all axes share a type, only X is set, only Y is set, only Z is set, any
        ''' axis is a seismic dynamic force, and otherwise 0. When Y or Z supplies the answer, its
        ''' code is turned into a user type by UserBCFromSVSeimicBC and re-encoded by
        ''' SVSeismicBCFromUserBC with axis 0, so the result is the axis-0 code for that type.
        ''' </summary>
        Public Function DominantType(theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As Byte
            ' AreAllSameType chooses the first branch. Even then, if X is not valid for this
            ' system type, its stored code is not used and Y's code is translated instead.
            If Me.AreAllSameType(theSystemType, isSegment, isLine) = True Then
                ' For all applicable SVSeismic types, they can be defined as the products so they are what is shown
                If IsAxisValid(theSystemType, isSegment, 0) = True Then
                    ' X is valid, so its normalized stored code is already the axis-0 form and is
                    ' returned unchanged.
                    Return Me.BCType(isSegment, 0, isLine)
                Else
                    ' Example: on a system type without a usable X axis, Y's byte becomes its user
                    ' type and is re-encoded for axis 0, so this branch hands back an X-axis code.
                    Return SVSBCSettings.SVSeismicBCFromUserBC(SVSBCSettings.UserBCFromSVSeimicBC(BCType(isSegment, 1, isLine)), isSegment, 0, isLine)
                End If
            ElseIf Me.IsDefault(theSystemType, isSegment, 1) = True AndAlso Me.IsDefault(theSystemType, isSegment, 2) Then
                If IsAxisValid(theSystemType, isSegment, 0) = True Then
                    Return Me.BCType(isSegment, 0, isLine)
                Else
                    Return SVSBCSettings.SVSeismicBCFromUserBC(SVSBCSettings.UserBCFromSVSeimicBC(BCType(isSegment, 1, isLine)), isSegment, 0, isLine)
                End If
            ElseIf Me.IsDefault(theSystemType, isSegment, 0) AndAlso Me.IsDefault(theSystemType, isSegment, 2) Then
                ' Only Y carries a real condition. A valid Y is translated to the axis-0 code;
                ' otherwise X's own code is returned.
                If IsAxisValid(theSystemType, isSegment, 1) = True Then
                    Return SVSBCSettings.SVSeismicBCFromUserBC(SVSBCSettings.UserBCFromSVSeimicBC(BCType(isSegment, 1, isLine)), isSegment, 0, isLine)
                Else
                    Return Me.BCType(isSegment, 0, isLine)
                End If
            ElseIf Me.IsDefault(theSystemType, isSegment, 0) AndAlso Me.IsDefault(theSystemType, isSegment, 1) AndAlso Me.IsDefault(theSystemType, isSegment, 2) = False Then
                ' Only Z is non-default, and it is translated to the axis-0 form as Y is above. If
                ' no single axis stands out, any axis typed SESIMIC_DYNAMIC_FORCE makes 85 the
                ' result, and anything else gives 0. That force check passes no isLine, so it
                ' reads segment or point codes.
                Return SVSBCSettings.SVSeismicBCFromUserBC(SVSBCSettings.UserBCFromSVSeimicBC(BCType(isSegment, 2, isLine)), isSegment, 0, isLine)
            ElseIf Me.BCUserType(isSegment, 0) = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE OrElse Me.BCUserType(isSegment, 1) = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE OrElse Me.BCUserType(isSegment, 2) = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE Then
                ' Perhaps I am being a bit too liberal with the form being dominant if one has the seismic point forces but, I hate going 3 shades of lavender as it is, so K.I.S.S.
                Return 85
            Else
                ' This should be an error but instead, consider returning the /continue/, 0, or a physical BC
                Return 0
            End If
        End Function
#End Region

#Region "FIELDS"
        ''' <summary>
        ''' Program-facing view of the segment X code. XmlIgnore keeps it out of the XML, so the
        ''' serializer uses BC_X_S_FromSVM on the same field instead.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_X_S As Byte
            Get
                ' The accepted codes are 0 and 81 through 86. Any other stored value is rewritten
                ' in the backing field during the read, so reading has a side effect. For this
                ' axis 2 becomes 82, 40 becomes 83, and anything else, for example 7, becomes 81.
                If _BC_X_S = 0 OrElse _BC_X_S = 81 OrElse _BC_X_S = 82 OrElse _BC_X_S = 83 OrElse _BC_X_S = 84 OrElse _BC_X_S = 85 OrElse _BC_X_S = 86 Then
                    ' Good to go
                ElseIf _BC_X_S = 2 Then
                    _BC_X_S = 82
                ElseIf _BC_X_S = 40 Then
                    _BC_X_S = 83
                Else
                    _BC_X_S = 81
                End If
                ' The value returned is the normalized one, and it is now also what the _FromSVM
                ' property will serialize.
                Return _BC_X_S
            End Get
            Set(value As Byte)
                ' The setter stores any byte as given. Normalization happens only on the next read
                ' through this property or BCType.
                _BC_X_S = value
            End Set
        End Property
        ''' <summary>
        ''' Serialization view of the same field. It reads and writes the raw byte with no mapping,
        ''' so a code loaded from XML stays as loaded until BC_X_S or BCType reads it.
        ''' </summary>
        <XmlElement("BC_X_S")>
        Public Property BC_X_S_FromSVM As Byte
            Get
                Return _BC_X_S
            End Get
            Set(value As Byte)
                _BC_X_S = value
            End Set
        End Property

        ''' <summary>
        ''' Segment Y code, with the same accepted set and write-back as the segment X code.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Y_S As Byte
            Get
                ' For this axis 10 maps to 82, 42 maps to 83, and any other value outside 0 and
                ' 81–86 becomes 81.
                If _BC_Y_S = 0 OrElse _BC_Y_S = 81 OrElse _BC_Y_S = 82 OrElse _BC_Y_S = 83 OrElse _BC_Y_S = 84 OrElse _BC_Y_S = 85 OrElse _BC_Y_S = 86 Then
                    ' Good to go
                ElseIf _BC_Y_S = 10 Then
                    _BC_Y_S = 82
                ElseIf _BC_Y_S = 42 Then
                    _BC_Y_S = 83
                Else
                    _BC_Y_S = 81
                End If
                Return _BC_Y_S
            End Get
            Set(value As Byte)
                _BC_Y_S = value
            End Set
        End Property
        ''' <summary>
        ''' Raw XML view of the segment Y field, written as element BC_Y_S with no mapping.
        ''' </summary>
        <XmlElement("BC_Y_S")>
        Public Property BC_Y_S_FromSVM As Byte
            Get
                Return _BC_Y_S
            End Get
            Set(value As Byte)
                _BC_Y_S = value
            End Set
        End Property

        ''' <summary>
        ''' Segment Z code, normalized on read like the other segment axes.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Z_S As Byte
            Get
                ' For this axis 18 maps to 82 and 44 to 83. For example, a stored 18 is read back
                ' as 82 from then on.
                If _BC_Z_S = 0 OrElse _BC_Z_S = 81 OrElse _BC_Z_S = 82 OrElse _BC_Z_S = 83 OrElse _BC_Z_S = 84 OrElse _BC_Z_S = 85 OrElse _BC_Z_S = 86 Then
                    ' Good to go
                ElseIf _BC_Z_S = 18 Then
                    _BC_Z_S = 82
                ElseIf _BC_Z_S = 44 Then
                    _BC_Z_S = 83
                Else
                    _BC_Z_S = 81
                End If
                Return _BC_Z_S
            End Get
            Set(value As Byte)
                _BC_Z_S = value
            End Set
        End Property
        ''' <summary>
        ''' Raw XML view of the segment Z field, element BC_Z_S.
        ''' </summary>
        <XmlElement("BC_Z_S")>
        Public Property BC_Z_S_FromSVM As Byte
            Get
                Return _BC_Z_S
            End Get
            Set(value As Byte)
                _BC_Z_S = value
            End Set
        End Property

        ''' <summary>
        ''' Point X code. The point fields are the fallback context when neither isSegment nor
        ''' isLine is set.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_X_P As Byte
            Get
                ' For the point X axis 6 maps to 82 and 41 to 83. Note that 6 differs from the 2
                ' used by segment and line X.
                If _BC_X_P = 0 OrElse _BC_X_P = 81 OrElse _BC_X_P = 82 OrElse _BC_X_P = 83 OrElse _BC_X_P = 84 OrElse _BC_X_P = 85 OrElse _BC_X_P = 86 Then
                    ' Good to go
                ElseIf _BC_X_P = 6 Then
                    _BC_X_P = 82
                ElseIf _BC_X_P = 41 Then
                    _BC_X_P = 83
                Else
                    _BC_X_P = 81
                End If
                Return _BC_X_P
            End Get
            Set(value As Byte)
                _BC_X_P = value
            End Set
        End Property
        <XmlElement("BC_X_P")>
        Public Property BC_X_P_FromSVM As Byte
            Get
                Return _BC_X_P
            End Get
            Set(value As Byte)
                _BC_X_P = value
            End Set
        End Property

        ''' <summary>
        ''' Point Y code, normalized on read.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Y_P As Byte
            Get
                ' For this axis 14 maps to 82 and 43 to 83. Everything else outside the accepted
                ' set collapses to 81.
                If _BC_Y_P = 0 OrElse _BC_Y_P = 81 OrElse _BC_Y_P = 82 OrElse _BC_Y_P = 83 OrElse _BC_Y_P = 84 OrElse _BC_Y_P = 85 OrElse _BC_Y_P = 86 Then
                    ' Good to go
                ElseIf _BC_Y_P = 14 Then
                    _BC_Y_P = 82
                ElseIf _BC_Y_P = 43 Then
                    _BC_Y_P = 83
                Else
                    _BC_Y_P = 81
                End If
                Return _BC_Y_P
            End Get
            Set(value As Byte)
                _BC_Y_P = value
            End Set
        End Property
        <XmlElement("BC_Y_P")>
        Public Property BC_Y_P_FromSVM As Byte
            Get
                Return _BC_Y_P
            End Get
            Set(value As Byte)
                _BC_Y_P = value
            End Set
        End Property

        ''' <summary>
        ''' Point Z code, normalized on read.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Z_P As Byte
            Get
                ' For the point Z axis 70 maps to 82 and 45 to 83. For example, a stored 45 reads
                ' back as 83 and the field keeps 83.
                If _BC_Z_P = 0 OrElse _BC_Z_P = 81 OrElse _BC_Z_P = 82 OrElse _BC_Z_P = 83 OrElse _BC_Z_P = 84 OrElse _BC_Z_P = 85 OrElse _BC_Z_P = 86 Then
                    ' Good to go
                ElseIf _BC_Z_P = 70 Then
                    _BC_Z_P = 82
                ElseIf _BC_Z_P = 45 Then
                    _BC_Z_P = 83
                Else
                    _BC_Z_P = 81
                End If
                Return _BC_Z_P
            End Get
            Set(value As Byte)
                _BC_Z_P = value
            End Set
        End Property
        ''' <summary>
        ''' Raw XML view of the point Z field, element BC_Z_P.
        ''' </summary>
        <XmlElement("BC_Z_P")>
        Public Property BC_Z_P_FromSVM As Byte
            Get
                Return _BC_Z_P
            End Get
            Set(value As Byte)
                _BC_Z_P = value
            End Set
        End Property

        ''' <summary>
        ''' Line X code, used only when isSegment is False and isLine is True.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_X_L As Byte
            Get
                ' For the line X axis 2 maps to 82, as for segment X, but 46 maps to 83.
                If _BC_X_L = 0 OrElse _BC_X_L = 81 OrElse _BC_X_L = 82 OrElse _BC_X_L = 83 OrElse _BC_X_L = 84 OrElse _BC_X_L = 85 OrElse _BC_X_L = 86 Then
                    ' Good to go
                ElseIf _BC_X_L = 2 Then
                    _BC_X_L = 82
                ElseIf _BC_X_L = 46 Then
                    _BC_X_L = 83
                Else
                    _BC_X_L = 81
                End If
                Return _BC_X_L
            End Get
            Set(value As Byte)
                _BC_X_L = value
            End Set
        End Property
        <XmlElement("BC_X_L")>
        Public Property BC_X_L_FromSVM As Byte
            Get
                Return _BC_X_L
            End Get
            Set(value As Byte)
                _BC_X_L = value
            End Set
        End Property

        ''' <summary>
        ''' Line Y code, normalized on read.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Y_L As Byte
            Get
                ' For this axis 10 maps to 82, as for segment Y, and 47 maps to 83.
                If _BC_Y_L = 0 OrElse _BC_Y_L = 81 OrElse _BC_Y_L = 82 OrElse _BC_Y_L = 83 OrElse _BC_Y_L = 84 OrElse _BC_Y_L = 85 OrElse _BC_Y_L = 86 Then
                    ' Good to go
                ElseIf _BC_Y_L = 10 Then
                    _BC_Y_L = 82
                ElseIf _BC_Y_L = 47 Then
                    _BC_Y_L = 83
                Else
                    _BC_Y_L = 81
                End If
                Return _BC_Y_L
            End Get
            Set(value As Byte)
                _BC_Y_L = value
            End Set
        End Property
        <XmlElement("BC_Y_L")>
        Public Property BC_Y_L_FromSVM As Byte
            Get
                Return _BC_Y_L
            End Get
            Set(value As Byte)
                _BC_Y_L = value
            End Set
        End Property

        ''' <summary>
        ''' Line Z code, normalized on read.
        ''' </summary>
        <XmlIgnore>
        Public Property BC_Z_L As Byte
            Get
                ' For this axis 18 maps to 82, as for segment Z, and 48 maps to 83.
                If _BC_Z_L = 0 OrElse _BC_Z_L = 81 OrElse _BC_Z_L = 82 OrElse _BC_Z_L = 83 OrElse _BC_Z_L = 84 OrElse _BC_Z_L = 85 OrElse _BC_Z_L = 86 Then
                    ' Good to go
                ElseIf _BC_Z_L = 18 Then
                    _BC_Z_L = 82
                ElseIf _BC_Z_L = 48 Then
                    _BC_Z_L = 83
                Else
                    _BC_Z_L = 81
                End If
                Return _BC_Z_L
            End Get
            Set(value As Byte)
                _BC_Z_L = value
            End Set
        End Property
        ''' <summary>
        ''' Raw XML view of the line Z field, element BC_Z_L.
        ''' </summary>
        <XmlElement("BC_Z_L")>
        Public Property BC_Z_L_FromSVM As Byte
            Get
                Return _BC_Z_L
            End Get
            Set(value As Byte)
                _BC_Z_L = value
            End Set
        End Property
#End Region

#Region "CONSTANTS"
        ''' <summary>
        ''' The constant properties come in plain and _FromSVM pairs over one Single field with no
        ''' mapping. BCConstant is the indexed route that turns them into text and back.
        ''' </summary>
        <XmlIgnore>
        Public Property BCConstant_X_S As Single
            Get
                Return _BCConstant_X_S
            End Get
            Set(value As Single)
                _BCConstant_X_S = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as element C_X_S. Because both properties share the field, a value set
        ''' through either one is what gets written.
        ''' </summary>
        <XmlElement("C_X_S")>
        Public Property BCConstant_X_S_FromSVM As Single
            Get
                Return _BCConstant_X_S
            End Get
            Set(value As Single)
                _BCConstant_X_S = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_Y_S As Single
            Get
                Return _BCConstant_Y_S
            End Get
            Set(value As Single)
                _BCConstant_Y_S = value
            End Set
        End Property

        <XmlElement("C_Y_S")>
        Public Property BCConstant_Y_S_FromSVM As Single
            Get
                Return _BCConstant_Y_S
            End Get
            Set(value As Single)
                _BCConstant_Y_S = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_Z_S As Single
            Get
                Return _BCConstant_Z_S
            End Get
            Set(value As Single)
                _BCConstant_Z_S = value
            End Set
        End Property

        <XmlElement("C_Z_S")>
        Public Property BCConstant_Z_S_FromSVM As Single
            Get
                Return _BCConstant_Z_S
            End Get
            Set(value As Single)
                _BCConstant_Z_S = value
            End Set
        End Property

        ''' <summary>
        ''' Point X constant. BCConstant reads or writes it only when the point X axis is a
        ''' Displacement type.
        ''' </summary>
        <XmlIgnore>
        Public Property BCConstant_X_P As Single
            Get
                Return _BCConstant_X_P
            End Get
            Set(value As Single)
                _BCConstant_X_P = value
            End Set
        End Property

        <XmlElement("C_X_P")>
        Public Property BCConstant_X_P_FromSVM As Single
            Get
                Return _BCConstant_X_P
            End Get
            Set(value As Single)
                _BCConstant_X_P = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_Y_P As Single
            Get
                Return _BCConstant_Y_P
            End Get
            Set(value As Single)
                _BCConstant_Y_P = value
            End Set
        End Property

        <XmlElement("C_Y_P")>
        Public Property BCConstant_Y_P_FromSVM As Single
            Get
                Return _BCConstant_Y_P
            End Get
            Set(value As Single)
                _BCConstant_Y_P = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_Z_P As Single
            Get
                Return _BCConstant_Z_P
            End Get
            Set(value As Single)
                _BCConstant_Z_P = value
            End Set
        End Property

        <XmlElement("C_Z_P")>
        Public Property BCConstant_Z_P_FromSVM As Single
            Get
                Return _BCConstant_Z_P
            End Get
            Set(value As Single)
                _BCConstant_Z_P = value
            End Set
        End Property

        ''' <summary>
        ''' The line constants are declared Z, Y, X, but BCConstant reaches each one by axis number,
        ''' so the declaration order has no effect on lookup.
        ''' </summary>
        <XmlIgnore>
        Public Property BCConstant_Z_L As Single
            Get
                Return _BCConstant_Z_L
            End Get
            Set(value As Single)
                _BCConstant_Z_L = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as element C_Z_L over the same field as BCConstant_Z_L.
        ''' </summary>
        <XmlElement("C_Z_L")>
        Public Property BCConstant_Z_L_FromSVM As Single
            Get
                Return _BCConstant_Z_L
            End Get
            Set(value As Single)
                _BCConstant_Z_L = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_Y_L As Single
            Get
                Return _BCConstant_Y_L
            End Get
            Set(value As Single)
                _BCConstant_Y_L = value
            End Set
        End Property

        <XmlElement("C_Y_L")>
        Public Property BCConstant_Y_L_FromSVM As Single
            Get
                Return _BCConstant_Y_L
            End Get
            Set(value As Single)
                _BCConstant_Y_L = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCConstant_X_L As Single
            Get
                Return _BCConstant_X_L
            End Get
            Set(value As Single)
                _BCConstant_X_L = value
            End Set
        End Property

        <XmlElement("C_X_L")>
        Public Property BCConstant_X_L_FromSVM As Single
            Get
                Return _BCConstant_X_L
            End Get
            Set(value As Single)
                _BCConstant_X_L = value
            End Set
        End Property
#End Region

#Region "FORCES"
        ''' <summary>
        ''' Segment X force value. The force pairs are Integer, have no code mapping, and are not
        ''' reached by any of the indexed properties here.
        ''' </summary>
        <XmlIgnore>
        Public Property BCForce_X_S As Integer
            Get
                Return _BCForce_X_S
            End Get
            Set(value As Integer)
                _BCForce_X_S = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as element F_X_S over the same field as BCForce_X_S.
        ''' </summary>
        <XmlElement("F_X_S")>
        Public Property BCForce_X_S_FromSVM As Integer
            Get
                Return _BCForce_X_S
            End Get
            Set(value As Integer)
                _BCForce_X_S = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_Y_S As Integer
            Get
                Return _BCForce_Y_S
            End Get
            Set(value As Integer)
                _BCForce_Y_S = value
            End Set
        End Property

        <XmlElement("F_Y_S")>
        Public Property BCForce_Y_S_FromSVM As Integer
            Get
                Return _BCForce_Y_S
            End Get
            Set(value As Integer)
                _BCForce_Y_S = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_Z_S As Integer
            Get
                Return _BCForce_Z_S
            End Get
            Set(value As Integer)
                _BCForce_Z_S = value
            End Set
        End Property

        <XmlElement("F_Z_S")>
        Public Property BCForce_Z_S_FromSVM As Integer
            Get
                Return _BCForce_Z_S
            End Get
            Set(value As Integer)
                _BCForce_Z_S = value
            End Set
        End Property

        ''' <summary>
        ''' Point X force, stored the same way as the segment forces.
        ''' </summary>
        <XmlIgnore>
        Public Property BCForce_X_P As Integer
            Get
                Return _BCForce_X_P
            End Get
            Set(value As Integer)
                _BCForce_X_P = value
            End Set
        End Property

        <XmlElement("F_X_P")>
        Public Property BCForce_X_P_FromSVM As Integer
            Get
                Return _BCForce_X_P
            End Get
            Set(value As Integer)
                _BCForce_X_P = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_Y_P As Integer
            Get
                Return _BCForce_Y_P
            End Get
            Set(value As Integer)
                _BCForce_Y_P = value
            End Set
        End Property

        <XmlElement("F_Y_P")>
        Public Property BCForce_Y_P_FromSVM As Integer
            Get
                Return _BCForce_Y_P
            End Get
            Set(value As Integer)
                _BCForce_Y_P = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_Z_P As Integer
            Get
                Return _BCForce_Z_P
            End Get
            Set(value As Integer)
                _BCForce_Z_P = value
            End Set
        End Property

        <XmlElement("F_Z_P")>
        Public Property BCForce_Z_P_FromSVM As Integer
            Get
                Return _BCForce_Z_P
            End Get
            Set(value As Integer)
                _BCForce_Z_P = value
            End Set
        End Property

        ''' <summary>
        ''' Line Z force. Like the line constants, the line forces are declared Z, Y, X.
        ''' </summary>
        <XmlIgnore>
        Public Property BCForce_Z_L As Integer
            Get
                Return _BCForce_Z_L
            End Get
            Set(value As Integer)
                _BCForce_Z_L = value
            End Set
        End Property

        <XmlElement("F_Z_L")>
        Public Property BCForce_Z_L_FromSVM As Integer
            Get
                Return _BCForce_Z_L
            End Get
            Set(value As Integer)
                _BCForce_Z_L = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_Y_L As Integer
            Get
                Return _BCForce_Y_L
            End Get
            Set(value As Integer)
                _BCForce_Y_L = value
            End Set
        End Property

        <XmlElement("F_Y_L")>
        Public Property BCForce_Y_L_FromSVM As Integer
            Get
                Return _BCForce_Y_L
            End Get
            Set(value As Integer)
                _BCForce_Y_L = value
            End Set
        End Property

        <XmlIgnore>
        Public Property BCForce_X_L As Integer
            Get
                Return _BCForce_X_L
            End Get
            Set(value As Integer)
                _BCForce_X_L = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as element F_X_L, the last of the force elements.
        ''' </summary>
        <XmlElement("F_X_L")>
        Public Property BCForce_X_L_FromSVM As Integer
            Get
                Return _BCForce_X_L
            End Get
            Set(value As Integer)
                _BCForce_X_L = value
            End Set
        End Property
#End Region

#Region "NON-FIELDS"
        ''' <summary>
        ''' Expressions are not required for /continue/, free, or default condition
        ''' </summary>
        ''' <returns></returns>
        Public Function ExpressionRequired(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As Boolean
            ' An axis the system type does not use never needs an expression, so callers can pass
            ' every axis from 0 to 2 without checking validity first.
            If IsAxisValid(theSystemType, isSegment, axis, isLine) = False Then
                Return False
            End If
            ' The type is read through BCUserType, which normalizes the byte and converts it to a
            ' user type, so the cases below compare user types, not raw codes.
            Dim theBCType As SVSBCSettings.USER_BC_TYPE = BCUserType(isSegment, axis, isLine)
            Select Case theBCType
                Case SVSBCSettings.USER_BC_TYPE.NODAL_MASS_FORCE, SVSBCSettings.USER_BC_TYPE.NODAL_MASS_MOMENT, SVSBCSettings.USER_BC_TYPE.Continue ' This is only for analysis but, so long as ONLY analysis can set /continue/, we can add it to this section as always needing zero expressions
                    Return False
                ' The seismic dynamic displacement and force types also take no expression. Every
                ' other user type, including Free and Displacement, falls through to True.
                Case SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_DIPLACEMENT, SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Constants/values you can type, single or spatial values, are only needed for free and certain displacement/forces BCs
        ''' </summary>
        ''' <returns></returns>
        Public Function ConstantRequired(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As Boolean
            ' As in ExpressionRequired, an axis that is not valid for the system type never takes
            ' a constant.
            If IsAxisValid(theSystemType, isSegment, axis, isLine) = False Then
                Return False
            End If
            Dim theBCType As SVSBCSettings.USER_BC_TYPE = BCUserType(isSegment, axis, isLine)
            ' Displacement is the only user type that takes a typed constant. For every other
            ' type, BCConstant hides the stored Single and ignores writes to it.
            Select Case theBCType
                Case SVSBCSettings.USER_BC_TYPE.Displacement
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' True when at least one of the three axes needs an expression. isLine is not passed, so a
        ''' non-segment call checks the point axes.
        ''' </summary>
        Public Function ExpressionRequired(theSystemType As SYSTEM_TYPE, isSegment As Boolean) As Boolean
            If Me.ExpressionRequired(theSystemType, isSegment, 0) = True OrElse Me.ExpressionRequired(theSystemType, isSegment, 1) = True OrElse Me.ExpressionRequired(theSystemType, isSegment, 2) = True Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Verify the current state of the expression and if if required or not
        ''' </summary>
        ''' <param name="theSystemType"></param>
        ''' <param name="isSegment"></param>
        ''' <param name="axis"></param>
        ''' <returns></returns>
        Public Function IsExpressionValid(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer) As Boolean
            ' Valid means presence matches need: either no expression is required and the constant
            ' text is empty, or one is required and the text is not empty. Since BCConstant
            ' returns text only for Displacement, a Displacement axis holding 2.5 gives "2.5" and
            ' passes, and a /continue/ axis gives "" and passes.
            If Me.ExpressionRequired(theSystemType, isSegment, axis) = False AndAlso Me.BCConstant(theSystemType, isSegment, axis) = "" Then
                Return True
            ElseIf Me.ExpressionRequired(theSystemType, isSegment, axis) = True AndAlso Me.BCConstant(theSystemType, isSegment, axis) <> "" Then
                Return True
            Else
                ' Any mismatch is invalid, for example a required expression paired with an empty
                ' constant.
                Return False
            End If
        End Function
        ''' <summary>
        ''' Checks X, Y and Z in turn and returns False at the first valid axis whose type is not
        ''' /continue/. Invalid axes are skipped, so a system type with no valid axes gives True.
        ''' </summary>
        Public Function AreAllContinue(theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As Boolean
            If IsAxisValid(theSystemType, isSegment, 0) = True AndAlso Me.BCUserType(isSegment, 0, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            ElseIf IsAxisValid(theSystemType, isSegment, 1) = True AndAlso Me.BCUserType(isSegment, 1, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            ElseIf IsAxisValid(theSystemType, isSegment, 2) = True AndAlso Me.BCUserType(isSegment, 2, isLine) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Is the introduced /continue/ 0, free or no_bc (assumed to be default if no_bc)
        ''' </summary>
        ''' <param name="axis
        ''' 0=X
        ''' 1=Y
        ''' 2=Z
        ''' "></param>
        ''' <returns></returns>
        Public Function IsDefault(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer) As Boolean
            ' An axis the system type does not use counts as default.
            If IsAxisValid(theSystemType, isSegment, axis) = True Then
                Select Case Me.BCUserType(isSegment, axis)
                    ' The empty Case lets nodal mass force, nodal mass moment, /continue/ and Free
                    ' leave the Select and reach the Return True below. Any other type is a real
                    ' condition and returns False.
                    Case SVSBCSettings.USER_BC_TYPE.NODAL_MASS_FORCE, SVSBCSettings.USER_BC_TYPE.NODAL_MASS_MOMENT, SVSBCSettings.USER_BC_TYPE.Continue, SVSBCSettings.USER_BC_TYPE.Free
                    Case Else
                        Return False
                End Select
            End If
            Return True
        End Function
        ''' <summary>
        ''' Returns false if any axis isa BC and all of the axes are at zero or free
        ''' </summary>
        ''' <param name="theSystemType"></param>
        ''' <param name="isSegment"></param>
        ''' <returns></returns>
        Public Function AreAllDefaults(theSystemType As SYSTEM_TYPE, isSegment As Boolean) As Boolean
            ' All three axes must be default, so one real condition on any axis makes the result
            ' False. If every axis is invalid for the system type, the result is True.
            If Me.IsDefault(theSystemType, isSegment, 0) = False Then
                Return False
            ElseIf Me.IsDefault(theSystemType, isSegment, 1) = False Then
                Return False
            ElseIf Me.IsDefault(theSystemType, isSegment, 2) = False Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Writes the same user type to each valid axis through the BCUserType setter, which
        ''' encodes it as an SVSeismic product byte. isLine stays False, so a non-segment call sets
        ''' the point axes.
        ''' </summary>
        Public Sub SetAllAxesBCUserType(theSystemType As SYSTEM_TYPE, isSegment As Boolean, ByVal value As SVSBCSettings.USER_BC_TYPE)
            If IsAxisValid(theSystemType, isSegment, 0) = True Then
                Me.BCUserType(isSegment, 0) = value
            End If
            If IsAxisValid(theSystemType, isSegment, 1) = True Then
                Me.BCUserType(isSegment, 1) = value
            End If
            If IsAxisValid(theSystemType, isSegment, 2) = True Then
                Me.BCUserType(isSegment, 2) = value
            End If
        End Sub
        ''' <summary>
        ''' Will set the bc constant for all /axes/ that are of a type requiring an expression
        ''' </summary>
        ''' <param name="theSystemType"></param>
        ''' <param name="isSegment"></param>
        ''' <param name="expression"></param>
        Public Sub SetAllAxesBCConstant(theSystemType As SYSTEM_TYPE, isSegment As Boolean, ByVal expression As String)
            ' Each assignment goes through the BCConstant setter, which stores the value only
            ' where the axis is currently Displacement. Set the types first, for example with
            ' SetAllAxesBCUserType; otherwise the value is dropped on the other axes.
            If IsAxisValid(theSystemType, isSegment, 0) = True Then
                Me.BCConstant(theSystemType, isSegment, 0) = expression
            End If
            If IsAxisValid(theSystemType, isSegment, 1) = True Then
                Me.BCConstant(theSystemType, isSegment, 1) = expression
            End If
            If IsAxisValid(theSystemType, isSegment, 2) = True Then
                Me.BCConstant(theSystemType, isSegment, 2) = expression
            End If
        End Sub

        ''' <summary>
        ''' Default property, so instance(isSegment, axis) reads the user type. The getter maps the
        ''' normalized byte through UserBCFromProductBC for the SVSeismic product.
        ''' </summary>
        <XmlIgnore>
        Default Public Property BCUserType(isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As SVSBCSettings.USER_BC_TYPE
            Get
                Return SVSBCSettings.UserBCFromProductBC(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, BCType(isSegment, axis, isLine))
            End Get
            Set(value As SVSBCSettings.USER_BC_TYPE)
                ' The setter turns the user type into a product byte with ProductBCFromUserBC,
                ' passing a fixed False as the last argument. It stores the byte through BCType,
                ' so it reaches the line axis when isLine is True.
                BCType(isSegment, axis, isLine) = SVSBCSettings.ProductBCFromUserBC(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, value, isSegment, axis, False)
            End Set
        End Property

        ''' <summary>
        ''' Raw byte route for one axis. isSegment is checked first, so isSegment=True with
        ''' isLine=True addresses the segment fields. An axis outside 0–2 throws ArgumentException.
        ''' </summary>
        Public Property BCType(isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As Byte
            Get
                ' Reads go through the normalizing properties. For example, a stored 40 on the
                ' segment X axis comes back as 83, and the field is rewritten to 83.
                If isSegment Then
                    If axis = 0 Then
                        Return BC_X_S
                    ElseIf axis = 1 Then
                        Return BC_Y_S
                    ElseIf axis = 2 Then
                        Return BC_Z_S
                    Else
                        Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End If
                ElseIf isLine Then
                    If axis = 0 Then
                        Return BC_X_L
                    ElseIf axis = 1 Then
                        Return BC_Y_L
                    ElseIf axis = 2 Then
                        Return BC_Z_L
                    Else
                        Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End If
                ElseIf axis = 0 Then
                    Return BC_X_P
                ElseIf axis = 1 Then
                    Return BC_Y_P
                ElseIf axis = 2 Then
                    Return BC_Z_P
                Else
                    Throw New ArgumentException("Invalid point axis " & axis & "!")
                End If
            End Get
            Set(value As Byte)
                ' Writes go through the same properties, whose setters store the byte unchanged.
                ' Each branch returns at once, so the trailing Throw runs only for a bad axis.
                If isSegment Then
                    If axis = 0 Then
                        BC_X_S = value
                        Return
                    End If
                    If axis = 1 Then
                        BC_Y_S = value
                        Return
                    End If
                    If axis = 2 Then
                        BC_Z_S = value
                        Return
                    End If
                    Throw New ArgumentException("Invalid segment axis " & axis & "!")
                End If
                ' Only reached when isSegment is False; the line fields are chosen next, and the
                ' point fields are the fallback.
                If isLine Then
                    If axis = 0 Then
                        BC_X_L = value
                        Return
                    End If
                    If axis = 1 Then
                        BC_Y_L = value
                        Return
                    End If
                    If axis = 2 Then
                        BC_Z_L = value
                        Return
                    End If
                    Throw New ArgumentException("Invalid segment axis " & axis & "!")
                End If
                If axis = 0 Then
                    BC_X_P = value
                    Return
                End If
                If axis = 1 Then
                    BC_Y_P = value
                    Return
                End If
                If axis = 2 Then
                    BC_Z_P = value
                    Return
                End If
                Throw New ArgumentException("Invalid point axis " & axis & "!")
            End Set
        End Property

        Public Property BCConstant(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As String
            Get
                ' Returns the constant as text only when ConstantRequired holds for the axis's
                ' current type, and an empty string otherwise; the stored Single is kept either
                ' way. ToString uses the current culture, so 2.5 may come out as "2,5".
                If isSegment Then
                    If axis = 0 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_X_S.ToString()
                        Else
                            Return ""
                        End If
                    ElseIf axis = 1 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_Y_S.ToString()
                        Else
                            Return ""
                        End If
                    ElseIf axis = 2 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_Z_S.ToString()
                        Else
                            Return ""
                        End If
                    Else
                        Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End If
                ElseIf isLine Then
                    ' Line constants follow the same rule. ConstantRequired receives isLine, so
                    ' the line axis type decides whether the value is shown.
                    If axis = 0 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_X_L.ToString()
                        Else
                            Return ""
                        End If
                    ElseIf axis = 1 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_Y_L.ToString()
                        Else
                            Return ""
                        End If
                    ElseIf axis = 2 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            Return BCConstant_Z_L.ToString()
                        Else
                            Return ""
                        End If
                    Else
                        Throw New ArgumentException("Invalid line segment axis " & axis & "!")
                    End If
                ElseIf axis = 0 Then
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        Return BCConstant_X_P.ToString()
                    Else
                        Return ""
                    End If
                ElseIf axis = 1 Then
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        Return BCConstant_Y_P.ToString()
                    Else
                        Return ""
                    End If
                ElseIf axis = 2 Then
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        Return BCConstant_Z_P.ToString()
                    Else
                        Return ""
                    End If
                Else
                    Throw New ArgumentException("Invalid point axis " & axis & "!")
                End If
            End Get
            Set(value As String)
                ' Text that does not parse leaves constantValue at 0, so "abc" stores 0 instead of
                ' raising an error. Parsing runs before the axis check, and an axis outside 0–2
                ' still throws afterwards.
                Dim constantValue As Single = 0
                Single.TryParse(value, constantValue)
                If isSegment Then
                    If axis = 0 Then
                        ' A constant is stored only while the axis type is Displacement. For any
                        ' other type the assignment is ignored and the old Single stays in place.
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_X_S = constantValue
                        End If
                    ElseIf axis = 1 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_Y_S = constantValue
                        End If
                    ElseIf axis = 2 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_Z_S = constantValue
                        End If
                    Else
                        Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    End If
                ElseIf isLine Then
                    ' The line axes use the same Displacement rule, judged on the line axis type
                    ' because isLine is passed through.
                    If axis = 0 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_X_L = constantValue
                        End If
                    ElseIf axis = 1 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_Y_L = constantValue
                        End If
                    ElseIf axis = 2 Then
                        If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                            BCConstant_Z_L = constantValue
                        End If
                    Else
                        Throw New ArgumentException("Invalid line segment axis " & axis & "!")
                    End If
                ElseIf axis = 0 Then
                    ' Point axes are written when neither isSegment nor isLine is set, again only
                    ' for a Displacement type.
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        BCConstant_X_P = constantValue
                    End If
                ElseIf axis = 1 Then
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        BCConstant_Y_P = constantValue
                    End If
                ElseIf axis = 2 Then
                    If ConstantRequired(theSystemType, isSegment, axis, isLine) Then
                        BCConstant_Z_P = constantValue
                    End If
                Else
                    ' Axis values other than 0, 1 and 2 are rejected here, after the text has
                    ' already been parsed.
                    Throw New ArgumentException("Invalid point axis " & axis & "!")
                End If
            End Set
        End Property
#End Region

    End Class

#End Region

End Class
End Namespace
