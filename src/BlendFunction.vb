''' <summary>
''' Declares a four-byte blend settings structure with byte enums giving values for its fields, such
''' as 0 or 255 for constant alpha, plus integer show and full-screen flags, most single-bit so they
''' combine with Or.
''' </summary>
Public Structure BlendFunction
    Dim BlendOp As Byte
    Dim BlendFlags As Byte
    Dim SourceConstantAlpha As Byte
    Dim AlphaFormat As Byte
End Structure
Public Enum BlendOperation As Byte
    AC_SRC_OVER = 0
End Enum
Public Enum BlendFlags As Byte
    Zero = &H0
End Enum
Public Enum SourceConstantAlpha As Byte
    Transparent = 0
    Opaque = 255
End Enum
Public Enum AlphaFormat As Byte
    AC_SRC_ALPHA = 1
End Enum

Public Enum ShowWindowFlags As Integer
    SW_HIDE = 0
    SW_SHOW = 1
End Enum
Public Enum FullScreenFlags As Integer
    SwHide = &H0
    ShowTaskbar = &H1
    HideTaskbar = &H2
    ShowSipButton = &H4
    HideSipButton = &H8
    SwRestore = &H9
    ShowStartIcon = &H10
    HideStartIcon = &H20
End Enum
