''' <summary>
''' Keeps one shared instance of every calculation function in FunctionFactory and finds these
''' instances by name. Initialize needs the function definition XML to be available, because each
''' constructor reads its settings from XMLDefs.FunctionDefinitionXML; since Initialize only
''' appends, a second call would add duplicate entries. GetFunction walks the list in order and
''' returns the first entry whose type name equals the given string, falling back to
''' UnknownFunction.Unknown, so callers never receive Nothing. EFunctionType is the value that
''' BaseFunction.FunctionType reports to tell single-frame calculations from multi-frame ones.
''' </summary>
Module Functions
    'This holds an instance of all the functions defined here.  
    Friend FunctionFactory As New List(Of BaseFunction)
    Friend Sub Initialize()
        'All functions must be added to this list to be accessible for parameter definitions
        'DO NOT DELETE OR RE-ARRANGE!!! Objects stored as integers on variable list (back compat)
        FunctionFactory.Add(New DefinePointABC)
        FunctionFactory.Add(New DefinePointInSegment)
        FunctionFactory.Add(New DefinePoint)
        FunctionFactory.Add(New DefinePointHalf)
        FunctionFactory.Add(New DefinePointThird)
        FunctionFactory.Add(New DefinePointQuarter)
        FunctionFactory.Add(New DefinePointBetween)
        FunctionFactory.Add(New DefinePointAlong)
        FunctionFactory.Add(New DefinePointPlaneLineIntersection)
        FunctionFactory.Add(New DefineChord)
        FunctionFactory.Add(New DefineVector)
        FunctionFactory.Add(New DefineLine)
        FunctionFactory.Add(New DefineLineVector)
        FunctionFactory.Add(New DefineLinePlane)
        FunctionFactory.Add(New DefinePlane)
        FunctionFactory.Add(New DefinePlaneNormal)

        FunctionFactory.Add(New DefineSegmentXZ)
        FunctionFactory.Add(New DefineSegmentXY)
        FunctionFactory.Add(New DefineSegmentYX)
        FunctionFactory.Add(New DefineSegmentYZ)
        FunctionFactory.Add(New DefineSegmentZX)
        FunctionFactory.Add(New DefineSegmentZY)
        FunctionFactory.Add(New DefineSegmentVecXZ)
        FunctionFactory.Add(New DefineSegmentVecXY)
        FunctionFactory.Add(New DefineSegmentVecYX)
        FunctionFactory.Add(New DefineSegmentVecYZ)
        FunctionFactory.Add(New DefineSegmentVecZX)
        FunctionFactory.Add(New DefineSegmentVecZY)

        FunctionFactory.Add(New DefineProgressionFrameX)
        FunctionFactory.Add(New DefineProgressionFrameY)

        FunctionFactory.Add(New DefineSegmentCluster3)
        FunctionFactory.Add(New DefineSegmentCluster4)

        FunctionFactory.Add(New DefineSegmentOffset)

        FunctionFactory.Add(New Add)
        FunctionFactory.Add(New Subtract)
        FunctionFactory.Add(New Multiply)
        FunctionFactory.Add(New Divide)

        FunctionFactory.Add(New GetMaximum)
        FunctionFactory.Add(New GetMinimum)

        FunctionFactory.Add(New GreaterThan)
        FunctionFactory.Add(New EqualTo)
        FunctionFactory.Add(New GetPercentage)

        FunctionFactory.Add(New DotProd)
        FunctionFactory.Add(New CrossProd)

        FunctionFactory.Add(New Magnitude)
        FunctionFactory.Add(New DistBetween)

        FunctionFactory.Add(New RotateToSegment)
        FunctionFactory.Add(New RotateFromSegment)

        FunctionFactory.Add(New PointSpeed(BaseUnit.Speed))
        FunctionFactory.Add(New PointSpeed5(BaseUnit.Speed))
        FunctionFactory.Add(New PointAcceleration(BaseUnit.Acceleration))
        FunctionFactory.Add(New AngularSpeed)
        FunctionFactory.Add(New AngularSpeed5)
        FunctionFactory.Add(New AngularAcceleration)

        FunctionFactory.Add(New PointProject)
        FunctionFactory.Add(New VectorProject)

        FunctionFactory.Add(New AngleBetween)
        FunctionFactory.Add(New AngleBetweenAround)

        FunctionFactory.Add(New EulerAngleXYZ)
        FunctionFactory.Add(New EulerAngleXZY)
        FunctionFactory.Add(New EulerAngleYXZ)
        FunctionFactory.Add(New EulerAngleYZX)
        FunctionFactory.Add(New EulerAngleZXY)
        FunctionFactory.Add(New EulerAngleZYX)

        FunctionFactory.Add(New TransLocal)
        FunctionFactory.Add(New TransGlobal)

        FunctionFactory.Add(New DefineIfExists)
        FunctionFactory.Add(New DefineIfExistsOtherwiseTransGlobal)

        FunctionFactory.Add(New ButterworthHighPass)
        FunctionFactory.Add(New ButterworthLowPass)

        FunctionFactory.Add(New RMSSmoothing)
        FunctionFactory.Add(New MovingAverage)
        FunctionFactory.Add(New MovingStdev)

    End Sub

    Friend Function GetFunction(ByRef FuncName As String) As BaseFunction
        For Each bf In FunctionFactory
            If bf.Equals(FuncName) Then Return bf
        Next
        Return UnknownFunction.Unknown
    End Function

    Friend Enum EFunctionType
        SingleFrameCalculation
        MultiFrameParamValueInMilliseconds
        MultiFrameParamValueInFrames
        MultiFrameAskFunction
    End Enum
End Module
