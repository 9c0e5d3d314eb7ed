' Stand-in for the exchanger data that the host program hands to EvreRix (ATVBEXStructure), written
' from what CApplication.MapData, InventorDrawing.ShowMe and cmdOpen_Click read. Lengths are in the
' units that units_measure names (0 millimetres, 1 inches), angles in degrees, and type codes
' (mType and the like) are the plain numbers of the project's enums.

''' <summary>
''' One heat exchanger. Nested records are created with it; array entries that are records stay
''' Nothing until the host fills them.
''' </summary>
Public Class engExchanger
    Public BexFilename As String
    Public units_measure As Integer
    Public Shell As New engShell
    Public front_head As New engHead
    Public rear_head As New engHead
    Public shell_cover As New engHead
    Public front_TS As New engTubesheet
    Public rear_TS As New engTubesheet
    Public tube_layout As New engTubeLayout
    Public baffles As New engBaffles
    Public aBaffle(99) As engBaffle
    Public aEj(1) As engExpansionJoint
    Public aNozzle(14) As engNozzle
    Public aSupport(3) As engSupport
End Class

Public Class engShell
    Public mType As Integer
    Public OD As Double
    Public Tks As Double
    Public length As Double
    Public CylinderLength As Double
    Public kettle_OD As Double
    Public kettle_angle As Double
    Public front_flange As New engFlange
    Public rear_flange As New engFlange
End Class

''' <summary>
''' A front head, a rear head or the shell cover.
''' </summary>
Public Class engHead
    Public mType As Integer
    Public OD As Double
    Public Tks As Double
    Public CylinderLength As Double
    Public shell_flange As New engFlange
    Public back_flange As New engFlange
    Public cover_flange As New engFlange
    Public Cover As New engCover
End Class

Public Class engFlange
    Public mType As Integer
    Public OD As Double
    Public ID As Double
    Public Tks As Double
    Public length As Double
    Public hub_OD As Double
    Public dist_to_cylinder As Double
    Public dist_to_dish As Double
    Public dist_to_tube As Double
    Public recessType As Integer
    Public recessOD As Double
    Public recessDepth As Double
    Public ringOD As Double
    Public ringID As Double
    Public ringTks As Double
    Public Bolts As New engBolts
End Class

Public Class engBolts
    Public OD As Double
    Public hole_OD As Double
    Public bolt_circle As Double
    Public num_bolt As Integer
End Class

Public Class engCover
    Public mType As Integer
    Public OD As Double
    Public Tks As Double
    Public CylinderLength As Double
    Public cone_angle As Double
    Public cone_small_dia As Double
    Public dish_radius As Double
    Public knuckle_radius As Double
    Public recessType As Integer
    Public recessGaskODDiam As Double
    Public recessGaskODDepth As Double
    Public recessGaskIDDiam As Double
    Public recessGaskIDDepth As Double
End Class

''' <summary>
''' A tubesheet; each array holds its two faces, 0 and 1.
''' </summary>
Public Class engTubesheet
    Public aOD(1) As Double
    Public aTks(1) As Double
    Public aRecessType(1) As Integer
    Public aRecessOuterDia(1) As Double
    Public aRecessOuterDepth(1) As Double
    Public aRecessInnerDia(1) As Double
    Public aRecessInnerDepth(1) As Double
    Public tube_hole_od As Double
    Public tie_rod_hole_od As Double
End Class

Public Class engTubeLayout
    Public num_tube_passes As Integer
    Public tube_proj_from_FTS As Double
    Public Bundle As New engBundle
    Public tierod As New engTieRods
End Class

''' <summary>
''' The tube rows: a row's first tube sits at (aTubeX, aTubeY) and the row holds aTubesPerRow tubes.
''' </summary>
Public Class engBundle
    Public numTubeRows As Integer
    Public aTubesPerRow(399) As Integer
    Public aTubeX(399) As Double
    Public aTubeY(399) As Double
    Public TubeLength As Double
    Public TubeOD As Double
    Public TubeTks As Double
    Public TubeToTubeXDist As Double
    Public TubeRowDir As Integer
End Class

Public Class engTieRods
    Public TieRodDia As Double
    Public aTieRodX(23) As Double
    Public aTieRodY(23) As Double
End Class

Public Class engBaffles
    Public mType As Integer
    Public Orient As Integer
    Public OD As Double
    Public tube_hole_od As Double
    Public tie_rod_hole_od As Double
    Public aCut_Dist(3) As Double
End Class

Public Class engBaffle
    Public mType As Integer
    Public Dist As Double
    Public Tks As Double
End Class

Public Class engExpansionJoint
    Public mType As Integer
    Public Dist As Double
    Public OD As Double
    Public Tks As Double
    Public Radius As Double
    Public num_conv As Integer
    Public Rb As Double
    Public fa As Double
    Public fb As Double
    Public Width As Double
    Public tout As Double
End Class

''' <summary>
''' A nozzle. Zone 1 is the front cover, zone 9 the rear end, and zones below 3 lie on the front
''' side.
''' </summary>
Public Class engNozzle
    Public mType As Integer
    Public Zone As Integer
    Public Dist As Double
    Public Angle As Single
    Public HorDisplace As Double
    Public VerDisplace As Double
    Public OD As Double
    Public ID As Double
    Public Projection As Double
    Public projectionFromCenter As Double
    Public flange_OD As Double
    Public flange_tks As Double
    Public hub_OD As Double
    Public hub_length As Double
    Public pad_diameter As Double
    Public pad_tks As Double
    Public Bolts As New engBolts
    Public Dome As New engDome
End Class

Public Class engDome
    Public mType As Integer
    Public OD As Double
    Public Tks As Double
    Public cylinder_length As Double
    Public cone_angle As Double
    Public dish_radius As Double
    Public knuckle_radius As Double
    Public pad_diameter As Double
    Public pad_tks As Double
End Class

''' <summary>
''' A saddle support; mType 1 is horizontal and 2 vertical.
''' </summary>
Public Class engSupport
    Public mType As Integer
    Public Dist As Double
    Public Angle As Double
    Public Projection As Double
    Public base_width As Double
    Public base_depth As Double
    Public base_tks As Double
    Public gusset_height As Double
    Public num_legs As Integer
    Public hole_dia As Double
    Public wear_tks As Double
    Public wear_width As Double
End Class
