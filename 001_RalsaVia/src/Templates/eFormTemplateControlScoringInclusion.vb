' Scoring inclusion modes; Check is zero and so is the default.
Namespace Templates

    Public Enum eFormTemplateControlScoringInclusion
        Check
        Ignore
    End Enum
End Namespace
