' Defines the switches and data records used to build heat-exchanger parts, and CreateModel, whose
' shared helpers drive part creation. CreateFlangeSet and CreateNozzleSet each get a creator from
' Factory and one ParameterForCreate object. They reuse that object for every sub-part, changing
' only the file name and the creation enum. They call Create only when the tree node is selected.
' Every part they consider still gets a placement entry in PartInfos. Sub-part file names come
' from the node's file name with its last four characters replaced by a suffix.
Imports ATVBEXStructure
Imports DORLAZAInterfaces
Imports Inventor
Public Enum eSHELLSIDE
    SHELL_FRONT
    SHELL_BACK
    SHELL_BOTH
    SHELL_CENTER
End Enum
''' <summary>
''' Chooses which solid the nozzle creator builds from one tagNOZZLE; CreateNozzleSet passes the
''' nozzle, pad, dome and dome-pad values in that order.
''' </summary>
Public Enum eNOZZLECREATION
    CREATE_NOZZLE = 0
    CREATE_CYLINDER
    CREATE_NOZZLE_PAD
    CREATE_CYLINDER_PAD
    CREATE_DOME
    CREATE_DOME_PAD
End Enum
''' <summary>
''' CreateFlangeSet builds the flange with CREATE_FLANGE and, when the flange has a ring, the lap
''' joint ring with CREATE_LAPJOINTRING.
''' </summary>
Public Enum eFLANGECREATION
    CREATE_FLANGE = 0
    CREATE_LAPJOINTRING
End Enum
Public Enum ePADCREATION
    CREATE_NOZZLE_PAD = 0
    CREATE_DOME_PAD
End Enum

Public Structure tagCYLINDERPAD
    Public Pad As tagNOZZLE
    Public Shell As tagCYLINDER
End Structure

Public Structure tagNOZZLEPAD
    Public Pad As tagNOZZLE
    Public Body As tagKETTLEREDUCER
End Structure

Public Structure tagFRUSTUMPAD
    Public Pad As tagNOZZLE
    Public Body As tagKETTLEREDUCER
End Structure

Public Structure tagDOMEPAD
    Public Pad As tagNOZZLE
    Public Body As tagNOZZLEDOME
End Structure

Public Structure tagBELT
    Public Dist As Double
    Public Posi As tagASSEMBLY_POSITION
    Public Type As eBELTTYPE
    Public MatID As Integer
    Public CornerR As Double
    Public OD, tks As Double
    Public CylinderOD As Double
    Public length As Double
    ''' <summary>
    ''' VBFixedArray does not allocate the array inside a structure, so NozzNum stays Nothing until
    ''' Initialize runs.
    ''' </summary>
    <VBFixedArray(9)> Public NozzNum() As Short
    Public Sub Initialize()
        ' Bounds 0 to 9 give ten slots.
        ReDim NozzNum(9)
    End Sub
End Structure

Public Structure tagEXPJ
    Public Dist As Double
    Public Posi As tagASSEMBLY_POSITION
    Public Type As eEXPJTYPE
    Public MatID As Integer
    Public length, ShellOD, tks As Double
    Public flexLength As Double
    Public Radius As Double
    Public num As Short
    Public OD As Double
    Public OuterR, InnerR As Double
    Public BotLength As Double
    Public TopLength As Double
    Public OuterCylinder As tagCYLINDER
    ''' <summary>
    ''' Delegates to the nested cylinder so its NozzNum array is allocated too; calling this is
    ''' required before that array is used.
    ''' </summary>
    Public Sub Initialize()
        OuterCylinder.Initialize()
    End Sub
End Structure

Public Class CreateModel
    Public Shared Sub UpdateView(ByRef oView As Inventor.View)
        With oView.Camera
            .ViewOrientationType = ViewOrientationTypeEnum.kIsoTopRightViewOrientation
            ' Apply is needed for the new orientation to show in the view.
            .Apply()
        End With
    End Sub

    ''' <summary>
    ''' Params is late-bound, so an unknown parameter name fails only at run time; the units are set
    ''' to cm before the value is assigned.
    ''' </summary>
    Public Shared Sub SetParam(ByRef Params As Object, ByRef ParaName As String, ByRef NewValue As Double)
        With Params(ParaName)
            .Units = "cm"
            .Value = NewValue
        End With
    End Sub

    ''' <summary>
    ''' Sums every positive entry in the whole NumPerRow array, not just the first Rows entries;
    ''' zero and negative entries are skipped. For example, {12, 14, 0, -1} gives 26.
    ''' </summary>
    Public Shared Function GetNumOfTubes() As Integer
        Dim total As Integer = 0
        Dim num As Integer
        For Each num In DataType.gExchanger.Tubes.NumPerRow
            If num > 0 Then
                total = total + num
            End If
        Next
        GetNumOfTubes = total
    End Function

    ''' <summary>
    ''' The flange entry is offset by the ring thickness away from the flange position, and the ring
    ''' sits at the position itself. For example, with Dist 100 and ringTks 2, the flange goes at 98
    ''' when Rotation is 180 and at 102 otherwise.
    ''' </summary>
    Public Shared Sub CreateFlangeSet(ByRef oInv As CApplication, ByRef PartInfos As CPartInfos, ByRef Node As CTreeNode, ByRef Flange As tagBODYFLANGE, Optional ByRef Rotation As Double = 0)
        Dim FileName As String
        Dim inv As IInventor = Factory.GetBodyFlange2()
        FileName = CStr(oInv.UIForm.GetFilename(Node))
        Dim RingFileName As String
        Dim param As New ParameterForCreate
        ' An unselected node skips creation but is still added to PartInfos below, so its existing
        ' file is placed in the assembly.
        If Node.IsSelected Then
            param.CApp = oInv
            param.Obj = Flange
            param.FileName = FileName
            param.E_FLANGECREATION = eFLANGECREATION.CREATE_FLANGE
            inv.Create(param)
        End If
        If Rotation = 180 Then
            PartInfos.Add(FileName, Node.Text, Flange.Posi.Dist - Flange.ringTks, 0, Rotation, 0, "", "")
        Else
            PartInfos.Add(FileName, Node.Text, Flange.Posi.Dist + Flange.ringTks, 0, Rotation, 0, "", "")
        End If
        If Flange.ringOD > 0 Then
            ' Assumes a four-character extension such as ".ipt": "F1.ipt" becomes "F1 LJR.ipt".
            RingFileName = Left(FileName, Len(FileName) - 4) & " LJR.ipt"
            If Node.IsSelected Then
                param.CApp = oInv
                param.Obj = Flange
                param.FileName = RingFileName
                param.E_FLANGECREATION = eFLANGECREATION.CREATE_LAPJOINTRING
                inv.Create(param)
            End If
            PartInfos.Add(RingFileName, Node.Text, Flange.Posi.Dist, 0, Rotation, 0, "", "")
        End If
    End Sub

    Public Shared Sub CreateNozzleSet(ByRef oInv As CApplication, ByRef PartInfos As CPartInfos, ByRef Node As CTreeNode, ByRef Nozz As tagNOZZLE)
        Dim FileName As String
        Dim inv As IInventor = Factory.GetNozzle2()
        FileName = CStr(oInv.UIForm.GetFilename(Node))
        Dim PartFileName As String
        Dim param As New ParameterForCreate
        If Node.IsSelected Then
            param.CApp = oInv
            param.Obj = Nozz
            param.FileName = FileName
            param.E_NOZZLECREATION = eNOZZLECREATION.CREATE_NOZZLE
            inv.Create(param)
        End If
        ' Nozzles with HeadLoc 1, 2 or 3 are placed unrotated; any other value uses Posi.Rotation.
        If Nozz.HeadLoc = 1 Or Nozz.HeadLoc = 2 Or Nozz.HeadLoc = 3 Then
            PartInfos.Add(FileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, 0, 0, "", "")
        Else
            PartInfos.Add(FileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, Nozz.Posi.Rotation, 0, "", "")
        End If
        ' A pad is built only when it is wider than the nozzle, and it gets the same rotation rule
        ' as the nozzle.
        If Nozz.Pad.OD > Nozz.OD Then
            PartFileName = Left(FileName, Len(FileName) - 4) & " pad.ipt"
            If Node.IsSelected Then
                param.CApp = oInv
                param.Obj = Nozz
                param.FileName = PartFileName
                param.E_NOZZLECREATION = eNOZZLECREATION.CREATE_NOZZLE_PAD
                inv.Create(param)
            End If
            If Nozz.HeadLoc = 1.0 Or Nozz.HeadLoc = 2.0 Or Nozz.HeadLoc = 3 Then
                PartInfos.Add(PartFileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, 0, 0, "", "")
            Else
                PartInfos.Add(PartFileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, Nozz.Posi.Rotation, 0, "", "")
            End If
        End If
        ' The dome and its pad are always placed with zero rotation. The dome pad is considered
        ' only when a dome exists and the pad is wider than the dome.
        If Nozz.Dome.OD > Nozz.OD Then
            PartFileName = Left(FileName, Len(FileName) - 4) & " dome.ipt"
            If Node.IsSelected Then
                param.CApp = oInv
                param.Obj = Nozz
                param.FileName = PartFileName
                param.E_NOZZLECREATION = eNOZZLECREATION.CREATE_DOME
                inv.Create(param)
            End If
            PartInfos.Add(PartFileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, 0, 0, "", "")
            If Nozz.Dome.Pad.OD > Nozz.Dome.OD Then
                PartFileName = Left(FileName, Len(FileName) - 4) & " dome pad.ipt"
                If Node.IsSelected Then
                    param.CApp = oInv
                    param.Obj = Nozz
                    param.FileName = PartFileName
                    param.E_NOZZLECREATION = eNOZZLECREATION.CREATE_DOME_PAD
                    inv.Create(param)
                End If
                PartInfos.Add(PartFileName, Node.Text, Nozz.Posi.Dist, Nozz.Posi.YOff, 0, 0, "", "")
            End If
        End If
    End Sub
End Class
