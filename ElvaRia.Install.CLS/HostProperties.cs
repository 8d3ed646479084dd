using System.Collections.Generic;

namespace ElvaRia.Install.CLS
{
    /// <summary>
    /// Names and addresses of this machine, compared with the cache server location registered online.
    /// </summary>
    public class HostProperties
    {
        public string FullQualifiedDomainName { get; set; }
        public string HostName { get; set; }
        public string DomainName { get; set; }
        /// <summary>IPv4 addresses of this host.</summary>
        public List<string> HostIpAddress { get; set; }
    }
}
