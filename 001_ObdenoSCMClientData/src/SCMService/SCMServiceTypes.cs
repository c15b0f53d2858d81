/*
 * Declares nine public classes in the SCM service namespace; none has fields, properties or
 * methods, so other code can use them only as types.
 */
namespace Obdeno.SCMClient.Data.SCMService {
    
    
    public class WebServiceSettings {
    }
    
    public class DefaultFolderSummary {
    }
    
    public class AreaFolderPermissions {
    }
    
    public class AppendChunkRequest {
    }
    
    public class AppendChunkResponse {
    }
    
    public class DownloadChunkRequest {
    }
    
    public class DownloadChunkResponse {
    }
    
    public class WebSpaceFile {
    }
    
    public class CodeItInfo {
    }
}
