Imports System.IO
Imports DORLAZAInterfaces

Friend Class CTubes : Implements IInventor

    Dim mInv As CApplication
    Dim mDocName As String
    Dim mTubeFilename As String
    Dim mTG As Inventor.TransientGeometry
    Dim mCompDef As Inventor.PartComponentDefinition
    Dim nTubes As Integer
    Dim nCount As Integer
    Dim mAsmDoc As Inventor.AssemblyDocument
    Dim mTubeFiles As Collection
    ' The U-tube parts saved in this run, keyed by file name.
    Dim mUTubeFiles As Collection

   
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim CInv As CApplication
        Dim sFilename As String

        CInv = param.CApp
        sFilename = param.FileName
        mInv = CInv
        ' Drops a three-letter extension with its dot, so "HX1.iam" becomes "HX1". Every output
        ' file name is built from this. A name shorter than four characters makes Left throw.
        mDocName = Left(sFilename, Len(sFilename) - 4)
        mTubeFiles = New Collection
        mUTubeFiles = New Collection
        ' Used only in the progress text.
        nTubes = CreateModel.GetNumOfTubes
        nCount = 0

        If gExchanger.RearHeadType = eREARHEADTYPE.TEMA_U_REAR Then
            'Create the u-bend tubes
            Call CreateUTubes()
        Else
            Call CreateTubes()
        End If

        Call CreateTieRods()

        ' This must exist before SaveTubeFiles and AddToAssembly, which place into mAsmDoc. Every
        ' sub-assembly is saved before this point because they are placed by file name.
        mAsmDoc = mInv.CreateAssemblyDoc

        Call SaveTubeFiles()
        Call AddToAssembly(mDocName & " tierods.iam")
        mInv.SaveDoc(mAsmDoc, mDocName & ".iam", True, False)

        mAsmDoc = Nothing
        mInv = Nothing

    End Sub

    ''' <summary>
    ''' Creates a copy of the template tube
    ''' </summary>
    ''' <remarks>We use a template tube to avoid creating the dimensions
    ''' which has been proven to increase the file size a lot.</remarks>
    Private Sub CreateTube()
        Dim oTubeDoc As Inventor.PartDocument
        Dim vParams As Inventor.ModelParameters
        Dim sTemplate As String

        sTemplate = gTemplatePath & "tube.ipt"
        oTubeDoc = mInv.OpenDoc(sTemplate)
        vParams = oTubeDoc.ComponentDefinition.Parameters.ModelParameters

        'Assign values to the parameters
        vParams("Length").Value = gExchanger.Tubes.Length
        vParams("OD").Value = gExchanger.Tubes.OD
        vParams("ID").Value = gExchanger.Tubes.ID

        oTubeDoc.Update()

        ' CreateOneRowTubes places this file by name, so it must be set before any straight tube
        ' set.
        mTubeFilename = mDocName & " tube.ipt"

        mInv.SaveDoc(oTubeDoc, mTubeFilename, False, False)
        oTubeDoc = Nothing

    End Sub

    ''' <summary>
    ''' Creates a copy of the template UTube
    ''' </summary>
    ''' <remarks>We use a template tube to avoid creating the dimensions
    ''' which has been proven to increase the file size a lot.</remarks>
    Private Function CreateUTube(ByVal BendInMM As Double) As String
        Dim oTubeDoc As Inventor.PartDocument
        Dim vParams As Inventor.ModelParameters
        Dim sTemplate As String
        Dim sTubeFilename As String

        sTubeFilename = mDocName & " UTube " & CInt(gExchanger.Tubes.Length * 10) & "X" & CInt(BendInMM) & ".ipt"

        ' A part saved earlier in this run under the same name is reused as is; a file left by an
        ' earlier run is made again, since the tube diameters may have changed since. The name
        ' holds length × 10 and the bend rounded to whole mm, e.g. length 300 and bend 90.4 give
        ' "UTube 3000X90".
        If mUTubeFiles.Contains(sTubeFilename) Then
            Return sTubeFilename
        End If

        sTemplate = gTemplatePath & "utube.ipt"

        oTubeDoc = mInv.OpenDoc(sTemplate)
        vParams = oTubeDoc.ComponentDefinition.Parameters.ModelParameters

        'Assign values to the parameters
        vParams("Length").Value = gExchanger.Tubes.Length
        vParams("OD").Value = gExchanger.Tubes.OD
        ' The U-tube template takes wall thickness instead of ID, e.g. OD 2.54 and ID 2.12 give
        ' 0.21.
        vParams("Tks").Value = (gExchanger.Tubes.OD - gExchanger.Tubes.ID) * 0.5
        ' The bend arrives in mm and the parameter takes cm, hence the division by 10.
        vParams("BendDia").Value = BendInMM / 10

        oTubeDoc.Update()

        mInv.SaveDoc(oTubeDoc, sTubeFilename, False, False)
        mUTubeFiles.Add(sTubeFilename, sTubeFilename)
        oTubeDoc = Nothing

        Return sTubeFilename

    End Function

    Private Sub CreateUTubes(Optional ByRef bSaveDoc As Boolean = False)

        ' With up to two passes, a U-tube bends across the centerline between mirrored rows. From
        ' three passes on, it bends across x within one row.
        If gExchanger.Tubes.Passes < 3 Then
            Call CreateUTubes2P()
        Else
            Call CreateUTubes4P()
        End If

        Return
    End Sub
    ''' <summary>
    ''' Creates the U-bend tubes for a multipasse exchanger
    ''' </summary>
    Public Sub CreateUTubes4P()
        Dim i As Integer

        With gExchanger.Tubes
            For i = 0 To .Rows - 1
                'Only create the tubes if we have at least one per row
                If .NumPerRow(i) >= 1 Then
                    ' Only rows with an even, nonzero count get U-tubes here.
                    If (.NumPerRow(i) Mod 2) = 0 Then
                        CreateOneRowUTubes4P(i)
                    End If
                End If
            Next

        End With


        Return

    End Sub

    Private Sub SaveTubeFiles()
        Dim i As Integer
        Dim sFilename As String

        ' Collection indexes start at 1. This places each saved sub-assembly and does not save
        ' anything itself.
        For i = 1 To mTubeFiles.Count
            If Not IsNothing(mTubeFiles(i)) Then
                sFilename = mTubeFiles(i)
                Call AddToAssembly(sFilename)
            End If
        Next


    End Sub
    ''' <summary>
    ''' Place the copies of the mTubeFilename in the tube sheet
    ''' </summary>
    Private Sub CreateOneRowUTubes4P(ByVal Row As Integer)
        Dim oAsmDoc As Inventor.AssemblyDocument
        Dim oTubeDefs As Inventor.ComponentOccurrences
        Dim oTG As Inventor.TransientGeometry
        Dim oMatrix As Inventor.Matrix
        Dim dY As Double
        Dim dX As Double
        Dim i, EndI As Integer
        Dim TubeFilename As String
        Dim Angle As Double

        oAsmDoc = mInv.CreateAssemblyDoc()
        oTubeDefs = oAsmDoc.ComponentDefinition.Occurrences
        oTG = oAsmDoc.Parent.TransientGeometry()
        oMatrix = oTG.CreateMatrix

        With gExchanger.Tubes
            ' Each U-tube fills two holes, so half the row count is placed, e.g. 8 gives 4 parts.
            ' nCount steps by 2 per part.
            EndI = (.NumPerRow(Row) \ 2) - 1
            dY = .Loc(Row).y
            dX = .Loc(Row).x


            Angle = Math.PI / 2

            ' SetToRotation resets the matrix to a quarter turn about X. Every U-tube of the row
            ' then shares this one transform and differs only in bend.
            oMatrix.SetToRotation(Angle, oTG.CreateVector(1, 0, 0), oTG.CreatePoint(0, 0, 0))
            oMatrix.SetTranslation(oTG.CreateVector(0, dY, 0), False)

            For i = 0 To EndI
                ''Create a copy of the tube
                nCount = nCount + 2
                mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                ' Each U-tube further out gets a larger bend, dX * 2 * 10 mm, e.g. dX = 5 gives
                ' 100. Each distinct bend becomes its own part file.
                TubeFilename = CreateUTube(dX * 2 * 10)
                oTubeDefs.Add(TubeFilename, oMatrix)
                dX = dX + .Pitch
            Next
        End With

        TubeFilename = mDocName & " tube row" & Row & ".iam"
        mTubeFiles.Add(TubeFilename)

        mInv.SaveDoc(oAsmDoc, TubeFilename, True, True)

        oTubeDefs = Nothing
        oTG = Nothing
        oMatrix = Nothing
        oAsmDoc = Nothing

        Return

    End Sub

    '''' <summary>
    '''' Creates the udertube file of the asembly tube sheet
    '''' </summary>
    Private Sub CreateUTubes2P()
        Dim i As Integer

        With gExchanger.Tubes
            ' Only the first half of the rows is walked, because each U-tube joins a row to its
            ' mirror across the centerline. The Double bound is rounded to Integer, e.g. 8 rows
            ' give rows 0 to 3.
            For i = 0 To (.Rows / 2) - 1
                'Only create the tubes if we have at least one per row
                If .NumPerRow(i) >= 1 Then
                    CreateOneRowUTubes2P(i)
                End If
            Next

        End With

        Return

    End Sub
    ''' <summary>
    ''' Place the copies of the mTubeFilename in the tube sheet
    ''' </summary>
    Private Sub CreateOneRowUTubes2P(ByRef Row As Integer)
        Dim oAsmDoc As Inventor.AssemblyDocument
        Dim oTubeDefs As Inventor.ComponentOccurrences
        Dim oTG As Inventor.TransientGeometry
        Dim oMatrix As Inventor.Matrix
        Dim dX, dY As Double
        Dim i, EndI As Short
        Dim TubeFilename As String

        oAsmDoc = mInv.CreateAssemblyDoc
        oTubeDefs = oAsmDoc.ComponentDefinition.Occurrences
        oTG = oAsmDoc.Parent.TransientGeometry()
        oMatrix = oTG.CreateMatrix


        With gExchanger.Tubes
            dY = .Loc(Row).y
            ' One U-tube part serves the whole row. Its bend in mm is twice the distance to the
            ' centerline, e.g. y = -4.5 gives 90 mm.
            TubeFilename = CreateUTube(Math.Abs(dY) * 2 * 10)
            EndI = (.NumPerRow(Row) \ 2) - 1

            If (.NumPerRow(Row) Mod 2) = 0 Then
                dX = .Loc(Row).x
            Else
                'The singel tube is located slightly to the left from the center 
                nCount = nCount + 2
                mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                dX = .Loc(Row).x
                ' Only a Z translation is set; unlike the multipass case this matrix has no
                ' rotation.
                oMatrix.SetTranslation(oTG.CreateVector(0, 0, dX), False)
                oTubeDefs.Add(TubeFilename, oMatrix)
                dX += .Pitch
            End If

            For i = 0 To EndI
                ''Create a copy of the tube
                nCount = nCount + 4
                mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                oMatrix.SetTranslation(oTG.CreateVector(0, 0, dX), False)
                oTubeDefs.Add(TubeFilename, oMatrix)
                oMatrix.SetTranslation(oTG.CreateVector(0, 0, -dX), False)
                oTubeDefs.Add(TubeFilename, oMatrix)
                dX = dX + .Pitch

            Next
        End With

        TubeFilename = mDocName & " tube row" & Row & ".iam"
        mTubeFiles.Add(TubeFilename)

        mInv.SaveDoc(oAsmDoc, TubeFilename, True, True)

        oAsmDoc = Nothing

        Return

    End Sub

    ''' <summary>
    ''' Creates the straight tubes
    ''' </summary>
    Private Sub CreateTubes()
        Dim i, RowStart, StartOfNextRow As Integer
        Dim NumTubesInRowSet As Integer

        ' Must run before any set is placed, since CreateOneRowTubes adds copies of mTubeFilename.
        Call CreateTube()

        RowStart = 0
        StartOfNextRow = 0
        NumTubesInRowSet = 0

        With gExchanger.Tubes
            'Create the tubes set by set
            For i = 0 To .Rows - 1

                'Define the start of the current tube set
                If RowStart = 0 Then
                    RowStart = i + 1
                End If
                'Keep a track of the end of the rows
                If (i + 1) > StartOfNextRow Then
                    StartOfNextRow = i + 1
                End If

                'Counting the tubes of the current set
                NumTubesInRowSet += (.NumPerRow(i))

                'If we are adding more than 200 tubes to the set or we are At
                'the end of the total tubes then Create this tube row set
                If (NumTubesInRowSet > (200)) Or (i = (.Rows - 1)) Then
                    Call CreateOneRowTubes(RowStart, StartOfNextRow)
                    NumTubesInRowSet = 0
                    RowStart = 0
                    StartOfNextRow = 0
                End If
            Next
        End With

        Return

    End Sub

    ''' <summary>
    ''' Place the copies of the mTubeFilename in the tube sheet
    ''' </summary>
    Private Sub CreateOneRowTubes(ByRef RowStart As Integer, ByRef RowEnd As Integer)
        Dim oAsmDoc As Inventor.AssemblyDocument
        Dim oTubeDefs As Inventor.ComponentOccurrences
        Dim oTubeOcc As Inventor.ComponentOccurrence = Nothing
        Dim oTG As Inventor.TransientGeometry
        Dim oMatrix As Inventor.Matrix
        Dim i, j, NumOfSets As Integer
        Dim dY, dX As Double
        Dim oAsmDefFile As String

        oAsmDoc = mInv.CreateAssemblyDoc
        oTubeDefs = oAsmDoc.ComponentDefinition.Occurrences
        oTG = oAsmDoc.Parent.TransientGeometry()
        oMatrix = oTG.CreateMatrix
        ' RowStart and RowEnd are 1-based and inclusive.
        For i = RowStart - 1 To RowEnd - 1
            If gExchanger.Tubes.NumPerRow(i) >= 1 Then
                'Back-End Check to make sure we tube has at least one tube

                With gExchanger.Tubes
                    ' A TubeRowDir below 1 lays rows along model Z at a fixed y. Otherwise rows
                    ' run along Y at a fixed x.
                    If .TubeRowDir < 1 Then
                        dY = .Loc(i).y
                        ' NumOfSets + 1 mirrored pairs follow the optional centre tube. A row of 5
                        ' gives 1 centre tube and 2 pairs; a row of 1 gives -1, so only the centre
                        ' tube is placed.
                        NumOfSets = (.NumPerRow(i) \ 2) - 1

                        If (.NumPerRow(i) Mod 2) = 0 Then
                            dX = .Loc(i).x
                        Else
                            dX = .Loc(i).x
                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            oMatrix.SetTranslation(oTG.CreateVector(0, dY, dX), False)
                            ' The first tube of the set is loaded from file, and later ones reuse
                            ' its definition instead of opening the file again.
                            If oTubeOcc Is Nothing Then
                                oTubeOcc = oTubeDefs.Add(mTubeFilename, oMatrix)
                            Else
                                oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            End If

                            dX = dX + .Pitch
                        End If


                        For j = 0 To NumOfSets
                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            ' Layout x maps to model Z and layout y to model Y. Pairs mirror about
                            ' the model origin, not about Loc.x.
                            oMatrix.SetTranslation(oTG.CreateVector(0, dY, dX), False)
                            If oTubeOcc Is Nothing Then
                                oTubeOcc = oTubeDefs.Add(mTubeFilename, oMatrix)
                            Else
                                oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            End If


                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            oMatrix.SetTranslation(oTG.CreateVector(0, dY, -dX), False)
                            ' The call just above has set oTubeOcc, so the mirrored copy can
                            ' always use its definition.
                            oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            dX = dX + .Pitch
                        Next
                    Else
                        'Teh rows run in the y axis
                        dX = .Loc(i).x
                        NumOfSets = (.NumPerRow(i) \ 2) - 1

                        If (.NumPerRow(i) Mod 2) = 0 Then
                            dY = .Loc(i).y
                        Else
                            dY = .Loc(i).y
                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            oMatrix.SetTranslation(oTG.CreateVector(0, dY, dX), False)
                            If oTubeOcc Is Nothing Then
                                oTubeOcc = oTubeDefs.Add(mTubeFilename, oMatrix)
                            Else
                                oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            End If
                            dY = dY + .Pitch
                        End If

                        For j = 0 To NumOfSets
                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            oMatrix.SetTranslation(oTG.CreateVector(0, dY, dX), False)
                            If oTubeOcc Is Nothing Then
                                oTubeOcc = oTubeDefs.Add(mTubeFilename, oMatrix)
                            Else
                                oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            End If


                            nCount = nCount + 1
                            mInv.UIForm.BGWorker.ReportProgress(1, "Creating tube " & nCount & "/" & nTubes & "...")
                            oMatrix.SetTranslation(oTG.CreateVector(0, -dY, dX), False)
                            oTubeDefs.AddByComponentDefinition(oTubeOcc.Definition, oMatrix)
                            dY = dY + .Pitch
                        Next

                    End If

                End With
            End If
        Next

        'Save The tube sheet
        oAsmDefFile = mDocName & " tube row" & RowStart & "-" & RowEnd & ".iam"

        mTubeFiles.Add(oAsmDefFile)

        mInv.SaveDoc(oAsmDoc, oAsmDefFile, True, True)
        oAsmDoc = Nothing

        Return

    End Sub

    ''' <summary>
    ''' Creates the tie rods in TEMA view in mTubeSheet
    ''' </summary>
    Private Sub CreateTieRods()
        Dim sTemplate As String
        Dim i As Integer
        Dim oTRDoc As Inventor.PartDocument
        Dim oTG As Inventor.TransientGeometry
        Dim oTRAsmDoc As Inventor.AssemblyDocument
        Dim oTRDefs As Inventor.ComponentOccurrences
        Dim oMatrix As Inventor.Matrix
        Dim vParams As Inventor.ModelParameters
        Dim dTrLength As Double
        Dim dX, dY, dZ As Double
        Dim sFileName As String

        'We need to locate the tie rod holes so we need
        'to identify the tie rod creation as a part
        'of mtubelayout
        'Change the fileName
        sTemplate = gTemplatePath & "tierod.ipt"

        oTRDoc = mInv.OpenDoc(sTemplate)
        'Calculating the length
        dTrLength = gExchanger.Tubes.length - gExchanger.FrontTS.tks / 2 - gExchanger.RearTS.tks / 2
        dTrLength += gExchanger.Tubes.Dist 'for the front side to leave the clarence
        If gExchanger.RearTS.tks > 0 Then
            dTrLength += gExchanger.Tubes.Dist 'for the rear side to leave the clarence
        End If

        'Specifing the tie rod length
        vParams = oTRDoc.ComponentDefinition.Parameters.ModelParameters
        vParams("Length").Value = dTrLength
        vParams("OD").Value = gExchanger.TieRods.OD
        'Update the model
        oTRDoc.Update()
        sFileName = mDocName & " tierod.ipt"

        mInv.SaveDoc(oTRDoc, sFileName, True, False)
        oTRDoc = Nothing

        oTRAsmDoc = mInv.CreateAssemblyDoc
        oTRDefs = oTRAsmDoc.ComponentDefinition.Occurrences
        oTG = oTRAsmDoc.Parent.TransientGeometry

        mInv.UIForm.BGWorker.ReportProgress(1, "Creating tie rods...")

        'The Location of the center of the first tie rod
        dX = gExchanger.FrontTS.tks / 2
        With gExchanger.TieRods
            oMatrix = oTG.CreateMatrix
            ' With num = 0 the tie-rod assembly is still saved empty, and Create adds it anyway.
            For i = 0 To .num - 1
                dZ = .Loc(i).x
                dY = .Loc(i).y
                ' Layout x goes to model Z, matching the tube placement (0, y, x).
                oMatrix.SetTranslation(oTG.CreateVector(dX, dY, dZ), False)
                oTRDefs.Add(sFileName, oMatrix)
            Next
        End With

        'Save The tube sheet
        sFileName = mDocName & " tierods.iam"
        mInv.SaveDoc(oTRAsmDoc, sFileName, True, True)
        oTRAsmDoc = Nothing
    End Sub


    Private Sub AddToAssembly(ByRef sName As String)
        Dim oTG As Inventor.TransientGeometry
        Dim oTubeDefs As Inventor.ComponentOccurrences
        Dim oMatrix As Inventor.Matrix

        oTubeDefs = mAsmDoc.ComponentDefinition.Occurrences
        oTG = mAsmDoc.Parent.TransientGeometry
        mInv.UIForm.BGWorker.ReportProgress(1, "Inserting file " & sName & "...")

        oMatrix = oTG.CreateMatrix
        ' Identity placement is used because each sub-assembly already holds its own positions, so
        ' all share the origin.
        oMatrix.SetTranslation(oTG.CreateVector(0, 0, 0), False)
        oTubeDefs.Add(sName, oMatrix)


    End Sub


End Class
