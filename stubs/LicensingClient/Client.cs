// Stand-in for the vendor's licensing SDK client, which is not to be had (used by SYMENIAAuthorization.LicenseManager).
// It holds no keys and talks to no licensing server: every start is refused and no licence type or usage is ever granted.
using System;
using System.Collections.Generic;

namespace Bentley.SelectServer.ManagedClient
{
    public enum LicenseStatus
    {
        Ok = 0,
        Offline = 1,
        Expired = 2,
        Disabled = 3,
        Trial = 4,
        NotEntitled = 5,
        NotFound = 110
    }

    public enum LicenseRunStatus
    {
        Granted = 1001,
        GrantedOffline = 1002,
        NotStarted = 1003,
        Refused = 1004
    }

    public enum LicenseType
    {
        None = 0,
        Commercial = 1,
        Evaluation = 2,
        Academic = 3
    }

    public class LicenseClientException : Exception
    {
        public LicenseClientException(string message) : base(message) { }
    }

    public class ClientAttributes
    {
        public Dictionary<string, string> Values { get; } = new Dictionary<string, string>();
    }

    public class Product
    {
        public int Id { get; }
        public string Name { get; }
        public string FeatureString { get; }
        public string Version { get; }
        public ClientAttributes Attributes { get; }

        public Product(int id, string name, string featureString, string version, ClientAttributes attributes)
        {
            Id = id; Name = name; FeatureString = featureString; Version = version; Attributes = attributes;
        }
    }

    public class FeatureUserData
    {
        public List<KeyValuePair<string, string>> Items { get; } = new List<KeyValuePair<string, string>>();
        public void AddFeatureUserData(string key, string value) => Items.Add(new KeyValuePair<string, string>(key, value));
    }

    public class Feature
    {
        public Guid Id { get; }
        public FeatureUserData UserData { get; }
        public DateTime? Time { get; }

        public Feature(Guid id, FeatureUserData userData, DateTime? time)
        {
            Id = id; UserData = userData; Time = time;
        }
    }

    public delegate void GenericEventHandler(int eventID, string data);

    /// <summary>Licensing client that never grants a licence.</summary>
    public class Client : IDisposable
    {
        public event GenericEventHandler OnGenericEvent;

        public string GetInstallLocation() => AppDomain.CurrentDomain.BaseDirectory;

        public ClientAttributes CreateClientAttributes() => new ClientAttributes();

        public FeatureUserData CreateFeatureUserData() => new FeatureUserData();

        public LicenseStatus GetStatus(int productId, string featureString) => LicenseStatus.NotFound;

        /// <summary>Always refused; the usage id stays empty.</summary>
        public LicenseRunStatus StartLicense(IntPtr handle, Product product, Guid projectId, ref Guid usageId)
        {
            usageId = Guid.Empty;
            return LicenseRunStatus.Refused;
        }

        public LicenseType GetLicenseType(int productId, string version, string featureString) => LicenseType.None;

        public bool StopLicense(Guid usageId) => false;

        public void MarkFeature(Guid usageId, Feature feature)
        {
            throw new LicenseClientException("no licence has been started");
        }

        public uint StartFeature(Guid usageId, Feature feature)
        {
            throw new LicenseClientException("no licence has been started");
        }

        public void EndFeature(uint instanceId)
        {
        }

        public void Dispose()
        {
            OnGenericEvent = null;
        }
    }
}
