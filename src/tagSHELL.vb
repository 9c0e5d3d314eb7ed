''' <summary>
''' Value-type data model of a shell-and-tube heat exchanger, nested from tagExchanger down through
''' heads, shell, tube sheets, tubes, baffles, tie rods, saddles and nozzles. The structures hold
''' only data. Their Initialize methods allocate the arrays and lists, which are otherwise Nothing,
''' because VBFixedArray allocates nothing at declaration. tagExchanger.Initialize cascades into the
''' Initialize methods of its nested parts. Assigning one of these structures copies its scalar
''' fields, but the arrays and lists inside stay shared between the copies.
''' </summary>
Public Structure tagSHELLCYLINDER
    Public Posi As tagASSEMBLY_POSITION
    Public length As Double
    Public Cylinder1 As tagCYLINDER
    Public Reducer1 As tagKETTLEREDUCER
    Public Kettle As tagCYLINDER
    Public Belt As tagBELT
    Public Expj As tagEXPJ
    Public Reducer2 As tagKETTLEREDUCER
    Public Cylinder2 As tagCYLINDER
    ''' <summary>
    ''' tagSHELL.Initialize calls this, so an exchanger initialized from the top also reaches these
    ''' members.
    ''' </summary>
    Public Sub Initialize()
        Cylinder1.Initialize()
        Kettle.Initialize()
        Belt.Initialize()
        Expj.Initialize()
        Cylinder2.Initialize()
    End Sub
End Structure
Public Structure tagHEADCOVER
    Public Posi As tagASSEMBLY_POSITION
    Public Type As eHEADCOVERTYPE
    Public MatID As Integer
    Public tks As Double
    Public CylinderLength As Double
    Public OD As Double
    Public DishR As Double
    Public KnuckleR As Double
    Public ConeSmallOD As Double
    Public ConicalAngle As Double
    Public Bolts As tagBOLTS

    'Flange
    Public length As Double
    Public recessType As Double
    Public recessGaskOD As tagDISC                  'Width of big end of flange = recessGaskOD - recessGaskID
    Public recessGaskID As tagDISC

    'Nozzles for shell-cover closure
    <VBFixedArray(9)> Public NozzNum() As Short


    Public Sub Initialize()
        ' ReDim with upper bound 9 gives ten zeroed slots, indices 0 through 9. The same
        ' zero-based bound rule holds for every ReDim in this file.
        ReDim NozzNum(9)
    End Sub
End Structure
Public Structure tagHEAD
    Public Posi As tagASSEMBLY_POSITION
    Public BackFlange As tagBODYFLANGE
    Public TSFlange As tagBODYFLANGE
    Public Cylinder As tagCYLINDER
    Public CoverFlange As tagBODYFLANGE
    Public Cover As tagHEADCOVER
    Public Sub Initialize()
        Cylinder.Initialize()
        Cover.Initialize()
    End Sub
End Structure
Public Structure tagSADDLE
    Public Type As Double
    Public Dist As IList
    ''' <summary>
    ''' Holds four positions, indices 0 to 3, once Initialize has run; before that the array is
    ''' Nothing.
    ''' </summary>
    <VBFixedArray(3)> Public Posi() As tagASSEMBLY_POSITION
    Public MatID As Integer 'Material index
    Public tksBase As Double 'Base Plate thk ,mm
    Public wBase As Double
    Public depthBase As Double
    Public numGusset As Double
    Public tksWear As Double '// Wear plate thickness
    Public angleWear As Double 'Angle width, rad
    Public depthWear As Double
    Public tksGusset As Double '// Gusset plate thickness
    Public depthGusset As Double
    Public dHole As Double
    Public xHoleToEdge As Double
    Public xHoleToHole As Double
    Public odShell As Double
    Public xShellCenterToBase As Double
    Public angleLoc As IList

    Public Sub Initialize()
        ' The field is typed as the non-generic IList but backed by a List(Of Double). Adding a
        ' value that is not a Double through the interface therefore throws ArgumentException.
        ' angleLoc behaves the same way.
        Dist = New List(Of Double)()
        ReDim Posi(3)
        angleLoc = New List(Of Double)()
    End Sub

End Structure
Public Structure tagTIERODS
    Public MatID As Integer
    Public OD As Double
    Public num As Double
    Public Loc As IList
    Public Sub Initialize()
        ' Locations are stored as tagPOINT2D values; num is a separate field and is not derived
        ' from this list's count.
        Loc = New List(Of tagPOINT2D)()
    End Sub
End Structure
Public Structure tagTUBES
    Public Dist As Double
    Public MatID As Integer
    Public OD As Double
    Public ID As Double
    Public Pitch As Double
    Public Loc As IList
    Public NumPerRow As IList
    Public Rows As Short
    Public length As Double
    Public Passes As Integer  '// From Front Head, used to rotate head int
    Public TubeRowDir As Short  '// Used to identify row locations relative to imported veritical and horizontal rows
    ''' <summary>
    ''' NumPerRow holds Integer counts and Loc holds tagPOINT2D points, and both start empty.
    ''' </summary>
    Public Sub Initialize()
        NumPerRow = New List(Of Integer)
        Loc = New List(Of tagPOINT2D)

    End Sub
End Structure

Public Structure tagTUBESHEET
    Public Posi As tagASSEMBLY_POSITION
    Public Dist As Double
    'Fixed, floating, U type or packed
    Public Type As Short
    'for using with external lookup table 
    Public MatID As Integer
    'Tubesheet thickness
    Public tks As Double
    Public OD As Double
    'Recess
    <VBFixedArray(1)> Public recessType() As Double
    <VBFixedArray(1)> Public recessGaskOD() As tagDISC
    <VBFixedArray(1)> Public recessGaskID() As tagDISC

    'parameter only used for nozzle drilling
    Public TubeHoleOD As Double
    'parameters only fore tierod nozzle generation
    Public TieRodHoleOD As Double
    'Bolts fro backing ring type only
    Public Bolts As tagBOLTS

    Public Sub Initialize()
        ReDim recessType(1)
        ReDim recessGaskOD(1)
        ReDim recessGaskID(1)
    End Sub

End Structure
Public Structure tagBAFFLES
    Public MatID As Integer
    <VBFixedArray(3)> Public CutDist() As Double
    ''' <summary>
    ''' Initialize allocates 100 baffle records, indices 0 to 99, independently of the num field.
    ''' </summary>
    <VBFixedArray(99)> Public baffles() As tagBAFFLE
    Public Type As eBAFFLE_GENERIC_TYPE
    Public Orient As eBAFFLE_ORIENT
    Public OD As Double 'od
    Public num As Short 'number
    Public tks As Double 'thicknesss

    'parameters only for nozzle generation
    Public TubeHoleOD As Double
    'parameters only for nozzle generation
    Public TieRodHoleOD As Double
    Public Sub Initialize()
        ReDim CutDist(3)
        ReDim baffles(99)
    End Sub
End Structure


Public Structure tagSHELL
    'global star point position of shell body
    Public Posi As tagASSEMBLY_POSITION
    Public Cylinder As tagSHELLCYLINDER
    'Shell flange is actually part of shell
    Public FrontFlange As tagBODYFLANGE
    Public RearFlange As tagBODYFLANGE
    Public Saddle As tagSADDLE

    ''' <summary>
    ''' Initializes the cylinder chain and the saddle's position array and lists; the flanges are
    ''' left as declared.
    ''' </summary>
    Public Sub Initialize()
        Cylinder.Initialize()
        Saddle.Initialize()
    End Sub

End Structure

Public Structure tagExchanger
    Public Uom As Short
    Public ShellType As eSHELLTYPE
    Public FrontHeadType As eFRONTHEADTYPE
    Public RearHeadType As eREARHEADTYPE


    Public FrontHead As tagHEAD
    Public Shell As tagSHELL
    Public RearHead As tagHEAD
    Public ShellCover As tagHEAD

    Public TieRods As tagTIERODS
    Public Tubes As tagTUBES
    Public baffles As tagBAFFLES
    Public FrontTS As tagTUBESHEET
    Public RearTS As tagTUBESHEET
    ''' <summary>
    ''' Fifteen nozzle slots, indices 0 to 14, exist only after Initialize.
    ''' </summary>
    <VBFixedArray(14)> Public Nozzles() As tagNOZZLE

    ''' <summary>
    ''' Each call runs on a field of this structure, so the allocations land in this exchanger's own
    ''' data rather than in a temporary copy.
    ''' </summary>
    Public Sub Initialize()
        FrontHead.Initialize()
        RearHead.Initialize()
        ShellCover.Initialize()
        Tubes.Initialize()
        baffles.Initialize()
        FrontTS.Initialize()
        RearTS.Initialize()
        TieRods.Initialize()
        Shell.Initialize()
        ReDim Nozzles(14)
    End Sub
End Structure
