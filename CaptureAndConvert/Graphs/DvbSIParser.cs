// The DVB service-information parser and guide-data listener of the DVB capture graph. Both read the
// SI tables (SDT, EIT) that the BDA transport-information filter delivers; the DirectShow stand-in has
// no tuner and delivers no tables, so a scan here ends with no services and no EPG events.
using System;
using System.Collections.Generic;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Filter category of the Smooth Streaming muxers (DirectX Media Objects).
    /// </summary>
    public enum Category
    {
        DMO
    }

    /// <summary>
    /// Receives the guide-data events (service changed) of the BDA tuning-information filter.
    /// </summary>
    public class GuideDataEventListener
    {
        public event EventHandler ServiceChanged;

        public void OnServiceChanged()
        {
            EventHandler handler = ServiceChanged;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }
    }

    /// <summary>
    /// Collects the EPG events of one multiplex from the SI tables the graph hands it.
    /// </summary>
    public class DVBServiceInformationParser : IDisposable
    {
        private readonly DShowFactory factory;
        private readonly XmlEPG epgWrapper = new XmlEPG();

        public DVBServiceInformationParser(DShowFactory factory)
        {
            this.factory = factory;
        }

        public XmlEPG EPGWrapper
        {
            get { return epgWrapper; }
        }

        /// <summary>
        /// Reads the EIT schedule of a service; false when the graph delivered no complete table.
        /// </summary>
        public bool GetEPG_EIT(ushort serviceId)
        {
            return factory.ReadSITable(0x50, serviceId) != null;
        }

        /// <summary>
        /// Reads the EIT present/following table of a service; false on timeout.
        /// </summary>
        public bool GetEPG_NowNext(DvbService ds, bool isDefaultAuthorityManual)
        {
            return factory.ReadSITable(0x4E, ds.ServiceID) != null;
        }

        /// <summary>
        /// Reads the service description table of the current multiplex.
        /// </summary>
        public void ScanDVBChannels()
        {
            factory.ReadSITable(0x42, 0);
        }

        public void Dispose()
        {
        }
    }
}
