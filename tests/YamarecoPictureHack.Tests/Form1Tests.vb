Public Class Form1Tests
    <Fact>
    Public Sub ExitStoresBoundsAndNextStartRestoresThem()
        Run(Sub()
                Dim main = StartForm1()
                main.Bounds = New Rectangle(40, 50, 700, 500)
                main.終了XToolStripMenuItem.PerformClick()
                Assert.True(main.IsDisposed)
                Dim again = StartForm1()
                Assert.Equal(New Rectangle(40, 50, 700, 500), again.Bounds)
            End Sub)
    End Sub
End Class
