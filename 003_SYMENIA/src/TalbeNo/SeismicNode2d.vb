' Holds one node of a two-dimensional seismic grid: real coordinates X and Y, integer grid indices
' and offsets, base indices, a node ID, an IHN value with an associated file name, and a flag for
' lying on a non-reflecting boundary. Each longer constructor fills more of these fields and
' leaves the rest at zero or empty. The arithmetic operators treat nodes as plain coordinate
' vectors. StringTitle and StringValue produce a matching header and comma-separated row for
' output.
Namespace TalbeNo
''' <summary>
''' Marked Serializable so the whole node, including every private field, can be written and
''' restored by .NET serialization.
''' </summary>
<Serializable()> Public Class SeismicNode2d

    Private m_x As Double
    Private m_y As Double
    Private m_ix As Integer
    Private m_iy As Integer
    Private m_dx As Integer
    Private m_dy As Integer
    ''' <summary>
    ''' Set to zero explicitly by every constructor except the parameterless one, which leaves them
    ''' at the Integer default of zero anyway; only the IX0 and IY0 setters give them other values.
    ''' </summary>
    Private m_ix0 As Integer
    Private m_iy0 As Integer
    Private m_id As Integer
    Private m_ihn As Integer
    Private m_hnFilename As String
    ''' <summary>
    ''' Starts False through its initializer and no constructor touches it, so only the
    ''' IsOnANonReflectingBC setter can mark a node as on that boundary.
    ''' </summary>
    Private m_onNonreflectingBC As Boolean = False

#Region "Constructor Methods"

    ''' <summary>
    ''' Yields a node at the origin with indices, offsets and IHN at zero and an empty HNFilename;
    ''' m_ix0, m_iy0 and m_id are not assigned here but already hold zero as Integer defaults.
    ''' </summary>
    Public Sub New()
        Me.m_x = 0.0
        Me.m_y = 0.0
        Me.m_ix = 0
        Me.m_iy = 0
        Me.m_dx = 0
        Me.m_dy = 0
        Me.m_ihn = 0
        Me.m_hnFilename = ""
    End Sub

    ''' <summary>
    ''' The arithmetic operators build their results through this form. Only the coordinates come
    ''' from the arguments, so every derived node has zeroed indices, ID and IHN.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.m_x = x
        Me.m_y = y
        Me.m_ix = 0
        Me.m_iy = 0
        Me.m_dx = 0
        Me.m_dy = 0
        Me.m_ihn = 0
        Me.m_ix0 = 0
        Me.m_iy0 = 0
        Me.m_id = 0
        Me.m_hnFilename = ""
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ix As Integer, ByVal iy As Integer, ByVal dx As Integer, ByVal dy As Integer)
        Me.m_x = x
        Me.m_y = y
        Me.m_ix = ix
        Me.m_iy = iy
        Me.m_dx = dx
        Me.m_dy = dy
        Me.m_ihn = 0
        Me.m_ix0 = 0
        Me.m_iy0 = 0
        Me.m_id = 0
        Me.m_hnFilename = ""
    End Sub

    ''' <summary>
    ''' Same as the six-argument form, but also records ih as the IHN value.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ix As Integer, ByVal iy As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal ih As Integer)
        Me.m_x = x
        Me.m_y = y
        Me.m_ix = ix
        Me.m_iy = iy
        Me.m_dx = dx
        Me.m_dy = dy
        Me.m_ihn = ih
        Me.m_ix0 = 0
        Me.m_iy0 = 0
        Me.m_id = 0
        Me.m_hnFilename = ""
    End Sub

#End Region

    Public Property X() As Double
        Get
            Return m_x
        End Get
        Set(value As Double)
            m_x = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return m_y
        End Get
        Set(value As Double)
            m_y = value
        End Set
    End Property

    Public Property DX() As Integer
        Get
            Return m_dx
        End Get
        Set(value As Integer)
            m_dx = value
        End Set
    End Property

    Public Property DY() As Integer
        Get
            Return m_dy
        End Get
        Set(value As Integer)
            m_dy = value
        End Set
    End Property

    Public Property IX() As Integer
        Get
            Return m_ix
        End Get
        Set(value As Integer)
            m_ix = value
        End Set
    End Property

    Public Property IY() As Integer
        Get
            Return m_iy
        End Get
        Set(value As Integer)
            m_iy = value
        End Set
    End Property

    Public Property IHN() As Integer
        Get
            Return m_ihn
        End Get
        Set(value As Integer)
            m_ihn = value
        End Set
    End Property

    Public Property IX0() As Integer
        Get
            Return m_ix0
        End Get
        Set(value As Integer)
            m_ix0 = value
        End Set
    End Property

    Public Property IY0() As Integer
        Get
            Return m_iy0
        End Get
        Set(value As Integer)
            m_iy0 = value
        End Set
    End Property

    Public Property NodeID() As Integer
        Get
            Return m_id
        End Get
        Set(value As Integer)
            m_id = value
        End Set
    End Property


    Public Property HNFilename() As String
        Get
            Return m_hnFilename
        End Get
        Set(value As String)
            m_hnFilename = value
        End Set
    End Property

    Public Property IsOnANonReflectingBC() As Boolean
        Get
            Return m_onNonreflectingBC
        End Get
        Set(ByVal value As Boolean)
            m_onNonreflectingBC = value
        End Set
    End Property

    ''' <summary>
    ''' Adds coordinates component-wise into a fresh node; for (1, 2) + (3, 4) the result is (4, 6).
    ''' The grid indices, ID, IHN, file name and boundary flag of both operands are dropped, not
    ''' combined.
    ''' </summary>
    Public Shared Operator +(ByVal p1 As SeismicNode2d, ByVal p2 As SeismicNode2d) As SeismicNode2d
        Return New SeismicNode2d(p1.X + p2.X, p1.Y + p2.Y)
    End Operator

    Public Shared Operator -(ByVal p1 As SeismicNode2d, ByVal p2 As SeismicNode2d) As SeismicNode2d
        Return New SeismicNode2d(p1.X - p2.X, p1.Y - p2.Y)
    End Operator

    ''' <summary>
    ''' Only scalar-on-the-left is defined, so 2.0 * p compiles but p * 2.0 does not; 2.0 * (1.5,
    ''' -3) gives (3, -6).
    ''' </summary>
    Public Shared Operator *(ByVal a As Double, ByVal p As SeismicNode2d) As SeismicNode2d
        Return New SeismicNode2d(p.X * a, p.Y * a)
    End Operator

    ''' <summary>
    ''' Divides each coordinate by a; these are Double operations, so an a of zero gives infinities
    ''' or NaN rather than raising an exception.
    ''' </summary>
    Public Shared Operator /(ByVal p As SeismicNode2d, ByVal a As Double) As SeismicNode2d
        Return New SeismicNode2d(p.X / a, p.Y / a)
    End Operator

#Region "Output Methods"

    ''' <summary>
    ''' The ten column labels line up one-to-one with the values StringValue emits, and IXI and IYI
    ''' label the IX0 and IY0 columns. A field added to one method must be added to the other at the
    ''' same position.
    ''' </summary>
    Public Function StringTitle() As String
        Return "  NodeID,      X,      Y,     IX,     IY,      DX,      DY,     IXI,     IYI,     IHN"
    End Function

    ''' <summary>
    ''' Builds the row by concatenating CStr of each property in header order. CStr formats the
    ''' Double coordinates using the current culture's rules.
    ''' </summary>
    Public Function StringValue() As String
        Dim s As String
        s = CStr(Me.NodeID) + " ," + CStr(Me.X) + ", " + CStr(Me.Y) + ", " + CStr(Me.IX) + ", " + CStr(Me.IY) + ", " + CStr(Me.DX) + ", " + CStr(Me.DY) + ", " + CStr(Me.IX0) + ", " + CStr(Me.IY0) _
        + ", " + CStr(Me.IHN)
        Return s
    End Function

#End Region

End Class
End Namespace
