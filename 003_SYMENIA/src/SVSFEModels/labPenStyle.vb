Namespace SVSFEModels
    ''' <summary>
    ''' Grid pen styles stored as integers in the graph list (aa_Graph) and handed on through
    ''' SYMENIAGraphSource. Only the styles the graph list uses.
    ''' </summary>
    Public Enum labPenStyle As Integer
        None = 0
        Dash = 1
    End Enum
End Namespace
