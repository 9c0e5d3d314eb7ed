''' <summary>
''' Each shared method returns a new instance of one creator class, typed only as IInventor. Callers
''' therefore depend only on Create(ParameterForCreate): CreateFlangeSet uses GetBodyFlange2 and
''' CreateNozzleSet uses GetNozzle2. Because every call builds a new object, per-instance state is
''' never carried from one part to the next. This state includes CTubesheet2's document fields and
''' its Static disc counter, whose names therefore restart at 1 for each new instance.
''' </summary>
Public Class Factory
    Public Shared Function GetHeadAsm() As IInventor
        Return New CHeadAsm
    End Function
    Public Shared Function GetHeadCover() As IInventor
        Return New CHeadCover
    End Function
    Public Shared Function GetShellCylinder() As IInventor
        Return New CShellCylinder
    End Function
    Public Shared Function GetShellAsm() As IInventor
        Return New CShellAsm
    End Function
    Public Shared Function GetBundleAsm() As IInventor
        Return New CBundleAsm
    End Function

    Public Shared Function GetBoltsAndNuts() As IInventor
        Return New CBoltsAndNuts
    End Function

    Public Shared Function GetBodyFlange2() As IInventor
        Return New CBodyFlange2
    End Function

    Public Shared Function GetCylinder() As IInventor
        Return New CCylinder
    End Function

    Public Shared Function GetNozzle2() As IInventor
        Return New CNozzle2
    End Function

    Public Shared Function GetBodyFlange() As IInventor
        Return New CBodyFlange
    End Function

    Public Shared Function GetSaddle2() As IInventor
        Return New CSaddle2
    End Function

    Public Shared Function GetExpj() As IInventor
        Return New CExpj
    End Function
    Public Shared Function GetHoleOnCylinder() As IInventor
        Return New CHoleOnCylinder
    End Function
    Public Shared Function GetTubesheet2() As IInventor
        Return New CTubesheet2
    End Function
    Public Shared Function GetTubes() As IInventor
        Return New CTubes
    End Function
    Public Shared Function GetBaffles2() As IInventor
        Return New CBaffles2
    End Function
End Class
