' The host's part, and no more: it fills one small exchanger, hands it to EvreRix through its
' IATVApp and opens the dialog, as the heat-exchanger design program does. Lengths are millimetres.
Module Program
    <STAThread>
    Sub Main()
        Dim host As New Host(BuildExchanger())
        Dim app As New EvreRix.CApplication
        app.SetApp(host)
        app.Create("SA", AppDomain.CurrentDomain.BaseDirectory & "E101.BEX")
    End Sub

    ''' <summary>
    ''' An AEM exchanger: A front head, E shell, M rear head, 3000 long and 610 across.
    ''' </summary>
    Function BuildExchanger() As engExchanger
        Dim hex As New engExchanger
        hex.units_measure = 0
        With hex.Shell
            .mType = 1
            .OD = 610 : .Tks = 10
            .length = 3000 : .CylinderLength = 3000
            SetFlange(.front_flange)
            SetFlange(.rear_flange)
        End With
        SetHead(hex.front_head, 1)
        SetHead(hex.rear_head, 2)
        SetTubesheet(hex.front_TS)
        SetTubesheet(hex.rear_TS)

        With hex.tube_layout
            .num_tube_passes = 2
            .tube_proj_from_FTS = 3
            With .Bundle
                .numTubeRows = 4
                .TubeLength = 3106 : .TubeOD = 19 : .TubeTks = 2
                .TubeToTubeXDist = 25
                .TubeRowDir = 0
                Dim perRow() As Integer = {8, 10, 10, 8}
                For row As Integer = 0 To 3
                    .aTubesPerRow(row) = perRow(row)
                    .aTubeX(row) = 12.5
                    .aTubeY(row) = -37.5 + 25 * row
                Next
            End With
            .tierod.TieRodDia = 12
            .tierod.aTieRodX(0) = -200
            .tierod.aTieRodX(1) = 200
        End With

        hex.baffles.mType = 1
        hex.baffles.Orient = 1
        hex.baffles.aCut_Dist(0) = 150
        For i As Integer = 0 To 3
            ' Single-segmental baffles, cut alternately at the top (11) and the bottom (12).
            hex.aBaffle(i) = New engBaffle With {.Dist = 600 * (i + 1), .mType = If(i Mod 2 = 0, 11, 12), .Tks = 10}
        Next

        ' Zone 2 is the front head cylinder, zones 3 to 8 run on to the rear; the angle is in degrees.
        hex.aNozzle(0) = NewNozzle(2, 250, 0)
        hex.aNozzle(1) = NewNozzle(4, 400, 90)
        hex.aNozzle(2) = NewNozzle(4, 2600, 270)
        hex.aNozzle(3) = NewNozzle(8, 3350, 180)

        For i As Integer = 0 To 1
            ' Type 1 is a horizontal saddle with three gussets.
            hex.aSupport(i) = New engSupport With {.mType = 1, .Dist = 600 + 1800 * i, .Projection = 500,
                .base_width = 500, .base_depth = 150, .base_tks = 12, .num_legs = 3, .hole_dia = 24,
                .wear_tks = 8, .wear_width = 200}
        Next
        Return hex
    End Function

    Sub SetFlange(ByVal flange As engFlange)
        ' Type 7 is a ring flange.
        With flange
            .mType = 7
            .OD = 760 : .ID = 590 : .Tks = 60 : .length = 60
            .Bolts.bolt_circle = 710 : .Bolts.OD = 24 : .Bolts.hole_OD = 27 : .Bolts.num_bolt = 20
        End With
    End Sub

    Sub SetHead(ByVal head As engHead, ByVal type As Integer)
        With head
            .mType = type
            .OD = 610 : .Tks = 10 : .CylinderLength = 500
            SetFlange(.shell_flange)
            SetFlange(.cover_flange)
            ' Type 1 is a bolted flat cover.
            .Cover.mType = 1
            .Cover.OD = 760 : .Cover.Tks = 60
        End With
    End Sub

    Sub SetTubesheet(ByVal ts As engTubesheet)
        ts.aOD(0) = 760
        ts.aTks(0) = 50
    End Sub

    Function NewNozzle(ByVal zone As Integer, ByVal dist As Double, ByVal angle As Single) As engNozzle
        Return New engNozzle With {.Zone = zone, .Dist = dist, .Angle = angle, .OD = 168, .ID = 154,
            .projectionFromCenter = 500, .Projection = 200, .flange_OD = 285, .flange_tks = 24,
            .hub_OD = 190, .hub_length = 60}
    End Function
End Module

''' <summary>
''' The host's IATVApp: its "BEXStructure" object is the exchanger.
''' </summary>
Class Host
    Implements IATVApp

    Private ReadOnly mExchanger As engExchanger

    Sub New(ByVal exchanger As engExchanger)
        mExchanger = exchanger
    End Sub

    ReadOnly Property Name As String Implements IATVApp.Name
        Get
            Return "HostExample"
        End Get
    End Property

    ReadOnly Property Objects(ByVal name As String) As IATVObject Implements IATVApp.Objects
        Get
            If name = "BEXStructure" Then Return New HostObject With {.Item = mExchanger}
            Return Nothing
        End Get
    End Property
End Class

Class HostObject
    Implements IATVObject

    Public Item As Object

    ReadOnly Property Value As Object Implements IATVObject.Value
        Get
            Return Item
        End Get
    End Property
End Class
