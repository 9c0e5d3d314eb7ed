' Assembles a head from its tree node. Create walks the node's children and dispatches on each
' child's name after its first two characters. Selected children have their part built through the
' factory creators or the CreateModel helpers. Cylinder, cover and back-flange children are added
' to PartInfos with their placement whether or not they are selected. After the loop, CApplication
' inserts everything gathered into the assembly. A failure on one child is reported and skipped,
' and a failure outside the loop is rethrown wrapped.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Inventor
Friend Class CHeadAsm
    Implements IInventor 'display the parts of a head assembly
    ''' <summary>
    ''' Holds the head passed to Create so the loop can read its parts.
    ''' </summary>
    Dim mHead As tagHEAD
    Friend Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim frm As InventorDrawing
        Dim PartInfos As New CPartInfos
        Dim i As Integer

        Dim cApp As CApplication = param.CApp
        Dim obj As Object = param.Obj
        Dim tsubhead As tagHEAD = obj
        Dim tsubnode As CTreeNode = param.Node

        ' With no tree node there is nothing to place, so the method returns without error.
        If tsubnode Is Nothing Then Exit Sub ' error handling
        Try
            frm = cApp.UIForm
            'display subassemblies & subparts
            mHead = tsubhead

            'Head Asm is just a single level of assembly

            Dim CylinderCreator As IInventor = Factory.GetCylinder()
            ' Each creator is fetched once and reused for every matching child.
            Dim HeadCoverCreator As IInventor = Factory.GetHeadCover()
            Dim CFlangeCreator As IInventor = Factory.GetBodyFlange()


            ' A failure on one child node is caught inside the loop and shown, so the other nodes are
            ' still handled.
            For Each node As CTreeNode In tsubnode.Children
                Try
                    ' Only selected nodes report progress and are marked as the current item.
                    If node.IsSelected Then
                        frm.BGWorker.ReportProgress(1, "Creating " & node.Text & "...")
                        node.IsSelectedItem = True
                    End If
                    ' Dropping the first two characters means a name such as "abCylinder" matches
                    ' "Cylinder". A name shorter than two characters throws here and is caught for
                    ' that node.
                    Select Case node.Name.Substring(2)
                        Case "TSFlange"
                            ' Both flange sets share the same helper and differ only in the last
                            ' argument: 0 here, 180 for the cover flange.
                            CreateModel.CreateFlangeSet(cApp, PartInfos, node, mHead.TSFlange, 0)
                        Case "Cylinder"
                            If node.IsSelected Then
                                Dim param1 As ParameterForCreate = New ParameterForCreate()

                                param1.CApp = cApp
                                param1.Obj = mHead.Cylinder
                                param1.FileName = frm.GetFilename(node)

                                CylinderCreator.Create(param1)
                            End If

                            ' Added even when the node is not selected, so a part already on disk
                            ' is still placed. Only the position distance comes from the head
                            ' data.
                            PartInfos.Add(frm.GetFilename(node), node.Text, mHead.Cylinder.Posi.Dist, 0, 0, 0, "", "")
                        Case "CoverFlange"
                            CreateModel.CreateFlangeSet(cApp, PartInfos, node, mHead.CoverFlange, 180)
                        Case "Cover"
                            If node.IsSelected Then
                                Dim param1 As ParameterForCreate = New ParameterForCreate()

                                param1.CApp = cApp
                                param1.Obj = mHead.Cover
                                param1.FileName = frm.GetFilename(node)

                                HeadCoverCreator.Create(param1)
                            End If

                            ' The cover also passes its YOff, where the cylinder passes 0.
                            PartInfos.Add(frm.GetFilename(node), node.Text, mHead.Cover.Posi.Dist, mHead.Cover.Posi.YOff, 0, 0, "", "")
                        Case "BackFlange"
                            If node.IsSelected Then
                                Dim param1 As ParameterForCreate = New ParameterForCreate()

                                param1.CApp = cApp
                                param1.Obj = mHead.BackFlange
                                param1.FileName = frm.GetFilename(node)

                                CFlangeCreator.Create(param1)
                            End If

                            ' Unlike the cylinder and cover, the back flange passes 180 as the
                            ' fifth value.
                            PartInfos.Add(frm.GetFilename(node), node.Text, mHead.BackFlange.Posi.Dist, 0, 180, 0, "", "")
                        Case Else
                            ' Unrecognised names not starting with "NOZZ" are ignored.
                            If node.Name.Substring(0, 4) = "NOZZ" Then
                                ' The text from the seventh character on is read as a one-based
                                ' index. For example, "3" selects Nozzles(2).
                                i = Convert.ToInt32(node.Name.Substring(6))
                                ' create nozzle
                                CreateModel.CreateNozzleSet(cApp, PartInfos, node, DataType.gExchanger.Nozzles(i - 1))
                            End If
                    End Select
                Catch ex As Exception
                    ' A cancelled run fails on purpose and is not reported node by node.
                    If Not frm.BGWorker.CancellationPending Then MsgBox("Can not create " & node.Text & ": " & ex.GetBaseException().Message, MsgBoxStyle.Critical)
                End Try
            Next
            ' Runs after every child, with the entries gathered so far. Nodes that failed before
            ' their Add are left out.
            cApp.InsertDocstoAssembly(tsubnode, PartInfos)
        Catch ex As Exception
            ' The original error is kept as the inner exception.
            Throw New Exception("Encounter exception in CHeadAsm.Create function", ex)
        End Try
    End Sub
End Class
