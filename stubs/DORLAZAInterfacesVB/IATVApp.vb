' Stand-in for the host program's interfaces (DORLAZAInterfacesVB), written from how EvreRix calls
' them. The host implements these and hands its IATVApp to CApplication.SetApp; nothing here does.

''' <summary>
''' The host application as EvreRix sees it.
''' </summary>
Public Interface IATVApp
    ''' <summary>
    ''' The host's name. CApplication keeps it in AppName; "Tasc" selects the tubesheet unit rule.
    ''' </summary>
    ReadOnly Property Name As String
    ''' <summary>
    ''' A named object of the host; "BEXStructure" holds the exchanger.
    ''' </summary>
    ReadOnly Property Objects(ByVal name As String) As IATVObject
End Interface

''' <summary>
''' One object that the host hands out through IATVApp.Objects.
''' </summary>
Public Interface IATVObject
    ReadOnly Property Value As Object
End Interface
