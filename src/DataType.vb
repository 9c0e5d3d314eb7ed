' Holds program-wide constants and shared state. The constants cover capacity limits, decimal
' places and sentinel values. gExchanger carries the exchanger data read by CreateModel and
' CTubesheet2, and gNumOfTubes is the tube total shown in tube-hole progress. tagCYLINDER's
' NozzNum array needs Initialize before use.
Imports ATVBEXStructure
Public Class DataType
    ''' <summary>
    ''' Capacity limits for the exchanger's arrays.
    ''' </summary>
    Public Const NUM_TUBEROWS As Short = 400
    Public Const NUM_TUBESPERROW As Short = 400
    Public Const NUM_TIERODS As Short = 24
    Public Const NUM_BAFFLES As Short = 100
    Public Const NUM_NOZZLES As Short = 15
    Public Const NUM_BELTS As Short = 2
    Public Const NUM_EJS As Short = 2
    Public Const NUM_SUPPORTS As Short = 4
    Public Const NUM_RIBS As Short = 16
    Public Const NUM_RESERVED As Short = 8
    Public Const DECIMAL_US As Short = 4
    Public Const DECIMAL_SI As Short = 0
    Public Const DECIMAL_DEFAULT As Short = 0


    Public Shared AppName As String = ""

    Public Const UNDEF As Double = -1.0E+36  'Undefined value, can be used for Double, Single, Integers, etc.
    Public Const SYSZERO As Double = -1.0E-30  'Used for zero values.
    Public Const PI As Double = 3.14159265358979
    ''' <summary>
    ''' Shared by all creators; CTubesheet2 reads the tube rows, pitch, tie rods and front sheet
    ''' thickness from it.
    ''' </summary>
    Public Shared gExchanger As tagExchanger
    Public Shared gTemplatePath As String
    ''' <summary>
    ''' Read by CTubesheet2.CreateHoles as the total in its progress text.
    ''' </summary>
    Public Shared gNumOfTubes As Integer
End Class

Public Structure tagCYLINDER
    Public Dist As Double
    Public Posi As tagASSEMBLY_POSITION
    Public MatID As Integer
    Public OD, ID As Double
    Public length As Double
    <VBFixedArray(9)> Public NozzNum() As Short
    ''' <summary>
    ''' Allocates the ten-slot NozzNum array; tagEXPJ.Initialize calls this for its outer cylinder.
    ''' </summary>
    Public Sub Initialize()
        ReDim NozzNum(9)
    End Sub
End Structure
