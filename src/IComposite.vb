Namespace Common
    ''' <summary>
    ''' An element of a composite: List holds its children, and a Nothing List marks a leaf.
    ''' </summary>
    Public Interface IComposite(Of T)
        ReadOnly Property List() As List(Of T)
    End Interface
End Namespace
