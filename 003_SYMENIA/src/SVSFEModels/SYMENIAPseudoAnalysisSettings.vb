Imports SYMENIA.CalroTec
Namespace SVSFEModels
    ''' <summary>
    ''' Grid lists are XML-serialized through the string properties XMLGridX/XMLGridY. The list
    ''' properties themselves are marked XmlIgnore.
    ''' </summary>
    <Serializable()>
    Public Class SYMENIAPseudoAnalysisSettings
        ''' <summary>
        ''' Starts as an empty list rather than Nothing, because the XMLGridX setter clears and
        ''' refills this list in place and needs a live instance to do so.
        ''' </summary>
        Private _gridX As New List(Of Single)()
        Private _gridY As New List(Of Single)()
        Private _numSlices As Integer = 50
        Private _ERRLIM As Single = 0.0001
        Private _XERRLIM As Single = 0.0001
        Private _TERRLIM As Single = 0.0001
        Private _NGRID As Integer = -1
        Private _FIXDT As Boolean = False
        Private _REGRID As Boolean = True

        Public Sub New()
        End Sub
        ''' <summary>
        ''' The copy constructor delegates to MemberCopy, so the new instance gets its own grid
        ''' lists and cannot change the source's grids.
        ''' </summary>
        Public Sub New(ByVal s As SYMENIAPseudoAnalysisSettings)
            MemberCopy(s)
        End Sub
        <Xml.Serialization.XmlIgnore()>
        Public Property [GridX]() As List(Of Single)
            Get
                Return _gridX
            End Get
            Set(ByVal value As List(Of Single))
                ' Stores the caller's list reference without copying, so later edits the caller
                ' makes to that list show up in these settings and in XMLGridX.
                _gridX = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("GridX")>
        Public Property [XMLGridX]() As String
            Get
                ' Serializes whatever the list holds at the moment of reading, so edits made
                ' through GridX appear in the XML output without any extra sync step.
                Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString(_gridX, -1)
            End Get
            Set(ByVal value As String)
                ' Clears in place, so any caller holding the GridX list sees the new contents.
                _gridX.Clear()
                Dim arr As Single() = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Single(value)
                ' If the conversion returns Nothing, the grid is left empty after the Clear above
                ' rather than keeping its previous values.
                If (arr IsNot Nothing) Then
                    _gridX.AddRange(arr)
                End If
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public Property [GridY]() As List(Of Single)
            Get
                Return _gridY
            End Get
            Set(ByVal value As List(Of Single))
                _gridY = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("GridY")>
        Public Property [XMLGridY]() As String
            Get
                ' Mirrors XMLGridX; GridY's text form is built from the live _gridY list each time
                ' it is read.
                Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString(_gridY, -1)
            End Get
            Set(ByVal value As String)
                ' Same in-place refill as the X grid, so a reference obtained earlier from GridY
                ' stays valid and sees the deserialized values.
                _gridY.Clear()
                Dim arr As Single() = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Single(value)
                If (arr IsNot Nothing) Then
                    _gridY.AddRange(arr)
                End If
            End Set
        End Property
        Public Property [NumSlices]() As Integer
            Get
                Return _numSlices
            End Get
            Set(ByVal value As Integer)
                _numSlices = value
            End Set
        End Property
        Public Property [ERRLIM]() As Single
            Get
                Return _ERRLIM
            End Get
            Set(ByVal value As Single)
                _ERRLIM = value
            End Set
        End Property
        Public Property [XERRLIM]() As Single
            Get
                Return _XERRLIM
            End Get
            Set(ByVal value As Single)
                _XERRLIM = value
            End Set
        End Property
        Public Property [TERRLIM]() As Single
            Get
                Return _TERRLIM
            End Get
            Set(ByVal value As Single)
                _TERRLIM = value
            End Set
        End Property
        Public Property [NGRID]() As Integer
            Get
                Return _NGRID
            End Get
            Set(ByVal value As Integer)
                _NGRID = value
            End Set
        End Property
        Public Property [FIXDT]() As Boolean
            Get
                Return _FIXDT
            End Get
            Set(ByVal value As Boolean)
                _FIXDT = value
            End Set
        End Property
        Public Property [REGRID]() As Boolean
            Get
                Return _REGRID
            End Get
            Set(ByVal value As Boolean)
                _REGRID = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike SYMENIAGraphDataD.MemberCopy, the grid lists are copied element by element into
        ''' new lists. Later edits to either object's grids do not affect the other. A null source
        ''' grid stays null here.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            ' Self-copy guard: without it, the next step would set _gridX to Nothing, s._gridX
            ' would then also be Nothing, and both grids would be lost.
            If (Object.ReferenceEquals(Me, obj)) Then
                Return
            End If
            ' CType throws InvalidCastException for an object of another type; a Nothing argument
            ' passes the cast, and the first access to s._gridX then raises
            ' NullReferenceException.
            Dim s As SYMENIAPseudoAnalysisSettings = CType(obj, SYMENIAPseudoAnalysisSettings)

            ' Unlike the XML setters, this replaces the list object, so any list a caller got
            ' earlier from GridX no longer reflects this instance's grid.
            _gridX = Nothing
            If (s._gridX IsNot Nothing) Then
                _gridX = New List(Of Single)()
                For Each val As Single In s._gridX
                    _gridX.Add(val)
                Next
            End If
            _gridY = Nothing
            If (s._gridY IsNot Nothing) Then
                _gridY = New List(Of Single)()
                For Each val As Single In s._gridY
                    _gridY.Add(val)
                Next
            End If

            ' The remaining members are value types, so plain assignment already gives an
            ' independent copy.
            _numSlices = s._numSlices
            _ERRLIM = s._ERRLIM
            _XERRLIM = s._XERRLIM
            _TERRLIM = s._TERRLIM
            _NGRID = s._NGRID
            _FIXDT = s._FIXDT
            _REGRID = s._REGRID
        End Sub
    End Class
End Namespace
