' Turns an ordered list of support points into a denser list of points, either along a natural
' cubic spline or along straight segments, with a given number of steps per segment. Each public
' function copies its input into the shared array pi and sets the shared counts. It then builds or
' sizes Pc and reads the result back one index at a time. All state lives in shared fields, so
' every call rebuilds pi and Pc, and calls on several threads use the same arrays.
Imports System.Drawing

Public Class Splines


    ''' <summary>
    ''' Holds the support points at indexes 0 to NPI, so NPI is the last index, not the count.
    ''' </summary>
    Private Shared pi() As P_Type
    Private Shared NPC&
    ''' <summary>
    ''' Holds the computed spline points; for a spline NPC becomes NPI times the step count, so Pc
    ''' has NPC+1 entries.
    ''' </summary>
    Private Shared Pc() As P_Type
    Private Shared NPI&
    Private Shared mZwischenPunkt&

    Private Shared Property NumZwischenpunkte() As Integer
        Get
            Return mZwischenPunkt
        End Get
        Set(ByVal Value As Integer)
            mZwischenPunkt = Value
            NPC = Value
        End Set
    End Property

    ''' <summary>
    ''' ReDim Preserve resizes pi to NPI+1 entries and keeps the points already stored.
    ''' </summary>
    Private Shared Property NumStützpunkte() As Integer
        Get
            Return NPI
        End Get
        Set(ByVal Value As Integer)
            NPI = Value
            ReDim Preserve pi(NPI)
        End Set
    End Property

    ''' <summary>
    ''' For n points and N steps the result has (n-1)*N+1 points. For example, 3 points with N=4
    ''' give 9 points, and the inputs land exactly at indexes 0, 4 and 8.
    ''' </summary>
    Shared Function CreateSpline(ByVal mPoints As List(Of tpStützpunkt), ByVal NumZwischenpunkte As Integer) As List(Of PointF)
        Dim anzPKT%
        Dim ret As New List(Of System.Drawing.PointF)
        ' Empty input returns an empty list before any shared state is changed.
        If mPoints.Count <= 0 Then Return ret
        mZwischenPunkt = NumZwischenpunkte
        NPC = mZwischenPunkt
        NPI = mPoints.Count - 1

        ReDim Preserve pi(NPI)

        For t% = 0 To mPoints.Count - 1
            SetPoint(t, mPoints(t).x, mPoints(t).y)
        Next
        CreateSplineKurve()
        anzPKT = mPoints.Count * NumZwischenpunkte
        Dim X, Y As Single

        For t% = 0 To (mPoints.Count - 1) * NumZwischenpunkte

            GetSplineKurve(t, X, Y)
            Dim pt As New PointF(X, Y)
            ret.Add(pt)
        Next
        Return ret
    End Function
    Shared Function CreateSpline(ByVal mPoints As List(Of System.Drawing.PointF), ByVal NumZwischenpunkte As Integer) As List(Of PointF)
        Dim anzPKT%
        Dim ret As New List(Of System.Drawing.PointF)
        If mPoints.Count <= 0 Then Return ret
        mZwischenPunkt = NumZwischenpunkte
        NPC = mZwischenPunkt
        NPI = mPoints.Count - 1

        ReDim Preserve pi(NPI)

        For t% = 0 To mPoints.Count - 1
            SetPoint(t, mPoints(t).X, mPoints(t).Y)
        Next
        CreateSplineKurve()
        anzPKT = mPoints.Count * NumZwischenpunkte
        Dim X, Y As Single

        For t% = 0 To (mPoints.Count - 1) * NumZwischenpunkte

            GetSplineKurve(t, X, Y)
            Dim pt As New PointF(X, Y)
            ret.Add(pt)
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Straight-line version: it returns the same (n-1)*N+1 points, each interpolated linearly
    ''' between two neighbouring support points.
    ''' </summary>
    Shared Function CreateLines(ByVal mPoints As List(Of tpStützpunkt), ByVal NumZwischenpunkte As Integer) As List(Of PointF)
        Dim anzPKT%
        Dim ret As New List(Of System.Drawing.PointF)

        If mPoints.Count <= 0 Then Return ret
        mZwischenPunkt = NumZwischenpunkte
        NPC = mZwischenPunkt
        NPI = mPoints.Count - 1
        ReDim Preserve pi(NPI)

        For t% = 0 To mPoints.Count - 1
            SetPoint(t, mPoints(t).x, mPoints(t).y)
        Next
        ' Only sizes Pc; GetLineKurve reads pi directly.
        CreateLineKurve()
        anzPKT = (mPoints.Count - 1) * NumZwischenpunkte + 1
        Dim X, Y As Single
        For t% = 0 To anzPKT - 1
            GetLineKurve(t, X, Y)
            Dim pt As New PointF(X, Y)
            ret.Add(pt)
        Next
        Return ret
    End Function
    Shared Function CreateLines(ByVal mPoints As List(Of System.Drawing.PointF), ByVal NumZwischenpunkte As Integer) As List(Of PointF)
        Dim anzPKT%
        Dim ret As New List(Of System.Drawing.PointF)

        If mPoints.Count <= 0 Then Return ret
        mZwischenPunkt = NumZwischenpunkte
        NPC = mZwischenPunkt
        NPI = mPoints.Count - 1
        ReDim Preserve pi(NPI)

        For t% = 0 To mPoints.Count - 1
            SetPoint(t, mPoints(t).X, mPoints(t).Y)
        Next
        CreateLineKurve()
        anzPKT = (mPoints.Count - 1) * NumZwischenpunkte + 1
        Dim X, Y As Single
        For t% = 0 To anzPKT - 1
            GetLineKurve(t, X, Y)
            Dim pt As New PointF(X, Y)
            ret.Add(pt)
        Next
        Return ret
    End Function

    Private Shared Sub SetPoint(ByVal Index%, ByVal X!, ByVal Y!)
        ' An X of exactly zero is stored as 0.0001; Y is stored unchanged.
        If X = 0.0F Then X = 0.0001F
        pi(Index).X = X
        pi(Index).Y = Y

    End Sub

    Private Shared Sub CreateSplineKurve()
        ' Any runtime error in here or in the spline math is skipped silently, leaving Pc partly
        ' filled instead of raising to the caller.
        On Error Resume Next
        ' A single support point yields a curve holding just that point.
        If NPI = 0 Then ReDim Pc(0) : Pc(0) = pi(0) : Exit Sub
        ' With NPI=2 and 4 steps, NPC becomes 8, so Pc gets 9 entries.
        NPC = NPI * mZwischenPunkt
        ReDim Pc(NPC)
        ' Arrays are reference types, so although Pc is passed ByVal, C_Spline writes straight
        ' into the shared array.
        C_Spline(pi, Pc)
    End Sub

    Private Shared Sub CreateLineKurve()
        ReDim Pc(NPC)
    End Sub

    Private Shared Function GetSplineKurve(ByVal Index%, ByRef Xx!, ByRef Yy!)
        ' An index outside Pc is swallowed, and Xx and Yy keep the values they had before the
        ' call.
        On Error Resume Next
        If Pc Is Nothing Then Return Nothing
        Xx = Pc(Index).X
        Yy = Pc(Index).Y
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the first Pc point lying within one unit of (X, Y) on both axes; if none matches, Xx
    ''' and Yy are left unchanged.
    ''' </summary>
    Private Shared Sub FindGeoPoint(ByVal X As Long, ByVal Y As Long, ByRef Xx As Single, ByRef Yy As Single)

        For t As Integer = 0 To Pc.Length - 1
            If X >= Pc(t).X - 1 And X <= Pc(t).X + 1 And Y >= Pc(t).Y - 1 And Y <= Pc(t).Y + 1 Then
                Xx = Pc(t).X
                Yy = Pc(t).Y
                Exit For
            End If
        Next

    End Sub
    Private Shared Sub GetLineKurve(ByVal Index%, ByRef Xx!, ByRef Yy!)
        Dim dX!, dY!, n%, k%
        ' Splits Index into segment k and step n. With 4 steps, Index 5 gives k=1 and n=1, which
        ' is a quarter of the way from pi(1) to pi(2).
        k = Int(Index / mZwischenPunkt)
        n = CInt(Index - k * mZwischenPunkt)
        If k + 1 < pi.Length Then
            dX = (pi(k + 1).X - pi(k).X) / mZwischenPunkt
            dY = (pi(k + 1).Y - pi(k).Y) / mZwischenPunkt

            Xx = CSng(pi(k).X + dX * n)
            Yy = CSng(pi(k).Y + dY * n)

        Else
            ' The final index (k is the last point) returns that support point exactly.
            Xx = pi(k).X
            Yy = pi(k).Y
        End If
    End Sub

    Private Shared Sub C_Spline(ByVal pi() As P_Type, ByVal Pc() As P_Type)
        On Error Resume Next

        Dim I&, J&, K&, M&
        Dim tI, tJ, h As Double
        Dim C(,) As P_Type
        M = pi.Length - 1
        K = Pc.Length - 1

        C = Find_CCof(pi, M + 1)


        Pc(0).X = pi(0).X
        Pc(0).Y = pi(0).Y

        ' Spreads the curve parameter evenly over [0,1]. With M=2 and K=8, I=5 gives tI=0.625,
        ' segment J=2 starting at tJ=0.5, and h=0.125. At I=4, h is 0, so the result is exactly
        ' pi(1).
        For I = 1 To K - 1
            tI = CDbl(I) / CDbl(K)
            J = Int(tI * M) + 1
            If J > M Then J = M
            tJ = CDbl(J - 1) / CDbl(M)
            h = tI - tJ
            Pc(I).X = C(4, J).X * h ^ 3 + C(3, J).X * h ^ 2 + C(2, J).X * h + C(1, J).X
            Pc(I).Y = C(4, J).Y * h ^ 3 + C(3, J).Y * h ^ 2 + C(2, J).Y * h + C(1, J).Y
        Next

        ' The endpoints are copied directly, so the curve always starts and ends on the first and
        ' last support points.
        Pc(K).X = pi(M).X
        Pc(K).Y = pi(M).Y


    End Sub

    ''' <summary>
    ''' Takes the point count as NPI and returns cubic coefficients per segment. Cof(1..4, i)
    ''' describe the piece from pi(i-1) to pi(i) in powers of the offset h.
    ''' </summary>
    Private Shared Function Find_CCof(ByVal pi() As P_Type, ByVal NPI As Long)
        On Error Resume Next
        Dim spalpha() As Double
        Dim spbeta() As Double
        Dim spgamma() As Double
        Dim spdelta() As P_Type
        Dim Mu() As P_Type
        Dim Cof(,) As P_Type
        Dim h As Double
        Dim i As Long
        ReDim Mu(NPI)


        ReDim spalpha(NPI)
        ReDim spbeta(NPI)
        ReDim spgamma(NPI)

        ReDim spdelta(NPI)

        ReDim Cof(4, NPI)

        ' The support points are taken as evenly spaced on [0,1], so each segment has length
        ' 1/(count-1).
        h = 1.0# / (NPI - 1)

        For i = 1 To NPI - 2
            spalpha(i) = 1.0#
            spbeta(i) = 4.0#
            spgamma(i) = 1.0#

        Next i
        For i = 1 To NPI - 2
            ' These are the right-hand sides of the 1-4-1 system for the second derivatives at the
            ' interior points.
            spdelta(i).X = 6 * (pi(i + 1).X - 2 * pi(i).X + pi(i - 1).X) / h / h
            spdelta(i).Y = 6 * (pi(i + 1).Y - 2 * pi(i).Y + pi(i - 1).Y) / h / h

        Next
        ' The solver fills Mu(1..count-2), where Mu(i) is the second derivative at interior point
        ' i.
        TRIDAG(spalpha, spbeta, spgamma, spdelta, Mu, NPI - 2)

        ' Shifts the solution up by one, starting from the top so nothing is overwritten. After
        ' this, Mu(j) belongs to point j-1.
        For i = 1 To NPI - 2
            Mu(NPI - i).X = Mu(NPI - 1 - i).X
            Mu(NPI - i).Y = Mu(NPI - 1 - i).Y
        Next i

        ' Zero second derivatives at both ends give a natural spline.
        Mu(1).X = 0
        Mu(NPI).X = 0
        Mu(1).Y = 0
        Mu(NPI).Y = 0

        For i = 1 To NPI - 1
            Cof(4, i).X = (Mu(i + 1).X - Mu(i).X) / 6 / h
            Cof(4, i).Y = (Mu(i + 1).Y - Mu(i).Y) / 6 / h
            Cof(3, i).X = Mu(i).X / 2
            Cof(3, i).Y = Mu(i).Y / 2
            Cof(2, i).X = (pi(i).X - pi(i - 1).X) / h - (2 * Mu(i).X + Mu(i + 1).X) * h / 6
            Cof(2, i).Y = (pi(i).Y - pi(i - 1).Y) / h - (2 * Mu(i).Y + Mu(i + 1).Y) * h / 6

            Cof(1, i).X = pi(i - 1).X
            Cof(1, i).Y = pi(i - 1).Y


        Next i

        Find_CCof = Cof

    End Function

    ''' <summary>
    ''' Thomas algorithm for a tridiagonal system over indexes 1 to NPI_2, solving X and Y in one
    ''' pass with a forward sweep and then back substitution.
    ''' </summary>
    Private Shared Sub TRIDAG(ByVal A() As Double, ByVal B() As Double, ByVal C() As Double, ByVal f() As P_Type, ByVal s() As P_Type, ByVal NPI_2 As Long)
        Dim i%
        Dim d#
        Dim GAMMA(NPI_2) As Double
        '------------------------------------------------------------------------
        '------------ Berechnung und Ausgabe der Koeffizienten  ''
        '------------------------------------------------------------------------

        If B(1) = 0.0# Then
            ' With two support points the caller never sets B(1), so it is zero and the solve is
            ' skipped. Mu stays zero and the segment becomes a straight line.
            Exit Sub
        End If
        d = B(1)
        s(1).X = f(1).X / d
        s(1).Y = f(1).Y / d
        For i = 2 To NPI_2
            GAMMA(i) = C(i - 1) / d
            d = B(i) - A(i) * GAMMA(i)
            ' A zero pivot stops the solve early and leaves s only partly computed.
            If d = 0 Then Exit Sub

            s(i).X = (f(i).X - A(i) * s(i - 1).X) / d
            s(i).Y = (f(i).Y - A(i) * s(i - 1).Y) / d
        Next i
        For i = NPI_2 - 1 To 1 Step -1
            s(i).X = s(i).X - GAMMA(i + 1) * s(i + 1).X
            s(i).Y = s(i).Y - GAMMA(i + 1) * s(i + 1).Y
        Next
    End Sub

    ''' <summary>
    ''' Points are kept in double precision while the spline is computed, and only become Single
    ''' when read back.
    ''' </summary>
    Private Structure P_Type
        Dim X#
        Dim Y#

    End Structure
End Class
