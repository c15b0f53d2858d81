// Stands for MYOB.KM.FileStore.dll of the installed MYOB AE Document Manager, with only the members that
// pbWrapper's MoveFileToFileStore calls (late bound). A document's copy lives in the file store folder at
// <store>\<sub path>\<file name>. The file-store server is a host program that is not rebuilt here, so the
// client copies straight into the store folder.
using System.IO;

namespace MYOB.KM.Lib.FileStore.LocalFileStore
{
    public class LocalFileStoreSystem
    {
        public bool IsValidFileStore(string fileStore)
        {
            return Directory.Exists(fileStore);
        }

        public bool CopyFileToFileStore(string source, string fileStore, string subPath, string fileName)
        {
            string folder = Path.Combine(fileStore, subPath.Replace('\\', Path.DirectorySeparatorChar));
            Directory.CreateDirectory(folder);
            File.Copy(source, Path.Combine(folder, fileName));
            return true;
        }
    }
}

namespace MYOB.KM.Lib.FileStore.FileStoreServer
{
    public class FileStoreClient : LocalFileStore.LocalFileStoreSystem
    {
        // The server is not rebuilt: the copy goes straight into the store folder.
        public void SetFileStoreServer(string server, int port, int tries)
        {
        }
    }
}
