''' <summary>
''' Wizard contracts: pages report completion and return permission, and the model pairs Prev, Next
''' and Close with checks and exposes its current page.
''' </summary>
Public Interface IWizardPageViewModel

    ReadOnly Property IsComplete As Boolean

    ReadOnly Property CanReturn As Boolean


End Interface


Public Interface IWizardViewModel

    Sub PageCompleted()
    Function CanPrev() As Boolean
    Sub Prev()
    Function CanNext() As Boolean
    Sub [Next]()
    ReadOnly Property CurrentPage As BaseWizardPage
    Function CanClose() As Boolean
    Sub Close(ByVal isClosing As Boolean)
End Interface
