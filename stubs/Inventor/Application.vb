' Plain stand-in for the CAD program's API (namespace Inventor), written from how EvreRix calls it.
' There is no geometry: documents keep their template, parameters, sketches, features and
' occurrences, and SaveAs writes them to a short text file.
Imports System.Runtime.InteropServices

Public Enum DocumentTypeEnum
    kPartDocumentObject = 1
    kAssemblyDocumentObject = 2
End Enum

Public Enum SystemOfMeasureEnum
    kDefaultSystemOfMeasure = 1
End Enum

Public Enum DraftingStandardEnum
    kDefault_DraftingStandard = 1
End Enum

Public Enum UnitsTypeEnum
    kMillimeterLengthUnits = 1
    kInchLengthUnits = 2
End Enum

Public Enum ViewOrientationTypeEnum
    kIsoTopRightViewOrientation = 1
End Enum

''' <summary>
''' The CAD program. Registered for COM on Windows (regasm /codebase), LaunchInventor reaches it by
''' its ProgId.
''' </summary>
<ComVisible(True), ProgId("Inventor.Application")>
Public Class Application
    Public Property Visible As Boolean = True
    Public ReadOnly Property Documents As Documents
    Public ReadOnly Property TransientGeometry As New TransientGeometry
    Public ReadOnly Property TransientObjects As New TransientObjects

    Public Sub New()
        Documents = New Documents(Me)
    End Sub

    ''' <summary>
    ''' The default template of a document type.
    ''' </summary>
    Public Function GetTemplateFile(ByVal DocumentType As DocumentTypeEnum, ByVal SystemOfMeasure As SystemOfMeasureEnum,
                                    ByVal DraftingStandard As DraftingStandardEnum) As String
        If DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then Return "Standard.iam"
        Return "Standard.ipt"
    End Function

    ''' <summary>
    ''' Ends the program: every open document is closed unsaved.
    ''' </summary>
    Public Sub Quit()
        For Each oDoc As Document In Documents.Open.ToArray()
            oDoc.Close(True)
        Next
    End Sub
End Class

Public Class Documents
    Private ReadOnly mApp As Application
    Friend ReadOnly Open As New List(Of Document)

    Friend Sub New(ByVal App As Application)
        mApp = App
    End Sub

    ''' <summary>
    ''' Makes a new part or assembly document from a template. The template file itself is not read.
    ''' </summary>
    Public Function Add(ByVal DocumentType As DocumentTypeEnum, ByVal TemplateFileName As String,
                        Optional ByVal CreateVisible As Boolean = True) As Document
        Dim oDoc As Document
        If DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            oDoc = New AssemblyDocument(mApp, TemplateFileName, CreateVisible)
        Else
            oDoc = New PartDocument(mApp, TemplateFileName, CreateVisible)
        End If
        Open.Add(oDoc)
        Return oDoc
    End Function

End Class

Public MustInherit Class Document
    Public ReadOnly Property Parent As Application
    Public ReadOnly Property TemplateFileName As String
    Public ReadOnly Property UnitsOfMeasure As New UnitsOfMeasure
    Public ReadOnly Property Views As New Views
    Public ReadOnly Property FileSaveCounter As Integer

    Friend Sub New(ByVal App As Application, ByVal Template As String, ByVal Visible As Boolean)
        Parent = App
        TemplateFileName = Template
        ' Only a visible document has a window to show it in.
        If Visible Then Views.Items.Add(New View)
    End Sub

    ''' <summary>
    ''' There is no geometry to rebuild, so this does nothing.
    ''' </summary>
    Public Sub Update()
    End Sub

    ''' <summary>
    ''' Writes the document's template, units, parameters, features and occurrences, one to a line.
    ''' A copy leaves the document's save count as it is.
    ''' </summary>
    Public Sub SaveAs(ByVal FileName As String, ByVal SaveCopyAs As Boolean)
        Dim lines As New List(Of String) From {
            Me.GetType().Name & " from " & TemplateFileName,
            "length units " & UnitsOfMeasure.LengthUnits.ToString()}
        Describe(lines)
        System.IO.File.WriteAllLines(FileName, lines)
        If Not SaveCopyAs Then _FileSaveCounter += 1
    End Sub

    ''' <summary>
    ''' Ends the document; nothing is saved here.
    ''' </summary>
    Public Sub Close(Optional ByVal SkipSave As Boolean = False)
        Parent.Documents.Open.Remove(Me)
    End Sub

    Friend MustOverride Sub Describe(ByVal lines As List(Of String))
End Class

Public Class PartDocument
    Inherits Document
    Public ReadOnly Property ComponentDefinition As New PartComponentDefinition

    Friend Sub New(ByVal App As Application, ByVal Template As String, ByVal Visible As Boolean)
        MyBase.New(App, Template, Visible)
    End Sub

    Friend Overrides Sub Describe(ByVal lines As List(Of String))
        ComponentDefinition.Describe(lines)
    End Sub
End Class

Public Class AssemblyDocument
    Inherits Document
    Public ReadOnly Property ComponentDefinition As New AssemblyComponentDefinition

    Friend Sub New(ByVal App As Application, ByVal Template As String, ByVal Visible As Boolean)
        MyBase.New(App, Template, Visible)
    End Sub

    Friend Overrides Sub Describe(ByVal lines As List(Of String))
        For Each oOcc As ComponentOccurrence In ComponentDefinition.Occurrences.Items
            lines.Add("occurrence " & oOcc.Definition.FileName & " at " & oOcc.Transformation.Describe())
        Next
    End Sub
End Class

Public Class UnitsOfMeasure
    Public Property LengthUnits As UnitsTypeEnum = UnitsTypeEnum.kMillimeterLengthUnits
End Class

Public Class Views
    Friend ReadOnly Items As New List(Of View)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Views are numbered from 1.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As View
        Get
            Return Items(Index - 1)
        End Get
    End Property
End Class

Public Class View
    Public ReadOnly Property Camera As New Camera
End Class

Public Class Camera
    Public Property ViewOrientationType As ViewOrientationTypeEnum

    ' Nothing is drawn, so there is nothing to apply.
    Public Sub Apply()
    End Sub
End Class
