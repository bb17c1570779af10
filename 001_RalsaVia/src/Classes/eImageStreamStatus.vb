' Image stream states; Error is bracketed because it is a keyword.
Namespace Classes

    Public Enum eImageStreamStatus
        None
        OpenForEncoding
        OpenForDecoding
        [Error]
    End Enum
End Namespace
