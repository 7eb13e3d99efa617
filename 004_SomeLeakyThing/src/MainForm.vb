' MDI parent window whose menu items show the shared ToolStripForm with Common.Clean off or on,
' and force a full garbage collection.
Imports MemClean

Public Class MainForm
#Region " Declarations "

    ''' <summary>
    ''' Holds the last form shown, so it stays reachable from MainForm after it closes.
    ''' </summary>
    Private form As ToolStripForm

    Public Event ToolStripClosed As EventHandler(Of FormClosedEventArgs)

#End Region

    Private Sub ShowProblemToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowProblemToolStripMenuItem.Click

        Common.Clean = False

        ' If a form was already built, this returns that same instance and the flag set above is
        ' ignored.
        form = Common.frmSomeForm
        form.MdiParent = Me
        form.Show()
        form.WindowState = FormWindowState.Maximized

    End Sub

    Private Sub ShowSolutionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowSolutionToolStripMenuItem.Click

        ' Set before the form is first built, so that its Dispose cleans it through MemClean.
        Common.Clean = True

        form = Common.frmSomeForm
        form.MdiParent = Me
        form.Show()
        form.WindowState = FormWindowState.Maximized

    End Sub

    Private Sub CollectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CollectToolStripMenuItem.Click

        ' Collect, run pending finalizers, then collect again so objects released by finalizers
        ' are reclaimed too.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()

    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


    End Sub
End Class
