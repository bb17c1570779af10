' Results placement values; 1 and 2 are separate bits, but the enum has no Flags attribute.
Namespace Templates
    Public Enum eFormTemplateControlResultsInclusion
        None = 0
        IncludeInResults = 1
        DisplayOnAssessmentSummary = 2
    End Enum
End Namespace
