' Turns an engineering description of a shell-and-tube exchanger into an Inventor model. Setting
' Hex runs MapData, which converts the engExchanger data into the shared gExchanger structure, and
' then CalculateFlangeLength. It then runs BuildTreeView, whose Build...Node methods walk each
' subassembly in axial order, add a CTreeNode per part and write each part's placement into
' gExchanger, after which BuildComponentList adds nozzle nodes. CreateExchanger later reads the
' tree held by the form, has the head, shell, bundle and bolt builders make their parts, and
' places the resulting subassembly files into one assembly at the distances computed earlier. The
' Create... methods open part templates from gTemplatePath and set length units from mUom. SetApp
' and Create must both run before Hex is assigned, because MapData reads pApp and BuildTreeView
' writes into mForm.
Option Strict Off
Option Explicit On

Imports Inventor
Imports ATVBEXStructure
Imports System.Windows.Media.Imaging
Public Class CApplication
    Implements IDisposable

    ' node names and titles
    Const TITLE_EXASM As String = "Exchanger assembly, exchanger.iam"
    ''' <summary>
    ''' Display text and title of the tree nodes; every builder copies the same constant into both
    ''' Text and Title. The three "Create tube holes" constants label option children under the
    ''' tubesheets and baffles, and a few cylinder and flange titles carry the same string under two
    ''' names.
    ''' </summary>
    Const TITLE_FHASM As String = "Front head assembly, front head.iam"
    Const TITLE_FHBACKFLANGE As String = "Backing flange at tubesheet, front head backing flange at tubesheet.ipt"
    Const TITLE_FHTSFLANGE As String = "Body flange at tubesheet, front head flange at tubesheet.ipt"
    Const TITLE_FHCYLINDER As String = "Head cylinder, front head cylinder.ipt"
    Const TITLE_FHCOVERFLANGE As String = "Body flange at cover, front head flange at cover.ipt"
    Const TITLE_FHCOVER As String = "Head cover, front head cover.ipt"
    Const TITLE_SHASM As String = "Shell assembly, shell.iam"
    Const TITLE_SFFLANGE As String = "Front body flange, shell front flange.ipt"
    Const TITLE_SHELLKET As String = "Kettle, kettle cylinder.ipt"
    Const TITLE_SHELLRED2 As String = "Kettle reducer B, kettle reducer B.ipt"
    Const TITLE_SHELLCYL2 As String = "Shell cylinder B, shell cylinder B.ipt"
    Const TITLE_SHELLCYL1 As String = "Shell cylinder, shell cylinder.ipt"
    Const TITLE_SHELLCYLA As String = "Shell cylinder A, shell cylinder A.ipt"
    Const TITLE_EXPJ1 As String = "Expansion joint, expansion joint.ipt"
    Const TITLE_EXPJ2 As String = "Expansion joint flex element, expansion joint flex element.ipt"
    Const TITLE_SHELLOUTER As String = "Expansion joint outer cylinder, expansion joint outer cylinder.ipt"
    Const TITLE_SHELLCYLB As String = "Shell cylinder B, shell cylinder B.ipt"
    Const TITLE_SRFLANGE As String = "Rear body flange, shell rear flange.ipt"
    Const TITLE_SADDLE1 As String = "Saddle 1 support, saddle 1 support.ipt"
    Const TITLE_SADDLE2 As String = "Saddle 2 support, saddle 2 support.ipt"
    Const TITLE_SADDLE3 As String = "Saddle 3 support, saddle 3 support.ipt"
    Const TITLE_SADDLE4 As String = "Saddle 4 support, saddle 4 support.ipt"
    Const TITLE_RHASM As String = "Rear head assembly, rear head.iam"
    Const TITLE_RHBACKFLANGE As String = "Backing flange at tubesheet, rear head backing flange at tubesheet.ipt"
    Const TITLE_RHTSFLANGE As String = "Body flange at tubesheet, rear head flange at tubesheet.ipt"
    Const TITLE_RHCYLINDER As String = "Head cylinder, rear head cylinder.ipt"
    Const TITLE_RHCOVER_FLANGE As String = "Body flange at cover, rear head cover flange.ipt"
    Const TITLE_RHCOVER As String = "Head cover, rear head cover.ipt"
    Const TITLE_RHTS_FLANGE As String = "Body flange at tubesheet, rear head flange at tubesheet.ipt"
    Const TITLE_SCASM As String = "Shell cover assembly, shell cover.iam"
    Const TITLE_SCCOVER As String = "Shell cover cover, shell cover.ipt"
    Const TITLE_SCTS_FLANGE As String = "Body flange at shell, shell cover flange at shell.ipt"
    Const TITLE_SCCYLINDER As String = "Shell cover cylinder, shell cover cylinder.ipt"
    Const TITLE_SC_COVER As String = "Shell cover, shell cover.ipt"
    Const TITLE_BDASM As String = "Bundle details assembly, bundle details.iam"
    Const TITLE_FRONTTS As String = "Front tubesheet, front tubesheet.ipt"
    Const TITLE_FRONTTSOPT As String = "Create tube holes"
    Const TITLE_BUNDLE1 As String = "Bundle, bundle.iam"
    Const TITLE_BUNDLE2 As String = "Bundle, bundle.ipt"
    Const TITLE_BAFFLES As String = "Baffles, baffles.iam"
    Const TITLE_BAFFLESOPT As String = "Create tube holes"
    Const TITLE_REARTS As String = "Rear tubesheet, rear tubesheet.ipt"
    Const TITLE_REARTSOPT As String = "Create tube holes"
    Const TITLE_BOLTS As String = "Bolts and nuts, bolts and nuts.iam"
    ''' <summary>
    ''' Inventor session set by LaunchInventor; every document method and the Quit calls in
    ''' CreateExchanger go through it, so LaunchInventor must succeed before CreateExchanger or any
    ''' Create... call.
    ''' </summary>
    Private mApp As Inventor.Application
    ''' <summary>
    ''' Length unit code: 1 selects millimetres and any other value inches in SetUOM and GetDefault.
    ''' Initialize sets 1, and MapData and the Hex setter replace it from the input units.
    ''' </summary>
    Private mUom As Short
    ''' <summary>
    ''' Form made in Create; BuildTreeView puts the node tree into its twList, and the create and
    ''' save methods report progress through its BGWorker.
    ''' </summary>
    Private mForm As EvreRix.InventorDrawing
    ''' <summary>
    ''' Source exchanger data; MapData reads it on every Hex assignment and rebuilds gExchanger from
    ''' it.
    ''' </summary>
    Private mHex As engExchanger
    ''' <summary>
    ''' Host application interface from SetApp; Create passes it on to the form, and MapData copies
    ''' its Name into AppName.
    ''' </summary>
    Private pApp As DORLAZAInterfacesVB.IATVApp

    ''' <summary>
    ''' Subassembly builders obtained in CreateExchanger; the same head class serves the front head,
    ''' rear head and shell cover, each handed its own gExchanger head through
    ''' ParameterForCreate.Obj.
    ''' </summary>
    Private mFrontHead As EvreRix.CHeadAsm
    Private mShell As EvreRix.CShellAsm
    Private mRearHead As EvreRix.CHeadAsm
    Private mShellCover As EvreRix.CHeadAsm
    Private mBundle As EvreRix.CBundleAsm
    Private mBoltsNuts As EvreRix.CBoltsAndNuts
    ''' <summary>
    ''' Conversion factor set by MapData, 2.54 for input with units_measure 1 and 0.1 otherwise,
    ''' which CF applies to every input length.
    ''' </summary>
    Private mCF As Object

    ''' <summary>
    ''' Root node named EXASM; CreateExchanger and BuildComponentList find nodes by these Name
    ''' values, so the names here must match those lookups.
    ''' </summary>
    Private Function BuildEXASMNode() As CTreeNode
        Dim nod As New CTreeNode With {.Text = TITLE_EXASM, .Title = TITLE_EXASM, .IsSelected = False, .Name = "EXASM", _
            .Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))}
        Return nod
    End Function

    ''' <summary>
    ''' Adds the front head assembly node and fixes its placement. The distance is a tiny negative
    ''' number rather than zero, so FindNozzle, which tests FromDist &lt; 0, takes its front side
    ''' branch for front head parts while the placement stays effectively at the origin. The 180
    ''' degree rotation matches the one CreateExchanger uses when placing the front head file.
    ''' </summary>
    Private Function BuildFrontHeadNode(ByRef nodeEXASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_FHASM
        nod.Title = TITLE_FHASM
        nod.IsSelected = False
        nod.Name = "FHASM"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        gExchanger.FrontHead.Posi.Dist = -0.000001
        gExchanger.FrontHead.Posi.Rotation = 180
        Return nod
    End Function

    ''' <summary>
    ''' Starts the front head length chain. PartLen is reset to 0 and FHOffset taken from the
    ''' tubesheet flange recess depth, and both are ByRef so the later front head builders read and
    ''' advance them. The backing flange is added only when CalculateFlangeLength left it a positive
    ''' length, and then sits at 0 with PartLen set to its extended length.
    ''' </summary>
    Private Function BuildFrontHeadBackFlangeNode(ByRef nodeFHASM As CTreeNode, ByRef PartLen As Double, ByRef FHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        PartLen = 0
        FHOffset = gExchanger.FrontHead.TSFlange.recessDepth
        With gExchanger.FrontHead.BackFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_FHBACKFLANGE
                nod.Title = TITLE_FHBACKFLANGE
                nod.IsSelected = False
                nod.Name = "FHBackFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeFHASM.Children.Add(nod)
                PartLen = .ExtendedLength
                .Posi.Dist = 0
                .Posi.Rotation = 0
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Places the body flange at the tubesheet set back by the recess depth (Dist = -FHOffset) and
    ''' restarts PartLen at its own extended length, replacing any value the backing flange set. A
    ''' flange reset to zero length, as for TEMA N front heads, gets no node and leaves PartLen
    ''' unchanged.
    ''' </summary>
    Private Function BuildFrontHeadTsFlangeNode(ByRef nodeFHASM As CTreeNode, ByRef PartLen As Double, ByRef FHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        With gExchanger.FrontHead.TSFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_FHTSFLANGE
                nod.Title = TITLE_FHTSFLANGE
                nod.IsSelected = False
                nod.Name = "FHTSFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeFHASM.Children.Add(nod)
                PartLen = .ExtendedLength
                .Posi.Dist = 0 - FHOffset
                .Posi.Rotation = 0
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Puts the head cylinder where the flange chain has reached: with an extended length of 5.3
    ''' and a recess of 0.3 the cylinder starts at 5.0, and a length of 40 then advances PartLen to
    ''' 45.3. The separate .Dist is the negated DistToCylinder of the tubesheet flange, matching the
    ''' negative direction of the front head.
    ''' </summary>
    Private Function BuildFHCylinderNode(ByRef nodeFHASM As CTreeNode, ByRef PartLen As Double, ByRef FHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        With gExchanger.FrontHead.Cylinder
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_FHCYLINDER
                nod.Title = TITLE_FHCYLINDER
                nod.IsSelected = False
                nod.Name = "FHCylinder"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                nodeFHASM.Children.Add(nod)
                .Posi.Dist = PartLen - FHOffset
                .Posi.Rotation = 0
                .Dist = -gExchanger.FrontHead.TSFlange.DistToCylinder
                PartLen = PartLen + .length
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Advances PartLen first and places the cover flange at its far end, so with PartLen 45.3 and
    ''' an extended length of 5 it sits at 50.3 - FHOffset = 50.0, turned 180 degrees against the
    ''' rotation 0 of the tubesheet flange. The flange has a length only for bolted covers, since
    ''' CalculateFlangeLength resets it otherwise.
    ''' </summary>
    Private Function BuildFHCoverFlangeNode(ByRef nodeFHASM As CTreeNode, ByRef PartLen As Double, ByRef FHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        With gExchanger.FrontHead.CoverFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_FHCOVERFLANGE
                nod.Title = TITLE_FHCOVERFLANGE
                nod.IsSelected = False
                nod.Name = "FHCoverFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeFHASM.Children.Add(nod)
                PartLen = PartLen + .ExtendedLength
                .Posi.Dist = PartLen - FHOffset
                .Posi.Rotation = 180
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' The cover node is always added, even when earlier parts were skipped. Its placement depends
    ''' on the head: a TEMA D front head sets it back by the cover thickness, a bolted cover by the
    ''' cover flange recess, and any other cover sits at the end of the chain.
    ''' </summary>
    Private Function BuildFHCoverNode(ByRef nodeFHASM As CTreeNode, ByRef PartLen As Double, ByRef FHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        With gExchanger.FrontHead.Cover
            nod = New CTreeNode
            nod.Text = TITLE_FHCOVER
            nod.Title = TITLE_FHCOVER
            nod.IsSelected = False
            nod.Name = "FHCover"
            nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/COVER.bmp", System.UriKind.RelativeOrAbsolute))
            nodeFHASM.Children.Add(nod)
            ' Worked case: PartLen 50.3, FHOffset 0.3 and a cover flange recess of 0.2 place a
            ' bolted cover at 49.8.
            If gExchanger.FrontHeadType = eFRONTHEADTYPE.TEMA_D_FRONT Then
                .Posi.Dist = PartLen - .tks - FHOffset
            ElseIf .Type = eHEADCOVERTYPE.COVER_BOLTED Then
                .Posi.Dist = PartLen - FHOffset - gExchanger.FrontHead.CoverFlange.recessDepth
            Else
                .Posi.Dist = PartLen - FHOffset
            End If
            .Posi.Rotation = 0
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Places the shell assembly at the front tubesheet thickness less the depth of its side 1
    ''' inner recess, so a tubesheet 5 thick with a 0.3 recess gives 4.7. It also sets SHOffset, the
    ''' amount by which every shell part is shifted back.
    ''' </summary>
    Private Function BuildSHASMNode(ByRef nodeEXASM As CTreeNode, ByRef SHOffset As Double) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_SHASM
        nod.Title = TITLE_SHASM
        nod.IsSelected = False
        nod.Name = "SHASM"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        gExchanger.Shell.Posi.Dist = gExchanger.FrontTS.tks - gExchanger.FrontTS.recessGaskID(1).tks
        gExchanger.Shell.Posi.Rotation = 0
        ' Fixed tubesheet rear types L, M and N use no offset, and other rear types shift by the
        ' same side 1 recess depth. The N front head check runs second, so it overrides whatever
        ' the rear head chose.
        Select Case gExchanger.RearHeadType
            Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR
                SHOffset = 0
            Case Else
                SHOffset = gExchanger.FrontTS.recessGaskID(1).tks
        End Select
        Select Case gExchanger.FrontHeadType
            Case eFRONTHEADTYPE.TEMA_N_FRONT
                SHOffset = 0
        End Select
        Return nod
    End Function

    ''' <summary>
    ''' Resets PartLen for the shell chain and places the front body flange at -SHOffset, with
    ''' PartLen set to its extended length. A flange reset by CalculateFlangeLength (TEMA N front)
    ''' gets no node and PartLen stays 0.
    ''' </summary>
    Private Function BuildSFFlangeNode(ByRef nodeSHASM As CTreeNode, ByRef PartLen As Double, ByRef SHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        PartLen = 0
        With gExchanger.Shell.FrontFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_SFFLANGE
                nod.Title = TITLE_SFFLANGE
                nod.IsSelected = False
                nod.Name = "SFFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nod)
                PartLen = .ExtendedLength
                .Posi.Dist = 0 - SHOffset
                .Posi.Rotation = 0
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Adds the shell body parts in axial order, placing each at PartLen - SHOffset and then
    ''' advancing PartLen by the part's length. Kettle shells get a cylinder, a reducer, the kettle
    ''' body and, for L, M or N rear heads, a second reducer and cylinder. Other shells get one
    ''' cylinder, or two cylinders around an expansion joint when Expj.Dist is positive.
    ''' </summary>
    Private Sub BuildShellCylinderNode(ByRef nodeSHASM As CTreeNode, ByRef PartLen As Double, ByRef SHOffset As Double)
        Dim sLetter As String
        Select Case gExchanger.ShellType
            Case eSHELLTYPE.TEMA_K_SHELL
                ' The letter suffix is used when a second cylinder can follow; with a U rear head
                ' the letter is empty.
                If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR Then
                    sLetter = "A"
                Else
                    sLetter = ""
                End If
                With gExchanger.Shell.Cylinder.Cylinder1
                    Dim nodCyl1 As New CTreeNode
                    nodCyl1.Text = "Shell cylinder " & sLetter & ", shell cylinder " & sLetter & ".ipt"
                    nodCyl1.Title = "Shell cylinder " & sLetter & ", shell cylinder " & sLetter & ".ipt"
                    nodCyl1.IsSelected = False
                    nodCyl1.Name = "SHELLCYL1"
                    nodCyl1.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeSHASM.Children.Add(nodCyl1)
                    .Posi.Dist = PartLen - SHOffset
                    .Posi.Rotation = 0
                    PartLen = PartLen + .length
                    ' .Dist is an absolute start built from the tubesheet thickness plus the
                    ' flange's DistToCylinder, kept apart from Posi.Dist, which is relative to the
                    ' shell assembly. The kettle and the second cylinder chain their own .Dist
                    ' values from it.
                    .Dist = gExchanger.FrontTS.tks + gExchanger.Shell.FrontFlange.DistToCylinder
                End With
                With gExchanger.Shell.Cylinder.Reducer1
                    Dim nodRed1 As New CTreeNode
                    nodRed1.Text = "Kettle reducer " & sLetter & ", kettle reducer " & sLetter & ".ipt"
                    nodRed1.Title = "Kettle reducer " & sLetter & ", kettle reducer " & sLetter & ".ipt"
                    nodRed1.IsSelected = False
                    nodRed1.Name = "SHELLRED1"
                    nodRed1.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeSHASM.Children.Add(nodRed1)
                    .Posi.Dist = PartLen - SHOffset
                    .Posi.Rotation = 0
                    ' Offsets the reducer axis by the radius difference, 20 for a kettle OD of 100
                    ' and a cylinder OD of 60, so the surface of the large end lines up with the
                    ' small cylinder on one side. BuildSaddleNode, BuildShellCoverNode and
                    ' BuildComponentList pass this offset on through the kettle.
                    .Posi.YOff = (.KettleOD - .CylinderOD) / 2
                    PartLen = PartLen + .length
                End With
                With gExchanger.Shell.Cylinder.Kettle
                    Dim nodKet As New CTreeNode
                    nodKet.Text = TITLE_SHELLKET
                    nodKet.Title = TITLE_SHELLKET
                    nodKet.IsSelected = False
                    nodKet.Name = "SHELLKET"
                    nodKet.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeSHASM.Children.Add(nodKet)
                    .Posi.Dist = PartLen - SHOffset
                    .Posi.Rotation = 0
                    ' The kettle body takes the reducer's offset so both stay on the same axis.
                    .Posi.YOff = gExchanger.Shell.Cylinder.Reducer1.Posi.YOff
                    PartLen = PartLen + .length
                    ' Example: a cylinder .Dist of 5, a cylinder length of 50 and a reducer length
                    ' of 40 start the kettle at 95.
                    .Dist = gExchanger.Shell.Cylinder.Cylinder1.Dist + gExchanger.Shell.Cylinder.Cylinder1.length + gExchanger.Shell.Cylinder.Reducer1.length
                End With
                ' Only fixed tubesheet rear heads close the kettle with a second reducer and
                ' cylinder; other rear types end the shell at the kettle body.
                Select Case gExchanger.RearHeadType
                    Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR
                        With gExchanger.Shell.Cylinder.Reducer2
                            Dim nodRed2 As New CTreeNode
                            nodRed2.Text = TITLE_SHELLRED2
                            nodRed2.Title = TITLE_SHELLRED2
                            nodRed2.IsSelected = False
                            nodRed2.Name = "SHELLRED2"
                            nodRed2.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                            nodeSHASM.Children.Add(nodRed2)
                            .Posi.Dist = PartLen - SHOffset
                            .Posi.Rotation = 0
                            .Posi.YOff = (.KettleOD - .CylinderOD) / 2
                            PartLen = PartLen + .length
                        End With
                        With gExchanger.Shell.Cylinder.Cylinder2
                            Dim nodCyl2 As New CTreeNode
                            nodCyl2.Text = TITLE_SHELLCYL2
                            nodCyl2.Title = TITLE_SHELLCYL2
                            nodCyl2.IsSelected = False
                            nodCyl2.Name = "SHELLCYL2"
                            nodCyl2.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                            nodeSHASM.Children.Add(nodCyl2)
                            .Posi.Dist = PartLen - SHOffset
                            .Posi.Rotation = 0
                            PartLen = PartLen + .length
                            ' Cylinder 2 starts after the kettle and the second reducer, chained
                            ' from the kettle's .Dist.
                            .Dist = gExchanger.Shell.Cylinder.Kettle.Dist + gExchanger.Shell.Cylinder.Kettle.length + gExchanger.Shell.Cylinder.Reducer2.length
                        End With
                End Select
            Case Else
                ' An Expj.Dist of zero or less is taken to mean no expansion joint, and the shell
                ' becomes one plain cylinder.
                If gExchanger.Shell.Cylinder.Expj.Dist <= 0 Then
                    With gExchanger.Shell.Cylinder.Cylinder1
                        Dim nodCyl As New CTreeNode
                        nodCyl.Text = TITLE_SHELLCYL1
                        nodCyl.Title = TITLE_SHELLCYL1
                        nodCyl.IsSelected = False
                        nodCyl.Name = "SHELLCYL1"
                        nodCyl.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                        nodeSHASM.Children.Add(nodCyl)
                        .Posi.Dist = PartLen - SHOffset
                        .Posi.Rotation = 0
                        PartLen = PartLen + .length
                        .Dist = gExchanger.FrontTS.tks + gExchanger.Shell.FrontFlange.DistToCylinder
                    End With
                Else
                    With gExchanger.Shell.Cylinder.Cylinder1
                        Dim nodCylA As New CTreeNode
                        nodCylA.Text = TITLE_SHELLCYLA
                        nodCylA.Title = TITLE_SHELLCYLA
                        nodCylA.IsSelected = False
                        nodCylA.Name = "SHELLCYL1"
                        nodCylA.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                        nodeSHASM.Children.Add(nodCylA)
                        .Posi.Dist = PartLen - SHOffset
                        .Posi.Rotation = 0
                        PartLen = PartLen + .length
                        .Dist = gExchanger.FrontTS.tks + gExchanger.Shell.FrontFlange.DistToCylinder
                    End With
                    ' A bellows joint advances PartLen by its whole length. Any other joint is
                    ' split into flex elements: PartLen moves by one flex length here and by the
                    ' second one after the outer cylinder.
                    If gExchanger.Shell.Cylinder.Expj.Type = eEXPJTYPE.BELLOWTYPE Then
                        With gExchanger.Shell.Cylinder.Expj
                            Dim nodExpj As New CTreeNode
                            nodExpj.Text = TITLE_EXPJ1
                            nodExpj.Title = TITLE_EXPJ1
                            nodExpj.IsSelected = False
                            nodExpj.Name = "EXPJ"
                            nodExpj.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/EXPJ.bmp", System.UriKind.RelativeOrAbsolute))
                            nodeSHASM.Children.Add(nodExpj)
                            .Posi.Dist = PartLen - SHOffset
                            .Posi.Rotation = 0
                            PartLen = PartLen + .length
                        End With
                    Else
                        With gExchanger.Shell.Cylinder.Expj
                            Dim nodFlex As New CTreeNode
                            nodFlex.Text = TITLE_EXPJ2
                            nodFlex.Title = TITLE_EXPJ2
                            nodFlex.IsSelected = False
                            nodFlex.Name = "EXPJ"
                            nodFlex.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/EXPJ.bmp", System.UriKind.RelativeOrAbsolute))
                            nodeSHASM.Children.Add(nodFlex)
                            .Posi.Dist = PartLen - SHOffset
                            .Posi.Rotation = 0
                            PartLen = PartLen + .flexLength
                        End With
                        ' With an outer cylinder, PartLen skips its length plus the second flex
                        ' element in one step, so an outer length of 5 and a flex length of 7.5
                        ' add 12.5. Without one, only the second flex element is added.
                        If gExchanger.Shell.Cylinder.Expj.OuterCylinder.length > 0 Then
                            With gExchanger.Shell.Cylinder.Expj.OuterCylinder
                                Dim nodOuter As New CTreeNode
                                nodOuter.Text = TITLE_SHELLOUTER
                                nodOuter.Title = TITLE_SHELLOUTER
                                nodOuter.IsSelected = False
                                nodOuter.Name = "SHELLOUTER"
                                nodOuter.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                                nodeSHASM.Children.Add(nodOuter)
                                .Posi.Dist = PartLen - SHOffset
                                .Posi.Rotation = 0
                                PartLen = PartLen + .length + gExchanger.Shell.Cylinder.Expj.flexLength
                                ' The outer cylinder's .Dist starts one flex length past the end
                                ' of cylinder A; BuildComponentList passes this .Dist to
                                ' FindNozzle as the part offset.
                                .Dist = gExchanger.Shell.Cylinder.Cylinder1.Dist + gExchanger.Shell.Cylinder.Cylinder1.length + gExchanger.Shell.Cylinder.Expj.flexLength
                            End With
                        Else
                            PartLen = PartLen + gExchanger.Shell.Cylinder.Expj.flexLength
                        End If
                    End If
                    With gExchanger.Shell.Cylinder.Cylinder2
                        Dim nodCylB As New CTreeNode
                        nodCylB.Text = TITLE_SHELLCYLB
                        nodCylB.Title = TITLE_SHELLCYLB
                        nodCylB.IsSelected = False
                        nodCylB.Name = "SHELLCYL2"
                        nodCylB.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                        nodeSHASM.Children.Add(nodCylB)
                        .Posi.Dist = PartLen - SHOffset
                        .Posi.Rotation = 0
                        PartLen = PartLen + .length
                        ' Cylinder B starts after cylinder A and the whole joint length from
                        ' MapData, which for flued joints is the larger of the flange width and
                        ' twice the flex length.
                        .Dist = gExchanger.Shell.Cylinder.Cylinder1.Dist + gExchanger.Shell.Cylinder.Cylinder1.length + gExchanger.Shell.Cylinder.Expj.length
                    End With
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Advances PartLen before placing, so the rear body flange is positioned at its far end and
    ''' turned 180 degrees, like the front head cover flange. The PartLen left after this call is
    ''' the end of the shell length chain.
    ''' </summary>
    Private Function BuildSRFlangeNode(ByRef nodeSHASM As CTreeNode, ByRef PartLen As Double, ByRef SHOffset As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        With gExchanger.Shell.RearFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_SRFLANGE
                nod.Title = TITLE_SRFLANGE
                nod.IsSelected = False
                nod.Name = "SRFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nod)
                PartLen = PartLen + .ExtendedLength
                .Posi.Dist = PartLen - SHOffset
                .Posi.Rotation = 180
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Adds up to four saddle nodes, one for each listed saddle distance that is non-zero, and only
    ''' when a shell centre to base height is given. Each saddle's exchanger-wide distance becomes
    ''' one relative to the shell assembly, so a saddle at 120 with the shell placed at 4.7 lands at
    ''' 115.3.
    ''' </summary>
    Private Sub BuildSaddleNode(ByRef nodeSHASM As CTreeNode)
        If gExchanger.Shell.Saddle.xShellCenterToBase > 0 Then
            If gExchanger.Shell.Saddle.Dist.Count > 0 AndAlso gExchanger.Shell.Saddle.Dist(0) <> 0 Then
                Dim nodSaddle As New CTreeNode
                nodSaddle.Text = TITLE_SADDLE1
                nodSaddle.Title = TITLE_SADDLE1
                nodSaddle.IsSelected = False
                nodSaddle.Name = "SADDLE1"
                nodSaddle.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/SADDLE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nodSaddle)
                gExchanger.Shell.Saddle.Posi(0).Dist = gExchanger.Shell.Saddle.Dist(0) - gExchanger.Shell.Posi.Dist
                gExchanger.Shell.Saddle.Posi(0).Rotation = gExchanger.Shell.Saddle.angleLoc(0)
            End If
            If gExchanger.Shell.Saddle.Dist.Count > 1 AndAlso gExchanger.Shell.Saddle.Dist(1) <> 0 Then
                Dim nodSaddle As New CTreeNode
                nodSaddle.Text = TITLE_SADDLE2
                nodSaddle.Title = TITLE_SADDLE2
                nodSaddle.IsSelected = False
                nodSaddle.Name = "SADDLE2"
                nodSaddle.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/SADDLE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nodSaddle)
                gExchanger.Shell.Saddle.Posi(1).Dist = gExchanger.Shell.Saddle.Dist(1) - gExchanger.Shell.Posi.Dist
                gExchanger.Shell.Saddle.Posi(1).Rotation = gExchanger.Shell.Saddle.angleLoc(1)
            End If
            If gExchanger.Shell.Saddle.Dist.Count > 2 AndAlso gExchanger.Shell.Saddle.Dist(2) <> 0 Then
                Dim nodSaddle As New CTreeNode
                nodSaddle.Text = TITLE_SADDLE3
                nodSaddle.Title = TITLE_SADDLE3
                nodSaddle.IsSelected = False
                nodSaddle.Name = "SADDLE3"
                nodSaddle.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/SADDLE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nodSaddle)
                gExchanger.Shell.Saddle.Posi(2).Dist = gExchanger.Shell.Saddle.Dist(2) - gExchanger.Shell.Posi.Dist
                gExchanger.Shell.Saddle.Posi(2).Rotation = gExchanger.Shell.Saddle.angleLoc(2)
            End If
            If gExchanger.Shell.Saddle.Dist.Count > 3 AndAlso gExchanger.Shell.Saddle.Dist(3) <> 0 Then
                Dim nodSaddle As New CTreeNode
                nodSaddle.Text = TITLE_SADDLE4
                nodSaddle.Title = TITLE_SADDLE4
                nodSaddle.IsSelected = False
                nodSaddle.Name = "SADDLE4"
                nodSaddle.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/SADDLE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSHASM.Children.Add(nodSaddle)
                gExchanger.Shell.Saddle.Posi(3).Dist = gExchanger.Shell.Saddle.Dist(3) - gExchanger.Shell.Posi.Dist
                gExchanger.Shell.Saddle.Posi(3).Rotation = gExchanger.Shell.Saddle.angleLoc(3)
            End If
            ' For kettle shells the first two saddles take the kettle's vertical offset, so they
            ' follow the raised kettle axis.
            If gExchanger.ShellType = eSHELLTYPE.TEMA_K_SHELL Then
                gExchanger.Shell.Saddle.Posi(0).YOff = gExchanger.Shell.Cylinder.Kettle.Posi.YOff
                gExchanger.Shell.Saddle.Posi(1).YOff = gExchanger.Shell.Cylinder.Kettle.Posi.YOff
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the rear head assembly node. RHOffset is the rear tubesheet flange's recess depth, and
    ''' the head is placed at GetRearHeadDist, which uses the shell and tubesheet length for fixed
    ''' heads and the tube length for floating ones.
    ''' </summary>
    Private Function BuildRHASMNode(ByRef nodeEXASM As CTreeNode, ByRef RHOffset As Double) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_RHASM
        nod.Title = TITLE_RHASM
        nod.IsSelected = False
        nod.Name = "RHASM"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        RHOffset = gExchanger.RearHead.TSFlange.recessDepth
        gExchanger.RearHead.Posi.Dist = GetRearHeadDist()
        gExchanger.RearHead.Posi.Rotation = 0
        Return nod
    End Function

    ''' <summary>
    ''' Restarts PartLen for the rear head and, when the backing flange exists, positions it at its
    ''' extended length less the rear tubesheet thickness, so a flange with an extended length of
    ''' 0.8 and a tubesheet 5 thick sits at -4.2. BuildRHPartNodes may then overwrite PartLen for
    ''' the following parts.
    ''' </summary>
    Private Function BuildRHBackFlangeNode(ByRef nodeRHASM As CTreeNode, ByRef PartLen As Double) As CTreeNode
        Dim nod As CTreeNode = Nothing
        PartLen = 0
        With gExchanger.RearHead.BackFlange
            If .length > 0 Then
                nod = New CTreeNode
                nod.Text = TITLE_RHBACKFLANGE
                nod.Title = TITLE_RHBACKFLANGE
                nod.IsSelected = False
                nod.Name = "RHBackFlange"
                nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeRHASM.Children.Add(nod)
                PartLen = .ExtendedLength
                .Posi.Dist = 0 - gExchanger.RearTS.tks + .ExtendedLength
                .Posi.Rotation = 0
            End If
        End With
        Return nod
    End Function

    ''' <summary>
    ''' Builds the rest of the rear head after the backing flange.
    ''' </summary>
    Private Sub BuildRHPartNodes(ByRef nodeRHASM As CTreeNode, ByRef PartLen As Double, ByRef RHOffset As Double)
        ' Fixed heads (L, M, N and W) get a tubesheet flange, cylinder, cover flange and cover in
        ' one chain. Every other rear type counts as floating and gets only the tubesheet flange
        ' and a cover.
        If Not IsFloatingHead() Then
            With gExchanger.RearHead.TSFlange
                If .length > 0 Then
                    Dim nodTS As New CTreeNode
                    nodTS.Text = TITLE_RHTSFLANGE
                    nodTS.Title = TITLE_RHTSFLANGE
                    nodTS.IsSelected = False
                    nodTS.Name = "RHTSFlange"
                    nodTS.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeRHASM.Children.Add(nodTS)
                    .Posi.Dist = -RHOffset
                    .Posi.Rotation = 0
                    ' Unlike the front head, RHOffset is folded into PartLen once here, so the
                    ' following rear parts are placed at PartLen directly: an extended length of
                    ' 5.3 and a recess of 0.3 start the cylinder at 5.0.
                    PartLen = .ExtendedLength - RHOffset
                End If
            End With
            If gExchanger.RearHead.Cylinder.length > 0 Then
                Dim nodCyl As New CTreeNode
                nodCyl.Text = TITLE_RHCYLINDER
                nodCyl.Title = TITLE_RHCYLINDER
                nodCyl.IsSelected = False
                nodCyl.Name = "RHCylinder"
                nodCyl.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                nodeRHASM.Children.Add(nodCyl)
                With gExchanger.RearHead.Cylinder
                    .Posi.Dist = PartLen
                    .Posi.Rotation = 0
                    ' .Dist is the cylinder's start along the whole exchanger: the front tubesheet
                    ' thickness plus GetShellLength plus the rear tubesheet thickness.
                    .Dist = gExchanger.FrontTS.tks + GetShellLength() + gExchanger.RearTS.tks
                    PartLen = PartLen + .length
                End With
            End If
            With gExchanger.RearHead.CoverFlange
                If .length > 0 Then
                    Dim nodCovFlange As New CTreeNode
                    nodCovFlange.Text = TITLE_RHCOVER_FLANGE
                    nodCovFlange.Title = TITLE_RHCOVER_FLANGE
                    nodCovFlange.IsSelected = False
                    nodCovFlange.Name = "RHCoverFlange"
                    nodCovFlange.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeRHASM.Children.Add(nodCovFlange)
                    ' The cover flange is placed at its far end and turned 180 degrees, as on the
                    ' front head.
                    PartLen = PartLen + .ExtendedLength
                    .Posi.Dist = PartLen
                    .Posi.Rotation = 180
                End If
            End With
            Dim nodCover As New CTreeNode
            nodCover.Text = TITLE_RHCOVER
            nodCover.Title = TITLE_RHCOVER
            nodCover.IsSelected = False
            nodCover.Name = "RHCover"
            nodCover.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/COVER.bmp", System.UriKind.RelativeOrAbsolute))
            nodeRHASM.Children.Add(nodCover)
            With gExchanger.RearHead.Cover
                ' A bolted cover is pulled back by the cover flange's recess depth; any other
                ' cover sits at the end of the chain.
                If .Type = eHEADCOVERTYPE.COVER_BOLTED Then
                    .Posi.Dist = PartLen - gExchanger.RearHead.CoverFlange.recessDepth
                    .Posi.Rotation = 0
                Else
                    .Posi.Dist = PartLen
                    .Posi.Rotation = 0
                End If
            End With
        Else
            ' In the floating branch the tubesheet flange node is added without a length check,
            ' and PartLen restarts at its extended length without subtracting RHOffset.
            With gExchanger.RearHead.TSFlange
                Dim nodTSF As New CTreeNode
                nodTSF.Text = TITLE_RHTS_FLANGE
                nodTSF.Title = TITLE_RHTS_FLANGE
                nodTSF.IsSelected = False
                nodTSF.Name = "RHTSFlange"
                nodTSF.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                nodeRHASM.Children.Add(nodTSF)
                PartLen = .ExtendedLength
                .Posi.Dist = 0 - RHOffset
                .Posi.Rotation = 0
            End With
            Dim nodFloatCover As New CTreeNode
            nodFloatCover.Text = TITLE_RHCOVER
            nodFloatCover.Title = TITLE_RHCOVER
            nodFloatCover.IsSelected = False
            nodFloatCover.Name = "RHCover"
            nodFloatCover.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/COVER.bmp", System.UriKind.RelativeOrAbsolute))
            nodeRHASM.Children.Add(nodFloatCover)
            With gExchanger.RearHead.Cover
                ' Only S and T heads position the cover here, and other floating rear types keep
                ' whatever cover placement gExchanger already held. A dished cover moves by the
                ' flange's DistToDish less its recess depth, so PartLen 5.3, DistToDish 2 and a
                ' recess of 0.3 give 7.0; any other cover uses PartLen - RHOffset.
                If IsSTHead() Then
                    If .Type = eHEADCOVERTYPE.COVER_DISHED Then
                        .Posi.Dist = PartLen + gExchanger.RearHead.TSFlange.DistToDish - gExchanger.RearHead.TSFlange.recessDepth
                    Else
                        .Posi.Dist = PartLen - RHOffset
                    End If
                    .Posi.Rotation = 0
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Adds the shell cover assembly node, places it at GetShellAndTSLength, and returns the recess
    ''' depth of the shell cover flange as SCOffset. The overload with the same name below fills
    ''' this node.
    ''' </summary>
    Private Function BuildShellCoverNode(ByRef nodeEXASM As CTreeNode, ByRef SCOffset As Double) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_SCASM
        nod.Title = TITLE_SCASM
        nod.IsSelected = False
        nod.Name = "SCASM"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        SCOffset = gExchanger.ShellCover.TSFlange.recessDepth
        gExchanger.ShellCover.Posi.Dist = GetShellAndTSLength()
        gExchanger.ShellCover.Posi.Rotation = 0
        Return nod
    End Function

    ''' <summary>
    ''' Adds the shell cover parts. A U rear head gets only a cover at 0. Other rear types get the
    ''' flange at the shell at -SCOffset, an optional cylinder, and a cover at PartLen - SCOffset,
    ''' chained in the same way as the front head.
    ''' </summary>
    Private Sub BuildShellCoverNode(ByRef nodeSCASM As CTreeNode, ByRef PartLen As Double, ByRef SCOffset As Double)
        If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR Then
            Dim nodCover As New CTreeNode
            nodCover.Text = TITLE_SCCOVER
            nodCover.Title = TITLE_SCCOVER
            nodCover.IsSelected = False
            nodCover.Name = "SCCover"
            nodCover.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/COVER.bmp", System.UriKind.RelativeOrAbsolute))
            nodeSCASM.Children.Add(nodCover)
            gExchanger.ShellCover.Cover.Posi.Dist = 0
            gExchanger.ShellCover.Cover.Posi.Rotation = 0
        Else
            PartLen = 0
            With gExchanger.ShellCover.TSFlange
                If .length > 0 Then
                    Dim nodFlange As New CTreeNode
                    nodFlange.Text = TITLE_SCTS_FLANGE
                    nodFlange.Title = TITLE_SCTS_FLANGE
                    nodFlange.IsSelected = False
                    nodFlange.Name = "SCTSFlange"
                    nodFlange.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BODYFLANGE.bmp", System.UriKind.RelativeOrAbsolute))
                    nodeSCASM.Children.Add(nodFlange)
                    .Posi.Dist = 0 - SCOffset
                    .Posi.Rotation = 0
                    PartLen = .ExtendedLength
                End If
            End With
            If gExchanger.ShellCover.Cylinder.length > 0 Then
                Dim nodCyl As New CTreeNode
                nodCyl.Text = TITLE_SCCYLINDER
                nodCyl.Title = TITLE_SCCYLINDER
                nodCyl.IsSelected = False
                nodCyl.Name = "SCCylinder"
                nodCyl.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/CYLINDER.bmp", System.UriKind.RelativeOrAbsolute))
                nodeSCASM.Children.Add(nodCyl)
                With gExchanger.ShellCover.Cylinder
                    .Posi.Dist = PartLen - SCOffset
                    .Posi.Rotation = 0
                    PartLen = PartLen + .length
                End With
            End If
            Dim nodSCCover As New CTreeNode
            nodSCCover.Text = TITLE_SC_COVER
            nodSCCover.Title = TITLE_SC_COVER
            nodSCCover.IsSelected = False
            nodSCCover.Name = "SCCover"
            nodSCCover.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/COVER.bmp", System.UriKind.RelativeOrAbsolute))
            nodeSCASM.Children.Add(nodSCCover)
            With gExchanger.ShellCover.Cover
                If .Type = eHEADCOVERTYPE.COVER_BOLTED Then
                    .Posi.Dist = PartLen - SCOffset
                Else
                    .Posi.Dist = PartLen - SCOffset
                End If
                .Posi.Rotation = 0
            End With
        End If
        ' Kettle shells raise the shell cover by the kettle offset so it stays on the kettle axis.
        If gExchanger.ShellType = eSHELLTYPE.TEMA_K_SHELL Then
            gExchanger.ShellCover.Cover.Posi.YOff = gExchanger.Shell.Cylinder.Kettle.Posi.YOff
        End If
    End Sub

    ''' <summary>
    ''' Bundle details node; its children are the front tubesheet, the bundle, the baffles and,
    ''' except for U rear heads, the rear tubesheet, in that order.
    ''' </summary>
    Private Function BuildBDASMNode(ByRef nodeEXASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_BDASM
        nod.Title = TITLE_BDASM
        nod.IsSelected = False
        nod.Name = "BDASM"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        Return nod
    End Function

    Private Function BuildFRONTTSNode(ByRef nodeBDASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_FRONTTS
        nod.Title = TITLE_FRONTTS
        nod.IsSelected = False
        nod.Name = "FRONTTS"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/TUBESHEET.bmp", System.UriKind.RelativeOrAbsolute))
        nodeBDASM.Children.Add(nod)
        Return nod
    End Function

    ''' <summary>
    ''' Option child under the front tubesheet, titled Create tube holes.
    ''' </summary>
    Private Function BuildFRONTTSOPTNode(ByRef nodeFRONTTS As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_FRONTTSOPT
        nod.Title = TITLE_FRONTTSOPT
        nod.IsSelected = False
        nod.Name = "FRONTTSOPT"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/OPTION.bmp", System.UriKind.RelativeOrAbsolute))
        nodeFRONTTS.Children.Add(nod)
        Return nod
    End Function

    ''' <summary>
    ''' gNumOfTubes comes from CreateModel.GetNumOfTubes at the end of MapData. When it is positive
    ''' the bundle is titled as an assembly file (.iam), otherwise as a single part file (.ipt).
    ''' </summary>
    Private Function BuildBUNDLENode(ByRef nodeBDASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        If gNumOfTubes > 0 Then
            nod.Text = TITLE_BUNDLE1
            nod.Title = TITLE_BUNDLE1
        Else
            nod.Text = TITLE_BUNDLE2
            nod.Title = TITLE_BUNDLE2
        End If
        nod.IsSelected = False
        nod.Name = "BUNDLE"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/TUBES.bmp", System.UriKind.RelativeOrAbsolute))
        nodeBDASM.Children.Add(nod)
        Return nod
    End Function

    Private Function BuildBAFFLESNode(ByRef nodeBDASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_BAFFLES
        nod.Title = TITLE_BAFFLES
        nod.IsSelected = False
        nod.Name = "BAFFLES"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/BAFFLE.bmp", System.UriKind.RelativeOrAbsolute))
        nodeBDASM.Children.Add(nod)
        Return nod
    End Function

    ''' <summary>
    ''' Option child under the baffles node, titled Create tube holes.
    ''' </summary>
    Private Function BuildBAFFLESOPTNode(ByRef nodeBAFFLES As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_BAFFLESOPT
        nod.Title = TITLE_BAFFLESOPT
        nod.IsSelected = False
        nod.Name = "BAFFLESOPT"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/Cover.bmp", System.UriKind.RelativeOrAbsolute))
        nodeBAFFLES.Children.Add(nod)
        Return nod
    End Function

    ''' <summary>
    ''' A U rear head has no rear tubesheet, so no node is added and the RearTS placement is left
    ''' untouched. Otherwise the tubesheet is placed at GetRearTSDist, turned 180 degrees, and given
    ''' its own Create tube holes child.
    ''' </summary>
    Private Sub BuildREARTSNode(ByRef nodeBDASM As CTreeNode)
        If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR Then
            Dim nodRT As New CTreeNode
            nodRT.Text = TITLE_REARTS
            nodRT.Title = TITLE_REARTS
            nodRT.IsSelected = False
            nodRT.Name = "REARTS"
            nodRT.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/TUBESHEET.bmp", System.UriKind.RelativeOrAbsolute))
            nodeBDASM.Children.Add(nodRT)
            gExchanger.RearTS.Posi.Dist = GetRearTSDist()
            gExchanger.RearTS.Posi.Rotation = 180
            Dim nodOpt As New CTreeNode
            nodOpt.Text = TITLE_REARTSOPT
            nodOpt.Title = TITLE_REARTSOPT
            nodOpt.IsSelected = False
            nodOpt.Name = "REARTSOPT"
            nodOpt.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/OPTION.bmp", System.UriKind.RelativeOrAbsolute))
            nodRT.Children.Add(nodOpt)
        End If
    End Sub

    ''' <summary>
    ''' Bolts and nuts node sits directly under the root; CreateExchanger places its file at the
    ''' origin.
    ''' </summary>
    Private Function BuildBOLTSNode(ByRef nodeEXASM As CTreeNode) As CTreeNode
        Dim nod As New CTreeNode
        nod.Text = TITLE_BOLTS
        nod.Title = TITLE_BOLTS
        nod.IsSelected = False
        nod.Name = "BOLTS"
        nod.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/ASM.bmp", System.UriKind.RelativeOrAbsolute))
        nodeEXASM.Children.Add(nod)
        Return nod
    End Function

    ''' <summary>
    ''' Derives gTemplatePath from the folder that holds this assembly. When that folder ends in
    ''' \XEQ its parent is used, so for D:\App\XEQ the Index is 7 and the root is D:\App\. Otherwise
    ''' the path is cut after its second backslash, so D:\App\Bin\Lib also gives D:\App\. Templates
    ''' are then read from DAT\Template\Inventor\ under that root.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Initialize()

        Dim path As String
        Dim strPath1 As String
        Dim Index As Integer
        strPath1 = System.IO.Path.GetDirectoryName( _
        New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        If UCase(Microsoft.VisualBasic.Right(strPath1, 4)) = "\XEQ" Then
            Index = Len(strPath1) - 3
        Else
            Index = InStr(1, strPath1, "\")
            Index = InStr(Index + 1, strPath1, "\")
        End If
        path = Left(strPath1, Index)
        gTemplatePath = path & "DAT\Template\Inventor\"
    End Sub

    ''' <summary>
    ''' Default unit code 1 (millimetres in SetUOM) until MapData replaces it.
    ''' </summary>
    Private Sub Initialize()
        mUom = 1
    End Sub

    ''' <summary>
    ''' Releases the references this object holds; it does not quit the Inventor session, which
    ''' CreateExchanger does itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mHex = Nothing
        pApp = Nothing
        mApp = Nothing
        mFrontHead = Nothing
        mShell = Nothing
        mRearHead = Nothing
        mShellCover = Nothing
        mBundle = Nothing
        mBoltsNuts = Nothing
        mForm = Nothing
    End Sub
    ''' <summary>
    '''  expose class pointer to access form
    ''' </summary>
    Friend ReadOnly Property UIForm() As EvreRix.InventorDrawing
        Get
            ' Read by SaveDoc for progress reporting; it is Nothing until Create runs.
            Return mForm
        End Get
    End Property
    ''' <summary>
    '''  read or write heat exchanger data
    ''' </summary>
    Friend Property Hex() As engExchanger
        Get
            Return mHex
        End Get
        Set(ByVal Value As engExchanger)
            ' The order matters. MapData rebuilds gExchanger from the new data,
            ' CalculateFlangeLength needs the flange types MapData set, mUom is read back from the
            ' rebuilt data, and BuildTreeView both fills mForm's tree and writes the part
            ' placements. Because mForm must already exist, Create has to run before Hex is
            ' assigned.
            mHex = Value
            MapData()
            CalculateFlangeLength()

            mUom = gExchanger.Uom
            BuildTreeView()
            mForm.UpdateName()
        End Set
    End Property
    ''' <summary>
    '''  create the exchanger assembly file
    ''' </summary>
    Public Sub Create(ByRef sCallingProgram As String, ByRef sBexName As String, _
    Optional ByRef sBjtName As String = "")
        ' mForm is stored before ShowMe, which receives this instance, so members that rely on
        ' mForm already see the new form. Any failure is wrapped with the method name and
        ' rethrown.
        Try
            Dim pForm As New EvreRix.InventorDrawing
            ' set pointer to parent
            pForm.SetApp(pApp)
            mForm = pForm
            pForm.ShowMe(Me, sCallingProgram, sBexName, sBjtName)
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.Create() function", ex)
        End Try

    End Sub
    ''' <summary>
    '''  set pointer to IATVApp
    ''' </summary>
    Public Sub SetApp(ByRef mpApp As DORLAZAInterfacesVB.IATVApp)
        ' Must be called before Hex is assigned, because MapData reads pApp.Name, and before
        ' Create, which hands pApp to the form.
        pApp = mpApp
    End Sub
    ''' <summary>
    '''  open an Inventor document
    ''' </summary>
    Friend Function OpenDoc(ByRef sDocName As String) As Inventor.PartDocument
        ' Creates a new, invisible part document from the template named by sDocName rather than
        ' opening that file, then applies the current length units.
        Dim oDoc As PartDocument
        Try
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, sDocName, False)
            SetUOM(oDoc)
            OpenDoc = oDoc
            oDoc = Nothing
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.OpenDoc() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' build tree view then load it in GUI view
    ''' </summary>
    Friend Sub BuildTreeView()
        ' Builds the tree in a fixed order. Each Build...Node call reads and advances the running
        ' length in PartLength and writes Posi values into gExchanger that later steps and
        ' CreateExchanger read.
        Dim nodE As CTreeNode
        Dim nodFH As CTreeNode
        Dim nodSH As CTreeNode
        Dim nodRH As CTreeNode
        Dim nodSC As CTreeNode
        Dim nodBD As CTreeNode
        Dim nodFT As CTreeNode
        Dim nodBA As CTreeNode
        Dim PartLength As Double
        Dim FHOffset As Double
        Dim SHOffset As Double
        Dim RHOffset As Double
        Dim SCOffset As Double

        'Create EX  assembly node
        nodE = BuildEXASMNode()
        'build front head
        nodFH = BuildFrontHeadNode(nodE)
        BuildFrontHeadBackFlangeNode(nodFH, PartLength, FHOffset)
        BuildFrontHeadTsFlangeNode(nodFH, PartLength, FHOffset)
        BuildFHCylinderNode(nodFH, PartLength, FHOffset)
        BuildFHCoverFlangeNode(nodFH, PartLength, FHOffset)
        BuildFHCoverNode(nodFH, PartLength, FHOffset)
        'build shell 
        nodSH = BuildSHASMNode(nodE, SHOffset)
        BuildSFFlangeNode(nodSH, PartLength, SHOffset)
        BuildShellCylinderNode(nodSH, PartLength, SHOffset)
        BuildSRFlangeNode(nodSH, PartLength, SHOffset)
        ' Saddles must follow the shell chain because they read Shell.Posi.Dist, which
        ' BuildSHASMNode sets.
        BuildSaddleNode(nodSH)
        'build rear head
        PartLength = 0
        ' Only U rear heads and floating heads get a shell cover.
        Dim HasShellCover As Boolean = True
        If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR Then
            nodRH = BuildRHASMNode(nodE, RHOffset)
            ' BuildRHBackFlangeNode places the backing flange and restarts the length.
            ' BuildRHPartNodes adds the tubesheet flange, cylinder, cover flange and cover, or, for
            ' floating heads, the TS flange and cover.
            BuildRHBackFlangeNode(nodRH, PartLength)
            BuildRHPartNodes(nodRH, PartLength, RHOffset)
            If Not IsFloatingHead() Then
                HasShellCover = False
            End If
        End If
        If HasShellCover Then
            'build shell cover
            nodSC = BuildShellCoverNode(nodE, SCOffset)
            ' The second call fills the node the first one returned. PartLength still holds the
            ' rear head's value here, but this overload either ignores it (U) or resets it to 0.
            BuildShellCoverNode(nodSC, PartLength, SCOffset)
        End If
        'build bundle details
        nodBD = BuildBDASMNode(nodE)
        nodFT = BuildFRONTTSNode(nodBD)
        BuildFRONTTSOPTNode(nodFT)
        BuildBUNDLENode(nodBD)
        nodBA = BuildBAFFLESNode(nodBD)
        BuildBAFFLESOPTNode(nodBA)
        ' GetRearTSDist reads shell and tubesheet lengths, so this step needs MapData and
        ' CalculateFlangeLength to have run first.
        BuildREARTSNode(nodBD)
        'build bolts and nuts
        BuildBOLTSNode(nodE)

        ' The tree view receives a one-element list holding the root; BuildComponentList then
        ' appends nozzle nodes to subassembly nodes already in that tree.
        Dim ls As New List(Of CTreeNode)
        ls.Add(nodE)
        mForm.twList.ItemsSource = ls
        ' Nozzle nodes come last because FindNozzle needs the Posi values the Build...Node calls
        ' above wrote.
        BuildComponentList(nodE)
    End Sub
    ''' <summary>
    ''' Builds every subassembly through its builder and then, if the root node is selected, places
    ''' the saved subassembly files into a new top-level assembly and saves it. Once the builders
    ''' are reached, Inventor is quit on every path and the start and end times are shown in a
    ''' message box.
    ''' </summary>
    Friend Sub CreateExchanger()
        Dim StartTime As String
        StartTime = DateTime.Now.ToString("T")
        Dim root As CTreeNode

        ' The tree list comes from the form; with no tree nothing is created and Inventor is left
        ' running.
        Dim list As List(Of CTreeNode) = mForm.twList.ItemsSource
        If list Is Nothing OrElse list.Count = 0 Then Return
        Try
            'Create node representation
            'add assembly document
            Dim param As ParameterForCreate = New ParameterForCreate
            param.CApp = Me
            root = list(0).GetTreeNodeByName("EXASM")
            ''create front head parts
            mFrontHead = GetHeadAsm()
            param.Obj = gExchanger.FrontHead
            param.Node = list(0).GetTreeNodeByName("FHASM")
            mFrontHead.Create(param)

            'create shell parts
            mShell = GetShellAsm()
            param.Node = list(0).GetTreeNodeByName("SHASM")
            mShell.Create(param)

            ''create rear head parts
            mRearHead = GetHeadAsm()
            param.Obj = gExchanger.RearHead
            param.Node = list(0).GetTreeNodeByName("RHASM")
            mRearHead.Create(param)

            'create shell cover parts
            mShellCover = GetHeadAsm()
            param.Obj = gExchanger.ShellCover
            param.Node = list(0).GetTreeNodeByName("SCASM")
            mShellCover.Create(param)

            'create tubebundle parts
            mBundle = GetBundleAsm()
            param.Node = list(0).GetTreeNodeByName("BDASM")
            mBundle.Create(param)

            'create bolts and nut
            mBoltsNuts = GetBoltsAndNuts()
            param.Node = list(0).GetTreeNodeByName("BOLTS")
            mBoltsNuts.Create(param)

            Dim EndTime As String
            ' When the root node is not selected, only the subassemblies are made and no top-level
            ' assembly is written.
            If Not list(0).IsSelected Then
                mApp.Quit()
                EndTime = DateTime.Now.ToString("T")
                MsgBox("Start time: " & StartTime & vbNewLine & "End time:  " & EndTime)
                Return
            End If
            mForm.BGWorker.ReportProgress(1, "Creating " & list(0).Text & "...")
            ' IsSelectedItem is set on the node being worked on, alongside each progress message.
            root.IsSelectedItem = True
            Dim CompInvDoc As AssemblyDocument
            CompInvDoc = CreateAssemblyDoc()

            ''create new EX  assembly
            ''with parts
            Dim FileName As String

            ''add front head assembly
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("FHASM"))
            ' The front head file goes at the origin turned 180 degrees about Y, matching the
            ' rotation BuildFrontHeadNode recorded. AddPart skips any file that was not produced.
            AddPart(CompInvDoc, FileName, 0, 0, 0, 180.0)

            ''add shell assembly
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("SHASM"))
            ' The shell, rear head and shell cover files move only along X, by the Posi.Dist
            ' values set while building the tree, with Y and Z at 0 and no rotation. The bundle
            ' and bolts files are placed at the origin.
            AddPart(CompInvDoc, FileName, gExchanger.Shell.Posi.Dist, 0#, 0#, 0#)

            ''add real head assembly
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("RHASM"))
            AddPart(CompInvDoc, FileName, gExchanger.RearHead.Posi.Dist, 0#, 0#, 0#)

            ''add shell cover
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("SCASM"))
            AddPart(CompInvDoc, FileName, gExchanger.ShellCover.Posi.Dist, 0#, 0#, 0#)

            ''add bundle details
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("BDASM"))
            AddPart(CompInvDoc, FileName, 0, 0, 0, 0)

            ''add boltsnNuts
            FileName = mForm.GetFilename(list(0).GetTreeNodeByName("BOLTS"))
            AddPart(CompInvDoc, FileName, 0, 0, 0, 0)

            ''Save new model
            mForm.BGWorker.ReportProgress(1, "Saving " & root.Text & "...")
            root.IsSelectedItem = True
            ' IsASM True makes SaveDoc also delete the matching IDV file before saving.
            SaveDoc(CompInvDoc, mForm.GetFilename(root), True)
            mApp.Quit()
            EndTime = DateTime.Now.ToString("T")
            MsgBox("Start time: " & StartTime & vbNewLine & "End time:  " & EndTime)
        Catch ex As Exception
            ' Any failure closes the CAD application and still shows the times; the exception is
            ' then passed on to the worker, whose completed handler reports it.
            mApp.Quit()
            Dim EndTime As String
            EndTime = DateTime.Now.ToString("T")
            MsgBox("Start time: " & StartTime & vbNewLine & "End time:  " & EndTime)
            Throw New Exception("Encounter exception in CApplication.CreateExchanger() function", ex)
        End Try
    End Sub
    ''' <summary>
    '''  launch Inventor
    ''' </summary>
    Friend Function LaunchInventor() As Inventor.Application
        ' Attaches to a running Inventor first. If none is registered, it starts a new instance
        ' through its ProgID and hides it. It returns Nothing when neither works, so callers must
        ' check the result before using mApp.
        Try
            mApp = CType(System.Runtime.InteropServices.Marshal.GetActiveObject("Inventor.Application"), Inventor.Application)
        Catch e As Exception
            Try
                Dim invType As Type
                invType = Type.GetTypeFromProgID("Inventor.Application")
                mApp = CType(System.Activator.CreateInstance(invType), Inventor.Application)
                If Not IsNothing(mApp) Then
                    mApp.Visible = False
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Try
        Return mApp
    End Function
    ''' <summary>
    ''' Creates a visible part document from Inventor's default part template for the default
    ''' measuring system and drafting standard, then applies mUom. CreateCover falls back to this
    ''' when no cover template applies.
    ''' </summary>
    Friend Function CreatePartDoc() As Inventor.PartDocument
        Dim oDoc As PartDocument
        oDoc = Nothing
        Try
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, _
            mApp.GetTemplateFile(DocumentTypeEnum.kPartDocumentObject, _
            SystemOfMeasureEnum.kDefaultSystemOfMeasure, _
            DraftingStandardEnum.kDefault_DraftingStandard), _
            True)

            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreatePartDoc function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Picks a flange template. When CreateType is 0, hub types F5 and F6 use hubflange and every
    ''' other type uses ringflange, each switching to its "2" variant when recessType is 3. The lap
    ''' joint ring creation type overrides that choice. The document is opened invisibly with the
    ''' current units.
    ''' </summary>
    Friend Function CreateBodyFlange( _
    ByRef Flange As tagBODYFLANGE, ByRef CreateType As eFLANGECREATION) As Inventor.PartDocument
        Dim TempFile As String = ""
        Dim oDoc As Inventor.PartDocument
        Try
            If CreateType = 0 Then
                Select Case Flange.Type
                    Case eBODYFLANGETYPE.BF_HUB_F5, eBODYFLANGETYPE.BF_HUB_F6
                        TempFile = gTemplatePath + "hubflange.ipt"
                        If Flange.recessType = 3 Then
                            TempFile = gTemplatePath + "hubflange2.ipt"
                        End If
                    Case Else
                        TempFile = gTemplatePath + "ringflange.ipt"
                        If Flange.recessType = 3 Then
                            TempFile = gTemplatePath + "ringflange2.ipt"
                        End If
                End Select
            End If
            If CreateType = eFLANGECREATION.CREATE_LAPJOINTRING Then
                TempFile = gTemplatePath + "lapjointring.ipt"
            End If

            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)

            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateBodyFlange() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' create a saddle part
    ''' </summary>
    Friend Function CreateSaddle(ByRef Saddle As tagSADDLE) As Inventor.PartDocument
        ' Chooses a saddle template: type 1 goes by gusset count (2, or otherwise the three-gusset
        ' file), and type 2 uses the vertical file. Each is replaced by its WithPad variant when a
        ' wear plate depth is set.
        Dim TempFile As String = ""
        Dim oDoc As Inventor.PartDocument
        Try
            If Saddle.Type = 1 Then
                If Saddle.numGusset = 2 Then
                    TempFile = gTemplatePath + "SaddleHor2GussetNoPad.ipt"
                    If Saddle.depthWear > 0 Then
                        TempFile = gTemplatePath + "SaddleHor2GussetWithPad.ipt"
                    End If

                Else
                    TempFile = gTemplatePath + "SaddleHor3GussetNoPad.ipt"
                    If Saddle.depthWear > 0 Then
                        TempFile = gTemplatePath + "SaddleHor3GussetWithPad.ipt"
                    End If
                End If
            ElseIf Saddle.Type = 2 Then
                TempFile = gTemplatePath + "SaddleVerNoPad.ipt"
                If Saddle.depthWear > 0 Then
                    TempFile = gTemplatePath + "SaddleVerWithPad.ipt"
                End If
            End If
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)

            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateSaddle() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Maps a nozzle and a creation kind to a template. Domes follow the dome type, with
    ''' ellipsoidal as the default. Nozzles and pads on a head follow groups of CoverType values,
    ''' and those on a shell follow whether a dome exists. It returns Nothing when the chosen file
    ''' is not found, so callers must test the result.
    ''' </summary>
    Friend Function CreateNozzle( _
    ByRef Nozz As tagNOZZLE, ByRef CreateType As eNOZZLECREATION) As Inventor.PartDocument
        Dim TempFile As String = ""
        Dim oDoc As Inventor.PartDocument
        Dim HasDome As Boolean
        Dim IsOnHead As Boolean

        Try
            ' A dome counts as present only when its OD is positive. A HeadLoc above 0 means
            ' MapData placed the nozzle on the front head, rear head or shell cover.
            If Nozz.Dome.OD > 0 Then HasDome = True Else HasDome = False
            If Nozz.HeadLoc > 0 Then IsOnHead = True Else IsOnHead = False
            Select Case CreateType
                Case eNOZZLECREATION.CREATE_DOME
                    Select Case Nozz.Dome.Type
                        Case eDOMETYPE.DOME_HEMI
                            TempFile = gTemplatePath + "HemiDomeOnCylinder.ipt"
                        Case eDOMETYPE.DOME_TORIS
                            TempFile = gTemplatePath + "TorisDomeOnCylinder.ipt"
                        Case eDOMETYPE.DOME_CONE
                            TempFile = gTemplatePath + "ConeDomeOnCylinder.ipt"
                        Case Else
                            TempFile = gTemplatePath + "EllipsDomeOnCylinder.ipt"
                    End Select
                Case eNOZZLECREATION.CREATE_NOZZLE
                    If IsOnHead Then
                        If Nozz.CoverType = 1 Or Nozz.CoverType = 2 Or Nozz.CoverType = 10 Or Nozz.CoverType = 6 Then
                            TempFile = gTemplatePath + "NozzleOnFlatCover.ipt"
                        End If
                        If Nozz.CoverType = 3 Or Nozz.CoverType = 11 Then
                            TempFile = gTemplatePath + "NozzleOnEllipsCover.ipt"
                        End If
                        If Nozz.CoverType = 4 Or Nozz.CoverType = 8 Or Nozz.CoverType = 12 Then
                            TempFile = gTemplatePath + "NozzleOnTorisCover.ipt"
                        End If
                        If Nozz.CoverType = 5 Then
                            TempFile = gTemplatePath + "NozzleOnHemisCover.ipt"
                        End If
                    Else
                        If Not HasDome Then
                            TempFile = gTemplatePath + "NozzleHubOnCylinder.ipt"
                        Else
                            Select Case Nozz.Dome.Type
                                Case eDOMETYPE.DOME_HEMI
                                    TempFile = gTemplatePath + "NozzleHubOnHemiDome.ipt"
                                Case eDOMETYPE.DOME_TORIS
                                    TempFile = gTemplatePath + "NozzleHubOnTorisDome.ipt"
                                Case eDOMETYPE.DOME_CONE
                                    TempFile = gTemplatePath + "NozzleHubOnConeDome.ipt"
                                Case Else
                                    TempFile = gTemplatePath + "NozzleHubOnEllipsDome.ipt"
                            End Select
                        End If
                    End If
                Case eNOZZLECREATION.CREATE_NOZZLE_PAD
                    If IsOnHead Then
                        If Nozz.CoverType = 1 Or Nozz.CoverType = 2 Or Nozz.CoverType = 10 Or Nozz.CoverType = 6 Then
                            TempFile = gTemplatePath + "NozzlePadOnFlatCover.ipt"
                        End If
                        If Nozz.CoverType = 3 Or Nozz.CoverType = 11 Then
                            TempFile = gTemplatePath + "NozzlePadOnEllipsCover.ipt"
                        End If
                        If Nozz.CoverType = 4 Or Nozz.CoverType = 8 Or Nozz.CoverType = 12 Then
                            TempFile = gTemplatePath + "NozzlePadOnTorisCover.ipt"
                        End If
                        If Nozz.CoverType = 5 Then
                            TempFile = gTemplatePath + "NozzlePadOnHemisCover.ipt"
                        End If
                    Else
                        If Not HasDome Then
                            TempFile = gTemplatePath + "NozzlePadOnCylinder.ipt"
                        Else
                            Select Case Nozz.Dome.Type
                                Case eDOMETYPE.DOME_HEMI
                                    TempFile = gTemplatePath + "NozzlePadOnHemiDome.ipt"
                                Case eDOMETYPE.DOME_TORIS
                                    TempFile = gTemplatePath + "NozzlePadOnTorisDome.ipt"
                                Case eDOMETYPE.DOME_CONE
                                    TempFile = ""   ''cone dome with pad is not available
                                Case Else
                                    TempFile = gTemplatePath + "NozzlePadOnEllipsDome.ipt"
                            End Select
                        End If
                    End If
                Case eNOZZLECREATION.CREATE_DOME_PAD
                    TempFile = gTemplatePath + "NozzlePadOnCylinder.ipt"
            End Select
            ' Dir returns an empty string for a missing file, which turns a missing template into
            ' a Nothing result rather than an Inventor error.
            If Dir(TempFile) <> "" Then
                oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)
                SetUOM(oDoc)
                Return oDoc
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateNozzle() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Only the two kettle reducers have their own templates; cylinders, kettle bodies, outer
    ''' expansion joint cylinders and any other kind all use cylinder.ipt.
    ''' </summary>
    Friend Function CreateShell( _
    ByRef CylinderType As eSHELLCYLINDERTYPE) As Inventor.PartDocument
        Dim TempFile As String
        Dim oDoc As Inventor.PartDocument
        Try
            Select Case CylinderType
                Case eSHELLCYLINDERTYPE.SHELL_REDUCER1
                    TempFile = gTemplatePath + "kettlereducer1.ipt"
                Case eSHELLCYLINDERTYPE.SHELL_REDUCER2
                    TempFile = gTemplatePath + "kettlereducer2.ipt"
                Case eSHELLCYLINDERTYPE.SHELL_CYLINDER1, eSHELLCYLINDERTYPE.SHELL_KETTLE, eSHELLCYLINDERTYPE.SHELL_EXPJOUTER
                    TempFile = gTemplatePath + "cylinder.ipt"
                Case Else
                    TempFile = gTemplatePath + "cylinder.ipt"
            End Select
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)
            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateShell() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Bellows templates are numbered by the convolution count MapData stored in num, so 3 opens
    ''' expjbellow3.ipt. Flued and flange-only joints have fixed templates.
    ''' </summary>
    Friend Function CreateExpj(ByRef Expj As tagEXPJ) As Inventor.PartDocument
        Dim TempFile As String = ""
        Dim oDoc As Inventor.PartDocument
        Try
            Select Case Expj.Type
                Case eEXPJTYPE.BELLOWTYPE
                    TempFile = gTemplatePath + "expjbellow" + CStr(Expj.num) + ".ipt"
                Case eEXPJTYPE.FLANGE_FLUED
                    TempFile = gTemplatePath + "expjflangedflued.ipt"
                Case eEXPJTYPE.FLANGE_ONLY
                    TempFile = gTemplatePath + "expjflangedonly.ipt"
            End Select
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)

            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateExpj() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Torispherical and klöpper covers share toriscover.ipt, and ellipsoidal and korbbogen covers
    ''' share ellipscover.ipt. Bolted, flat and any unlisted type leave TempFile empty and get a
    ''' blank default part from CreatePartDoc.
    ''' </summary>
    Friend Function CreateCover(ByRef Cover As tagHEADCOVER) As Inventor.PartDocument
        Dim TempFile As String = ""
        Dim oDoc As Inventor.PartDocument
        Try
            Select Case Cover.Type
                Case eHEADCOVERTYPE.COVER_TORIS
                    TempFile = gTemplatePath + "toriscover.ipt"
                Case eHEADCOVERTYPE.COVER_HEMI
                    TempFile = gTemplatePath + "hemicover.ipt"
                Case eHEADCOVERTYPE.COVER_CONE
                    TempFile = gTemplatePath + "conecover.ipt"

                Case eHEADCOVERTYPE.COVER_DISHED
                    TempFile = gTemplatePath + "dishcover.ipt"
                Case eHEADCOVERTYPE.COVER_ELLIP
                    TempFile = gTemplatePath + "ellipscover.ipt"

                Case eHEADCOVERTYPE.COVER_KLUPPER
                    TempFile = gTemplatePath + "toriscover.ipt"

                Case eHEADCOVERTYPE.COVER_KORBBOGEN
                    TempFile = gTemplatePath + "ellipscover.ipt"
                Case eHEADCOVERTYPE.COVER_BOLTED
                Case eHEADCOVERTYPE.COVER_FLAT
            End Select
            If TempFile = "" Then
                Return CreatePartDoc()
            Else
                oDoc = mApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, TempFile, False)
                SetUOM(oDoc)
                Return oDoc
            End If
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateCover() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Late-bound so it accepts both part and assembly documents. mUom 1 sets millimetres and any
    ''' other value inches, so it must be called after mUom is final, that is after MapData.
    ''' </summary>
    Friend Sub SetUOM(ByRef oDoc As Object)
        Try
            If mUom = 1 Then
                oDoc.UnitsOfMeasure.LengthUnits = Inventor.UnitsTypeEnum.kMillimeterLengthUnits
            Else
                oDoc.UnitsOfMeasure.LengthUnits = Inventor.UnitsTypeEnum.kInchLengthUnits
            End If
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.SetUOM() function", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Create new assembly document
    ''' </summary>
    Friend Function CreateAssemblyDoc() As Inventor.AssemblyDocument
        ' Visible assembly from Inventor's default assembly template, with the current length
        ' units.
        Dim oDoc As AssemblyDocument
        oDoc = Nothing
        Try
            oDoc = mApp.Documents.Add(DocumentTypeEnum.kAssemblyDocumentObject, mApp.GetTemplateFile(DocumentTypeEnum.kAssemblyDocumentObject, _
            SystemOfMeasureEnum.kDefaultSystemOfMeasure, _
            DraftingStandardEnum.kDefault_DraftingStandard), _
            True)
            SetUOM(oDoc)
            Return oDoc
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.CreateAssemblyDoc() function", ex)
        End Try
    End Function
    ''' <summary>
    ''' Places a file into the assembly after rotating it Rot degrees about the Y axis through the
    ''' origin (90 becomes pi/2 radians), then translating it. The translation is applied without
    ''' resetting that rotation. A missing or empty file name is skipped without error.
    ''' </summary>
    Friend Sub AddPart( _
    ByRef pDoc As Inventor.AssemblyDocument, _
    ByRef Filename As String, _
    Optional ByRef XOff As Double = 0.0, _
    Optional ByRef YOff As Double = 0.0, _
    Optional ByRef ZOff As Double = 0.0, _
    Optional ByRef Rot As Double = 0.0)
        '' Set oDef as default assembly component definition.
        Dim oDef As AssemblyComponentDefinition
        Dim oTG As TransientGeometry
        Dim oMatrix As Matrix
        Try
            If Dir(Filename) = "" Or Filename = "" Then Exit Sub
            oDef = pDoc.ComponentDefinition
            oTG = mApp.TransientGeometry
            oMatrix = oTG.CreateMatrix
            oMatrix.SetToRotation((2 * DataType.PI * Rot) / 360, oTG.CreateVector(0#, 1#, 0#), oTG.CreatePoint(0#, 0#, 0#))
            oMatrix.SetTranslation(oTG.CreateVector(XOff, YOff, ZOff), False)
            oDef.Occurrences.Add(Filename, oMatrix)
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.AddPart() function", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Like AddPart, but it returns the new occurrence and does not wrap errors. The Y rotation is
    ''' applied only for a positive RotY, so negative angles are ignored.
    ''' </summary>
    Friend Function AddPart2( _
    ByRef pDoc As Inventor.AssemblyDocument, _
    ByRef Filename As String, _
    ByRef NewX As Double, _
    ByRef NewY As Double, _
    ByRef NewZ As Double, _
    Optional ByRef RotY As Double = 0.0) As Inventor.ComponentOccurrence
        '' Set oDef as default assembly component definition.
        Dim NewCompoccurrence As ComponentOccurrence
        Dim oDef As AssemblyComponentDefinition
        oDef = pDoc.ComponentDefinition
        '' Get the TransientGeometry object.
        Dim oTG As TransientGeometry
        oTG = mApp.TransientGeometry
        '' Create a Matrix object.
        Dim oMatrix As Matrix
        oMatrix = oTG.CreateMatrix
        '' Place the new component.
        If (RotY > 0) Then
            oMatrix.SetToRotation((2 * DataType.PI * RotY) / 360, oTG.CreateVector(0#, 1#, 0#), oTG.CreatePoint(0#, 0#, 0#))
        End If
        oMatrix.SetTranslation(oTG.CreateVector(NewX, NewY, NewZ), False)
        NewCompoccurrence = oDef.Occurrences.Add(Filename, oMatrix)
        AddPart2 = NewCompoccurrence
    End Function
    ''' <summary>
    ''' Deletes any existing file at the target path and, for assemblies, the file with the same
    ''' name ending in IDV. It then updates the first view, saves and closes. A document that has
    ''' been saved before is written as a copy, and a new one is saved in place; either way it is
    ''' closed without a further save.
    ''' </summary>
    Friend Sub SaveDoc(ByRef oDoc As Object, ByRef sFileName As String, Optional ByRef IsASM As Boolean = False, Optional ByRef ShowMsg As Boolean = False)
        '-------------------------------------------------------
        'Save the drawing
        '-------------------------------------------------------
        Try
            If ShowMsg Then
                Me.UIForm.BGWorker.ReportProgress(1, "Saving file " & sFileName & "...")
            End If
            If Dir(sFileName) <> "" Then Kill(sFileName)
            Dim FileToDelete As String
            If IsASM Then
                ' Len - 3 drops the three-letter extension but keeps the dot, so x.iam becomes
                ' x.IDV.
                FileToDelete = Microsoft.VisualBasic.Left(sFileName, Len(sFileName) - 3) & "IDV"
                If Dir(FileToDelete) <> "" Then Kill(FileToDelete)
            End If
            If oDoc.Views.Count > 0 Then
                CreateModel.UpdateView(oDoc.Views(1))
            End If
            If oDoc.FileSaveCounter > 0 Then
                oDoc.SaveAs(sFileName, True)
                oDoc.Close(True)
            Else
                oDoc.SaveAs(sFileName, False)
                oDoc.Close(True)
            End If
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.SaveDoc() function", ex)
        End Try

    End Sub
    ''' <summary>
    ''' The shell distance is just the front tubesheet thickness.
    ''' </summary>
    Friend Function GetShellDist() As Double
        Return gExchanger.FrontTS.tks
    End Function
    ''' <summary>
    ''' Sums the front flange extended length less the front tubesheet's side 1 inner recess, the
    ''' cylinder length and the rear flange extended length, then takes off the shell cover flange
    ''' recess and the cover's outer gasket recess. Example: 0.8 - 0.3 + 500 + 0.8 with no cover
    ''' recesses gives 501.3.
    ''' </summary>
    Friend Function GetShellLength() As Double
        Return gExchanger.Shell.FrontFlange.ExtendedLength - gExchanger.FrontTS.recessGaskID(1).tks _
        + gExchanger.Shell.Cylinder.length + gExchanger.Shell.RearFlange.ExtendedLength _
        - gExchanger.ShellCover.CoverFlange.recessDepth - gExchanger.ShellCover.Cover.recessGaskOD.tks
    End Function
    ''' <summary>
    ''' Fixed rear heads use the cylinder plus both tubesheets less their side 1 recesses, but
    ''' switch to the tube length once any tube row exists. Because Tubes.Dist is the negated tube
    ''' projection, tubes 500 long projecting 0.3 give 499.4 before the side 0 recesses are taken
    ''' off.
    ''' </summary>
    Friend Function GetShellAndTSLength() As Double
        Select Case gExchanger.RearHeadType
            Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR
                GetShellAndTSLength = gExchanger.Shell.Cylinder.length + gExchanger.FrontTS.tks - gExchanger.FrontTS.recessGaskID(1).tks _
                + gExchanger.RearTS.tks - gExchanger.RearTS.recessGaskID(1).tks
                If gExchanger.Tubes.Loc.Count <> 0 Then
                    GetShellAndTSLength = gExchanger.Tubes.length + 2 * gExchanger.Tubes.Dist _
                      - gExchanger.FrontTS.recessGaskID(0).tks - gExchanger.RearTS.recessGaskID(0).tks
                End If
            ' Other rear heads use the shell length plus the front tubesheet less its side 1
            ' recess; an N front head keeps the full tubesheet thickness.
            Case Else
                GetShellAndTSLength = GetShellLength() + gExchanger.FrontTS.tks - gExchanger.FrontTS.recessGaskID(1).tks
                If gExchanger.FrontHeadType = eFRONTHEADTYPE.TEMA_N_FRONT Then
                    GetShellAndTSLength = GetShellLength() + gExchanger.FrontTS.tks
                End If
        End Select
    End Function
    ''' <summary>
    ''' Builds one subassembly file from the parts a builder produced. It does nothing when the node
    ''' is unselected or the part list is empty; otherwise each part is placed at its X and Y
    ''' offsets and rotation, and the assembly is saved under the node's file name.
    ''' </summary>
    Friend Sub InsertDocstoAssembly(ByRef nodP As CTreeNode, ByRef PartInfos As CPartInfos)
        Dim CompInvDoc As AssemblyDocument
        Dim FileName As String
        Try
            If Not nodP.IsSelected Or PartInfos.Count = 0 Then Exit Sub
            mForm.BGWorker.ReportProgress(1, "Creating " & nodP.Text & "...")
            nodP.IsSelectedItem = True
            CompInvDoc = CreateAssemblyDoc()
            'Parts Information in a CTreeNode
            For Each P As CPartInfo In PartInfos
                mForm.BGWorker.ReportProgress(1, "Insert " & P.PartText & " to assembly file...")
                With P
                    AddPart(CompInvDoc, .PartFilename, .XOff, .YOff, 0, .Rotation)
                End With
            Next P
            mForm.BGWorker.ReportProgress(1, "Saving " & nodP.Text & "...")
            nodP.IsSelectedItem = True
            FileName = mForm.GetFilename(nodP)
            SaveDoc(CompInvDoc, FileName, True)
        Catch ex As Exception
            Throw New Exception("Encounter exception in CApplication.InsertDocstoAssembly() function", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fixed heads sit at GetShellAndTSLength. Floating heads sit at the tube length plus both
    ''' negative tube projections, less the side 0 recesses of the two tubesheets.
    ''' </summary>
    Private Function GetRearHeadDist() As Double
        If Not IsFloatingHead() Then
            GetRearHeadDist = GetShellAndTSLength()
        Else
            GetRearHeadDist = ( _
            2 * gExchanger.Tubes.Dist + gExchanger.Tubes.length _
          - gExchanger.FrontTS.recessGaskID(0).tks - gExchanger.RearTS.recessGaskID(0).tks)
        End If

    End Function
    ''' <summary>
    ''' find dist to rear tubesheet
    ''' </summary>
    Private Function GetRearTSDist() As Double
        ' Uses the same distances as GetRearHeadDist, so the rear tubesheet and a floating rear
        ' head start at the same point.
        If Not IsFloatingHead() Then
            GetRearTSDist = GetShellAndTSLength()
        Else
            GetRearTSDist = 2 * gExchanger.Tubes.Dist + gExchanger.Tubes.length _
             - gExchanger.RearTS.recessGaskID(0).tks - gExchanger.FrontTS.recessGaskID(0).tks
        End If
    End Function

    ''' <summary>
    ''' check if it is a floating type head
    ''' </summary>
    Private Function IsFloatingHead() As Boolean
        ' Every rear type except L, M, N and W counts as floating, including S, T, P and U.
        Select Case gExchanger.RearHeadType
            Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR, eREARHEADTYPE.TEMA_W_REAR
                IsFloatingHead = False
            Case Else
                IsFloatingHead = True
        End Select
    End Function
    ''' <summary>
    ''' check if rear head bolted to rear cover flange and tube sheet
    ''' </summary>
    Private Function IsSTHead() As Boolean
        ' True only for S and T; BuildRHPartNodes uses it to position the cover of a floating
        ' head.
        Select Case gExchanger.RearHeadType
            Case eREARHEADTYPE.TEMA_S_REAR, eREARHEADTYPE.TEMA_T_REAR
                IsSTHead = True
            Case Else
                IsSTHead = False
        End Select

    End Function

    ''' <summary>
    ''' Finds the nozzles on each part and adds one node per nozzle under its subassembly. Tube side
    ''' nozzles are lettered from A across the front head cylinder, front cover, rear cylinder and
    ''' rear cover, and the letters restart at A for shell side nozzles. Node names use the
    ''' one-based nozzle index, so Nozzles(2) becomes NOZZTS3.
    ''' </summary>
    Private Sub BuildComponentList(ByVal node As CTreeNode)
        Dim NozzChr As String
        Dim ChrNum As Short = 65
        Dim cFHnode As CTreeNode
        Dim cRHnode As CTreeNode
        Dim cSCnode As CTreeNode
        Dim cSHnode As CTreeNode
        Dim inode As Short
        Dim NozzNum As Short
        Dim pnode As CTreeNode


        With gExchanger.FrontHead

            ' FromDist is the tiny negative front head distance, which sends FindNozzle into its
            ' front side branch.
            FindNozzle(gExchanger.FrontHead.Posi.Dist, _
            .Cylinder.length, .Cylinder.OD, .Cylinder.Posi.Dist, 0, .Cylinder.NozzNum)

            cFHnode = node.GetTreeNodeByName("FHASM")
            inode = 0
            ' Each part holds at most ten nozzle numbers, and the loop stops at the first entry
            ' that is zero or negative.
            Do While inode <= 9
                NozzNum = gExchanger.FrontHead.Cylinder.NozzNum(inode)
                If NozzNum <= 0 Then Exit Do
                NozzChr = Chr(ChrNum)
                pnode = New CTreeNode
                pnode.Text = "Tube side nozzle " + NozzChr + ", tube side nozzle " + NozzChr + ".ipt"
                pnode.Title = "Tube side nozzle " + NozzChr + ", tube side nozzle " + NozzChr + ".ipt"
                pnode.Name = "NOZZTS" + NozzNum.ToString
                pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                pnode.IsSelected = False

                cFHnode.Children.Add(pnode)
                ChrNum += 1
                inode += 1
            Loop
        End With
        With gExchanger.FrontHead.Cover
            FindNozzleinCovers(.Posi.Dist, 1, _
             .OD, 0, 0, .NozzNum)
            inode = 0
            Do While inode <= 9
                NozzNum = gExchanger.FrontHead.Cover.NozzNum(inode)
                If NozzNum <= 0 Then Exit Do
                NozzChr = Chr(ChrNum)
                pnode = New CTreeNode
                pnode.Text = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr & ".ipt"
                pnode.Title = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr _
                & ".ipt"
                pnode.Name = "NOZZTS" & NozzNum.ToString
                pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                pnode.IsSelected = False
                cFHnode.Children.Add(pnode)
                ChrNum += 1
                inode += 1
            Loop
        End With

        cRHnode = node.GetTreeNodeByName("RHASM")
        ' Rear head nozzles are listed only for rear types other than U, S and T. For those three,
        ' MapData gives zone 9 nozzles HeadLoc 3, and they appear under the shell cover instead.
        If (gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR) And _
         (gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_S_REAR) And _
         (gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_T_REAR) Then
            With gExchanger.RearHead.Cylinder
                FindNozzle(gExchanger.RearHead.Posi.Dist, _
                .length, .OD, .Posi.Dist, 0, .NozzNum)
                inode = 0
                Do While inode <= 9
                    NozzNum = gExchanger.RearHead.Cylinder.NozzNum(inode)
                    If NozzNum <= 0 Then Exit Do
                    NozzChr = Chr(ChrNum)
                    pnode = New CTreeNode
                    pnode.Text = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr & ".ipt"
                    pnode.Title = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr _
                    & ".ipt"
                    pnode.IsSelected = False
                    pnode.Name = "NOZZTS" & NozzNum.ToString
                    pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                    cRHnode.Children.Add(pnode)
                    ChrNum += 1
                    inode += 1
                Loop
            End With
            With gExchanger.RearHead.Cover
                ' Head number 2 selects the nozzles MapData marked as being on the rear head.
                FindNozzleinCovers(.Posi.Dist, 2, _
                .OD, 0, 0, .NozzNum)
                inode = 0
                Do While inode <= 9
                    NozzNum = gExchanger.RearHead.Cover.NozzNum(inode)
                    If NozzNum <= 0 Then Exit Do
                    NozzChr = Chr(ChrNum)
                    pnode = New CTreeNode
                    pnode.Text = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr & ".ipt"
                    pnode.Title = "Tube side nozzle " & NozzChr & ", tube side nozzle " & NozzChr _
                    & ".ipt"
                    pnode.Name = "NOZZTS" & NozzNum.ToString
                    pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                    pnode.IsSelected = False
                    cRHnode.Children.Add(pnode)
                    ChrNum += 1
                    inode += 1
                Loop
            End With
        End If
        ''add nozzle on shell cover
        ChrNum = 65
        ' Letters restart at A (character code 65), so shell side nozzles are lettered
        ' independently of tube side ones.
        cSCnode = node.GetTreeNodeByName("SCASM")
        If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR Or _
         gExchanger.RearHeadType = eREARHEADTYPE.TEMA_S_REAR Or _
         gExchanger.RearHeadType = eREARHEADTYPE.TEMA_T_REAR Then
            With gExchanger.ShellCover.Cover
                FindNozzleinCovers(.Posi.Dist, 3, _
                .OD, 0, 0, .NozzNum)
                inode = 0
                Do While inode <= 9
                    NozzNum = gExchanger.ShellCover.Cover.NozzNum(inode)
                    If NozzNum <= 0 Then Exit Do
                    NozzChr = Chr(ChrNum)
                    pnode = New CTreeNode
                    pnode.Text = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr & ".ipt"
                    pnode.Title = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr _
                    & ".ipt"
                    pnode.Name = "NOZZSS" & NozzNum.ToString
                    pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                    pnode.IsSelected = False
                    cSCnode.Children.Add(pnode)
                    ChrNum += 1
                    inode += 1
                Loop
            End With
        End If
        cSHnode = node.GetTreeNodeByName("SHASM")

        With gExchanger.Shell.Cylinder.Cylinder1
            FindNozzle(gExchanger.Shell.Posi.Dist, _
            .length, .OD, .Posi.Dist, 0, .NozzNum)

            inode = 0
            Do While inode <= 9
                NozzNum = gExchanger.Shell.Cylinder.Cylinder1.NozzNum(inode)
                If NozzNum <= 0 Then Exit Do
                NozzChr = Chr(ChrNum)
                pnode = New CTreeNode
                pnode.Text = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr & ".ipt"
                pnode.Title = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr _
                & ".ipt"
                pnode.Name = "NOZZSS" & NozzNum.ToString
                pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                pnode.IsSelected = False
                cSHnode.Children.Add(pnode)
                ChrNum += 1
                inode += 1
            Loop
        End With
        ''add kettle nozzle and update saddle support base distance
        '' if hex is kettle type, and saddle type is horizontal
        Select Case gExchanger.ShellType
            Case eSHELLTYPE.TEMA_K_SHELL
                With gExchanger.Shell.Cylinder.Kettle
                    ' Kettle nozzles take the kettle offset as YOff. Side nozzles at 90 or 270
                    ' degrees, two of the four orientations CalNozzleEccentricity snaps to, also
                    ' have their projection raised by that offset.
                    FindNozzle(gExchanger.Shell.Posi.Dist, _
                    .length, .OD, .Posi.Dist, .Posi.YOff, .NozzNum)
                    inode = 0
                    Do While inode <= 9
                        NozzNum = gExchanger.Shell.Cylinder.Kettle.NozzNum(inode)
                        If NozzNum <= 0 Then Exit Do
                        NozzChr = Chr(ChrNum)
                        pnode = New CTreeNode
                        pnode.Text = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr & ".ipt"
                        pnode.Title = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr _
                        & ".ipt"
                        pnode.Name = "NOZZSS" & NozzNum.ToString
                        pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                        pnode.IsSelected = False
                        cSHnode.Children.Add(pnode)
                        ChrNum += 1
                        With gExchanger.Nozzles(NozzNum - 1)
                            If .Orient = 270 Then
                                .Projection += gExchanger.Shell.Cylinder.Kettle.Posi.YOff
                            ElseIf .Orient = 90 Then
                                .Projection += gExchanger.Shell.Cylinder.Kettle.Posi.YOff
                            End If
                        End With
                        inode += 1
                    Loop
                End With
                ' The saddle base height grows by the kettle offset. This runs after
                ' BuildSaddleNode, and MapData resets the value on the next Hex assignment.
                With gExchanger.Shell.Saddle
                    If .xShellCenterToBase <> 0 Then
                        .xShellCenterToBase += gExchanger.Shell.Cylinder.Kettle.Posi.YOff
                    End If
                End With
        End Select
        If gExchanger.Shell.Cylinder.Expj.OuterCylinder.length > 0 Then
            With gExchanger.Shell.Cylinder.Expj.OuterCylinder
                ' The outer cylinder passes .Dist rather than Posi.Dist as its offset, so its
                ' nozzle range starts one flex length past cylinder A.
                FindNozzle(gExchanger.Shell.Posi.Dist, _
                .length, .OD, .Dist, 0, .NozzNum)
                inode = 0
                Do While inode <= 9
                    NozzNum = .NozzNum(inode)
                    If NozzNum <= 0 Then Exit Do
                    NozzChr = Chr(ChrNum)
                    pnode = New CTreeNode
                    pnode.Text = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr & ".ipt"
                    pnode.Title = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr _
                    & ".ipt"
                    pnode.Name = "NOZZSS" & NozzNum.ToString
                    pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                    pnode.IsSelected = False
                    cSHnode.Children.Add(pnode)
                    ChrNum += 1
                    inode += 1
                Loop
            End With
        End If
        If gExchanger.Shell.Cylinder.Cylinder2.length > 0 Then
            With gExchanger.Shell.Cylinder.Cylinder2
                FindNozzle(gExchanger.Shell.Posi.Dist, _
                .length, .OD, .Posi.Dist, 0, .NozzNum)
                inode = 0
                Do While inode <= 9
                    NozzNum = gExchanger.Shell.Cylinder.Cylinder2.NozzNum(inode)
                    If NozzNum <= 0 Then Exit Do
                    NozzChr = Chr(ChrNum)
                    pnode = New CTreeNode
                    pnode.Text = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr & ".ipt"
                    pnode.Title = "Shell side nozzle " & NozzChr & ", shell side nozzle " & NozzChr _
                    & ".ipt"
                    pnode.Name = "NOZZSS" & NozzNum.ToString
                    pnode.Image = New BitmapImage(New System.Uri("/EvreRix;component/Resources/NOZZLE.bmp", System.UriKind.RelativeOrAbsolute))
                    pnode.IsSelected = False
                    cSHnode.Children.Add(pnode)
                    ChrNum += 1
                    inode += 1
                Loop
            End With
        End If

    End Sub
    ''' <summary>
    ''' find nozzle location for the node that is airborne from head
    ''' </summary>
    Private Sub FindNozzle(ByRef FromDist As Double, ByRef length As Double, _
    ByRef OD As Double, ByRef XOff As Double, ByRef YOff As Double, ByRef NozzNum() As Short)
        ' Scans all 15 nozzle slots for shell-mounted nozzles (HeadLoc 0) that fall on one part
        ' and records them. For a front head part (FromDist negative) the part runs back from
        ' FromDist - XOff by its length; otherwise it runs forward from FromDist + XOff, with both
        ' ends excluded. Example: a shell at 10, a cylinder offset of 5 and a length of 100 cover
        ' 15 to 115, so a nozzle at 60 gets PosiOnCyl 45 and Posi.Dist 50.
        Dim inz As Integer
        Dim ioall As Short
        Dim ncurrdist As Double
        Dim IsOnPart As Boolean
        Dim estartdist As Double = 0
        ioall = 0

        For inz = 0 To 14
            ncurrdist = gExchanger.Nozzles(inz).Dist
            IsOnPart = False
            If gExchanger.Nozzles(inz).HeadLoc = 0 Then 'attach on cylinder
                If FromDist < 0 Then
                    estartdist = FromDist - XOff
                    ' GetDistSign gives front side nozzles negative distances, so only negative
                    ' values are compared here.
                    If ncurrdist < 0 And ncurrdist > estartdist - length Then
                        IsOnPart = True
                    End If
                Else 'rear shell
                    estartdist = FromDist + XOff
                    If ncurrdist > estartdist And ncurrdist < estartdist + length Then
                        IsOnPart = True
                    End If
                End If
            End If
            If IsOnPart Then
                ' CylinderOD must be set before CalNozzleEccentricity, which reads it.
                gExchanger.Nozzles(inz).CylinderOD = OD
                gExchanger.Nozzles(inz).PosiOnCyl = Math.Abs(ncurrdist) - Math.Abs(estartdist)
                gExchanger.Nozzles(inz).Posi.Dist = Math.Abs(ncurrdist) - Math.Abs(FromDist)
                gExchanger.Nozzles(inz).Posi.YOff = YOff
                ' Stored one-based so that zero can mark the end of the list, which the loops in
                ' BuildComponentList rely on.
                NozzNum(ioall) = inz + 1
                ioall = ioall + 1
                CalNozzleEccentricity(gExchanger.Nozzles(inz))
                ' Front side nozzles keep rotation 0, and rear side ones are turned 180 degrees.
                If FromDist < 0 Then
                    gExchanger.Nozzles(inz).Posi.Rotation = 0.0
                Else
                    gExchanger.Nozzles(inz).Posi.Rotation = 180
                End If

            End If
        Next inz
    End Sub
    ''' <summary>
    ''' find nozzle location for the node that is on a head
    ''' </summary>
    ''' <param name="Head">1 for front 2 for rear head</param>
    Private Sub FindNozzleinCovers(ByRef FromDist As Double, ByRef Head As Short, _
    ByRef OD As Double, ByRef XOff As Double, ByRef YOff As Double, ByRef NozzNum() As Short)
        ' Records every nozzle whose HeadLoc equals Head (1 front, 2 rear, 3 shell cover) at the
        ' absolute value of the head's distance plus XOff. Unlike FindNozzle there is no position
        ' test and no change to the eccentricity, which MapData already set for head nozzles.
        Dim inz As Integer
        Dim ioall As Short
        ioall = 0
        For inz = 0 To 14
            If gExchanger.Nozzles(inz).HeadLoc = Head Then
                gExchanger.Nozzles(inz).CylinderOD = OD
                gExchanger.Nozzles(inz).Posi.Dist = Math.Abs(FromDist) + XOff
                NozzNum(ioall) = inz + 1
                ioall = ioall + 1
            End If
        Next inz
    End Sub
    ''' <summary>
    ''' Snaps the orientation to 0, 90, 180 or 270 and sets the eccentricity to the cylinder radius
    ''' times the sine or cosine of the original angle. Example: 30 degrees on a 10 OD gives
    ''' orientation 0 and 5 × sin 30° = 2.5. Angles of exactly 45, 135, 225 or 315 match no range,
    ''' so Orient is kept and Eccentricity stays 0.
    ''' </summary>
    Private Sub CalNozzleEccentricity(ByRef Noz As tagNOZZLE)
        Dim ang As Double
        ang = Noz.Orient
        Noz.Eccentricity = 0
        If ang < 45 Or ang > 315 Then
            Noz.Orient = 0
            Noz.Eccentricity = Noz.CylinderOD / 2 * Math.Sin(ang * DataType.PI / 180)
            Exit Sub
        End If
        If ang > 45 And ang < 135 Then
            Noz.Orient = 90
            ' Example: 120 degrees on a 10 OD gives orientation 90 and -5 × cos 120° = 2.5.
            Noz.Eccentricity = -Noz.CylinderOD / 2 * Math.Cos(ang * DataType.PI / 180)
            Exit Sub
        End If
        If ang > 135 And ang < 225 Then
            Noz.Orient = 180
            Noz.Eccentricity = -Noz.CylinderOD / 2 * Math.Sin(ang * DataType.PI / 180)
            Exit Sub
        End If
        If ang > 225 And ang < 315 Then
            Noz.Orient = 270
            Noz.Eccentricity = Noz.CylinderOD / 2 * Math.Cos(ang * DataType.PI / 180)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' reset flange length in case this flange is used as a spacer
    ''' </summary>
    Private Sub ResetFlange(ByRef Flange As tagBODYFLANGE)
        ' Zeroes the length, thickness, hub length and extended length, so the Build...Node
        ' methods, which test length > 0, leave the flange out of the tree and the length chain.
        With Flange
            .length = 0
            .tks = 0
            .HubLength = 0
            .ExtendedLength = 0
        End With
    End Sub
    ''' <summary>
    ''' Sets the length and the extended length that the build chain advances by. Lap F1/F1A and
    ''' ring F9/F10 extend by their recess depth only, ring F3A, F4A, F7, F8 and F11 by 0.5 plus the
    ''' recess, and hub F5/F6 by thickness plus hub length. Example: ring F7, thickness 5, recess
    ''' 0.3 gives length 5 and extended length 0.8; any other type is reset.
    ''' </summary>
    Private Sub CalFlangeLength(ByRef Flange As tagBODYFLANGE)
        Select Case Flange.Type
            Case eBODYFLANGETYPE.BF_LAP_F1
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0 + Flange.recessDepth
            Case eBODYFLANGETYPE.BF_LAP_F1A
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0 + Flange.recessDepth

            Case eBODYFLANGETYPE.BF_RING_F3A
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0.5 + Flange.recessDepth
            Case eBODYFLANGETYPE.BF_RING_F4A
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0.5 + Flange.recessDepth

            Case eBODYFLANGETYPE.BF_HUB_F5
                Flange.length = Flange.tks + Flange.HubLength
                Flange.ExtendedLength = Flange.length
            Case eBODYFLANGETYPE.BF_HUB_F6
                Flange.length = Flange.tks + Flange.HubLength
                Flange.ExtendedLength = Flange.length

            Case eBODYFLANGETYPE.BF_RING_F7
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0.5 + Flange.recessDepth
            Case eBODYFLANGETYPE.BF_RING_F8
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0.5 + Flange.recessDepth

            Case eBODYFLANGETYPE.BF_RING_F11
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0.5 + Flange.recessDepth

            Case eBODYFLANGETYPE.BF_RING_F9
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0 + Flange.recessDepth
            Case eBODYFLANGETYPE.BF_RING_F10
                Flange.length = Flange.tks
                Flange.ExtendedLength = 0 + Flange.recessDepth
            Case Else 'no flange found so reset all
                ResetFlange(Flange)
        End Select
    End Sub
    ''' <summary>
    ''' Decides which body flanges exist for the chosen head types and sizes them. Flanges that do
    ''' not apply are reset to zero length, so later steps skip them and they add nothing to the
    ''' positions.
    ''' </summary>
    Private Sub CalculateFlangeLength()
        '' update flange length so it will have 0 length in case they are used as shims between sub components
        If gExchanger.FrontHeadType = eFRONTHEADTYPE.TEMA_N_FRONT Then
            ResetFlange(gExchanger.FrontHead.TSFlange)
            ResetFlange(gExchanger.FrontHead.BackFlange)
        Else
            CalFlangeLength(gExchanger.FrontHead.TSFlange)
            ' A backing flange with any thickness is always treated as a lap F1 flange, whatever
            ' type MapData gave it.
            If gExchanger.FrontHead.BackFlange.tks > 0 Then
                gExchanger.FrontHead.BackFlange.Type = eBODYFLANGETYPE.BF_LAP_F1
                CalFlangeLength(gExchanger.FrontHead.BackFlange)
            End If
        End If
        If gExchanger.FrontHead.Cover.Type = eHEADCOVERTYPE.COVER_BOLTED Then
            CalFlangeLength(gExchanger.FrontHead.CoverFlange)
        Else
            ResetFlange(gExchanger.FrontHead.CoverFlange)
        End If
        If gExchanger.FrontHeadType <> eFRONTHEADTYPE.TEMA_N_FRONT Then
            CalFlangeLength(gExchanger.Shell.FrontFlange)
        Else
            ResetFlange(gExchanger.Shell.FrontFlange)
        End If
        If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_N_REAR Then
            CalFlangeLength(gExchanger.Shell.RearFlange)
        Else
            ResetFlange(gExchanger.Shell.RearFlange)
        End If
        ' P and U rear heads have neither a rear tubesheet flange nor a backing flange.
        If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_P_REAR Or _
         gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR Then
            ResetFlange(gExchanger.RearHead.TSFlange)
            ResetFlange(gExchanger.RearHead.BackFlange)
        Else
            CalFlangeLength(gExchanger.RearHead.TSFlange)
            If gExchanger.RearHead.BackFlange.tks > 0 Then
                gExchanger.RearHead.BackFlange.Type = eBODYFLANGETYPE.BF_LAP_F1
                CalFlangeLength(gExchanger.RearHead.BackFlange)
            End If
        End If
        ' Cover flange sizing applies only to fixed rear heads; floating heads keep the cover
        ' flange values MapData set.
        If Not IsFloatingHead() Then
            If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR And _
             gExchanger.RearHead.Cover.Type = eHEADCOVERTYPE.COVER_BOLTED Then
                CalFlangeLength(gExchanger.RearHead.CoverFlange)
            Else
                ResetFlange(gExchanger.RearHead.CoverFlange)
            End If
        End If

        ' Only floating rear heads have a shell cover flange at the shell.
        If IsFloatingHead() Then
            CalFlangeLength(gExchanger.ShellCover.TSFlange)
        Else
            ResetFlange(gExchanger.ShellCover.TSFlange)
        End If
        If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR Then
            '' rear tubesheet is not available for U type
            gExchanger.RearTS.tks = 0
        End If
    End Sub
    ''' <summary>
    ''' Converts mHex into a fresh gExchanger. Lengths pass through CF and tube sheet coordinates
    ''' through TubeSheetUnitConvert, while angles, types and counts are copied. The sections run in
    ''' order because later ones read earlier results: the expansion joint before the shell
    ''' cylinders, the shell cylinders before flange hub thickness and saddle shell OD, head covers
    ''' before nozzle projections, and front tubesheet flange bolts before the shell flanges that
    ''' copy them.
    ''' </summary>
    Private Sub MapData()

        ' units_measure 1 selects inch output (mUom 2) with factor 2.54; anything else selects
        ' millimetres (mUom 1) with factor 0.1, the same factors ToCM uses.
        If mHex.units_measure = 1 Then
            mUom = 2
            mCF = 2.54
        Else
            mUom = 1
            mCF = 0.1
        End If

        ' A new structure is made each time, so nothing from a previous Hex assignment survives.
        gExchanger = New tagExchanger
        gExchanger.Uom = mUom
        gExchanger.Initialize()
        gExchanger.ShellType = mHex.Shell.mType
        gExchanger.FrontHeadType = mHex.front_head.mType
        gExchanger.RearHeadType = mHex.rear_head.mType
        ' Reads pApp, so SetApp must have been called first.
        If Not pApp.Name Is Nothing Then
            AppName = pApp.Name
        End If

        Dim im As Short
        '' Data for Expansion Joint
        Dim OuterjoinCollup As Double
        Dim expjOD As Double
        Dim expjLength As Double
        Dim expjTmpDouble As Double
        Dim HasExpansionJoint As Boolean = False
        ' Expansion joints are read only for L, M and N rear heads, and only when the first joint
        ' has a positive distance.
        With gExchanger.Shell.Cylinder.Expj
            Select Case gExchanger.RearHeadType
                Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR
                    If Not IsNothing(mHex.aEj(0)) Then
                        If mHex.aEj(0).Dist > 0 Then
                            HasExpansionJoint = True
                            .tks = CF(mHex.aEj(0).Tks) '' thickness of the wall of expansion joint
                            If .tks <= 0 Then .tks = CF(mHex.Shell.Tks)
                            .Type = mHex.aEj(0).mType
                            Select Case .Type
                                Case eEXPJTYPE.BELLOWTYPE
                                    .Radius = CF(mHex.aEj(0).Radius)
                                    .num = CShort(mHex.aEj(0).num_conv)
                                    ' Bellows length is four radii per convolution plus two wall
                                    ' thicknesses, so 3 convolutions of radius 1 with a 0.5 wall
                                    ' give 13. .Dist then becomes the given distance less half
                                    ' that length, 6.5.
                                    .length = .num * 4 * .Radius + 2 * .tks
                                    .Dist = CF(mHex.aEj(0).Dist) - .length / 2
                                    .OD = CF(mHex.aEj(0).OD)
                                Case Else
                                    '' flange flued type has outer component
                                    If .Type = eEXPJTYPE.FLANGE_FLUED Then
                                        .OuterR = CF(mHex.aEj(0).Radius)
                                        .BotLength = CF(mHex.aEj(0).fa)
                                    Else
                                        .OuterR = 0
                                        .BotLength = 0
                                    End If
                                    .InnerR = CF(mHex.aEj(0).Rb)
                                    .TopLength = CF(mHex.aEj(0).fb)

                                    '' botlength = height, toplength = bandwidth

                                    .flexLength = .BotLength + .TopLength + .tks + .OuterR + .InnerR
                                    expjOD = CF(mHex.aEj(0).OD)
                                    ' Two flex elements: a height of 2, a band of 3, a wall of 0.5
                                    ' and radii of 1 and 1 give a flex length of 7.5, and 15 for
                                    ' both.
                                    OuterjoinCollup = .flexLength * 2

                                    expjLength = CF(mHex.aEj(0).Width) '' width of flange
                                    ' When the flange width exceeds both flex elements, the joint
                                    ' takes the width and the difference becomes an outer
                                    ' cylinder, so a width of 20 leaves 5. Otherwise there is no
                                    ' outer cylinder, and the joint is just the two flex elements.
                                    If OuterjoinCollup < expjLength Then
                                        .length = expjLength
                                        .OuterCylinder.length = expjLength - OuterjoinCollup
                                        .OuterCylinder.OD = expjOD
                                        expjTmpDouble = CF(mHex.aEj(0).tout)
                                        ' The outer wall thickness falls back to the joint wall
                                        ' when it is not given.
                                        If expjTmpDouble <= 0 Then expjTmpDouble = .tks
                                        .OuterCylinder.ID = expjOD - 2 * expjTmpDouble
                                        ' The joint OD is the outer OD less the outer wall plus
                                        ' the joint wall, so 50, 1 and 0.5 give 49.5.
                                        .OD = expjOD - expjTmpDouble + .tks
                                        .OuterCylinder.Posi.Dist = CF(mHex.aEj(0).Dist) - .length / 2 - OuterjoinCollup / 2
                                    Else
                                        .OuterCylinder.length = 0
                                        .length = OuterjoinCollup
                                        .OD = expjOD
                                    End If
                                    .Dist = CF(mHex.aEj(0).Dist) - .length / 2
                            End Select
                        End If
                    End If
            End Select
        End With
        '' data for shell cylinder, may not need with expansion joint
        Dim ReducerLen As Double
        Dim newShellLen As Double
        Dim OD As Double
        Dim KettleOD As Double
        Dim tks As Double
        Dim KettleLen As Double
        Dim CylLen As Double
        Dim tmpLen As Double

        newShellLen = CF(mHex.Shell.length)
        OD = CF(mHex.Shell.OD)
        tks = CF(mHex.Shell.Tks)
        KettleOD = CF(mHex.Shell.kettle_OD)
        KettleLen = CF(mHex.Shell.CylinderLength)

        ' CylLen is the part of the shell length not covered by CylinderLength; for non-kettle
        ' shells with a joint it is split evenly between both ends.
        CylLen = newShellLen - KettleLen
        Select Case gExchanger.ShellType
            Case eSHELLTYPE.TEMA_K_SHELL
                ' Reducer length is the full OD difference over the tangent of the kettle angle,
                ' so ODs of 100 and 60 at 45 degrees give 40.
                ReducerLen = (KettleOD - OD) / Math.Tan(mHex.Shell.kettle_angle * DataType.PI / 180)
                With gExchanger.Shell.Cylinder.Cylinder1
                    .OD = OD
                    .ID = .OD - 2 * tks
                    ' A zero or negative length is replaced by GetDefault(15, 15.24), chosen by
                    ' mUom.
                    .length = KettleLen   '' some time KettleCylLength is not the same as shell length
                    '' if shell cylinder length is less than 0 , 
                    If KettleLen <= 0 Then
                        .length = GetDefault(15, 15.24)
                    End If
                End With

                ''set data for kettle reducer
                With gExchanger.Shell.Cylinder.Reducer1
                    .Angle = mHex.Shell.kettle_angle
                    .KettleOD = CF(mHex.Shell.kettle_OD)
                    .CylinderOD = OD
                    .tks = tks
                    .length = ReducerLen
                End With
                '' set reducer 2 and shell cylinder 2 if there are two portions
                Select Case gExchanger.RearHeadType
                    ' For two-ended kettles the second cylinder and reducer are assigned from the
                    ' first ones, and the kettle takes the remaining length: a shell of 500, a
                    ' cylinder of 50 and a reducer of 40 leave 320, or 410 with one end.
                    Case eREARHEADTYPE.TEMA_L_REAR, eREARHEADTYPE.TEMA_M_REAR, eREARHEADTYPE.TEMA_N_REAR
                        gExchanger.Shell.Cylinder.Cylinder2 = gExchanger.Shell.Cylinder.Cylinder1
                        gExchanger.Shell.Cylinder.Cylinder2.Initialize()
                        gExchanger.Shell.Cylinder.Reducer2 = gExchanger.Shell.Cylinder.Reducer1
                        tmpLen = newShellLen - 2 * (gExchanger.Shell.Cylinder.Cylinder1.length + ReducerLen)
                    Case Else
                        tmpLen = newShellLen - (gExchanger.Shell.Cylinder.Cylinder1.length + ReducerLen)
                End Select
                ''set data for kettle cylinder
                With gExchanger.Shell.Cylinder.Kettle
                    .OD = gExchanger.Shell.Cylinder.Reducer1.KettleOD
                    .ID = .OD - 2 * tks
                    .length = tmpLen
                End With
            Case Else  '' cylindrical or conical
                ' For non-kettle shells the total shell length becomes CylinderLength.
                newShellLen = KettleLen
                If Not HasExpansionJoint Then
                    With gExchanger.Shell.Cylinder.Cylinder1
                        .length = CF(mHex.Shell.CylinderLength)
                        .OD = OD
                        .ID = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                        newShellLen = .length
                    End With
                Else
                    ''update shell OD for this case
                    gExchanger.Shell.Cylinder.Expj.ShellOD = OD
                    ' With a joint, cylinder A runs up to the joint's .Dist less half the joint
                    ' length and half of CylLen, and cylinder B takes the shell length beyond the
                    ' joint on the same terms. Example: an Expj.Dist of 240, a joint length of 20
                    ' and a CylLen of 20 give cylinder A a length of 220.
                    tmpLen = gExchanger.Shell.Cylinder.Expj.Dist - CylLen / 2 - gExchanger.Shell.Cylinder.Expj.length / 2
                    With gExchanger.Shell.Cylinder.Cylinder1
                        .length = tmpLen
                        .OD = OD
                        .ID = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                    End With
                    With gExchanger.Shell.Cylinder.Cylinder2
                        .length = newShellLen - gExchanger.Shell.Cylinder.Expj.Dist - gExchanger.Shell.Cylinder.Expj.length / 2 - CylLen / 2
                        .OD = OD
                        .ID = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                    End With
                End If
        End Select
        ' Total shell cylinder length, read by GetShellLength and GetShellAndTSLength.
        gExchanger.Shell.Cylinder.length = newShellLen
        ''  Data for Tubes (mTubes) tubesheet hole
        Dim tp As tagPOINT2D
        With gExchanger.Tubes
            .Rows = mHex.tube_layout.Bundle.numTubeRows
            ' One entry per tube row: the number of tubes in the row and the row's coordinates.
            For im = 0 To .Rows - 1
                .NumPerRow.Add(mHex.tube_layout.Bundle.aTubesPerRow(im))
                tp.x = TubeSheetUnitConvert(mHex.tube_layout.Bundle.aTubeX(im))
                tp.y = TubeSheetUnitConvert(mHex.tube_layout.Bundle.aTubeY(im))
                .Loc.Add(tp)
            Next im
            .length = CF(mHex.tube_layout.Bundle.TubeLength)
            .OD = CF(mHex.tube_layout.Bundle.TubeOD)
            .ID = .OD - CF(2 * mHex.tube_layout.Bundle.TubeTks)
            ' Stored negated; GetShellAndTSLength and GetRearHeadDist add 2 × Dist, which
            ' subtracts both projections.
            .Dist = -CF(mHex.tube_layout.tube_proj_from_FTS)
            .Pitch = TubeSheetUnitConvert(mHex.tube_layout.Bundle.TubeToTubeXDist)
            .Passes = mHex.tube_layout.num_tube_passes ''Enum eTUBESHEETPASSES, 1 is single
            .TubeRowDir = mHex.tube_layout.Bundle.TubeRowDir  ''enum eTUBEDIRECTION ROW_VERTICAL, ROW_HIRIZONTAL
        End With
        ''  Data for TIERODS  mTieRods (tagTIERODS)
        Dim trp As tagPOINT2D
        With gExchanger.TieRods
            .num = 0

            For im = 0 To 23
                ' A slot counts as a tie rod when either coordinate is non-zero, so a tie rod
                ' exactly at (0, 0) is not recorded.
                If mHex.tube_layout.tierod.aTieRodX(im) <> 0 Or mHex.tube_layout.tierod.aTieRodY(im) <> 0 Then
                    .num += 1
                    trp.x = TubeSheetUnitConvert(mHex.tube_layout.tierod.aTieRodX(im))
                    trp.y = TubeSheetUnitConvert(mHex.tube_layout.tierod.aTieRodY(im))
                    .Loc.Add(trp)
                End If
            Next im
            ' The tie rod diameter goes through the tube sheet conversion as well.
            .OD = TubeSheetUnitConvert(mHex.tube_layout.tierod.TieRodDia)
        End With
        ''  Data for Front Head   mFrontHead (tagHEAD)
        With gExchanger.FrontHead
            .Cylinder.OD = CF(mHex.front_head.OD)
            .Cylinder.ID = CF(mHex.front_head.OD - 2 * mHex.front_head.Tks)
            .Cylinder.length = CF(mHex.front_head.CylinderLength)
            .CoverFlange.OD = CF(mHex.front_head.cover_flange.OD)
            .CoverFlange.ID = CF(mHex.front_head.cover_flange.ID)
            .CoverFlange.tks = CF(mHex.front_head.cover_flange.Tks)
            .CoverFlange.Type = mHex.front_head.cover_flange.mType
            .CoverFlange.HubDia = CF(mHex.front_head.cover_flange.hub_OD)
            .CoverFlange.HubLength = CF(mHex.front_head.cover_flange.length - mHex.front_head.cover_flange.Tks)
            ' The hub thickness of each front head flange is the cylinder wall, half of OD minus
            ' ID.
            .CoverFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2
            '' the cover flange is only used for bolted cover
            '' otherwise, shell flange bolt hole information will be used for drawing
            .CoverFlange.DistToCylinder = CF(mHex.front_head.cover_flange.dist_to_cylinder)

            .CoverFlange.Bolts.CircleDia = CF(mHex.front_head.cover_flange.Bolts.bolt_circle)
            .CoverFlange.Bolts.num = mHex.front_head.cover_flange.Bolts.num_bolt
            .CoverFlange.Bolts.OD = CF(mHex.front_head.cover_flange.Bolts.OD)
            .CoverFlange.Bolts.HoleOD = CF(mHex.front_head.cover_flange.Bolts.hole_OD)
            .CoverFlange.ringID = CF(mHex.front_head.cover_flange.ringID)
            .CoverFlange.ringOD = CF(mHex.front_head.cover_flange.ringOD)
            .CoverFlange.ringTks = CF(mHex.front_head.cover_flange.ringTks)
            .CoverFlange.recessType = mHex.front_head.cover_flange.recessType
            .CoverFlange.recessOD = CF(mHex.front_head.cover_flange.recessOD)
            .CoverFlange.recessDepth = CF(mHex.front_head.cover_flange.recessDepth)
            .TSFlange.OD = CF(mHex.front_head.shell_flange.OD)
            .TSFlange.ID = CF(mHex.front_head.shell_flange.ID)
            .TSFlange.tks = CF(mHex.front_head.shell_flange.Tks)
            .TSFlange.Type = mHex.front_head.shell_flange.mType
            .TSFlange.HubDia = CF(mHex.front_head.shell_flange.hub_OD)
            .TSFlange.HubLength = CF(mHex.front_head.shell_flange.length - mHex.front_head.shell_flange.Tks)
            .TSFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2
            .TSFlange.DistToCylinder = CF(mHex.front_head.shell_flange.dist_to_cylinder)

            .TSFlange.Bolts.CircleDia = CF(mHex.front_head.shell_flange.Bolts.bolt_circle)
            .TSFlange.Bolts.num = mHex.front_head.shell_flange.Bolts.num_bolt
            .TSFlange.Bolts.OD = CF(mHex.front_head.shell_flange.Bolts.OD)
            .TSFlange.Bolts.HoleOD = CF(mHex.front_head.shell_flange.Bolts.hole_OD)
            .TSFlange.recessType = mHex.front_head.shell_flange.recessType
            .TSFlange.recessOD = CF(mHex.front_head.shell_flange.recessOD)
            .TSFlange.recessDepth = CF(mHex.front_head.shell_flange.recessDepth)
            .TSFlange.ringID = CF(mHex.front_head.shell_flange.ringID)
            .TSFlange.ringOD = CF(mHex.front_head.shell_flange.ringOD)
            .TSFlange.ringTks = CF(mHex.front_head.shell_flange.ringTks)

            .BackFlange.OD = CF(mHex.front_head.back_flange.OD)
            .BackFlange.ID = CF(mHex.front_head.back_flange.ID)
            .BackFlange.tks = CF(mHex.front_head.back_flange.Tks)
            .BackFlange.Type = mHex.front_head.back_flange.mType
            .BackFlange.HubDia = CF(mHex.front_head.back_flange.hub_OD)
            .BackFlange.HubLength = CF(mHex.front_head.back_flange.length - mHex.front_head.shell_flange.Tks)
            .BackFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2
            .BackFlange.DistToCylinder = CF(mHex.front_head.back_flange.dist_to_cylinder)

            .BackFlange.Bolts.CircleDia = CF(mHex.front_head.back_flange.Bolts.bolt_circle)
            .BackFlange.Bolts.num = mHex.front_head.back_flange.Bolts.num_bolt
            .BackFlange.Bolts.OD = CF(mHex.front_head.back_flange.Bolts.OD)
            .BackFlange.Bolts.HoleOD = CF(mHex.front_head.back_flange.Bolts.hole_OD)

            .BackFlange.recessOD = CF(mHex.front_head.back_flange.recessOD)
            .BackFlange.recessDepth = CF(mHex.front_head.back_flange.recessDepth)
            ' The cover shares the cover flange's bolting.
            .Cover.Bolts = .CoverFlange.Bolts
            .Cover.Type = mHex.front_head.Cover.mType
            .Cover.tks = CF(mHex.front_head.Cover.Tks)
            .Cover.CylinderLength = CF(mHex.front_head.Cover.CylinderLength)
            .Cover.OD = CF(mHex.front_head.Cover.OD)
            .Cover.ConicalAngle = mHex.front_head.Cover.cone_angle
            .Cover.ConeSmallOD = CF(mHex.front_head.Cover.cone_small_dia)
            ' Dish and knuckle radii are stored with the cover thickness added.
            .Cover.DishR = CF(mHex.front_head.Cover.dish_radius) + .Cover.tks
            .Cover.KnuckleR = CF(mHex.front_head.Cover.knuckle_radius) + .Cover.tks
            ' Cover length by type: flat types use the thickness and also record their gasket
            ' recesses, ellipsoidal and klöpper add a quarter of the OD to the straight part,
            ' hemispherical adds half the OD, and torispherical and korbbogen add the dish depth
            ' found from the radii.
            If .Cover.Type = eHEADCOVERTYPE.COVER_BOLTED Or .Cover.Type = eHEADCOVERTYPE.COVER_FLAT Or .Cover.Type = eHEADCOVERTYPE.COVER_FLATWITHCYLINDER Then
                .Cover.length = .Cover.tks
                .Cover.recessType = mHex.front_head.Cover.recessType
                .Cover.recessGaskOD.OD = CF(mHex.front_head.Cover.recessGaskODDiam)
                .Cover.recessGaskOD.tks = CF(mHex.front_head.Cover.recessGaskODDepth)
                .Cover.recessGaskID.OD = CF(mHex.front_head.Cover.recessGaskIDDiam)
                .Cover.recessGaskID.tks = CF(mHex.front_head.Cover.recessGaskIDDepth)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_ELLIP Or .Cover.Type = eHEADCOVERTYPE.COVER_KLUPPER Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 4
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_TORIS Or .Cover.Type = eHEADCOVERTYPE.COVER_KORBBOGEN Then
                ' Example: a dish radius of 100, a knuckle radius of 10 and an OD of 100 give 100
                ' - sqrt(90² - 40²) ≈ 19.38, plus the straight length.
                .Cover.length = .Cover.CylinderLength + .Cover.DishR - Math.Pow((Math.Pow(.Cover.DishR - .Cover.KnuckleR, 2) - Math.Pow(.Cover.OD / 2 - .Cover.KnuckleR, 2)), 0.5)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_HEMI Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 2
            End If

        End With

        ''  Data for Shell (mShell)
        With gExchanger.Shell
            .FrontFlange.OD = CF(mHex.Shell.front_flange.OD)
            .FrontFlange.ID = CF(mHex.Shell.front_flange.ID)
            .FrontFlange.tks = CF(mHex.Shell.front_flange.Tks)
            .FrontFlange.Type = mHex.Shell.front_flange.mType
            .FrontFlange.HubDia = CF(mHex.Shell.front_flange.hub_OD)
            .FrontFlange.HubLength = CF(mHex.Shell.front_flange.length - mHex.Shell.front_flange.Tks)
            ' Uses Cylinder1, which the shell cylinder section above sets, so that section must
            ' run first.
            .FrontFlange.hubtks = (.Cylinder.Cylinder1.OD - .Cylinder.Cylinder1.ID) / 2
            .FrontFlange.DistToCylinder = CF(mHex.Shell.front_flange.dist_to_cylinder)
            ' The shell front flange takes the bolting of the front head tubesheet flange.
            .FrontFlange.Bolts = gExchanger.FrontHead.TSFlange.Bolts
            .FrontFlange.recessType = mHex.Shell.front_flange.recessType
            .FrontFlange.recessOD = CF(mHex.Shell.front_flange.recessOD)
            .FrontFlange.recessDepth = CF(mHex.Shell.front_flange.recessDepth)
            .FrontFlange.ringID = CF(mHex.Shell.front_flange.ringID)
            .FrontFlange.ringOD = CF(mHex.Shell.front_flange.ringOD)
            .FrontFlange.ringTks = CF(mHex.Shell.front_flange.ringTks)

            .RearFlange.OD = CF(mHex.Shell.rear_flange.OD)
            .RearFlange.ID = CF(mHex.Shell.rear_flange.ID)
            .RearFlange.tks = CF(mHex.Shell.rear_flange.Tks)
            .RearFlange.Type = mHex.Shell.rear_flange.mType
            .RearFlange.HubDia = CF(mHex.Shell.rear_flange.hub_OD)
            .RearFlange.HubLength = CF(mHex.Shell.rear_flange.length - mHex.Shell.rear_flange.Tks)
            .RearFlange.hubtks = (.Cylinder.Cylinder1.OD - .Cylinder.Cylinder1.ID) / 2
            .RearFlange.DistToCylinder = CF(mHex.Shell.rear_flange.dist_to_cylinder)
            ' The rear flange starts from the same bolt record, then its own circle, count, bolt
            ' OD and hole OD replace those fields.
            .RearFlange.Bolts = gExchanger.FrontHead.TSFlange.Bolts
            .RearFlange.Bolts.CircleDia = CF(mHex.Shell.rear_flange.Bolts.bolt_circle)
            .RearFlange.Bolts.num = mHex.Shell.rear_flange.Bolts.num_bolt
            .RearFlange.Bolts.OD = CF(mHex.Shell.rear_flange.Bolts.OD)
            .RearFlange.Bolts.HoleOD = CF(mHex.Shell.rear_flange.Bolts.hole_OD)
            .RearFlange.recessType = mHex.Shell.rear_flange.recessType
            .RearFlange.recessOD = CF(mHex.Shell.rear_flange.recessOD)
            .RearFlange.recessDepth = CF(mHex.Shell.rear_flange.recessDepth)
            .RearFlange.ringID = CF(mHex.Shell.rear_flange.ringID)
            .RearFlange.ringOD = CF(mHex.Shell.rear_flange.ringOD)
            .RearFlange.ringTks = CF(mHex.Shell.rear_flange.ringTks)

        End With

        ''  Data for Front Tubesheet (mFTS)
        With gExchanger.FrontTS
            .OD = CF(mHex.front_TS.aOD(0))
            .tks = CF(mHex.front_TS.aTks(0))
            '' tubesheet for N type is designed to be as thick as the shell
            '' recess length should be replaced by the tubesheet thickness for flat tubesheet subtype
            If gExchanger.FrontHeadType = eFRONTHEADTYPE.TEMA_N_FRONT Then
                ' An N front tubesheet's thickness excludes the side 0 inner recess, so 6 thick
                ' with a recess of 1 gives 5 before conversion.
                .tks = CF(mHex.front_TS.aTks(0) - mHex.front_TS.aRecessInnerDepth(0))
            End If
            ' Index 0 and index 1 hold the recess data of the two tubesheet sides; shell placement
            ' uses side 1, and the tube-based distances use side 0.
            .recessType(0) = mHex.front_TS.aRecessType(0)
            .recessGaskOD(0).OD = CF(mHex.front_TS.aRecessOuterDia(0))
            .recessGaskOD(0).tks = CF(mHex.front_TS.aRecessOuterDepth(0))
            .recessGaskID(0).OD = CF(mHex.front_TS.aRecessInnerDia(0))
            .recessGaskID(0).tks = CF(mHex.front_TS.aRecessInnerDepth(0))
            .recessType(1) = mHex.front_TS.aRecessType(1)
            .recessGaskOD(1).OD = CF(mHex.front_TS.aRecessOuterDia(1))
            .recessGaskOD(1).tks = CF(mHex.front_TS.aRecessOuterDepth(1))
            .recessGaskID(1).OD = CF(mHex.front_TS.aRecessInnerDia(1))
            .recessGaskID(1).tks = CF(mHex.front_TS.aRecessInnerDepth(1))
            ' Tubesheet bolting comes from the head's tubesheet flange, except on N front heads.
            If gExchanger.FrontHeadType <> eFRONTHEADTYPE.TEMA_N_FRONT Then
                .Bolts = gExchanger.FrontHead.TSFlange.Bolts
            End If
            .TubeHoleOD = CF(mHex.front_TS.tube_hole_od)
            .TieRodHoleOD = CF(mHex.front_TS.tie_rod_hole_od)
        End With

        ''  Data for Rear Head   mRearHead (tagHEAD)
        With gExchanger.RearHead
            .Cylinder.OD = CF(mHex.rear_head.OD)
            .Cylinder.ID = CF(mHex.rear_head.OD - 2 * mHex.rear_head.Tks)
            .Cylinder.length = CF(mHex.rear_head.CylinderLength)

            .BackFlange.OD = CF(mHex.rear_head.back_flange.OD)
            .BackFlange.ID = CF(mHex.rear_head.back_flange.ID)
            .BackFlange.tks = CF(mHex.rear_head.back_flange.Tks)
            .BackFlange.Type = mHex.rear_head.back_flange.mType
            .BackFlange.HubDia = CF(mHex.rear_head.back_flange.hub_OD)
            .BackFlange.HubLength = CF(mHex.rear_head.back_flange.length - mHex.rear_head.shell_flange.Tks)
            .BackFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2

            .BackFlange.Bolts.CircleDia = CF(mHex.rear_head.back_flange.Bolts.bolt_circle)
            .BackFlange.Bolts.num = mHex.rear_head.back_flange.Bolts.num_bolt
            .BackFlange.Bolts.OD = CF(mHex.rear_head.back_flange.Bolts.OD)
            .BackFlange.Bolts.HoleOD = CF(mHex.rear_head.back_flange.Bolts.hole_OD)

            .BackFlange.recessOD = CF(mHex.rear_head.back_flange.recessOD)
            .BackFlange.recessDepth = CF(mHex.rear_head.back_flange.recessDepth)
            .BackFlange.DistToTubeEnd = CF(mHex.rear_head.back_flange.dist_to_tube)
            .BackFlange.DistToCylinder = CF(mHex.rear_head.back_flange.dist_to_cylinder)
            .BackFlange.DistToDish = CF(mHex.rear_head.back_flange.dist_to_dish)


            .TSFlange.OD = CF(mHex.rear_head.shell_flange.OD)
            .TSFlange.ID = CF(mHex.rear_head.shell_flange.ID)
            .TSFlange.tks = CF(mHex.rear_head.shell_flange.Tks)
            .TSFlange.Type = mHex.rear_head.shell_flange.mType
            .TSFlange.HubDia = CF(mHex.rear_head.shell_flange.hub_OD)
            .TSFlange.HubLength = CF(mHex.rear_head.shell_flange.length - mHex.rear_head.shell_flange.Tks)
            .TSFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2

            .TSFlange.Bolts.CircleDia = CF(mHex.rear_head.shell_flange.Bolts.bolt_circle)
            .TSFlange.Bolts.num = mHex.rear_head.shell_flange.Bolts.num_bolt
            .TSFlange.Bolts.OD = CF(mHex.rear_head.shell_flange.Bolts.OD)
            .TSFlange.Bolts.HoleOD = CF(mHex.rear_head.shell_flange.Bolts.hole_OD)
            .TSFlange.recessType = mHex.rear_head.shell_flange.recessType
            .TSFlange.recessOD = CF(mHex.rear_head.shell_flange.recessOD)
            .TSFlange.recessDepth = CF(mHex.rear_head.shell_flange.recessDepth)
            .TSFlange.DistToTubeEnd = CF(mHex.rear_head.shell_flange.dist_to_tube)
            .TSFlange.DistToCylinder = CF(mHex.rear_head.shell_flange.dist_to_cylinder)
            .TSFlange.DistToDish = CF(mHex.rear_head.shell_flange.dist_to_dish)
            .TSFlange.ringID = CF(mHex.rear_head.shell_flange.ringID)
            .TSFlange.ringOD = CF(mHex.rear_head.shell_flange.ringOD)
            .TSFlange.ringTks = CF(mHex.rear_head.shell_flange.ringTks)

            .CoverFlange.OD = CF(mHex.rear_head.cover_flange.OD)
            .CoverFlange.ID = CF(mHex.rear_head.cover_flange.ID)
            .CoverFlange.tks = CF(mHex.rear_head.cover_flange.Tks)
            .CoverFlange.Type = mHex.rear_head.cover_flange.mType
            .CoverFlange.HubDia = CF(mHex.rear_head.cover_flange.hub_OD)
            .CoverFlange.HubLength = CF(mHex.rear_head.cover_flange.length - mHex.rear_head.cover_flange.Tks)
            .CoverFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2
            .CoverFlange.DistToCylinder = CF(mHex.rear_head.cover_flange.dist_to_cylinder)

            ' S and T heads bolt the cover flange with the tubesheet flange's bolting; other types
            ' use their own cover flange bolt data.
            If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_S_REAR Or gExchanger.RearHeadType = eREARHEADTYPE.TEMA_T_REAR Then
                .CoverFlange.Bolts = .TSFlange.Bolts
            Else
                .CoverFlange.Bolts.CircleDia = CF(mHex.rear_head.cover_flange.Bolts.bolt_circle)
                .CoverFlange.Bolts.num = mHex.rear_head.cover_flange.Bolts.num_bolt
                .CoverFlange.Bolts.OD = CF(mHex.rear_head.cover_flange.Bolts.OD)
                .CoverFlange.Bolts.HoleOD = CF(mHex.rear_head.cover_flange.Bolts.hole_OD)
            End If
            .CoverFlange.ringID = CF(mHex.rear_head.cover_flange.ringID)
            .CoverFlange.ringOD = CF(mHex.rear_head.cover_flange.ringOD)
            .CoverFlange.ringTks = CF(mHex.rear_head.cover_flange.ringTks)
            .CoverFlange.recessType = mHex.rear_head.cover_flange.recessType
            .CoverFlange.recessOD = CF(mHex.rear_head.cover_flange.recessOD)
            .CoverFlange.recessDepth = CF(mHex.rear_head.cover_flange.recessDepth)
            .Cover.Bolts = .CoverFlange.Bolts

            .Cover.Type = mHex.rear_head.Cover.mType
            .Cover.tks = CF(mHex.rear_head.Cover.Tks)
            .Cover.CylinderLength = CF(mHex.rear_head.Cover.CylinderLength)
            .Cover.OD = CF(mHex.rear_head.Cover.OD)
            .Cover.ConicalAngle = mHex.rear_head.Cover.cone_angle
            .Cover.ConeSmallOD = CF(mHex.rear_head.Cover.cone_small_dia)
            .Cover.DishR = CF(mHex.rear_head.Cover.dish_radius) + .Cover.tks
            .Cover.KnuckleR = CF(mHex.rear_head.Cover.knuckle_radius) + .Cover.tks
            If .Cover.Type = eHEADCOVERTYPE.COVER_BOLTED Or .Cover.Type = eHEADCOVERTYPE.COVER_FLAT Or .Cover.Type = eHEADCOVERTYPE.COVER_FLATWITHCYLINDER Then
                .Cover.length = .Cover.tks
                .Cover.recessType = mHex.rear_head.Cover.recessType
                .Cover.recessGaskOD.OD = CF(mHex.rear_head.Cover.recessGaskODDiam)
                .Cover.recessGaskOD.tks = CF(mHex.rear_head.Cover.recessGaskODDepth)
                .Cover.recessGaskID.OD = CF(mHex.rear_head.Cover.recessGaskIDDiam)
                .Cover.recessGaskID.tks = CF(mHex.rear_head.Cover.recessGaskIDDepth)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_ELLIP Or .Cover.Type = eHEADCOVERTYPE.COVER_KLUPPER Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 4
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_TORIS Or .Cover.Type = eHEADCOVERTYPE.COVER_KORBBOGEN Then
                .Cover.length = .Cover.CylinderLength + .Cover.DishR - _
                Math.Pow((Math.Pow(.Cover.DishR - .Cover.KnuckleR, 2) - Math.Pow(.Cover.OD / 2 - .Cover.KnuckleR, 2)), 0.5)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_HEMI Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 2
            End If
        End With

        ''  Data for Rear Tubesheet (Rear TS)
        If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_U_REAR Then
            With gExchanger.RearTS
                .OD = CF(mHex.rear_TS.aOD(0))
                .tks = CF(mHex.rear_TS.aTks(0))
                If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_N_REAR Then
                    .tks = CF(mHex.rear_TS.aTks(0) - mHex.rear_TS.aRecessInnerDepth(0))
                End If
                .recessType(0) = mHex.rear_TS.aRecessType(0)
                .recessGaskOD(0).OD = CF(mHex.rear_TS.aRecessOuterDia(0))
                .recessGaskOD(0).tks = CF(mHex.rear_TS.aRecessOuterDepth(0))
                .recessGaskID(0).OD = CF(mHex.rear_TS.aRecessInnerDia(0))
                .recessGaskID(0).tks = CF(mHex.rear_TS.aRecessInnerDepth(0))

                .recessType(1) = mHex.rear_TS.aRecessType(1)
                .recessGaskOD(1).OD = CF(mHex.rear_TS.aRecessOuterDia(1))
                .recessGaskOD(1).tks = CF(mHex.rear_TS.aRecessOuterDepth(1))
                .recessGaskID(1).OD = CF(mHex.rear_TS.aRecessInnerDia(1))
                .recessGaskID(1).tks = CF(mHex.rear_TS.aRecessInnerDepth(1))
                If gExchanger.RearHeadType <> eREARHEADTYPE.TEMA_N_REAR Then
                    .Bolts = gExchanger.RearHead.TSFlange.Bolts
                End If
                .TubeHoleOD = CF(mHex.rear_TS.tube_hole_od)
                .TieRodHoleOD = CF(mHex.rear_TS.tie_rod_hole_od)
            End With
        End If
        '' Data for Shell Cover (mShellCover)
        With gExchanger.ShellCover
            .Cylinder.length = CF(mHex.shell_cover.CylinderLength)
            .Cylinder.OD = CF(mHex.shell_cover.OD)
            .Cylinder.ID = .Cylinder.OD - 2 * CF(mHex.shell_cover.Tks)
            .TSFlange.OD = CF(mHex.shell_cover.shell_flange.OD)
            .TSFlange.ID = CF(mHex.shell_cover.shell_flange.ID)
            .TSFlange.tks = CF(mHex.shell_cover.shell_flange.Tks)
            .TSFlange.Type = mHex.shell_cover.shell_flange.mType
            .TSFlange.HubDia = CF(mHex.shell_cover.shell_flange.hub_OD)
            .TSFlange.HubLength = CF(mHex.shell_cover.shell_flange.length - mHex.shell_cover.shell_flange.Tks)
            .TSFlange.hubtks = (.Cylinder.OD - .Cylinder.ID) / 2
            '' bolt information taken from rear flange
            .TSFlange.Bolts = gExchanger.Shell.RearFlange.Bolts
            .TSFlange.DistToCylinder = CF(mHex.shell_cover.shell_flange.dist_to_cylinder)
            .TSFlange.ringID = CF(mHex.shell_cover.shell_flange.ringID)
            .TSFlange.ringOD = CF(mHex.shell_cover.shell_flange.ringOD)
            .TSFlange.ringTks = CF(mHex.shell_cover.shell_flange.ringTks)
            .TSFlange.recessType = mHex.shell_cover.shell_flange.recessType
            .TSFlange.recessOD = CF(mHex.shell_cover.shell_flange.recessOD)
            .TSFlange.recessDepth = CF(mHex.shell_cover.shell_flange.recessDepth)
            ' The shell cover's cover takes its bolting from the shell rear flange, like its
            ' flange above.
            .Cover.Bolts = gExchanger.Shell.RearFlange.Bolts
            .Cover.tks = CF(mHex.shell_cover.Cover.Tks)
            .Cover.Type = mHex.shell_cover.Cover.mType
            .Cover.CylinderLength = CF(mHex.shell_cover.Cover.CylinderLength)
            .Cover.OD = CF(mHex.shell_cover.Cover.OD)
            .Cover.ConicalAngle = mHex.shell_cover.Cover.cone_angle
            .Cover.ConeSmallOD = CF(mHex.shell_cover.Cover.cone_small_dia)
            .Cover.DishR = CF(mHex.shell_cover.Cover.dish_radius) + .Cover.tks
            .Cover.KnuckleR = CF(mHex.shell_cover.Cover.knuckle_radius) + .Cover.tks
            If .Cover.Type = eHEADCOVERTYPE.COVER_BOLTED Or .Cover.Type = eHEADCOVERTYPE.COVER_FLAT Or .Cover.Type = eHEADCOVERTYPE.COVER_FLATWITHCYLINDER Then
                .Cover.length = .Cover.tks
                .Cover.recessType = mHex.shell_cover.Cover.recessType
                .Cover.recessGaskOD.OD = CF(mHex.shell_cover.Cover.recessGaskODDiam)
                .Cover.recessGaskOD.tks = CF(mHex.shell_cover.Cover.recessGaskODDepth)
                .Cover.recessGaskID.OD = CF(mHex.shell_cover.Cover.recessGaskIDDiam)
                .Cover.recessGaskID.tks = CF(mHex.shell_cover.Cover.recessGaskIDDepth)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_ELLIP Or .Cover.Type = eHEADCOVERTYPE.COVER_KLUPPER Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 4
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_TORIS Or .Cover.Type = eHEADCOVERTYPE.COVER_KORBBOGEN Then
                .Cover.length = .Cover.CylinderLength + .Cover.DishR - _
                Math.Pow((Math.Pow(.Cover.DishR - .Cover.KnuckleR, 2) - Math.Pow(.Cover.OD / 2 - .Cover.KnuckleR, 2)), 0.5)
            ElseIf .Cover.Type = eHEADCOVERTYPE.COVER_HEMI Then
                .Cover.length = .Cover.CylinderLength + .Cover.OD / 2
            End If

        End With
        '' Data for nozzles (mNozz)
        For im = 0 To mHex.aNozzle.Count - 1
            With gExchanger.Nozzles(im)
                If Not IsNothing(mHex.aNozzle(im)) Then
                    ' The loop stops at the first nozzle without a positive OD, so any nozzles
                    ' listed after it are ignored.
                    If mHex.aNozzle(im).OD <= 0 Then Exit For
                    .NozzFlange.Type = mHex.aNozzle(im).mType
                    ' GetDistSign makes the distances of zone 1 and 2 nozzles negative (front
                    ' side) and all others positive.
                    .Dist = CF(GetDistSign(CShort(mHex.aNozzle(im).Zone)) * mHex.aNozzle(im).Dist)
                    .OD = CF(mHex.aNozzle(im).OD)
                    If mHex.aNozzle(im).ID <= 0 Then
                        ' A missing inner diameter defaults to one unit less than the converted
                        ' OD.
                        .ID = .OD - 1
                    Else
                        .ID = CF(mHex.aNozzle(im).ID)
                    End If

                    .HeadLoc = 0
                    ' Zone 1 marks a front head nozzle and zone 9 a rear head nozzle, which moves
                    ' to the shell cover (3) for S, T and U rear types. Every other zone counts as
                    ' on the shell (0).
                    If mHex.aNozzle(im).Zone = 1 Then .HeadLoc = 1
                    If mHex.aNozzle(im).Zone = 9 Then
                        .HeadLoc = 2   ''default head number 2 is rear head on horizontal exchanger
                        If (gExchanger.RearHeadType = eREARHEADTYPE.TEMA_S_REAR Or _
                           gExchanger.RearHeadType = eREARHEADTYPE.TEMA_T_REAR Or _
                           gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR) Then
                            .HeadLoc = 3 ' nozzle is on shell cover for the case of bonnet cover T, S and U
                        End If
                    End If
                    .XdistOffHeadCenter = 0
                    .YDistOffHeadCenter = 0
                    If .HeadLoc = 0 Then 'on shell
                        ' Shell nozzles convert the angle with GetInvAngle, while head nozzles add
                        ' 180, so an angle of 90 gives 270.
                        .Orient = GetInvAngle(mHex.aNozzle(im).Angle)
                    Else  'on head
                        .Orient = (180 + mHex.aNozzle(im).Angle) Mod 360
                        ' An angle of exactly 360 marks a head nozzle placed by horizontal and
                        ' vertical displacement, with X mirrored on the rear head. Other head
                        ' nozzles sit a quarter of the cover OD off centre.
                        If mHex.aNozzle(im).Angle = 360 Then

                            .Eccentricity = 0
                            .Orient = 0
                            .XdistOffHeadCenter = CF(mHex.aNozzle(im).HorDisplace)
                            .YDistOffHeadCenter = CF(mHex.aNozzle(im).VerDisplace)
                            If .HeadLoc = 2 Then
                                ''x is flipped
                                .XdistOffHeadCenter = -.XdistOffHeadCenter
                            End If

                        ElseIf .HeadLoc = 1 Then
                            .Eccentricity = gExchanger.FrontHead.Cover.OD / 4
                            .Posi.Rotation = 0
                        ElseIf .HeadLoc = 2 Then
                            .Eccentricity = gExchanger.RearHead.Cover.OD / 4
                            .Posi.Rotation = 180
                        ElseIf .HeadLoc = 3 Then
                            .Eccentricity = gExchanger.ShellCover.Cover.OD / 4
                            .Posi.Rotation = 180
                        End If
                        .NozzAxisAngleOffVerPlane = 0
                        .NozzAxisAngleOFFHorPlane = 0
                    End If
                    ' Shell nozzles keep projectionFromCenter. Head nozzles project from the end
                    ' of their cover, using the cover length plus the given projection, and copy
                    ' the cover's shape data.
                    .Projection = CF(mHex.aNozzle(im).projectionFromCenter)
                    If .HeadLoc > 0 Then
                        If .HeadLoc = 1 Then
                            .Projection = gExchanger.FrontHead.Cover.length + CF(mHex.aNozzle(im).Projection)
                            .CoverType = gExchanger.FrontHead.Cover.Type
                            .CoverDishR = gExchanger.FrontHead.Cover.DishR
                            .CoverKnuckleR = gExchanger.FrontHead.Cover.KnuckleR
                            .CoverCylLength = gExchanger.FrontHead.Cover.CylinderLength
                            .CoverOD = gExchanger.FrontHead.Cover.OD
                            .CoverTks = gExchanger.FrontHead.Cover.tks
                            .ConeHeadLength = 0

                            If .CoverType = 6 Then
                                Dim FHead As tagHEAD = gExchanger.FrontHead
                                ' For CoverType 6 the cone depth is tan(90° - cone angle) times
                                ' the radius difference, plus the straight length, so 45 degrees,
                                ' an OD of 100 and a small OD of 20 give 40 plus the straight
                                ' length.
                                .ConeHeadLength = Math.Tan((90.0 - FHead.Cover.ConicalAngle) * Math.PI / 180) * (FHead.Cover.OD / 2 - FHead.Cover.ConeSmallOD / 2) + FHead.Cover.CylinderLength
                            End If
                        End If
                        If .HeadLoc = 2 Then
                            .Projection = gExchanger.RearHead.Cover.length + CF(mHex.aNozzle(im).Projection)
                            .CoverType = gExchanger.RearHead.Cover.Type
                            .CoverDishR = gExchanger.RearHead.Cover.DishR
                            .CoverKnuckleR = gExchanger.RearHead.Cover.KnuckleR
                            .CoverCylLength = gExchanger.RearHead.Cover.CylinderLength
                            .CoverOD = gExchanger.RearHead.Cover.OD
                            .CoverTks = gExchanger.RearHead.Cover.tks
                            .ConeHeadLength = 0
                            If .CoverType = 6 Then
                                Dim RHead As tagHEAD = gExchanger.RearHead
                                .ConeHeadLength = Math.Tan((90.0 - RHead.Cover.ConicalAngle) * Math.PI / 180) * (RHead.Cover.OD / 2 - RHead.Cover.ConeSmallOD / 2) + RHead.Cover.CylinderLength
                            End If

                        End If
                        If .HeadLoc = 3 Then
                            .Projection = gExchanger.ShellCover.Cover.length + CF(mHex.aNozzle(im).Projection)
                            .CoverType = gExchanger.ShellCover.Cover.Type
                            .CoverDishR = gExchanger.ShellCover.Cover.DishR
                            .CoverKnuckleR = gExchanger.ShellCover.Cover.KnuckleR
                            .CoverCylLength = gExchanger.ShellCover.Cover.CylinderLength
                            .CoverOD = gExchanger.ShellCover.Cover.OD
                            .CoverTks = gExchanger.ShellCover.Cover.tks
                            .ConeHeadLength = 0
                        End If
                    End If
                    .NozzFlange.Type = mHex.aNozzle(im).mType
                    .NozzFlange.OD = CF(mHex.aNozzle(im).flange_OD)
                    .NozzFlange.ID = .ID
                    ' A zero flange OD marks a hub nozzle, and the flange OD takes the inner
                    ' diameter.
                    If (.NozzFlange.OD = 0) Then  ''nozzle is hub type
                        .NozzFlange.OD = .ID
                    End If
                    .NozzFlange.HubDia = CF(mHex.aNozzle(im).hub_OD)
                    .NozzFlange.HubLength = CF(mHex.aNozzle(im).hub_length)
                    ' A hub diameter equal to the nozzle OD means there is no hub, so its length
                    ' is zeroed.
                    If (.OD = .NozzFlange.HubDia) Then .NozzFlange.HubLength = 0
                    .NozzFlange.tks = CF(mHex.aNozzle(im).flange_tks)
                    .NozzFlange.Bolts.CircleDia = CF(mHex.aNozzle(im).Bolts.bolt_circle)
                    .NozzFlange.Bolts.OD = CF(mHex.aNozzle(im).Bolts.OD)
                    .NozzFlange.Bolts.num = mHex.aNozzle(im).Bolts.num_bolt
                    .Pad.OD = CF(mHex.aNozzle(im).pad_diameter)
                    .Pad.tks = CF(mHex.aNozzle(im).pad_tks)
                    .Dome.tks = CF(mHex.aNozzle(im).Dome.Tks)
                    .Dome.Type = mHex.aNozzle(im).Dome.mType
                    .Dome.CylinderLength = CF(mHex.aNozzle(im).Dome.cylinder_length)
                    .Dome.OD = CF(mHex.aNozzle(im).Dome.OD)
                    .Dome.Pad.OD = CF(mHex.aNozzle(im).Dome.pad_diameter)
                    .Dome.Pad.tks = CF(mHex.aNozzle(im).Dome.pad_tks)
                    .Dome.ConicalAngle = mHex.aNozzle(im).Dome.cone_angle
                    .Dome.DishR = CF(mHex.aNozzle(im).Dome.dish_radius) + .Dome.tks ''   dishR(which is = ID + tks)
                    .Dome.KnuckleR = CF(mHex.aNozzle(im).Dome.knuckle_radius) + .Dome.tks '' knuckleR = ID + tks
                End If
            End With
        Next
        ''  Data for Support (mSupport)
        With gExchanger.Shell.Saddle
            ' Saddle data exists only when the first support is present. Type, base and gusset
            ' data come from that first support, while distances and angles are collected from
            ' every support present.
            If Not IsNothing(mHex.aSupport(0)) Then
                .Type = mHex.aSupport(0).mType
                For im = 0 To mHex.aSupport.Count - 1
                    If Not IsNothing(mHex.aSupport(im)) Then .Dist.Add(CF(mHex.aSupport(im).Dist))
                Next im
                If gExchanger.ShellType <> eSHELLTYPE.TEMA_K_SHELL Then
                    .odShell = gExchanger.Shell.Cylinder.Cylinder1.OD
                Else
                    .odShell = gExchanger.Shell.Cylinder.Kettle.OD
                End If
                .depthBase = CF(mHex.aSupport(0).base_depth)
                .numGusset = mHex.aSupport(0).num_legs ' number of gussets
                ' Missing gusset counts default to 3 for type 1 and 2 for other types, matching
                ' the gusset counts CreateSaddle tests.
                If .numGusset < 1 Then
                    If .Type = 1 Then
                        .numGusset = 3
                    Else
                        .numGusset = 2
                    End If
                End If
                .tksBase = CF(mHex.aSupport(0).base_tks)  'thickness of base plate
                .tksGusset = .tksBase
                .depthGusset = .depthBase - .tksBase
                If .Type = 2 Then ' vertical type
                    .depthGusset = CF(mHex.aSupport(0).gusset_height)
                End If
                .xShellCenterToBase = CF(mHex.aSupport(0).Projection)
                .wBase = CF(mHex.aSupport(0).base_width)    'width of base plate
                For im = 0 To mHex.aSupport.Count - 1
                    If Not IsNothing(mHex.aSupport(im)) Then .angleLoc.Add(Convert.ToDouble(mHex.aSupport(im).Angle))
                Next im

                '' thickness of pad plate
                .tksWear = CF(mHex.aSupport(0).wear_tks)
                If .tksWear > 0 Then
                    .depthWear = CF(mHex.aSupport(0).wear_width)
                    Dim k As Double
                    k = (.wBase + 1) / .odShell
                    ' atan(k / sqrt(1 - k²)) is the arcsine of k, so a base width of 49 on a shell
                    ' OD of 100 gives k = 0.5 and 30 degrees (about 0.524 radians). k must stay
                    ' below 1 for a real angle.
                    .angleWear = Math.Atan(k / Math.Sqrt(-k * k + 1))
                End If
                .dHole = CF(mHex.aSupport(0).hole_dia)
                ' A missing hole diameter defaults to 2.
                If .dHole = 0 Then .dHole = 2
                ''   Base plate:      _______________
                ''                   |   (@)    (@)  |
                ''                   |___(@)_________|
                ''    xHoleToHole is A
                ''    xHoleToEdge is B
                ''    yBasePlateWidth is C
                .xHoleToHole = .wBase / 2 '' distance between two holes
                If .Type = 1 Then
                    .xHoleToEdge = .depthBase / 2
                Else
                    .xHoleToEdge = .depthBase / 3
                End If
                If .Type = 1 Then
                    ' Type 1 moves the first saddle back and the second forward by the base depth
                    ' less the hole-to-edge distance: a depth of 20 gives an edge distance of 10,
                    ' so each moves by 10. This step reads two support distances.
                    .Dist(0) -= (.depthBase - .xHoleToEdge)
                    .Dist(1) += (.depthBase - .xHoleToEdge)
                End If
            End If

        End With
        '' Data for Baffles (mBaffle)
        Dim numbaffle As Short
        numbaffle = 0
        With gExchanger.baffles
            If Not IsNothing(mHex.aBaffle(0)) Then
                .tks = CF(mHex.aBaffle(0).Tks)
                .Orient = mHex.baffles.Orient
                .Type = mHex.baffles.mType
                If .tks <= 0 Then
                    ' A missing baffle thickness defaults to 0.5.
                    .tks = 0.5
                End If
                For im = 0 To mHex.aBaffle.Count - 1
                    If Not IsNothing(mHex.aBaffle(im)) Then
                        ' Baffles with a zero distance are skipped but keep their index, so
                        ' .baffles can have gaps while .num counts only the baffles used.
                        If mHex.aBaffle(im).Dist <> 0 Then
                            numbaffle = numbaffle + 1
                            .baffles(im).Dist = CF(mHex.aBaffle(im).Dist)
                            .baffles(im).Type = mHex.aBaffle(im).mType
                            .baffles(im).tks = CF(mHex.aBaffle(im).Tks)
                        End If
                    End If
                Next im
                .num = numbaffle
                .OD = CF(mHex.baffles.OD)
                .TubeHoleOD = CF(mHex.baffles.tube_hole_od)
                .TieRodHoleOD = CF(mHex.baffles.tie_rod_hole_od)
                For im = 0 To mHex.baffles.aCut_Dist.Count - 1
                    If Not IsNothing(mHex.baffles.aCut_Dist(im)) Then
                        .CutDist(im) = CF(mHex.baffles.aCut_Dist(im))
                    End If
                Next im
            End If
        End With
        ' get number of tubes from class CreateModel in TubeSheet document
        gNumOfTubes = CreateModel.GetNumOfTubes()
        ' Defaults run last because they read the tube, tie rod, baffle and shell cylinder values
        ' mapped above.
        SetDefaultSize()
    End Sub

    ''' <summary>
    ''' Uses the factor MapData chose, so it only gives converted lengths after MapData has set mCF.
    ''' </summary>
    Private Function CF(ByVal x As Double) As Double
        Return mCF * x
    End Function
    Private Function MmToCm(ByVal x As Double) As Double
        Return 0.1 * x
    End Function

    ''' <summary>
    ''' For one particular AppName value, tube sheet coordinates are always read as millimetres;
    ''' otherwise they follow CF.
    ''' </summary>
    Private Function TubeSheetUnitConvert(ByVal x As Double) As Double
        If AppName = "Tasc" Then
            Return MmToCm(x)
        Else
            Return CF(x)
        End If
    End Function

    ''' <summary>
    ''' Returns the first value when mUom is 1 and the second otherwise.
    ''' </summary>
    Private Function GetDefault(ByRef SIDef As Double, ByRef USDef As Double) As Double
        If mUom = 1 Then
            GetDefault = SIDef
        Else
            GetDefault = USDef
        End If
    End Function
    ''' <summary>
    ''' Get sign of the distance from engineering application since the coordinate system is different
    ''' </summary>
    Private Function GetDistSign(ByVal zone As Short) As Short
        ' Zones below 3 are on the front side and get a negative sign.
        If zone < 3 Then
            GetDistSign = -1
        Else
            GetDistSign = 1
        End If
    End Function

    ''' <summary>
    ''' Turns the engineering angle into the model angle: 0 becomes 90, 90 becomes 0, and 180
    ''' becomes 270.
    ''' </summary>
    Private Function GetInvAngle(ByRef EngAngle As Single) As Double
        Return (450 - EngAngle) Mod 360
    End Function
    ''' <summary>
    ''' Fills in missing flange data for flanges wider than the nozzle: a raised face one third out
    ''' from the bore, a bolt circle two thirds out, a bolt size of a sixth of the flange width
    ''' capped at 5.08, and a bolt count rounded to a multiple of 4. Example: OD 30 and ID 12 give a
    ''' raised face from 18 to 17.7, a bolt circle of 24 and a bolt of 3, and 3.1415 × 24 / 12 / 4 ≈
    ''' 1.57 rounds to 2, so 8 bolts.
    ''' </summary>
    Private Sub SetDefaultNozzle(ByRef nz As tagNOZZLE)
        Dim CircleDia As Double
        Dim NumBolt As Short
        With nz.NozzFlange
            If .OD > 0 Then
                If .OD > nz.OD Then
                    .RaiseLargeDia = (.OD - .ID) / 3 + .ID
                    .RaiseHeight = 0.15 '' Set as fixed value
                    .RaiseSmallDia = .RaiseLargeDia - 2 * .RaiseHeight
                    If .Bolts.CircleDia <= 0 Then
                        .Bolts.CircleDia = (.OD - .ID) / 3 * 2 + .ID '' change relationship
                    End If
                    If .Bolts.OD <= 0 Then
                        CircleDia = (.OD - .ID) / 6
                        CircleDia = Math.Round(CircleDia, 1)
                        If CircleDia > 5.08 Then CircleDia = 5.08
                        .Bolts.OD = CircleDia
                    End If
                    If .Bolts.num <= 0 Then

                        NumBolt = CShort(3.1415 * .Bolts.CircleDia / (4 * .Bolts.OD) / 4)
                        ' At least one group of four bolts is kept.
                        If NumBolt < 1 Then
                            NumBolt = 1
                        End If
                        .Bolts.num = 4 * NumBolt
                    End If
                    If .HubDia <= 0 Then
                        .HubDia = nz.OD
                    ElseIf .HubDia < nz.OD Then
                        ' A hub narrower than the nozzle is widened to the nozzle OD plus 0.8.
                        .HubDia = nz.OD + 0.8 'tks
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' set default value if data is not available
    ''' </summary>
    Private Sub SetDefaultSize()
        ' Applies the nozzle defaults to all 15 slots. It then gives the baffles an OD 0.2 below
        ' the shell cylinder ID, and gives tube and tie rod holes 0.1 of clearance when they are
        ' missing or larger than twice the tube OD.
        Dim iNozz As Integer
        For iNozz = 0 To 14 '' at max 15 nozzle
            SetDefaultNozzle(gExchanger.Nozzles(iNozz))
        Next iNozz
        Dim TubeOD As Double
        Dim TieRodOD As Double
        With gExchanger.Tubes
            TubeOD = .OD
        End With
        With gExchanger.TieRods
            TieRodOD = .OD
        End With
        With gExchanger.baffles
            If .OD <= 0 Then .OD = gExchanger.Shell.Cylinder.Cylinder1.ID - 0.1 * 2
            If .TubeHoleOD <= 0 Or .TubeHoleOD > 2 * TubeOD Then .TubeHoleOD = TubeOD + 0.1
            If .TieRodHoleOD <= 0 Or .TieRodHoleOD > 2 * TubeOD Then .TieRodHoleOD = TieRodOD + 0.1
        End With
        With gExchanger.FrontTS
            If .TubeHoleOD <= 0 Or .TubeHoleOD > 2 * TubeOD Then .TubeHoleOD = TubeOD + 0.1
            If .TieRodHoleOD <= 0 Or .TieRodHoleOD > 2 * TubeOD Then .TieRodHoleOD = TieRodOD + 0.1
        End With
        With gExchanger.RearTS
            If .TubeHoleOD <= 0 Or .TubeHoleOD > 2 * TubeOD Then .TubeHoleOD = TubeOD + 0.1
            If .TieRodHoleOD <= 0 Or .TieRodHoleOD > 2 * TubeOD Then .TieRodHoleOD = TieRodOD + 0.1
        End With
    End Sub
    ''' <summary>
    ''' Converts by mUom rather than mCF, with the same two factors, so it agrees with CF once
    ''' MapData has set both.
    ''' </summary>
    Private Function ToCM(ByVal dat As Single) As Double
        '' in original excel template, everything is defined in Cm
        '' so a fator of 10 is used, but in this document
        '' mm is used
        If mUom = 1 Then
            Return dat * 0.1 '' mm is used
        Else
            Return dat * 2.54   ''  Cm per inch
        End If

    End Function


End Class
