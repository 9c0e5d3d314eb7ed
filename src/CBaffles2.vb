' Builds the baffle part files and a baffle assembly in Inventor from the global exchanger data.
' Create deletes old parts, then builds at most one part per file name (A, B, full): each is a
' plate sketched on one plane, extruded by the baffle thickness, and optionally cut with tube and
' tie-rod holes. It then places an occurrence of the matching part at each baffle's axial distance
' and saves the assembly. The current baffle type, the orientation, the sketch collections and the
' mLimits bands are shared fields. CreateBaffle must run before CreateHoles because it fills
' mLimits, which IsOnTheBaffle reads to decide which holes lie on the plate.
Imports Inventor
Friend Class CBaffles2
    Implements IInventor


    Private mInvApp As Inventor.Application
    Private mInvDoc As PartDocument
    Private mPlaneYZ As WorkPlane
    Private mPlaneWork As WorkPlane
    ''' <summary>
    ''' Running total of tubes in the rows handled so far; it is used only in the progress text.
    ''' </summary>
    Private mCount As Short
    Private mTG As TransientGeometry
    Private mCompDef As PartComponentDefinition
    Private mOR As Double ' radius of the tubes
    Private mTubes As Integer
    Private mInv As CApplication
    Private Structure tagLimit
        Dim Up As Double
        Dim Low As Double
    End Structure
    ''' <summary>
    ''' Up to three bands along the cut axis where the plate exists, each widened by the tube hole
    ''' radius so that a hole straddling a cut edge still counts as on the plate. A type sets only
    ''' the entries it uses, and the others keep values from earlier parts.
    ''' </summary>
    Private ReadOnly mLimits(2) As tagLimit
    Private mBaffleType As eBAFFLETYPE
    Private mBaffleOrient As eBAFFLE_ORIENT
    Private mFilename As String
    Private mbCreateHoles As Boolean
    Private mBafR As Double
    Private mTubR As Double
    Private mArcs As SketchArcs
    Private mLines As SketchLines
    ''' <summary>
    ''' Set by IsOnTheBaffle whenever a point tests as on the plate, so CreateRowHoles knows whether
    ''' its sketch can give a profile.
    ''' </summary>
    Private mHasProfile As Boolean
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim _cApp As CApplication = param.CApp
        Dim sFileName As String = param.FileName
        Dim vbCreateHoles As Boolean

        ' A missing value means holes are cut by default.
        If param.IsCreateTubeHoles Is Nothing Then
            vbCreateHoles = True
        Else
            vbCreateHoles = param.IsCreateTubeHoles
        End If

        ' Drops the last four characters, so "Baf.iam" becomes "Baf"; every part and assembly name
        ' is built from this stem.
        mFilename = Left(sFileName, Len(sFileName) - 4)
        mbCreateHoles = vbCreateHoles
        mInv = _cApp
        mBaffleOrient = gExchanger.baffles.Orient
        ' delete all the parts
        If Dir(mFilename & "*.ipt") <> "" Then Kill(mFilename & "*.ipt")
        ' Since the old parts were just deleted, CreateSingleBaffle builds each file name only the
        ' first time it is met. The first type met among those sharing a name decides that file's
        ' shape; for example, if SS_TOP comes before TS_2P, " B.ipt" gets the SS_TOP plate.
        ' mBaffleType is set here because CreateBaffle and IsOnTheBaffle read it.
        For i As Integer = 0 To gExchanger.baffles.num - 1
            mBaffleType = gExchanger.baffles.baffles(i).Type
            Select Case mBaffleType
                Case eBAFFLETYPE.BAFFLE_LONG
                    Continue For
                Case eBAFFLETYPE.BAFFLE_SS_TOP, eBAFFLETYPE.BAFFLE_DS_1P, eBAFFLETYPE.BAFFLE_TS_2P, eBAFFLETYPE.BAFFLE_NTIW_TOP
                    CreateSingleBaffle(mFilename & " B.ipt")
                Case eBAFFLETYPE.BAFFLE_SS_BOT, eBAFFLETYPE.BAFFLE_DS_2P, eBAFFLETYPE.BAFFLE_TS_3P, eBAFFLETYPE.BAFFLE_NTIW_BOT
                    CreateSingleBaffle(mFilename & " A.ipt")
                Case eBAFFLETYPE.BAFFLE_FULL
                    CreateSingleBaffle(mFilename & " full.ipt")
            End Select
        Next

        Dim oDoc As AssemblyDocument = _cApp.CreateAssemblyDoc
        Dim oOccs As ComponentOccurrences = oDoc.ComponentDefinition.Occurrences
        Dim oTG As TransientGeometry = oDoc.Parent.TransientGeometry
        Dim oMatrix As Matrix = oTG.CreateMatrix()
        Dim PartFileName As String
        mInv.UIForm.BGWorker.ReportProgress(1, "Creating baffles " & mFilename & ".iam...")
        For i As Integer = 0 To gExchanger.baffles.num - 1
            mBaffleType = gExchanger.baffles.baffles(i).Type
            Select Case mBaffleType
                Case eBAFFLETYPE.BAFFLE_SS_TOP, eBAFFLETYPE.BAFFLE_DS_1P, eBAFFLETYPE.BAFFLE_TS_2P, eBAFFLETYPE.BAFFLE_NTIW_TOP
                    PartFileName = mFilename & " B.ipt"
                Case eBAFFLETYPE.BAFFLE_SS_BOT, eBAFFLETYPE.BAFFLE_DS_2P, eBAFFLETYPE.BAFFLE_TS_3P, eBAFFLETYPE.BAFFLE_NTIW_BOT
                    PartFileName = mFilename & " A.ipt"
                Case eBAFFLETYPE.BAFFLE_FULL
                    PartFileName = mFilename & " full.ipt"
                Case eBAFFLETYPE.BAFFLE_LONG
                    PartFileName = ""
                Case Else
                    PartFileName = ""
            End Select

            If PartFileName <> "" Then
                ' The same matrix is reused, and only its translation along X changes per baffle.
                oMatrix.SetTranslation(oTG.CreateVector(gExchanger.baffles.baffles(i).Dist, 0, 0), False)
                ' A baffle is placed only if its part file exists on disk.
                If Dir(PartFileName) <> "" Then
                    oOccs.Add(PartFileName, oMatrix)
                End If
            End If
        Next


        _cApp.SaveDoc(oDoc, mFilename & ".iam", True, False)

        oOccs = Nothing
        oMatrix = Nothing
        oTG = Nothing
        oDoc = Nothing
        mInv = Nothing
    End Sub
    Private Sub CreateSingleBaffle(ByRef sFileName As String)
        ' An existing file is left as is, so each name is built once per run.
        If Dir(sFileName) = "" Then
            mInvDoc = mInv.CreatePartDoc
            mInvApp = mInvDoc.Parent
            mTG = mInvApp.TransientGeometry
            mCompDef = mInvDoc.ComponentDefinition
            ' Inventor's first work plane in a part is the YZ plane. Every sketch in this class
            ' goes on it, so extrusions run along X, the same axis the assembly offsets by Dist.
            mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes.Item(1)


            CreateBaffle()
            If mbCreateHoles Then CreateHoles()
            mInv.UIForm.BGWorker.ReportProgress(1, "Saving file " & sFileName & "...")
            mInv.SaveDoc(mInvDoc, sFileName, False, False)
            ' References are dropped after saving so the next part starts from a new document.
            Release()
        End If
    End Sub
    Private Sub Release()
        mTG = Nothing
        mCompDef = Nothing
        mPlaneWork = Nothing
        mPlaneYZ = Nothing
        mInvDoc = Nothing
        mInvApp = Nothing
    End Sub
    ''' <summary>
    ''' Start create baffle
    ''' </summary>
    Private Sub CreateBaffle()
        Dim oProfile As Profile
        Dim oSketch As PlanarSketch
        Dim oSketchCircle As SketchCircles
        mBafR = gExchanger.baffles.OD / 2
        mTubR = gExchanger.baffles.TubeHoleOD / 2


        oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ)
        mArcs = oSketch.SketchArcs
        mLines = oSketch.SketchLines
        Dim BafDist1 As Double
        Dim BafDist2 As Double
        Dim BafSign As Short
        Select Case mBaffleType
            Case eBAFFLETYPE.BAFFLE_FULL
                ' it is quick to create this one as a simplest case.
                oSketchCircle = oSketch.SketchCircles
                ' The full plate is one circle. IsOnTheBaffle treats every point as on it and does
                ' not read this band.
                oSketchCircle.AddByCenterRadius(mTG.CreatePoint2d(0, 0), mBafR)
                mLimits(0).Up = mBafR
                mLimits(0).Low = -mBafR
            Case eBAFFLETYPE.BAFFLE_SS_BOT, eBAFFLETYPE.BAFFLE_NTIW_BOT
                ' Bottom types negate the cut distance and use Sign -1, keeping the plate above a
                ' chord below center. Example: R 30, CutDist 18, hole radius 1 gives a chord
                ' half-length of 24 and the band (-19, 30).
                BafDist1 = -gExchanger.baffles.CutDist(0)
                ' A zero cut distance skips the profile and extrusion, and it leaves mLimits
                ' unchanged for this part.
                If BafDist1 = 0 Then GoTo Ending
                BafSign = -1
                Create1ArcPiceBy1Dist(BafDist1, BafSign)
                mLimits(0).Up = mBafR
                mLimits(0).Low = BafDist1 - mTubR
            Case eBAFFLETYPE.BAFFLE_SS_TOP, eBAFFLETYPE.BAFFLE_NTIW_TOP
                ' Top types mirror the bottom ones: the plate lies below a chord at +CutDist(0).
                BafDist1 = gExchanger.baffles.CutDist(0)
                If BafDist1 = 0 Then GoTo Ending
                BafSign = 1
                Create1ArcPiceBy1Dist(BafDist1, BafSign)
                mLimits(0).Low = -mBafR
                mLimits(0).Up = BafDist1 + mTubR
            Case eBAFFLETYPE.BAFFLE_DS_2P
                ' Two caps: one beyond +CutDist(0) and one beyond -CutDist(0), each with its own
                ' band.
                BafDist1 = gExchanger.baffles.CutDist(0)
                If BafDist1 = 0 Then GoTo Ending
                BafSign = -1
                Create1ArcPiceBy1Dist(BafDist1, BafSign)
                BafDist2 = -BafDist1
                BafSign = 1
                Create1ArcPiceBy1Dist(BafDist2, BafSign)
                mLimits(0).Low = -mBafR
                mLimits(0).Up = -BafDist1 + mTubR
                mLimits(1).Low = BafDist1 - mTubR
                mLimits(1).Up = mBafR
            Case eBAFFLETYPE.BAFFLE_DS_1P
                ' A center strip between the chords at ±CutDist(1).
                BafDist1 = gExchanger.baffles.CutDist(1)
                If BafDist1 = 0 Then GoTo Ending
                Create2ArcPiceBy1Dist(BafDist1)
                mLimits(0).Low = -BafDist1 - mTubR
                mLimits(0).Up = BafDist1 + mTubR
            Case eBAFFLETYPE.BAFFLE_TS_2P
                ' Two strips between CutDist(0) and CutDist(2), one on each side; the second call
                ' mirrors the first by negating both distances.
                BafDist1 = gExchanger.baffles.CutDist(0)
                BafDist2 = gExchanger.baffles.CutDist(2)
                If BafDist1 = 0 Or BafDist2 = 0 Then GoTo Ending
                Create2ArcPiceBy2Dist(BafDist1, BafDist2)
                Create2ArcPiceBy2Dist(-BafDist1, -BafDist2)
                mLimits(0).Low = -BafDist2 - mTubR
                mLimits(0).Up = -BafDist1 + mTubR
                mLimits(1).Low = BafDist1 - mTubR
                mLimits(1).Up = BafDist2 + mTubR
            Case eBAFFLETYPE.BAFFLE_TS_3P
                ' A center strip at ±CutDist(1) plus two outer caps beyond ±CutDist(3), giving
                ' three bands.
                BafDist1 = gExchanger.baffles.CutDist(1)
                BafDist2 = gExchanger.baffles.CutDist(3)
                If BafDist1 = 0 Or BafDist2 = 0 Then GoTo Ending
                Create2ArcPiceBy1Dist(BafDist1)
                BafSign = -1
                Create1ArcPiceBy1Dist(BafDist2, BafSign)
                BafSign = 1
                Create1ArcPiceBy1Dist(-BafDist2, BafSign)
                mLimits(0).Low = -mBafR
                mLimits(0).Up = -BafDist2 + mTubR
                mLimits(1).Low = -BafDist1 - mTubR
                mLimits(1).Up = BafDist1 + mTubR
                mLimits(2).Low = BafDist2 - mTubR
                mLimits(2).Up = mBafR
        End Select
        ' The arc and line collections are needed only while drawing.
        mArcs = Nothing
        mLines = Nothing

        ' AddForSolid gathers the closed loops drawn above, so all pieces of a multi-piece type go
        ' into one extrusion.
        oProfile = oSketch.Profiles.AddForSolid()
        mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile,
       gExchanger.baffles.tks,
       PartFeatureExtentDirectionEnum.kPositiveExtentDirection,
       PartFeatureOperationEnum.kJoinOperation).name = "extBaffle"
Ending:
    End Sub
    ''' <summary>
    ''' In vertical orientation the chord lies at V = Dist, and its half-length H is √(R²−Dist²).
    ''' The arc runs counterclockwise from (−H,V) to (H,V), so Sign +1 sweeps below the chord, while
    ''' Sign −1 swaps the ends and sweeps over the top. Horizontal orientation does the same with
    ''' the axes swapped. Example: R 30, Dist 18 gives H 24. |Dist| must not exceed R, or Sqrt
    ''' returns NaN.
    ''' </summary>
    Private Sub Create1ArcPiceBy1Dist(ByRef Dist As Double, ByRef Sign As Short)
        Dim oArc As SketchArc
        Dim H As Double
        Dim V As Double
        If mBaffleOrient = eBAFFLE_ORIENT.BAFFLE_VERT Then
            H = Sign * Math.Sqrt(mBafR * mBafR - Dist * Dist)
            V = Dist
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(-H, V), mTG.CreatePoint2d(H, V), True)
        Else
            V = Sign * Math.Sqrt(mBafR * mBafR - Dist * Dist)
            H = Dist
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H, V), mTG.CreatePoint2d(H, -V), True)
        End If

        ' The chord runs from the arc's end back to its start to close the loop.
        mLines.AddByTwoPoints(oArc.EndSketchPoint, oArc.StartSketchPoint)
    End Sub
    ''' <summary>
    ''' Two arcs on opposite sides are joined by chords at +Dist and −Dist, giving the strip where
    ''' the cut coordinate is between −Dist and Dist.
    ''' </summary>
    Private Sub Create2ArcPiceBy1Dist(ByRef Dist As Double)
        Dim oArc As SketchArc
        Dim oArc2 As SketchArc
        Dim H As Double
        Dim V As Double
        If mBaffleOrient = eBAFFLE_ORIENT.BAFFLE_VERT Then
            H = Math.Sqrt(mBafR * mBafR - Dist * Dist)
            V = Dist
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H, -V), mTG.CreatePoint2d(H, V), True)
            oArc2 = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(-H, V), mTG.CreatePoint2d(-H, -V), True)
        Else
            V = Math.Sqrt(mBafR * mBafR - Dist * Dist)
            H = Dist
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H, V), mTG.CreatePoint2d(-H, V), True)
            oArc2 = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(-H, -V), mTG.CreatePoint2d(H, -V), True)
        End If

        mLines.AddByTwoPoints(oArc.EndSketchPoint, oArc2.StartSketchPoint)
        mLines.AddByTwoPoints(oArc2.EndSketchPoint, oArc.StartSketchPoint)
    End Sub
    ''' <summary>
    ''' Bounds the strip between the chords at Dist1 and Dist2 on one side of center. Sign follows
    ''' the side of Dist1. For both the positive call and the mirrored negative call, each
    ''' counterclockwise arc then runs only between the two chords, when Dist2 lies farther from
    ''' center than Dist1.
    ''' </summary>
    Private Sub Create2ArcPiceBy2Dist(ByRef Dist1 As Double, ByRef Dist2 As Double)
        Dim oArc As SketchArc
        Dim oArc2 As SketchArc
        Dim H1 As Double
        Dim H2 As Double
        Dim V1 As Double
        Dim V2 As Double
        Dim Sign As Short = 1
        If mBaffleOrient = eBAFFLE_ORIENT.BAFFLE_VERT Then
            If Dist1 < 0 Then Sign = -1
            H1 = Sign * Math.Sqrt(mBafR * mBafR - Dist1 * Dist1)
            V1 = Dist1
            H2 = Sign * Math.Sqrt(mBafR * mBafR - Dist2 * Dist2)
            V2 = Dist2
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H1, V1), mTG.CreatePoint2d(H2, V2), True)
            oArc2 = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(-H2, V2), mTG.CreatePoint2d(-H1, V1), True)
        Else
            If Dist1 > 0 Then Sign = -1
            V1 = Sign * Math.Sqrt(mBafR * mBafR - Dist1 * Dist1)
            H1 = Dist1
            V2 = Sign * Math.Sqrt(mBafR * mBafR - Dist2 * Dist2)
            H2 = Dist2
            oArc = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H1, V1), mTG.CreatePoint2d(H2, V2), True)
            oArc2 = mArcs.AddByCenterStartEndPoint(mTG.CreatePoint2d, mTG.CreatePoint2d(H2, -V2), mTG.CreatePoint2d(H1, -V1), True)
        End If

        mLines.AddByTwoPoints(oArc.EndSketchPoint, oArc2.StartSketchPoint)
        mLines.AddByTwoPoints(oArc2.EndSketchPoint, oArc.StartSketchPoint)
    End Sub
    ''' <summary>
    ''' Start to write holes data
    ''' </summary>
    Private Sub CreateHoles()

        ' mTubes is the total shown in the progress text.
        mOR = gExchanger.baffles.TubeHoleOD / 2
        mTubes = gNumOfTubes
        mCount = 0

        With gExchanger.Tubes
            For i As Integer = 0 To .Rows - 1
                If .NumPerRow(i) < 1 Then Continue For
                mCount += .NumPerRow(i)
                mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube holes " & mCount & "/" & mTubes & "...")
                ' Each non-empty row gets its own sketch and cut feature, named by the row index.
                CreateRowHoles(i, i)
            Next
        End With

        ' Tie-rod holes are cut after all tube rows.
        CreateTieRods()
    End Sub

    Private Sub CreateRowHoles(ByRef StartRow As Integer, ByRef EndRow As Integer)
        Dim oSketch As PlanarSketch
        Dim oSketchCircles As SketchCircles
        Dim Orient As eBAFFLE_ORIENT = mBaffleOrient
        Dim X As Double
        Dim Y As Double
        Dim I As Short
        Dim Number As Short
        With gExchanger.Tubes
            ' Cleared here so the check below reflects only this row.
            mHasProfile = False
            oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ)
            oSketch.Name = "skeTubeHoles" & StartRow
            oSketchCircles = oSketch.SketchCircles
            For j As Short = StartRow To EndRow
                If .NumPerRow(j) < 1 Then Continue For
                ' A TubeRowDir below 1 means the row runs along x at a fixed y; otherwise it runs
                ' along y at a fixed x.
                If .TubeRowDir < 1 Then
                    Y = .Loc(j).y
                    ' horizontal row, find out the column first
                    ' with vertical baffles skip trying to check the whole row, just do it partially.
                    If Orient <> eBAFFLE_ORIENT.BAFFLE_VERT And IsOnTheBaffle(0, Y) = False Then Continue For
                    ' Counts the mirrored pairs. With 5 tubes, Number is 1: the center tube at
                    ' Loc.x is drawn once, then pairs at ±(Loc.x+P) and ±(Loc.x+2P). With 4 tubes,
                    ' the pairs are at ±Loc.x and ±(Loc.x+P).
                    Number = (.NumPerRow(j) \ 2) - 1

                    If .NumPerRow(j) Mod 2 = 0 Then ' even number
                        ' will begin with a tube without centerline.
                        X = .Loc(j).x
                    Else
                        X = .Loc(j).x
                        ' Tube y goes to the sketch's first coordinate and tube x to its second.
                        ' This is the axis the chord offset uses in vertical orientation.
                        If IsOnTheBaffle(X, Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(Y, X), mOR)
                        X += .Pitch
                    End If
                    ' begin to draw
                    For i = 0 To Number
                        If IsOnTheBaffle(X, Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(Y, X), mOR)
                        If IsOnTheBaffle(-X, Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(Y, -X), mOR)
                        X += .Pitch
                    Next
                Else
                    X = .Loc(j).x
                    ' with horizontal baffles skip trying to check the whole row, just do it partially.
                    If Orient <> eBAFFLE_ORIENT.BAFFLE_HORI And IsOnTheBaffle(X, 0) = False Then Continue For
                    Number = (.NumPerRow(j) \ 2) - 1

                    If .NumPerRow(j) Mod 2 = 0 Then ' even number
                        ' will begin with a tube without centerline.
                        Y = .Loc(j).y
                    Else
                        Y = .Loc(j).y
                        If IsOnTheBaffle(X, Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(Y, X), mOR)
                        Y += .Pitch
                    End If
                    ' begin to draw
                    For i = 0 To Number
                        If IsOnTheBaffle(X, Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(Y, X), mOR)
                        If IsOnTheBaffle(X, -Y) Then oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(-Y, X), mOR)
                        Y += .Pitch
                    Next
                End If

            Next
            ' A row with no point on the plate gets no profile or cut.
            If mHasProfile Then
                Dim Profile1 As Profile
                Profile1 = oSketch.Profiles.AddForSolid
                mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(Profile1, gExchanger.baffles.tks, _
                                                                      PartFeatureExtentDirectionEnum.kPositiveExtentDirection, _
                                                                      PartFeatureOperationEnum.kCutOperation).name = "extTubeHoles" & StartRow
            End If
        End With

    End Sub
    ''' <summary>
    ''' Must use full baffle, offset circle center to the baffle circle center
    ''' </summary>
    Private Function IsOnTheBaffle(ByRef x1 As Double, ByRef y1 As Double) As Boolean


        ' Only the coordinate across the cut chords matters: tube x when vertical, tube y
        ' otherwise.
        Dim val As Double
        If mBaffleOrient = eBAFFLE_ORIENT.BAFFLE_VERT Then
            val = x1
        Else
            val = y1
        End If


        Select Case mBaffleType
            Case eBAFFLETYPE.BAFFLE_FULL
                IsOnTheBaffle = True
            Case eBAFFLETYPE.BAFFLE_SS_TOP, eBAFFLETYPE.BAFFLE_SS_BOT, eBAFFLETYPE.BAFFLE_DS_1P, eBAFFLETYPE.BAFFLE_NTIW_TOP, eBAFFLETYPE.BAFFLE_NTIW_BOT
                ' The bounds are strict. With the band (-19, 30), a hole at -19 is skipped and one
                ' at -18.9 is cut. A type with no matching case returns False.
                If val > mLimits(0).Low And val < mLimits(0).Up Then
                    IsOnTheBaffle = True
                End If
            Case eBAFFLETYPE.BAFFLE_DS_2P, eBAFFLETYPE.BAFFLE_TS_2P
                If val > mLimits(0).Low And val < mLimits(0).Up Then
                    IsOnTheBaffle = True
                ElseIf val > mLimits(1).Low And val < mLimits(1).Up Then
                    IsOnTheBaffle = True
                End If

            Case eBAFFLETYPE.BAFFLE_TS_3P
                If val > mLimits(0).Low And val < mLimits(0).Up Then
                    IsOnTheBaffle = True
                ElseIf val > mLimits(1).Low And val < mLimits(1).Up Then
                    IsOnTheBaffle = True
                ElseIf val > mLimits(2).Low And val < mLimits(2).Up Then
                    IsOnTheBaffle = True
                End If
        End Select

        ' This side effect tells CreateRowHoles that its sketch holds at least one circle.
        If IsOnTheBaffle Then mHasProfile = True
    End Function
    ''' <summary>
    ''' Start to write Tie rods -- from Exchangers cards.
    ''' </summary>
    Private Sub CreateTieRods()
        Dim oSketch As PlanarSketch
        Dim oSketchCircles As SketchCircles

        With gExchanger.TieRods
            Dim NeedsSketch As Boolean = True
            ' The tie-rod sketch and feature exist only if some rod falls on the plate.
            For i As Short = 0 To .num - 1
                Dim x As Double = .Loc(i).x
                Dim y As Double = .Loc(i).y
                If IsOnTheBaffle(x, y) = False Then Continue For
                ' The tie-rod sketch is created only for the first rod that falls on the baffle.
                If NeedsSketch Then
                    oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ)
                    oSketch.Name = "skeTieRod"
                    oSketchCircles = oSketch.SketchCircles
                    NeedsSketch = False
                End If
                ' The same (y, x) swap as the tube holes keeps the rods aligned with them.
                oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(y, x), gExchanger.baffles.TieRodHoleOD / 2)
            Next
            If NeedsSketch = False Then
                Dim oProfile As Profile
                oProfile = oSketch.Profiles.AddForSolid
                ' The cut depth is the tube length, not the baffle thickness.
                mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, gExchanger.Tubes.length, _
                                                                      PartFeatureExtentDirectionEnum.kPositiveExtentDirection, _
                                                                      PartFeatureOperationEnum.kCutOperation).name = "extTieRod"
            End If
        End With
    End Sub

End Class
