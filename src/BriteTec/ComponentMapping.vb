Namespace BriteTec

    ''' <summary>
    ''' What a mapping function returns for a partner's article code: either DoNotMap (the code is
    ''' the component's own ID) or the ID of the component the code stands for.
    ''' </summary>
    Public Class ComponentMapping

        ''' <summary>True when the partner's code is used as the component ID, as it is.</summary>
        Public Property DoNotMap As Boolean

        ''' <summary>The mapped component ID; read only when DoNotMap is False.</summary>
        Public Property ComponentID As String

    End Class

End Namespace
