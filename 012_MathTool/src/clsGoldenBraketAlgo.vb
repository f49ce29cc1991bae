' Finds a local minimum of a one-variable function whose values all come from the inherited
' mEvaluate. Start treats XMin and XMax as two starting abscissas, so both must be set first.
' mnbrak walks downhill to a triple ax, bx, cx whose middle value is lowest, and golden shrinks
' that bracket by golden-section steps until its width is within mTol of the interior points'
' size. The minimizing abscissa goes into mVar before JobDone is called.
Imports System.Math
Public Class clsGoldenBraketAlgo
    Inherits clsBase1DOptimAlgo
    Friend maX As Double
    Friend mbX As Double
    Friend mFa As Double
    Friend mFb As Double
    Public Property XMin() As Double
        Get
            Return maX
        End Get
        Set(ByVal value As Double)
            maX = value
        End Set
    End Property
    Public Property XMax() As Double
        Get
            Return mbX
        End Get
        Set(ByVal value As Double)
            mbX = value
        End Set
    End Property
    Sub New(ByVal evaProc As EvaluationProc)
        MyBase.New(evaProc)
    End Sub

    Sub Start()
        Dim ax As Double, bx As Double, cx As Double
        Dim fa As Double, fb As Double, fc As Double
        Dim golden As Double, xMinimum As Double
        ax = maX : bx = mbX
        Call mnbrak(ax, bx, cx, fa, fb, fc)
        golden = Me.golden(ax, bx, cx, xMinimum)
        mVar = xMinimum
        JobDone()
    End Sub

#Region "private functions"
    'mnbrak methods
    Private Function CalculateM(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Return (y2 - y1) / (x2 - x1)
    End Function
    'end mnbrak methods

    Private Sub mnbrak(ByRef ax As Double, ByRef bx As Double, ByRef cx As Double, ByRef fa As Double, ByRef fb As Double, ByRef fc As Double)
        ' GOLD is the expansion ratio between trial steps, GLIMIT caps how far a parabolic step
        ' may go past cx, and TINY keeps the parabola's denominator nonzero.
        Const GOLD As Double = 1.618034, GLIMIT As Double = 100.0, TINY As Double = 1.0E-20
        fa = mEvaluate(ax)
        fb = mEvaluate(bx)
        ' After the swap, f falls from ax to bx, so cx continues downhill; ax=0 and bx=1 give
        ' cx=2.618.
        If fb > fa Then
            SWAP(ax, bx)
            SWAP(fb, fa)
        End If
        cx = bx + GOLD * (bx - ax)
        fc = mEvaluate(cx)
        While (fb > fc)
            Dim r As Double, q As Double, u As Double, fu As Double, ulim As Double
            r = (bx - ax) * (fb - fc)
            q = (bx - cx) * (fb - fa)
            ' u is the vertex of the parabola through the three current points.
            u = bx - ((bx - cx) * q - (bx - ax) * r) / _
                (2.0 * SIGN(Math.Max(Abs(q - r), TINY), q - r))
            ulim = bx + GLIMIT * (cx - bx)
            ' When u lies between bx and cx, fu below fc gives the bracket (bx,u,cx), while fu
            ' above fb gives (ax,bx,u).
            If (bx - u) * (u - cx) > 0.0 Then
                fu = mEvaluate(u)
                If fu < fc Then
                    ax = bx
                    bx = u
                    fa = fb
                    fb = fu
                    Exit Sub
                ElseIf fu > fb Then
                    cx = u
                    fc = fu
                    Exit Sub
                End If
                u = cx + GOLD * (cx - bx)
                fu = mEvaluate(u)
            ElseIf (cx - u) * (u - ulim) > 0.0 Then
                fu = mEvaluate(u)
                If fu < fc Then
                    shft3(bx, cx, u, cx + GOLD * (cx - bx))
                    shft3(fb, fc, fu, mEvaluate(u))
                End If
            ElseIf (u - ulim) * (ulim - cx) >= 0.0 Then
                u = ulim
                fu = mEvaluate(u)
            Else
                u = cx + GOLD * (cx - bx)
                fu = mEvaluate(u)
            End If
            shft3(ax, bx, cx, u)
            shft3(fa, fb, fc, fu)
        End While
    End Sub


    'golden method
    Private Function golden(ByVal ax As Double, ByVal bx As Double, ByVal cx As Double, ByRef xMinimum As Double) As Double
        ' C=1-R places each new trial point in the larger segment so that segment ratios stay
        ' golden.
        Const R As Double = 0.61803399
        Const C As Double = 1.0 - R
        Dim f1 As Double, f2 As Double, x0 As Double, x1 As Double, x2 As Double, x3 As Double
        x0 = ax
        x3 = cx
        If Abs(cx - bx) > Abs(bx - ax) Then
            x1 = bx
            x2 = bx + C * (cx - bx)
        Else
            x2 = bx
            x1 = bx - C * (bx - ax)
        End If
        f1 = mEvaluate(x1)
        f2 = mEvaluate(x2)
        ' Each pass drops the end beside the higher of f1 and f2 and costs one new evaluation; the
        ' loop stops when the bracket is narrower than mTol*(|x1|+|x2|).
        While (Abs(x3 - x0) > mTol * (Math.Abs(x1) + Math.Abs(x2)))
            If f2 < f1 Then
                shft3(x0, x1, x2, R * x2 + (1.0 - R) * x3)
                shft2(f1, f2, mEvaluate(x2))
            Else
                shft3(x3, x2, x1, R * x1 + (1.0 - R) * x0)
                shft2(f2, f1, mEvaluate(x1))
            End If
        End While
        If f1 < f2 Then
            xMinimum = x1
            Return f1
        Else
            xMinimum = x2
            Return f2
        End If
    End Function
    'end golden method 


    Private Sub SWAP(ByRef a As Double, ByRef b As Double)
        Dim temp As Object
        temp = a : a = b : b = temp
    End Sub
    ''' <summary>
    ''' Returns a with the sign of b, given a non-negative a as mnbrak passes it.
    ''' </summary>
    Private Function SIGN(ByVal a As Double, ByVal b As Double) As Double
        If b < 0.0 Then a = a * -1.0
        Return a
    End Function
    ''' <summary>
    ''' Shifts values left, so a takes b, b takes c and c takes d.
    ''' </summary>
    Private Sub shft3(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByVal d As Double)
        a = b
        b = c
        c = d
    End Sub
    Private Sub shft2(ByRef a As Double, ByRef b As Double, ByVal c As Double)
        a = b
        b = c
    End Sub
#End Region
End Class
