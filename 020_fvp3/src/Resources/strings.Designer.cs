namespace fvp3.Resources {
    internal class strings {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new global::System.Resources.ResourceManager("fvp3.Resources.strings", typeof(strings).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string BCPdfErrorDuringConversion { get { return ResourceManager.GetString("BCPdfErrorDuringConversion", resourceCulture); } }
        internal static string BCPdfErrorFileFormat { get { return ResourceManager.GetString("BCPdfErrorFileFormat", resourceCulture); } }
        internal static string BCPdfErrorStartPage { get { return ResourceManager.GetString("BCPdfErrorStartPage", resourceCulture); } }
        internal static string BCPdfErrorStartPageSlides { get { return ResourceManager.GetString("BCPdfErrorStartPageSlides", resourceCulture); } }
        internal static string BCPdfStartPage { get { return ResourceManager.GetString("BCPdfStartPage", resourceCulture); } }
        internal static string Cancel { get { return ResourceManager.GetString("Cancel", resourceCulture); } }
        internal static string Cancelled { get { return ResourceManager.GetString("Cancelled", resourceCulture); } }
        internal static string CheckForUpdatesConnectionError { get { return ResourceManager.GetString("CheckForUpdatesConnectionError", resourceCulture); } }
        internal static string CheckForUpdatesTitle { get { return ResourceManager.GetString("CheckForUpdatesTitle", resourceCulture); } }
        internal static string CheckForUpdatesUpToDate { get { return ResourceManager.GetString("CheckForUpdatesUpToDate", resourceCulture); } }
        internal static string CheckingForUpdates { get { return ResourceManager.GetString("CheckingForUpdates", resourceCulture); } }
        internal static string CheckingForUpdatesCancel { get { return ResourceManager.GetString("CheckingForUpdatesCancel", resourceCulture); } }
        internal static string Close { get { return ResourceManager.GetString("Close", resourceCulture); } }
        internal static string CloseAllTabs { get { return ResourceManager.GetString("CloseAllTabs", resourceCulture); } }
        internal static string Error { get { return ResourceManager.GetString("Error", resourceCulture); } }
        internal static string ErrorFileDoesNotExist2 { get { return ResourceManager.GetString("ErrorFileDoesNotExist2", resourceCulture); } }
        internal static string ErrorFileDoesNotExist3 { get { return ResourceManager.GetString("ErrorFileDoesNotExist3", resourceCulture); } }
        internal static string ErrorOpeningFile { get { return ResourceManager.GetString("ErrorOpeningFile", resourceCulture); } }
        internal static string ErrorOpeningPageUrl { get { return ResourceManager.GetString("ErrorOpeningPageUrl", resourceCulture); } }
        internal static string File { get { return ResourceManager.GetString("File", resourceCulture); } }
        internal static string FileInfo { get { return ResourceManager.GetString("FileInfo", resourceCulture); } }
        internal static string FileInfoCopyFilePath { get { return ResourceManager.GetString("FileInfoCopyFilePath", resourceCulture); } }
        internal static string FileInfoCopyToClipboard { get { return ResourceManager.GetString("FileInfoCopyToClipboard", resourceCulture); } }
        internal static string FileInfoSaveToFile { get { return ResourceManager.GetString("FileInfoSaveToFile", resourceCulture); } }
        internal static string FileInfoShowAsText { get { return ResourceManager.GetString("FileInfoShowAsText", resourceCulture); } }
        internal static string FileLoadCancelledMessage { get { return ResourceManager.GetString("FileLoadCancelledMessage", resourceCulture); } }
        internal static string Help { get { return ResourceManager.GetString("Help", resourceCulture); } }
        internal static string HelpAbout { get { return ResourceManager.GetString("HelpAbout", resourceCulture); } }
        internal static string HelpCheckForUpdates { get { return ResourceManager.GetString("HelpCheckForUpdates", resourceCulture); } }
        internal static string HelpSupportedFileTypes { get { return ResourceManager.GetString("HelpSupportedFileTypes", resourceCulture); } }
        internal static string HelpUserManual { get { return ResourceManager.GetString("HelpUserManual", resourceCulture); } }
        internal static string HomeConvertAFile { get { return ResourceManager.GetString("HomeConvertAFile", resourceCulture); } }
        internal static string HomeConvertFiles { get { return ResourceManager.GetString("HomeConvertFiles", resourceCulture); } }
        internal static string HomeHelpDecideLink { get { return ResourceManager.GetString("HomeHelpDecideLink", resourceCulture); } }
        internal static string HomeOpenAFile { get { return ResourceManager.GetString("HomeOpenAFile", resourceCulture); } }
        internal static string HomeStart { get { return ResourceManager.GetString("HomeStart", resourceCulture); } }
        internal static string HomeWelcomeToFVP { get { return ResourceManager.GetString("HomeWelcomeToFVP", resourceCulture); } }
        internal static string HomeWhatToDo { get { return ResourceManager.GetString("HomeWhatToDo", resourceCulture); } }
        internal static string InspectView { get { return ResourceManager.GetString("InspectView", resourceCulture); } }
        internal static string LicErrorComputerLicenseDeactivated { get { return ResourceManager.GetString("LicErrorComputerLicenseDeactivated", resourceCulture); } }
        internal static string LicErrorConnectClickHelp { get { return ResourceManager.GetString("LicErrorConnectClickHelp", resourceCulture); } }
        internal static string LicErrorConnectMessage { get { return ResourceManager.GetString("LicErrorConnectMessage", resourceCulture); } }
        internal static string LicErrorConnectionErrorTitle { get { return ResourceManager.GetString("LicErrorConnectionErrorTitle", resourceCulture); } }
        internal static string LicErrorCouldNotCreateDirectory { get { return ResourceManager.GetString("LicErrorCouldNotCreateDirectory", resourceCulture); } }
        internal static string LicErrorCouldNotStart { get { return ResourceManager.GetString("LicErrorCouldNotStart", resourceCulture); } }
        internal static string LicErrorCouldNotStartActivation { get { return ResourceManager.GetString("LicErrorCouldNotStartActivation", resourceCulture); } }
        internal static string LicErrorDirectoryMustBeWriteable { get { return ResourceManager.GetString("LicErrorDirectoryMustBeWriteable", resourceCulture); } }
        internal static string LicErrorInvalidLicense { get { return ResourceManager.GetString("LicErrorInvalidLicense", resourceCulture); } }
        internal static string LicErrorRevokedKey { get { return ResourceManager.GetString("LicErrorRevokedKey", resourceCulture); } }
        internal static string LicErrorTrialActivation { get { return ResourceManager.GetString("LicErrorTrialActivation", resourceCulture); } }
        internal static string LoadException { get { return ResourceManager.GetString("LoadException", resourceCulture); } }
        internal static string LoadTaskCancelMessage { get { return ResourceManager.GetString("LoadTaskCancelMessage", resourceCulture); } }
        internal static string Loading { get { return ResourceManager.GetString("Loading", resourceCulture); } }
        internal static string MenuExit { get { return ResourceManager.GetString("MenuExit", resourceCulture); } }
        internal static string MenuExportFileInfo { get { return ResourceManager.GetString("MenuExportFileInfo", resourceCulture); } }
        internal static string MenuNewWindow { get { return ResourceManager.GetString("MenuNewWindow", resourceCulture); } }
        internal static string MenuOpenAFile { get { return ResourceManager.GetString("MenuOpenAFile", resourceCulture); } }
        internal static string MenuPreferences { get { return ResourceManager.GetString("MenuPreferences", resourceCulture); } }
        internal static string PrefsChangedRestartCant { get { return ResourceManager.GetString("PrefsChangedRestartCant", resourceCulture); } }
        internal static string PrefsChangedRestartQuestion { get { return ResourceManager.GetString("PrefsChangedRestartQuestion", resourceCulture); } }
        internal static string PrefsChangedRestartRequired { get { return ResourceManager.GetString("PrefsChangedRestartRequired", resourceCulture); } }
        internal static string PrefsSingleWindowMode { get { return ResourceManager.GetString("PrefsSingleWindowMode", resourceCulture); } }
        internal static string PrefsUILanguage { get { return ResourceManager.GetString("PrefsUILanguage", resourceCulture); } }
        internal static string PrefsUITheme { get { return ResourceManager.GetString("PrefsUITheme", resourceCulture); } }
        internal static string PresMetadata { get { return ResourceManager.GetString("PresMetadata", resourceCulture); } }
        internal static string PresMetadataAuthor { get { return ResourceManager.GetString("PresMetadataAuthor", resourceCulture); } }
        internal static string PresMetadataCategory { get { return ResourceManager.GetString("PresMetadataCategory", resourceCulture); } }
        internal static string PresMetadataComments { get { return ResourceManager.GetString("PresMetadataComments", resourceCulture); } }
        internal static string PresMetadataCompany { get { return ResourceManager.GetString("PresMetadataCompany", resourceCulture); } }
        internal static string PresMetadataCreated { get { return ResourceManager.GetString("PresMetadataCreated", resourceCulture); } }
        internal static string PresMetadataFormat { get { return ResourceManager.GetString("PresMetadataFormat", resourceCulture); } }
        internal static string PresMetadataKeywords { get { return ResourceManager.GetString("PresMetadataKeywords", resourceCulture); } }
        internal static string PresMetadataLastPrinted { get { return ResourceManager.GetString("PresMetadataLastPrinted", resourceCulture); } }
        internal static string PresMetadataLastSaved { get { return ResourceManager.GetString("PresMetadataLastSaved", resourceCulture); } }
        internal static string PresMetadataLastSavedBy { get { return ResourceManager.GetString("PresMetadataLastSavedBy", resourceCulture); } }
        internal static string PresMetadataManager { get { return ResourceManager.GetString("PresMetadataManager", resourceCulture); } }
        internal static string PresMetadataRevision { get { return ResourceManager.GetString("PresMetadataRevision", resourceCulture); } }
        internal static string PresMetadataShared { get { return ResourceManager.GetString("PresMetadataShared", resourceCulture); } }
        internal static string PresMetadataSubject { get { return ResourceManager.GetString("PresMetadataSubject", resourceCulture); } }
        internal static string PresMetadataTitle { get { return ResourceManager.GetString("PresMetadataTitle", resourceCulture); } }
        internal static string PresMetadataTotalEditTime { get { return ResourceManager.GetString("PresMetadataTotalEditTime", resourceCulture); } }
        internal static string PresentationErrorLoad { get { return ResourceManager.GetString("PresentationErrorLoad", resourceCulture); } }
        internal static string Print { get { return ResourceManager.GetString("Print", resourceCulture); } }
        internal static string RecentDocumentsClear { get { return ResourceManager.GetString("RecentDocumentsClear", resourceCulture); } }
        internal static string RecentDocumentsClearDescription { get { return ResourceManager.GetString("RecentDocumentsClearDescription", resourceCulture); } }
        internal static string RecentDocumentsNone { get { return ResourceManager.GetString("RecentDocumentsNone", resourceCulture); } }
        internal static string RecentDocumentsTitle { get { return ResourceManager.GetString("RecentDocumentsTitle", resourceCulture); } }
        internal static string RegFormActivationKey { get { return ResourceManager.GetString("RegFormActivationKey", resourceCulture); } }
        internal static string RegFormKeyInstructions { get { return ResourceManager.GetString("RegFormKeyInstructions", resourceCulture); } }
        internal static string RegFormLearnMore { get { return ResourceManager.GetString("RegFormLearnMore", resourceCulture); } }
        internal static string RegFormPurchaseNow { get { return ResourceManager.GetString("RegFormPurchaseNow", resourceCulture); } }
        internal static string RegFormPurchaseTitle { get { return ResourceManager.GetString("RegFormPurchaseTitle", resourceCulture); } }
        internal static string RegFormRegisterButton { get { return ResourceManager.GetString("RegFormRegisterButton", resourceCulture); } }
        internal static string RegFormTitle { get { return ResourceManager.GetString("RegFormTitle", resourceCulture); } }
        internal static string RegLicErrorConnection { get { return ResourceManager.GetString("RegLicErrorConnection", resourceCulture); } }
        internal static string RegLicErrorGeneral { get { return ResourceManager.GetString("RegLicErrorGeneral", resourceCulture); } }
        internal static string RegLicErrorInvalidKey { get { return ResourceManager.GetString("RegLicErrorInvalidKey", resourceCulture); } }
        internal static string RegLicErrorMaxUsed1 { get { return ResourceManager.GetString("RegLicErrorMaxUsed1", resourceCulture); } }
        internal static string RegLicErrorMaxUsed2 { get { return ResourceManager.GetString("RegLicErrorMaxUsed2", resourceCulture); } }
        internal static string RegLicErrorMaxUsed3 { get { return ResourceManager.GetString("RegLicErrorMaxUsed3", resourceCulture); } }
        internal static string RegLicErrorNeedActivationHelpLink { get { return ResourceManager.GetString("RegLicErrorNeedActivationHelpLink", resourceCulture); } }
        internal static string RegLicErrorRevokedKey { get { return ResourceManager.GetString("RegLicErrorRevokedKey", resourceCulture); } }
        internal static string RegLicErrorTitle { get { return ResourceManager.GetString("RegLicErrorTitle", resourceCulture); } }
        internal static string RegLicSuccess { get { return ResourceManager.GetString("RegLicSuccess", resourceCulture); } }
        internal static string RegLicSuccessTitle { get { return ResourceManager.GetString("RegLicSuccessTitle", resourceCulture); } }
        internal static string RegToViewClickBelow { get { return ResourceManager.GetString("RegToViewClickBelow", resourceCulture); } }
        internal static string RegToViewFormRegister { get { return ResourceManager.GetString("RegToViewFormRegister", resourceCulture); } }
        internal static string RegToViewFormTitleMessage { get { return ResourceManager.GetString("RegToViewFormTitleMessage", resourceCulture); } }
        internal static string RegToViewInspectMessage { get { return ResourceManager.GetString("RegToViewInspectMessage", resourceCulture); } }
        internal static string RegToViewWhyCantOpen { get { return ResourceManager.GetString("RegToViewWhyCantOpen", resourceCulture); } }
        internal static string RegTrialExpiredMessage { get { return ResourceManager.GetString("RegTrialExpiredMessage", resourceCulture); } }
        internal static string RegTrialExpiredTitle { get { return ResourceManager.GetString("RegTrialExpiredTitle", resourceCulture); } }
        internal static string RegisterButton { get { return ResourceManager.GetString("RegisterButton", resourceCulture); } }
        internal static string RegisterViewOpenMessage { get { return ResourceManager.GetString("RegisterViewOpenMessage", resourceCulture); } }
        internal static string RegisterViewWhyCantOpen { get { return ResourceManager.GetString("RegisterViewWhyCantOpen", resourceCulture); } }
        internal static string RibbonPageCommon { get { return ResourceManager.GetString("RibbonPageCommon", resourceCulture); } }
        internal static string RibbonPageHome { get { return ResourceManager.GetString("RibbonPageHome", resourceCulture); } }
        internal static string Save { get { return ResourceManager.GetString("Save", resourceCulture); } }
        internal static string SaveAs { get { return ResourceManager.GetString("SaveAs", resourceCulture); } }
        internal static string SoftwareRestartRequired { get { return ResourceManager.GetString("SoftwareRestartRequired", resourceCulture); } }
        internal static string SubmitToFileInfoDotCom { get { return ResourceManager.GetString("SubmitToFileInfoDotCom", resourceCulture); } }
        internal static string SupportContactHelpMessage { get { return ResourceManager.GetString("SupportContactHelpMessage", resourceCulture); } }
        internal static string TextLoadingProgress { get { return ResourceManager.GetString("TextLoadingProgress", resourceCulture); } }
        internal static string Trial { get { return ResourceManager.GetString("Trial", resourceCulture); } }
        internal static string TrialDayLeft { get { return ResourceManager.GetString("TrialDayLeft", resourceCulture); } }
        internal static string TrialDaysLeft { get { return ResourceManager.GetString("TrialDaysLeft", resourceCulture); } }
        internal static string Unregistered { get { return ResourceManager.GetString("Unregistered", resourceCulture); } }
        internal static string UnsavedChangesTitle { get { return ResourceManager.GetString("UnsavedChangesTitle", resourceCulture); } }
        internal static string UpdateDetailsUpdateButton { get { return ResourceManager.GetString("UpdateDetailsUpdateButton", resourceCulture); } }
        internal static string UpdateErrorGeneral { get { return ResourceManager.GetString("UpdateErrorGeneral", resourceCulture); } }
        internal static string UpdateErrorGoToDownloadPageLink { get { return ResourceManager.GetString("UpdateErrorGoToDownloadPageLink", resourceCulture); } }
        internal static string UpdateErrorTitle { get { return ResourceManager.GetString("UpdateErrorTitle", resourceCulture); } }
        internal static string UpdateUnsavedChangesDetected { get { return ResourceManager.GetString("UpdateUnsavedChangesDetected", resourceCulture); } }
        internal static string ViewAtFileInfoDotCom { get { return ResourceManager.GetString("ViewAtFileInfoDotCom", resourceCulture); } }
        internal static string VisioDiagramErrorLoad { get { return ResourceManager.GetString("VisioDiagramErrorLoad", resourceCulture); } }
        internal static string VisioMetadata { get { return ResourceManager.GetString("VisioMetadata", resourceCulture); } }
        internal static string VisioMetadataBuildNumberCreated { get { return ResourceManager.GetString("VisioMetadataBuildNumberCreated", resourceCulture); } }
        internal static string VisioMetadataBuildNumberEdited { get { return ResourceManager.GetString("VisioMetadataBuildNumberEdited", resourceCulture); } }
        internal static string VisioMetadataCategory { get { return ResourceManager.GetString("VisioMetadataCategory", resourceCulture); } }
        internal static string VisioMetadataCompany { get { return ResourceManager.GetString("VisioMetadataCompany", resourceCulture); } }
        internal static string VisioMetadataCreator { get { return ResourceManager.GetString("VisioMetadataCreator", resourceCulture); } }
        internal static string VisioMetadataDescription { get { return ResourceManager.GetString("VisioMetadataDescription", resourceCulture); } }
        internal static string VisioMetadataKeywords { get { return ResourceManager.GetString("VisioMetadataKeywords", resourceCulture); } }
        internal static string VisioMetadataLanguage { get { return ResourceManager.GetString("VisioMetadataLanguage", resourceCulture); } }
        internal static string VisioMetadataManager { get { return ResourceManager.GetString("VisioMetadataManager", resourceCulture); } }
        internal static string VisioMetadataSubject { get { return ResourceManager.GetString("VisioMetadataSubject", resourceCulture); } }
        internal static string VisioMetadataTemplate { get { return ResourceManager.GetString("VisioMetadataTemplate", resourceCulture); } }
        internal static string VisioMetadataTimeCreated { get { return ResourceManager.GetString("VisioMetadataTimeCreated", resourceCulture); } }
        internal static string VisioMetadataTimeEdited { get { return ResourceManager.GetString("VisioMetadataTimeEdited", resourceCulture); } }
        internal static string VisioMetadataTimePrinted { get { return ResourceManager.GetString("VisioMetadataTimePrinted", resourceCulture); } }
        internal static string VisioMetadataTimeSaved { get { return ResourceManager.GetString("VisioMetadataTimeSaved", resourceCulture); } }
        internal static string VisioMetadataTitle { get { return ResourceManager.GetString("VisioMetadataTitle", resourceCulture); } }
        internal static string VisioStencilsErrorLoad2 { get { return ResourceManager.GetString("VisioStencilsErrorLoad2", resourceCulture); } }
    }
}
