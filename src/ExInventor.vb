' Declares the enumerations and value structures that describe the parts of a TEMA-style
' shell-and-tube heat exchanger, such as heads, shells, baffles, domes, flanges, nozzles, tube
' sheets and units. The structures only hold data and nest one another. A nozzle carries a
' reinforcement pad, a dome with its own pad, and a nozzle flange. Flanges carry bolt and gasket
' records, and nozzles, body flanges and kettle reducers each embed an assembly position. Because
' they are structures, assignment copies them whole, and a newly declared one has every field at
' zero.
Imports Inventor
Imports ATVBEXStructure
#Region "Enum"
''' <summary>
''' These are the values that tagBAFFLE.Type stores as a Short. BAFFLE_FULL, BAFFLE_ROD,
''' BAFFLE_STRIP and BAFFLE_NONE all equal 41, so a stored 41 cannot tell them apart, and converting
''' it back to text gives only one of those names.
''' </summary>
Public Enum eBAFFLETYPE
    BAFFLE_LONG = 39
    BAFFLE_SS_TOP = 11
    BAFFLE_SS_BOT = 12
    BAFFLE_DS_1P = 22
    BAFFLE_DS_2P = 21
    BAFFLE_TS_2P = 32
    BAFFLE_TS_3P = 31
    BAFFLE_NTIW_TOP = 51
    BAFFLE_NTIW_BOT = 52
    BAFFLE_FULL = 41
    BAFFLE_ROD = 41
    BAFFLE_STRIP = 41
    BAFFLE_NONE = 41
End Enum
Public Enum eBAFFLE_GENERIC_TYPE
    BAFFLE_GENERIC_SS = 1
    BAFFLE_GENERIC_DS = 2
    BAFFLE_GENERIC_TS = 3
    BAFFLE_GENERIC_FULL = 4
    BAFFLE_GENERIC_NTIW = 5
    BAFFLE_GENERIC_ROD = 6
    BAFFLE_GENERIC_STRIP = 7
End Enum
Public Enum eBAFFLE_ORIENT
    BAFFLE_HORI = 1
    BAFFLE_VERT = 2
    BAFFLE_ROTATED = 3
End Enum
''' <summary>
''' FLANGE_FLUED and FLANGE_ONLY also exist in eEXPJTYPE with the same values. VB scopes enum
''' members to their own enum, so code must qualify them, and comparing across the two types needs a
''' cast.
''' </summary>
Public Enum eBELTTYPE
    FLANGE_FLUED = 1
    FLANGE_ONLY = 2
    UNREINFORCED = 3
    REINFORCED = 4
End Enum
Public Enum eBODYFLANGETYPE
    BF_LAP_F1 = 1
    BF_LAP_F1A = 2
    BF_RING_F3A = 3
    BF_RING_F4A = 4
    BF_HUB_F5 = 5
    BF_HUB_F6 = 6
    BF_RING_F7 = 7
    BF_RING_F8 = 8
    BF_RING_F9 = 9
    BF_RING_F10 = 10
    BF_RING_F11 = 11
End Enum
''' <summary>
''' DOME_KLUPPER and DOME_KORBBOGEN use 11 and 12, the same numbers as COVER_KLUPPER and
''' COVER_KORBBOGEN in eHEADCOVERTYPE. Other members do not reliably match: DOME_ELLIP is 1 but
''' COVER_ELLIP is 3.
''' </summary>
Public Enum eDOMETYPE
    DOME_ELLIP = 1
    DOME_TORIS = 2
    DOME_CONE = 3
    DOME_BELT = 4
    DOME_HEMI = 5
    DOME_KLUPPER = 11
    DOME_KORBBOGEN = 12
End Enum
Public Enum eEXPJTYPE
    FLANGE_FLUED = 1
    FLANGE_ONLY = 2
    BELLOWTYPE = 3
End Enum
Public Enum eFRONTHEADTYPE
    TEMA_A_FRONT = 1
    TEMA_B_FRONT = 2
    TEMA_C_FRONT = 3
    TEMA_N_FRONT = 4
    TEMA_D_FRONT = 5
End Enum
Public Enum eHEADCOVERTYPE
    COVER_BOLTED = 1
    COVER_FLAT = 2
    COVER_ELLIP = 3
    COVER_TORIS = 4
    COVER_HEMI = 5
    COVER_CONE = 6
    COVER_ELBOW = 7
    COVER_DISHED = 8
    COVER_FORGEBLIND = 9
    COVER_FLATWITHCYLINDER = 10
    COVER_KLUPPER = 11
    COVER_KORBBOGEN = 12
End Enum
Public Enum eLOCATION
    TANGENTLINE = 1
End Enum
''' <summary>
''' NONE is 0, so an eNOZZLEDIRECTION field that is never set reads as NONE.
''' </summary>
Public Enum eNOZZLEDIRECTION
    INLET = 1
    OUTLET = 2
    NONE = 0
End Enum
Public Enum eNOZZLEFLANGETYPE
    NF_SLIP = 1
    NF_SLIP_OVER = 2
    NF_LAP = 3
    NF_WELD_NECK = 4
    NF_LONG_WELD = 5
    NF_NECK_H = 6
    NF_NECK_S = 7
    NF_NOF_SELF = 8
    NF_NOF_BEVELED = 9
    NF_COUPLING = 10
End Enum
Public Enum eORIENTATION
    ORIENTATION_TOP = 1
    ORIENTATION_BOTTOM = 2
    ORIENTATION_FRONT = 3
    ORIENTATION_REAR = 4
    ORIENTATION_SIDE = 5
End Enum
Public Enum eREARHEADTYPE
    TEMA_L_REAR = 1
    TEMA_M_REAR = 2
    TEMA_N_REAR = 3
    TEMA_P_REAR = 4
    TEMA_S_REAR = 5
    TEMA_T_REAR = 6
    TEMA_U_REAR = 7
    TEMA_W_REAR = 8
End Enum
''' <summary>
''' This enum starts at 0, so an unset field of this type reads as SHELL_CYLINDER1. Enums here that
''' start at 1, such as eBODYFLANGETYPE, hold 0 when unset, and 0 names none of their members.
''' </summary>
Public Enum eSHELLCYLINDERTYPE
    SHELL_CYLINDER1 = 0
    SHELL_CYLINDER2 = 1
    SHELL_REDUCER1 = 2
    SHELL_REDUCER2 = 3
    SHELL_KETTLE = 4
    SHELL_BELT = 5
    SHELL_EXPJOUTER = 6
End Enum
Public Enum eSHELLTYPE
    TEMA_E_SHELL = 1
    TEMA_F_SHELL = 2
    TEMA_G_SHELL = 3
    TEMA_H_SHELL = 4
    TEMA_J_SHELL = 5
    TEMA_K_SHELL = 6
    TEMA_X_SHELL = 7
    TEMA_V_SHELL = 8
End Enum
Public Enum eSUPPORTTYPE
    SUPPORT_HORI = 1
    SUPPORT_VERT = 2
End Enum
Public Enum eTUBESHEETTYPE
    TS_NORMAL = 1
    TS_DOUBLE_INTEGRAL = 2
    TS_DOUBLE_GAP = 3
    TS_DOUBLE_GAP_NOCYL = 4
End Enum
Public Enum eTYPEPASSLAYOUTTYPE
    TUBE_PASS_LAYOUT_QUARDRANT = 1
    TUBE_PASS_LAYOUT_MIXED = 2
    TUBE_PASS_LAYOUT_RIBBON = 3
End Enum
Public Enum eUNITS
    UNIT_US = 1
    UNIT_SI = 2
End Enum
#End Region

#Region "Struct of Assembly"
''' <summary>
''' Embedded as Posi in body flanges, kettle reducers and nozzles. As a value type, changing a
''' copied Posi leaves the original unchanged.
''' </summary>
Public Structure tagASSEMBLY_POSITION
    Dim Dist As Double
    Dim Rotation As Double
    Dim YOff As Double
End Structure
''' <summary>
''' Type is a plain Short rather than eBAFFLETYPE, so assigning it needs a conversion such as
''' CShort(eBAFFLETYPE.BAFFLE_LONG), and nothing limits it to defined values.
''' </summary>
Public Structure tagBAFFLE
    Dim Dist As Double
    Dim Type As Short  'Baffle Type, Reference "EBAFFLETYPE"
    Dim tks As Double
End Structure
Public Structure tagBODYFLANGE
    Dim Posi As tagASSEMBLY_POSITION
    Dim Type As eBODYFLANGETYPE
    Dim MatID As Integer
    Dim tks As Double

    Dim OD As Double
    Dim ID As Double
    Dim Bolts As tagBOLTS
    Dim Gaskets As tagGaskets


    Dim CornerR As Double
    Dim HubDia As Double
    Dim HubLength As Double
    Dim hubtks As Double
    Dim recessType As Double
    Dim recessOD As Double
    Dim recessDepth As Double
    Dim ringOD As Double
    Dim ringID As Double
    Dim ringTks As Double
    Dim DistToTubeEnd As Double
    Dim DistToDish As Double
    Dim DistToCylinder As Double
    Dim CylinderOD As Double
    Dim length As Double
    Dim ExtendedLength As Double
End Structure

''' <summary>
''' Used by both tagBODYFLANGE and tagNOZZLEFLANGE. num is a Short, so a bolt count can be at most
''' 32767.
''' </summary>
Public Structure tagBOLTS
    Dim MatID As Integer
    Dim CircleDia As Double
    Dim OD As Double
    Dim HoleOD As Double
    Dim num As Short
    Dim length As Double
End Structure
Public Structure tagDISC
    Dim OD As Double
    Dim tks As Double
End Structure

Public Structure tagGaskets
    Dim MatID As Integer
    Dim OD As Double
    Dim ID As Double
    Dim tks As Double
End Structure
Public Structure tagKETTLEREDUCER
    Dim Dist As Double
    Dim Posi As tagASSEMBLY_POSITION
    Dim MatID As Integer
    Dim KettleOD As Double
    Dim CylinderOD As Double
    Dim tks As Double
    Dim Angle As Double
    Dim length As Double
End Structure
''' <summary>
''' HeadLoc and CoverType are raw Shorts with no enum behind them, so any range check falls to the
''' code that fills them. The nested Pad, Dome and NozzFlange start zeroed along with the nozzle.
''' </summary>
Public Structure tagNOZZLE
    Dim Dist As Double                      'Distance Along Cylinder
    Dim PosiOnCyl As Double
    Dim Posi As tagASSEMBLY_POSITION        'Position Structure 
    Dim MatID As Integer                    'Material ID
    Dim Eccentricity As Double
    Dim Orient As Double                    'Rotational degrees
    Dim Projection As Double                'Length of nozzle pipe
    Dim OD As Double                        'Outer Diameter of Pipe
    Dim ID As Double

    Dim CylinderOD As Double                'Internal Cylinder OD, if exists
    Dim CylinderOffset As Double
    Dim HeadLoc As Short                    'At which cylinder head (start or End)
    Dim CoverType As Short                  'Type of the cover (Elliptical, Toroidal, flat, hemispherical)
    Dim CoverDishR As Double                'Raidus of Dish
    Dim CoverKnuckleR As Double
    Dim CoverCylLength As Double
    Dim CoverOD As Double
    Dim CoverTks As Double           'Thickness

    Dim XdistOffHeadCenter As Double        'from head center
    Dim YDistOffHeadCenter As Double        'from head center
    Dim NozzAxisAngleOffVerPlane As Double  'around X
    Dim NozzAxisAngleOFFHorPlane As Double  'around Y

    Dim Pad As tagREINFORCEPAD
    ''' <summary>
    ''' The dome carries its own Pad, separate from the nozzle's Pad above.
    ''' </summary>
    Dim Dome As tagNOZZLEDOME
    Dim NozzFlange As tagNOZZLEFLANGE
    Dim ConeHeadLength As Double

End Structure
Public Structure tagNOZZLEDOME
    Dim Type As eDOMETYPE
    Dim MatID As Integer
    Dim OD As Double
    Dim tks As Double
    Dim CylinderLength As Double
    Dim ConicalAngle As Double
    Dim DishR As Double
    Dim KnuckleR As Double
    Dim Pad As tagREINFORCEPAD
End Structure
Public Structure tagNOZZLEFLANGE
    Dim Type As eNOZZLEFLANGETYPE
    Dim Bolts As tagBOLTS
    Dim Gaskets As tagGaskets
    Dim tks As Double
    Dim OD As Double
    Dim ID As Double

    Dim HubDia As Double
    Dim HubLength As Double
    Dim hubtks As Double

    Dim RaiseHeight As Double
    Dim RaiseLargeDia As Double
    Dim RaiseSmallDia As Double

End Structure
Public Structure tagPOINT2D
    Dim x As Double
    Dim y As Double
End Structure
Public Structure tagREINFORCEPAD
    Dim MatID As Integer
    Dim OD As Double
    Dim tks As Double
End Structure
#End Region
