' Declares a single parameterless Finish operation for implementing classes to provide.
Namespace UninstallWizard.Core
Friend Interface IFinishable
    Sub Finish()
End Interface
End Namespace
