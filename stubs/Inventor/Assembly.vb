' Plain stand-in for the CAD program's API (namespace Inventor): what an assembly holds. Each
' occurrence keeps the file it places and a copy of its placement matrix; the file is not opened.

Public Class AssemblyComponentDefinition
    Public ReadOnly Property Occurrences As New ComponentOccurrences
End Class

''' <summary>
''' What an occurrence places: the part or assembly file.
''' </summary>
Public Class ComponentDefinition
    Friend FileName As String
End Class

Public Class ComponentOccurrence
    Public ReadOnly Property Definition As ComponentDefinition
    Friend ReadOnly Transformation As Matrix

    Friend Sub New(ByVal Definition As ComponentDefinition, ByVal Position As Matrix)
        Me.Definition = Definition
        Transformation = Position.Copy()
    End Sub
End Class

Public Class ComponentOccurrences
    Friend ReadOnly Items As New List(Of ComponentOccurrence)

    Public Function Add(ByVal FullDocumentName As String, ByVal Position As Matrix) As ComponentOccurrence
        Return AddByComponentDefinition(New ComponentDefinition With {.FileName = FullDocumentName}, Position)
    End Function

    ''' <summary>
    ''' Places the same file again, as another occurrence does.
    ''' </summary>
    Public Function AddByComponentDefinition(ByVal ComponentDefinition As ComponentDefinition, ByVal Position As Matrix) As ComponentOccurrence
        Dim oOcc As New ComponentOccurrence(ComponentDefinition, Position)
        Items.Add(oOcc)
        Return oOcc
    End Function
End Class
