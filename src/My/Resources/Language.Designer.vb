Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Language
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PriveTro.Language", GetType(Language).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property AboutPriveTro() As String
            Get
                Return ResourceManager.GetString("AboutPriveTro", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ApplicationEventLogFull() As String
            Get
                Return ResourceManager.GetString("ApplicationEventLogFull", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AreYouSure() As String
            Get
                Return ResourceManager.GetString("AreYouSure", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AreYouSureYouWantToDelete() As String
            Get
                Return ResourceManager.GetString("AreYouSureYouWantToDelete", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AutomaticSynchronization() As String
            Get
                Return ResourceManager.GetString("AutomaticSynchronization", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AutomaticSynchronizationDisabled() As String
            Get
                Return ResourceManager.GetString("AutomaticSynchronizationDisabled", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AutomaticSynchronizationEnabled() As String
            Get
                Return ResourceManager.GetString("AutomaticSynchronizationEnabled", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AutoSyncDisabled() As String
            Get
                Return ResourceManager.GetString("AutoSyncDisabled", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AutoSyncInManual() As String
            Get
                Return ResourceManager.GetString("AutoSyncInManual", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BackupBookmarks() As String
            Get
                Return ResourceManager.GetString("BackupBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BackupFileSuccessful() As String
            Get
                Return ResourceManager.GetString("BackupFileSuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_AreYouSure() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_AreYouSure", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_DataOverWritten() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_DataOverWritten", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_Line1() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_Line1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_Line2() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_Line2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_Line3() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_Line3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_Line4() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_Line4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property bmsTools_RestoreMsg_Line5() As String
            Get
                Return ResourceManager.GetString("bmsTools_RestoreMsg_Line5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarkEditingFunctionsRequireIE() As String
            Get
                Return ResourceManager.GetString("BookmarkEditingFunctionsRequireIE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarkFoundOnThePriveTroServer() As String
            Get
                Return ResourceManager.GetString("BookmarkFoundOnThePriveTroServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarkIsNotProperlyFormed() As String
            Get
                Return ResourceManager.GetString("BookmarkIsNotProperlyFormed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarkNotProperlyFormed() As String
            Get
                Return ResourceManager.GetString("BookmarkNotProperlyFormed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarksAlreadyStored() As String
            Get
                Return ResourceManager.GetString("BookmarksAlreadyStored", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarksBeingSynchronized() As String
            Get
                Return ResourceManager.GetString("BookmarksBeingSynchronized", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BookmarksHaveBeenDetected() As String
            Get
                Return ResourceManager.GetString("BookmarksHaveBeenDetected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroHasBeenNotified() As String
            Get
                Return ResourceManager.GetString("PriveTroHasBeenNotified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroHasFinishedSynchronizing() As String
            Get
                Return ResourceManager.GetString("PriveTroHasFinishedSynchronizing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroHasUpdatesPending() As String
            Get
                Return ResourceManager.GetString("PriveTroHasUpdatesPending", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroNotice() As String
            Get
                Return ResourceManager.GetString("PriveTroNotice", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroProcessingBookmarks() As String
            Get
                Return ResourceManager.GetString("PriveTroProcessingBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroToolbar() As String
            Get
                Return ResourceManager.GetString("PriveTroToolbar", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PriveTroWarning() As String
            Get
                Return ResourceManager.GetString("PriveTroWarning", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property btnCleanClickMsg_AreYouSure() As String
            Get
                Return ResourceManager.GetString("btnCleanClickMsg_AreYouSure", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property btnCleanClickMsg_Line1() As String
            Get
                Return ResourceManager.GetString("btnCleanClickMsg_Line1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property btnCleanClickMsg_Line2() As String
            Get
                Return ResourceManager.GetString("btnCleanClickMsg_Line2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property btnCleanClickMsg_Line3() As String
            Get
                Return ResourceManager.GetString("btnCleanClickMsg_Line3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property btnCleanClickMsg_Line4() As String
            Get
                Return ResourceManager.GetString("btnCleanClickMsg_Line4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BuildingMasterBookmarkset() As String
            Get
                Return ResourceManager.GetString("BuildingMasterBookmarkset", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CalculatingTheNumberOfBookmarks() As String
            Get
                Return ResourceManager.GetString("CalculatingTheNumberOfBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CannotProperlyCast() As String
            Get
                Return ResourceManager.GetString("CannotProperlyCast", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChangesMayHaveOccured() As String
            Get
                Return ResourceManager.GetString("ChangesMayHaveOccured", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Chinese() As String
            Get
                Return ResourceManager.GetString("Chinese", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CleaningServerBookmarks() As String
            Get
                Return ResourceManager.GetString("CleaningServerBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Connecting() As String
            Get
                Return ResourceManager.GetString("Connecting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ContactingServer() As String
            Get
                Return ResourceManager.GetString("ContactingServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Czech() As String
            Get
                Return ResourceManager.GetString("Czech", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Danish() As String
            Get
                Return ResourceManager.GetString("Danish", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DifferencesDetectedInBookmarkSets() As String
            Get
                Return ResourceManager.GetString("DifferencesDetectedInBookmarkSets", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Downloading() As String
            Get
                Return ResourceManager.GetString("Downloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DownloadingBookmarksFromServer() As String
            Get
                Return ResourceManager.GetString("DownloadingBookmarksFromServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Dutch() As String
            Get
                Return ResourceManager.GetString("Dutch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EmptyBookmarkFoundInOperaHotlist() As String
            Get
                Return ResourceManager.GetString("EmptyBookmarkFoundInOperaHotlist", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property English() As String
            Get
                Return ResourceManager.GetString("English", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExitPriveTro() As String
            Get
                Return ResourceManager.GetString("ExitPriveTro", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FailedToConnectToBookmarksSyncServer() As String
            Get
                Return ResourceManager.GetString("FailedToConnectToBookmarksSyncServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FindDeadLinks() As String
            Get
                Return ResourceManager.GetString("FindDeadLinks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FindDuplicateLinks() As String
            Get
                Return ResourceManager.GetString("FindDuplicateLinks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FirefoxBookmarksHTMLFoundMissing() As String
            Get
                Return ResourceManager.GetString("FirefoxBookmarksHTMLFoundMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FirefoxProxySettingsUnavailable() As String
            Get
                Return ResourceManager.GetString("FirefoxProxySettingsUnavailable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FlushingIEBookmarks() As String
            Get
                Return ResourceManager.GetString("FlushingIEBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property French() As String
            Get
                Return ResourceManager.GetString("French", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FreshenPriveTroServer() As String
            Get
                Return ResourceManager.GetString("FreshenPriveTroServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property German() As String
            Get
                Return ResourceManager.GetString("German", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString("Help", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HideNotifyIcon() As String
            Get
                Return ResourceManager.GetString("HideNotifyIcon", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IEFavoritesCannotContain() As String
            Get
                Return ResourceManager.GetString("IEFavoritesCannotContain", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Initializing() As String
            Get
                Return ResourceManager.GetString("Initializing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InternalMasterBookmarkTableIsEmptyBookmarksBackupFailed() As String
            Get
                Return ResourceManager.GetString("InternalMasterBookmarkTableIsEmptyBookmarksBackupFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InternalMasterBookmarkTableIsEmptyIEWriteFailed() As String
            Get
                Return ResourceManager.GetString("InternalMasterBookmarkTableIsEmptyIEWriteFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InternetConnectionAvailable() As String
            Get
                Return ResourceManager.GetString("InternetConnectionAvailable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InternetConnectionUnavailableRetrying() As String
            Get
                Return ResourceManager.GetString("InternetConnectionUnavailableRetrying", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IntroMerge1() As String
            Get
                Return ResourceManager.GetString("IntroMerge1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IntroMerge2() As String
            Get
                Return ResourceManager.GetString("IntroMerge2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IntroMerge3() As String
            Get
                Return ResourceManager.GetString("IntroMerge3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidEmail() As String
            Get
                Return ResourceManager.GetString("InvalidEmail", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidPassword() As String
            Get
                Return ResourceManager.GetString("InvalidPassword", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidWebPage() As String
            Get
                Return ResourceManager.GetString("InvalidWebPage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IsAHiddenDirectory() As String
            Get
                Return ResourceManager.GetString("IsAHiddenDirectory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IsAHiddenFile() As String
            Get
                Return ResourceManager.GetString("IsAHiddenFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Italian() As String
            Get
                Return ResourceManager.GetString("Italian", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Japanese() As String
            Get
                Return ResourceManager.GetString("Japanese", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LastSync() As String
            Get
                Return ResourceManager.GetString("LastSync", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LastSynced() As String
            Get
                Return ResourceManager.GetString("LastSynced", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property lblExit() As String
            Get
                Return ResourceManager.GetString("lblExit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadingFFFavorites() As String
            Get
                Return ResourceManager.GetString("LoadingFFFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadingIEFavorites() As String
            Get
                Return ResourceManager.GetString("LoadingIEFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadingMZFavorites() As String
            Get
                Return ResourceManager.GetString("LoadingMZFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadingNSFavorites() As String
            Get
                Return ResourceManager.GetString("LoadingNSFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadingOPFavorites() As String
            Get
                Return ResourceManager.GetString("LoadingOPFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoggingIn() As String
            Get
                Return ResourceManager.GetString("LoggingIn", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MergingFFavorites() As String
            Get
                Return ResourceManager.GetString("MergingFFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MergingIEFavorites() As String
            Get
                Return ResourceManager.GetString("MergingIEFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MergingMZFavorites() As String
            Get
                Return ResourceManager.GetString("MergingMZFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MergingNSFavorites() As String
            Get
                Return ResourceManager.GetString("MergingNSFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MergingOPFavorites() As String
            Get
                Return ResourceManager.GetString("MergingOPFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MozillaBookmarksHTMLFoundMissing() As String
            Get
                Return ResourceManager.GetString("MozillaBookmarksHTMLFoundMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleBookmarksHTMLFiles() As String
            Get
                Return ResourceManager.GetString("MultipleBookmarksHTMLFiles", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleBookmarksHTMLFilesMozilla() As String
            Get
                Return ResourceManager.GetString("MultipleBookmarksHTMLFilesMozilla", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleBookmarksHTMLFilesNetscape() As String
            Get
                Return ResourceManager.GetString("MultipleBookmarksHTMLFilesNetscape", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleInitializationError() As String
            Get
                Return ResourceManager.GetString("MultipleInitializationError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleServerAccounts1() As String
            Get
                Return ResourceManager.GetString("MultipleServerAccounts1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MultipleServerAccounts2() As String
            Get
                Return ResourceManager.GetString("MultipleServerAccounts2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NetscapeBookmarksHTMLFoundMissing() As String
            Get
                Return ResourceManager.GetString("NetscapeBookmarksHTMLFoundMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NetscapeProxySettingsUnavailable() As String
            Get
                Return ResourceManager.GetString("NetscapeProxySettingsUnavailable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NoResponseFromTheServer() As String
            Get
                Return ResourceManager.GetString("NoResponseFromTheServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NormalShutdownInProgress() As String
            Get
                Return ResourceManager.GetString("NormalShutdownInProgress", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OperaProxySettingsUnavailable() As String
            Get
                Return ResourceManager.GetString("OperaProxySettingsUnavailable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OrganizeFavorites() As String
            Get
                Return ResourceManager.GetString("OrganizeFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ParsingInitialServerCommands() As String
            Get
                Return ResourceManager.GetString("ParsingInitialServerCommands", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ParsingServerBookmarks() As String
            Get
                Return ResourceManager.GetString("ParsingServerBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ParsingServerResponse() As String
            Get
                Return ResourceManager.GetString("ParsingServerResponse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ParsingServerSubscriptions() As String
            Get
                Return ResourceManager.GetString("ParsingServerSubscriptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PleaseModifyTheBookmark() As String
            Get
                Return ResourceManager.GetString("PleaseModifyTheBookmark", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PleaseRestartThePriveTroClient() As String
            Get
                Return ResourceManager.GetString("PleaseRestartThePriveTroClient", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PopulatingBookmarkSearchTree() As String
            Get
                Return ResourceManager.GetString("PopulatingBookmarkSearchTree", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PopulatingBookmarkTree() As String
            Get
                Return ResourceManager.GetString("PopulatingBookmarkTree", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PopulatingSubscriptions() As String
            Get
                Return ResourceManager.GetString("PopulatingSubscriptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PopupMenuCannotBeDisplayed() As String
            Get
                Return ResourceManager.GetString("PopupMenuCannotBeDisplayed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Portuguese() As String
            Get
                Return ResourceManager.GetString("Portuguese", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProblemCreatingBackupFile() As String
            Get
                Return ResourceManager.GetString("ProblemCreatingBackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProgramSettings() As String
            Get
                Return ResourceManager.GetString("ProgramSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProxyAddressCannotBeBlank() As String
            Get
                Return ResourceManager.GetString("ProxyAddressCannotBeBlank", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProxySettings() As String
            Get
                Return ResourceManager.GetString("ProxySettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ReadingDirectory() As String
            Get
                Return ResourceManager.GetString("ReadingDirectory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RefreshingPopupMenus() As String
            Get
                Return ResourceManager.GetString("RefreshingPopupMenus", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RemovingDeletedIEBookmarks() As String
            Get
                Return ResourceManager.GetString("RemovingDeletedIEBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RequestingBookmarksFromServer() As String
            Get
                Return ResourceManager.GetString("RequestingBookmarksFromServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoreBookmarks() As String
            Get
                Return ResourceManager.GetString("RestoreBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoreDeletedLinks() As String
            Get
                Return ResourceManager.GetString("RestoreDeletedLinks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoringBookmarksFromBackup() As String
            Get
                Return ResourceManager.GetString("RestoringBookmarksFromBackup", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoringFromABackupFile() As String
            Get
                Return ResourceManager.GetString("RestoringFromABackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoringFromBackupFile() As String
            Get
                Return ResourceManager.GetString("RestoringFromBackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoringServerBookmarks() As String
            Get
                Return ResourceManager.GetString("RestoringServerBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Retrying() As String
            Get
                Return ResourceManager.GetString("Retrying", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Russian() As String
            Get
                Return ResourceManager.GetString("Russian", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Search() As String
            Get
                Return ResourceManager.GetString("Search", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SearchFavorites() As String
            Get
                Return ResourceManager.GetString("SearchFavorites", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SearchingForAReliableConnection() As String
            Get
                Return ResourceManager.GetString("SearchingForAReliableConnection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ServerBookmarksParsed() As String
            Get
                Return ResourceManager.GetString("ServerBookmarksParsed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ServerResponseInvalid() As String
            Get
                Return ResourceManager.GetString("ServerResponseInvalid", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ServerUnavailableAttemptingInitialLogin() As String
            Get
                Return ResourceManager.GetString("ServerUnavailableAttemptingInitialLogin", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ServerUnavailableRetrying() As String
            Get
                Return ResourceManager.GetString("ServerUnavailableRetrying", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowNotifyIcon() As String
            Get
                Return ResourceManager.GetString("ShowNotifyIcon", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SinceRegistering() As String
            Get
                Return ResourceManager.GetString("SinceRegistering", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SocialBookmarks() As String
            Get
                Return ResourceManager.GetString("SocialBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Spanish() As String
            Get
                Return ResourceManager.GetString("Spanish", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SubscribeNow() As String
            Get
                Return ResourceManager.GetString("SubscribeNow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SubscriptionsArePublishedByTheServer() As String
            Get
                Return ResourceManager.GetString("SubscriptionsArePublishedByTheServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Success() As String
            Get
                Return ResourceManager.GetString("Success", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SynchronizationInProgress() As String
            Get
                Return ResourceManager.GetString("SynchronizationInProgress", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SynchronizationNeededDoubleClickToSynchronize() As String
            Get
                Return ResourceManager.GetString("SynchronizationNeededDoubleClickToSynchronize", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SynchronizationStatus() As String
            Get
                Return ResourceManager.GetString("SynchronizationStatus", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SynchronizationSuccessful() As String
            Get
                Return ResourceManager.GetString("SynchronizationSuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SynchronizeNow() As String
            Get
                Return ResourceManager.GetString("SynchronizeNow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Synchronizing() As String
            Get
                Return ResourceManager.GetString("Synchronizing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SyncInProgress() As String
            Get
                Return ResourceManager.GetString("SyncInProgress", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SyncITShuttingDown() As String
            Get
                Return ResourceManager.GetString("SyncITShuttingDown", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SyncNowCommandAccepted() As String
            Get
                Return ResourceManager.GetString("SyncNowCommandAccepted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SyncProgress() As String
            Get
                Return ResourceManager.GetString("SyncProgress", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SyncStaleDoubleClickToSynchronize() As String
            Get
                Return ResourceManager.GetString("SyncStaleDoubleClickToSynchronize", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TellaFriend() As String
            Get
                Return ResourceManager.GetString("TellaFriend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TheNumberOfBookmarksShouldBeIdentical() As String
            Get
                Return ResourceManager.GetString("TheNumberOfBookmarksShouldBeIdentical", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TheSyncITMonitorWillNowAppear() As String
            Get
                Return ResourceManager.GetString("TheSyncITMonitorWillNowAppear", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ThisBookmarkCannotBeAdded() As String
            Get
                Return ResourceManager.GetString("ThisBookmarkCannotBeAdded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ThisBookmarkContainsNonSupportedChar() As String
            Get
                Return ResourceManager.GetString("ThisBookmarkContainsNonSupportedChar", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tools() As String
            Get
                Return ResourceManager.GetString("Tools", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TooManyChangesAtOnceInDirectory() As String
            Get
                Return ResourceManager.GetString("TooManyChangesAtOnceInDirectory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ToSafeguardYourBookmarks() As String
            Get
                Return ResourceManager.GetString("ToSafeguardYourBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TranslationBy() As String
            Get
                Return ResourceManager.GetString("TranslationBy", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TrialIntroductionText() As String
            Get
                Return ResourceManager.GetString("TrialIntroductionText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TrialPeriod() As String
            Get
                Return ResourceManager.GetString("TrialPeriod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToCreateFirefoxWatcher() As String
            Get
                Return ResourceManager.GetString("UnableToCreateFirefoxWatcher", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToCreateIEWatcher() As String
            Get
                Return ResourceManager.GetString("UnableToCreateIEWatcher", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToCreateMozillaWatcher() As String
            Get
                Return ResourceManager.GetString("UnableToCreateMozillaWatcher", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToCreateNetscapeWatcher() As String
            Get
                Return ResourceManager.GetString("UnableToCreateNetscapeWatcher", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToCreateOperaWatcher() As String
            Get
                Return ResourceManager.GetString("UnableToCreateOperaWatcher", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToShowBlankBookmarkInPopup() As String
            Get
                Return ResourceManager.GetString("UnableToShowBlankBookmarkInPopup", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdatingBrowsers() As String
            Get
                Return ResourceManager.GetString("UpdatingBrowsers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UploadingBookmarksToServer() As String
            Get
                Return ResourceManager.GetString("UploadingBookmarksToServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ValidWebPage() As String
            Get
                Return ResourceManager.GetString("ValidWebPage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WarningDataWillBeOverwritten() As String
            Get
                Return ResourceManager.GetString("WarningDataWillBeOverwritten", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WarningImproperServerResponseDetected() As String
            Get
                Return ResourceManager.GetString("WarningImproperServerResponseDetected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WelcomeToPriveTroYourBrowser() As String
            Get
                Return ResourceManager.GetString("WelcomeToPriveTroYourBrowser", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WouldYouLikeToBeNotified() As String
            Get
                Return ResourceManager.GetString("WouldYouLikeToBeNotified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingFirefoxBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingFirefoxBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingIEBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingIEBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingIEControlFile() As String
            Get
                Return ResourceManager.GetString("WritingIEControlFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingInternalXMLControlFiles() As String
            Get
                Return ResourceManager.GetString("WritingInternalXMLControlFiles", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingMozillaBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingMozillaBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingNetscapeBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingNetscapeBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingOperaBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingOperaBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WritingRestoredBookmarks() As String
            Get
                Return ResourceManager.GetString("WritingRestoredBookmarks", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouHave() As String
            Get
                Return ResourceManager.GetString("YouHave", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouHave_2() As String
            Get
                Return ResourceManager.GetString("YouHave_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouHaventSynchronized() As String
            Get
                Return ResourceManager.GetString("YouHaventSynchronized", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouHaveSynchronized() As String
            Get
                Return ResourceManager.GetString("YouHaveSynchronized", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouMustSelectALeastOneBrowser() As String
            Get
                Return ResourceManager.GetString("YouMustSelectALeastOneBrowser", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YouMustSelectAValidFile() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAValidFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YourBookmarksHaveBeenRestored() As String
            Get
                Return ResourceManager.GetString("YourBookmarksHaveBeenRestored", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YourBookmarksWillNoLongerBe() As String
            Get
                Return ResourceManager.GetString("YourBookmarksWillNoLongerBe", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YourBrowserBookmarksAreNowInSync() As String
            Get
                Return ResourceManager.GetString("YourBrowserBookmarksAreNowInSync", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property YourProxySettingsHaveBeenUpdated() As String
            Get
                Return ResourceManager.GetString("YourProxySettingsHaveBeenUpdated", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
