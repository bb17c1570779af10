' Stream open modes; with no None member, an unset value reads as Encoding.
Namespace Classes

    Public Enum eImageStreamOpenType
        Encoding
        Decoding
    End Enum
End Namespace
