' Holds one link from a model to an object in a parent model: the parent model GUID, the parent
' object GUID, a hash string for that object, the kind of link and an enable flag.
' LoadOneModelLink fills an instance from a database row with ParentGUID, ParentObjectGUID,
' ParentObjectHASH and LinkType columns. Clone builds a new instance and copies all five fields
' onto it through MemberCopy.
Namespace SVSFEModels
    <Serializable()>
    Public Class SYMENIAModelLink
        Implements ICloneable

        ''' <summary>
        ''' These integers are what the LinkType database column holds; LoadOneModelLink casts the
        ''' stored integer straight to this enum, so a number outside 0 to 5 is kept as an unnamed
        ''' enum value.
        ''' </summary>
        Public Enum LinkType As Integer
            NONE = 0
            MATERIAL = 1
            BOUNDARY_CONDITION = 2
            GEOMETRY = 3
            SUPPORT = 4
            IC_REFERENCE = 5
        End Enum

        Private _ParentModelGUID As Guid
        Private _ParentObjectGUID As Guid
        Private _LinkType As LinkType = LinkType.NONE
        ''' <summary>
        ''' New links start disabled, and LoadOneModelLink never assigns Enable, so a loaded link
        ''' keeps the Enable value it already had.
        ''' </summary>
        Private _Enable As Boolean = False
        Private _ParentObjectHASH As String

        Public Property ParentModelGUID As Guid
            Get
                Return _ParentModelGUID
            End Get
            Set(value As Guid)
                _ParentModelGUID = value
            End Set
        End Property
        Public Property ParentObjectGUID As Guid
            Get
                Return _ParentObjectGUID
            End Get
            Set(value As Guid)
                _ParentObjectGUID = value
            End Set
        End Property
        Public Property ModelLinkType As LinkType
            Get
                Return _LinkType
            End Get
            Set(value As LinkType)
                _LinkType = value
            End Set
        End Property
        Public Property Enable As Boolean
            Get
                Return _Enable
            End Get
            Set(value As Boolean)
                _Enable = value
            End Set
        End Property
        Public Property ParentObjectHASH As String
            Get
                Return _ParentObjectHASH
            End Get
            Set(value As String)
                _ParentObjectHASH = value
            End Set
        End Property

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim newLink As New SYMENIAModelLink()
            newLink.MemberCopy(Me)
            Return newLink
        End Function
        ''' <summary>
        ''' The argument is cast with CType, so passing anything other than a SYMENIAModelLink
        ''' throws InvalidCastException.
        ''' </summary>
        Private Sub MemberCopy(obj As Object)
            Dim source As SYMENIAModelLink = CType(obj, SYMENIAModelLink)
            _ParentModelGUID = source.ParentModelGUID
            _ParentObjectGUID = source.ParentObjectGUID
            ModelLinkType = source.ModelLinkType
            _Enable = source.Enable
            ParentObjectHASH = source.ParentObjectHASH
        End Sub

        ''' <summary>
        ''' Returns False for a missing row or any exception. Assignments made before the failure
        ''' stay in place: a malformed ParentObjectGUID throws after ParentModelGUID has already
        ''' been updated.
        ''' </summary>
        Public Function LoadOneModelLink(oneRow As DataRow) As Boolean
            Try
                If oneRow Is Nothing Then
                    Return False
                End If

                ' A DBNull column converts to an empty string, so a null GUID column becomes
                ' Guid.Empty and New Guid is never given it.
                If String.IsNullOrEmpty(oneRow("ParentGUID").ToString()) Then
                    ParentModelGUID = Guid.Empty
                Else
                    ParentModelGUID = New Guid(oneRow("ParentGUID").ToString())
                End If

                If String.IsNullOrEmpty(oneRow("ParentObjectGUID").ToString()) Then
                    ParentObjectGUID = Guid.Empty
                Else
                    ParentObjectGUID = New Guid(oneRow("ParentObjectGUID").ToString())
                End If

                ParentObjectHASH = oneRow("ParentObjectHASH").ToString()
                ModelLinkType = CType(SYMENIA.RenleLor5.DBController.convertDBInteger(oneRow("LinkType")), LinkType)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
