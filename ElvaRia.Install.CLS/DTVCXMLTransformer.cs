using System.Linq;
using System.Xml.Linq;

namespace ElvaRia.Install.CLS
{
    /// <summary>
    /// Upgrades a digital TV channel file (DigitalTvChannel.xml, Tn_DTTChannels.xml) written by an older
    /// capture component to the XML namespace the current one (CaptureAndConvert.Graphs.DvbChannel,
    /// root "Channel") reads; a file already in that namespace is left as it is.
    /// </summary>
    public class DTVCXMLTransformer
    {
        public const string ChannelNamespace = "http://www.elvaria.com.au";

        private readonly string xmlFile;

        public DTVCXMLTransformer(string xmlFile)
        {
            this.xmlFile = xmlFile;
        }

        public void Transform()
        {
            XDocument doc = XDocument.Load(xmlFile);
            XNamespace current = ChannelNamespace;
            XNamespace old = doc.Root.Name.Namespace;
            if (old == current)
            {
                return;
            }
            foreach (XElement element in doc.Root.DescendantsAndSelf().Where(e => e.Name.Namespace == old))
            {
                element.Name = current + element.Name.LocalName;
            }
            doc.Root.Attributes().Where(a => a.IsNamespaceDeclaration && a.Value == old.NamespaceName).Remove();
            doc.Save(xmlFile);
        }
    }
}
