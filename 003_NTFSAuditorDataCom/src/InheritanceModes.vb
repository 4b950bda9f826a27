' Inheritance filters of the permission and audit (SACL) Power Search: the values are the index of the
' wizard's radio buttons (frmPowerSearchWizard: 0 = both inherited and explicit, 1 = inherited only,
' 2 = explicit only) that 001 stores in AuditInfoSelection.InheritanceMode.

Public Enum AuditReportInheritanceModeEnum As Integer
    BothInheritedNotInheritedACEInOneColumnSet = 0
    InheritedACESeparateColumnSetEnabled = 1
    NotInheritedACESeparateColumnSetEnabled = 2
End Enum

Public Enum InheritanceMode As Integer
    AuditEntryAppliedToCurrentFolderSubFoldersAndFiles = 0
    AuditEntriesAppliedToSubFoldersAndFiles = 1
    AuditEntriesAppliedToThisFolderOnly = 2
End Enum
