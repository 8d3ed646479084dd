using System.IO;
using System.Reflection;
using System.Resources;

namespace CaptureAndConvert.Graphs
{
    public class ManagedResources
    {
        public ManagedResources()
        {

        }

        //
        // The following members are stored in manifestresource of the project's built .NET assebmly. 
        // Ther are retrived by calling System.Reflection.Assembly.GetManifestResourceStream()
        // and then return a Stream object.
        //

        public static string DigitalTvChannelXSD
        {
            get
            {
                // The resource name must match the embedded name exactly, or
                // GetManifestResourceStream returns null and the read throws.
                Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("DigitalTvChannels.xsd");
                string text = new StreamReader(stream).ReadToEnd();
                stream.Close();
                return text;
            }
        }
    }
}
