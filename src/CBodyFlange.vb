' Builds a body flange part through CApplication.CreateBodyFlange, then overwrites its named model
' parameters from the flange and bolt data, updates the part and saves it. A flange with OD of
' zero or less is skipped. Missing recess, hub radius and hub length values get fallback values,
' and the bolt spacing is turned into the half-chord between neighbouring bolts.
Imports Inventor
Friend Class CBodyFlange
        Implements IInventor
        Private mFlange As tagBODYFLANGE
        Private mParams As ModelParameters

        Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
            Dim _cApp As CApplication = param.CApp
            Dim oParam As Object = param.Obj
            Dim sFileName As String = param.FileName

            Dim Flange As tagBODYFLANGE = If(oParam Is Nothing, New tagBODYFLANGE, CType(oParam, tagBODYFLANGE))


            If Flange.OD <= 0 Then Exit Sub

            mFlange = Flange
            Dim oDoc As PartDocument = _cApp.CreateBodyFlange(mFlange, eFLANGECREATION.CREATE_FLANGE)
            mParams = oDoc.ComponentDefinition.Parameters.ModelParameters
            With mFlange
                SetModelParam("FlangeOD", .OD)
                SetModelParam("FlangeID", .ID)
                SetModelParam("FlangeTks", .tks)
                ' recess depth condition
                If .recessDepth < 0.00001 Or .recessOD < 0.00001 Then
                    ' Instead of zero, the recess gets a tiny positive depth, and its diameter is
                    ' set equal to the bore ID.
                    SetModelParam("RecessDepth", 0.00001)
                    SetModelParam("RecessOD", .ID)
                Else
                    SetModelParam("RecessDepth", .recessDepth)
                    SetModelParam("RecessOD", .recessOD)
                End If
                ' give the hub a radius if it doesn't have one
                Select Case .Type
                    Case eBODYFLANGETYPE.BF_HUB_F5, eBODYFLANGETYPE.BF_HUB_F6
                        If .CornerR <= 0 Then
                            ' A hub without a corner radius gets 0.2.
                            SetModelParam("CornerR", 0.2)
                        Else
                            SetModelParam("CornerR", .CornerR)
                        End If

                        SetModelParam("HubTks", .hubtks)
                        SetModelParam("HubDia", .HubDia)
                        ' hub with no entered height
                        If .HubLength <= 0 Then
                            ' A hub without a length takes the flange thickness.
                            SetModelParam("HubLength", .tks)
                        Else
                            SetModelParam("HubLength", .HubLength)
                        End If
                End Select
            End With
            With mFlange.Bolts
                SetModelParam("BoltOD", .OD)
                SetModelParam("BoltNum", .num)
                SetModelParam("BoltCircleR", .CircleDia / 2)
                ' Half the angle between bolts, in radians. Example: 8 bolts gives 22.5° = 0.3927,
                ' and the half chord between two bolts is Sin(0.3927) times the radius. Zero bolts
                ' gives NaN.
                Dim BoltAcrossAngle As Double = 360 / (.num * 2) * Math.PI / 180
                Dim BoltR As Double = .CircleDia / 2
                ' if only one bolt, it will make a mess up.
                Dim BoltSideL As Double = System.Math.Sin(BoltAcrossAngle) * BoltR
                ' With one bolt the half-angle is 180°, so the value is about zero. With 6 bolts
                ' on a 20 cm circle it is Sin(30°)·10 = 5 cm.
                SetModelParam("SideAcrossAngleLength", BoltSideL)
            End With


            ' The part is updated so the new parameter values are applied before saving.
            oDoc.Update()
            _cApp.SaveDoc(oDoc, sFileName, False, False)
        End Sub
        Private Sub SetModelParam(ByRef ParaName As String, ByRef NewValue As Double)
            Dim oPara As ModelParameter = mParams.Item(ParaName)
            ' Units are set before the value, so the value is read in centimetres; a missing name
            ' fails at Item.
            oPara.Units = "cm"
            oPara.value = NewValue
        End Sub
    End Class
