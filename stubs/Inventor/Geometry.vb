' Plain stand-in for the CAD program's API (namespace Inventor): points, vectors, matrices and
' object collections, made by TransientGeometry and TransientObjects. Lengths are plain numbers.

Public Class TransientGeometry
    Public Function CreatePoint2d(Optional ByVal XCoord As Double = 0, Optional ByVal YCoord As Double = 0) As Point2d
        Return New Point2d With {.X = XCoord, .Y = YCoord}
    End Function

    Public Function CreatePoint(Optional ByVal XCoord As Double = 0, Optional ByVal YCoord As Double = 0,
                                Optional ByVal ZCoord As Double = 0) As Point
        Return New Point With {.X = XCoord, .Y = YCoord, .Z = ZCoord}
    End Function

    Public Function CreateVector(Optional ByVal XCoord As Double = 0, Optional ByVal YCoord As Double = 0,
                                 Optional ByVal ZCoord As Double = 0) As Vector
        Return New Vector With {.X = XCoord, .Y = YCoord, .Z = ZCoord}
    End Function

    ''' <summary>
    ''' A vector of length 1 along the given direction.
    ''' </summary>
    Public Function CreateUnitVector(Optional ByVal XCoord As Double = 1, Optional ByVal YCoord As Double = 0,
                                     Optional ByVal ZCoord As Double = 0) As UnitVector
        Dim len As Double = Math.Sqrt(XCoord * XCoord + YCoord * YCoord + ZCoord * ZCoord)
        Return New UnitVector With {.X = XCoord / len, .Y = YCoord / len, .Z = ZCoord / len}
    End Function

    ''' <summary>
    ''' The identity matrix.
    ''' </summary>
    Public Function CreateMatrix() As Matrix
        Return New Matrix
    End Function
End Class

Public Class Point2d
    Friend X, Y As Double
End Class

Public Class Point
    Friend X, Y, Z As Double
End Class

Public Class Vector
    Friend X, Y, Z As Double
End Class

Public Class UnitVector
    Friend X, Y, Z As Double
End Class

''' <summary>
''' A 4 x 4 placement: a rotation in the upper 3 x 3 cells and a translation in the last column.
''' </summary>
Public Class Matrix
    Friend ReadOnly Cell(3, 3) As Double

    Public Sub New()
        For i As Integer = 0 To 3
            Cell(i, i) = 1
        Next
    End Sub

    ''' <summary>
    ''' Sets the rotation by Angle radians about Axis through Center, and the translation that keeps
    ''' Center in place.
    ''' </summary>
    Public Sub SetToRotation(ByVal Angle As Double, ByVal Axis As Vector, ByVal Center As Point)
        Dim len As Double = Math.Sqrt(Axis.X * Axis.X + Axis.Y * Axis.Y + Axis.Z * Axis.Z)
        Dim u() As Double = {Axis.X / len, Axis.Y / len, Axis.Z / len}
        Dim c As Double = Math.Cos(Angle)
        Dim s As Double = Math.Sin(Angle)
        Dim p() As Double = {Center.X, Center.Y, Center.Z}
        For r As Integer = 0 To 2
            For k As Integer = 0 To 2
                Cell(r, k) = (1 - c) * u(r) * u(k)
            Next
            Cell(r, r) += c
        Next
        Cell(0, 1) -= s * u(2) : Cell(1, 0) += s * u(2)
        Cell(0, 2) += s * u(1) : Cell(2, 0) -= s * u(1)
        Cell(1, 2) -= s * u(0) : Cell(2, 1) += s * u(0)
        For r As Integer = 0 To 2
            Cell(r, 3) = p(r) - (Cell(r, 0) * p(0) + Cell(r, 1) * p(1) + Cell(r, 2) * p(2))
        Next
    End Sub

    ''' <summary>
    ''' Sets the translation, keeping the rotation unless ResetRotation is True.
    ''' </summary>
    Public Sub SetTranslation(ByVal Translation As Vector, Optional ByVal ResetRotation As Boolean = False)
        If ResetRotation Then
            For r As Integer = 0 To 2
                For k As Integer = 0 To 2
                    Cell(r, k) = If(r = k, 1, 0)
                Next
            Next
        End If
        Cell(0, 3) = Translation.X
        Cell(1, 3) = Translation.Y
        Cell(2, 3) = Translation.Z
    End Sub

    Friend Function Copy() As Matrix
        Dim m As New Matrix
        Array.Copy(Cell, m.Cell, Cell.Length)
        Return m
    End Function

    Friend Function Describe() As String
        Dim rows As New List(Of String)
        For r As Integer = 0 To 2
            rows.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.####} {1:0.####} {2:0.####} {3:0.####}",
                                   Cell(r, 0), Cell(r, 1), Cell(r, 2), Cell(r, 3)))
        Next
        Return "[" & String.Join("; ", rows) & "]"
    End Function
End Class

Public Class TransientObjects
    Public Function CreateObjectCollection() As ObjectCollection
        Return New ObjectCollection
    End Function
End Class

Public Class ObjectCollection
    Friend ReadOnly Items As New List(Of Object)

    Public Sub Add(ByVal Item As Object)
        Items.Add(Item)
    End Sub
End Class
