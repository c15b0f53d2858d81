// Stands for Microsoft.SharePoint.Client (the SharePoint Online client object model), with only the members
// pbWrapper calls. The sites are a folder of this machine: SHAREPOINT_SITES, default <temp>/sharepoint-sites.
// A site http://host/sites/demo is <root>/sites/demo, a library is a directory in it, folders are directories,
// files are files, and a file's item fields (_ModerationStatus, CheckOutType) sit beside it in ".<name>.fields".
// Work is queued and done by ExecuteQuery, which first asks the site (over HTTP, with the cookies that the
// ExecutingWebRequest handlers put on the request) whether the caller is signed in: a refusal is a WebException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;

namespace Microsoft.SharePoint.Client
{
    public enum CheckOutType { Online = 0, Offline = 1, None = 2 }
    public enum CheckinType { MinorCheckIn = 0, MajorCheckIn = 1, OverwriteCheckIn = 2 }

    public class ServerException : Exception
    {
        public ServerException(string message, int code) : base(message) { ServerErrorCode = code; }
        public int ServerErrorCode { get; }
    }

    public class WebRequestExecutor
    {
        internal WebRequestExecutor(HttpWebRequest request) { WebRequest = request; }
        public HttpWebRequest WebRequest { get; }
    }

    public class WebRequestEventArgs : EventArgs
    {
        internal WebRequestEventArgs(WebRequestExecutor executor) { WebRequestExecutor = executor; }
        public WebRequestExecutor WebRequestExecutor { get; }
    }

    public class ClientContext
    {
        readonly List<Action> _pending = new List<Action>();
        internal readonly string Root;

        public ClientContext(string webFullUrl)
        {
            Url = webFullUrl.TrimEnd('/');
            Root = Environment.GetEnvironmentVariable("SHAREPOINT_SITES") ?? Path.Combine(Path.GetTempPath(), "sharepoint-sites");
            Web = new Web(this, new Uri(Url).AbsolutePath.TrimEnd('/'));
        }

        public string Url { get; }
        public Web Web { get; }
        public event EventHandler<WebRequestEventArgs> ExecutingWebRequest;

        public void Load<T>(T clientObject) where T : ClientObject { _pending.Add(clientObject.Refresh); }

        public void ExecuteQuery()
        {
            var actions = _pending.ToArray();
            _pending.Clear();
            // The POST here has an empty body and only its success matters, while the SharePoint
            // client library sends the queued operations in this request and reads every result
            // from its reply.
            var request = (HttpWebRequest)System.Net.WebRequest.Create(Url + "/_vti_bin/client.svc/ProcessQuery");
            request.Method = "POST";
            request.ContentLength = 0;
            ExecutingWebRequest?.Invoke(this, new WebRequestEventArgs(new WebRequestExecutor(request)));
            request.GetResponse().Close();
            foreach (var action in actions) action();
        }

        internal void Queue(Action action) { _pending.Add(action); }

        internal string LocalPath(string serverRelativeUrl) =>
            Path.Combine(Root, serverRelativeUrl.Replace('\\', '/').Trim('/'));
    }

    public abstract class ClientObject
    {
        internal readonly ClientContext Context;
        internal ClientObject(ClientContext context) { Context = context; }
        internal virtual void Refresh() { }
    }

    public class Web : ClientObject
    {
        internal readonly string Path;
        internal Web(ClientContext context, string path) : base(context) { Path = path; Lists = new ListCollection(this); }
        public ListCollection Lists { get; }
        public Folder GetFolderByServerRelativeUrl(string serverRelativeUrl) => new Folder(Context, serverRelativeUrl, null);

        internal override void Refresh()
        {
            if (!Directory.Exists(Context.LocalPath(Path)))
                throw new ServerException("Site " + Context.Url + " not found.", -2147024894);
        }
    }

    public class ListCollection
    {
        readonly Web _web;
        internal ListCollection(Web web) { _web = web; }
        public List GetByTitle(string title) => new List(_web.Context, _web.Path + "/" + title, title);
    }

    public class List : ClientObject
    {
        internal List(ClientContext context, string url, string title) : base(context) { RootFolder = new Folder(context, url, title); }
        public Folder RootFolder { get; }
    }

    public class Folder : ClientObject
    {
        readonly string _listTitle;

        internal Folder(ClientContext context, string serverRelativeUrl, string listTitle) : base(context)
        {
            ServerRelativeUrl = "/" + serverRelativeUrl.Replace('\\', '/').Trim('/');
            _listTitle = listTitle;
        }

        public string ServerRelativeUrl { get; }
        public string Name => ServerRelativeUrl.Substring(ServerRelativeUrl.LastIndexOf('/') + 1);
        public FileCollection Files => new FileCollection(this);
        /// <summary>
        /// Each read makes a new, empty collection, so a collection passed to Load must be
        /// enumerated through that same reference; the SharePoint client library returns one cached
        /// object instead.
        /// </summary>
        public FolderCollection Folders => new FolderCollection(this);
        internal string LocalPath => Context.LocalPath(ServerRelativeUrl);

        internal override void Refresh()
        {
            if (Directory.Exists(LocalPath)) return;
            if (_listTitle != null) throw new ServerException("List '" + _listTitle + "' does not exist at site with URL '" + Context.Url + "'.", -2130246326);
            throw new ServerException("File Not Found.", -2147024894);
        }
    }

    public class FolderCollection : ClientObject, IEnumerable<Folder>
    {
        readonly Folder _parent;
        List<Folder> _items = new List<Folder>();
        internal FolderCollection(Folder parent) : base(parent.Context) { _parent = parent; }

        public int Count => _items.Count;

        public Folder Add(string url)
        {
            var folder = new Folder(Context, _parent.ServerRelativeUrl + "/" + url, null);
            Context.Queue(() => { _parent.Refresh(); Directory.CreateDirectory(folder.LocalPath); });
            return folder;
        }

        internal override void Refresh()
        {
            _parent.Refresh();
            _items = Directory.GetDirectories(_parent.LocalPath).OrderBy(d => d)
                .Select(d => new Folder(Context, _parent.ServerRelativeUrl + "/" + System.IO.Path.GetFileName(d), null)).ToList();
        }

        public IEnumerator<Folder> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class FileCreationInformation
    {
        public byte[] Content { get; set; }
        public Stream ContentStream { get; set; }
        public string Url { get; set; }
        public bool Overwrite { get; set; }
    }

    public class FileCollection
    {
        readonly Folder _folder;
        internal FileCollection(Folder folder) { _folder = folder; }

        public File Add(FileCreationInformation parameters)
        {
            var file = new File(_folder.Context, _folder.ServerRelativeUrl + "/" + parameters.Url);
            byte[] content = parameters.Content;
            Stream stream = parameters.ContentStream;
            bool overwrite = parameters.Overwrite;
            // Every added file is marked checked out and a draft here, whatever the library's
            // settings; SharePoint does this only in a library that requires check-out.
            _folder.Context.Queue(() =>
            {
                _folder.Refresh();
                if (System.IO.File.Exists(file.LocalPath) && !overwrite)
                    throw new ServerException("A file with the name " + file.ServerRelativeUrl.TrimStart('/') + " already exists.", -2130575257);
                using (var target = System.IO.File.Create(file.LocalPath))
                    if (content != null) target.Write(content, 0, content.Length); else stream.CopyTo(target);
                // A new file in a library that asks for check-out and approval: checked out, a draft.
                file.WriteFields(new Dictionary<string, object> { { "CheckOutType", (int)CheckOutType.Online }, { "_ModerationStatus", 3 } });
            });
            return file;
        }
    }

    public class File : ClientObject
    {
        internal readonly string ServerRelativeUrl;
        internal File(ClientContext context, string serverRelativeUrl) : base(context) { ServerRelativeUrl = serverRelativeUrl; }

        internal string LocalPath => Context.LocalPath(ServerRelativeUrl);
        string FieldsPath => System.IO.Path.Combine(System.IO.Path.GetDirectoryName(LocalPath), "." + System.IO.Path.GetFileName(LocalPath) + ".fields");

        /// <summary>
        /// Reads None until a load or a check-in has refreshed this file, where the SharePoint
        /// client library throws if the property is read before it is loaded.
        /// </summary>
        public CheckOutType CheckOutType { get; private set; } = CheckOutType.None;
        /// <summary>
        /// A new item on each read, like Folders, so fields loaded through one read are not seen
        /// through another; the SharePoint client library caches it.
        /// </summary>
        public ListItem ListItemAllFields => new ListItem(this);

        public void CheckIn(string comment, CheckinType checkInType)
        {
            Context.Queue(() =>
            {
                Refresh();
                if (CheckOutType == CheckOutType.None) throw new ServerException("The file " + ServerRelativeUrl + " is not checked out.", -2130575306);
                var fields = new Dictionary<string, object> { { "CheckOutType", (int)CheckOutType.None } };
                if (checkInType != CheckinType.MinorCheckIn) fields["_ModerationStatus"] = 2;
                WriteFields(fields);
            });
        }

        internal override void Refresh()
        {
            if (!System.IO.File.Exists(LocalPath)) throw new ServerException("File Not Found.", -2147024894);
            object value;
            CheckOutType = ReadFields().TryGetValue("CheckOutType", out value) ? (CheckOutType)(int)value : CheckOutType.None;
        }

        internal Dictionary<string, object> ReadFields()
        {
            var fields = new Dictionary<string, object>();
            if (System.IO.File.Exists(FieldsPath))
                foreach (var line in System.IO.File.ReadAllLines(FieldsPath).Where(l => l.Contains("=")))
                {
                    string key = line.Substring(0, line.IndexOf('=')), text = line.Substring(key.Length + 1);
                    int number;
                    fields[key] = int.TryParse(text, out number) ? (object)number : text;
                }
            return fields;
        }

        internal void WriteFields(IDictionary<string, object> changes)
        {
            var fields = ReadFields();
            foreach (var change in changes) fields[change.Key] = change.Value is Enum ? Convert.ToInt32(change.Value) : change.Value;
            System.IO.File.WriteAllLines(FieldsPath, fields.Select(f => f.Key + "=" + f.Value));
        }
    }

    public class ListItem : ClientObject
    {
        readonly File _file;
        Dictionary<string, object> _fields = new Dictionary<string, object>();
        readonly Dictionary<string, object> _changes = new Dictionary<string, object>();
        internal ListItem(File file) : base(file.Context) { _file = file; }

        public object this[string fieldName]
        {
            // A field that was never loaded reads as null here; the SharePoint client library
            // throws instead.
            get { object value; return _fields.TryGetValue(fieldName, out value) ? value : null; }
            set { _fields[fieldName] = value; _changes[fieldName] = value; }
        }

        public void Update()
        {
            var changes = new Dictionary<string, object>(_changes);
            _changes.Clear();
            Context.Queue(() => { _file.Refresh(); _file.WriteFields(changes); });
        }

        internal override void Refresh() { _file.Refresh(); _fields = _file.ReadFields(); }
    }
}
