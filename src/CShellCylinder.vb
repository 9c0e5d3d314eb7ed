''' <summary>
''' Builds one shell-side part from a tagSHELLCYLINDER, with param.E_SHELLCYLINDERTYPE choosing a
''' plain cylinder, the kettle, the expansion joint outer cylinder or one of two reducers. Create
''' copies the matching tagCYLINDER into mCylinder and opens the template for that type through
''' CApp. It then writes the dimensions into the template's parameters (the outer cylinder type sets
''' none), cuts the nozzle holes listed in mCylinder.NozzNum, and updates and saves the document.
''' CreateNozzles and SetModelParam rely on mCylinder and mParams having been set earlier in the
''' same Create call.
''' </summary>
Friend Class CShellCylinder
    Implements IInventor

    Private mCylinder As tagCYLINDER
    Private mParams As Inventor.ModelParameters
    Private mUserParams
    Private mInv As CApplication

    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create

        Dim CApp As CApplication = param.CApp
        Dim Obj As Object = param.Obj
        Dim ShellCylinder As tagSHELLCYLINDER
        Dim ShellCylType As eSHELLCYLINDERTYPE
        Dim Filename As String

        If Obj Is Nothing Then
            ShellCylinder = New tagSHELLCYLINDER
        Else
            ShellCylinder = Obj
        End If
        ShellCylType = param.E_SHELLCYLINDERTYPE
        Filename = param.FileName

        Select Case ShellCylType
            Case eSHELLCYLINDERTYPE.SHELL_EXPJOUTER
                mCylinder = ShellCylinder.Expj.OuterCylinder
            Case eSHELLCYLINDERTYPE.SHELL_CYLINDER1
                mCylinder = ShellCylinder.Cylinder1
            Case eSHELLCYLINDERTYPE.SHELL_CYLINDER2
                mCylinder = ShellCylinder.Cylinder2
            Case eSHELLCYLINDERTYPE.SHELL_KETTLE
                mCylinder = ShellCylinder.Kettle
            ' A reducer takes its own length and carries no nozzles.
            Case eSHELLCYLINDERTYPE.SHELL_REDUCER1
                mCylinder = New tagCYLINDER With {.length = ShellCylinder.Reducer1.length, .NozzNum = New Short(9) {}}
            Case eSHELLCYLINDERTYPE.SHELL_REDUCER2
                mCylinder = New tagCYLINDER With {.length = ShellCylinder.Reducer2.length, .NozzNum = New Short(9) {}}
        End Select

        ' A zero or negative length, including a reducer with no length, ends the call before any
        ' document is opened.
        If mCylinder.length <= 0 Then
            Return
        End If


        mInv = CApp

        Dim objdoc As Inventor.PartDocument

        objdoc = CApp.CreateShell(ShellCylType)
        mParams = objdoc.ComponentDefinition.Parameters.ModelParameters


        mUserParams = objdoc.ComponentDefinition.Parameters.UserParameters

        Select Case ShellCylType
            Case eSHELLCYLINDERTYPE.SHELL_CYLINDER1, eSHELLCYLINDERTYPE.SHELL_CYLINDER2, eSHELLCYLINDERTYPE.SHELL_KETTLE

                With mCylinder
                    SetModelParam("CylinderOD", .OD)
                    SetModelParam("CylinderLength", .length)
                    ' Wall thickness is half the difference of the diameters, so OD 100 and ID 98
                    ' give 1.
                    SetModelParam("CylinderTks", (.OD - .ID) / 2)

                End With
            Case eSHELLCYLINDERTYPE.SHELL_REDUCER1


                With ShellCylinder.Reducer1
                    SetModelParam("LargeOD", .KettleOD)
                    SetModelParam("SmallOD", .CylinderOD)
                    ' The reducer angle is held in degrees, converted to radians and written
                    ' straight to the user parameter, so 30 gives 0.5236. Because mUserParams is
                    ' untyped, this lookup is late-bound.
                    mUserParams("Angle").Value = .Angle * DataType.PI / 180
                End With

            Case eSHELLCYLINDERTYPE.SHELL_REDUCER2


                With ShellCylinder.Reducer2
                    SetModelParam("LargeOD", .KettleOD)
                    SetModelParam("SmallOD", .CylinderOD)
                    mUserParams("Angle").Value = .Angle * DataType.PI / 180
                End With


        End Select
        ' The holes are added before Update and SaveDoc, so whatever the hole creator adds to the
        ' document is included in the saved file.
        CreateNozzles(objdoc)

        objdoc.Update()

        CApp.SaveDoc(objdoc, Filename, False, False)

    End Sub
    Private Sub SetModelParam(ByRef ParaName As String, ByRef NewValue As Double)
        Dim ip As Inventor.ModelParameter

        ip = mParams.Item(ParaName)
        ip.Units = "cm"
        ip.Value = NewValue

    End Sub

    Private Sub CreateNozzles(ByRef oDoc As Inventor.PartDocument)
        Dim iHoleOnCyl As IInventor
        Dim param As ParameterForCreate

        Dim NozzNum As Short
        iHoleOnCyl = GetHoleOnCylinder()
        ' At most ten slots are read, and the first slot holding zero or less ends the scan, so
        ' nozzle numbers must be packed from slot 0. A reducer's freshly allocated array holds
        ' only zeros, so its scan stops at once.
        For i As Short = 0 To 9
            NozzNum = mCylinder.NozzNum(i)
            If NozzNum <= 0 Then Exit For
            ' NozzNum is a 1-based index into gExchanger.Nozzles, so 3 reads Nozzles(2).
            With gExchanger.Nozzles(NozzNum - 1)
                param = New ParameterForCreate
                param.InvPartDocument = oDoc
                param.Eccen = .Eccentricity
                param.Orienti = .Orient
                param.HoleDia = .ID
                param.Posi = .PosiOnCyl
                param.CylinderOD = .CylinderOD
                param.Rotation = .Posi.Rotation
                iHoleOnCyl.Create(param)

            End With
        Next


    End Sub


End Class
