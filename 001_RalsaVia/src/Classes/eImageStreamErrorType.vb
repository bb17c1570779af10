' Error categories for an image stream, with None at default zero.
Namespace Classes
    Public Enum eImageStreamErrorType
        None
        File
        Encoding
        Decoding
    End Enum
End Namespace
