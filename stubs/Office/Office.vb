' Stand-in for the Office core interop (Microsoft.Office.Core): the enumerations the player kernel
' uses, with Office's values.
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoShapeType
        msoChart = 3
        msoLinkedOLEObject = 10
        msoLinkedPicture = 11
        msoOLEControlObject = 12
        msoPicture = 13
        msoMedia = 16
    End Enum
End Namespace
