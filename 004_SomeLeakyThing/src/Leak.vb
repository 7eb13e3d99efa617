' Hands out one lazily built ToolStripForm. Common.frmSomeForm asks SomeFactory, whose IModule
' object returns SomeModule.frmSomeForm, and that property builds the form on its first read.
' Common.Clean is passed only to that first construction, so its value at that moment fixes the
' form's mode.
Imports MemClean

Module Common

    Public Clean As Boolean = False

    Public Property frmSomeForm As Object
        Get
            Return SomeFactory.CheckForForm
        End Get
        Set(ByVal value As Object)
            _frmSomeForm = value
        End Set
    End Property
    Dim _frmSomeForm As Object

End Module

Module SomeModule

    Friend Property frmSomeForm() As ToolStripForm
        Get
            If (_frmSomeForm Is Nothing) Then
                ' Common.Clean is read only here, so changing it after the form exists does not
                ' affect that form.
                _frmSomeForm = New ToolStripForm(Common.Clean)
                ' Both modules' fields now reference the same instance.
                Common.frmSomeForm = _frmSomeForm
            End If
            Return _frmSomeForm
        End Get
        Set(ByVal value As ToolStripForm)
            _frmSomeForm = value
        End Set
    End Property
    Dim _frmSomeForm As ToolStripForm

End Module

Module LeakyEvents

    Public Event SomeEvent As EventHandler

End Module

Public Class SomeFactory
    Shared Sub New()
        ' Runs before any shared member is first used, so CheckForForm finds SomeObjects already
        ' set.
        SomeObjects = New OjectCreator
    End Sub

    Public Shared SomeObjects As IModule = Nothing

    Public Shared Function CheckForForm() As Object
        Return SomeObjects.GetForm("frmSomeForm")
    End Function

End Class

Public Class OjectCreator
    Implements IModule

#Region "Implementation of IModule"
    Public Function GetForm(ByVal sName As String) As Object Implements IModule.GetForm
        ' Both branches return the same form, so the name passed in does not change the result.
        Select Case sName.ToLower
            Case "frmSomeform"
                Return SomeModule.frmSomeForm
            Case Else
                Return SomeModule.frmSomeForm
        End Select
    End Function

#End Region

End Class
