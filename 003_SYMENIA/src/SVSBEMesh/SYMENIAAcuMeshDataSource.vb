' Holds the per-deck back-end state for a model: an optional mesh data source, an optional slope
' back-end data source, artwork, a custom view template, display settings and run-time values.
' Validation and special-template checks are passed on to whichever of the two back ends is set.
' Disposing releases both back ends. The class is marked serializable, and CurrentState carries
' XML array and item names.
Imports SYMENIA.View
Imports SYMENIA.Model
Imports SYMENIA.SVSCAD
Imports SYMENIA.SYMENIAArtWork
Imports SYMENIA.SVSFEModels

Namespace SVSBEMesh

    <Serializable()>
    Public Class SYMENIAAcuMeshDataSource
        Implements IDisposable

        Private _svBEMeshDataSource As SVSBEMeshDataSource
        Private _svBESlopeDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource
        ''' <summary>
        ''' ArtWorks starts with its own new instance, while the other three backing fields start as
        ''' Nothing, so callers must null-check those.
        ''' </summary>
        Private _svArtWorkSource As SYMENIAArtWorkSource = New SYMENIAArtWorkSource()
        Private _customViewTemplate As LanroRenTemplate = Nothing

        'Current macro layer tracking
        Public MacroLayerInfo As CADMacroLayers
        Public CurrentMacroLayerName As CADMacroLayers.MACRO_LAYER_TYPE = CADMacroLayers.MACRO_LAYER_TYPE.NONE
        Public Sub ResetTheState()
            ' Restores the same fifteen-entry array that CurrentState is initialised with: the
            ' first entry -1 and the remaining fourteen 1.
            CurrentState = New Integer() {-1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}
        End Sub


        <Xml.Serialization.XmlArray("Current_States_List")>
        <Xml.Serialization.XmlArrayItem("Current_State")>
        Public CurrentState As Integer() = New Integer() {-1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}

        'used to track the slopeBackEnd used in this acuprosolve deck
        Public SlopeBackEnd As Boolean = False

        Public TopSurfaceDisplayMode As SYMENIAFrontEndModelSource.TopSurfaceDisplayModes = SYMENIAFrontEndModelSource.TopSurfaceDisplayModes.Fos

        ''' <summary>
        ''' The Decimal literal 255D is converted to the Integer 255.
        ''' </summary>
        Public Alpha As Integer = 255D

        ''' <summary>
        ''' Starts at -1 rather than 0 until a run time is assigned.
        ''' </summary>
        Public EvneRaTotalRunTime As Double = -1D
        Public GPDateExecuted As Date

        Public Property svBEMeshDataSource As SVSBEMeshDataSource
            Get
                Return _svBEMeshDataSource
            End Get
            Set(value As SVSBEMeshDataSource)
                _svBEMeshDataSource = value
            End Set
        End Property

        Public Property svBESlopeDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource
            Get
                Return _svBESlopeDataSource
            End Get
            Set(value As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource)
                _svBESlopeDataSource = value
            End Set
        End Property

        Public Property ArtWorks As SYMENIAArtWorkSource
            Get
                Return _svArtWorkSource
            End Get
            Set(value As SYMENIAArtWorkSource)
                _svArtWorkSource = value
            End Set
        End Property

        Public Property CustomViewTemplate As LanroRenTemplate
            Get
                Return _customViewTemplate
            End Get
            Set(value As LanroRenTemplate)
                _customViewTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' Both back ends validate against the same model when present. A back end that is Nothing
        ''' is skipped, so with neither set the call does nothing.
        ''' </summary>
        Public Sub SYMENIAValidate(objSYMENIAModel As LanroRenModel)

            If _svBEMeshDataSource IsNot Nothing Then
                _svBEMeshDataSource.SYMENIAValidate(objSYMENIAModel)
            End If

            If _svBESlopeDataSource IsNot Nothing Then
                _svBESlopeDataSource.SYMENIAValidate(objSYMENIAModel)
            End If

        End Sub

        ''' <summary>
        ''' The mesh source is asked first. The slope source is asked only when the mesh source is
        ''' Nothing or returns False. The result is False when both are Nothing or both decline.
        ''' </summary>
        Public Function IsSpecialBackEndTemplate(tb As TemplateBase) As Boolean

            If (_svBEMeshDataSource IsNot Nothing) AndAlso _svBEMeshDataSource.IsSpecialBackEndTemplate(tb) Then
                Return True
            Else
                If (_svBESlopeDataSource IsNot Nothing) AndAlso _svBESlopeDataSource.IsSpecialBackEndTemplate(tb) Then
                    Return True
                Else
                    Return False
                End If
            End If

        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag is set after the first pass, so a repeated Dispose call does not dispose
            ' the back ends again. ArtWorks and CustomViewTemplate are not disposed here.
            If Not Me.disposedValue Then
                If disposing Then
                    If _svBEMeshDataSource IsNot Nothing Then _svBEMeshDataSource.Dispose()
                    If _svBESlopeDataSource IsNot Nothing Then _svBESlopeDataSource.Dispose()
                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region
    End Class

End Namespace
