Public Module CoreGlobal
    ''' <summary>
    ''' The shared file, folder and error helpers of the Common library.
    ''' </summary>
    Public CoreLogEvent As New Utilities.Common.CoreEventLog()

    ''' <summary>
    ''' 表達回傳值
    ''' Value of Boolean may be: eRET_VAL.OK, eRET_VAL.NOK, eRET_VAL.Ex
    ''' </summary>
    ''' <remarks>作為Function回傳值</remarks>
    Public Enum eRET_VAL As Integer
        ''' <summary>
        ''' OK and NOK stand for True and False, and Ex marks a caught exception.
        ''' </summary>
        Ex = 0  ' Exception
        NOK = 1 ' Return False
        OK = 2  ' Return True
        Empty = 3
        Number = 4
    End Enum

End Module
