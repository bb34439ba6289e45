''' <summary>
''' The project that PageFrame.Draw writes into its header and footer. The library's caller
''' implements it.
''' </summary>
Public Interface IStructureProject
    ''' <summary>Description lines 0 to 2 of the project.</summary>
    Default ReadOnly Property Project(ByVal Index As Integer) As String
    ''' <summary>The project number.</summary>
    ReadOnly Property PrNr() As String
    ''' <summary>Address lines 0 and 1.</summary>
    ReadOnly Property Adr(ByVal Index As Integer) As String
End Interface
