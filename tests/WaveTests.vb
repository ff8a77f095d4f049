Public Class WaveTests

    <Fact>
    Public Sub Hyper_TakesTheFirstFormulaUpToHOverDOf055AndTheSecondAbove()
        Dim w As New Wave
        w.Hyper(10.0, 1.0, 2.0)       ' H/d = 0.5, the comment's example
        Assert.Equal(5.571, w.K, 3)
        Assert.Equal(1.0 / w.K, w.Delta, 10)
        Assert.Equal(1.0, w.L / (w.C * 10.0), 2)     ' in one period the wave travels one wave length
        w.Hyper(10.0, 1.1, 2.0)       ' H/d = 0.55 exactly: still the first formula
        Assert.Equal(5.54, w.K, 3)
        w.Hyper(10.0, 1.2, 2.0)       ' H/d = 0.6: the second formula
        Assert.Equal(5.564, w.K, 3)
    End Sub

    <Fact>
    Public Sub GetZ_IsHMinusDeltaAtTheCrestAndTendsToMinusDeltaFarAway()
        Dim w As New Wave
        w.Hyper(10.0, 1.0, 2.0)
        w.GetZ(10.0, 1.0, 2.0, 0, 0, 0.0, 0.0, w.C, w.L, w.K, w.Delta)
        Assert.Equal(1.0 - w.Delta, w.retZ, 6)
        w.GetZ(10.0, 1.0, 2.0, 5000, 0, 0.0, 0.0, w.C, w.L, w.K, w.Delta)
        Assert.Equal(-w.Delta, w.retZ, 6)
        ' The crest travels toward -x at speed C: it reaches x = -20 after 20 / C seconds.
        w.GetZ(10.0, 1.0, 2.0, -20, 0, 0.0, 20.0 / w.C, w.C, w.L, w.K, w.Delta)
        Assert.Equal(1.0 - w.Delta, w.retZ, 6)
    End Sub

End Class
