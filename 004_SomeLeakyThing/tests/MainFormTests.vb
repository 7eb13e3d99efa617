''' <summary>
''' Drives MainForm through its menu and reads the program's private state by reflection. Open shows
''' the main form, clicks a named item, checks that exactly one maximized ToolStripForm child
''' appeared, closes it and returns it. Holders then reports whether each of four places still
''' refers to that closed form. The problem item should leave all four references and the solution
''' item none, while the collect item should let a weakly held object be reclaimed.
''' </summary>
<TestClass>
Public Class MainFormTests

    ''' <summary>
    ''' Covers shared and instance members of any visibility, so one lookup serves shared fields
    ''' read with owner Nothing and MainForm's instance field.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ' Reads a private field of the program by reflection, as the libraries do; owner is Nothing for a shared one.
    Private Shared Function Field(ByVal type As String, ByVal name As String, Optional ByVal owner As Object = Nothing) As Object
        Return GetType(MainForm).Assembly.GetType("SomeLeakyThing." & type).GetField(name, Flags).GetValue(owner)
    End Function

    Private Shared Sub Click(ByVal main As MainForm, ByVal item As String)
        ' Finds the item by name among the strip's top-level items; an unknown name gives Nothing,
        ' and the call then throws.
        main.MainMenuStrip.Items(item).PerformClick()
    End Sub

    ' The places that hold the form once it is closed: Common's field, MainForm's field, a handler on
    ' LeakyEvents.SomeEvent and a delegate in ToolStripForm's shared dictionary.
    Private Shared Function Holders(ByVal main As MainForm, ByVal form As ToolStripForm) As Boolean()
        ' An event's backing field is Nothing while no handler is attached, hence the IsNot
        ' Nothing guard below.
        Dim handlers As [Delegate] = CType(Field("LeakyEvents", "SomeEventEvent"), [Delegate])
        Dim entries As IDictionary = CType(Field("ToolStripForm", "infragisticsDictionary"), IDictionary)
        Return New Boolean() {
            Field("Common", "_frmSomeForm") Is form,
            Field("MainForm", "form", main) Is form,
            handlers IsNot Nothing AndAlso handlers.GetInvocationList().Any(Function(handler) handler.Target Is form),
            entries.Values.Cast(Of [Delegate])().Any(Function(handler) handler.Target Is form)}
    End Function

    Private Shared Function Open(ByVal main As MainForm, ByVal item As String) As ToolStripForm
        main.Show()
        Click(main, item)
        Assert.AreEqual(1, main.MdiChildren.Length)
        Dim form As ToolStripForm = CType(main.MdiChildren(0), ToolStripForm)
        Assert.AreEqual(FormWindowState.Maximized, form.WindowState)
        ' Closing before returning means Holders inspects the state left after the close.
        form.Close()
        Return form
    End Function

    <TestMethod>
    Public Sub ShowProblemLeavesTheClosedFormHeld()
        Dim main As New MainForm()
        Dim form As ToolStripForm = Open(main, "ShowProblemToolStripMenuItem")

        CollectionAssert.AreEqual(New Boolean() {True, True, True, True}, Holders(main, form))
    End Sub

    <TestMethod>
    Public Sub ShowSolutionReleasesTheClosedForm()
        Dim main As New MainForm()
        Dim form As ToolStripForm = Open(main, "ShowSolutionToolStripMenuItem")

        CollectionAssert.AreEqual(New Boolean() {False, False, False, False}, Holders(main, form))
    End Sub

    ''' <summary>
    ''' NoInlining keeps the object's only strong reference inside this frame, so nothing on the
    ''' test's stack holds it after return.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function Garbage() As WeakReference
        Return New WeakReference(New Object())
    End Function

    <TestMethod>
    Public Sub CollectReclaimsUnreferencedObjects()
        Dim main As New MainForm()
        Dim weak As WeakReference = Garbage()

        ' The assertion requires this click to have collected the object.
        Click(main, "CollectToolStripMenuItem")

        Assert.IsFalse(weak.IsAlive)
    End Sub

End Class
