' Builds an expansion-joint part: Create takes the joint data from param.Obj, has CApplication
' create the part document, writes the joint's dimensions into that document's named parameters,
' then regenerates and saves it to param.FileName. Which parameters are written depends on the
' joint type. mParams and mUserParams are taken from each new document, and SetModelParam writes
' through them. ParameterForCreate is the bag of inputs that creators like this one receive.
Imports System.IO
Imports EvreRix.ParameterForCreate

Imports Inventor
Friend Class CExpj
    Implements IInventor
    Dim mCylinder As tagCYLINDER
    ''' <summary>
    ''' Replaced on every Create call with the collections of the document just created, so they
    ''' always refer to the latest joint.
    ''' </summary>
    Dim mParams As Inventor.ModelParameters
    Dim mUserParams As Object
#Region " Create Expansion Joint Assembly"
    ' create 3D Expansion Joint
    Public Sub Create(ByRef param As ParameterForCreate) Implements IInventor.Create
        Dim document As Inventor.PartDocument
        Dim cApp As CApplication = param.CApp
        Dim Joint As tagEXPJ = param.Obj
        Dim filespec As String = param.FileName

        document = cApp.CreateExpj(Joint)
        mParams = document.ComponentDefinition.Parameters.ModelParameters
        mUserParams = document.ComponentDefinition.Parameters.UserParameters

        ' Flanged-and-flued joints set seven values, including OuterR and BotLength. Bellows set
        ' only three and use Radius as "R". Every other type sets five.
        Select Case Joint.Type
            Case eEXPJTYPE.FLANGE_FLUED
                SetModelParam(mParams, "ShellOD", Joint.ShellOD)
                SetModelParam(mParams, "OD", Joint.OD)
                SetModelParam(mParams, "OuterR", Joint.OuterR)
                SetModelParam(mParams, "TopLength", Joint.TopLength)
                SetModelParam(mParams, "BotLength", Joint.BotLength)
                SetModelParam(mParams, "Tks", Joint.tks)
                ' InnerR is written to the user parameters, not the model parameters.
                SetModelParam(mUserParams, "InnerR", Joint.InnerR)
            Case eEXPJTYPE.BELLOWTYPE
                SetModelParam(mParams, "ShellOD", Joint.ShellOD)
                SetModelParam(mParams, "R", Joint.Radius)
                SetModelParam(mParams, "Tks", Joint.tks)
            Case Else
                SetModelParam(mParams, "ShellOD", Joint.ShellOD)
                SetModelParam(mParams, "OD", Joint.OD)
                SetModelParam(mParams, "TopLength", Joint.TopLength)
                SetModelParam(mParams, "Tks", Joint.tks)
                SetModelParam(mUserParams, "InnerR", Joint.InnerR)
        End Select
        ' Update regenerates the geometry from the new values before the save, so the saved file
        ' reflects them.
        document.Update()
        cApp.SaveDoc(document, filespec, False, False)
    End Sub
#End Region
    ''' <summary>
    ''' Params is late-bound Object, so the same name-indexed write serves both the model and user
    ''' parameter collections.
    ''' </summary>
    Private Sub SetModelParam(ByRef Params As Object, ByRef ParaName As String, ByRef NewValue As Double)
        Params(ParaName).Value = NewValue
    End Sub
End Class
''' <summary>
''' Carries a creator's inputs. This class's Create reads only CApp, Obj and FileName.
''' </summary>
Public Class ParameterForCreate
    Property CApp As CApplication
    Property Obj As Object
    Property Node As CTreeNode
    Property FileName As String
    Property E_SHELLCYLINDERTYPE As eSHELLCYLINDERTYPE
    Property E_FLANGECREATION As eFLANGECREATION
    Property E_NOZZLECREATION As eNOZZLECREATION
    Property InvPartDocument As Inventor.PartDocument
    Property Eccen As Double
    Property Orienti As Double
    Property HoleDia As Double
    Property Posi As Double
    Property CoverDepth As Double
    Property Rotation As Double
    Property ID As Short
    Property CylinderOD As Double
    Property Location As String
    Property IsCreateTubeHoles As Boolean?
    Property XOff As Double
    Property YOff As Double
End Class
