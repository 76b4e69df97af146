' Loads borehole lithology intervals from a CSV file into a list of records holding a hole ID, a
' from and to depth and a lithology name. Read supplies a default column layout when none is
' configured, lets GenericCsv parse the file and replaces the list with its rows. ImportComplete
' is raised on every exit from Read, and _notSaved stays set until MarkAsSaved clears it.
Option Strict On
Option Explicit On

Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Collections

Namespace CalroTec.Importers
<Serializable> Public Class ImportBoreholeLithologyCSVFile
    Dim _notSaved As Boolean = True

    ' attributes
    Dim _abort As Boolean = False
    Dim _format As New CsvImportConfig
    Dim _lithologies As New List(Of BoreholeLithology)

    ''' <summary>
    ''' Another thread may set this while Read runs, and the memory barriers stop the write and the
    ''' read from being reordered. Read resets it to False first, so setting it before the call has
    ''' no effect.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Dim result = _abort
            Threading.Thread.MemoryBarrier()
            Return result
        End Get
        Set(ByVal Value As Boolean)
            Threading.Thread.MemoryBarrier()
            _abort = Value
        End Set
    End Property
    Public Property Format() As CsvImportConfig
        Get
            Return _format
        End Get
        Set(Value As CsvImportConfig)
            _format = Value
            _notSaved = True
        End Set
    End Property
    Public Property Lithologies As List(Of BoreholeLithology)
        Get
            Return _lithologies
        End Get
        Set(value As List(Of BoreholeLithology))
            _lithologies = value
            _notSaved = True
        End Set
    End Property

    Public Function NeedsSaving() As Boolean
        Return _notSaved
    End Function
    Protected Sub MarkAsSaved()
        _notSaved = False
    End Sub
    ''' <summary>
    ''' The source must be this type or CType throws. Each record is rebuilt as a new
    ''' BoreholeLithology, so the two lists never share record objects.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)
        With CType(obj, ImportBoreholeLithologyCSVFile)
            _abort = ._abort
            _format = ._format
            _lithologies.Clear()
            For Each pos In ._lithologies
                Dim itm = New BoreholeLithology
                itm.HoleID = pos.HoleID
                itm.PosFrom = pos.PosFrom
                itm.PosTo = pos.PosTo
                itm.Lithology = pos.Lithology
                _lithologies.Add(itm)
            Next
        End With
    End Sub
    Public Sub Validate()
    End Sub

    Public Event ImportProgress(percent As Integer)
    Public Event ImportComplete(success As Boolean)
    Public Sub Read(filename As String)
        Dim completed As Boolean = False
        Try
            Abort = False
            ' The defaults are HoleID, FROM, TO, Lithology with one header row skipped. They are
            ' written into _format, so later reads reuse them.
            If _format.Columns Is Nothing OrElse _format.Columns.Count = 0 Then
                _format.Columns = New List(Of String)
                _format.Columns.Add("HoleID")
                _format.Columns.Add("FROM")
                _format.Columns.Add("TO")
                _format.Columns.Add("Lithology")
                _format.SkipFirstRows = 1
            End If


            RaiseEvent ImportProgress(0)
            Dim csv = New GenericCsv(Of BoreholeLithology)(filename, _format)
            _lithologies.Clear()
            _lithologies.AddRange(csv.Data)
            _notSaved = True

            If Abort Then
            End If
            Validate()
            completed = True
        Finally
            ' This is raised even when reading throws, then with False.
            RaiseEvent ImportComplete(completed AndAlso Not Abort)
        End Try
    End Sub

    ''' <summary>
    ''' The first CsvImportField argument of each field matches a name in Read's default column
    ''' list.
    ''' </summary>
    Public Class BoreholeLithology
        <CsvImportField("HoleID", FriendlyName:="Hole ID", Description:="Unique Borehole identifier")> Public HoleID As String
        <CsvImportField("FROM", FriendlyName:="From", Description:="Lithology Start")> Public PosFrom As Double
        <CsvImportField("TO", FriendlyName:="To", Description:="Lithology End")> Public PosTo As Double
        <CsvImportField("Lithology", FriendlyName:="Lithology", Description:="Lithology Name Definition")> Public Lithology As String
    End Class
End Class
End Namespace
