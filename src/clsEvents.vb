''' <summary>
''' Holds the fixed set of host event names as a shared string array, so it can be read without
''' creating an instance. The names cover program lifecycle and focus, form creation, DVD selection
''' and editing, moves between collections including ten numbered custom collections from 0 through
''' 9, loans, flags, backup and restore, and database open and close. Because the field is public,
''' shared and not read-only, any code can replace the array or change its elements. Every other
''' code reading it then sees that change.
''' </summary>
Public Class clsEvents
    Public Shared Events() As String = {"Exception", "PluginUnloading", "CustomMenuClick", "CustomPluginOptions",
                                        "ProgramLoaded", "ProgramMinimized", "ProgramRestored", "ProgramGotFocus",
                                        "ProgramLostFocus", "ProgramLayoutSaving", "ProgramLayoutLoaded",
                                        "FormCreated", "FormDestroyed", "HostWindowClosed",
                                        "DVDSelected", "DVDEditStart", "DVDEditSave", "DVDEditSaveNoChanges",
                                        "DVDEditCancel", "DVDMovedToOwned", "DVDMovedToOrdered",
                                        "DVDMovedToWishList", "DVDImagesChanged", "DVDWatched",
                                        "DVDLoaned", "DVDDueDateChanged", "DVDReturned", "DVDHistoryEdited",
                                        "DVDTagsChanged", "DVDAdded", "DVDRemoved", "DVDRefreshed",
                                        "DVDImagesRefreshed", "DVDMovedToCustom0", "DVDMovedToCustom1", "DVDMovedToCustom2",
                                        "DVDMovedToCustom3", "DVDMovedToCustom4", "DVDMovedToCustom5", "DVDMovedToCustom6",
                                        "DVDMovedToCustom7", "DVDMovedToCustom8", "DVDMovedToCustom9", "DVDPersonalized",
                                        "DVDCastEntrySelected", "DVDCrewEntrySelected", "DVDReviewed",
                                        "DVDPersonalizeShown", "DVDPersonalizedAddition", "DVDFlagged", "DVDUnflagged",
                                        "BulkFlagOperationStart", "BulkFlagOperationEnd", "SortOrderChanged",
                                        "CollectionListChanged", "ThemeChanged", "BackupStarting", "BackupFinished",
                                        "BackupCancelled", "RestoreStarting", "RestoreFinished", "RestoreCancelled",
                                        "DatabaseOpened", "DatabaseClosed"}

End Class
