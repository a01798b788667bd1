''' <summary>
''' Defines eight named action codes with explicit integer values one through eight.
''' </summary>
Public Enum LogActionType
    Dangnhap = 1
    Dangxuat = 2
    ThemTKN = 3
    SuaTKN = 4
    XoaTKN = 5
    ThemTKX = 6
    SuaTKX = 7
    XoaTKX = 8
End Enum
