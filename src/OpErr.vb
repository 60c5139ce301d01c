''' <summary>
''' Numbers for ErrMsg.ErrCall, each named for the case whose text it gives.
''' </summary>
Public Enum OpErr
    ER_NOTFOUND = 3
    ER_OPEN = 4
    ER_NOTEXT = 7
    ER_NOIDEN = 8
End Enum
