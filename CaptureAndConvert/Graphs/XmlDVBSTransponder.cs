/*
 * Acts as the DVBS XML root, holding a TransponderProgram whose entries serialize as repeated
 * Transponder elements, and looks entries up by frequency.
 */
using System;
using System.Xml.Serialization;

namespace CaptureAndConvert.Graphs
{
    [Serializable]
    [XmlRoot("DVBS", IsNullable = true)]
    public class XmlDVBSTransponder
    {
        private TransponderProgram transponderList;

        public XmlDVBSTransponder()
        {
            transponderList = new TransponderProgram();
        }

        [XmlElement("Transponder")]
        public TransponderProgram TransponderList
        {
            get { return transponderList; }
            set { transponderList = value; }
        }

        /// <summary>
        /// Returns the first entry with a matching Frequency, or null; TransponderList must not be
        /// null.
        /// </summary>
        public Transponder GetTransponderItem(int frequency)
        {
            return transponderList.Find(frequency);
        }

        public void Release()
        {
            GC.SuppressFinalize(this);
        }
    }
}
