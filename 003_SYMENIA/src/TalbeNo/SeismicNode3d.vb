' Holds one node of a three-dimensional seismic grid, extending the two-dimensional layout with a
' Z coordinate, Z index, Z offset and Z base index, plus a region index and a surface index
' string. The constructors fill coordinates, then indices and offsets, then IHN, and leave other
' fields at zero, empty or Nothing. The operators build new nodes from coordinates alone.
' StringTitle and StringValue give a header and a comma-separated row in the same sixteen-column
' order.
Namespace TalbeNo
<Serializable()> Public Class SeismicNode3d

    Private m_x As Double
    Private m_y As Double
    Private m_z As Double

    Private m_ix As Integer
    Private m_iy As Integer
    Private m_iz As Integer
    Private m_dx As Integer
    Private m_dy As Integer
    Private m_dz As Integer


    Private m_ix0 As Integer
    Private m_iy0 As Integer
    Private m_iz0 As Integer
    Private m_id As Integer
    Private m_ihn As Integer
    Private m_hnFilename As String
    Private m_onNonreflectingBC As Boolean = False

    ''' <summary>
    ''' No constructor sets RegIndex or SurfaceIndex, so they stay 0 and Nothing until their setters
    ''' run; SurfaceIndex holds text rather than a number.
    ''' </summary>
    Private m_regIndex As Integer
    Private m_surfaceIndex As String

#Region "Constructor Methods"

    ''' <summary>
    ''' Z, Iz and Dz are assigned through their properties, whose setters store straight into m_z,
    ''' m_iz and m_dz, so the effect equals assigning the fields. m_ix0, m_iy0, m_iz0 and m_id keep
    ''' their Integer default of zero.
    ''' </summary>
    Public Sub New()
        Me.m_x = 0.0
        Me.m_y = 0.0
        Me.Z = 0.0
        Me.m_ix = 0
        Me.m_iy = 0
        Me.Iz = 0
        Me.m_dx = 0
        Me.m_dy = 0
        Me.Dz = 0
        Me.m_ihn = 0
        Me.m_hnFilename = ""
    End Sub

    ''' <summary>
    ''' Sets only the coordinates. Iz, Dz and Iz0 are not assigned but hold zero by default, so
    ''' nodes derived by the operators carry no grid data.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.m_x = x
        Me.m_y = y
        Me.Z = z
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

    ''' <summary>
    ''' Takes index and offset triples in x, y, z order; IX0, IY0, Iz0, the ID and IHN all end at
    ''' zero.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal ix As Integer, ByVal iy As Integer, ByVal iz As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dz As Integer)
        Me.m_x = x
        Me.m_y = y
        Me.Z = z
        Me.m_ix = ix
        Me.m_iy = iy
        Me.Iz = iz
        Me.m_dx = dx
        Me.m_dy = dy
        Me.Dz = dz
        Me.m_ihn = 0
        Me.m_ix0 = 0
        Me.m_iy0 = 0
        Me.m_id = 0
        Me.m_hnFilename = ""
    End Sub

    ''' <summary>
    ''' Adds ih as IHN to the nine-argument form.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal ix As Integer, ByVal iy As Integer, ByVal iz As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dz As Integer, ByVal ih As Integer)
        Me.m_x = x
        Me.m_y = y
        Me.Z = z
        Me.m_ix = ix
        Me.m_iy = iy
        Me.Iz = iz
        Me.m_dx = dx
        Me.m_dy = dy
        Me.Dz = dz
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

    Public Property Z() As Double
        Get
            Return m_z
        End Get
        Set(ByVal value As Double)
            m_z = value
        End Set
    End Property

    Public Property Iz() As Integer
        Get
            Return m_iz
        End Get
        Set(ByVal value As Integer)
            m_iz = value
        End Set
    End Property

    Public Property Dz() As Integer
        Get
            Return m_dz
        End Get
        Set(ByVal value As Integer)
            m_dz = value
        End Set
    End Property

    ''' <summary>
    ''' Base Z index, written under the IZI column; no constructor assigns it, so it remains zero
    ''' until this setter is used.
    ''' </summary>
    Public Property Iz0() As Integer
        Get
            Return m_iz0
        End Get
        Set(ByVal value As Integer)
            m_iz0 = value
        End Set
    End Property

    Public Property RegIndex() As Integer
        Get
            Return m_regIndex
        End Get
        Set(value As Integer)
            m_regIndex = value
        End Set
    End Property

    Public Property SurfaceIndex() As String
        Get
            Return Me.m_surfaceIndex
        End Get
        Set(ByVal value As String)
            Me.m_surfaceIndex = value
        End Set
    End Property


    ''' <summary>
    ''' Sums coordinates per axis, so (1, 2, 3) + (4, 5, 6) gives (5, 7, 9). All indices, IDs,
    ''' region, surface and flag data are left at the defaults of the three-coordinate constructor.
    ''' </summary>
    Public Shared Operator +(ByVal p1 As SeismicNode3d, ByVal p2 As SeismicNode3d) As SeismicNode3d
        Return New SeismicNode3d(p1.X + p2.X, p1.Y + p2.Y, p1.Z + p2.Z)
    End Operator

    ''' <summary>
    ''' Subtraction follows the same rule, so p - q is the vector from q to p; for example, (4, 5,
    ''' 6) - (1, 2, 3) gives (3, 3, 3).
    ''' </summary>
    Public Shared Operator -(ByVal p1 As SeismicNode3d, ByVal p2 As SeismicNode3d) As SeismicNode3d
        Return New SeismicNode3d(p1.X - p2.X, p1.Y - p2.Y, p1.Z - p2.Z)
    End Operator

    ''' <summary>
    ''' The scalar must be on the left, and only the coordinates are scaled.
    ''' </summary>
    Public Shared Operator *(ByVal a As Double, ByVal p As SeismicNode3d) As SeismicNode3d
        Return New SeismicNode3d(p.X * a, p.Y * a, p.Z * a)
    End Operator

    ''' <summary>
    ''' A zero divisor gives infinities or NaN on each axis, following Double arithmetic.
    ''' </summary>
    Public Shared Operator /(ByVal p As SeismicNode3d, ByVal a As Double) As SeismicNode3d
        Return New SeismicNode3d(p.X / a, p.Y / a, p.Z / a)
    End Operator

#Region "Output Methods"

    ''' <summary>
    ''' StringValue follows the order of these sixteen labels exactly. IXI, IYI and IZI head the
    ''' IX0, IY0 and Iz0 values, and REG and SURF head the region and surface indices.
    ''' </summary>
    Public Function StringTitle() As String
        Return "  NodeID,      X,      Y,      Z,     IX,     IY,     IZ,      DX,      DY,      DZ,     IXI,     IYI,     IZI,     IHN,     REG,     SURF"
    End Function

    ''' <summary>
    ''' Concatenates CStr of each member in header order and appends SurfaceIndex as it is, since it
    ''' is already a string. For a node whose SurfaceIndex was never set, nothing follows the last
    ''' separator.
    ''' </summary>
    Public Function StringValue() As String
        Dim s As String
        s = CStr(Me.NodeID) + " ," + CStr(Me.X) + ", " + CStr(Me.Y) + ", " + CStr(Me.Z) + ", " + CStr(Me.IX) + ", " + CStr(Me.IY) + ", " + CStr(Me.Iz) + ", " + CStr(Me.DX) + ", " + CStr(Me.DY) + ", " + CStr(Me.Dz) + ", " + CStr(Me.IX0) + ", " + CStr(Me.IY0) _
        + ", " + CStr(Me.Iz0) + ", " + CStr(Me.IHN) + ", " + CStr(Me.RegIndex) + ", " + Me.SurfaceIndex
        Return s
    End Function

#End Region

End Class
End Namespace
