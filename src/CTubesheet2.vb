' Builds a tube sheet as an Inventor part. Create copies its inputs into fields, opens a new part
' document and shapes the body from stacked disc extrusions. It then cuts tube holes row by row,
' tie-rod holes and bolt holes, saves the document and drops its references. CreateSheet must run
' first because it sets mExtLen, the total thickness that every later hole cut uses as its depth.
' Tube and tie-rod layouts come from the shared DataType.gExchanger rather than from the
' parameter.
Imports ATVBEXStructure
Imports DORLAZAInterfaces
Imports Inventor
Friend Class CTubesheet2
    Implements IInventor

    Private mInvApp As Inventor.Application
    Private mInvDoc As PartDocument
    Private mPlaneYZ As WorkPlane
    ''' <summary>
    ''' Tube total and running count, used only for progress messages.
    ''' </summary>
    Private mTubes As Integer
    Private mCount As Integer
    ''' <summary>
    ''' Thickness of the body as built by CreateSheet; hole cuts extrude twice this.
    ''' </summary>
    Private mExtLen As Double
    Private mTG As TransientGeometry
    Private mCompDef As PartComponentDefinition
    Private mTubeSheet As tagTUBESHEET
    ''' <summary>
    ''' Tube hole radius, set in CreateHoles.
    ''' </summary>
    Private mOR As Double
    Private mInv As CApplication

    ''' <summary>
    ''' The steps must run in this order: document setup, then body, then holes, then save, then
    ''' Release.
    ''' </summary>
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim oInv As CApplication = param.CApp
        Dim TubeSheet As tagTUBESHEET = CType(param.Obj, tagTUBESHEET)
        Dim FileName, Location As String
        Dim IsCreateHoles As Boolean
        FileName = param.FileName
        Location = param.Location
        ' An unset flag means tube holes are cut; only an explicit False skips them.
        If param.IsCreateTubeHoles Is Nothing Then
            IsCreateHoles = True
        ElseIf param.IsCreateTubeHoles Then
            IsCreateHoles = True
        Else
            IsCreateHoles = False
        End If
        mInv = oInv
        mTubeSheet = TubeSheet
        mInvDoc = oInv.CreatePartDoc()
        mInvApp = mInvDoc.Parent
        mTG = mInvApp.TransientGeometry
        mCompDef = mInvDoc.ComponentDefinition
        ' Every sketch in this class is drawn on this first work plane or on a plane offset from
        ' it.
        mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes(1)
        CreateSheet(Location)
        If IsCreateHoles Then
            CreateHoles()
        End If
        CreateTieRodHoles()
        CreateBoltHoles()
        oInv.SaveDoc(mInvDoc, FileName, False, False)
        ' Clears the document and geometry references once the file is saved; mTubeSheet keeps its
        ' value.
        Release()
    End Sub

    Private Sub Release()
        mInv = Nothing
        mTG = Nothing
        mCompDef = Nothing
        mPlaneYZ = Nothing
        mInvApp = Nothing
        mInvDoc = Nothing
    End Sub

    ''' <summary>
    ''' The core thickness is the total minus the index-1 gasket depths; for example, 50 − 3 − 2
    ''' gives 45. The core is extruded in the positive direction. Index-0 features are added on the
    ''' negative side, and index-1 features are added above the core. Heights on side 1 are measured
    ''' from the sketch plane, so they include the core thickness.
    ''' </summary>
    Private Sub CreateSheet(ByRef Location As Object)
        Dim tks As Double
        With mTubeSheet
            tks = .tks - .recessGaskOD(1).tks - .recessGaskID(1).tks
            CreateDisc(.OD, tks, True, True)
            mExtLen = tks
            ' Type 5 adds a layer recessGaskID(0).tks deep, cuts it back to recessGaskOD(0).OD and
            ' rejoins a disc of recessGaskID(0).OD. This leaves a groove between the two
            ' diameters.
            If .recessType(0) = 5 Then
                CreateDisc(.OD, .recessGaskID(0).tks, False, True)
                CreateDisc(.recessGaskOD(0).OD, .recessGaskID(0).tks, False, False)
                CreateDisc(.recessGaskID(0).OD, .recessGaskID(0).tks, False, True)
                mExtLen += .recessGaskID(0).tks
            Else
                ' Cuts the whole face OD.tks deep into the core, then rejoins the inner
                ' recessGaskOD(0).OD disc. The net effect is a recessed outer step.
                If .recessGaskOD(0).tks > 0 And .recessGaskOD(0).OD > 0 Then
                    mExtLen += .recessGaskOD(0).tks
                    CreateDisc(.OD, .recessGaskOD(0).tks, True, False)
                    CreateDisc(.recessGaskOD(0).OD, .recessGaskOD(0).tks, True, True)
                End If
                ' Adds a raised face of diameter recessGaskID(0).OD on the negative side.
                If .recessGaskID(0).tks > 0 And .recessGaskID(0).OD > 0 Then
                    mExtLen += .recessGaskID(0).tks
                    CreateDisc(.recessGaskID(0).OD, .recessGaskID(0).tks, False, True)
                End If
            End If
            If .recessType(1) = 5 Then
                ' The cut at recessGaskOD(1).OD starts at the plane and removes the core inside
                ' that diameter. The next disc restores it, so the net result is a groove beyond
                ' the core.
                CreateDisc(.OD, tks + .recessGaskID(1).tks, True, True)
                CreateDisc(.recessGaskOD(1).OD, tks + .recessGaskID(1).tks, True, False)
                CreateDisc(.recessGaskOD(1).OD, tks, True, True)
                CreateDisc(.recessGaskID(1).OD, tks + .recessGaskID(1).tks, True, True)
                mExtLen += .recessGaskID(1).tks
            Else
                If .recessGaskOD(1).tks > 0 And .recessGaskOD(1).OD > 0 Then
                    mExtLen += .recessGaskOD(1).tks
                    CreateDisc(.recessGaskOD(1).OD, tks + .recessGaskOD(1).tks, True, True)
                End If
                If .recessGaskID(1).tks > 0 And .recessGaskID(1).OD > 0 Then
                    mExtLen += .recessGaskID(1).tks
                    ' Stacks on top of the OD-gasket height, so its height includes
                    ' recessGaskOD(1).tks.
                    CreateDisc(.recessGaskID(1).OD, tks + .recessGaskOD(1).tks + .recessGaskID(1).tks, True, True)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each row with at least one tube gets its own sketch and cut, so feature names carry the row
    ''' index. The progress count includes the row about to be cut.
    ''' </summary>
    Private Sub CreateHoles()
        mOR = mTubeSheet.TubeHoleOD / 2
        mTubes = DataType.gNumOfTubes
        mCount = 0
        Dim row As Integer
        With DataType.gExchanger.Tubes
            For row = 0 To .Rows - 1
                If Not .NumPerRow(row) < 1 Then
                    mCount = mCount + .NumPerRow(row)
                    mInv.UIForm.BGWorker.ReportProgress(1, "Creating holes " & mCount & "/" & mTubes & "...")
                    CreateRowHoles(row, row)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rows are mirrored about zero, and points are passed as (y, x). With an odd count, one hole
    ''' goes at Loc and the pairs start one pitch further out. With an even count, the pairs start
    ''' at Loc. The loop runs N\2 times: for N=5, Loc.x 0 and pitch 25, holes fall at 0, ±25 and
    ''' ±50; for N=4 and Loc.x 12.5, they fall at ±12.5 and ±37.5.
    ''' </summary>
    Private Sub CreateRowHoles(ByRef StartRow As Integer, ByRef EndRow As Integer)
        Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
        oSketch.Name = "skeTubeHoles" & StartRow
        Dim oCircles As SketchCircles = oSketch.SketchCircles
        Dim j As Short
        Dim x, y As Double
        Dim row As Short
        Dim half As Short
        Dim oProfile As Profile
        With DataType.gExchanger.Tubes
            For row = StartRow To EndRow
                If Not .NumPerRow(row) < 1 Then
                    ' A TubeRowDir below 1 means the row runs along x with a fixed y; otherwise it
                    ' runs along y with a fixed x.
                    If .TubeRowDir < 1 Then
                        y = .Loc(row).y
                        half = .NumPerRow(row) \ 2 - 1
                        If .NumPerRow(row) Mod 2 = 0 Then
                            x = .Loc(row).x
                        Else
                            x = .Loc(row).x
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), mOR)
                            x += .Pitch
                        End If
                        For j = 0 To half
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), mOR)
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, -x), mOR)
                            x += .Pitch
                        Next
                    Else
                        x = .Loc(row).x
                        half = .NumPerRow(row) \ 2 - 1
                        If .NumPerRow(row) Mod 2 = 0 Then
                            y = .Loc(row).y
                        Else
                            y = .Loc(row).y
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), mOR)
                            y += .Pitch
                        End If
                        For j = 0 To half
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), mOR)
                            oCircles.AddByCenterRadius(mTG.CreatePoint2d(-y, x), mOR)
                            y += .Pitch
                        Next
                    End If
                End If
            Next
        End With
        ' AddForSolid(True) takes all circles in the sketch as one profile. The symmetric cut
        ' spans mExtLen on each side of the plane.
        oProfile = oSketch.Profiles.AddForSolid(True)
        mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, mExtLen * 2, PartFeatureExtentDirectionEnum.kSymmetricExtentDirection, PartFeatureOperationEnum.kCutOperation).Name = "extTubeHoles" & StartRow
    End Sub

    ''' <summary>
    ''' Bolts are spaced evenly, starting at 90° plus half a step, so none falls on the vertical
    ''' axis. With 8 bolts the step is 45° and the first bolt is at 112.5°. The sketch is added even
    ''' when no holes are cut.
    ''' </summary>
    Private Sub CreateBoltHoles()
        Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
        oSketch.Name = "skeBoltHoles"
        Dim oCircles As SketchCircles = oSketch.SketchCircles
        If mTubeSheet.Bolts.num > 0 And mTubeSheet.Bolts.CircleDia < mTubeSheet.OD Then
            Dim j As Short
            Dim x, y, dAngle, angle As Double
            Dim oProfile As Profile
            With mTubeSheet.Bolts
                dAngle = 2 * DataType.PI / .num
                angle = DataType.PI / 2 + dAngle / 2
                For j = 0 To .num - 1
                    x = .CircleDia / 2 * Math.Cos(angle)
                    y = .CircleDia / 2 * Math.Sin(angle)
                    oCircles.AddByCenterRadius(mTG.CreatePoint2d(x, y), .OD / 2)
                    angle += dAngle
                Next
            End With
            oProfile = oSketch.Profiles.AddForSolid(True)
            mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, mExtLen * 2, PartFeatureExtentDirectionEnum.kSymmetricExtentDirection, PartFeatureOperationEnum.kCutOperation).Name = "extBoltHoles"
        End If
    End Sub

    Private Sub CreateTieRodHoles()
        Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
        Dim oPlane As WorkPlane
        ' The offset comes from the shared front tube sheet thickness, not from mTubeSheet.
        Dim offset As Double = DataType.gExchanger.FrontTS.tks / 2
        oPlane = mInvDoc.ComponentDefinition.WorkPlanes.AddByPlaneAndOffset(mPlaneYZ, offset, False)
        oPlane.Visible = False
        oSketch = mInvDoc.ComponentDefinition.Sketches.Add(oPlane, False)
        oSketch.Name = "skeTieRodHoles"
        If DataType.gExchanger.TieRods.num > 0 Then
            Dim oCircles As SketchCircles = oSketch.SketchCircles
            Dim j As Short
            Dim x, y As Double
            Dim oProfile As Profile
            With DataType.gExchanger.TieRods
                For j = 0 To .num - 1
                    x = .Loc(j).x
                    y = .Loc(j).y
                    oCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), mTubeSheet.TieRodHoleOD / 2)
                Next
            End With
            oProfile = oSketch.Profiles.AddForSolid(True)
            ' This cut runs only in the positive direction from the offset plane.
            mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, mExtLen * 2, PartFeatureExtentDirectionEnum.kPositiveExtentDirection, PartFeatureOperationEnum.kCutOperation).Name = "extTieRodHoles"
        End If
    End Sub

    ''' <summary>
    ''' The Static counter persists across calls on this instance, giving unique names skeTS1,
    ''' extTS1 and so on. IsAddSolid chooses join or cut, and IsPositive chooses which side of the
    ''' plane the extrusion goes.
    ''' </summary>
    Private Sub CreateDisc(ByRef OD As Double, ByRef Height As Double, ByRef IsPositive As Boolean, ByRef IsAddSolid As Boolean)
        Static discNum As Short
        discNum = discNum + 1
        Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
        oSketch.Name = "skeTS" & discNum
        oSketch.SketchCircles.AddByCenterRadius(mTG.CreatePoint2d(0, 0), OD / 2)
        Dim oProfile As Profile = oSketch.Profiles.AddForSolid(True)
        Dim oExtrude As ExtrudeFeature
        If IsAddSolid Then
            If IsPositive Then
                oExtrude = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, Height, PartFeatureExtentDirectionEnum.kPositiveExtentDirection, PartFeatureOperationEnum.kJoinOperation)
            Else
                oExtrude = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, Height, PartFeatureExtentDirectionEnum.kNegativeExtentDirection, PartFeatureOperationEnum.kJoinOperation)
            End If
        ElseIf IsPositive Then
            oExtrude = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, Height, PartFeatureExtentDirectionEnum.kPositiveExtentDirection, PartFeatureOperationEnum.kCutOperation)
        Else
            oExtrude = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, Height, PartFeatureExtentDirectionEnum.kNegativeExtentDirection, PartFeatureOperationEnum.kCutOperation)
        End If
        oExtrude.Name = "extTS" & discNum
    End Sub
End Class
