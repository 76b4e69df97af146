Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace SYMENIAEntities
<Serializable>
Public MustInherit Class LoadableEntity
    Inherits FilledEntity

    ' Data

    Private _fileType As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT
    ''' <summary>
    ''' File format.
    ''' </summary>
    Public Property FileType As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return _fileType
        End Get
        Set(value As GeometryNode.GEOMETRY_FILE_TYPE)
            If _fileType <> value Then
                _fileType = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _fileFormat As FILE_FORMAT = FILE_FORMAT.VALID_SUPPORTED
    ''' <summary>
    ''' Level of CAD versions format support.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property FileFormat As FILE_FORMAT
        Get
            Return _fileFormat
        End Get
    End Property

    Private _fileName As String = Nothing
    ''' <summary>
    ''' Name of the file containing CAD data.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as "", so switching between Nothing and "" does
            ' not mark the entity as needing saving.
            If _fileName <> value Then
                _fileName = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _layerName As String = Nothing
    ''' <summary>
    ''' Name of CAD layer containing geometry data.
    ''' </summary>
    Public Property LayerName As String
        Get
            Return _layerName
        End Get
        Set(value As String)
            If _layerName <> value Then
                _layerName = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _layerTag As String = Nothing
    ''' <summary>
    '''  Tag of CAD layer containing geometry data.
    ''' </summary>
    Public Property LayerTag As String
        Get
            Return _layerTag
        End Get
        Set(value As String)
            If _layerTag <> value Then
                _layerTag = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _fileIterationNumber As Integer = 0
    ''' <summary>
    ''' If CAD file contains more than one geometry node.
    ''' </summary>
    Public Property FileIterationNumber As Integer
        Get
            Return _fileIterationNumber
        End Get
        Set(value As Integer)
            ' Unlike the other setters, this one marks for saving even when the value is
            ' unchanged.
            _fileIterationNumber = value
            MarkAsNeedingSaving()
        End Set
    End Property

    ' Functionality

    ''' <summary>
    ''' Mesh valid, no need to rebuild.
    ''' </summary>
    <XmlIgnore>
    Public Overridable ReadOnly Property CacheValid As Boolean
        Get
            ' The base reports the cache as invalid, so callers rebuild unless a subclass
            ' overrides this.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Necessary data loaded?
    ''' </summary>
    <XmlIgnore>
    Public Overridable ReadOnly Property DataValid As Boolean
        Get
            ' The base reports the data as not loaded, so callers reload unless a subclass
            ' overrides this.
            Return False
        End Get
    End Property

    ' Construction

    Public Sub New()
    End Sub

    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)
    End Sub

    Public Sub New(key As Integer, name As String, fileName As String, fileType As GeometryNode.GEOMETRY_FILE_TYPE, layerName As String, layerTag As String, iterationNumber As Integer)
        MyBase.New(key, name)
        ' Backing fields are set directly so that construction does not mark the entity as needing
        ' saving.
        _fileName = fileName
        _fileType = fileType
        _layerName = layerName
        _layerTag = layerTag
        _fileIterationNumber = iterationNumber
    End Sub

    Public Overrides Sub Validate()
        ' This splits a combined "name-tag" once, e.g. "Walls-3" -> name "Walls", tag "3". It only
        ' runs while the tag is Nothing. A name without a hyphen is left as it is, with no tag.
        If _layerName <> "" AndAlso _layerTag Is Nothing AndAlso _layerName.Contains("-") Then
            Dim index As Integer = _layerName.IndexOf("-")
            _layerTag = _layerName.Substring(index + 1)
            _layerName = _layerName.Substring(0, index)
        End If
        MyBase.Validate()
    End Sub

    ' Methods

    Public Overrides Sub MemberCopy(entity As EntityBase)
        ' Copying onto itself is skipped. A source that is not a LoadableEntity makes CType throw.
        If Not Object.ReferenceEquals(Me, entity) Then
            MyBase.MemberCopy(entity)
            Dim copyFrom As LoadableEntity = CType(entity, LoadableEntity)
            _fileType = copyFrom._fileType
            ' The read-only format level is carried over, since nothing else here sets it.
            _fileFormat = copyFrom._fileFormat
            _fileName = copyFrom._fileName
            _layerName = copyFrom._layerName
            _layerTag = copyFrom._layerTag
            _fileIterationNumber = copyFrom._fileIterationNumber
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub
End Class
End Namespace
