' Sets up a built-in audio template whose constructor assigns an icon and the name "Audio";
' BuiltIn returns True.
Namespace Templates
<Serializable()> _
Public Class AudioTemplate
    Inherits MultiMediaTemplate
    Public Sub New()
        MyBase.New()
        Me.Icon = My.Resources.audio80
        Me.Name = "Audio"
    End Sub
    Public Overrides ReadOnly Property BuiltIn() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
