' Defines four connection kinds, implicitly numbered 0 to 3 in declaration order.
Namespace OpConBase
Public Enum enumConnectionType
    Print
    Info
    Design
    ImageManager
End Enum
End Namespace
