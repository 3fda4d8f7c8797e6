' Stand-in for Office's shared types (Microsoft.Office.Core): the enumerations the add-ins and
' the Excel, PowerPoint and Word stand-ins name, with Office's values.
Namespace Microsoft.Office.Core

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
        msoTriStateMixed = -2
    End Enum

    Public Enum MsoShapeType
        msoAutoShape = 1
        msoCallout = 2
        msoGroup = 6
        msoEmbeddedOLEObject = 7
        msoLinkedOLEObject = 10
        msoPicture = 13
        msoPlaceholder = 14
        msoTextEffect = 15
        msoTextBox = 17
        msoTable = 19
    End Enum

End Namespace
