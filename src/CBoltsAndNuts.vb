' Builds stud and nut parts for each bolted joint of the exchanger in gExchanger and places them
' in one assembly. Create visits the joints in a fixed order: front head to shell flange, front
' cover, the rear head joints chosen by rear head type, then the rear cover. For each joint it
' computes an axial position (BoltTks) and a grip length (BoltLen) from flange, ring, recess and
' gasket thicknesses, then calls InsertBolts. InsertBolts creates the assembly on its first call
' and keeps it in AssmDoc, so later calls add to the same assembly. The assembly is saved once at
' the end, or inside the S/T branch before it returns early.
Imports Inventor
Imports ATVBEXStructure

Friend Class CBoltsAndNuts
	Implements IInventor
	''' <summary>
	''' Shared by every InsertBolts call; it is created on first use and never cleared here, so a
	''' second Create on the same instance adds to the same assembly.
	''' </summary>
	Private AssmDoc As Inventor.AssemblyDocument

	Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
		Dim oInv As CApplication = param.CApp
		Dim Node As CTreeNode = param.Node
		Dim BoltTks, BoltLen As Double
		Dim HomeForm As InventorDrawing = oInv.UIForm
		' Nothing is made for a missing or unselected node.
		If Node Is Nothing OrElse Node.IsSelected = False Then Exit Sub
		HomeForm.BGWorker.ReportProgress(1, "Creating bolts and nuts ...")
		Node.IsSelectedItem = True
		Dim tks, ZShift As Double
		ZShift = 0.0#
		tks = 0.0#
		Try
			Select Case gExchanger.FrontHeadType
				' Every front head type except N gets the front head to shell flange joint.
				Case Is <> eFRONTHEADTYPE.TEMA_N_FRONT
					With gExchanger
						'Front head and shell flange
						ZShift = .Shell.FrontFlange.tks + .Shell.FrontFlange.ringTks - .Shell.FrontFlange.recessDepth
						If .Shell.FrontFlange.ringTks > 0 Then ZShift -= .FrontTS.recessGaskID(1).tks
						tks = .FrontHead.TSFlange.tks + .FrontHead.TSFlange.ringTks - .FrontHead.TSFlange.recessDepth
						' With a back flange the span is tubesheet plus back flange, for example 6
						' + 3 = 9; otherwise it is tubesheet minus gasket plus ZShift.
						If .FrontHead.BackFlange.tks > 0 Then
							BoltTks = .FrontTS.tks + .FrontHead.BackFlange.tks
						Else
							BoltTks = .FrontTS.tks - .FrontTS.recessGaskID(1).tks + ZShift
						End If
						BoltLen = tks + BoltTks
						InsertBolts(oInv, .FrontHead.TSFlange.Bolts, BoltTks, BoltLen, " front head and shell flange")
					End With
			End Select

			Select Case gExchanger.FrontHead.Cover.Type
				Case eHEADCOVERTYPE.COVER_BOLTED
					'Front head and cover flange
					With gExchanger.FrontHead
						ZShift = .CoverFlange.tks + .CoverFlange.ringTks
						BoltLen = ZShift + .Cover.tks - .CoverFlange.recessDepth
						BoltTks = (.TSFlange.ExtendedLength + .Cylinder.length + .CoverFlange.ExtendedLength - gExchanger.FrontHead.TSFlange.recessDepth) - ZShift
						' BoltTks is negated here, so InsertBolts places these studs on the
						' negative side of the assembly X axis.
						InsertBolts(oInv, .CoverFlange.Bolts, -BoltTks, BoltLen, " front head and cover flange")
					End With
			End Select
			Select Case gExchanger.RearHeadType
				' N and U rear heads get no rear head joint here; only the rear cover check below
				' can still add bolts.
				Case eREARHEADTYPE.TEMA_N_REAR, eREARHEADTYPE.TEMA_U_REAR
				' S and T heads save the assembly and leave Create, so the rear cover check is
				' skipped for them.
				Case eREARHEADTYPE.TEMA_S_REAR, eREARHEADTYPE.TEMA_T_REAR
					With gExchanger
						'Rear head and shell flange
						ZShift = .RearHead.TSFlange.tks + .RearHead.TSFlange.ringTks
						BoltLen = .RearTS.tks - .RearTS.recessGaskID(1).tks - .RearTS.recessGaskOD(0).tks _
							+ ZShift + .RearHead.BackFlange.tks
						BoltLen = ZShift + .RearHead.BackFlange.tks + .RearTS.tks - .RearHead.TSFlange.recessDepth - .RearHead.BackFlange.recessDepth
						BoltTks = .RearHead.Posi.Dist + .RearTS.tks + ZShift
						BoltTks = .RearHead.Posi.Dist + ZShift - .RearHead.TSFlange.recessDepth
						InsertBolts(oInv, .RearHead.TSFlange.Bolts, BoltTks, BoltLen, " shell and rear head flange")
						'Shell and shell cover flange
						If .ShellType <> eSHELLTYPE.TEMA_K_SHELL Then
							ZShift = .Shell.RearFlange.tks + .Shell.RearFlange.ringTks
							tks = .ShellCover.TSFlange.tks + .ShellCover.TSFlange.ringTks - .ShellCover.TSFlange.recessDepth
							BoltLen = ZShift + tks
							' Rear-side positions are measured from oInv.GetShellAndTSLength()
							' plus the flange stack.
							BoltTks = oInv.GetShellAndTSLength() + tks
							InsertBolts(oInv, .Shell.RearFlange.Bolts, BoltTks, BoltLen, " shell and shell cover flange")
						End If
						If Not AssmDoc Is Nothing Then oInv.SaveDoc(AssmDoc, CStr(HomeForm.GetFilename(Node)), True, False)
					End With
					Exit Sub
				Case eREARHEADTYPE.TEMA_W_REAR
					With gExchanger
						'Rear head and shell flange
						ZShift = .RearHead.TSFlange.tks + .RearHead.TSFlange.ringTks
						tks = .Shell.RearFlange.tks + .Shell.RearFlange.ringTks
						BoltTks = oInv.GetShellAndTSLength() + ZShift
						BoltLen = ZShift + tks
						InsertBolts(oInv, .RearHead.TSFlange.Bolts, BoltTks, BoltLen, " shell and rear head flange")
					End With
				Case Else
					With gExchanger
						'Rear head and shell flange
						ZShift = .RearHead.TSFlange.tks + .RearHead.TSFlange.ringTks
						tks = .Shell.RearFlange.tks + .Shell.RearFlange.ringTks
						BoltTks = oInv.GetShellAndTSLength() + ZShift - .RearTS.recessGaskID(0).tks
						BoltLen = .RearTS.tks - .RearTS.recessGaskID(0).tks - .RearTS.recessGaskID(1).tks + ZShift + tks + .RearHead.BackFlange.tks
						' With a ring on the rear head flange, the position no longer subtracts
						' the gasket, and the grip loses its recessGaskID(1) term.
						If .RearHead.TSFlange.ringTks > 0 Then
							BoltTks = oInv.GetShellAndTSLength() + ZShift
							BoltLen = .RearTS.tks + ZShift + tks + .RearHead.BackFlange.tks - .RearTS.recessGaskID(0).tks
						End If
						InsertBolts(oInv, .RearHead.TSFlange.Bolts, BoltTks, BoltLen, " shell and rear head flange")
					End With
			End Select

			Select Case gExchanger.RearHead.Cover.Type
				Case eHEADCOVERTYPE.COVER_BOLTED
					'Rear head and cover flange
					With gExchanger.RearHead
						ZShift = .CoverFlange.tks + .CoverFlange.ringTks
						BoltLen = ZShift + .Cover.tks - .CoverFlange.recessDepth
						BoltTks = oInv.GetShellAndTSLength() + .TSFlange.ExtendedLength - .TSFlange.recessDepth + .Cylinder.length + .CoverFlange.ExtendedLength - .CoverFlange.recessDepth + .Cover.tks
						' An N rear head replaces the position with one that leaves out the TS
						' flange extended length and recess and subtracts the rear tubesheet
						' gasket.
						If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_N_REAR Then
							BoltTks = oInv.GetShellAndTSLength() - gExchanger.RearTS.recessGaskID(0).tks + .Cylinder.length + .CoverFlange.ExtendedLength + .Cover.tks
						End If
						' With a cover ring the position leaves out the cover flange recess, and
						' this also replaces the N-head value set above.
						If gExchanger.RearHead.CoverFlange.ringTks > 0 Then
							BoltLen = ZShift + .Cover.tks - .CoverFlange.recessDepth
							BoltTks = oInv.GetShellAndTSLength() + .TSFlange.ExtendedLength + .Cylinder.length + .CoverFlange.ExtendedLength - .TSFlange.recessDepth + .Cover.tks
						End If
						InsertBolts(oInv, .CoverFlange.Bolts, BoltTks, BoltLen, " rear head and cover flange")
					End With
			End Select
			If Not AssmDoc Is Nothing Then oInv.SaveDoc(AssmDoc, CStr(HomeForm.GetFilename(Node)), True, False)
		Catch ex As Exception
			' Any failure is rethrown with the original exception kept as its InnerException.
			Throw New Exception("Encounter exception in CBoltsAndNuts.Create function", ex)
		End Try
	End Sub
	''' <summary>
	''' ZShift is the joint's X position in the assembly and tks is the grip length; each call saves
	''' its own stud and nut files and adds three occurrences per bolt.
	''' </summary>
	Private Sub InsertBolts(ByRef oInv As CApplication, ByRef Bolts As tagBOLTS, ByRef ZShift As Double, ByRef tks As Double, ByRef PartPrefix As String)
		Dim HomeForm As InventorDrawing = oInv.UIForm
		Dim invApp As Inventor.Application
		If AssmDoc Is Nothing Then AssmDoc = oInv.CreateAssemblyDoc
		Dim oOccs As Inventor.ComponentOccurrences
		oOccs = AssmDoc.ComponentDefinition.Occurrences
		invApp = AssmDoc.Parent

		Dim X, Y As Double
		Const NutHeadTks As Double = 0.65625

		Dim D, L As Integer
		Dim BoltZ As Double
		' Example: OD 2 and grip 10 give 2 * (2 * 1.75 * 0.375 + 0.3) = 3.225, so BoltZ is 13.225.
		BoltZ = tks + 2 * (Bolts.OD * 1.75 * 0.375 + 0.3)
		' Sizes in the names are tenths, rounded: OD 2 gives D 20 and BoltZ 13.225 gives L 132, so
		' the stud file is named with M20x132.
		D = Math.Round(Bolts.OD * 10, 0)
		L = Math.Round(BoltZ * 10, 0)
		' PartPrefix differs for each joint, so joints of equal size still get separate files.
		Dim PartName As String = HomeForm.GetFilePrefix() & PartPrefix & " M" & D & "x" & L & " bolt.ipt"
		Dim NutName As String = HomeForm.GetFilePrefix() & PartPrefix & " M1" & D & " nut.ipt"
		Dim oneDoc As Inventor.PartDocument
		Dim FilePath As String = gTemplatePath & "studseed.ipt"
		' The seed part is opened without a visible window.
		oneDoc = invApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, FilePath, False)
		Dim pParam As Inventor.ModelParameter
		pParam = oneDoc.ComponentDefinition.Parameters.ModelParameters.Item("Diameter")
		With pParam
			.Units = "cm"
			.Value = Bolts.OD
		End With
		pParam = oneDoc.ComponentDefinition.Parameters.ModelParameters.Item("ShaftLength")
		With pParam
			.Units = "cm"
			.Value = BoltZ
		End With
		oneDoc.Update()
		PartName = HomeForm.GetFilePrefix() & PartPrefix & " M" & D & "x" & L & " bolt.ipt"
		oInv.SaveDoc(oneDoc, PartName, False, False)

		oneDoc = Nothing
		FilePath = gTemplatePath & "nutseed.ipt"
		oneDoc = invApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, FilePath, False)
		pParam = oneDoc.ComponentDefinition.Parameters.ModelParameters.Item("Diameter")
		With pParam
			.Units = "cm"
			.Value = Bolts.OD
		End With
		oneDoc.Update()
		' The file placed in the assembly below is the nut saved under this name.
		NutName = HomeForm.GetFilePrefix() & PartPrefix & " M1 " & D & " nut.ipt"
		oInv.SaveDoc(oneDoc, NutName, False, False)

		Dim intNum As Short = Bolts.num
		Dim I1 As Short
		Dim Spacing, SpacingAngle, NutOffset As Double
		' Example: 8 bolts give a 45 degree spacing, and the first bolt sits at 112.5 degrees, so
		' the bolts lie either side of the 90 degree direction.
		Spacing = 2 * DataType.PI / intNum
		SpacingAngle = DataType.PI / 2 + Spacing / 2
		' Example: OD 2 gives NutOffset 0.65625 * 1.8 = 1.18125.
		NutOffset = NutHeadTks * (Bolts.OD - 0.2)
		Dim tg As Inventor.TransientGeometry
		Dim Matrix As Inventor.Matrix
		Dim cenDia As Integer
		' Converting to Integer rounds the bolt circle, so 50.6 places bolts on a 51 diameter
		' circle.
		cenDia = Bolts.CircleDia
		With invApp
			tg = .TransientGeometry
			Matrix = tg.CreateMatrix()
			For I1 = 0 To intNum - 1
				X = cenDia / 2 * Math.Cos(SpacingAngle)
				Y = cenDia / 2 * Math.Sin(SpacingAngle)

				' Each bolt resets the matrix to a quarter turn about Y, so the stud runs along X,
				' and the circle point goes into Y and Z.
				Matrix.SetToRotation(DataType.PI / 2, tg.CreateVector(0, 1, 0), tg.CreatePoint(0, 0, 0))
				' With ZShift 0, BoltZ 13.225 and NutOffset 1.18125, the stud goes at 1.48125 and
				' the nuts at -11.44375 and 0.
				Matrix.SetTranslation(tg.CreateVector(ZShift + NutOffset + 0.3, X, Y), False)
				oOccs.Add(PartName, Matrix)
				Matrix.SetTranslation(tg.CreateVector(ZShift - (BoltZ - NutOffset - 0.6), X, Y), False)
				oOccs.Add(NutName, Matrix)
				Matrix.SetTranslation(tg.CreateVector(ZShift, X, Y), False)
				oOccs.Add(NutName, Matrix)
				SpacingAngle = SpacingAngle + Spacing
			Next
		End With

	End Sub
End Class
