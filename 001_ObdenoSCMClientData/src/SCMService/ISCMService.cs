namespace Obdeno.SCMClient.Data.SCMService {
    using System.Data;
    using System.ServiceModel;
    using System.Xml;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="SCMService.ISCMService")]
    public interface ISCMService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetSecureAreaVersion", ReplyAction="http://tempuri.org/ISCMService/GetSecureAreaVersionResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        int GetSecureAreaVersion(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceDebtorBalance", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceDebtorBalanceResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        decimal GetWebSpaceDebtorBalance(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetExpiredFiles", ReplyAction="http://tempuri.org/ISCMService/GetExpiredFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetExpiredFiles(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/ExtendFileExpiry", ReplyAction="http://tempuri.org/ISCMService/ExtendFileExpiryResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void ExtendFileExpiry(WebServiceSettings wss, int fileID, int days);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetHelpUrl", ReplyAction="http://tempuri.org/ISCMService/GetHelpUrlResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string GetHelpUrl(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetDateTimeUTC", ReplyAction="http://tempuri.org/ISCMService/GetDateTimeUTCResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.DateTime GetDateTimeUTC();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/Ping", ReplyAction="http://tempuri.org/ISCMService/PingResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void Ping();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/MoveWebSpaceFile", ReplyAction="http://tempuri.org/ISCMService/MoveWebSpaceFileResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void MoveWebSpaceFile(WebServiceSettings wss, int fileID, int categoryID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UpdateWebSpaceFile", ReplyAction="http://tempuri.org/ISCMService/UpdateWebSpaceFileResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void UpdateWebSpaceFile(WebServiceSettings wss, int fileID, string title, string description, System.DateTime validStartDate, System.DateTime validEndDate);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/DeleteWebSpaceFile", ReplyAction="http://tempuri.org/ISCMService/DeleteWebSpaceFileResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void DeleteWebSpaceFile(WebServiceSettings wss, int webSpaceID, int fileID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SetFileReadAdmin", ReplyAction="http://tempuri.org/ISCMService/SetFileReadAdminResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SetFileReadAdmin(WebServiceSettings wss, int webSpaceID, int fileID, bool fileRead);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceUsage", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceUsageResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetWebSpaceUsage(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetRecentLogins", ReplyAction="http://tempuri.org/ISCMService/GetRecentLoginsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetRecentLogins(WebServiceSettings wss, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetRecentFiles", ReplyAction="http://tempuri.org/ISCMService/GetRecentFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetRecentFiles(WebServiceSettings wss, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetRecentBankLink", ReplyAction="http://tempuri.org/ISCMService/GetRecentBankLinkResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetRecentBankLink(WebServiceSettings wss, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAreaRecentLoginsByDate", ReplyAction="http://tempuri.org/ISCMService/GetAreaRecentLoginsByDateResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetAreaRecentLoginsByDate(WebServiceSettings wss, int areaId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAreaRecentLogins", ReplyAction="http://tempuri.org/ISCMService/GetAreaRecentLoginsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetAreaRecentLogins(WebServiceSettings wss, int areaId, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAreaRecentFiles", ReplyAction="http://tempuri.org/ISCMService/GetAreaRecentFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetAreaRecentFiles(WebServiceSettings wss, int areaId, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAreaRecentBankLink", ReplyAction="http://tempuri.org/ISCMService/GetAreaRecentBankLinkResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetAreaRecentBankLink(WebServiceSettings wss, int areaId, int rowCount);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SetDefaultFolders", ReplyAction="http://tempuri.org/ISCMService/SetDefaultFoldersResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SetDefaultFolders(WebServiceSettings wss, DefaultFolderSummary[] defaultFolders);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetDefaultFolders", ReplyAction="http://tempuri.org/ISCMService/GetDefaultFoldersResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        DefaultFolderSummary[] GetDefaultFolders(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetSecureAreaEmailSettings", ReplyAction="http://tempuri.org/ISCMService/GetSecureAreaEmailSettingsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetSecureAreaEmailSettings(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UpdateSecureAreaEmailSettings", ReplyAction="http://tempuri.org/ISCMService/UpdateSecureAreaEmailSettingsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool UpdateSecureAreaEmailSettings(WebServiceSettings wss, System.Data.DataSet updatedEmailSettings);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAreaUsers", ReplyAction="http://tempuri.org/ISCMService/GetAreaUsersResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetAreaUsers(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CreateUser", ReplyAction="http://tempuri.org/ISCMService/CreateUserResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string CreateUser(WebServiceSettings wss, int webSpaceID, string userEmail, string userFirstName, string userLastName, string userName, string userPassword);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UpdateUser", ReplyAction="http://tempuri.org/ISCMService/UpdateUserResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string UpdateUser(WebServiceSettings wss, int webSpaceID, int userID, string userEmail, string userFirstName, string userLastName, string userName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UpdateUserPassword", ReplyAction="http://tempuri.org/ISCMService/UpdateUserPasswordResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool UpdateUserPassword(WebServiceSettings wss, int webSpaceID, int userID, string userPassword);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/LoginAsSecureAreaUser", ReplyAction="http://tempuri.org/ISCMService/LoginAsSecureAreaUserResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string LoginAsSecureAreaUser(WebServiceSettings wss, int webSpaceID, int userID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/DeleteWebSpaceUser", ReplyAction="http://tempuri.org/ISCMService/DeleteWebSpaceUserResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void DeleteWebSpaceUser(WebServiceSettings wss, int webSpaceID, int userID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/FindUserEmail", ReplyAction="http://tempuri.org/ISCMService/FindUserEmailResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Xml.XmlNode FindUserEmail(WebServiceSettings wss, string email);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/FindEmail", ReplyAction="http://tempuri.org/ISCMService/FindEmailResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet FindEmail(WebServiceSettings wss, string emailportion);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetSecureUserApplications", ReplyAction="http://tempuri.org/ISCMService/GetSecureUserApplicationsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetSecureUserApplications(WebServiceSettings wss, int secUserId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SaveSecureUserApplications", ReplyAction="http://tempuri.org/ISCMService/SaveSecureUserApplicationsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SaveSecureUserApplications(WebServiceSettings wss, int secUserId, System.Data.DataSet userApps);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetUserPermissions", ReplyAction="http://tempuri.org/ISCMService/GetUserPermissionsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        AreaFolderPermissions[] GetUserPermissions(WebServiceSettings wss, int secUserId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SaveUserPermissions", ReplyAction="http://tempuri.org/ISCMService/SaveUserPermissionsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SaveUserPermissions(WebServiceSettings wss, int secUserId, AreaFolderPermissions[] permissions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetFolderPermissions", ReplyAction="http://tempuri.org/ISCMService/GetFolderPermissionsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetFolderPermissions(WebServiceSettings wss, int secureAreaId, int folderId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SaveFolderPermissions", ReplyAction="http://tempuri.org/ISCMService/SaveFolderPermissionsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SaveFolderPermissions(WebServiceSettings wss, int secureAreaId, int folderId, System.Data.DataSet folderPermissions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/Login", ReplyAction="http://tempuri.org/ISCMService/LoginResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Xml.XmlNode Login(WebServiceSettings wss, string userName, string password);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/Logout", ReplyAction="http://tempuri.org/ISCMService/LogoutResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void Logout(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/InitUpload", ReplyAction="http://tempuri.org/ISCMService/InitUploadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Xml.XmlNode InitUpload(WebServiceSettings wss, string fileName, int webSpaceID, int categoryID, string userID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/AppendChunk", ReplyAction="http://tempuri.org/ISCMService/AppendChunkResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        AppendChunkResponse AppendChunk(AppendChunkRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CommitUpload", ReplyAction="http://tempuri.org/ISCMService/CommitUploadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void CommitUpload(WebServiceSettings wss, string fileName, int webSpaceID, int categoryID, string title, string description, System.DateTime dateCreated, System.DateTime validStartDate, System.DateTime validEndDate);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/NotifyUploads", ReplyAction="http://tempuri.org/ISCMService/NotifyUploadsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void NotifyUploads(WebServiceSettings wss, int webSpaceID, string[] filePaths);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/NotifyFileUploads", ReplyAction="http://tempuri.org/ISCMService/NotifyFileUploadsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void NotifyFileUploads(WebServiceSettings wss, int webSpaceID, int categoryId, string[] filePaths);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/AbortUpload", ReplyAction="http://tempuri.org/ISCMService/AbortUploadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void AbortUpload(WebServiceSettings wss, string fileName, int webSpaceID, int categoryID, long bytes);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/InitDownload", ReplyAction="http://tempuri.org/ISCMService/InitDownloadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Xml.XmlNode InitDownload(WebServiceSettings wss, int fileID, int webSpaceID, long size, string hash, string userID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/DownloadChunk", ReplyAction="http://tempuri.org/ISCMService/DownloadChunkResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        DownloadChunkResponse DownloadChunk(DownloadChunkRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CommitDownload", ReplyAction="http://tempuri.org/ISCMService/CommitDownloadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void CommitDownload(WebServiceSettings wss, int fileID, int webSpaceID, string filePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/AbortDownload", ReplyAction="http://tempuri.org/ISCMService/AbortDownloadResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void AbortDownload(WebServiceSettings wss, int fileID, int webSpaceID, string filePath, long bytes);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CopyFile", ReplyAction="http://tempuri.org/ISCMService/CopyFileResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void CopyFile(WebServiceSettings wss, WebSpaceFile[] filesToCopy, int destinationWebspaceId, int destinationFolderId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetFileHash", ReplyAction="http://tempuri.org/ISCMService/GetFileHashResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string GetFileHash(WebServiceSettings wss, string fileName, bool fullPath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SetContent", ReplyAction="http://tempuri.org/ISCMService/SetContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SetContent(WebServiceSettings wss, string path, string content);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetContent", ReplyAction="http://tempuri.org/ISCMService/GetContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        string GetContent(WebServiceSettings wss, string path);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/IsBankLinkEnabled", ReplyAction="http://tempuri.org/ISCMService/IsBankLinkEnabledResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool IsBankLinkEnabled(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/IsReceiveITEnabled", ReplyAction="http://tempuri.org/ISCMService/IsReceiveITEnabledResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool IsReceiveITEnabled(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetBankLinkData", ReplyAction="http://tempuri.org/ISCMService/GetBankLinkDataResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetBankLinkData(WebServiceSettings wss, int webSpaceID, string fileName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UploadCodeIT", ReplyAction="http://tempuri.org/ISCMService/UploadCodeITResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool UploadCodeIT(WebServiceSettings wss, CodeItInfo info, System.Data.DataSet detail);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetBanklinkFiles", ReplyAction="http://tempuri.org/ISCMService/GetBanklinkFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetBanklinkFiles(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceBanklinkFiles", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceBanklinkFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetWebSpaceBanklinkFiles(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/SetBanklinkFileStatus", ReplyAction="http://tempuri.org/ISCMService/SetBanklinkFileStatusResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void SetBanklinkFileStatus(WebServiceSettings wss, int webSpaceID, string fileName, int status);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaces", ReplyAction="http://tempuri.org/ISCMService/GetWebSpacesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetWebSpaces(WebServiceSettings wss);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CreateWebSpace", ReplyAction="http://tempuri.org/ISCMService/CreateWebSpaceResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        int CreateWebSpace(WebServiceSettings wss, string webSpaceName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/RenameWebSpace", ReplyAction="http://tempuri.org/ISCMService/RenameWebSpaceResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool RenameWebSpace(WebServiceSettings wss, int webSpaceID, string webSpaceName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/DeleteWebSpace", ReplyAction="http://tempuri.org/ISCMService/DeleteWebSpaceResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void DeleteWebSpace(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceCategories", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceCategoriesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetWebSpaceCategories(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/CreateCategory", ReplyAction="http://tempuri.org/ISCMService/CreateCategoryResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        int CreateCategory(WebServiceSettings wss, int webSpaceID, string catName, string description, int parentId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/UpdateWebSpaceCategory", ReplyAction="http://tempuri.org/ISCMService/UpdateWebSpaceCategoryResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void UpdateWebSpaceCategory(WebServiceSettings wss, int webSpaceID, int categoryID, string catName, int parentId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/DeleteWebSpaceCategory", ReplyAction="http://tempuri.org/ISCMService/DeleteWebSpaceCategoryResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void DeleteWebSpaceCategory(WebServiceSettings wss, int webSpaceID, int categoryID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceFiles", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.Data.DataSet GetWebSpaceFiles(WebServiceSettings wss, int webSpaceID, int categoryID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetWebSpaceNewFiles", ReplyAction="http://tempuri.org/ISCMService/GetWebSpaceNewFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        WebSpaceFile[] GetWebSpaceNewFiles(WebServiceSettings wss, int webSpaceID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISCMService/GetAllNewFiles", ReplyAction="http://tempuri.org/ISCMService/GetAllNewFilesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        WebSpaceFile[] GetAllNewFiles(WebServiceSettings wss);
    }
}
