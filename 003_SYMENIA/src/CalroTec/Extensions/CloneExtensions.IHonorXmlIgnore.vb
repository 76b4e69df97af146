Namespace CalroTec.Extensions

Partial Public Module CloneExtensions
    ''' <summary>
    ''' Marks a class whose XmlIgnore fields DeepClone leaves shared with the original instead of
    ''' copying them (see the check in the field loop of CloneExtensions).
    ''' </summary>
    Public Interface IHonorXmlIgnore
    End Interface
End Module

End Namespace
