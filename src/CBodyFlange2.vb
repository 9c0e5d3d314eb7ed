' Builds a body flange or a lap-joint ring part from a tagBODYFLANGE, writes its dimensions into
' named model parameters of the part that CApplication creates, then saves it. Create chooses
' between the two builds by param.E_FLANGECREATION. Both builds return before any document is
' created when Flange.OD is not positive. Create must assign mParams before SetModelParam is
' called, because SetModelParam looks each name up there. The document is updated and then saved
' to param.FileName.
Imports Inventor
Imports ATVBEXStructure

Friend Class CBodyFlange2
	Implements IInventor
	Private mFlange As tagBODYFLANGE
	''' <summary>
	''' Parameter collection of the part created in the current Create call; it stays set after
	''' Create returns.
	''' </summary>
	Private mParams As ModelParameters

	Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
		Dim oInv As CApplication = param.CApp
		Dim Flange As tagBODYFLANGE
		Dim FileName As String
		Dim iFlangeType As eFLANGECREATION

		Dim invDoc As PartDocument
		Dim paramName As String
		Dim paramValue As Double = 0.0#
		Dim FType As eBODYFLANGETYPE

		Dim BoltR, HalfPitchAngle As Double
		Dim BoltSideL As Double

		Dim obj As Object = param.Obj
		If obj Is Nothing Then
			' With no param.Obj a new tagBODYFLANGE is used, and it still goes through the OD
			' check below.
			Flange = New tagBODYFLANGE
		Else
			Flange = CType(obj, tagBODYFLANGE)
		End If
		FileName = param.FileName
		iFlangeType = param.E_FLANGECREATION

		If iFlangeType = eFLANGECREATION.CREATE_LAPJOINTRING Then
			' The ring build is guarded by the flange OD, not the ring OD, and only writes the
			' three ring parameters.
			If Flange.OD <= 0 Then Return
			mFlange = Flange
			invDoc = oInv.CreateBodyFlange(mFlange, eFLANGECREATION.CREATE_LAPJOINTRING)
			mParams = invDoc.ComponentDefinition.Parameters.ModelParameters
			paramName = "RingOD"
			SetModelParam(paramName, mFlange.ringOD)

			paramName = "RingID"
			SetModelParam(paramName, mFlange.ringID)

			paramName = "RingTks"
			SetModelParam(paramName, mFlange.ringTks)
		Else
			If Flange.OD <= 0 Then Return
			mFlange = Flange
			invDoc = oInv.CreateBodyFlange(mFlange, eFLANGECREATION.CREATE_FLANGE)
			mParams = invDoc.ComponentDefinition.Parameters.ModelParameters
			paramName = "FlangeOD"
			SetModelParam(paramName, mFlange.OD)

			paramName = "FlangeID"
			SetModelParam(paramName, mFlange.ID)

			paramName = "FlangeTks"
			SetModelParam(paramName, mFlange.tks)

			'sh tam try here, vu khi qua min gtri.
			If mFlange.recessDepth < 0.00001 Or mFlange.recessOD < 0.00001 Then
				paramName = "RecessDepth"
				paramValue = 0.00001
				SetModelParam(paramName, paramValue)

				paramName = "RecessOD"
				SetModelParam(paramName, mFlange.ID)
			Else
				paramName = "RecessDepth"
				SetModelParam(paramName, mFlange.recessDepth)

				paramName = "RecessOD"
				SetModelParam(paramName, mFlange.recessOD)
			End If


			FType = mFlange.Type
			' Hub parameters are written only for BF_HUB_F5 and BF_HUB_F6; other types keep
			' whatever values the created part already has.
			If FType = eBODYFLANGETYPE.BF_HUB_F5 Or FType = eBODYFLANGETYPE.BF_HUB_F6 Then
				If mFlange.CornerR <= 0 Then
					paramName = "CornerR"
					paramValue = 0.2
					SetModelParam(paramName, paramValue)
				Else
					paramName = "CornerR"
					SetModelParam(paramName, mFlange.CornerR)
				End If

				paramName = "HubTks"
				SetModelParam(paramName, mFlange.hubtks)

				paramName = "HubDia"
				SetModelParam(paramName, mFlange.HubDia)

				' A non-positive hub length falls back to the flange thickness, for example tks 4
				' gives HubLength 4.
				If mFlange.HubLength <= 0 Then
					paramName = "HubLength"
					SetModelParam(paramName, mFlange.tks)
				Else
					paramName = "HubLength"
					SetModelParam(paramName, mFlange.HubLength)
				End If
			End If

			With mFlange.Bolts
				paramName = "BoltOD"
				SetModelParam(paramName, .OD)

				paramName = "BoltNum"
				paramValue = .num
				SetModelParam(paramName, paramValue)

				paramName = "BoltCircleR"
				paramValue = .CircleDia / 2
				SetModelParam(paramName, paramValue)

				' Example: 8 bolts on a 50 diameter circle gives 22.5 degrees = 0.3927, Sin =
				' 0.3827, times radius 25 = 9.57, half the chord between two bolts.
				HalfPitchAngle = 360 / (.num * 2.0#) * Math.PI / 180
				BoltR = .CircleDia / 2
				BoltSideL = Math.Sin(HalfPitchAngle) * BoltR
				paramName = "SideAcrossAngleLength"
				SetModelParam(paramName, BoltSideL)
			End With
		End If
		' Updating before the save makes the saved file carry the new parameter values.
		invDoc.Update()
		oInv.SaveDoc(invDoc, FileName, False, False)
	End Sub

	''' <summary>
	''' Finds the parameter by name in mParams, sets its units to cm, then writes the value.
	''' </summary>
	Private Sub SetModelParam(ByRef ParaName As String, ByRef NewValue As Double)
		Dim paraObj As ModelParameter = mParams.Item(ParaName)
		With paraObj
			.Units = "cm"
			.Value = NewValue
		End With
	End Sub
End Class
