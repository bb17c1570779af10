' Lets callers feed assessment actions to a history window and restore its placement and state
' without depending on the concrete form. InvokeRequired and Invoke let them run those calls on
' the thread that owns the window, and IsDisposed and FormClosed tell them when it is gone.
Namespace Classes
    Public Interface IAssessmentHistoryForm

        ReadOnly Property IsDisposed As Boolean

        Property WindowState As FormWindowState
        Property WindowInformation As WindowInformation

        Sub Add(a As Assessment.Action, s As Integer)

        Sub AddCurrentActions(ca As List(Of List(Of Assessment.Action)))

        Event FormClosed(sender As Object, e As FormClosedEventArgs)
        Sub Show()
        Sub BringToFront()
        Function Invoke([method] As [Delegate], ByVal params() As Object) As Object
        Function Invoke([method] As [Delegate]) As Object
        Function InvokeRequired() As Boolean
        Sub Dispose()
    End Interface
End Namespace
