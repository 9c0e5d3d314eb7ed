' Builds a hollow cylinder part from a tagCYLINDER, cuts its nozzle holes, saves it and drops its
' Inventor references. Create fills the document, geometry and plane fields that CreateCylinder
' reads, so those fields must be set before it runs. CreateNozzles gets the document as an
' argument and uses one HoleOnCylinder builder for every nozzle.
Imports Inventor
Imports ATVBEXStructure

Friend Class CCylinder
	Implements IInventor
	Private mInvApp As Inventor.Application
	Private mInvDoc As PartDocument
	Private mPlaneXY As WorkPlane
	Private mPlaneYZ As WorkPlane
	Private mTG As TransientGeometry
	Private mCompDef As PartComponentDefinition
	Private mCount As Short
	Private mCylinder As tagCYLINDER

	Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
		Dim oInv As CApplication = param.CApp
		Dim Cylinder As tagCYLINDER
		Dim FileName As String
		Dim obj As Object = param.Obj
		If obj Is Nothing Then
			Cylinder = New tagCYLINDER
		Else
			Cylinder = CType(obj, tagCYLINDER)
		End If
		FileName = param.FileName
		' A non-positive length creates no document and no file.
		If Cylinder.length <= 0 Then Exit Sub
		MyClass.mCylinder = Cylinder
		MyClass.mInvDoc = oInv.CreatePartDoc()
		MyClass.mInvApp = mInvDoc.Parent
		MyClass.mTG = mInvApp.TransientGeometry

		MyClass.mCompDef = mInvDoc.ComponentDefinition
		MyClass.mPlaneXY = mInvDoc.ComponentDefinition.WorkPlanes(3)
		MyClass.mPlaneYZ = mInvDoc.ComponentDefinition.WorkPlanes.Item(1)
		'Create the cylinder
		CreateCylinder()
		'Create the nozzles
		CreateNozzles(mInvDoc)
		oInv.SaveDoc(MyClass.mInvDoc, FileName, False, False)

		'Release all memory
		Me.Release()
	End Sub

	''' <summary>
	''' Clears the Inventor object references held in fields after the save; mCylinder is left set.
	''' </summary>
	Private Sub Release()
		MyClass.mTG = Nothing
		MyClass.mCompDef = Nothing
		MyClass.mPlaneXY = Nothing
		MyClass.mPlaneYZ = Nothing
		MyClass.mInvDoc = Nothing
		MyClass.mInvApp = Nothing
	End Sub
	'Create the cylinder
	Private Sub CreateCylinder()
		Dim tSheet As PlanarSketch
		Dim tCircles As SketchCircles
		Dim tPoint2d As Point2d
		Dim tProfile As Profile
		tSheet = MyClass.mInvDoc.ComponentDefinition.Sketches.Add(MyClass.mPlaneYZ)
		tCircles = tSheet.SketchCircles
		With MyClass.mCylinder
			'Create inner circle
			tPoint2d = MyClass.mTG.CreatePoint2d(0, 0)
			tCircles.AddByCenterRadius(tPoint2d, .ID / 2)
			'Create outer circle
			tPoint2d = MyClass.mTG.CreatePoint2d(0, 0)
			tCircles.AddByCenterRadius(tPoint2d, .OD / 2)
			'Create the area between inner and outer circle
			tProfile = tSheet.Profiles.AddForSolid(True)
			'Extrude the area
			MyClass.mCompDef.Features.ExtrudeFeatures.AddByDistanceExtent(tProfile, MyClass.mCylinder.length, _
			 PartFeatureExtentDirectionEnum.kPositiveExtentDirection, _
			  PartFeatureOperationEnum.kJoinOperation)
		End With
	End Sub
	'Create nozzle
	Private Sub CreateNozzles(ByRef oDoc As PartDocument)
		Dim oIno As IInventor
		'For each nozzle
		Dim i As Short
		oIno = Factory.GetHoleOnCylinder()
		' NozzNum holds up to ten one-based nozzle numbers, and the first non-positive entry ends
		' the list; for example number 3 reads gExchanger.Nozzles(2).
		For i = 0 To 9
			Dim nozzleNum As Short
			nozzleNum = mCylinder.NozzNum(i)
			If nozzleNum <= 0 Then Exit For
			With gExchanger.Nozzles(nozzleNum - 1)
				Dim param As New ParameterForCreate
				param.InvPartDocument = oDoc
				param.Eccen = .Eccentricity
				param.Orienti = .Orient
				param.Posi = .PosiOnCyl
				param.CylinderOD = .CylinderOD
				param.Rotation = .Posi.Rotation
				' A dome wider than the nozzle sets the hole to the dome bore, for example dome OD
				' 30 with tks 1 gives 28; otherwise the nozzle ID is used.
				If .Dome.OD > .OD Then
					param.HoleDia = .Dome.OD - .Dome.tks * 2
				Else
					param.HoleDia = .ID
				End If
				oIno.Create(param)
			End With
		Next
	End Sub

End Class
