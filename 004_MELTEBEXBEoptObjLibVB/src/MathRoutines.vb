Imports MELTEBEX.BEopt.BEoptCommon

''' <summary>
''' Point tests use fixed absolute tolerances, not relative ones: three-decimal rounding, 0.002,
''' 0.01 and 0.001.
''' </summary>
Public Module MathRoutines

    'Name: pi
    Public Const pi As Double = 3.14159265358979

    ''' <summary>
    ''' Example: 7.2 to steps of 0.5 gives 7.5, and 7.0 stays 7.0. A Single step such as 0.1
    ''' widens to a Double slightly off 0.1, so results can carry that error.
    ''' </summary>
    Function MATH_RoundedUpToNearest(X As Double, ByRef NearestNumberToRoundTo As Single) As Double

        Dim FloorRound As Double, CeilingRound As Double

        ' Int floors toward minus infinity, so negatives work too: -7.2 with step 0.5 floors
        ' to -7.5, and the result is -7.0.
        FloorRound = Int(X / NearestNumberToRoundTo) * NearestNumberToRoundTo
        If FloorRound < X Then
            CeilingRound = FloorRound + NearestNumberToRoundTo
        Else
            CeilingRound = FloorRound
        End If
        Return CeilingRound

    End Function

    ''' <summary>
    ''' Example: 7.9 to steps of 0.5 gives 7.5, and -7.2 gives -7.5. X is not changed despite
    ''' ByRef.
    ''' </summary>
    Function MATH_RoundedDownToNearest(ByRef X As Double, ByRef NearestNumberToRoundTo As Single) As Double

        Dim FloorRound As Double
        FloorRound = Int(X / NearestNumberToRoundTo) * NearestNumberToRoundTo
        Return FloorRound

    End Function

    Function MATH_RoundToNearest(X As Double, ByRef NearestNumberToRoundTo As Single) As Double

        '---------------------------------------------------------------------------
        'DESCRIPTION:   Rounds a given number to the nearest specified value.
        '               In the case of 2 possible numbers to round to, returns
        '               the upper value. 
        '---------------------------------------------------------------------------
        Dim FloorRoundeDown As Double, CeilingRoundeDown As Double

        FloorRoundeDown = MATH_RoundedDownToNearest(X, NearestNumberToRoundTo)
        CeilingRoundeDown = MATH_RoundedUpToNearest(X, NearestNumberToRoundTo)
        ' The strict less-than sends ties up: 7.25 to steps of 0.5 is 0.25 from both 7.0 and
        ' 7.5 and returns 7.5.
        If Math.Abs(FloorRoundeDown - X) < Math.Abs(CeilingRoundeDown - X) Then
            Return FloorRoundeDown
        Else
            Return CeilingRoundeDown
        End If

    End Function

    Function MATH_ValidNum(ByRef InString As String) As Boolean

        '---------------------------------------------------------------------------
        'DESCRIPTION:   Determines if a given string can be evaluated as a number.
        '
        'INPUTS:        InString -- String that may or may not represent a number
        '
        'RETURNS:       True -- InString can be evaluated as a number
        '               False -- InString cannot be evaluated as a number
        '---------------------------------------------------------------------------
        Dim MyNum As Double = Nothing

        ' Double.TryParse follows the current culture, so separators such as a decimal comma
        ' depend on machine settings. Nothing or an empty string gives False.
        If Double.TryParse(InString, MyNum) Then Return True

        Return False

    End Function
    'Notes: This can be fancy, but needs to be simple.
    Function MATH_Random(ByRef Lowerbound As Integer, ByRef Upperbound As Integer) As Single

        ' Rnd is in [0, 1), so results are whole numbers from Lowerbound to Upperbound - 1: 1
        ' and 6 give 1 to 5.
        Return Int(Rnd() * (Upperbound - Lowerbound)) + Lowerbound

    End Function
    'Notes: BubbleSort
    Sub MATH_SortArray1D_short(ByRef ArrayName As Short(), ByRef SmallestToLargest As Boolean, ByVal NumElementsToSort As Integer, ByRef SecondaryArray As Short())

        ' Bubble sort over indices 1 to NumElementsToSort; index 0 is never compared or moved.
        ' SecondaryArray gets every swap, so it stays aligned and must be at least as long.
        ' Equal values are not swapped, so their order holds. A negative count means the whole
        ' array.
        Dim SortingOver As Boolean
        Dim i2 As Integer
        Dim Temp As Short

        If NumElementsToSort < 0 Then NumElementsToSort = CShort(UBound(ArrayName))
        SortingOver = False
        ' Passes repeat until one makes no swap; a count of 0 or 1 ends after one empty pass.
        Do While SortingOver = False
            SortingOver = True
            For i2 = NumElementsToSort - 1 To 1 Step -1
                If (SmallestToLargest = True And ArrayName(i2 + 1) < ArrayName(i2)) _
                Or (SmallestToLargest = False And ArrayName(i2 + 1) > ArrayName(i2)) Then
                    SortingOver = False
                    Temp = ArrayName(i2)
                    ArrayName(i2) = ArrayName(i2 + 1)
                    ArrayName(i2 + 1) = Temp
                    Temp = SecondaryArray(i2)
                    SecondaryArray(i2) = SecondaryArray(i2 + 1)
                    SecondaryArray(i2 + 1) = Temp

                End If
            Next i2
        Loop

    End Sub
    'Name: MATH_GetLengthOfLine
    Function MATH_GetLengthOfLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        ' Length in x and y only; z is ignored.
        Return (((x1 - x2) ^ 2 + (y1 - y2) ^ 2) ^ 0.5)

    End Function
    'Name: MATH_VolumeOfPolyhedronUnderRoof

    Function MATH_VolumeOfPolyhedronUnderRoof(ByRef NumFaces As Integer, ByRef Faces() As Tessellation.PolygonType, ByRef AtticFloorVertex As Tessellation.Vertex) As Single

        ' Sums pyramids with the apex at AtticFloorVertex and each remaining face as a base.
        ' Faces containing the apex are skipped because their pyramids have zero height. The
        ' sum is the enclosed volume when every face is visible from the apex, as for a convex
        ' solid. Example: a base of area 12 at height 3 adds 12*3/3 = 12.
        Dim i1 As Short, i2 As Short
        Dim ReturnVolume As Single
        Dim NumVertices As Short
        Dim ReturnArea As Single, ReturnHeight As Single
        Dim Vertices() As Tessellation.Vertex
        Dim ExcludeFace As Boolean

        'DESCRIPTION:   Returns the volume under the roof and above the attic floor.

        ReturnVolume = 0
        For i1 = 0 To NumFaces - 1
            With Faces(i1)
                'Make sure the face does not contain the vertex.
                ExcludeFace = False
                For i2 = 0 To UBound(.Vertices)
                    ' Exact equality, no tolerance. A corner that differs from the apex only
                    ' by rounding puts the apex almost in that face's plane, so its pyramid
                    ' height is near zero anyway.
                    If AtticFloorVertex.x = .Vertices(i2).x _
                    And AtticFloorVertex.y = .Vertices(i2).y _
                    And AtticFloorVertex.z = .Vertices(i2).z Then
                        ExcludeFace = True
                        Exit For
                    End If
                Next i2
                If Not ExcludeFace Then
                    ' The copy is shifted one slot up because MATH_AreaOf3dPolygon reads
                    ' vertices from index 1; slot 0 stays unused.
                    ReDim Vertices(UBound(.Vertices) + 1)
                    For i2 = 0 To UBound(.Vertices)
                        Vertices(i2 + 1) = .Vertices(i2)
                    Next i2
                    NumVertices = CShort(UBound(Vertices))
                    ReturnArea = MATH_AreaOf3dPolygon(NumVertices, Vertices)
                    ' The height routine gets the original 0-based face.
                    ReturnHeight = VolumeOfPolyhedronUnderRoof_GetPyramidHeight(Faces(i1), AtticFloorVertex)
                    'Volume of pyramid: (Area of base * height) /3
                    ReturnVolume = ReturnVolume + (ReturnArea * ReturnHeight) / 3
                End If
            End With
        Next i1

        Return ReturnVolume

    End Function
    'Name: VolumeOfPolyhedronUnderRoof_GetPyramidHeight
    'Notes: Supporting function.
    Private Function VolumeOfPolyhedronUnderRoof_GetPyramidHeight(ByRef BaseFace As Tessellation.PolygonType, ByRef Apex As Tessellation.Vertex) As Single

        'Local Variables
        Dim Px As Single, Py As Single, Pz As Single 'Dist from apex to base
        Dim Nx As Double, Ny As Double, Nz As Double 'Normal to base
        Dim Pa As Single 'Dot product


        'DESCRIPTION: Given a polygon within which the Apex lies, uses a 3-dimensional cross 
        '             product formula to find the height of the pyramid.

        'Set Apex to origin (0,0,0)
        Px = BaseFace.Vertices(0).x - Apex.x
        Py = BaseFace.Vertices(0).y - Apex.y
        Pz = BaseFace.Vertices(0).z - Apex.z 'Dist from apex to base

        MATH_GetPolygonNormalVector(BaseFace.Vertices(0), BaseFace.Vertices(1), BaseFace.Vertices(2), Nx, Ny, Nz)
        MATH_NormalizeVector(Nx, Ny, Nz)

        'Plane eq: r dot N = 0, where r is a vector from the origin
        '
        'Use the dot product identity to get the height from Apex to plane.
        Pa = Math.Abs(Nx * Px + Ny * Py + Nz * Pz)

        Return Pa 'Height

    End Function
    'Name: MATH_GetPolygonNormalVector
    Sub MATH_GetPolygonNormalVector(ByRef Point0 As Tessellation.Vertex, ByRef Point1 As Tessellation.Vertex, ByRef Point2 As Tessellation.Vertex, ByRef ReturnNormalX As Double, ByRef ReturnNormalY As Double, ByRef ReturnNormalZ As Double)

        'DESCRIPTION: Given any 3 coordinates on the same plane, this routine
        '             will return the normal vector to that plane.

        'Local Variables
        Dim Sx1 As Double, Sx2 As Double, Sy1 As Double, Sy2 As Double, Sz1 As Double, Sz2 As Double 'Line segments of perpendicular vectors

        ' The S names hold permuted components (Sx is the y difference, Sy the z difference,
        ' Sz the x difference). With that mapping the three results below are exactly (Point1
        ' - Point0) x (Point2 - Point0). The vector is unnormalized and its length is twice
        ' the triangle's area. Example: (0,0,0), (1,0,0), (0,1,0) gives (0,0,1).
        Sx1 = Point1.y - Point0.y
        Sy1 = Point1.z - Point0.z
        Sz1 = Point1.x - Point0.x
        Sx2 = Point2.y - Point0.y
        Sy2 = Point2.z - Point0.z
        Sz2 = Point2.x - Point0.x

        ReturnNormalX = (Sx1 * Sy2) - (Sy1 * Sx2)
        ReturnNormalY = (Sy1 * Sz2) - (Sz1 * Sy2)
        ReturnNormalZ = (Sz1 * Sx2) - (Sx1 * Sz2)

    End Sub
    'Name: MATH_NormalizeVector
    Sub MATH_NormalizeVector(ByRef Vx As Double, ByRef Vy As Double, ByRef Vz As Double)

        'DESCRIPTION: Given Vx, Vy, and Vz coordinates of a vector, scales
        '             each number so that the diagonal = 1.

        'Local Variables
        Dim MagV As Single

        'Find magnitude of Vector
        MagV = CSng((Vx ^ 2 + Vy ^ 2 + Vz ^ 2) ^ 0.5)

        'Scale
        If MagV > 0 Then
            ' Only nonzero vectors are scaled, so a zero vector stays all zeros. The magnitude
            ' is a Single, so results are unit length only to single precision. Example:
            ' (3,4,0) becomes (0.6,0.8,0).
            Vx /= MagV
            Vy /= MagV
            Vz /= MagV
        End If

    End Sub
    'Name: MATH_AreaOf3dPolygon
    Function MATH_AreaOf3dPolygon(ByVal NumVertices As Integer, ByRef Vertices() As Tessellation.Vertex) As Single

        'DESCRIPTION:
        'Supporting function.

        'Local Variables
        Dim ReturnArea As Single, Coefficient As Single
        ' Vertices are read 1-based, from Vertices(1) to Vertices(NumVertices), and index 0 is
        ' ignored. The area is the shoelace sum in the coordinate plane the polygon faces
        ' most, scaled back by |N| / (2 * that N component). Example: unit square
        ' (0,0),(1,0),(1,1),(0,1) at z=0 gives sum 2 and N=(0,0,1), so the area is 2 * 1/2 =
        ' 1.
        Dim Ax(3) As Single, Ay(3) As Single, Az(3) As Single
        Dim AbsMaxVal As Short
        Dim i1 As Integer, j As Short, k As Short
        Dim VerticesLocal(Vertices.Length - 1) As Tessellation.Vertex


        If NumVertices <= 2 Then
            Return 0
        End If

        'Initial value
        ReturnArea = 0

        'Determine normal to this;
        'Put the vertices in an array so I can make use of the cyclical property
        Array.Copy(Vertices, VerticesLocal, Vertices.Length)
        ReDim Preserve VerticesLocal(UBound(VerticesLocal) + 1)
        ' The local copy gets a wrap slot at each end: slot 0 takes the last vertex and slot
        ' NumVertices+1 takes the first. This keeps the i-1 and i+1 reads in range for i = 1
        ' and i = NumVertices.
        VerticesLocal(0) = VerticesLocal(NumVertices)
        VerticesLocal(NumVertices + 1) = VerticesLocal(1)
        Ax(1) = VerticesLocal(2).x - VerticesLocal(1).x
        Ax(2) = VerticesLocal(2).y - VerticesLocal(1).y
        Ax(3) = VerticesLocal(2).z - VerticesLocal(1).z
        Ay(1) = VerticesLocal(3).x - VerticesLocal(1).x
        Ay(2) = VerticesLocal(3).y - VerticesLocal(1).y
        Ay(3) = VerticesLocal(3).z - VerticesLocal(1).z
        'Cross product
        Az(1) = Ax(2) * Ay(3) - Ay(2) * Ax(3)
        Az(2) = Ay(1) * Ax(3) - Ax(1) * Ay(3)
        Az(3) = Ax(1) * Ay(2) - Ay(1) * Ax(2)

        'Area of polygon. Assume the plane where the polygon is 'located' (in 3D) is 
        'is x=const or y=const or z=const, whichever happens to make the area of the polygon as large as possible.
        AbsMaxVal = 3
        ' Ties go to the later axis: equal x and y components pick y, and any tie with z picks
        ' z, which is also the default.
        If Math.Abs(Az(1)) > Math.Abs(Az(2)) Then
            If Math.Abs(Az(1)) > Math.Abs(Az(3)) Then AbsMaxVal = 1
        Else
            If Math.Abs(Az(2)) > Math.Abs(Az(3)) Then AbsMaxVal = 2
        End If

        'Find Part of total area
        For i1 = 1 To NumVertices
            j = CShort(1 + i1)
            k = CShort(i1 - 1)
            Select Case AbsMaxVal
                Case 1
                    ReturnArea += VerticesLocal(i1).y * (VerticesLocal(j).z - VerticesLocal(k).z)
                Case 2
                    ReturnArea += VerticesLocal(i1).x * (VerticesLocal(j).z - VerticesLocal(k).z)
                Case 3
                    ReturnArea += VerticesLocal(i1).x * (VerticesLocal(j).y - VerticesLocal(k).y)

            End Select
        Next i1

        'Get Coefficient
        Coefficient = CSng(((Az(1) ^ 2 + Az(2) ^ 2 + Az(3) ^ 2) ^ 0.5))

        If Coefficient <> 0 Then
            'Evaluate based on which is largest and rescale coefficient
            Select Case AbsMaxVal
                Case 1
                    ' Dividing by the signed component makes the sign of the area follow the
                    ' winding; the final Abs removes it.
                    Coefficient /= (2 * Az(1))
                    ReturnArea *= Coefficient
                Case 2
                    Coefficient /= (2 * Az(2))
                    ReturnArea *= Coefficient
                Case 3
                    Coefficient /= (2 * Az(3))
                    ReturnArea *= Coefficient
            End Select
        End If

        Return Math.Abs(ReturnArea)

    End Function
    'Name: MATH_GetIntersectionPointOfTwoLines
    Function MATH_GetIntersectionPointOfTwoLines(ByRef p1 As Tessellation.Vertex _
                                   , ByRef p2 As Tessellation.Vertex _
                                   , ByRef p3 As Tessellation.Vertex _
                                   , ByRef p4 As Tessellation.Vertex _
                                   , ByRef NoData As Single _
                                   , ByRef liesOnEdge1 As Boolean _
                                   , ByRef liesOnEdge2 As Boolean) As Tessellation.Vertex

        ' Works in x and y only. NoData is placed in x and y for a zero-length segment, for
        ' parallel or collinear lines, and, when the matching flag is set, for a crossing off
        ' that segment. Without the flags, the crossing of the infinite lines is returned.
        Dim Ix As Tessellation.Vertex
        Dim n As Single, d As Single
        Dim ax As Single, bx As Single, cx As Single
        Dim ay As Single, by As Single, cy As Single
        Dim alphaNum As Single
        Dim nSum As Single, dSum As Single

        ax = CSng(p2.x - p1.x) : bx = CSng(p4.x - p3.x)
        ay = CSng(p2.y - p1.y) : by = CSng(p4.y - p3.y)
        cx = CSng(p1.x - p3.x) : cy = CSng(p1.y - p3.y)
        n = CSng((ax ^ 2 + ay ^ 2) ^ 0.5)
        d = CSng((bx ^ 2 + by ^ 2) ^ 0.5)

        'Break cases
        If n * d = 0 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData} 'a line is just a point
        If Math.Abs((ax * bx + ay * by) / (n * d)) = 1 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData} 'lines are parallel

        'Get Intersecting point
        alphaNum = by * ax - bx * ay
        If alphaNum = 0 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData} 'Points are all collinear
        ' Solves p1 + alpha*a = p3 + beta*b with 2D cross products: alpha = (b x c) / (a x b).
        ' Example: p1=(0,0), p2=(10,0), p3=(5,-5), p4=(5,5) gives a x b = 100, b x c = 50,
        ' alpha = 0.5 and the point (5,0).
        Dim alpha1 As Single = (bx * cy - by * cx) / alphaNum
        Ix.x = p1.x + alpha1 * ax
        Ix.y = p1.y + alpha1 * ay

        'Verify that intersection point lies on lines.
        ax = CSng(Ix.x - p1.x) : bx = CSng(Ix.x - p2.x)
        ay = CSng(Ix.y - p1.y) : by = CSng(Ix.y - p2.y)
        nSum = CSng((ax ^ 2 + ay * ay) ^ 0.5 + (bx ^ 2 + by ^ 2) ^ 0.5)
        ax = CSng(Ix.x - p3.x) : bx = CSng(Ix.x - p4.x)
        ay = CSng(Ix.y - p3.y) : by = CSng(Ix.y - p4.y)
        dSum = CSng((ax ^ 2 + ay ^ 2) ^ 0.5 + (bx ^ 2 + by ^ 2) ^ 0.5)
        ' A point is on a segment when its distances to both ends add to the segment length,
        ' within 0.01. Example: on (0,0)-(10,0), (5,0) gives 5+5 = 10 and passes, while (12,0)
        ' gives 12+2 = 14 and fails.
        If liesOnEdge2 Then
            If Math.Abs(d - dSum) > 0.01 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData}
        End If
        If liesOnEdge1 Then
            If Math.Abs(n - nSum) > 0.01 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData}
        End If

        'It works, truncate the size
        Ix.x = Math.Round(Ix.x, 3)
        Ix.y = Math.Round(Ix.y, 3)
        ' Rounded to three decimals, the precision MATH_PointsEqual compares at.
        Return Ix

    End Function
    ''' <summary>
    ''' Inputs at or beyond plus or minus 1 are clamped. This also catches unit-vector dot
    ''' products that rounding pushes just past 1, which would give the Sqrt below a negative
    ''' argument. Otherwise the result lies in (0, pi); for example, 0 gives pi/2.
    ''' </summary>
    Private Function ArcCos(ByRef X As Double) As Double

        If X >= 1 Then Return 0
        If X <= -1 Then Return pi

        Return Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)

    End Function
    'Name: MATH_GetIntersectionPointOfLineAndTriangularPolygon
    Function MATH_GetIntersectionPointOfLineAndTriangularPolygon(ByRef p1 As Tessellation.Vertex _
                           , ByRef p2 As Tessellation.Vertex _
                           , ByRef pa As Tessellation.Vertex _
                           , ByRef pb As Tessellation.Vertex _
                           , ByRef pc As Tessellation.Vertex _
                           , ByRef NoData As Single) As Tessellation.Vertex

        ' Returns where segment p1-p2 meets triangle pa-pb-pc, or NoData in x, y and z. The
        ' segment ends get 0.001 of slack on the line parameter, and the angle sum gets 0.1
        ' degree.
        Dim Ix As Tessellation.Vertex, d As Double, Alpha As Double
        Dim N As Tessellation.Vertex, Denom As Double
        Dim AP As Tessellation.Vertex, BP As Tessellation.Vertex, CP As Tessellation.Vertex
        Dim theta1 As Double, theta2 As Double, theta3 As Double, Sum As Double

        'Make sure Line (p1-p2) and Plane (pa,pb,pc) are not parrallel
        'These can also be parallel if p1 or 12 lies on plane.
        If MATH_PointsEqual(p1, p2) Then
            ' The outer test compares only x and y, so this branch is for a segment whose ends
            ' share a plan position, that is a vertical segment. When p1 also sits over a
            ' triangle corner, that corner is returned if its z lies between the segment ends;
            ' otherwise the plane test below runs.
            If MATH_PointsEqual(p1, pa) Then
                If Not (((pa.z >= p1.z) And (pa.z <= p2.z)) Or ((pa.z <= p1.z) And (pa.z >= p2.z))) Then GoTo CannotBeParrallel
                Return pa
            ElseIf MATH_PointsEqual(p1, pb) Then
                If Not (((pb.z >= p1.z) And (pb.z <= p2.z)) Or ((pb.z <= p1.z) And (pb.z >= p2.z))) Then GoTo CannotBeParrallel
                Return pb
            ElseIf MATH_PointsEqual(p1, pc) Then
                If ((pc.z >= p1.z) And (pc.z <= p2.z)) Or ((pc.z <= p1.z) And (pc.z >= p2.z)) Then Return pc
            End If

        End If

CannotBeParrallel:

        'Get normal vector to plane (pa, pb, pc)
        N.x = ((pb.y - pa.y) * (pc.z - pa.z) - (pb.z - pa.z) * (pc.y - pa.y))
        N.y = ((pb.z - pa.z) * (pc.x - pa.x) - (pb.x - pa.x) * (pc.z - pa.z))
        N.z = ((pb.x - pa.x) * (pc.y - pa.y) - (pb.y - pa.y) * (pc.x - pa.x))
        MATH_NormalizeVector(N.x, N.y, N.z)

        'The equation of plane can be written A*x+B*y+C*z+D=0
        d = -N.x * pa.x - N.y * pa.y - N.z * pa.z

        'Get the parameter when intersecting line (p1-p2) equation in parametric vector form:
        '...is written X=p1+Alpha*(p2-p1) or Alpha=0 at p1, Alpha=1 at p2.
        Denom = (N.x * (p2.x - p1.x) + N.y * (p2.y - p1.y) + N.z * (p2.z - p1.z))
        ' With a unit normal, Denom is the segment's extent along the normal, so the 0.001
        ' cutoff is in coordinate units, not an angle.
        If Math.Abs(Denom) < 0.001 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData, .z = NoData} 'Line is parallel with plane.
        ' Example: plane z = 0 and segment (0,0,-1) to (0,0,3) give Alpha = 0.25 and the point
        ' (0,0,0).
        Alpha = -(d + (N.x * p1.x + N.y * p1.y + N.z * p1.z)) / Denom

        'Calculate intersection point. Note that it can be outside the triangle even 
        'if it is inside the plane
        Ix.x = p1.x + Alpha * (p2.x - p1.x)
        Ix.y = p1.y + Alpha * (p2.y - p1.y)
        Ix.z = p1.z + Alpha * (p2.z - p1.z)

        'If Alpha not in 0...1 interval then Ix is outside the line.
        If Alpha < -1 / 1000 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData, .z = NoData}
        If Alpha > 1.001 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData, .z = NoData}

        'Now find the angle at the intersection point between one side of the triangle and the segments Ix-->pa, Ix-->pb and Ix-->pc.
        '...if the sum of the angles around Ix adds up to 360 degrees then Ix is inside the triangle.
        AP.x = pa.x - Ix.x
        AP.y = pa.y - Ix.y
        AP.z = pa.z - Ix.z
        MATH_NormalizeVector(AP.x, AP.y, AP.z)
        BP.x = pb.x - Ix.x
        BP.y = pb.y - Ix.y
        BP.z = pb.z - Ix.z
        MATH_NormalizeVector(BP.x, BP.y, BP.z)
        CP.x = pc.x - Ix.x
        CP.y = pc.y - Ix.y
        CP.z = pc.z - Ix.z
        MATH_NormalizeVector(CP.x, CP.y, CP.z)
        theta1 = AP.x * BP.x + AP.y * BP.y + AP.z * BP.z
        theta2 = BP.x * CP.x + BP.y * CP.y + BP.z * CP.z
        theta3 = CP.x * AP.x + CP.y * AP.y + CP.z * AP.z
        ' Seen from a point inside the triangle, the three corner directions split the full
        ' turn, so the angles add to 360 degrees; outside they add to less. On an edge one
        ' angle is 180 and the other two add to 180, so edges count as inside.
        Sum = (ArcCos(theta1) + ArcCos(theta2) + ArcCos(theta3)) * 180 / pi
        If Math.Abs(Sum - 360) > 0.1 Then Return New Tessellation.Vertex With {.x = NoData, .y = NoData, .z = NoData} '...the point is outside the triangle.

        'It works
        Ix.x = Math.Round(Ix.x, 3)
        Ix.y = Math.Round(Ix.y, 3)
        Ix.z = Math.Round(Ix.z, 3)
        Return Ix

    End Function
    'Name: MATH_ReversePolygon
    Sub MATH_ReversePolygon(ByRef Vertices() As Tessellation.Vertex)

        ' Reverses the winding in place while keeping the old vertex 1 first. Example:
        ' a,b,c,d,e becomes b,a,e,d,c, which is e,d,c,b,a read from b.
        Dim TempVertices() As Tessellation.Vertex, i As Short

        If UBound(Vertices) <> -1 Then
            ReDim TempVertices(Vertices.Length)
            Array.Copy(Vertices, TempVertices, Vertices.Length)
            Vertices(0) = TempVertices(1)
            Vertices(1) = TempVertices(0)
            For i = 2 To UBound(Vertices)
                Vertices(i) = TempVertices(UBound(Vertices) - i + 2)
            Next i
        End If

    End Sub
    'Name: MATH_PolygonIsClockwise
    'Notes: Determines if a 2D array of vertices is clockwise or counterclockwise.
    Function MATH_PolygonIsClockwise(ByRef Vertices() As Tessellation.Vertex) As Boolean

        'Local
        Dim i1 As Short, i2 As Short, i3 As Short, N As Short, NumClockwiseCorners As Short
        Dim ZProductSign As Double
        Dim VerticesLocal(Vertices.Length) As Tessellation.Vertex

        'DESCRIPTION:
        'Returns true if the points are arranged clockwise, false if they
        'are counterclockwise.  This is determined using the z-component of the
        'cross-product of the adjacent sides at each corner.  If the majority
        'of these z-components are positive, then the points
        'are arranged counterclockwise.  If most negative, the points are
        'clockwise.  This method assumes the polygon does not intersect itself out of
        'plane.

        N = CShort(UBound(Vertices))
        ' Fewer than three vertices return False.
        If N < 2 Then Return False
        Array.Copy(Vertices, VerticesLocal, Vertices.Length)

        ' Only the first three vertices, compared exactly, pick the projection. A polygon with
        ' constant x is read as (z, y) and one with constant y as (x, z), so the sense of
        ' turning is for those axes.
        If (VerticesLocal(0).x = VerticesLocal(1).x) And (VerticesLocal(1).x = VerticesLocal(2).x) Then
            'Project onto x=0 plane
            For i1 = 0 To N
                VerticesLocal(i1).x = VerticesLocal(i1).z
            Next i1
        ElseIf (VerticesLocal(0).y = VerticesLocal(1).y) And (VerticesLocal(1).y = VerticesLocal(2).y) Then
            'Project onto y=0 plane
            For i1 = 0 To N
                VerticesLocal(i1).y = VerticesLocal(i1).z
            Next i1
        End If

        ' Majority vote over corners in x and y: each left turn (positive cross product) adds
        ' one, each right turn subtracts one, and straight corners count nothing. A positive
        ' total means counterclockwise. A total of zero, including an all-straight polygon,
        ' reports clockwise. Example: (0,0),(1,0),(1,1),(0,1) scores +4 and returns False.
        For i1 = 0 To N
            i2 = CShort(((i1 + 1) Mod (N + 1)))
            i3 = CShort(((i1 + 2) Mod (N + 1)))
            ZProductSign = (VerticesLocal(i2).x - VerticesLocal(i1).x) * (VerticesLocal(i3).y - VerticesLocal(i2).y)
            ZProductSign = ZProductSign - (VerticesLocal(i2).y - VerticesLocal(i1).y) * (VerticesLocal(i3).x - VerticesLocal(i2).x)
            If ZProductSign < 0 Then
                NumClockwiseCorners -= CShort(1)
            ElseIf ZProductSign > 0 Then
                NumClockwiseCorners += CShort(1)
            End If

        Next i1

        If NumClockwiseCorners > 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    'Name: MATH_GetLocalCoordinates
    Function MATH_GetLocalCoordinates(ByRef Vertices() As Tessellation.Vertex, ByRef RefVertex As Tessellation.Vertex) As Tessellation.Vertex()

        ' Returns new vertices relative to RefVertex. If all vertices share x with RefVertex,
        ' z is copied into x; if they all share y, z is copied into y; if both hold, the x
        ' rule wins. Any other surface is rotated into a frame with x' along the first edge
        ' and z' normal to it. Lengths are kept, and in-plane points get z' = 0 when RefVertex
        ' lies in the plane.
        Dim i As Short
        Dim xPrime As Tessellation.Vertex
        Dim yPrime As Tessellation.Vertex
        Dim zPrime As Tessellation.Vertex
        Dim xPrimeNormalized As Tessellation.Vertex
        Dim yPrimeNormalized As Tessellation.Vertex
        Dim zPrimeNormalized As Tessellation.Vertex
        Dim VerticesLocal2() As Tessellation.Vertex, VerticesLocal3() As Tessellation.Vertex, VerticesLocal4() As Tessellation.Vertex
        Dim IsInAntPlX As Boolean, IsInAntPlY As Boolean

        ReDim VerticesLocal2(UBound(Vertices))
        Array.Copy(Vertices, VerticesLocal2, Vertices.Length)

        ' zPrime here only holds the offset of RefVertex; it is not an axis of the frame.
        zPrime.x = RefVertex.x : zPrime.y = RefVertex.y : zPrime.z = RefVertex.z

        'Set origin to refVertex
        For i = 0 To UBound(VerticesLocal2)
            VerticesLocal2(i).x -= zPrime.x
            VerticesLocal2(i).y -= zPrime.y
            VerticesLocal2(i).z -= zPrime.z
        Next i

        'Project onto Y-Z plane for faces perpendicular to X axis.
        IsInAntPlX = True : IsInAntPlY = True
        For i = 0 To UBound(VerticesLocal2)
            If VerticesLocal2(i).x <> 0 Then IsInAntPlX = False
            If VerticesLocal2(i).y <> 0 Then IsInAntPlY = False
        Next i
        If IsInAntPlX = True Then
            ReDim VerticesLocal3(UBound(VerticesLocal2))
            For i = 0 To UBound(VerticesLocal2)
                VerticesLocal3(i) = VerticesLocal2(i)
                VerticesLocal3(i).x = VerticesLocal3(i).z
            Next i
        ElseIf IsInAntPlY = True Then
            ReDim VerticesLocal3(UBound(VerticesLocal2))
            For i = 0 To UBound(VerticesLocal2)
                VerticesLocal3(i) = VerticesLocal2(i)
                VerticesLocal3(i).y = VerticesLocal3(i).z
            Next i
        Else
            ReDim VerticesLocal3(0)
        End If

        If IsInAntPlX = True Or IsInAntPlY = True Then
            ReDim VerticesLocal4(UBound(VerticesLocal3))
            Array.Copy(VerticesLocal3, VerticesLocal4, VerticesLocal3.Length)
        Else

            'Get xPrime and yPrime for first two vectors in surface
            xPrime.x = VerticesLocal2(1).x - VerticesLocal2(0).x
            ' Example: vertices (0,0,0),(4,0,0),(4,3,3) around the origin give x' = (1,0,0),
            ' z' = (0,-0.707,0.707) and y' = (0,0.707,0.707). The vertex (4,3,3) maps to (4,
            ' 4.243, 0), keeping the 4.243 edge length.
            xPrime.y = VerticesLocal2(1).y - VerticesLocal2(0).y
            xPrime.z = VerticesLocal2(1).z - VerticesLocal2(0).z
            xPrimeNormalized = xPrime
            MATH_NormalizeVector(xPrimeNormalized.x, xPrimeNormalized.y, xPrimeNormalized.z)
            yPrime.x = VerticesLocal2(2).x - VerticesLocal2(1).x
            yPrime.y = VerticesLocal2(2).y - VerticesLocal2(1).y
            yPrime.z = VerticesLocal2(2).z - VerticesLocal2(1).z

            ' z' comes from x' and the second edge, so vertices 0, 1 and 2 must not be
            ' collinear. y' is then built from z' and x', so the three axes are orthonormal.
            zPrimeNormalized.x = xPrimeNormalized.y * yPrime.z - yPrime.y * xPrimeNormalized.z
            zPrimeNormalized.y = yPrime.x * xPrimeNormalized.z - xPrimeNormalized.x * yPrime.z
            zPrimeNormalized.z = xPrimeNormalized.x * yPrime.y - yPrime.x * xPrimeNormalized.y
            MATH_NormalizeVector(zPrimeNormalized.x, zPrimeNormalized.y, zPrimeNormalized.z)

            'cross(zPrimeNormalized,xPrimeNormalized)
            yPrimeNormalized.x = zPrimeNormalized.y * xPrimeNormalized.z - xPrimeNormalized.y * zPrimeNormalized.z
            yPrimeNormalized.y = xPrimeNormalized.x * zPrimeNormalized.z - zPrimeNormalized.x * xPrimeNormalized.z
            yPrimeNormalized.z = zPrimeNormalized.x * xPrimeNormalized.y - xPrimeNormalized.x * zPrimeNormalized.y

            ReDim VerticesLocal3(UBound(VerticesLocal2))
            For i = 0 To UBound(VerticesLocal2)
                VerticesLocal3(i).x = xPrimeNormalized.x * VerticesLocal2(i).x + xPrimeNormalized.y * VerticesLocal2(i).y + xPrimeNormalized.z * VerticesLocal2(i).z
                VerticesLocal3(i).y = yPrimeNormalized.x * VerticesLocal2(i).x + yPrimeNormalized.y * VerticesLocal2(i).y + yPrimeNormalized.z * VerticesLocal2(i).z
                VerticesLocal3(i).z = zPrimeNormalized.x * VerticesLocal2(i).x + zPrimeNormalized.y * VerticesLocal2(i).y + zPrimeNormalized.z * VerticesLocal2(i).z
            Next i
            ReDim VerticesLocal4(UBound(VerticesLocal3))
            Array.Copy(VerticesLocal3, VerticesLocal4, VerticesLocal3.Length)
        End If

        Return VerticesLocal4

    End Function
    'Name: MATH_PointsEqual
    Function MATH_PointsEqual(ByRef Point1 As Tessellation.Vertex, ByRef Point2 As Tessellation.Vertex, Optional ByRef CompareZcoords As Boolean = False) As Boolean

        ' Coordinates are rounded to three decimals and then compared, so equality follows
        ' rounding boundaries, not distance: 1.0004 and 1.0006 become 1.000 and 1.001 and
        ' differ. Z counts only when CompareZcoords is True.
        Dim ReturnVal As Boolean = True

        'DESCRIPTION: Compares x, y, and z coordinates to determine
        'if a point is equal.

        If Math.Round(Point1.x, 3) <> Math.Round(Point2.x, 3) Then
            ReturnVal = False
        ElseIf Math.Round(Point1.y, 3) <> Math.Round(Point2.y, 3) Then
            ReturnVal = False
        ElseIf CompareZcoords = True Then
            If Math.Round(Point1.z, 3) <> Math.Round(Point2.z, 3) Then
                ReturnVal = False
            End If
        End If

        Return ReturnVal

    End Function
    'Name: MATH_EdgesEqual
    Function MATH_EdgesEqual(ByRef Edge1 As EdgeType, ByRef Edge2 As EdgeType, Optional ByRef CompareZcoords As Boolean = False) As Boolean

        'Declarations
        Dim Point1 As Tessellation.Vertex, Point2 As Tessellation.Vertex
        ' Edges match in either direction: end 0 with end 0 and end 1 with end 1, or crossed.
        Dim ReturnVal As Boolean, MLocal As Boolean
        'DESCRIPTION: Compares two edges to see if they are equal.  Order
        'of points does not matter.
        ReturnVal = False
        Point1 = DrawingRendering.RoofPointToVertex(Edge1(0))
        Point2 = DrawingRendering.RoofPointToVertex(Edge2(0))
        MLocal = MATH_PointsEqual(Point1, Point2, CompareZcoords)
        Point2 = DrawingRendering.RoofPointToVertex(Edge1(1))
        Point1 = DrawingRendering.RoofPointToVertex(Edge2(1))

        If (MLocal = True) And (MATH_PointsEqual(Point2, Point1, CompareZcoords) = True) Then
            ReturnVal = True
        Else
            Point1 = DrawingRendering.RoofPointToVertex(Edge1(0))
            Point2 = DrawingRendering.RoofPointToVertex(Edge2(1))
            MLocal = MATH_PointsEqual(Point1, Point2, CompareZcoords)
            Point2 = DrawingRendering.RoofPointToVertex(Edge1(1))
            Point1 = DrawingRendering.RoofPointToVertex(Edge2(0))
            If (MLocal = True) And (MATH_PointsEqual(Point2, Point1, CompareZcoords) = True) Then ReturnVal = True
        End If

        Return ReturnVal

    End Function
    'Name: MATH_PointBetweenInclusive

    Function MATH_PointBetweenInclusive(ByRef TargetPoint As Tessellation.Vertex, ByRef Point1 As Tessellation.Vertex, ByRef Point2 As Tessellation.Vertex) As Boolean

        ' Adds the two end points, matched with z, to the strict test of MATH_PointBetween.
        Dim ReturnVal As Boolean

        ReturnVal = False

        If MATH_PointsEqual(TargetPoint, Point1, True) Then
            ReturnVal = True
        ElseIf MATH_PointsEqual(TargetPoint, Point2, True) Then
            ReturnVal = True
        ElseIf MATH_PointBetween(TargetPoint, Point1, Point2) Then
            ReturnVal = True
        End If

        Return ReturnVal

    End Function
    'Name: MATH_PointBetween
    'Notes: Supporting function.
    Function MATH_PointBetween(ByRef TargetPoint As Tessellation.Vertex, ByRef Point1 As Tessellation.Vertex, ByRef Point2 As Tessellation.Vertex) As Boolean

        ' True only strictly inside segment Point1-Point2; the ends themselves return False.
        Dim TPLocal As Tessellation.Vertex, P1Local As Tessellation.Vertex, P2Local As Tessellation.Vertex, i As Short, TAnglePrime As Single

        TPLocal = TargetPoint : P1Local = Point1 : P2Local = Point2
        ' Coordinates within 0.002 count as shared. When all three points share x, x is
        ' replaced by z so the test runs in (z, y); y is handled likewise, and a shared z
        ' needs no change.
        If Math.Abs(TargetPoint.x - Point1.x) <= 0.002 And Math.Abs(Point1.x - Point2.x) <= 0.002 Then
            TPLocal.x = TPLocal.z : P1Local.x = Point1.z : P2Local.x = Point2.z
        ElseIf Math.Abs(TargetPoint.y - Point1.y) <= 0.002 And Math.Abs(Point1.y - Point2.y) <= 0.002 Then
            TPLocal.y = TargetPoint.z : P1Local.y = Point1.z : P2Local.y = Point2.z
        ElseIf Math.Abs(TargetPoint.z - Point1.z) <= 0.002 And Math.Abs(Point1.z - Point2.z) <= 0.002 Then
            'Same Z
            'Do nothing
        Else
            ' General 3D case: the point must lie between the ends in all three projections
            ' that zero one axis. Each recursive call lands in an earlier branch because the
            ' zeroed axis is shared, so the recursion is one level deep.
            For i = 1 To 3
                TPLocal = TargetPoint : P1Local = Point1 : P2Local = Point2
                If i = 1 Then
                    TPLocal.x = 0 : P1Local.x = 0 : P2Local.x = 0
                ElseIf i = 2 Then
                    TPLocal.y = 0 : P1Local.y = 0 : P2Local.y = 0
                Else
                    TPLocal.z = 0 : P1Local.z = 0 : P2Local.z = 0
                End If
                If MATH_PointBetween(TPLocal, P1Local, P2Local) = False Then
                    Return False
                End If
            Next i
            Return True
        End If
        'Remove eg. (0,-1) from case a is x=x1=x2
        'Remove eg. (0,0) from case a is y=y1=y2
        If Math.Abs(TPLocal.x - P1Local.x) <= 0.002 And Math.Abs(TPLocal.x - P2Local.x) <= 0.002 Then 'Case: y1,2<y<y2; x1=x2=x
            If (TPLocal.y > P1Local.y) And (TPLocal.y < P2Local.y) Then
                Return True
            ElseIf (TPLocal.y < P1Local.y) And (TPLocal.y > P2Local.y) Then
                Return True
            End If
        ElseIf Math.Abs(TPLocal.y - P1Local.y) <= 0.002 And Math.Abs(TPLocal.y - P2Local.y) <= 0.002 Then 'Case: x1,2<x<x2; y1=y2=y
            If (TPLocal.x > P1Local.x) And (TPLocal.x < P2Local.x) Then
                Return True
            ElseIf (TPLocal.x < P1Local.x) And (TPLocal.x > P2Local.x) Then
                Return True
            End If
        ElseIf (((TPLocal.x > P1Local.x) And (TPLocal.x < P2Local.x)) Or ((TPLocal.x < P1Local.x) And (TPLocal.x > P2Local.x))) _
            And (((TPLocal.y > P1Local.y) And (TPLocal.y < P2Local.y)) Or ((TPLocal.y < P1Local.y) And (TPLocal.y > P2Local.y))) Then
            'Case: x1,2<x<x2; y1,2<y<y2

            TAnglePrime = GetAngle(TPLocal.x, TPLocal.y, P1Local.x, P1Local.y)
            TAnglePrime = SetAngleBetween0and180(TAnglePrime)
            Dim TAnglePrimePrime As Single = GetAngle(TPLocal.x, TPLocal.y, P2Local.x, P2Local.y)
            TAnglePrimePrime = SetAngleBetween0and180(TAnglePrimePrime)
            ' Being strictly inside the box is not enough. The directions from the point to
            ' each end must match modulo 180 degrees, within 0.5 degree. Example: ends (0,0)
            ' and (10,10): (5,5) gives 45 and 45 and passes, while (5,6) gives about 50.2 and
            ' 38.7 and fails. The tolerance is angular, so the allowed offset grows with
            ' distance from the ends.
            If Math.Abs(TAnglePrime - TAnglePrimePrime) < 0.5 Then Return True

        End If
        Return False

    End Function
    'Name: SetAngleBetween0and180
    'Notes: Supporting function with MATH_PointBetween
    Private Function SetAngleBetween0and180(ByRef Angle As Single) As Single

        ' Folds a direction into [0, 180), so opposite directions along one line compare
        ' equal. Example: 225 becomes 45 and -30 becomes 150.
        Do While Angle >= 180
            Angle = Angle - 180
        Loop

        Do While Angle < 0
            Angle = Angle + 180
        Loop

        Return Angle

    End Function
    'Name: GetAngle
    'Notes: 
    'This function returns the angle of the line segment A->B with respect to the horizontal.  Angle A
    'is returned as the angle between the three points: B, A and the horizontal.  This angle is simply
    'equivalent to the angle of inclination.
    Private Function GetAngle(ByRef Ax As Double, ByRef Ay As Double, ByRef Bx As Double, ByRef By As Double) As Single

        ' By the code, the result is the direction from B to A in degrees counterclockwise
        ' from +x, in [0, 360). A helper point 100 to the right of B forms a triangle, and the
        ' law of cosines gives the angle at B. When A is below B, that angle is mirrored to
        ' 360 minus it. Example: B=(0,0), A=(1,-1) gives 315.
        Dim BxLocal As Double, CLocal As Double, BLocal As Double, ALocal As Double

        BxLocal = Bx + 100
        CLocal = Math.Sqrt(((Bx - BxLocal) ^ 2 + (By - By) ^ 2))
        BLocal = Math.Sqrt(((Ax - BxLocal) ^ 2 + (Ay - By) ^ 2))
        ALocal = Math.Sqrt(((Ax - Bx) ^ 2 + (Ay - By) ^ 2))

        ' Zero lengths are bumped to 0.00001 to keep the division below finite.
        If CLocal = 0 Then CLocal = 0.00001
        If BLocal = 0 Then BLocal = 0.00001
        If ALocal = 0 Then ALocal = 0.00001

        'Law of cosines
        GetAngle = CSng(Acos(CSng((BLocal ^ 2 - CLocal ^ 2 - ALocal ^ 2) / (-2 * CLocal * ALocal))) * 180 / pi)
        'Elevation
        If Ay < By Then GetAngle = 360 - GetAngle

    End Function
    'Name: Acos
    Private Function Acos(ByVal X As Single) As Single

        'DESCRIPTION: inverse cos function

        If X > 0.99999 And X < 1.00001 Then
            ' Inputs within 0.00001 of 1 return 0, so rounding just above 1 does not reach the
            ' Sqrt.
            Acos = 0
        ElseIf X = -1 Then
            Acos = CSng(Math.PI)
        Else
            Acos = CSng(Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1))
        End If

    End Function
    'Name: MATH_PointIsInsidePolygon2Dinclusive
    Function MATH_PointIsInsidePolygon2Dinclusive(ByRef Vertices() As Tessellation.Vertex _
                                                 , ByRef TargetPoint As Tessellation.Vertex) As Boolean

        Dim i As Short, AdjacentIndex As Short

        'DESCRIPTION: Determines if a point lies within the given
        'polygon (2-dimensional).  If the point lies on an edge of the polygon,
        'true is returned.
        For i = 0 To UBound(Vertices)
            ' An edge hit counts as inside, checked with z. The edge from the last vertex back
            ' to the first is included, so the polygon closes implicitly.
            AdjacentIndex = CShort((i + 1) Mod (UBound(Vertices) + 1))
            If MATH_PointBetweenInclusive(TargetPoint, Vertices(i), Vertices(AdjacentIndex)) Then
                Return True
            End If
        Next i

        Return MATH_PointIsInsidePolygon2D(Vertices, TargetPoint)

    End Function
    'Name: MATH_PointIsInsidePolygon2D
    Function MATH_PointIsInsidePolygon2D(ByRef Vertices() As Tessellation.Vertex, ByRef TargetPoint As Tessellation.Vertex) As Boolean

        'Local
        Dim i As Short, AdjacentIndex As Short, Total As Single, CurrentEdgeStart As Tessellation.Vertex, CurrentEdgeEnd As Tessellation.Vertex

        'DESCRIPTION: Determines if a point lies within the given
        'polygon (2-dimensional).  It does not know if a point lies on an edge.

        'Assumes that antiplane (same z), so ignores z component.
        For i = 0 To UBound(Vertices)
            AdjacentIndex = CShort((i + 1) Mod (UBound(Vertices) + 1))
            CurrentEdgeStart.x = Vertices(i).x - TargetPoint.x
            CurrentEdgeStart.y = Vertices(i).y - TargetPoint.y
            CurrentEdgeEnd.x = Vertices(AdjacentIndex).x - TargetPoint.x
            CurrentEdgeEnd.y = Vertices(AdjacentIndex).y - TargetPoint.y
            Total = Total + PointIsInsidePolygon_Angle2d(CurrentEdgeStart, CurrentEdgeEnd)
        Next i
        'Test for result
        If Math.Abs(Total) < pi Then
            ' Inside, the turns add to about plus or minus 2*pi; outside they add to 0, so pi
            ' is the cutoff. Example: (0.5,0.5) in the unit square sees four quarter turns,
            ' 2*pi, and is inside.
            Return False
        Else
            Return True
        End If

    End Function
    'Name: PointIsInsidePolygon_Angle2d
    'Notes: Supporing function.  Done in 2 dimensions.  Angle between points 
    'Vector A = (Ax,Ay) B = (Bx,By):
    'theta = ArcCos[(A dot B)/(A x B)] = ArcCos[(Ax*Bx+Ay*By)/(Sqr(Ax^2+Ay^2)*Sqr(Bx^2+By^2))]
    'This function returns an angle beyween -pi and pi degrees.  If greater than pi, returns pi.
    'Same with dot product < -pi.
    Private Function PointIsInsidePolygon_Angle2d(ByRef p1 As Tessellation.Vertex, ByRef p2 As Tessellation.Vertex) As Single

        ' Returns the signed turn from p1's direction to p2's, folded into [-pi, pi]. Example:
        ' directions of 350 and 10 degrees give +20 degrees, not -340.
        Dim Total As Single

        Total = CSng(ArcTangent(p1.y, p1.x))
        Total = CSng(ArcTangent(p2.y, p2.x)) - Total

        Do While Total > pi
            ' 6.28318530717958 is 2*pi.
            Total = CSng(Total - 6.28318530717958)
        Loop
        Do While Total < -pi
            Total = CSng(Total + 6.28318530717958)
        Loop

        Return Total

    End Function
    'Notes: Supporting Function, Arc tangent function.
    Function ArcTangent(ByVal op As Double, ByVal ad As Double) As Double

        ' Angle of the vector (ad, op) in [0, 2*pi), counterclockwise from +x. Example: (1,-1)
        ' gives 7*pi/4 and (-1,-1) gives 5*pi/4.
        Dim ValTan As Double

        If ad = 0 Then
            If op > 0 Then
                ValTan = pi / 2
            Else
                ' The zero vector also lands here and yields 3*pi/2.
                ValTan = 3 * pi / 2
            End If
        Else
            ValTan = Math.Atan(op / ad)
            If ad < 0 Then
                ValTan = ValTan + pi
            ElseIf op < 0 Then
                ValTan = ValTan + 2 * pi
            End If
        End If

        Return ValTan

    End Function

    ''' <summary>
    ''' Each of the four edges must change exactly one coordinate, compared exactly, so only
    ''' rectangles aligned with the axes pass. A rectangle whose edges change two coordinates,
    ''' as on a sloped plane, returns False. Vertices are read 0-based.
    ''' </summary>
    Function MATH_SurfaceIsRectangular(ByRef Vertices() As Tessellation.Vertex, ByRef NumVertices As Integer) As Boolean

        'DESCRIPTION: Determines if a surface is a rectangular.

        Dim i As Short, j As Short, K1 As Short

        'Test to see all corners are 90 degrees
        If NumVertices <> 4 Then
            Return False
        Else
            For i = 0 To NumVertices - 1
                j = CShort((i + 1) Mod NumVertices)
                'Does the pair of corners match in this dimension
                K1 = 0
                If Vertices(i).x = Vertices(j).x Then K1 += CShort(1)
                If Vertices(i).y = Vertices(j).y Then K1 += CShort(1)
                If Vertices(i).z = Vertices(j).z Then K1 += CShort(1)
                If CInt(K1) <> 2 Then
                    'One pair has no corners matching
                    Return False
                End If
            Next i
        End If

        Return True

    End Function

    ''' <summary>
    ''' True only when all three share X or Y exactly and the target is strictly between the
    ''' ends on the other axis; any other arrangement returns False.
    ''' </summary>
    Function MATH_IsBetweenPoints(ByVal TargetPoint As RoofPoint, ByVal Point1 As RoofPoint, ByVal Point2 As RoofPoint) As Boolean

        If (TargetPoint.X = Point1.X) And (TargetPoint.X = Point2.X) Then
            'same X value
            If (TargetPoint.Y < Point1.Y) And (TargetPoint.Y > Point2.Y) Then Return True
            If (TargetPoint.Y > Point1.Y) And (TargetPoint.Y < Point2.Y) Then Return True
        ElseIf (TargetPoint.Y = Point1.Y) And (TargetPoint.Y = Point2.Y) Then
            'same Y value
            If (TargetPoint.X < Point1.X) AndAlso (TargetPoint.X > Point2.X) Then Return True
            If (TargetPoint.X > Point1.X) AndAlso (TargetPoint.X < Point2.X) Then Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Exact equality, and a shared X is tried before a shared Y. Example: Ref (0,5) with (0,1)
    ''' and (0,3) is True; with (0,1) and (0,7) it is False.
    ''' </summary>
    Function MATH_PointOnSameSide(ByVal RefPoint As RoofPoint, ByVal Point1 As RoofPoint, ByVal Point2 As RoofPoint) As Boolean

        Dim ReturnVal As Boolean = False

        'DESCRIPTION:
        'Determines if Point1 and Point2 are on the same
        'side of the RefPoint.  The other dimension is used
        'as a reference.  RefPoint is compared to Point1 and Point2
        'to see if they fall on the same side of the other dimension.
        'The two points must share a common line with the ref line to
        'return true.
        '
        'e.g. If X=X=X then compares Y.
        If RefPoint.X = Point1.X AndAlso RefPoint.X = Point2.X Then
            If Point1.Y < RefPoint.Y AndAlso Point2.Y < RefPoint.Y Then
                ReturnVal = True
            ElseIf Point1.Y > RefPoint.Y AndAlso Point2.Y > RefPoint.Y Then
                ReturnVal = True
            End If
        ElseIf RefPoint.Y = Point1.Y AndAlso RefPoint.Y = Point2.Y Then
            If Point1.X < RefPoint.X AndAlso Point2.X < RefPoint.X Then
                ReturnVal = True
            ElseIf Point1.X > RefPoint.X AndAlso Point2.X > RefPoint.X Then
                ReturnVal = True
            End If
        End If

        Return ReturnVal

    End Function

End Module
