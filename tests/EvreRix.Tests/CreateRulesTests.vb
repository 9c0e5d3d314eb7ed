''' <summary>
''' The rules that Create rests on: the part list an assembly is built from, the shell and tubesheet
''' length that places the rear parts, nozzle offsets on heads, and the tube count.
''' </summary>
Public Class CreateRulesTests
    <Fact>
    Public Sub PartInfosKeepOrderAndMatchKeys()
        Dim parts As New CPartInfos
        parts.Add("a.ipt", "A", 1.5, 2.5, 180, 0, "", "x")
        parts.Add("b.ipt", "B", 3, 0, 0, 0, "", "y")
        parts.Add("c.ipt", "C", 4, 0, 0, 0, "", "x")
        Assert.Equal(3, parts.Count)
        Assert.Equal({"a.ipt", "b.ipt", "c.ipt"}, parts.Cast(Of CPartInfo).Select(Function(p) p.PartFilename))
        Assert.Equal(1.5, parts(0).XOff)
        Assert.Equal(2.5, parts(0).YOff)
        Assert.Equal(180.0, parts(0).Rotation)
        ' A repeated key gives its last part; an unknown key gives none.
        Assert.Equal("c.ipt", parts("x").PartFilename)
        Assert.Null(parts("z"))

        ' A position removes that part and its own key, even where the key repeats.
        parts.Remove(2)
        Assert.Equal("a.ipt", parts("x").PartFilename)
        parts.Add("c.ipt", "C", 4, 0, 0, 0, "", "x")

        ' A key removes every part that has it.
        parts.Remove("x")
        Assert.Equal(1, parts.Count)
        Assert.Equal("b.ipt", parts(0).PartFilename)
        Assert.Equal("b.ipt", parts("y").PartFilename)
    End Sub

    Private Shared Sub SetUpExchanger(ByVal rear As eREARHEADTYPE)
        DataType.gExchanger = New tagExchanger
        DataType.gExchanger.Initialize()
        With DataType.gExchanger
            .FrontHeadType = eFRONTHEADTYPE.TEMA_A_FRONT
            .RearHeadType = rear
            .Shell.Cylinder.length = 300
            .Shell.FrontFlange.ExtendedLength = 0.5
            .Shell.RearFlange.ExtendedLength = 0.5
            .ShellCover.CoverFlange.recessDepth = 0.1
            .ShellCover.Cover.recessGaskOD.tks = 0.05
            .FrontTS.tks = 5
            .FrontTS.recessGaskID(0).tks = 0.1
            .FrontTS.recessGaskID(1).tks = 0.3
            .RearTS.tks = 4
            .RearTS.recessGaskID(0).tks = 0.2
            .RearTS.recessGaskID(1).tks = 0.2
            .Tubes.length = 310
            .Tubes.Dist = -0.3
        End With
    End Sub

    <Fact>
    Public Sub ShellAndTubesheetLengthFollowsTheHeadTypes()
        Dim app As New CApplication
        For Each rear As eREARHEADTYPE In {eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR}
            SetUpExchanger(rear)
            ' Shell cylinder and both tubesheets, less their recesses: 300 + 5 - 0.3 + 4 - 0.2.
            Assert.Equal(308.5, app.GetShellAndTSLength(), 9)
            ' With tube rows the tubes decide: 310 less two projections of 0.3, less 0.1 and 0.2.
            DataType.gExchanger.Tubes.Loc.Add(New tagPOINT2D)
            Assert.Equal(309.1, app.GetShellAndTSLength(), 9)
        Next

        ' Other rear heads run over the flanges and the shell cover, and ignore the tubes:
        ' 0.5 - 0.3 + 300 + 0.5 - 0.1 - 0.05 for the shell, then + 5 - 0.3.
        SetUpExchanger(eREARHEADTYPE.TEMA_S_REAR)
        DataType.gExchanger.Tubes.Loc.Add(New tagPOINT2D)
        Assert.Equal(305.25, app.GetShellAndTSLength(), 9)
        ' An N front keeps the front tubesheet's recess.
        DataType.gExchanger.FrontHeadType = eFRONTHEADTYPE.TEMA_N_FRONT
        Assert.Equal(305.55, app.GetShellAndTSLength(), 9)
    End Sub

    <Fact>
    Public Sub NumberOfTubesSkipsEmptyRows()
        DataType.gExchanger = New tagExchanger
        DataType.gExchanger.Initialize()
        For Each n As Integer In {8, 0, -3, 10}
            DataType.gExchanger.Tubes.NumPerRow.Add(n)
        Next
        Assert.Equal(18, CreateModel.GetNumOfTubes())
    End Sub

    <Fact>
    Public Sub HeadNozzleOffsetAndAngleFromXYDistances()
        Dim builder As New CNozzle2
        Dim nozz As New tagNOZZLE With {.XdistOffHeadCenter = 30, .YDistOffHeadCenter = 40}
        Assert.Equal(50, builder.NozzleOffsetFromXYDistances(nozz), 9)
        ' atan(30 / 40) is 36.87 degrees; a positive Y turns it half a turn back.
        Assert.Equal(36.869897645844 - 180, builder.OffsetNozzleAngle(nozz), 9)
        nozz.YDistOffHeadCenter = -40
        Assert.Equal(-36.869897645844, builder.OffsetNozzleAngle(nozz), 9)
    End Sub
End Class
