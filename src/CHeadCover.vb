' Builds an Inventor part for a head cover and cuts its nozzle holes. CHeadCover.Create takes a
' tagHEADCOVER and has CApplication create the part document. It then either models the cover from
' extruded discs and a bolt circle, or writes dimensions into the document's model parameters. It
' updates the part, cuts each listed nozzle through a CHoleOnCover, saves the part and drops its
' references. CHoleOnCover and CHoleOnCylinder each work on a part passed in a ParameterForCreate:
' they place a fixed work plane at x = |Posi| and cut one hole, by symmetric extrusion or by
' revolving about a sketched axis.
Imports Inventor
Imports ATVBEXStructure
Imports DORLAZAInterfacesVB

''' <summary>
''' One instance models one cover per Create call. The fields hold the current document, its
''' geometry helpers and the cover record, so the private builders share them without taking
''' parameters.
''' </summary>
Friend Class CHeadCover
	Implements IInventor
	
	Private mPlaneWork As WorkPlane
	Private mInvApp As Inventor.Application
	Private mInvDoc As PartDocument
	Private mPlaneXY As WorkPlane
	Private mPlaneYZ As WorkPlane
	Private mPlaneXYWork As WorkPlane
	Private mPlaneYZWork As WorkPlane
	Private mTG As TransientGeometry
	Private mCompDef As PartComponentDefinition
	
	Private mCount As Short
	Private mHeadCover As tagHEADCOVER
	Private mParams As ModelParameters
	''' <summary>
	''' Axial thickness built by CreateBoltedCover: tks, plus recessGaskID.tks when an inner recess
	''' layer is added.
	''' </summary>
	Private mExtLen As Double
	
	Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
		Dim oApp As CApplication
		oApp = param.CApp
		Dim FileName As String
		FileName = param.FileName

		Dim oObj As tagHEADCOVER
		' A missing Obj falls back to a default-constructed tagHEADCOVER, so the rest of the
		' method always has a record to read.
		If param.Obj Is Nothing Then
			oObj = New tagHEADCOVER()
		Else
			oObj = CType(param.Obj, tagHEADCOVER)
		End If
		
		' A negative thickness ends the call before any document is created, saved or released.
		If oObj.tks < 0 Then
			Exit Sub
		End If
		mHeadCover = oObj
		' The application object is taken from the new document's Parent, so that transient
		' geometry can be reached.
		mInvDoc = oApp.CreateCover(mHeadCover)
		mInvApp = mInvDoc.Parent
		
		mTG = mInvApp.TransientGeometry
		mCompDef = mInvDoc.ComponentDefinition
		
		' Item(3) and Item(1) are the part's third and first default work planes; every disc and
		' bolt sketch is placed on mPlaneYZ.
		mPlaneXY = mInvDoc.ComponentDefinition.WorkPlanes.Item(3)
		mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes.Item(1)
		
		' Bolted, flat and flat-with-cylinder covers are built feature by feature. The other types
		' only write values into model parameters of the document CreateCover returned, so the
		' parameter names must match exactly.
		Select Case mHeadCover.Type

			Case eHEADCOVERTYPE.COVER_BOLTED
				CreateBoltedCover(True)

			Case eHEADCOVERTYPE.COVER_FLAT

				CreateBoltedCover(False)

			Case eHEADCOVERTYPE.COVER_CONE

				' mParams is assigned only in the parameter branches, and SetModelParam reads it,
				' so it must be set before the first SetModelParam call.
				mParams = mInvDoc.ComponentDefinition.Parameters.ModelParameters
				SetModelParam("OD", oObj.OD)
				SetModelParam("CylinderLength", oObj.CylinderLength)
				SetModelParam("Tks", oObj.tks)

				' A missing or non-positive angle becomes 45. Value is set from degrees converted
				' with DataType.PI / 180; for example, 30 becomes 30 × PI / 180.
				mParams.Item("ConicalAngle").Units = "deg"
				If oObj.ConicalAngle <= 0 Then
					oObj.ConicalAngle = 45.0#
				End If
				mParams.Item("ConicalAngle").Value = oObj.ConicalAngle * DataType.PI / 180
				SetModelParam("ConeSmallOD", oObj.ConeSmallOD)

			' Elbow covers get no changes here; the document is updated and saved as CreateCover
			' returned it.
			Case eHEADCOVERTYPE.COVER_ELBOW


			Case eHEADCOVERTYPE.COVER_FORGEBLIND

				mParams = mInvDoc.ComponentDefinition.Parameters.ModelParameters
				' The forged blind cover is driven by its radius, which is half of OD.
				SetModelParam("CoverR", oObj.OD / 2)
				SetModelParam("Tks", oObj.tks)


			Case eHEADCOVERTYPE.COVER_FLATWITHCYLINDER

				CreateBoltedCover(False)

			Case Else

				mParams = mInvDoc.ComponentDefinition.Parameters.ModelParameters
				SetModelParam("CylinderOR", oObj.OD / 2)
				SetModelParam("CylinderLength", oObj.CylinderLength)
				SetModelParam("CylinderTks", oObj.tks)
				
				' Only toroidal and Klupper heads also take dish and knuckle radii; other types
				' set only the three cylinder parameters.
				Select Case mHeadCover.Type

					Case eHEADCOVERTYPE.COVER_TORIS

						SetModelParam("DishOR", oObj.DishR)
						SetModelParam("KnuckleOR", oObj.KnuckleR)

					Case eHEADCOVERTYPE.COVER_KLUPPER

						SetModelParam("DishOR", oObj.DishR)
						SetModelParam("KnuckleOR", oObj.KnuckleR)

					Case Else

				End Select

		End Select

		' Update rebuilds the part from the new parameter values before the nozzle cuts are added
		' to it.
		mInvDoc.Update()

		CreateNozzles(mInvDoc)
		
		' After saving, Release clears the document and geometry references held in the fields.
		oApp.SaveDoc(mInvDoc, FileName, False, False)
		Release()
	End Sub
	
	''' <summary>
	''' The unit is set to cm before Value is assigned; the named parameter must exist in mParams.
	''' </summary>
	Private Sub SetModelParam(ByRef ParaName As String, ByRef NewValue As Double)
		
		Dim oParam As ModelParameter
		oParam = mParams.Item(ParaName)
		
		oParam.Units = "cm"
		oParam.Value = NewValue
	End Sub
	
	Private Sub Release()
		mPlaneXYWork = Nothing
		mPlaneYZWork = Nothing
		mTG = Nothing
		mCompDef = Nothing
		mPlaneXY = Nothing
		mPlaneYZ = Nothing
		mInvDoc = Nothing
		mInvApp = Nothing
	End Sub
	
	
	''' <summary>
	''' The two concentric circles give an annular profile. For OD 60 and tks 3 the radii are 30 and
	''' 27, and the resulting tube is joined in the positive direction, just 0.00001 shorter than
	''' CylinderLength.
	''' </summary>
	Private Sub CreateCylinder()
		Dim oSketch As PlanarSketch
		Dim oProfile As Profile
		With mHeadCover
			oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
			With oSketch.SketchCircles
				.AddByCenterRadius(mTG.CreatePoint2d(0, 0), mHeadCover.OD / 2)
				.AddByCenterRadius(mTG.CreatePoint2d(0, 0), mHeadCover.OD / 2 - mHeadCover.tks)
			End With
			oProfile = oSketch.Profiles.AddForSolid(True, ,)
			mCompDef.Features.ExtrudeFeatures().AddByDistanceExtent(oProfile,  _
				mHeadCover.CylinderLength - 0.00001, _
				PartFeatureExtentDirectionEnum.kPositiveExtentDirection,  _
				PartFeatureOperationEnum.kJoinOperation)
		End With
	End Sub
	
	''' <summary>
	''' Starts with a full disc OD by tks and shapes the gasket faces with extra discs. When
	''' IsBolted is set, it also cuts the bolt-hole circle.
	''' </summary>
	Private Sub CreateBoltedCover(Optional ByRef IsBolted As Boolean = True)
		
		Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
		Dim oSketchCircles As SketchCircles
		Dim oProfile As Profile
		
		Dim i As Short
		
		Dim angle As Double
		Dim devangle As Double
		Dim x As Double
		Dim y As Double
		Dim xx As Double
		
		With mHeadCover
			CreateDisc(.OD, .tks)
			
			mExtLen = .tks
			' Recess type 5 extends the full disc by recessGaskID.tks on the negative side. It
			' then cuts a recessGaskOD.OD disc from that layer and joins a recessGaskID.OD disc
			' back, leaving a ring groove. For example, ID 40 and OD 50 leave a groove between
			' radius 20 and 25.
			If .recessType = (5) Then
				CreateDisc(.OD, .recessGaskID.tks, False)
				CreateDisc(.recessGaskOD.OD, .recessGaskID.tks, False, False)
				
				CreateDisc(.recessGaskID.OD, .recessGaskID.tks, False)
				mExtLen = mExtLen + .recessGaskID.tks
			Else
				'Create outer gasket hole
				If .recessGaskOD.tks > 0 And .recessGaskOD.OD > 0 Then
					' Cutting the full OD to depth recessGaskOD.tks and then joining back a
					' recessGaskOD.OD disc lowers only the ring outside that diameter.
					CreateDisc(.OD, .recessGaskOD.tks, True, False)
					CreateDisc(.recessGaskOD.OD, .recessGaskOD.tks, True)
				End If
				' A raised face of diameter recessGaskID.OD is added on the negative side only
				' when both its thickness and diameter are positive.
				If .recessGaskID.tks > 0 And .recessGaskID.OD > 0 Then
					mExtLen = mExtLen + .recessGaskID.tks
					CreateDisc(.recessGaskID.OD, .recessGaskID.tks, False)
				End If
			End If
			
			' Flat and flat-with-cylinder covers reuse the disc and recess steps but get no
			' bolt holes.
			If IsBolted = True Then
				
				'Create Boltcircule
				oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
				oSketchCircles = oSketch.SketchCircles
				With mHeadCover.Bolts
				' Holes are spaced 2·PI/num apart, starting half a pitch past the +y direction on
				' a circle of radius CircleDia/2. For num = 4 the centres lie at 135°, 225°, 315°
				' and 45°, each with radius Bolts.OD/2.
				angle = 2 * DataType.PI / .num
				devangle = DataType.PI / 2 + (angle / 2)
				For i = 0 To .num - 1
					x = (.CircleDia / 2) * System.Math.Cos(devangle)
					y = (.CircleDia / 2) * System.Math.Sin(devangle)
					oSketchCircles.AddByCenterRadius(mTG.CreatePoint2d(x, y), .OD / 2)
					devangle = devangle + angle
				Next i
				End With
				' The cut depth is the plate thickness plus the inner recess thickness, measured
				' in the positive direction from the sketch plane.
				xx = mHeadCover.tks + mHeadCover.recessGaskID.tks
				' AddForSolid(True) gathers all the hole circles into one profile, so a single
				' extrusion cuts every hole.
				oProfile = oSketch.Profiles.AddForSolid(True, , )
				mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, xx, PartFeatureExtentDirectionEnum.kPositiveExtentDirection, PartFeatureOperationEnum.kCutOperation)
				
			End If
			
			
		End With
		
	End Sub
	
	''' <summary>
	''' Builds a 2:1 elliptical head shell by revolving a quarter section. The three hidden fixed
	''' points all have z = 0, so the work plane is parallel to XY and passes through x = Offset.
	''' </summary>
	Private Sub CreateCoverEllip(ByRef Offset As Double)
		
		Dim oWP1 As WorkPoint
		Dim oWP2 As WorkPoint
		Dim oWP3 As WorkPoint
		Dim oSketch As PlanarSketch
		
		Dim oObjCol As ObjectCollection
		Dim oProfile As Profile
		
		Dim oSL1 As SketchLine
		Dim oSL2 As SketchLine
		
		Dim i As Short
		Dim yy As Double
		Dim angle As Double
		Dim x1 As Double
		Dim y1 As Double
		Dim oSS As SketchSpline
		
		'Create reference plane  XY
		Dim oWPCol As New System.Collections.Generic.List(Of WorkPoint)
		
		oWP1 = mInvDoc.ComponentDefinition.WorkPoints.AddFixed(mTG.CreatePoint(Offset, 0, 0), True)
		oWP1.Visible = False
		oWPCol.Add(oWP1)
		oWP2 = mInvDoc.ComponentDefinition.WorkPoints.AddFixed(mTG.CreatePoint(Offset, 10, 0), True)
		oWP2.Visible = False
		oWPCol.Add(oWP2)
		oWP3 = mInvDoc.ComponentDefinition.WorkPoints.AddFixed(mTG.CreatePoint(Offset + 10, 0, 0), True)
		oWP3.Visible = False
		oWPCol.Add(oWP3)
		
		mPlaneXYWork = mInvDoc.ComponentDefinition.WorkPlanes.AddByThreePoints(oWP1, oWP2, oWP3, True)
		mPlaneXYWork.Visible = False
		
		oSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneXYWork, False)
		
		With mHeadCover
			Dim HeadR As Double
			Dim HeadL As Double
			
			' The semi-axes are HeadR = OD/2 radially and HeadL = HeadR/2 axially; the two short
			' lines close the section across the wall at each end.
			HeadR = .OD / 2
			HeadL = HeadR / 2
			oSL2 = oSketch.SketchLines.AddByTwoPoints(mTG.CreatePoint2d(0, HeadR - .tks),  _
				mTG.CreatePoint2d(0, HeadR))
			oSL1 = oSketch.SketchLines.AddByTwoPoints(mTG.CreatePoint2d(-(HeadL - .tks), 0),  _
				mTG.CreatePoint2d(-HeadL, 0))
			
			yy = 0
			' Twenty-one points stepping by PI/40 sweep yy from 0 to PI/2, one quarter of each
			' ellipse. For OD 100 and tks 2, the outer curve runs from (−25, 0) to (0, 50) and the
			' inner one from (−23, 0) to (0, 48).
			angle = DataType.PI / 40
			
			oObjCol = mInvApp.TransientObjects.CreateObjectCollection
			Dim oObjCol2 As ObjectCollection = mInvApp.TransientObjects.CreateObjectCollection
			For i = 0 To 20
				
				x1 = -HeadL * System.Math.Cos(yy)
				y1 = HeadR * System.Math.Sin(yy)
				
				oObjCol.Add(mTG.CreatePoint2d(x1, y1))
				
				x1 = -(HeadL - .tks) * System.Math.Cos(yy)
				y1 = (HeadR - .tks) * System.Math.Sin(yy)
				
				oObjCol2.Add(mTG.CreatePoint2d(x1, y1))
				
				yy = yy + angle
			Next i
			
			oSS = oSketch.SketchSplines.Add(oObjCol, SplineFitMethodEnum.kSweetSplineFit)
			' Coincident constraints tie the line ends onto the splines, so the four curves form
			' one closed profile.
			oSketch.GeometricConstraints.AddCoincident(oSL2.EndSketchPoint, oSS)
			oSketch.GeometricConstraints.AddCoincident(oSL1.EndSketchPoint, oSS)
			oSS = oSketch.SketchSplines.Add(oObjCol2, SplineFitMethodEnum.kSweetSplineFit)
			oSketch.GeometricConstraints.AddCoincident(oSL2.StartSketchPoint, oSS)
			oSketch.GeometricConstraints.AddCoincident(oSL1.StartSketchPoint, oSS)
			
			oProfile = oSketch.Profiles.AddForSolid(True, , )
			' The full revolve uses oSL1, which lies on y = 0, as its axis, turning the quarter
			' section into a dish.
			Dim oRevolve As RevolveFeature = mInvDoc.ComponentDefinition.Features.RevolveFeatures.AddFull(oProfile, oSL1, _
				PartFeatureOperationEnum.kJoinOperation)
		End With
	End Sub
	
	
	''' <summary>
	''' NozzNum holds 1-based indexes into DataType.gExchanger.Nozzles; at most ten are read, and
	''' the first entry ≤ 0 ends the list. One CHoleOnCover is reused, and each Create call
	''' reassigns its fields.
	''' </summary>
	Private Sub CreateNozzles(ByRef oDoc As PartDocument)
		
		Dim i As Short
		Dim oId As Short
		
		
		Dim oNoz As CHoleOnCover
		oNoz = New CHoleOnCover
		
		
		For i = 0 To 9
			oId = mHeadCover.NozzNum(i)
			
			If oId <= 0 Then
				Exit For
			End If

			With DataType.gExchanger.Nozzles(oId - 1)
				Dim param1 = New ParameterForCreate()
				param1.InvPartDocument = oDoc
				param1.Eccen = .Eccentricity
				param1.Orienti = .Orient
				param1.Posi = .PosiOnCyl
				' Cone covers use the cone head length as the cut depth; other covers use CoverOD
				' + CoverCylLength.
				If .CoverType = eHEADCOVERTYPE.COVER_CONE Then param1.CoverDepth = .ConeHeadLength Else param1.CoverDepth = .CoverOD + .CoverCylLength
				param1.Rotation = .Posi.Rotation
				' When the dome is wider than the nozzle, the hole is the dome bore (Dome.OD 20
				' and Dome.tks 1 give 18); otherwise the nozzle ID is used.
				If .Dome.OD > .OD Then param1.HoleDia = (.Dome.OD - (.Dome.tks * 2)) Else param1.HoleDia = .ID

				param1.XOff = .XdistOffHeadCenter
				param1.YOff = .YDistOffHeadCenter
				' Errors inside this call are shown in a message box and not rethrown, so the loop
				' continues with the next nozzle.
				oNoz.Create(param1)
			End With
			
		Next i
		
	End Sub
	
    ''' <summary>
    ''' Sketches one centred circle of diameter OD on mPlaneYZ and extrudes it by Height. IsAddSolid
    ''' picks join or cut, and IsPositive picks the side of the plane.
    ''' </summary>
    Private Sub CreateDisc(ByRef OD As Double, ByRef Height As Double, Optional ByRef IsPositive As Boolean = True, Optional ByRef IsAddSolid As Boolean = True)
        ' Static keeps the count between calls on this instance, so names get a new suffix each
        ' time: skeCover1 and extCover1, then 2, and so on.
        Static icount As Short
        icount += 1
        'create gasket disc
        Dim oSketch As PlanarSketch = mInvDoc.ComponentDefinition.Sketches.Add(mPlaneYZ, False)
        oSketch.Name = "skeCover" & icount
        oSketch.SketchCircles.AddByCenterRadius(mTG.CreatePoint2d(0, 0), OD / 2)
        Dim oProfile As Profile = oSketch.Profiles.AddForSolid(True)
        Dim oExtrudeFeature As ExtrudeFeature
        If IsAddSolid Then
            If IsPositive Then
                oExtrudeFeature = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, _
                    Height, _
                    PartFeatureExtentDirectionEnum.kPositiveExtentDirection, _
                    PartFeatureOperationEnum.kJoinOperation)
            Else
                oExtrudeFeature = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, _
                    Height, _
                    PartFeatureExtentDirectionEnum.kNegativeExtentDirection, _
                    PartFeatureOperationEnum.kJoinOperation)
            End If
        Else
            If IsPositive Then
                oExtrudeFeature = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, _
                    Height, _
                    PartFeatureExtentDirectionEnum.kPositiveExtentDirection, _
                    PartFeatureOperationEnum.kCutOperation)
            Else
                oExtrudeFeature = mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(oProfile, _
                    Height, _
                    PartFeatureExtentDirectionEnum.kNegativeExtentDirection, _
                    PartFeatureOperationEnum.kCutOperation)
            End If
        End If
        oExtrudeFeature.Name = "extCover" & icount
    End Sub
	
End Class

''' <summary>
''' Cuts one round hole through a cover already in the passed document by extruding a circle both
''' ways from a work plane.
''' </summary>
Public Class CHoleOnCover
    Implements IInventor

	Private mInvApp As Inventor.Application
	Private mInvDoc As PartDocument
	Private mPlaneYZ As WorkPlane
	Private mTG As TransientGeometry
	Private mCompDef As PartComponentDefinition

    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim oDoc As PartDocument
        oDoc = param.InvPartDocument
        Dim Eccen As Double
        Eccen = param.Eccen
        Dim Orienti As Double
        Orienti = param.Orienti
        Dim HoleDia As Double
        HoleDia = param.HoleDia
        Dim Posi As Double
        Posi = param.Posi
        Dim CoverDepth As Double
        CoverDepth = param.CoverDepth
        Dim Rotation As Double
        Rotation = param.Rotation

        Try

            ' A non-positive diameter returns before any field is set, leaving the document
            ' untouched.
            If HoleDia <= 0 Then
                Exit Sub
            End If

            mInvDoc = oDoc
            mInvApp = mInvDoc.Parent
            mTG = mInvApp.TransientGeometry

            mCompDef = mInvDoc.ComponentDefinition
            mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes.Item(1)

            Dim oWork As WorkPlane
            Dim x As Double
            Dim y As Double
            Dim z As Double
            Dim angle As Double
            Dim ii As Double
            Dim jj As Double
            ' Orientation is shifted by 270 degrees and wrapped before conversion. Orienti 90
            ' gives angle 0, which puts the centre at (0, Eccen); Orienti 0 gives 3·PI/2, which
            ' puts it near (−Eccen, 0).
            angle = ((Orienti + 270) Mod 360) / 180 * DataType.PI

            ' With zero Rotation the plane's second axis is +Z; otherwise the call receives
            ' (|Posi|, 1, −1), giving −Z and mirroring the sketch's second coordinate.
            If Rotation = 0 Then
                x = Math.Abs(Posi)
                y = 1
                z = 1
                oWork = CreatePlane(x, y, z)
                ii = Eccen * System.Math.Sin(angle)
                jj = Eccen * System.Math.Cos(angle)
            Else
                z = Math.Abs(Posi)
                y = 1
                x = -1
                oWork = CreatePlane(z, y, x)
                ii = Eccen * System.Math.Sin(angle)
                jj = Eccen * System.Math.Cos(angle)
            End If
            ' Any non-zero XOff or YOff replaces the polar placement: the centre becomes (YOff,
            ' −XOff), and eccentricity and orientation are ignored.
            If (Math.Abs(param.XOff) > 0) Or (Math.Abs(param.YOff) > 0) Then
                ii = param.YOff
                jj = -param.XOff
            End If

            Dim rad As Double

            rad = HoleDia / 2

            Dim oSketch As PlanarSketch
            oSketch = mInvDoc.ComponentDefinition.Sketches.Add(oWork, False)

            Dim oSketchLines As SketchLines
            oSketchLines = oSketch.SketchLines

            Dim oTG As TransientGeometry
            oTG = mInvApp.TransientGeometry

            oSketch.SketchCircles.AddByCenterRadius(oTG.CreatePoint2d(ii, jj), rad)

            Dim oProfile As Profile
            oProfile = oSketch.Profiles.AddForSolid(True, ,)

            Dim extrudeHeight As Double
            ' The symmetric cut spans 2·CoverDepth centred on the plane, reaching CoverDepth on
            ' each side.
            extrudeHeight = CoverDepth * 2


            Dim oExtrude As ExtrudeFeature
            oExtrude = mCompDef.Features.ExtrudeFeatures().AddByDistanceExtent(oProfile, extrudeHeight, _
                PartFeatureExtentDirectionEnum.kSymmetricExtentDirection, PartFeatureOperationEnum.kCutOperation, )


        Catch ex As Exception
            ' Failures are reported to the user here instead of propagating to the caller.
            MsgBox("Error " & ex.Message)
        End Try
    End Sub
	
	
	
	Private Sub Destroy()
		mTG = Nothing
		mCompDef = Nothing
		mPlaneYZ = Nothing
		mInvDoc = Nothing
		mInvApp = Nothing
	End Sub
	
	
	
	''' <summary>
	''' Builds a fixed plane through (x, 0, 0) whose axes point along (0, y, 0) and (0, 0, z).
	''' Callers pass 1 or −1 for y and z, so only the signs matter.
	''' </summary>
	Private Function CreatePlane(ByRef x As Double, ByRef y As Double, ByRef z As Double) As WorkPlane
		
		Dim oP As Inventor.Point
		Dim oUV As UnitVector
		Dim oUV2 As UnitVector
		Dim oW As WorkPlane
		
		oP = mTG.CreatePoint(x, 0, 0)
		oUV = mTG.CreateUnitVector(0, y, 0)
		oUV2 = mTG.CreateUnitVector(0, 0, z)
		
        oW = mInvDoc.ComponentDefinition.WorkPlanes.AddFixed(oP, oUV, oUV2, True)
		
		CreatePlane = oW
	End Function
End Class

''' <summary>
''' Cuts one hole by revolving a thin rectangle about one of its edges. oLine is the hole axis,
''' CylinderOD/2 long, and the opposite edge lies HoleDia/2 from it, so the revolve removes a rod of
''' radius HoleDia/2.
''' </summary>
Friend Class CHoleOnCylinder
    Implements IInventor

	Private mInvApp As Inventor.Application
	Private mInvDoc As PartDocument
	Private mPlaneYZ As WorkPlane
	Private mTG As TransientGeometry
	Private mCompDef As PartComponentDefinition

    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim oDoc As PartDocument
        oDoc = param.InvPartDocument
        Dim Eccen As Double
        Eccen = param.Eccen
        Dim Orienti As Double
        Orienti = param.Orienti
        Dim HoleDia As Double
        HoleDia = param.HoleDia
        Dim Posi As Double
        Posi = param.Posi
        Dim CylinderOD As Double
        CylinderOD = param.CylinderOD
        Dim Rotation As Double
        Rotation = param.Rotation

        Try

            If HoleDia <= 0 Then
                Exit Sub
            End If

            mInvDoc = oDoc
            mInvApp = mInvDoc.Parent
            mTG = mInvApp.TransientGeometry

            mCompDef = mInvDoc.ComponentDefinition
            mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes.Item(1)


            Dim x As Double
            Dim y As Double
            Dim z As Double
            Dim oWork As WorkPlane
            ' The work plane is chosen the same way as in CHoleOnCover.
            If Rotation = 0 Then
                x = Math.Abs(Posi)
                y = 1
                z = 1
                oWork = CreatePlane(x, y, z)
            Else
                z = Math.Abs(Posi)
                y = 1
                x = -1
                oWork = CreatePlane(z, y, x)
            End If


            Dim ii(1) As Double
            Dim jj(1) As Double
            Dim oLine As SketchLine
            Dim oLine2 As SketchLine
            Dim angle As Double
            angle = ((Orienti + 270) Mod 360) / 180 * DataType.PI

            ' The axis starts Eccen from the centre along the orientation and runs CylinderOD/2
            ' across it; orientations 0 and 180 use flipped signs. For example, Orienti 90, Eccen
            ' 10 and CylinderOD 100 give an axis from (0, 10) to (50, 10).
            Select Case Orienti
                Case (0), (180)
                    ii(0) = -Eccen * System.Math.Sin(angle)
                    jj(0) = Eccen * System.Math.Cos(angle)
                    ii(1) = -(CylinderOD / 2) * System.Math.Cos(angle) + ii(0)
                    jj(1) = (CylinderOD / 2) * System.Math.Sin(angle) + jj(0)
                Case Else
                    ii(0) = Eccen * System.Math.Sin(angle)
                    jj(0) = Eccen * System.Math.Cos(angle)
                    ii(1) = (CylinderOD / 2) * System.Math.Cos(angle) + ii(0)
                    jj(1) = (CylinderOD / 2) * System.Math.Sin(angle) + jj(0)
            End Select


            ' Only the exact values 45, 135, 225 and 315 take these diagonal overrides. The axis
            ' then starts at the origin, ignoring Eccen, and its end has equal-magnitude
            ' coordinates scaled by a fixed factor.
            If Orienti = 135 Then
                ii(0) = 0
                jj(0) = 0
                ii(1) = (CylinderOD / 2) * 0.70710678
                jj(1) = ii(1)
            End If

            If Orienti = 45 Then
                ii(0) = 0
                jj(0) = 0
                ii(1) = (CylinderOD / 2) * 0.70710678
                jj(1) = -ii(1)
            End If

            If Orienti = 315 Then
                ii(0) = 0
                jj(0) = 0
                ii(1) = -(CylinderOD / 2) * 0.70710678
                jj(1) = ii(1)
            End If

            If Orienti = 225 Then
                ii(0) = 0
                jj(0) = 0
                ii(1) = -(CylinderOD / 2) * 0.70710678
                jj(1) = -ii(1)
            End If



            Dim oSketch As PlanarSketch
            oSketch = mInvDoc.ComponentDefinition.Sketches.Add(oWork, False)

            Dim oSketchLines As SketchLines
            oSketchLines = oSketch.SketchLines
            oLine = oSketchLines.AddByTwoPoints(mTG.CreatePoint2d(ii(0), jj(0)), mTG.CreatePoint2d(ii(1), jj(1)))

            ' The opposite edge follows the same pattern at Eccen − HoleDia/2. Continuing the
            ' example with HoleDia 4, it runs from (0, 8) to (50, 8).
            Select Case Orienti
                Case (0), (180)
                    ii(0) = -(Eccen - HoleDia / 2) * System.Math.Sin(angle)
                    jj(0) = (Eccen - HoleDia / 2) * System.Math.Cos(angle)
                    ii(1) = -(CylinderOD / 2) * System.Math.Cos(angle) + ii(0)
                    jj(1) = (CylinderOD / 2) * System.Math.Sin(angle) + jj(0)
                Case Else
                    ii(0) = (Eccen - HoleDia / 2) * System.Math.Sin(angle)
                    jj(0) = (Eccen - HoleDia / 2) * System.Math.Cos(angle)
                    ii(1) = (CylinderOD / 2) * System.Math.Cos(angle) + ii(0)
                    jj(1) = (CylinderOD / 2) * System.Math.Sin(angle) + jj(0)
            End Select


            ' For diagonals, the opposite edge is shifted by HoleDia/2 times the same factor on
            ' each coordinate, perpendicular to the axis.
            If Orienti = 135 Then
                ii(0) = HoleDia / 2 * 0.70710678
                jj(0) = -ii(0)
                ii(1) = (CylinderOD / 2) * 0.70710678 + ii(0)
                jj(1) = (CylinderOD / 2) * 0.70710678 + jj(0)
            End If

            If Orienti = 45 Then
                ii(0) = -HoleDia / 2 * 0.70710678
                jj(0) = ii(0)
                ii(1) = (CylinderOD / 2) * 0.70710678 + ii(0)
                jj(1) = -(CylinderOD / 2) * 0.70710678 + jj(0)
            End If

            If Orienti = 315 Then
                ii(0) = -HoleDia / 2 * 0.70710678
                jj(0) = -ii(0)
                ii(1) = -(CylinderOD / 2) * 0.70710678 + ii(0)
                jj(1) = -(CylinderOD / 2) * 0.70710678 + jj(0)
            End If

            If Orienti = 225 Then
                ii(0) = HoleDia / 2 * 0.70710678
                jj(0) = ii(0)
                ii(1) = -(CylinderOD / 2) * 0.70710678 + ii(0)
                jj(1) = (CylinderOD / 2) * 0.70710678 + jj(0)
            End If

            ' The three lines chain from oLine's end back to its start, closing the rectangle so
            ' that AddForSolid finds one profile.
            oLine2 = oSketchLines.AddByTwoPoints(oLine.EndSketchPoint, mTG.CreatePoint2d(ii(1), jj(1)))
            oLine2 = oSketchLines.AddByTwoPoints(oLine2.EndSketchPoint, mTG.CreatePoint2d(ii(0), jj(0)))
            oLine2 = oSketchLines.AddByTwoPoints(oLine2.EndSketchPoint, oLine.StartSketchPoint)

            Dim oProfile As Profile
            oProfile = oSketch.Profiles.AddForSolid(True, ,)
            ' The full revolve about oLine cuts the rod; in the example this is radius 2, from x =
            ' 0 to 50 along y = 10.
            mCompDef.Features.RevolveFeatures().AddFull(oProfile, oLine, PartFeatureOperationEnum.kCutOperation)

        Catch ex As Exception
            MsgBox("Error " & ex.Message)
        End Try
    End Sub
	
	Private Sub Destroy()
		mTG = Nothing
		mCompDef = Nothing
		mPlaneYZ = Nothing
		mInvDoc = Nothing
		mInvApp = Nothing
	End Sub
	
	Private Function CreatePlane(ByRef x As Double, ByRef y As Double, ByRef z As Double) As WorkPlane
		
		Dim oP As Inventor.Point
		Dim oUV As UnitVector
		Dim oUV2 As UnitVector
		Dim oW As WorkPlane
		
		oP = mTG.CreatePoint(x, 0, 0)
		oUV = mTG.CreateUnitVector(0, y, 0)
		oUV2 = mTG.CreateUnitVector(0, 0, z)
		
		oW = mInvDoc.ComponentDefinition.WorkPlanes.AddFixed(oP, oUV, oUV2, True)
		
		CreatePlane = oW
	End Function
End Class
