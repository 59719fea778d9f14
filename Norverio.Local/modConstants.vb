Option Explicit On

''' <summary>
''' TripleDES material: a 24-byte communication key, its 8-byte IV, and an 8-byte file IV.
''' </summary>
Friend Module modConstants
    ' Placeholder values
    Friend COMMKEY As Byte() = New Byte(23) {}
    Friend COMMIV As Byte() = New Byte(7) {}
    Friend LICIV As Byte() = New Byte(7) {}

End Module
