''' <summary>
''' Builds one saddle support part. Create takes a tagSADDLE and a 1-based ID, asks CApp for a
''' saddle template document, writes the saddle's dimensions into that document's named model
''' parameters, then updates the document and saves it under the given file name. Create fills the
''' cached parameter collections in mParams and uParams before any SetModelParam or SetUserParam
''' call, and both helpers find their parameter by name in those collections.
''' </summary>
Public Class CSaddle2
    Implements IInventor

    Private mSaddle As tagSADDLE
    Private mParams As Inventor.ModelParameters
    Private uParams As Inventor.UserParameters
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim CApp As CApplication = param.CApp
        Dim obj As Object = param.Obj
        Dim Saddle As tagSADDLE
        Dim Filename As String
        Dim ID As Short

        If obj Is Nothing Then
            Saddle = New tagSADDLE
        Else
            Saddle = obj
        End If
        Filename = param.FileName
        ID = param.ID

        ' A base width of zero or less means there is no saddle to build, so nothing is opened,
        ' changed or saved.
        If Saddle.wBase <= 0 Then
            Return
        End If
        mSaddle = Saddle

        Dim objdoc As Inventor.PartDocument

        objdoc = CApp.CreateSaddle(mSaddle)
        mParams = objdoc.ComponentDefinition.Parameters.ModelParameters


        uParams = objdoc.ComponentDefinition.Parameters.UserParameters

        Dim rotation As Double
        With mSaddle
            If mSaddle.Type = 1 Then
                ' Reduces the location angle of saddle ID below 360 and converts it from degrees
                ' to radians; angleLoc is 0-based, so ID 1 reads index 0. For example, 450 gives
                ' 90 and then 1.5708, while VB Mod keeps the sign, so -90 stays -90.
                rotation = (.angleLoc(ID - 1) Mod 360) / 180 * DataType.PI
                SetModelParam("SupportAngle", rotation, "deg")
                SetModelParam("SupportProjection", .xShellCenterToBase, "cm")
                SetModelParam("BasePltWidth2", .wBase / 2, "cm")
                SetModelParam("BasePltTks", .tksBase, "cm")
                SetModelParam("BackPltTks", .tksBase, "cm")
                SetModelParam("GussetTks", .tksGusset, "cm")
                SetModelParam("GussetDepth", .depthGusset, "cm")

                SetModelParam("BasePltDepth", .depthBase, "cm")
                SetModelParam("HoleDia", .dHole, "cm")
                SetModelParam("HoleToEdge", .xHoleToEdge, "cm")
                ' The hole distance from the side is half the width left outside the hole spacing,
                ' so wBase 30 and xHoleToHole 20 give 5.
                SetModelParam("HoleToSide", (.wBase - .xHoleToHole) / 2, "cm")
                SetModelParam("CylinderOD", .odShell, "cm")
                ' In this branch the wear plate parameters are set only when a wear plate depth is
                ' given. Lng2 reaches the middle of the overhang past the base, so depthBase 20
                ' and depthWear 30 give Lng2 25 and Lng1 5.
                If .depthWear > 0 Then
                    SetModelParam("WearPltOD", .odShell + 2 * .tksWear, "cm")
                    SetModelParam("WearPltAngle", .angleWear, "deg")
                    SetModelParam("WearPltLng2", .depthBase + (.depthWear - .depthBase) / 2, "cm")
                    SetModelParam("WearPltLng1", (.depthWear - .depthBase) / 2, "cm")
                End If
            Else
                rotation = (.angleLoc(ID - 1) Mod 360) / 180 * DataType.PI
                SetModelParam("SupportAngle", rotation, "deg")
                SetModelParam("SupportProjection", .xShellCenterToBase, "cm")
                SetModelParam("BasePltWidth2", .wBase / 2, "cm")
                SetModelParam("BasePltTks", .tksBase, "cm")

                SetModelParam("GussetToSide", .tksBase, "cm")
                SetModelParam("GussetTks", .tksGusset, "cm")
                SetModelParam("GussetToEdge", .tksBase, "cm")
                SetModelParam("GussetHeight", .depthGusset, "cm")
                SetModelParam("HoleDia", .dHole, "cm")
                SetModelParam("HoleToEdge", .xHoleToEdge, "cm")
                SetModelParam("GussetHeight2", 0, "cm")
                ' The gusset cut is three quarters of the gap between the shell surface and the
                ' base, so xShellCenterToBase 60 and odShell 80 give (60 - 40) * 0.75 = 15.
                SetModelParam("GussetCutLength", (.xShellCenterToBase - .odShell / 2) * 0.75, "cm")
                SetModelParam("CylinderOD", .odShell, "cm")
                If .tksWear > 0 Then
                    SetModelParam("WearPltOD", .odShell + 2 * .tksWear, "cm")
                    SetModelParam("WearPltAngle", .angleWear, "deg")
                    SetModelParam("WearPltLng1", .depthWear + (.depthWear - .depthGusset) / 2, "cm")
                    SetModelParam("WearPltLng2", (.depthWear - .depthGusset) / 2, "cm")
                End If
            End If
        End With

        objdoc.Update()

        CApp.SaveDoc(objdoc, Filename, False, False)

    End Sub
    Private Sub SetModelParam(ByRef ParaName As String, ByRef NewValue As Double, ByRef Units As String)
        Dim ip As Inventor.ModelParameter

        ip = mParams.Item(ParaName)
        ip.Units = Units
        ip.Value = NewValue

    End Sub
    Private Sub SetUserParam(ByRef ParaName As String, ByRef NewValue As Double, ByRef Units As String)
        Dim ip As Inventor.UserParameter

        ip = uParams.Item(ParaName)
        ip.Units = Units
        ip.Value = NewValue

    End Sub

End Class
