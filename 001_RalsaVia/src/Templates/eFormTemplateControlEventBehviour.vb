' Event behaviours for a form template control; None is zero, the default.
Namespace Templates
    Public Enum eFormTemplateControlEventBehviour
        None
        Submit
        Validate
        Change
        Show
    End Enum
End Namespace
