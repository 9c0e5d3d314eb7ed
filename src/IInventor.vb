' Contract for creators that receive a ParameterForCreate by reference and may change it.
Imports ATVBEXStructure
Public Interface IInventor
    Sub Create(ByRef param As ParameterForCreate)
End Interface
