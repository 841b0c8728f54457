' The plug-in's two jobs, run as the host runs them: the command `test`, then the palette's button.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports ClassLibrary1
Imports Xunit
Imports acad_App = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' xUnit makes a new instance for each test and calls Dispose after it, so every open form is
''' disposed and each test finds only its own palette. The drawing under acad_App.DocumentManager is
''' shared and is not reset between tests.
''' </summary>
Public Class JobTests
    Implements IDisposable

    Private Shared Function Palettes() As List(Of Form)
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
    End Function

    Private Shared Function TestTab(palette As Form) As TabPage
        Return palette.Controls.OfType(Of TabControl)().Single().TabPages.Cast(Of TabPage)().Single(Function(page) page.Text = "Test")
    End Function

    <Fact>
    Public Sub TestShowsOnePaletteThenTheSameAgain()
        Dim command As New Class1()
        command.main()
        ' Single fails unless exactly one form is open, so the first main must create one palette.
        Dim palette = Palettes().Single()
        Assert.True(palette.Visible)
        Assert.IsType(Of UserControl1)(TestTab(palette).Controls.Cast(Of Control)().Single())

        command.main()
        ' Close from code raises FormClosing with CloseReason.UserClosing, so the stub cancels the
        ' close and only hides the window. The third main must show that same window again, not
        ' open a second one.
        palette.Close()
        Assert.False(palette.Visible)
        command.main()
        Assert.Same(palette, Palettes().Single())
        Assert.True(palette.Visible)
    End Sub

    <Fact>
    Public Sub ButtonAddsOneCommittedCircleAndUnlocks()
        Call New Class1().main()
        Dim button = TestTab(Palettes().Single()).Controls(0).Controls.OfType(Of Button)().Single(Function(b) b.Text = "Kreis zeichnen")
        Dim commandLine As New IO.StringWriter()
        Dim console = System.Console.Out
        ' Commit writes each added object through Console.WriteLine, so redirecting Console.Out
        ' captures the command line. The Finally restores it even if the click throws.
        System.Console.SetOut(commandLine)
        Try
            button.PerformClick()
        Finally
            System.Console.SetOut(console)
        End Try
        ' An exact match means one object was committed, not zero or two.
        Assert.Equal("Circle: center (0,0,0), normal (0,0,1), radius 100" & Environment.NewLine, commandLine.ToString())

        Dim db = acad_App.DocumentManager.MdiActiveDocument.Database
        Using trans = db.TransactionManager.StartTransaction()
            ' A ForWrite open with no DocumentLock throws only when the lock count is back to 0,
            ' so this shows that the button's lock was disposed.
            Assert.Throws(Of Exception)(Function() trans.GetObject(db.CurrentSpaceId, OpenMode.ForWrite))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each palette In Palettes()
            palette.Dispose()
        Next
    End Sub
End Class
