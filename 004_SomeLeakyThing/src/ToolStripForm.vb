' A form that, when constructed, allocates a large BigObject and attaches handlers to its private
' events and to LeakyEvents.SomeEvent. It also stores three new handler delegates in a dictionary
' shared by every instance. On close, unless built with Clean set, it clears
' SomeModule.frmSomeForm.
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class ToolStripForm

    Private Clean As Boolean

    Private bigObject As BigObject

    Private Event SomeEvent1 As EventHandler
    Private Event SomeEvent2 As EventHandler
    Private SomeDelegate As EventHandler

    Private SomeDictionary As Dictionary(Of String, String)

    ''' <summary>
    ''' Shared by all instances. Its keys are fresh Guids, so Add never throws on a duplicate key.
    ''' </summary>
    Private Shared infragisticsDictionary As New System.Collections.Specialized.HybridDictionary()

    Public Sub New(ByVal Clean As Boolean)

        bigObject = Nothing

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Clean = Clean

        bigObject = New BigObject()

        ' Both private events route to the same empty handler, and neither is raised in this
        ' class.
        AddHandler SomeEvent1, AddressOf ToolStripComboBox1_SelectedIndexChanged
        AddHandler SomeEvent2, AddressOf ToolStripComboBox1_SelectedIndexChanged

        SomeDelegate = New EventHandler(AddressOf ToolStripForm_FormClosed)
        infragisticsDictionary.Add(Guid.NewGuid(), SomeDelegate)

        infragisticsDictionary.Add(Guid.NewGuid(), New EventHandler(AddressOf ToolStripComboBox1_SelectedIndexChanged))
        infragisticsDictionary.Add(Guid.NewGuid(), New EventHandler(AddressOf ToolStripForm_FormClosed))

        SomeDictionary = New Dictionary(Of String, String)
        SomeDictionary.Add("0", "XXX")

        ' Subscribes this instance's empty handler to LeakyEvents.SomeEvent.
        AddHandler LeakyEvents.SomeEvent, AddressOf SomeForm_SomeEventHandler

    End Sub

    Private Sub SomeForm_SomeEventHandler(ByVal sender As System.Object, ByVal args As System.EventArgs)
    End Sub

    Private Sub ToolStripComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
    End Sub


    Public Sub ToolStripForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' When Clean is True, closing leaves SomeModule.frmSomeForm unchanged.
        If Clean Then
            Return
        End If

        SomeModule.frmSomeForm = Nothing
    End Sub
End Class

Friend Class BigObject
    Private big As String = Nothing

    Public Sub New()
        ' Builds a string of 10 * 1024 * 1024 = 10,485,760 spaces.
        big = Space(10 * 1024 * 1024)
    End Sub
End Class
