' Builds an Inventor nozzle part. CNozzle2.Create asks the application for a template part
' document that matches the requested creation mode. It then writes the nozzle's dimensions into
' that document's model and user parameters, updates the part and saves it under the given file
' name. For nozzles on a head, OffsetNozzleAngle and NozzleOffsetFromXYDistances work out the
' placement, and the class keeps the parameter collections in fields during one Create call.
' CPartInfo holds one part's file name, text, key, offsets and rotation, and CPartInfos stores
' these in a list with a parallel list of lookup keys that every Add and Remove keeps aligned.
Imports Inventor
Imports System.Math
Imports ATVBEXStructure


Friend Class CNozzle2
    Implements IInventor

    ''' <summary>
    ''' Model parameters of the document being built. Each Create call sets this once the document
    ''' exists, and every SetParam call in that run writes through it.
    ''' </summary>
    Private mParams As Inventor.ModelParameters
    ''' <summary>
    ''' User parameters of the same document, held as Object. Only a few values are written here:
    ''' Tks, PadTks and Eccentricity.
    ''' </summary>
    Private mUserParams As Object

#Region "Create"

    ''' <summary>
    ''' Fills the nozzle template from param and saves it. Two paths set their own orientation, save
    ''' and return early: the pad on a non-flat head and the flanged nozzle on a non-flat head.
    ''' Every other path falls through to the common tail that writes Eccentricity and the final
    ''' orientation.
    ''' </summary>
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create

        Dim App As CApplication = param.CApp
        Dim oAny = param.Obj
        Dim Nozz As tagNOZZLE
        Dim FileName As String = param.FileName
        Dim NozzleAttachedToFlat As Boolean
        Dim e_NOZZLECREATION As eNOZZLECREATION = param.E_NOZZLECREATION

        ' With no nozzle object a fresh tagNOZZLE is used, so the dimension check below decides
        ' whether anything is built.
        If oAny Is Nothing Then
            Nozz = New tagNOZZLE
        Else
            Nozz = CType(oAny, tagNOZZLE)
        End If


        Dim oDoc As PartDocument
        Dim dMax As Double
        Dim dMin As Double

        ' A nozzle needs a positive outside diameter and a non-negative bore. Otherwise no
        ' document is created or saved.
        If Nozz.OD <= 0 Or Nozz.ID < 0 Then
            Exit Sub
        End If

        ' HeadLoc 0 is treated as a nozzle on a flat surface. Every other location takes the head
        ' branches with covers, offsets and a computed orientation.
        If Nozz.HeadLoc = 0 Then
            NozzleAttachedToFlat = True
        Else
            NozzleAttachedToFlat = False
        End If

        ' The creation mode picks which template the application opens, and the parameter names
        ' set below must exist in that template.
        oDoc = App.CreateNozzle(Nozz, e_NOZZLECREATION)

        If oDoc Is Nothing Then Exit Sub    'Something went wrong

        'Set Pointers to the Parameters
        mParams = oDoc.ComponentDefinition.Parameters.ModelParameters
        mUserParams = oDoc.ComponentDefinition.Parameters.UserParameters

        Dim AngP As Double

        Select Case e_NOZZLECREATION
            Case eNOZZLECREATION.CREATE_NOZZLE_PAD
                ' A flat-mounted pad gets dome parameters when the dome is wider than the nozzle,
                ' otherwise plain cylinder parameters. Its orientation is set later in the common
                ' tail.
                If NozzleAttachedToFlat Then
                    SetParam(mParams, "OD", Nozz.Pad.OD)
                    SetParam(mParams, "NozzOD", Nozz.OD)

                    If Nozz.Dome.OD > Nozz.OD Then
                        SetParam(mParams, "ShellOD", Nozz.CylinderOD)
                        SetParam(mParams, "DomeOD", Nozz.Dome.OD)
                        SetParam(mParams, "DomeCylinderLength", Nozz.Dome.CylinderLength)
                        SetParam(mUserParams, "Tks", Nozz.Dome.tks)
                    Else
                        SetParam(mParams, "CylinderOD", Nozz.CylinderOD)
                        SetParam(mParams, "Projection", Nozz.Projection)
                        SetParam(mParams, "Tks", Nozz.Pad.tks)
                    End If
                Else
                    ' Each cover shape sets only the cover dimensions its template uses. The pad
                    ' thickness goes to the user parameters only for these listed cover types.
                    If Nozz.CoverType = 1 Or Nozz.CoverType = 2 Or Nozz.CoverType = 10 Then 'FLAT
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "CoverTks", Nozz.CoverTks)
                        SetParam(mUserParams, "PadTks", Nozz.Pad.tks)
                    End If
                    If Nozz.CoverType = 3 Or Nozz.CoverType = 11 Then 'CONE - THIS IS PROBABLY ALWAYS FROM A HORIZONTAL VESSEL
                        SetParam(mParams, "CoverCylLength", Nozz.CoverCylLength)
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mUserParams, "PadTks", Nozz.Pad.tks)
                    End If
                    If Nozz.CoverType = 4 Or Nozz.CoverType = 12 Then 'Dish 
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "CoverDishR", Nozz.CoverDishR)
                        SetParam(mParams, "CoverKnuckleR", Nozz.CoverKnuckleR)
                        SetParam(mParams, "CoverCylLength", Nozz.CoverCylLength)
                        SetParam(mUserParams, "PadTks", Nozz.Pad.tks)
                    End If
                    If Nozz.CoverType = 5 Then 'Curved
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mUserParams, "PadTks", Nozz.Pad.tks)
                    End If
                    SetParam(mParams, "Projection", Nozz.Projection)
                    ' Offset is the radial distance of the nozzle from the head centre; for
                    ' example, X 3 and Y 4 give 5.
                    SetParam(mParams, "Offset", NozzleOffsetFromXYDistances(Nozz))
                    ' An off-centre nozzle takes its angle from its X/Y position. A centred one
                    ' uses Orient, mirrored as (360 - Orient) Mod 360 unless it sits at the
                    ' tangent line, so Orient 90 becomes 270 and Orient 0 stays 0.
                    If NozzleOffsetFromXYDistances(Nozz) > 0 Then
                        AngP = OffsetNozzleAngle(Nozz)
                    Else
                        If Nozz.HeadLoc = eLOCATION.TANGENTLINE Then
                            AngP = Nozz.Orient
                        Else
                            AngP = (360 - Nozz.Orient) Mod 360
                        End If
                    End If
                    ' The angle is turned by 270 degrees, wrapped into 0..360 and stored in
                    ' radians with display units of degrees. For example, AngP 0 gives 270 degrees
                    ' (about 4.712 rad) and AngP 90 gives 0.
                    mParams.Item("Orientation").Value = ((AngP + 270) Mod 360) / 180 * DataType.PI
                    mParams.Item("Orientation").Units = "deg"
                    SetParam(mParams, "PadOD", Nozz.Pad.OD)
                    SetParam(mParams, "NozzOD", Nozz.OD)

                    ' Update comes before saving so the saved part reflects the new values. The
                    ' early exit skips the common tail below, so Eccentricity is not written on
                    ' this path.
                    oDoc.Update()

                    App.SaveDoc(oDoc, FileName, False, False)
                    Exit Sub
                End If
            Case eNOZZLECREATION.CREATE_DOME
         
                    ' The dome template takes the shell and dome sizes. The cone angle and the
                    ' torispherical radii are set only for their own dome types; other dome types
                    ' get neither.
                    SetParam(mParams, "ShellOD", Nozz.CylinderOD)
                    SetParam(mParams, "OD", Nozz.Dome.OD)
                    SetParam(mParams, "NozzID", Nozz.ID)
                    SetParam(mParams, "Tks", Nozz.Dome.Tks)
                    SetParam(mParams, "CylinderLength", Nozz.Dome.CylinderLength)
                    Select Case Nozz.Dome.Type
                        Case eDOMETYPE.DOME_CONE
                            mParams.Item("ConicalAngle").Units = "deg"
                            ' A zero or negative cone angle defaults to 45 degrees.
                            If Nozz.Dome.ConicalAngle > 0 Then
                                mParams.Item("ConicalAngle").Value = Nozz.Dome.ConicalAngle * DataType.PI / 180
                            Else
                                mParams.Item("ConicalAngle").Value = 45 * DataType.PI / 180
                            End If
                        Case eDOMETYPE.DOME_TORIS
                            SetParam(mParams, "DishOR", Nozz.Dome.DishR)
                            SetParam(mParams, "KnuckleOR", Nozz.Dome.KnuckleR)
                    End Select

            Case eNOZZLECREATION.CREATE_DOME_PAD
                
                    ' The dome pad is sized from the dome's pad, with the dome OD taking the place
                    ' of the nozzle OD.
                    SetParam(mParams, "OD", Nozz.Dome.Pad.OD)
                    SetParam(mParams, "NozzOD", Nozz.Dome.OD)
                    SetParam(mParams, "CylinderOD", Nozz.CylinderOD)
                    SetParam(mParams, "Projection", Nozz.Projection)
                    SetParam(mParams, "Tks", Nozz.Dome.Pad.Tks)


            Case Else

                ' The raised face is kept only when the large diameter exceeds the small one and
                ' both exceed the bore. Otherwise its height is zeroed and both diameters collapse
                ' to the bore; for example, large 100, small 120 and bore 50 give height 0 with
                ' both diameters 50.
                dMax = Nozz.NozzFlange.RaiseLargeDia
                dMin = Nozz.NozzFlange.RaiseSmallDia
                If dMax <= dMin Or dMax <= Nozz.ID Or dMin <= Nozz.ID Then
                    Nozz.NozzFlange.RaiseHeight = 0
                    dMax = Nozz.ID
                    dMin = Nozz.ID
                End If


                If NozzleAttachedToFlat Then

                    ' The flat-mount flange template takes diameters, while the head template
                    ' below takes radii for the same flange features.
                    SetParam(mParams, "CylinderOD", Nozz.CylinderOD)

                    SetParam(mParams, "Projection", Nozz.Projection)
                    SetParam(mParams, "FlangeOD", Nozz.NozzFlange.OD)
                    SetParam(mParams, "RecessLargeDia", dMax)
                    SetParam(mParams, "RecessSmallDia", dMin)
                    SetParam(mParams, "RecessHeight", Nozz.NozzFlange.RaiseHeight)
                    SetParam(mParams, "HubOD", Nozz.NozzFlange.HubDia)
                    SetParam(mParams, "NozzOD", Nozz.OD)
                    SetParam(mParams, "NozzID", Nozz.ID)
                    SetParam(mParams, "FlangeTks", Nozz.NozzFlange.tks)
                    SetParam(mParams, "HubLength", Nozz.NozzFlange.HubLength)
                    With Nozz.NozzFlange.Bolts
                        SetParam(mParams, "BoltOD", .OD)
                        SetParam(mParams, "BoltCircleR", .CircleDia / 2)
                        SetParam(mParams, "BoltNum", .num)

                        ' SideAcrossAngleLength is R times the sine of half the bolt pitch angle,
                        ' which is half the chord between neighbouring bolt centres. For example,
                        ' 8 bolts on a 200 circle give 22.5 degrees and 100 × 0.3827 ≈ 38.27. With
                        ' no bolts the template's own value stays.
                        If .num > 0 Then
                            Dim HalfPitchAngle As Double
                            HalfPitchAngle = (360 / (.num * 2)) * Math.PI / 180
                            Dim R As Double = .CircleDia / 2
                            SetParam(mParams, "SideAcrossAngleLength", Sin(HalfPitchAngle) * R)
                        End If

                    End With

                    ' Dome parameters apply only when a dome diameter is given, and the cone angle
                    ' again defaults to 45 degrees.
                    If Nozz.Dome.OD > 0 Then
                        SetParam(mParams, "DomeOD", Nozz.Dome.OD)
                        SetParam(mParams, "DomeCylinderLength", Nozz.Dome.CylinderLength)
                        If Nozz.Dome.Type = eDOMETYPE.DOME_CONE Then
                            mParams.Item("ConicalAngle").Units = "deg"
                            If Nozz.Dome.ConicalAngle > 0 Then
                                mParams.Item("ConicalAngle").Value = Nozz.Dome.ConicalAngle * DataType.PI / 180
                            Else
                                mParams.Item("ConicalAngle").Value = 45 * DataType.PI / 180
                            End If
                        End If
                    End If

                Else

                    ' For flat covers the cover thickness is written as the cover cylinder length.
                    If Nozz.CoverType = 1 Or Nozz.CoverType = 2 Or Nozz.CoverType = 10 Then ' FLAT
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "CoverCylLength", Nozz.CoverTks)
                    End If

                    If Nozz.CoverType = 3 Or Nozz.CoverType = 11 Then 'CONE - THIS IS PROBABLY ALWAYS FROM A HORIZONTAL VESSEL
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "CoverCylLength", Nozz.CoverCylLength)
                    End If

                    If Nozz.CoverType = 4 Or Nozz.CoverType = 12 Then 'Dish 
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "CoverDishR", Nozz.CoverDishR)
                        SetParam(mParams, "CoverKnuckleR", Nozz.CoverKnuckleR)
                        SetParam(mParams, "CoverCylLength", Nozz.CoverCylLength)
                    End If

                    If Nozz.CoverType = 5 Then 'Curved
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                    End If

                    SetParam(mParams, "NozzID", Nozz.ID)
                    SetParam(mParams, "NozzOD", Nozz.OD)
                    SetParam(mParams, "Offset", NozzleOffsetFromXYDistances(Nozz))

                    ' Cover type 6 lengthens the projection by the cone head length and uses that
                    ' length as the cover cylinder.
                    If Nozz.CoverType = 6 Then
                        SetParam(mParams, "CoverRadius", Nozz.CoverOD / 2)
                        SetParam(mParams, "Projection", Nozz.ConeHeadLength + Nozz.Projection)
                        SetParam(mParams, "CoverCylLength", Nozz.ConeHeadLength)
                    Else
                        SetParam(mParams, "Projection", Nozz.Projection)
                    End If
                    ' Same angle rule and 270-degree turn as the head pad branch above.
                    If NozzleOffsetFromXYDistances(Nozz) > 0 Then
                        AngP = OffsetNozzleAngle(Nozz)
                    Else
                        If Nozz.HeadLoc = eLOCATION.TANGENTLINE Then
                            AngP = Nozz.Orient
                        Else
                            AngP = (360 - Nozz.Orient) Mod 360
                        End If
                    End If
                    mParams.Item("Orientation").Value = ((AngP + 270) Mod 360) / 180 * DataType.PI
                    mParams.Item("Orientation").Units = "deg"

                    SetParam(mParams, "FlangeRadius", Nozz.NozzFlange.OD / 2)
                    SetParam(mParams, "RecessLargeRadius", dMax / 2)
                    SetParam(mParams, "RecessSmallRadius", dMin / 2)
                    SetParam(mParams, "RecessHeight", Nozz.NozzFlange.RaiseHeight)
                    SetParam(mParams, "HubRadius", Nozz.NozzFlange.HubDia / 2)
                    SetParam(mParams, "NozzOD", Nozz.OD)
                    SetParam(mParams, "NozzID", Nozz.ID)
                    SetParam(mParams, "FlangeTks", Nozz.NozzFlange.tks)
                    SetParam(mParams, "HubLength", Nozz.NozzFlange.HubLength)
                    With Nozz.NozzFlange.Bolts
                        SetParam(mParams, "BoltOD", .OD)
                        SetParam(mParams, "BoltCircleR", .CircleDia / 2)
                        SetParam(mParams, "BoltNum", .num)

                        If .num > 0 Then
                            Dim HalfPitchAngle As Double
                            HalfPitchAngle = (360 / (.num * 2)) * Math.PI / 180
                            Dim R As Double = .CircleDia / 2
                            SetParam(mParams, "SideAcrossAngleLength", Sin(HalfPitchAngle) * R)
                        End If

                    End With

                    ' Saved here and returned, so Eccentricity and the tail orientation are never
                    ' applied to a flanged nozzle on a head.
                    oDoc.Update()

                    App.SaveDoc(oDoc, FileName, False, False)
                    Exit Sub
                End If

        End Select

        ' Reached only by the dome and dome pad paths and by the flat-mounted pad and flange
        ' paths. The eccentricity goes to the user parameters.
        SetParam(mUserParams, "Eccentricity", Nozz.Eccentricity)

        ' The first Update rebuilds the part with the new sizes. The orientation is then set, and
        ' a second Update applies it before saving.
        oDoc.Update()
        mParams.Item("Orientation").Units = "deg"
        ' Parts with HeadLoc 0 rotate by (Orient + 270) Mod 360 degrees, stored in radians. All
        ' others reaching this point get zero rotation.
        If NozzleAttachedToFlat Then
            mParams.Item("Orientation").Value = ((Nozz.Orient + 270) Mod 360) / 180 * DataType.PI
        Else
            mParams.Item("Orientation").Value = 0
        End If
        oDoc.Update()
        App.SaveDoc(oDoc, FileName, False, False)

    End Sub

    ''' <summary>
    ''' Returns the angle in degrees of an off-centre nozzle from its offsets: atan(X/Y) less 180,
    ''' with 180 added back when Y is negative. X 3, Y 4 gives 36.87 - 180 = -143.13, which becomes
    ''' 126.87 after the +270 wrap in Create; Y -4 gives -36.87. A Y of 0 divides to infinity and
    ''' gives ±90 before the shift. Results run from -270 up to below 90, so adding 270 stays in
    ''' 0..360.
    ''' </summary>
    Public Function OffsetNozzleAngle(ByRef Nozz As tagNOZZLE) As Double

        Dim dReturn As Double
        dReturn = Atan(Nozz.XdistOffHeadCenter / Nozz.YDistOffHeadCenter) * 180 / DataType.PI - 180
        If Nozz.YDistOffHeadCenter < 0 Then
            dReturn = dReturn + 180
        End If
        Return dReturn

    End Function

    ''' <summary>
    ''' Straight-line distance of the nozzle from the head centre. Zero means centred, and Create
    ''' then uses Orient instead of the computed angle.
    ''' </summary>
    Public Function NozzleOffsetFromXYDistances(ByRef Nozz As tagNOZZLE) As Double
        Return Sqrt(Nozz.YDistOffHeadCenter * Nozz.YDistOffHeadCenter + Nozz.XdistOffHeadCenter * Nozz.XdistOffHeadCenter)
    End Function

#End Region

   
End Class


''' <summary>
''' Plain holder for one part's placement data. Every property just stores and returns its backing
''' field.
''' </summary>
Public Class CPartInfo

    '=========================================================================================
    Private mPartFilename As String
    ''' <summary>
    ''' Backs the XOff property.
    ''' </summary>
    Private mOffset As Double
    Private mRotation As Double
    Private mPartText As String
    Private mPartKey As String
    Private mvarIndex As Short
    Private mvarYOff As Double

    Public Property YOff() As Double
        Get
            YOff = mvarYOff
        End Get
        Set(ByVal value As Double)
            mvarYOff = value
        End Set
    End Property
    Friend Property Index() As Short
        Get
            Index = mvarIndex
        End Get
        Set(ByVal value As Short)
            mvarIndex = value
        End Set
    End Property
    Friend Property PartKey() As String
        Get

            PartKey = mPartKey
        End Get
        Set(ByVal Value As String)

            mPartKey = Value
        End Set
    End Property
    Friend Property PartText() As String
        Get
            PartText = mPartText
        End Get
        Set(ByVal Value As String)
            'Used when you assign a value to the property, in the Class module
            mPartText = Value
        End Set
    End Property
    Friend Property PartFilename() As String
        Get
            PartFilename = mPartFilename
        End Get
        Set(ByVal Value As String)
            'Used when you assign a value to the property, in the Class module
            mPartFilename = Value
        End Set
    End Property
    Friend Property XOff() As Double
        Get
            XOff = mOffset
        End Get
        Set(ByVal Value As Double)
            'Used when you assign a value to the property, in the Class module
            mOffset = Value
        End Set
    End Property
    Friend Property Rotation() As Double
        Get
            Rotation = mRotation
        End Get
        Set(ByVal Value As Double)
            'Used when you assign a value to the property, in the Class module
            mRotation = Value
        End Set
    End Property

End Class

''' <summary>
''' Keyed collection of CPartInfo built on two lists: mCol holds the items and mColKey holds the
''' lookup key at the same index. Keys may repeat.
''' </summary>
Public Class CPartInfos

    Implements System.Collections.IEnumerable


    Private ReadOnly mCol As System.Collections.Generic.IList(Of CPartInfo) = New System.Collections.Generic.List(Of CPartInfo)
    ''' <summary>
    ''' Must stay the same length as mCol, so every insert and removal touches both lists at the
    ''' same index.
    ''' </summary>
    Private ReadOnly mColKey As System.Collections.Generic.IList(Of String) = New System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' Creates a part, copies the arguments into it, appends it with its key and returns it. The
    ''' ByRef arguments are only read. Duplicate keys are not checked, so a later lookup by that key
    ''' returns the newest match.
    ''' </summary>
    Public Function Add(ByRef PartFilename As String, ByRef PartText As String, Optional ByRef XOff As Double = 0.0, Optional ByRef YOff As Double = 0.0, Optional ByRef Rotation As Double = 0.0, Optional ByRef Index As Short = 0, Optional ByRef PartKey As String = "", Optional ByRef sKey As String = "") As CPartInfo
        'create a new object
        Dim objNewMember As CPartInfo
        objNewMember = New CPartInfo

        'set the properties passed into the method
        objNewMember.Rotation = Rotation
        objNewMember.XOff = XOff
        objNewMember.YOff = YOff
        objNewMember.PartFilename = PartFilename
        objNewMember.PartText = PartText
        objNewMember.PartKey = PartKey
        objNewMember.Index = Index
        mCol.Add(objNewMember)
        mColKey.Add(sKey)

        'return the object created
        Add = objNewMember

    End Function

    ''' <summary>
    ''' Integer arguments are zero-based list positions and throw when out of range. Strings scan
    ''' every key and return the last match, or Nothing when none matches. Any other type, such as
    ''' Short or Long, also returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As CPartInfo
        Get
            'used when referencing an element in the collection
            'vntIndexKey contains either the Index or Key to the collection,
            'this is why it is declared as a Variant
            'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item("Key")
            Dim objReturn As CPartInfo = Nothing
            If TypeOf vntIndexKey Is Integer Then
                'the vntIndexKey is numeric, use the index to return an item
                objReturn = mCol.Item(CInt(vntIndexKey))
            ElseIf TypeOf vntIndexKey Is String Then
                Dim i As Integer
                For i = 0 To mColKey.Count - 1
                    If mColKey.Item(i) = vntIndexKey.ToString Then
                        objReturn = mCol.Item(i)
                    End If
                Next i

            End If

            Item = objReturn

        End Get
    End Property

    ''' <summary>
    ''' Counts the items, which always equals the number of keys.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            'used when retrieving number of elements in the
            'collection. Syntax: Debug.Print x.Count
            Count = mCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' Enumerates the CPartInfo items in insertion order, not the keys.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        'used when iterating a collection using the For...Each syntax
        GetEnumerator = mCol.GetEnumerator()

    End Function

    ''' <summary>
    ''' Removes by zero-based position from both lists, or removes every entry whose key matches.
    ''' Other argument types remove nothing.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Object)
        'used when removing an element from the collection
        'vntIndexKey contains either the Index or Key, which is why
        'it is declared as a Variant
        'Syntax: x.Remove(xyz)

        If TypeOf vntIndexKey Is Integer Then
            mCol.RemoveAt(CInt(vntIndexKey))
            mColKey.RemoveAt(CInt(vntIndexKey))
        ElseIf TypeOf vntIndexKey Is String Then
            Dim i As Integer
            ' Walks backwards so removing an entry does not shift the indices still to be checked,
            ' letting all duplicates go in one pass.
            For i = mColKey.Count - 1 To 0 Step -1
                If mColKey.Item(i) = vntIndexKey.ToString Then
                    mCol.RemoveAt(i)
                    mColKey.RemoveAt(i)
                End If
            Next i

        End If

    End Sub


End Class
