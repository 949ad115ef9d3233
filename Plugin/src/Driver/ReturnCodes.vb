''' <summary>
''' 処理結果コード. The drivers name success (0) in several ways; each name is given here, all
''' with this one value.
''' </summary>
Public Enum ReturnValue
    Ok = 0
End Enum

Namespace Driver

    Public Module ReturnCodes
        Public Const ReturnCode_OK As Integer = ReturnValue.Ok
        Public Const RETURN_SUCCESS As Integer = ReturnValue.Ok
        Public Const RET_SUCCESS As Integer = ReturnValue.Ok
        Public Const ERR_NOERROR As Integer = ReturnValue.Ok
    End Module

    Public Enum InstError
        NONE = ReturnValue.Ok
    End Enum

End Namespace
