Namespace Common
    ''' <summary>
    ''' The project that PageFrame prints in its heading (PrNr, Adr(0) to Adr(2)) and footer
    ''' (Adr(3), Adr(4)).
    ''' </summary>
    Public Interface IStructureProject
        ReadOnly Property PrNr() As String
        ReadOnly Property Adr() As String()
    End Interface
End Namespace
