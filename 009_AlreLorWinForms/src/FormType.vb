' Enumerates how a form is hosted: SDI, MDI child, MDI parent, or undefined.
Imports System.Windows.Forms.Design
Imports AlreLor.ApplicationBuildingBlocks


Public Enum FormType
    Undefined
    SDI
    MDIChild
    MDIParent
End Enum
