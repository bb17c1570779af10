' Frame kinds for an image stream; None is zero, the default.
Namespace Classes

    Public Enum eImageStreamFrameType
        None
        IFrame
        PFrame
    End Enum
End Namespace
