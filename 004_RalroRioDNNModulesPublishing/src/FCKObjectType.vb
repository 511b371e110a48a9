''' <summary>
''' Four kinds of object, numbered 1 to 4, so the default value 0 matches no member.
''' </summary>
Public Enum FCKObjectType
    FCKUpFolder = 1
    FCKnormalFolder = 2
    FCKImage = 3
    FCKFlash = 4
End Enum
