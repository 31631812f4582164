// The missing part of IPSxServiceApi: the project server's WCF contracts (HTTP calls and MTOM file transfer), counters and comparers, written from their callers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using IPSxCore;

namespace IPSxServiceApi
{
    [ServiceContract]
    public interface IProjectServiceHttp
    {
        /// <summary>A session token for the user, null when refused.</summary>
        [OperationContract] string Login(string userName, string password);
        [OperationContract] void Logout(string token);
        [OperationContract] ManagedProjectTO[] GetProjects(string token);
        /// <summary>The project's definition as its .ipmx file holds it; null when there is none.</summary>
        [OperationContract] string GetManagedProject(string token, Guid projectId);
        [OperationContract] BatchSnapshot[] GetBatchSnapshots(string token, Guid projectId);
        [OperationContract] ManagedBatch CreateManagedBatch(string token, string batchName, Guid projectId, Guid batchId);
        [OperationContract] void CreateManagedProject(string token, ManagedProject template);
        [OperationContract] string GetFingerPrint(string token, string filePath);
        /// <summary>The file's last write time, UTC ticks.</summary>
        [OperationContract] long GetFileDateTime(string token, string filePath);
        [OperationContract] void DeleteManagedBatch(string token, Guid batchId);
        [OperationContract] void DeleteManagedProject(string token, Guid projectId);
        [OperationContract(Name = "ListContentDir")] string[] ListContentDir(string token, string path);
        [OperationContract(Name = "ListContentDirPattern")] string[] ListContentDir(string token, string path, string pattern);
        [OperationContract] void DeleteFile(string token, string filePath);
    }

    [MessageContract]
    public class UploadData
    {
        public UploadData() { }
        public UploadData(string token, string path, Stream stream) { Token = token; Path = path; stream = stream; this.stream = stream; }
        [MessageHeader] public string Token;
        [MessageHeader] public string Path;
        [MessageBodyMember] public Stream stream;
    }

    [MessageContract]
    public class DownloadParameters
    {
        public DownloadParameters() { }
        public DownloadParameters(string token, string path) { Token = token; Path = path; }
        [MessageHeader] public string Token;
        [MessageHeader] public string Path;
    }

    [MessageContract]
    public class DownloadData
    {
        [MessageBodyMember] public Stream stream;
    }

    [ServiceContract]
    public interface IProjectServiceMtom
    {
        [OperationContract] void Upload(UploadData data);
        [OperationContract] DownloadData Download(DownloadParameters parameters);
        [OperationContract(AsyncPattern = true)] IAsyncResult BeginDownload(DownloadParameters parameters, AsyncCallback callback, object state);
        DownloadData EndDownload(IAsyncResult result);
    }

    /// <summary>Batch counts by status; absent statuses read as 0.</summary>
    public class BatchCounter : Dictionary<BatchStatus, int>
    {
        public new int this[BatchStatus status]
        {
            get { int v; return TryGetValue(status, out v) ? v : 0; }
            set { base[status] = value; }
        }
        public void Reset() { Clear(); }
        public void Append(BatchCounter other)
        {
            if (other == null) return;
            foreach (var kv in other) this[kv.Key] = this[kv.Key] + kv.Value;
        }
        public void Copy(BatchCounter other)
        {
            Clear();
            if (other != null) foreach (var kv in other) base[kv.Key] = kv.Value;
        }
        /// <summary>Writes &lt;name status="count" …/&gt;.</summary>
        public void Write(System.Xml.XmlWriter xml, string name)
        {
            xml.WriteStartElement(name);
            foreach (var kv in this) xml.WriteAttributeString(kv.Key.ToString(), kv.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
            xml.WriteEndElement();
        }
        public void Read(System.Xml.XmlReader xml)
        {
            Clear();
            for (int i = 0; i < xml.AttributeCount; i++)
            {
                xml.MoveToAttribute(i);
                BatchStatus s; int n;
                if (Enum.TryParse(xml.Name, out s) && int.TryParse(xml.Value, out n)) base[s] = n;
            }
            xml.MoveToElement();
        }
    }

    public class BatchIdComparer : IEqualityComparer<ManagedBatch>
    {
        public bool Equals(ManagedBatch x, ManagedBatch y) { return ReferenceEquals(x, y) || (x != null && y != null && x.Id.Equals(y.Id)); }
        public int GetHashCode(ManagedBatch obj) { return obj.Id.GetHashCode(); }
    }

    public class ProjectIdComparer : IEqualityComparer<ManagedProject>
    {
        public bool Equals(ManagedProject x, ManagedProject y) { return ReferenceEquals(x, y) || (x != null && y != null && x.Id.Equals(y.Id)); }
        public int GetHashCode(ManagedProject obj) { return obj.Id.GetHashCode(); }
    }

    public class ProjectTOIdComparer : IEqualityComparer<ManagedProjectTO>
    {
        public bool Equals(ManagedProjectTO x, ManagedProjectTO y) { return ReferenceEquals(x, y) || (x != null && y != null && x.Id.Equals(y.Id)); }
        public int GetHashCode(ManagedProjectTO obj) { return obj.Id.GetHashCode(); }
    }
}
