' Stand-in for the 3D engine: the matrix arithmetic its meshes and camera share. Row vectors, as in
' Direct3D: a point p lands at p * M, and M = Scale * Rotation * Translation.
Namespace MTV3D65

    Friend Module Transform

        Friend Function Identity() As TV_3DMATRIX
            Identity.m11 = 1 : Identity.m22 = 1 : Identity.m33 = 1 : Identity.m44 = 1
        End Function

        Friend Function Multiply(ByVal a As TV_3DMATRIX, ByVal b As TV_3DMATRIX) As TV_3DMATRIX
            Dim x(,) As Single = ToArray(a), y(,) As Single = ToArray(b), r(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        r(i, j) += x(i, k) * y(k, j)
                    Next
                Next
            Next
            Return FromArray(r)
        End Function

        ''' <summary>Inverse of an affine matrix (last column 0, 0, 0, 1).</summary>
        Friend Function Inverse(ByVal m As TV_3DMATRIX) As TV_3DMATRIX
            Dim a(,) As Single = ToArray(m), r(3, 3) As Single
            Dim det As Double = a(0, 0) * (a(1, 1) * a(2, 2) - a(1, 2) * a(2, 1)) _
                              - a(0, 1) * (a(1, 0) * a(2, 2) - a(1, 2) * a(2, 0)) _
                              + a(0, 2) * (a(1, 0) * a(2, 1) - a(1, 1) * a(2, 0))
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    ' Cofactor of (j, i), transposed into place.
                    Dim r0 As Integer = (j + 1) Mod 3, r1 As Integer = (j + 2) Mod 3
                    Dim c0 As Integer = (i + 1) Mod 3, c1 As Integer = (i + 2) Mod 3
                    r(i, j) = CSng((a(r0, c0) * a(r1, c1) - a(r0, c1) * a(r1, c0)) / det)
                Next
            Next
            For j As Integer = 0 To 2
                r(3, j) = -(a(3, 0) * r(0, j) + a(3, 1) * r(1, j) + a(3, 2) * r(2, j))
            Next
            r(3, 3) = 1
            Return FromArray(r)
        End Function

        Friend Function RotationX(ByVal a As Single) As TV_3DMATRIX
            RotationX = Identity()
            RotationX.m22 = CSng(Math.Cos(a)) : RotationX.m23 = CSng(Math.Sin(a))
            RotationX.m32 = -RotationX.m23 : RotationX.m33 = RotationX.m22
        End Function

        Friend Function RotationY(ByVal a As Single) As TV_3DMATRIX
            RotationY = Identity()
            RotationY.m11 = CSng(Math.Cos(a)) : RotationY.m13 = -CSng(Math.Sin(a))
            RotationY.m31 = -RotationY.m13 : RotationY.m33 = RotationY.m11
        End Function

        Friend Function RotationZ(ByVal a As Single) As TV_3DMATRIX
            RotationZ = Identity()
            RotationZ.m11 = CSng(Math.Cos(a)) : RotationZ.m12 = CSng(Math.Sin(a))
            RotationZ.m21 = -RotationZ.m12 : RotationZ.m22 = RotationZ.m11
        End Function

        Friend Function FromQuaternion(ByVal q As TV_3DQUATERNION) As TV_3DMATRIX
            FromQuaternion = Identity()
            With FromQuaternion
                .m11 = 1 - 2 * (q.y * q.y + q.z * q.z) : .m12 = 2 * (q.x * q.y + q.z * q.w) : .m13 = 2 * (q.x * q.z - q.y * q.w)
                .m21 = 2 * (q.x * q.y - q.z * q.w) : .m22 = 1 - 2 * (q.x * q.x + q.z * q.z) : .m23 = 2 * (q.y * q.z + q.x * q.w)
                .m31 = 2 * (q.x * q.z + q.y * q.w) : .m32 = 2 * (q.y * q.z - q.x * q.w) : .m33 = 1 - 2 * (q.x * q.x + q.y * q.y)
            End With
        End Function

        ''' <summary>The quaternion of a pure rotation matrix; FromQuaternion turns it back.</summary>
        Friend Function ToQuaternion(ByVal m As TV_3DMATRIX) As TV_3DQUATERNION
            Dim q As TV_3DQUATERNION, s As Single
            With m
                If .m11 + .m22 + .m33 > 0 Then
                    s = CSng(2 * Math.Sqrt(1 + .m11 + .m22 + .m33))
                    q.w = s / 4 : q.x = (.m23 - .m32) / s : q.y = (.m31 - .m13) / s : q.z = (.m12 - .m21) / s
                ElseIf .m11 > .m22 And .m11 > .m33 Then
                    s = CSng(2 * Math.Sqrt(1 + .m11 - .m22 - .m33))
                    q.x = s / 4 : q.w = (.m23 - .m32) / s : q.y = (.m21 + .m12) / s : q.z = (.m31 + .m13) / s
                ElseIf .m22 > .m33 Then
                    s = CSng(2 * Math.Sqrt(1 + .m22 - .m11 - .m33))
                    q.y = s / 4 : q.w = (.m31 - .m13) / s : q.x = (.m21 + .m12) / s : q.z = (.m32 + .m23) / s
                Else
                    s = CSng(2 * Math.Sqrt(1 + .m33 - .m11 - .m22))
                    q.z = s / 4 : q.w = (.m12 - .m21) / s : q.x = (.m31 + .m13) / s : q.y = (.m32 + .m23) / s
                End If
            End With
            Return q
        End Function

        ''' <summary>The rotation that looks from Eye at Target with +Y kept up: rows right, up, forward.</summary>
        Friend Function LookAt(ByVal Eye As TV_3DVECTOR, ByVal Target As TV_3DVECTOR) As TV_3DMATRIX
            Dim f As TV_3DVECTOR = Normalize(Vector(Target.x - Eye.x, Target.y - Eye.y, Target.z - Eye.z))
            Dim r As TV_3DVECTOR = Normalize(Vector(f.z, 0, -f.x))
            Dim u As TV_3DVECTOR = Vector(f.y * r.z - f.z * r.y, f.z * r.x - f.x * r.z, f.x * r.y - f.y * r.x)
            LookAt = Identity()
            LookAt.m11 = r.x : LookAt.m12 = r.y : LookAt.m13 = r.z
            LookAt.m21 = u.x : LookAt.m22 = u.y : LookAt.m23 = u.z
            LookAt.m31 = f.x : LookAt.m32 = f.y : LookAt.m33 = f.z
        End Function

        Friend Function Vector(ByVal x As Single, ByVal y As Single, ByVal z As Single) As TV_3DVECTOR
            Vector.x = x : Vector.y = y : Vector.z = z
        End Function

        Friend Function Normalize(ByVal v As TV_3DVECTOR) As TV_3DVECTOR
            Dim l As Single = CSng(Math.Sqrt(v.x * v.x + v.y * v.y + v.z * v.z))
            If l = 0 Then Return v
            Return Vector(v.x / l, v.y / l, v.z / l)
        End Function

        ''' <summary>Transforms a point (W = 1) or, with Direction, a vector (W = 0).</summary>
        Friend Function Apply(ByVal v As TV_3DVECTOR, ByVal m As TV_3DMATRIX, Optional ByVal Direction As Boolean = False) As TV_3DVECTOR
            Dim w As Single = If(Direction, 0, 1)
            Return Vector(v.x * m.m11 + v.y * m.m21 + v.z * m.m31 + w * m.m41, _
                          v.x * m.m12 + v.y * m.m22 + v.z * m.m32 + w * m.m42, _
                          v.x * m.m13 + v.y * m.m23 + v.z * m.m33 + w * m.m43)
        End Function

        Private Function ToArray(ByVal m As TV_3DMATRIX) As Single(,)
            Return New Single(,) {{m.m11, m.m12, m.m13, m.m14}, {m.m21, m.m22, m.m23, m.m24}, _
                                  {m.m31, m.m32, m.m33, m.m34}, {m.m41, m.m42, m.m43, m.m44}}
        End Function

        Private Function FromArray(ByVal r(,) As Single) As TV_3DMATRIX
            Dim m As TV_3DMATRIX
            m.m11 = r(0, 0) : m.m12 = r(0, 1) : m.m13 = r(0, 2) : m.m14 = r(0, 3)
            m.m21 = r(1, 0) : m.m22 = r(1, 1) : m.m23 = r(1, 2) : m.m24 = r(1, 3)
            m.m31 = r(2, 0) : m.m32 = r(2, 1) : m.m33 = r(2, 2) : m.m34 = r(2, 3)
            m.m41 = r(3, 0) : m.m42 = r(3, 1) : m.m43 = r(3, 2) : m.m44 = r(3, 3)
            Return m
        End Function

    End Module

End Namespace
