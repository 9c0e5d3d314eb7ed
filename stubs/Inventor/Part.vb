' Plain stand-in for the CAD program's API (namespace Inventor): what a part holds. Parameters come
' into being when their name is first used, and sketches, work planes, work points and features are
' kept in order; no solid is computed.

Public Enum PartFeatureExtentDirectionEnum
    kPositiveExtentDirection = 1
    kNegativeExtentDirection = 2
    kSymmetricExtentDirection = 3
End Enum

Public Enum PartFeatureOperationEnum
    kJoinOperation = 1
    kCutOperation = 2
End Enum

Public Enum SplineFitMethodEnum
    kSweetSplineFit = 1
End Enum

Public Class PartComponentDefinition
    Public ReadOnly Property Parameters As New Parameters
    Public ReadOnly Property WorkPlanes As New WorkPlanes
    Public ReadOnly Property WorkPoints As New WorkPoints
    Public ReadOnly Property Sketches As New PlanarSketches
    Public ReadOnly Property Features As New PartFeatures

    Friend Sub Describe(ByVal lines As List(Of String))
        For Each p As Parameter In Parameters.ModelParameters.Items
            lines.Add("model parameter " & p.Describe())
        Next
        For Each p As Parameter In Parameters.UserParameters.Items
            lines.Add("user parameter " & p.Describe())
        Next
        For Each f As PartFeature In Features.Items
            lines.Add("feature " & f.Name & " " & f.Description)
        Next
    End Sub
End Class

Public Class Parameters
    Public ReadOnly Property ModelParameters As New ModelParameters
    Public ReadOnly Property UserParameters As New UserParameters
End Class

Public MustInherit Class Parameter
    Friend Name As String
    Public Property Units As String = "cm"
    Public Property Value As Double

    Friend Function Describe() As String
        Return Name & " = " & Value.ToString(Globalization.CultureInfo.InvariantCulture) & " " & Units
    End Function
End Class

Public Class ModelParameter
    Inherits Parameter
End Class

Public Class UserParameter
    Inherits Parameter
End Class

''' <summary>
''' Parameters by name; one comes into being the first time its name is used.
''' </summary>
Public MustInherit Class ParameterList(Of T As {Parameter, New})
    Friend ReadOnly Items As New List(Of Parameter)

    Default Public ReadOnly Property Item(ByVal Name As String) As T
        Get
            For Each p As Parameter In Items
                If p.Name = Name Then Return p
            Next
            ' An unknown name makes a new parameter with value 0 in this stub, where Inventor's
            ' parameter lists raise an error for a name they do not hold.
            Dim added As New T With {.Name = Name}
            Items.Add(added)
            Return added
        End Get
    End Property
End Class

Public Class ModelParameters
    Inherits ParameterList(Of ModelParameter)
End Class

Public Class UserParameters
    Inherits ParameterList(Of UserParameter)
End Class

''' <summary>
''' A plane through Origin spanned by XAxis and YAxis.
''' </summary>
Public Class WorkPlane
    Public Property Visible As Boolean = True
    Friend Origin As Point
    Friend XAxis As UnitVector
    Friend YAxis As UnitVector
End Class

''' <summary>
''' The work planes of a part, numbered from 1. A new part has the origin planes YZ (1), XZ (2) and
''' XY (3).
''' </summary>
Public Class WorkPlanes
    Private ReadOnly mTG As New TransientGeometry
    Private ReadOnly mItems As New List(Of WorkPlane)

    Public Sub New()
        AddFixed(mTG.CreatePoint(), mTG.CreateUnitVector(0, 1, 0), mTG.CreateUnitVector(0, 0, 1))
        AddFixed(mTG.CreatePoint(), mTG.CreateUnitVector(1, 0, 0), mTG.CreateUnitVector(0, 0, 1))
        AddFixed(mTG.CreatePoint(), mTG.CreateUnitVector(1, 0, 0), mTG.CreateUnitVector(0, 1, 0))
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As WorkPlane
        Get
            Return mItems(Index - 1)
        End Get
    End Property

    Public Function AddFixed(ByVal Origin As Point, ByVal XAxis As UnitVector, ByVal YAxis As UnitVector,
                             Optional ByVal Construction As Boolean = False) As WorkPlane
        ' Construction is ignored here, so every work plane is an ordinary one; in Inventor, True
        ' makes a construction work plane.
        Dim oPlane As New WorkPlane With {.Origin = Origin, .XAxis = XAxis, .YAxis = YAxis}
        mItems.Add(oPlane)
        Return oPlane
    End Function

    ''' <summary>
    ''' The plane through three work points: Origin at the first, axes towards the other two.
    ''' </summary>
    Public Function AddByThreePoints(ByVal Point1 As WorkPoint, ByVal Point2 As WorkPoint, ByVal Point3 As WorkPoint,
                                     Optional ByVal Construction As Boolean = False) As WorkPlane
        Dim p1 As Point = Point1.Point, p2 As Point = Point2.Point, p3 As Point = Point3.Point
        Return AddFixed(p1, mTG.CreateUnitVector(p2.X - p1.X, p2.Y - p1.Y, p2.Z - p1.Z),
                        mTG.CreateUnitVector(p3.X - p1.X, p3.Y - p1.Y, p3.Z - p1.Z))
    End Function

    ''' <summary>
    ''' A plane parallel to Plane, moved Offset along its normal.
    ''' </summary>
    Public Function AddByPlaneAndOffset(ByVal Plane As WorkPlane, ByVal Offset As Double,
                                        Optional ByVal Construction As Boolean = False) As WorkPlane
        Dim u As UnitVector = Plane.XAxis, v As UnitVector = Plane.YAxis
        Dim n As UnitVector = mTG.CreateUnitVector(u.Y * v.Z - u.Z * v.Y, u.Z * v.X - u.X * v.Z, u.X * v.Y - u.Y * v.X)
        Dim o As Point = mTG.CreatePoint(Plane.Origin.X + Offset * n.X, Plane.Origin.Y + Offset * n.Y, Plane.Origin.Z + Offset * n.Z)
        Return AddFixed(o, u, v)
    End Function
End Class

Public Class WorkPoint
    Public Property Visible As Boolean = True
    Friend Point As Point
End Class

Public Class WorkPoints
    Friend ReadOnly Items As New List(Of WorkPoint)

    Public Function AddFixed(ByVal Point As Point, Optional ByVal Construction As Boolean = False) As WorkPoint
        Dim oPoint As New WorkPoint With {.Point = Point}
        Items.Add(oPoint)
        Return oPoint
    End Function
End Class

Public Class PlanarSketches
    Friend ReadOnly Items As New List(Of PlanarSketch)

    ''' <summary>
    ''' A new empty sketch on a work plane.
    ''' </summary>
    Public Function Add(ByVal PlanarEntity As WorkPlane, Optional ByVal UseFaceEdges As Boolean = False) As PlanarSketch
        Dim oSketch As New PlanarSketch With {.Name = "Sketch" & (Items.Count + 1), .Plane = PlanarEntity}
        Items.Add(oSketch)
        Return oSketch
    End Function
End Class

Public Class PlanarSketch
    Public Property Name As String
    Friend Plane As WorkPlane
    Public ReadOnly Property SketchCircles As New SketchCircles
    Public ReadOnly Property SketchLines As New SketchLines
    Public ReadOnly Property SketchArcs As New SketchArcs
    Public ReadOnly Property SketchSplines As New SketchSplines
    Public ReadOnly Property GeometricConstraints As New GeometricConstraints
    Public ReadOnly Property Profiles As Profiles

    Public Sub New()
        Profiles = New Profiles(Me)
    End Sub

    Friend Function Describe() As String
        Return String.Format("sketch {0}: {1} circles, {2} lines, {3} arcs, {4} splines", Name, SketchCircles.Items.Count,
                             SketchLines.Items.Count, SketchArcs.Items.Count, SketchSplines.Items.Count)
    End Function
End Class

''' <summary>
''' A point of a sketch. Lines and arcs that are given one share it.
''' </summary>
Public Class SketchPoint
    Friend Geometry As Point2d

    ''' <summary>
    ''' The sketch point itself, or a new one at a Point2d.
    ''' </summary>
    Friend Shared Function [Of](ByVal Point As Object) As SketchPoint
        If TypeOf Point Is SketchPoint Then Return Point
        Return New SketchPoint With {.Geometry = Point}
    End Function
End Class

Public Class SketchCircle
    Friend Center As SketchPoint
    Friend Radius As Double
End Class

Public Class SketchCircles
    Friend ReadOnly Items As New List(Of SketchCircle)

    Public Function AddByCenterRadius(ByVal CenterPoint As Object, ByVal Radius As Double) As SketchCircle
        Dim oCircle As New SketchCircle With {.Center = SketchPoint.Of(CenterPoint), .Radius = Radius}
        Items.Add(oCircle)
        Return oCircle
    End Function
End Class

Public Class SketchLine
    Public Property StartSketchPoint As SketchPoint
    Public Property EndSketchPoint As SketchPoint
End Class

Public Class SketchLines
    Friend ReadOnly Items As New List(Of SketchLine)

    Public Function AddByTwoPoints(ByVal StartPoint As Object, ByVal EndPoint As Object) As SketchLine
        Dim oLine As New SketchLine With {.StartSketchPoint = SketchPoint.Of(StartPoint), .EndSketchPoint = SketchPoint.Of(EndPoint)}
        Items.Add(oLine)
        Return oLine
    End Function
End Class

Public Class SketchArc
    Friend Center As SketchPoint
    Public Property StartSketchPoint As SketchPoint
    Public Property EndSketchPoint As SketchPoint
End Class

Public Class SketchArcs
    Friend ReadOnly Items As New List(Of SketchArc)

    ''' <summary>
    ''' An arc about CenterPoint from StartPoint to EndPoint, counterclockwise unless told otherwise.
    ''' A clockwise arc is kept with its ends swapped.
    ''' </summary>
    Public Function AddByCenterStartEndPoint(ByVal CenterPoint As Object, ByVal StartPoint As Object, ByVal EndPoint As Object,
                                             Optional ByVal CounterClockwise As Boolean = True) As SketchArc
        Dim oArc As New SketchArc With {.Center = SketchPoint.Of(CenterPoint)}
        If CounterClockwise Then
            oArc.StartSketchPoint = SketchPoint.Of(StartPoint) : oArc.EndSketchPoint = SketchPoint.Of(EndPoint)
        Else
            oArc.StartSketchPoint = SketchPoint.Of(EndPoint) : oArc.EndSketchPoint = SketchPoint.Of(StartPoint)
        End If
        Items.Add(oArc)
        Return oArc
    End Function
End Class

Public Class SketchSpline
    Friend FitPoints As List(Of Object)
End Class

Public Class SketchSplines
    Friend ReadOnly Items As New List(Of SketchSpline)

    Public Function Add(ByVal FitPoints As ObjectCollection, Optional ByVal FitMethod As SplineFitMethodEnum = SplineFitMethodEnum.kSweetSplineFit) As SketchSpline
        Dim oSpline As New SketchSpline With {.FitPoints = New List(Of Object)(FitPoints.Items)}
        Items.Add(oSpline)
        Return oSpline
    End Function
End Class

Public Class GeometricConstraints
    Friend ReadOnly Coincident As New List(Of Object())

    Public Sub AddCoincident(ByVal EntityOne As Object, ByVal EntityTwo As Object)
        ' Only the pair is recorded here; Inventor solves the sketch and moves the geometry to
        ' meet, while this stub moves or merges no point.
        Coincident.Add({EntityOne, EntityTwo})
    End Sub
End Class

''' <summary>
''' The closed curves of a sketch, taken whole.
''' </summary>
Public Class Profile
    Friend Sketch As PlanarSketch
End Class

Public Class Profiles
    Private ReadOnly mSketch As PlanarSketch

    Friend Sub New(ByVal Sketch As PlanarSketch)
        mSketch = Sketch
    End Sub

    Public Function AddForSolid(Optional ByVal Combine As Boolean = True, Optional ByVal Curves As Object = Nothing,
                                Optional ByVal Reserved As Object = Nothing) As Profile
        ' The whole sketch becomes the profile, even with no closed curve, and Combine and Curves
        ' are ignored; Inventor builds the profile from the sketch's closed loops and fails when
        ' there are none.
        Return New Profile With {.Sketch = mSketch}
    End Function
End Class

Public MustInherit Class PartFeature
    Public Property Name As String
    Friend Description As String
End Class

Public Class ExtrudeFeature
    Inherits PartFeature
End Class

Public Class RevolveFeature
    Inherits PartFeature
End Class

Public Class PartFeatures
    Friend ReadOnly Items As New List(Of PartFeature)
    Public ReadOnly Property ExtrudeFeatures As ExtrudeFeatures
    Public ReadOnly Property RevolveFeatures As RevolveFeatures

    Public Sub New()
        ExtrudeFeatures = New ExtrudeFeatures With {.All = Items}
        RevolveFeatures = New RevolveFeatures With {.All = Items}
    End Sub
End Class

''' <summary>
''' One kind of feature; all kinds are kept in the part's one list, in the order they are made.
''' </summary>
Public MustInherit Class FeatureList
    Friend All As List(Of PartFeature)

    Protected Function Keep(Of T As PartFeature)(ByVal Feature As T, ByVal NamePrefix As String, ByVal Description As String) As T
        ' One count runs over all feature kinds here, so an extrusion made after a revolution is
        ' Extrusion2; Inventor numbers each kind on its own.
        Feature.Name = NamePrefix & (All.Count + 1)
        Feature.Description = Description
        All.Add(Feature)
        Return Feature
    End Function
End Class

Public Class ExtrudeFeatures
    Inherits FeatureList

    Public Function AddByDistanceExtent(ByVal Profile As Profile, ByVal Distance As Object,
                                        ByVal ExtentDirection As PartFeatureExtentDirectionEnum,
                                        ByVal Operation As PartFeatureOperationEnum,
                                        Optional ByVal TaperAngle As Object = Nothing) As ExtrudeFeature
        ' Only this text is kept; no solid is made from Distance, and TaperAngle is ignored.
        Return Keep(New ExtrudeFeature, "Extrusion",
                    String.Format(Globalization.CultureInfo.InvariantCulture, "extrude {0} {1} {2} of {3}",
                                  Operation, ExtentDirection, Distance, Profile.Sketch.Describe()))
    End Function
End Class

Public Class RevolveFeatures
    Inherits FeatureList

    Public Function AddFull(ByVal Profile As Profile, ByVal AxisEntity As Object, ByVal Operation As PartFeatureOperationEnum) As RevolveFeature
        ' AxisEntity is ignored here, so any axis gives the same feature; Inventor revolves the
        ' profile about that axis.
        Return Keep(New RevolveFeature, "Revolution", String.Format("revolve {0} full turn of {1}", Operation, Profile.Sketch.Describe()))
    End Function
End Class
