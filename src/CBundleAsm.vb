' Builds the tube bundle assembly from the node's children. For each child named FRONTTS, REARTS,
' BAFFLES or BUNDLE that is selected and passes its size check, a builder from Factory creates the
' part file. The file, its text and its placement are then recorded in a CPartInfos list. After
' the loop, the recorded parts are inserted into the node's assembly through InsertDocstoAssembly,
' but only when at least one part was recorded. Each child has its own error handler, so one
' failure does not stop the others.
Imports ATVBEXStructure

Friend Class CBundleAsm
	Implements IInventor

	Dim mShell As tagSHELL
	Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
		Dim Children As System.Collections.Generic.List(Of CTreeNode)
		Dim xChild As CTreeNode

		Dim HomeForm As InventorDrawing

		Dim obj As IInventor

		Dim PartInfos As New CPartInfos
		Dim oInv As CApplication = param.CApp
		Dim Node As CTreeNode = param.Node
		If Node Is Nothing Then Return
		Try
			HomeForm = oInv.UIForm
			Children = Node.Children
			For Each xChild In Children
				' A failure in one child is shown and the loop moves on. That part is not
				' recorded because Add follows Create.
				Try
					' Progress is reported for every selected child, including names this method
					' does not build.
					If xChild.IsSelected = True Then
						HomeForm.BGWorker.ReportProgress(1, "Creating " & xChild.Text & "...")
						xChild.IsSelectedItem = True
					End If
					Select Case xChild.Name
						Case "FRONTTS"
							If xChild.IsSelected = True Then
								obj = Factory.GetTubesheet2()
								Dim TS As tagTUBESHEET = gExchanger.FrontTS
								Dim OptionNode As CTreeNode
								' The tubesheet is built only when its thickness minus both recess
								' gaskets stays positive, for example 5 - 0.3 - 0.3 = 4.4.
								If TS.tks - TS.recessGaskID(1).tks - TS.recessGaskOD(1).tks > 0 Then
									OptionNode = xChild.GetTreeNodeByName("FRONTTSOPT")
									If Not OptionNode Is Nothing Then
										Dim param1 As New ParameterForCreate
										param1.CApp = oInv
										param1.Obj = gExchanger.FrontTS
										param1.FileName = HomeForm.GetFilename(xChild)
										param1.Location = "FRONT"
										' The option child's selection is passed on as the
										' tube-hole flag.
										param1.IsCreateTubeHoles = OptionNode.IsSelected
										obj.Create(param1)
									End If
									' The front tubesheet is recorded with zero offset and zero
									' angle values.
									PartInfos.Add(HomeForm.GetFilename(xChild), _
									xChild.Text, 0.0#, 0.0#, 0.0#, 0, "", "")

								End If
							End If
						Case "REARTS"
							If xChild.IsSelected Then
								obj = Factory.GetTubesheet2()
								Dim TS As tagTUBESHEET = gExchanger.RearTS
								If TS.tks - TS.recessGaskID(1).tks - TS.recessGaskOD(1).tks > 0 Then
									Dim OptionNode As CTreeNode
									OptionNode = xChild.GetTreeNodeByName("REARTSOPT")
									If Not OptionNode Is Nothing Then
										Dim param1 As New ParameterForCreate
										param1.CApp = oInv
										param1.Obj = gExchanger.RearTS
										param1.FileName = HomeForm.GetFilename(xChild)
										param1.Location = "REAR"
										param1.IsCreateTubeHoles = OptionNode.IsSelected
										obj.Create(param1)
										' The rear tubesheet is recorded with RearTS.Posi.Dist and
										' 180 where the front one has zeros.
										PartInfos.Add(HomeForm.GetFilename(xChild), _
										xChild.Text, gExchanger.RearTS.Posi.Dist, 0.0#, 180.0#, 0, "", "")
									End If
								End If
							End If
						Case "BAFFLES"
							obj = Factory.GetBaffles2()
							' Baffles are built only when at least one baffle is defined.
							If xChild.IsSelected AndAlso gExchanger.baffles.num > 0 Then
								Dim OptionNode As CTreeNode
								OptionNode = xChild.GetTreeNodeByName("BAFFLESOPT")
								If Not OptionNode Is Nothing Then
									Dim param1 As New ParameterForCreate
									param1.CApp = oInv
									param1.FileName = HomeForm.GetFilename(xChild)
									param1.IsCreateTubeHoles = OptionNode.IsSelected
									obj.Create(param1)
									PartInfos.Add(HomeForm.GetFilename(xChild), _
									xChild.Text, 0.0#, 0.0#, 0.0#, 0, "", "")
								End If
							End If
						Case "BUNDLE"
							If xChild.IsSelected Then
								obj = Factory.GetTubes()
								' The bundle is built only when there are tubes.
								If CreateModel.GetNumOfTubes > 0 Then
									Dim param1 As New ParameterForCreate
									param1.CApp = oInv
									param1.FileName = HomeForm.GetFilename(xChild)
									obj.Create(param1)
									' Example: Tubes.Dist 10 with a 0.3 front gasket places the
									' bundle at 9.7.
									Dim BundleDist As Double = gExchanger.Tubes.Dist - gExchanger.FrontTS.recessGaskID(0).tks
									PartInfos.Add(HomeForm.GetFilename(xChild), _
												  xChild.Text, BundleDist, 0.0#, 0.0#, 0, "", "")
								End If
							End If
					End Select
				Catch ex As Exception
					' A cancelled run fails on purpose and is not reported node by node.
					If Not HomeForm.BGWorker.CancellationPending Then MsgBox("Can not create " & xChild.Text & ": " & ex.GetBaseException().Message, MsgBoxStyle.Critical)
				End Try

			Next
			' The assembly is touched only when a part was recorded.
			If PartInfos.Count > 0 Then oInv.InsertDocstoAssembly(Node, PartInfos)
		Catch ex As Exception
			Throw New Exception("Encounter exception in CBundleAsm.Create function", ex)
		End Try

	End Sub
End Class
