Option Explicit On
Option Strict On
Imports System.Xml.Linq

''' <summary>
''' Fixed reference tables held as XML trees. Each Friend field is one shared instance for the whole
''' process, so a change made through a field by any caller is seen by every other caller.
''' </summary>
Module XMLDefs
    ''' <summary>
    ''' Function catalogue: the root, then one child per group, then one child per function with its
    ''' Desc and argument type lists.
    ''' </summary>
    Friend FunctionDefinitionXML As XElement
    ''' <summary>
    ''' Event-based parameter functions: the placeholder labels are on the root, and one child per
    ''' function holds its counts, group and display text.
    ''' </summary>
    Friend ParamFunctionDefinitionXML As XElement
    ''' <summary>
    ''' Measurement units: each child holds a description, a list of unit names and a matching list
    ''' of conversion factors.
    ''' </summary>
    Friend UnitXML As XElement
    ''' <summary>
    ''' Input parameter types: element names with their display text.
    ''' </summary>
    Friend InputParamTypeXML As XElement
    ''' <summary>
    ''' Normalization choices: element names with their display text.
    ''' </summary>
    Friend EnumStringsXML As XElement
    ''' <summary>
    ''' Column layouts for the constant, event, parameter and variable dialogs.
    ''' </summary>
    Friend ConfigDialogDefinitionXML As XElement

    ''' <summary>
    ''' Module constructor: it runs once, before the first use of any member of this module, and
    ''' builds all six tables. Nothing else in this module assigns the fields, so every reader sees
    ''' the trees built here.
    ''' </summary>
    Sub New()
        ' Root of the function catalogue, kept in a local until all twelve groups, Arithmetic
        ' through Acceleration, are added, and only then stored in FunctionDefinitionXML. Each
        ' function sits directly under its group, so every function is exactly two levels below
        ' this root. Group and function names become XML element names, and the XElement
        ' constructor throws for a name containing spaces or other characters XML does not allow,
        ' so a new entry needs a name such as DefinePointHalf rather than a phrase. Only four
        ' functions carry AllArgumentsValid, each set to "False": GetMaximum, GetMinimum,
        ' DefineIfExists and DefineIfExistsOtherwiseTransGlobal.
        Dim FunctionDefinitions As New XElement("FunctionDefinitions")

        ' Each function element lists its arguments as attributes named AAA, BBB, CCC and DDD,
        ' always starting at AAA with no gaps. Each value is a comma-separated list of accepted
        ' argument types, for example "Point,Segment". Desc refers to the arguments by the same
        ' placeholder names, so keep an attribute and its mention in Desc in step.
        With FunctionDefinitions

        ' Arithmetic
        Dim MathGroup As New XElement("Arithmetic")
        ' Multiply and Divide limit BBB to Base1D. Add and Subtract accept Base1D or Base3D on
        ' both sides.
        MathGroup.Add(
            New XElement("Add",
                         New XAttribute("Desc", "Add: AAA + BBB"),
                         New XAttribute("AAA", "Base1D,Base3D"),
                         New XAttribute("BBB", "Base1D,Base3D")
                         ),
            New XElement("Subtract",
                         New XAttribute("Desc", "Subtract: AAA - BBB"),
                         New XAttribute("AAA", "Base1D,Base3D"),
                         New XAttribute("BBB", "Base1D,Base3D")
                         ),
            New XElement("Multiply",
                         New XAttribute("Desc", "Multiply: AAA * BBB"),
                         New XAttribute("AAA", "Base1D,Base3D"),
                         New XAttribute("BBB", "Base1D")
                         ),
            New XElement("Divide",
                         New XAttribute("Desc", "Divide: AAA / BBB"),
                         New XAttribute("AAA", "Base1D,Base3D"),
                         New XAttribute("BBB", "Base1D")
                         )
        )
        ' Arithmetic is built as a separate element and added here, while the later groups are
        ' built inline. XElement keeps children in the order they are added, so group order in the
        ' tree follows the order of these Add calls.
        .Add(MathGroup)

        ' Comparison
        .Add(
            New XElement("Comparison",
                         New XElement("GetMaximum",
                                      New XAttribute("Desc", "Max: AAA and BBB"),
                                      New XAttribute("AAA", "Base1D,Base3D"),
                                      New XAttribute("BBB", "Base1D,Base3D"),
                                      New XAttribute("AllArgumentsValid", "False")
                                      ),
                         New XElement("GetMinimum",
                                      New XAttribute("Desc", "Min: AAA and BBB"),
                                      New XAttribute("AAA", "Base1D,Base3D"),
                                      New XAttribute("BBB", "Base1D,Base3D"),
                                      New XAttribute("AllArgumentsValid", "False")
                                      ),
                         New XElement("GreaterThan",
                                      New XAttribute("Desc", "If AAA > BBB then CCC else DDD"),
                                      New XAttribute("AAA", "Base1D,Base3D"),
                                      New XAttribute("BBB", "Base1D,Base3D"),
                                      New XAttribute("CCC", "Base1D,Base3D,Segment"),
                                      New XAttribute("DDD", "Base1D,Base3D,Segment")
                                      ),
                         New XElement("EqualTo",
                                      New XAttribute("Desc", "If AAA = BBB then CCC else DDD"),
                                      New XAttribute("AAA", "Base1D,Base3D"),
                                      New XAttribute("BBB", "Base1D,Base3D"),
                                      New XAttribute("CCC", "Base1D,Base3D,Segment"),
                                      New XAttribute("DDD", "Base1D,Base3D,Segment")
                                      )
                         )
             )

        ' Normalize
        .Add(
            New XElement("Normalize",
                         New XElement("GetPercentage",
                                      New XAttribute("Desc", "Return AAA in % of BBB"),
                                      New XAttribute("AAA", "Base1D,Base3D"),
                                      New XAttribute("BBB", "Base1D,Base3D")
                                      )
                         )
            )

        ' Distance
        .Add(
            New XElement("Distance",
                         New XElement("Magnitude",
                                      New XAttribute("Desc", "Magnitude: AAA"),
                                      New XAttribute("AAA", "Vector")
                                      ),
                         New XElement("DistBetween",
                                      New XAttribute("Desc", "Distance: AAA to BBB"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point,Segment")
                                      )
                         )
            )

        ' Point
        .Add(
            New XElement("Point",
                         New XElement("DefinePointABC",
                                      New XAttribute("Desc", "{AAA, BBB, CCC}"),
                                      New XAttribute("AAA", "Length"),
                                      New XAttribute("BBB", "Length"),
                                      New XAttribute("CCC", "Length")
                                      ),
                         New XElement("DefinePointInSegment",
                                      New XAttribute("Desc", "{AAA, BBB, CCC} in Segment DDD's local coordinates"),
                                      New XAttribute("AAA", "Length"),
                                      New XAttribute("BBB", "Length"),
                                      New XAttribute("CCC", "Length"),
                                      New XAttribute("DDD", "Segment")
                                      ),
                         New XElement("DefinePoint",
                                      New XAttribute("Desc", "Point AAA offset by vector BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Vector")
                                      ),
                         New XElement("DefinePointHalf",
                                      New XAttribute("Desc", "Halfway between AAA and BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point")
                                      ),
                         New XElement("DefinePointThird",
                                      New XAttribute("Desc", "Average of AAA, BBB and CCC"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefinePointQuarter",
                                      New XAttribute("Desc", "Average of AAA, BBB, CCC and DDD"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point"),
                                      New XAttribute("DDD", "Point")
                                      ),
                         New XElement("DefinePointBetween",
                                      New XAttribute("Desc", "Distance AAA from point BBB towards point CCC"),
                                      New XAttribute("AAA", "Length"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefinePointAlong",
                                      New XAttribute("Desc", "Distance AAA from point BBB along vector CCC"),
                                      New XAttribute("AAA", "Length"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefinePointPlaneLineIntersection",
                                      New XAttribute("Desc", "Intersection point of plane AAA and line BBB"),
                                      New XAttribute("AAA", "Plane"),
                                      New XAttribute("BBB", "Line,Segment")
                                      ),
                         New XElement("DefineChord",
                                      New XAttribute("Desc", "Joint centre: Distance AAA from point BBB, CCC defines normal, DDD defines plane"),
                                      New XAttribute("AAA", "Length"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point"),
                                      New XAttribute("DDD", "Point")
                                      ),
                         New XElement("PointProject",
                                      New XAttribute("Desc", "Project: AAA onto BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Line,Plane")
                                      ),
                         New XElement("TransLocal",
                                      New XAttribute("Desc", "Transform: AAA to BBB's local coordinates"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("TransGlobal",
                                      New XAttribute("Desc", "Transform: AAA from BBB's coordinates back to global"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("DefineIfExists",
                                      New XAttribute("Desc", "Conditional: If AAA exists then AAA else BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("AllArgumentsValid", "False")
                                      ),
                         New XElement("DefineIfExistsOtherwiseTransGlobal",
                                      New XAttribute("Desc", "Conditional: If AAA exists then AAA else BBB in CCC's coordinates back to global"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Segment"),
                                      New XAttribute("AllArgumentsValid", "False")
                                      )
                         )
             )

        ' Vector
        .Add(
            New XElement("Vector",
                         New XElement("DefineVector",
                                      New XAttribute("Desc", "From point AAA to point BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point")
                                      ),
                         New XElement("DotProd",
                                      New XAttribute("Desc", "Dot product: AAA * BBB"),
                                      New XAttribute("AAA", "Vector"),
                                      New XAttribute("BBB", "Vector")
                                      ),
                         New XElement("CrossProd",
                                      New XAttribute("Desc", "Cross product: AAA x BBB"),
                                      New XAttribute("AAA", "Vector"),
                                      New XAttribute("BBB", "Vector")
                                      ),
                         New XElement("VectorProject",
                                      New XAttribute("Desc", "Project: AAA onto BBB"),
                                      New XAttribute("AAA", "Vector"),
                                      New XAttribute("BBB", "Vector")
                                      ),
                         New XElement("RotateToSegment",
                                      New XAttribute("Desc", "Rotate: AAA to BBB's local coordinates"),
                                      New XAttribute("AAA", "Vector"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("RotateFromSegment",
                                      New XAttribute("Desc", "Rotate: AAA in BBB's coordinates back to global"),
                                      New XAttribute("AAA", "Vector"),
                                      New XAttribute("BBB", "Segment")
                                      )
                         )
            )

        ' Line
        .Add(
            New XElement("Line",
                         New XElement("DefineLine",
                                      New XAttribute("Desc", "From point AAA to point BBB"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point,Segment")
                                      ),
                         New XElement("DefineLineVector",
                                      New XAttribute("Desc", "From point AAA in direction of vector BBB"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment")
                                      ),
                         New XElement("DefineLinePlane",
                                      New XAttribute("Desc", "Intersection line of plane AAA and plane BBB"),
                                      New XAttribute("AAA", "Plane"),
                                      New XAttribute("BBB", "Plane")
                                      )
                         )
            )

        ' Plane
        .Add(
            New XElement("Plane",
                         New XElement("DefinePlane",
                                      New XAttribute("Desc", "Contains points AAA, BBB and CCC"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefinePlaneNormal",
                                      New XAttribute("Desc", "Contains point AAA, has normal vector BBB"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Vector,Segment")
                                      )
                         )
            )

        ' Segment
        .Add(
            New XElement("Segment",
                         New XElement("DefineSegmentXZ",
                                      New XAttribute("Desc", "Origin AAA, X-Axis=AAA►BBB, Z-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentXY",
                                      New XAttribute("Desc", "Origin AAA, X-Axis=AAA►BBB, Y-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentYZ",
                                      New XAttribute("Desc", "Origin AAA, Y-Axis=AAA►BBB, Z-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentYX",
                                      New XAttribute("Desc", "Origin AAA, Y-Axis=AAA►BBB, X-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentZX",
                                      New XAttribute("Desc", "Origin AAA, Z-Axis=AAA►BBB, X-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentZY",
                                      New XAttribute("Desc", "Origin AAA, Z-Axis=AAA►BBB, Y-Axis=(AAA►BBB)x(AAA►CCC)"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentVecXZ",
                                      New XAttribute("Desc", "Origin AAA, X-Axis=BBB, Z-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentVecXY",
                                      New XAttribute("Desc", "Origin AAA, X-Axis=BBB, Y-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentVecYZ",
                                      New XAttribute("Desc", "Origin AAA, Y-Axis=BBB, Z-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentVecYX",
                                      New XAttribute("Desc", "Origin AAA, Y-Axis=BBB, X-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentVecZX",
                                      New XAttribute("Desc", "Origin AAA, Z-Axis=BBB, X-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentVecZY",
                                      New XAttribute("Desc", "Origin AAA, Z-Axis=BBB, Y-Axis=BBB x CCC"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("DefineSegmentOffset",
                                      New XAttribute("Desc", "Offset segment AAA using segment BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("DefineSegmentCluster3",
                                      New XAttribute("Desc", "From 3-marker cluster: AAA, BBB, CCC"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point")
                                      ),
                         New XElement("DefineSegmentCluster4",
                                      New XAttribute("Desc", "From 4-marker cluster: AAA, BBB, CCC, DDD"),
                                      New XAttribute("AAA", "Point"),
                                      New XAttribute("BBB", "Point"),
                                      New XAttribute("CCC", "Point"),
                                      New XAttribute("DDD", "Point")
                                      ),
                         New XElement("DefineProgressionFrameX",
                                      New XAttribute("Desc", "Origin AAA, X-Axis=lab axis closest to BBB, Z-Axis up"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment")
                                      ),
                         New XElement("DefineProgressionFrameY",
                                      New XAttribute("Desc", "Origin AAA, Y-Axis=lab axis closest to BBB, Z-Axis up"),
                                      New XAttribute("AAA", "Point,Segment"),
                                      New XAttribute("BBB", "Vector,Segment")
                                      )
                         )
        )

        ' Angle
        .Add(
            New XElement("Angle",
                         New XElement("AngleBetween",
                                      New XAttribute("Desc", "Angle: Between AAA and BBB"),
                                      New XAttribute("AAA", "Vector,Line,Plane,Segment"),
                                      New XAttribute("BBB", "Vector,Line,Plane,Segment")
                                      ),
                         New XElement("AngleBetweenAround",
                                      New XAttribute("Desc", "Angle: Between AAA and BBB around CCC"),
                                      New XAttribute("AAA", "Vector,Line,Plane,Segment"),
                                      New XAttribute("BBB", "Vector,Line,Plane,Segment"),
                                      New XAttribute("CCC", "Vector,Segment")
                                      ),
                         New XElement("EulerAngleXYZ",
                                      New XAttribute("Desc", "Euler angle: XYZ between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("EulerAngleXZY",
                                      New XAttribute("Desc", "Euler angle: XZY between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("EulerAngleYXZ",
                                      New XAttribute("Desc", "Euler angle: YXZ between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("EulerAngleYZX",
                                      New XAttribute("Desc", "Euler angle: YZX between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("EulerAngleZXY",
                                      New XAttribute("Desc", "Euler angle: ZXY between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      ),
                         New XElement("EulerAngleZYX",
                                      New XAttribute("Desc", "Euler angle: ZYX between AAA and BBB"),
                                      New XAttribute("AAA", "Segment"),
                                      New XAttribute("BBB", "Segment")
                                      )
                         )
            )

        ' Velocity
        .Add(
            New XElement("Velocity",
                         New XElement("PointSpeed",
                                      New XAttribute("Desc", "Velocity: AAA"),
                                      New XAttribute("AAA", "Point,Segment")
                                      ),
                         New XElement("AngularSpeed",
                                      New XAttribute("Desc", "Angular velocity: AAA"),
                                      New XAttribute("AAA", "Angle,EulerAngle,Vector")
                                      ),
                         New XElement("PointSpeed5",
                                      New XAttribute("Desc", "Velocity (5-point): AAA"),
                                      New XAttribute("AAA", "Point,Segment")
                                      ),
                         New XElement("AngularSpeed5",
                                      New XAttribute("Desc", "Angular velocity (5-point): AAA"),
                                      New XAttribute("AAA", "Angle,EulerAngle,Vector")
                                      )
                         )
        )

        ' Acceleration
        .Add(
            New XElement("Acceleration",
                         New XElement("PointAcceleration",
                                      New XAttribute("Desc", "Acceleration: AAA"),
                                      New XAttribute("AAA", "Point,Segment")
                                      ),
                         New XElement("AngularAcceleration",
                                      New XAttribute("Desc", "Angular acceleration: AAA"),
                                      New XAttribute("AAA", "Angle,EulerAngle,Vector")
                                      )
                         )
       )


        End With

        ' Stores a reference to the finished tree, not a copy, and the local is not used again
        ' after this line. The argument lists in this catalogue use ten type names: Base1D,
        ' Base3D, Point, Vector, Line, Plane, Segment, Length, Angle and EulerAngle. Six of these,
        ' Point, Vector, Line, Plane, Segment and Angle, are also group names. The number of
        ' argument attributes runs from one, as in Magnitude, to four, as in GreaterThan. In
        ' GreaterThan, CCC and DDD accept Segment in addition to the two base types that AAA and
        ' BBB take.
        FunctionDefinitionXML = FunctionDefinitions

        ' General parameter functions 
        Dim ParamFunctionDefinitions As New XElement("ParamFunctionDefinitions",
                                                New XAttribute("EventAString", "Event A"),
                                                New XAttribute("EventBString", "Event B"),
                                                New XAttribute("EventCString", "Event C"),
                                                New XAttribute("EventDString", "Event D"),
                                                New XAttribute("ParamAString", "Parameter A"),
                                                New XAttribute("ParamBString", "Parameter B"),
                                                New XAttribute("VarAString", "Variable A"),
                                                New XAttribute("VarBString", "Variable B"),
                                                New XAttribute("ValueString", "Value")  
                                            )

        ' The root attributes hold the placeholder labels, such as "Event A" and "Variable B".
        ' Each function's text below uses exactly these labels.
        With ParamFunctionDefinitions
        ' ** Event-based **
        ' Unknown
        .Add(
            New XElement("UnknownParamFunction",
                         New XAttribute("Group", "Unknown"),
                         "Unknown"
                         )
            )
        ' Time
        .Add(
            New XElement("TimeOf",
                         New XAttribute("Group", "Time"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "1"),
                         "Event A"
                ),
            New XElement("Duration",
                         New XAttribute("Group", "Time"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Event A to Event B"
                ),
            New XElement("TimeOfMax",
                         New XAttribute("Group", "Time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Variable A max value [Event A,Event B]"
                ),
            New XElement("TimeOfMin", 
                         New XAttribute("Group", "Time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Variable A min value [Event A,Event B]"
                ),
            New XElement("TimeOverThreshold",
                         New XAttribute("Group", "Total time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Above Value [Event A,Event B]"
                ),
            New XElement("TimeUnderThreshold",
                         New XAttribute("Group", "Total time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Below Value [Event A,Event B]"
                ),
            New XElement("TimeToThresholdUp",
                         New XAttribute("Group", "Time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Variable A crossing Value going up [Event A,Event B]"
                ),
            New XElement("TimeToThresholdDown",
                         New XAttribute("Group", "Time"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "2"),
                         "Variable A crossing Value going down [Event A,Event B]"
                ),
            New XElement("FrequencyOf",
                         New XAttribute("Group", "Frequency"),
                         New XAttribute("Events", "2"),
                         "[Event A,Event B]"
                ),
            New XElement("ValueAt",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "1"),
                         "Variable A [Event A]"
                ),
            New XElement("ValuePlus",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "2"),
                         New XAttribute("Events", "2"),
                         New XAttribute("Range", "False"),
                         "Variable A [Event A] + Variable B [Event B]"
                ),
            New XElement("ValueMinus",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "2"),
                         New XAttribute("Events", "2"),
                         New XAttribute("Range", "False"),
                         "Variable A [Event A] - Variable B [Event B]"
                ),
            New XElement("Range",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A range [Event A,Event B]"
                ),
            New XElement("MaximumValue",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A max [Event A,Event B]"
                ),
            New XElement("MinimumValue",
                         New XAttribute("Group", "Value"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A min [Event A,Event B]"
                ),
            New XElement("Integrated",
                         New XAttribute("Group", "Integrated"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A [Event A,Event B]"
                ),
            New XElement("RMS",
                         New XAttribute("Group", "RMS"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A [Event A,Event B]"
                ),
            New XElement("RMS2",
                         New XAttribute("Group", "RMS"),
                         New XAttribute("InputVar", "2"),
                         New XAttribute("Events", "2"),
                         "Variable A - Variable B [Event A,Event B]"
                ),
            New XElement("Average",
                         New XAttribute("Group", "Average"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A [Event A,Event B]"
                ),
            New XElement("AverageLocalCoordinates",
                         New XAttribute("Group", "Average"),
                         New XAttribute("InputVar", "2"),
                         New XAttribute("Events", "2"),
                         New XAttribute("AAA", "Point,Segment"),
                         New XAttribute("BBB", "Segment"),
                         "Variable A's local coordinates in Variable B [Event A,Event B]"
                ),
            New XElement("Stdev",
                         New XAttribute("Group", "Stdev"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Variable A [Event A,Event B]"
                ),
            New XElement("DistanceOne",
                         New XAttribute("Group", "3D"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Distance Variable A [Event A, Event B]"
                ),
            New XElement("Distance",
                         New XAttribute("Group", "3D"),
                         New XAttribute("InputVar", "2"),
                         New XAttribute("Events", "2"),
                         New XAttribute("Range", "False"),
                         "Distance Variable A [Event A] to Variable B [Event B]"
                ),
            New XElement("SpeedBetween",
                         New XAttribute("Group", "3D"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Speed Variable A [Event A,Event B]"
                ),
            New XElement("TotalDistance",
                         New XAttribute("Group", "3D"),
                         New XAttribute("InputVar", "1"),
                         New XAttribute("Events", "2"),
                         "Distance Travelled Variable A [Event A,Event B]"
                ),
            New XElement("SingleSupport",
                         New XAttribute("Group", "Temporal"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "4"),
                         "Single Support [Event A,Event B] - [Event C,Event D]"
                ),
            New XElement("DoubleSupport",
                         New XAttribute("Group", "Temporal"),
                         New XAttribute("Normalize", "True"),
                         New XAttribute("Events", "4"),
                         "Double Support [Event A,Event B] - [Event C,Event D]"
                ),
            New XElement("AddParams",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "2"),
                         "Parameter A + Parameter B"
                ),
            New XElement("SubParams",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "2"),
                         "Parameter A - Parameter B"
                ),
            New XElement("MultParams",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "2"),
                         "Parameter A * Parameter B"
                ),
            New XElement("DivParams",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "2"),
                         "Parameter A / Parameter B"
                ),
            New XElement("AverageParams",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "2"),
                         "(Parameter A + Parameter B)/2"
                ),
            New XElement("AverageAllCycles",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "1"),
                         "Parameter A average of all cycles"
                ),
            New XElement("StdevAllCycles",
                         New XAttribute("Group", "Parameter"),
                         New XAttribute("Parameters", "1"),
                         "Parameter A stdev of all cycles"
                )
            )
        End With
        ' Counts are text attributes: Events is "1", "2" or "4", while InputVar and Parameters are
        ' "1" or "2". Every Events count matches the event labels in the function's text; for
        ' example, Duration has "2" and names Event A and Event B. The Parameter group has
        ' Parameters but no Events, and UnknownParamFunction has only Group, so XElement.Attribute
        ' returns Nothing for those. Normalize is "True" only in the Time, Total time and Temporal
        ' groups. Range is "False" only on ValuePlus, ValueMinus and Distance, whose texts read
        ' each variable at its own event. AverageLocalCoordinates alone carries AAA and BBB type
        ' lists.
        ParamFunctionDefinitionXML = ParamFunctionDefinitions

        ' ================================================================================
        '' Units
        Dim Units As New XElement("Units")

        ' In each unit, Unit and Conv are comma-separated lists paired by position, so both lists
        ' must have the same number of entries. In every list but PercentUnit, the first entry has
        ' factor 1. Each other factor is the number of first-listed units in one listed unit.
        With Units
        ' Seventeen unit elements are added in one call, so their order in UnitXML follows the
        ' order of the arguments here, starting with UnknownUnit. By the rule above, LengthUnit
        ' counts one in as 25.4 mm and one ft as 304.8 mm, so 2 ft corresponds to 2 × 304.8 =
        ' 609.6 mm. Per-kilogram names reuse the factor of their plain counterpart, so in
        ' MomentUnit both Nm and Nm/kg carry 1000, and the factor alone cannot tell them apart.
        ' The TimeUnit Conv list separates entries with a comma and a space, while the other lists
        ' use bare commas.
        .Add(
            New XElement("UnknownUnit",
                    New XAttribute("Desc", "Unknown"),
                    New XAttribute("Unit", "?"),
                    New XAttribute("Conv", "1")
                    ),
            New XElement("IdentityUnit",
                    New XAttribute("Desc", "Unitless"),
                    New XAttribute("Unit", ",%"),
                    New XAttribute("Conv", "1,0.01")
                    ),
            New XElement("TimeUnit",
                    New XAttribute("Desc", "Time"),
                    New XAttribute("Unit", "s,ms,min,hr"),
                    New XAttribute("Conv", "1, 0.001, 60, 3600")     ' note; no actual compound conversion is done, just some faster conversion for the most common cases
                    ),
            New XElement("TimeSquaredUnit",
                    New XAttribute("Desc", "Time Squared"),
                    New XAttribute("Unit", "s2"),
                    New XAttribute("Conv", "1")
                    ),
            New XElement("PercentUnit",
                    New XAttribute("Desc", "Normalized"),
                    New XAttribute("Unit", "%"),
                    New XAttribute("Conv", "0.01")
                    ),
            New XElement("LengthUnit",
                    New XAttribute("Desc", "Length"),
                    New XAttribute("Unit", "mm,cm,m,in,ft,yds"),
                    New XAttribute("Conv", "1,10,1000,25.4,304.8,914.4")
                    ),
            New XElement("WeightUnit",
                    New XAttribute("Desc", "Weight"),
                    New XAttribute("Unit", "kg,g,lbs"),
                    New XAttribute("Conv", "1,0.001,0.454")
                    ),
            New XElement("ForceUnit",
                    New XAttribute("Desc", "Force"),
                    New XAttribute("Unit", "N,N/kg"),
                    New XAttribute("Conv", "1,1")
                    ),
            New XElement("MomentUnit",
                    New XAttribute("Desc", "Moment"),
                    New XAttribute("Unit", "Nmm,Nm,Nmm/kg,Nm/kg"),
                    New XAttribute("Conv", "1,1000,1,1000")
                    ),
            New XElement("PowerUnit",
                    New XAttribute("Desc", "Power"),
                    New XAttribute("Unit", "W,W/kg"),
                    New XAttribute("Conv", "1,1")
                    ),
            New XElement("AngleUnit",
                    New XAttribute("Desc", "Angle"),
                    New XAttribute("Unit", "deg,rad"),
                    New XAttribute("Conv", "1,57.2957795")
                    ),
            New XElement("VoltageUnit",
                    New XAttribute("Desc", "Voltage"),
                    New XAttribute("Unit", "V,mV"),
                    New XAttribute("Conv", "1,0.001")
                    ),
            New XElement("FrequencyUnit",
                    New XAttribute("Desc", "Frequency"),
                    New XAttribute("Unit", "Hz,1/s,1/min,KHz,steps/min,strides/min"),
                    New XAttribute("Conv", "1,1,0.01666667,1000,0.008333333,0.01666667")
                    ),
            New XElement("SpeedUnit",
                    New XAttribute("Desc", "Speed"),
                    New XAttribute("Unit", "mm/s,cm/s,m/s,km/h,mph"),
                    New XAttribute("Conv", "1,10,1000,277.78,447.04")
                    ),
            New XElement("AccelerationUnit",
                    New XAttribute("Desc", "Acceleration"),
                    New XAttribute("Unit", "mm/s2,m/s2,mm/s/s,m/s/s"),
                    New XAttribute("Conv", "1,1000,1,1000")
                    ),
            New XElement("AngularSpeedUnit",
                    New XAttribute("Desc", "Angular velocity"),
                    New XAttribute("Unit", "deg/s,rad/s"),
                    New XAttribute("Conv", "1,57.2957795")
                    ),
            New XElement("AngularAccelerationUnit",
                    New XAttribute("Desc", "Angular acceleration"),
                    New XAttribute("Unit", "deg/s2,rad/s2,deg/s/s,rad/s/s"),
                    New XAttribute("Conv", "1,57.2957795,1,57.2957795")
                    )
            )
        End With
        ' Pairing is by position. In FrequencyUnit, steps/min is the fifth Unit entry and takes
        ' the fifth Conv entry, 0.008333333, while strides/min, the sixth, takes 0.01666667, the
        ' same factor as 1/min. Inserting a name in the middle of a Unit list therefore needs a
        ' factor at the same position in Conv; otherwise every later name picks up its neighbour's
        ' factor. PercentUnit has a single entry whose factor is 0.01, so the first factor is not
        ' 1 in every list. In AngleUnit, rad takes 57.2957795, the number of deg in one rad under
        ' the same rule.
        UnitXML = Units

        ' ================================================================================
        '' Input Param Types
        Dim InputParamTypes As New XElement("InputParamTypes")

        ' Each element name is paired with its display text. StaticParameter is shown as
        ' "Calculated Parameter", so the name and the label differ.
        With InputParamTypes
        ' Six types are added in one call, and children are enumerated in this order, from
        ' SubjectParameter first to StaticParameter last. Each element holds a single text node
        ' and no attributes, so XElement.Value returns exactly the display text; for example, it
        ' returns "Constant Euler Angle" for ConstantEulerAngle. A search by element name and a
        ' search by display text need different keys, because names have no spaces while labels
        ' do.
        .Add(
            New XElement("SubjectParameter",
                    "Subject Parameter"),
            New XElement("ConstantParameter",
                    "Constant Parameter"),
            New XElement("ConstantVector",
                    "Constant Vector"),
            New XElement("ConstantPoint",
                    "Constant Point"),
            New XElement("ConstantEulerAngle",
                    "Constant Euler Angle"),
            New XElement("StaticParameter",
                    "Calculated Parameter")
            )
        End With
        ' The field now refers to the finished InputParamTypes tree. Its six children carry no
        ' attributes, so any XElement.Attribute call on them returns Nothing, and their only
        ' content is the text label.
        InputParamTypeXML = InputParamTypes

        ' ================================================================================
        '' Enumration Definitions
        Dim EnumStrings As New XElement("EnumStrings")

        ' The choices are Absolute, then values relative to the cycle range, max or min, and
        ' relative to the trial range, max or min. Each element name is paired with its display
        ' text.
        With EnumStrings
        ' Seven choices are added in one call. Absolute comes first and is the only one whose text
        ' does not begin with "%". The six relative choices come as two triples, cycle then trial,
        ' each in the order range, max, min. Their element names follow the same pattern:
        ' Relative, then Cycle or Trial, then Range, Max or Min. As with the input types, each
        ' element holds only a text node, so its Value is the label; for example, it is "% trial
        ' max" for RelativeTrialMax.
        .Add(
            New XElement("Absolute",
                    "absolute value"),
            New XElement("RelativeCycleRange",
                    "% cycle range"),
            New XElement("RelativeCycleMax",
                    "% cycle max"),
            New XElement("RelativeCycleMin",
                    "% cycle min"),
            New XElement("RelativeTrialRange",
                    "% trial range"),
            New XElement("RelativeTrialMax",
                    "% trial max"),
            New XElement("RelativeTrialMin",
                    "% trial min")
            )
        End With
        ' Children keep the order in which they were added, so counting this tree's child elements
        ' from zero gives Absolute at 0 and RelativeTrialMin at 6.
        EnumStringsXML = EnumStrings

        ' ================================================================================
        '' Dialog Definitions
        Dim Dialog As New XElement("Dialog")
        ' Each dialog holds one Columns element, and its child elements are the columns in display
        ' order. Width is stored as text, for example "200".
        Dim ConstantDialog As New XElement("ConstantDialog")
        ' Each dialog element is created empty here and filled by its own With block below. Only
        ' after it is filled is it attached under Dialog.
        Dim EventDialog As New XElement("EventDialog")
        ' Filled below with four columns, the widest set of the four dialogs.
        Dim ParameterDialog As New XElement("ParameterDialog")
        ' Filled below with three columns, the only dialog that sets a GroupFilter on its
        ' TypeString column.
        Dim VariableDialog As New XElement("VariableDialog")

        ' Inside this block a leading dot refers to ConstantDialog, so .Add places the Columns
        ' element under the constant dialog. Each later dialog repeats this pattern, and a With
        ' target copied by mistake would attach columns to the wrong dialog.
        With ConstantDialog
        ' The constant dialog has four columns, Label, TypeString, OutputUnit and OutputValue,
        ' whose widths sum to 200 + 160 + 80 + 200 = 640. In this and every other dialog, the
        ' first column is Label with GroupFilter "FirstLetterWithoutContext". In each dialog the
        ' last column is the only one with FillsSpace set to "True". Groupable appears only as
        ' "False", here on OutputValue and in the parameter dialog on NormalizationString. Text
        ' holds the caption shown for the column, such as "Parameter Name".
        .Add(
            New XElement("Columns",
                         New XElement("Label",
                                New XAttribute("Text", "Parameter Name"),
                                New XAttribute("Width", "200"),
                                New XAttribute("GroupFilter", "FirstLetterWithoutContext")
                                ),
                         New XElement("TypeString",
                                New XAttribute("Text", "Type"),
                                New XAttribute("Width", "160")
                                ),
                         New XElement("OutputUnit",
                                New XAttribute("Text", "Unit"),
                                New XAttribute("Width", "80")
                                ),
                         New XElement("OutputValue",
                                New XAttribute("Text", "Value"),
                                New XAttribute("Width", "200"),
                                New XAttribute("Groupable", "False"),
                                New XAttribute("FillsSpace", "True")
                                )
                         )
            )
        End With
        ' ConstantDialog has no parent yet, so LINQ to XML attaches this same object rather than a
        ' copy. Adding an element that already has a parent clones it instead, so adding one
        ' dialog to two places would produce two separate trees. The constant dialog becomes the
        ' first child of Dialog.
        Dialog.Add(ConstantDialog)

        ' The leading dots in this block refer to EventDialog.
        With EventDialog
        ' The event dialog has only two columns, Label and Description, with widths summing to 200
        ' + 400 = 600, and it has no unit column. Its Description column groups by "TypeString",
        ' which is also the name of a column in the constant and variable dialogs. Description is
        ' the last column and the one that fills the remaining space.
        .Add(
            New XElement("Columns",
                        New XElement("Label",
                               New XAttribute("Text", "Event Name"),
                               New XAttribute("Width", "200"),
                               New XAttribute("GroupFilter", "FirstLetterWithoutContext")
                               ),
                        New XElement("Description",
                               New XAttribute("Text", "Event Definition"),
                               New XAttribute("Width", "400"),
                               New XAttribute("FillsSpace", "True"),
                               New XAttribute("GroupFilter", "TypeString")
                               )
                        )
            )
        End With
        ' The event dialog becomes the second child of Dialog, after the constant dialog.
        Dialog.Add(EventDialog)

        ' The leading dots in this block refer to ParameterDialog.
        With ParameterDialog
            ' The parameter dialog has four columns, Label, Description, OutputUnit and
            ' NormalizationString, with widths summing to 200 + 500 + 80 + 200 = 980, the largest
            ' total of the four dialogs. Description's caption here is "Function", and its
            ' GroupFilter is "Group", the same word as the Group attribute on every
            ' ParamFunctionDefinitions child. NormalizationString is last, fills the remaining
            ' space and is marked not groupable.
            .Add(
            New XElement("Columns",
                        New XElement("Label",
                               New XAttribute("Text", "Parameter Name"),
                               New XAttribute("Width", "200"),
                               New XAttribute("GroupFilter", "FirstLetterWithoutContext")
                               ),
                        New XElement("Description",
                               New XAttribute("Text", "Function"),
                               New XAttribute("Width", "500"),
                               New XAttribute("GroupFilter", "Group")
                               ),
                        New XElement("OutputUnit",
                               New XAttribute("Text", "Unit"),
                               New XAttribute("Width", "80")
                               ),
                        New XElement("NormalizationString",
                               New XAttribute("Text", "Normalization Events"),
                               New XAttribute("Width", "200"),
                               New XAttribute("Groupable", "False"),
                               New XAttribute("FillsSpace", "True")
                               )
                        )
            )
        End With
        ' The parameter dialog becomes the third child of Dialog.
        Dialog.Add(ParameterDialog)

        ' The leading dots in this block refer to VariableDialog.
        With VariableDialog
        ' The variable dialog has three columns, Label, TypeString and Description, with widths
        ' summing to 200 + 200 + 400 = 800. TypeString is 200 wide here but 160 in the constant
        ' dialog, and here it groups by "DefaultValueType". Description groups by "Group" as in
        ' the parameter dialog, and it is the last column and fills the remaining space. No column
        ' in this dialog sets Groupable.
        .Add(
            New XElement("Columns",
                        New XElement("Label",
                               New XAttribute("Text", "Variable Name"),
                               New XAttribute("Width", "200"),
                               New XAttribute("GroupFilter", "FirstLetterWithoutContext")
                               ),
                        New XElement("TypeString",
                               New XAttribute("Text", "Type"),
                               New XAttribute("Width", "200"),
                               New XAttribute("GroupFilter", "DefaultValueType")
                               ),
                        New XElement("Description",
                               New XAttribute("Text", "Definition"),
                               New XAttribute("Width", "400"),
                               New XAttribute("FillsSpace", "True"),
                               New XAttribute("GroupFilter", "Group")
                               )
                        )
            )
        End With
        ' The variable dialog becomes the fourth and last child of Dialog, so the order of the
        ' children is constant, event, parameter, variable.
        Dialog.Add(VariableDialog)

        ' This is the last of the six assignments in the constructor. A column is reached by going
        ' from the Dialog root to the dialog element, then its Columns child, then the column
        ' element; for example, ParameterDialog, Columns, OutputUnit gives Width "80". XAttribute
        ' supports explicit conversion to Integer, so converting that attribute yields 80.
        ConfigDialogDefinitionXML = Dialog
    End Sub
End Module
