''' <summary>
''' Each Get function returns a new builder instance on every call, so no build state is shared
''' between calls. Callers use the builder only through IInventor.Create.
''' </summary>
Public Class Factory
    Public Shared Function GetHeadAsm() As IInventor
        Dim inv As IInventor = New CHeadAsm
        Return inv
    End Function
    Public Shared Function GetHeadCover() As IInventor
        Dim inv As IInventor = New CHeadCover
        Return inv
    End Function
    Public Shared Function GetShellCylinder() As IInventor
        Dim inv As IInventor = New CShellCylinder
        Return inv
    End Function
    Public Shared Function GetShellAsm() As IInventor
        Dim inv As IInventor = New CShellAsm
        Return inv
    End Function
    Public Shared Function GetBundleAsm() As IInventor
        Dim inv As IInventor = New CBundleAsm
        Return inv
    End Function

    Public Shared Function GetBoltsAndNuts() As IInventor
        Dim inv As IInventor = New CBoltsAndNuts
        Return inv
    End Function

    Public Shared Function GetBodyFlange2() As IInventor
        Dim inv As IInventor = New CBodyFlange2
        Return inv
    End Function

    Public Shared Function GetCylinder() As IInventor
        Dim inv As IInventor = New CCylinder
        Return inv
    End Function

    Public Shared Function GetNozzle2() As IInventor
        Dim inv As IInventor = New CNozzle2
        Return inv
    End Function

    Public Shared Function GetBodyFlange() As IInventor
        Dim inv As IInventor = New CBodyFlange
        Return inv
    End Function

    Public Shared Function GetSaddle2() As IInventor
        Dim inv As IInventor = New CSaddle2
        Return inv
    End Function

    Public Shared Function GetExpj() As IInventor
        Dim inv As IInventor = New CExpj
        Return inv
    End Function
    Public Shared Function GetHoleOnCylinder() As IInventor
        Dim inv As IInventor = New CHoleOnCylinder
        Return inv
    End Function
    ''' <summary>
    ''' The tubesheet builder keeps per-build state in its fields and in a Static disc counter,
    ''' which is why each call needs a fresh instance.
    ''' </summary>
    Public Shared Function GetTubesheet2() As IInventor
        Dim inv As IInventor = New CTubesheet2
        Return inv
    End Function
    Public Shared Function GetTubes() As IInventor
        Dim inv As IInventor = New CTubes
        Return inv
    End Function
    Public Shared Function GetBaffles2() As IInventor
        Dim inv As IInventor = New CBaffles2
        Return inv
    End Function
End Class
