''' <summary>
''' Builds the shell assembly from the children of one tree node, matching each child by name to a
''' flange set, saddle, expansion joint, shell cylinder, reducer, kettle or nozzle set. For saddles,
''' the expansion joint and shell parts, the part file is rebuilt only when the node is selected,
''' but its file and placement are queued in partInfos either way. The saddle, expansion joint and
''' cylinder creators are fetched once and reused for every child, and all of them read from the
''' shell data taken from gExchanger.Shell. Once every child has been visited, the queued parts are
''' inserted into the assembly in a single call. Errors in one child are caught for that child
''' alone, and errors outside the loop are wrapped and rethrown.
''' </summary>
Friend Class CShellAsm
    Implements IInventor
    Private mShell As tagSHELL
    Friend Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create


        Dim CApp As CApplication = param.CApp
        Dim tvNode As CTreeNode = param.Node

        ' Without a parent node there is nothing to assemble, so the method returns before
        ' touching the UI form or the assembly.
        If tvNode Is Nothing Then
            Return
        End If

        Dim rNode As CTreeNode
        Dim partInfos As New CPartInfos

        Dim myDrawing As InventorDrawing
        Dim i As Integer

        Try
            ' The UI form supplies both the background worker used for progress and cancellation
            ' and, through GetFilename, the file name for each node.
            myDrawing = CApp.UIForm
            Dim param1 As ParameterForCreate
            ' The shell data is taken from gExchanger.Shell once, before any child is processed.
            mShell = gExchanger.Shell

            Dim SaddleCreator, ExpjCreator, CylinderCreator As IInventor


            ' The creators are fetched once before the loop and reused for every child node.
            SaddleCreator = GetSaddle2()
            ExpjCreator = GetExpj()
            CylinderCreator = GetShellCylinder()
            For Each rNode In tvNode.Children
                ' A failure in one node is caught and shown here so the remaining nodes are still
                ' processed. Anything that node had not yet added to partInfos is left out of the
                ' assembly.
                Try
                    ' Progress is reported and the node marked only for selected children.
                    ' Unselected children still reach the Select Case below, so their existing
                    ' files are still placed in the assembly.
                    If rNode.IsSelected Then
                        myDrawing.BGWorker.ReportProgress(1, "Creating " & rNode.Text & "...")
                        rNode.IsSelectedItem = True
                    End If

                    Select Case rNode.Name

                        ' The front and rear flange sets both go through CreateFlangeSet with the
                        ' shell's flange data, passing 0 and 180 respectively as the last
                        ' argument.
                        Case "SFFlange"
                            CreateFlangeSet(CApp, partInfos, rNode, mShell.FrontFlange, 0)

                        Case "SRFlange"
                            CreateFlangeSet(CApp, partInfos, rNode, mShell.RearFlange, 180)

                        Case ("SADDLE1")
                            ' Saddle n passes ID n, so CSaddle2 reads angleLoc(n - 1), matching
                            ' the Posi(n - 1) used for its placement here. The same mShell.Saddle
                            ' record serves all four saddles.
                            If rNode.IsSelected Then
                                param1 = New ParameterForCreate
                                param1.CApp = CApp
                                param1.Obj = mShell.Saddle
                                param1.FileName = myDrawing.GetFilename(rNode)
                                param1.ID = 1
                                SaddleCreator.Create(param1)

                            End If
                            ' Saddle 1 alone gets 180 as the fifth partInfos argument unless the
                            ' support type is SUPPORT_HORI; saddles 2 to 4 always get 0.
                            If mShell.Saddle.Type <> eSUPPORTTYPE.SUPPORT_HORI Then
                                partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Saddle.Posi(0).Dist, mShell.Saddle.Posi(0).YOff, 180, 0, "", "")
                            Else
                                partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Saddle.Posi(0).Dist, mShell.Saddle.Posi(0).YOff, 0, 0, "", "")
                            End If

                        Case "SADDLE2"

                            If rNode.IsSelected Then
                                param1 = New ParameterForCreate
                                param1.CApp = CApp
                                param1.Obj = mShell.Saddle
                                param1.FileName = myDrawing.GetFilename(rNode)
                                param1.ID = 2
                                SaddleCreator.Create(param1)

                            End If
                            partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Saddle.Posi(1).Dist, mShell.Saddle.Posi(1).YOff, 0, 0, "", "")
                        Case "SADDLE3"

                            If rNode.IsSelected Then
                                param1 = New ParameterForCreate
                                param1.CApp = CApp
                                param1.Obj = mShell.Saddle
                                param1.FileName = myDrawing.GetFilename(rNode)
                                param1.ID = 3
                                SaddleCreator.Create(param1)


                            End If
                            partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Saddle.Posi(2).Dist, mShell.Saddle.Posi(2).YOff, 0, 0, "", "")

                        Case "SADDLE4"
                            If rNode.IsSelected Then
                                param1 = New ParameterForCreate
                                param1.CApp = CApp
                                param1.Obj = mShell.Saddle
                                param1.FileName = myDrawing.GetFilename(rNode)
                                param1.ID = 4
                                SaddleCreator.Create(param1)
                            End If
                            partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Saddle.Posi(3).Dist, mShell.Saddle.Posi(3).YOff, 0, 0, "", "")
                        Case "EXPJ"
                            If rNode.IsSelected Then
                                param1 = New ParameterForCreate
                                param1.CApp = CApp
                                param1.Obj = mShell.Cylinder.Expj
                                param1.FileName = myDrawing.GetFilename(rNode)
                                ExpjCreator.Create(param1)
                            End If
                            ' The expansion joint file is queued at Expj.Posi.Dist. For BELLOWTYPE
                            ' that single entry is all, because GoTo jumps to the label at the end
                            ' of this node's Try.
                            partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Expj.Posi.Dist, 0, 0, 0, "", "")
                            If mShell.Cylinder.Expj.Type = eEXPJTYPE.BELLOWTYPE Then
                                GoTo Continue_rNode
                            End If
                            ' Every other joint type queues the same file a second time, at
                            ' Cylinder2's position and with 180 in the fifth argument.
                            partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Cylinder2.Posi.Dist, 0, 180, 0, "", "")
                        Case Else
                            ' Substring(0, 5) throws for names shorter than five characters, in
                            ' which case the inner Catch reports that node and the loop moves on.
                            ' Names that match neither prefix add nothing to partInfos.
                            If rNode.Name.Substring(0, 5) = "SHELL" Then
                                Select Case rNode.Name

                                    Case "SHELLCYL1"

                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            ' The cylinder type tells CShellCylinder which part of
                                            ' mShell.Cylinder to build and which template to open;
                                            ' param.CApp is the same object as CApp.
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_CYLINDER1
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If
                                        ' Each shell part is queued at its own Posi.Dist with 0 in
                                        ' the other numeric slots, whether or not it was rebuilt.
                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Cylinder1.Posi.Dist, 0, 0, 0, "", "")
                                    Case "SHELLCYL2"
                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_CYLINDER2
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If
                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Cylinder2.Posi.Dist, 0, 0, 0, "", "")
                                    Case "SHELLRED1"
                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_REDUCER1
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If

                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Reducer1.Posi.Dist, 0, 0, 0, "", "")
                                    Case "SHELLRED2"
                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_REDUCER2
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If
                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Reducer2.Posi.Dist, 0, 0, 0, "", "")
                                    Case "SHELLKET"
                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_KETTLE
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If
                                        ' Among the shell parts, only the kettle is placed with
                                        ' its YOff offset.
                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Kettle.Posi.Dist, mShell.Cylinder.Kettle.Posi.YOff, 0, 0, "", "")
                                    Case "SHELLOUTER"
                                        If rNode.IsSelected Then
                                            param1 = New ParameterForCreate
                                            param1.E_SHELLCYLINDERTYPE = eSHELLCYLINDERTYPE.SHELL_EXPJOUTER
                                            param1.CApp = param.CApp
                                            param1.Obj = mShell.Cylinder
                                            param1.FileName = myDrawing.GetFilename(rNode)
                                            CylinderCreator.Create(param1)
                                        End If
                                        partInfos.Add(myDrawing.GetFilename(rNode), rNode.Text, mShell.Cylinder.Expj.OuterCylinder.Posi.Dist, 0, 0, 0, "", "")

                                End Select


                            ElseIf rNode.Name.Substring(0, 4) = "NOZZ" Then

                                ' The nozzle number is read from index 6 of the name onward and is
                                ' 1-based, so a name whose characters from index 6 are "12"
                                ' selects gExchanger.Nozzles(11). Text that is not numeric throws
                                ' and is reported for this node only.
                                i = Convert.ToInt32(rNode.Name.Substring(6))
                                CreateNozzleSet(CApp, partInfos, rNode, gExchanger.Nozzles(i - 1))
                            End If
                    End Select
' Target of the BELLOWTYPE jump. It sits inside the Try, so the jump stays within this node's
' handler.
Continue_rNode:
                Catch ex As Exception
                    ' A cancelled run fails on purpose and is not reported node by node.
                    If Not myDrawing.BGWorker.CancellationPending Then MsgBox("Can not create " & rNode.Text & ": " & ex.GetBaseException().Message, MsgBoxStyle.Critical)
                End Try
            Next rNode

            'finally write the assembly
            CApp.InsertDocstoAssembly(tvNode, partInfos)
        Catch ex As Exception
            ' Any failure outside a single node, including the assembly insert, is rethrown
            ' wrapped, so the caller sees the original exception as InnerException.
            Throw New Exception("Encounter exception in CShellAsm.Create() function", ex)
        End Try


    End Sub

End Class
