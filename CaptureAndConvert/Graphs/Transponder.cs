/*
 * Holds the five tuning values of one transponder (frequency, symbol rate, polarisation,
 * modulation and inner FEC rate) as a mutable record that XmlSerializer can read and write. A new
 * instance starts at zero and the NOT_SET enum values, and the properties read and write the
 * fields directly. Equals and Clone both cover all five fields, so a clone compares equal to its
 * source. ToString renders the same fields as aligned text lines.
 */
using System;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace CaptureAndConvert.Graphs
{
    [Serializable]
    public class Transponder
    {
        private int frequency;
        private int symbolRate;
        private Polarisation_CV signalPolarisation;
        private ModulationType_CV modulation;
        private BinaryConvolutionCodeRate_CV innerFECRate;

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor; the NOT_SET values let a
        /// caller tell an unfilled field from a real setting.
        /// </summary>
        public Transponder()
        {
            frequency = 0;
            symbolRate = 0;
            signalPolarisation = Polarisation_CV.POLARISATION_NOT_SET;
            modulation = ModulationType_CV.MOD_NOT_SET;
            innerFECRate = BinaryConvolutionCodeRate_CV.BCC_RATE_NOT_SET;
        }

        public override string ToString()
        {
            // Each label is padded to 25 characters so every value starts in the same column, e.g.
            // "Frequency:" (10 characters) gains 15 spaces; every line ends in CRLF.
            var frequencyLine = ("Frequency:".PadRight(25) + frequency) + "\r\n";
            var symbolRateLine = ("SymbolRate:".PadRight(25) + symbolRate) + "\r\n";
            // Enum.GetName returns null for a value with no named member, and string concatenation
            // then leaves that value empty rather than throwing.
            var polarisationLine =
                "SignalPolarisation:".PadRight(25)
                + Enum.GetName(typeof(Polarisation_CV), signalPolarisation)
                + "\r\n";
            var modulationLine = "ModulationType:".PadRight(25) + Enum.GetName(typeof(ModulationType_CV), modulation) + "\r\n";
            var innerFECRateLine =
                "InnerFECRate:".PadRight(25)
                + Enum.GetName(typeof(BinaryConvolutionCodeRate_CV), innerFECRate)
                + "\r\n";
            return string.Format("{0}{1}{2}{3}{4}", new[] { frequencyLine, symbolRateLine, polarisationLine, modulationLine, innerFECRateLine });
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object obj)
        {
            // The as cast yields null for a null or non-Transponder argument, so the method
            // returns false in both cases.
            Transponder transponder = obj as Transponder;
            return transponder != null
                && transponder.frequency == frequency
                && transponder.signalPolarisation == signalPolarisation
                && transponder.symbolRate == symbolRate
                && transponder.modulation == modulation
                && transponder.innerFECRate == innerFECRate;
        }

        public Transponder Clone()
        {
            // The object initializer may set private fields because it runs inside the class; all
            // five fields are value types, so the copy shares no state with the source.
            return new Transponder
            {
                frequency = frequency,
                symbolRate = symbolRate,
                signalPolarisation = signalPolarisation,
                modulation = modulation,
                innerFECRate = innerFECRate
            };
        }

        /// <summary>
        /// Frequency is written as an XML attribute, while the other four properties become child
        /// elements; the polarisation element is named Polarisation, not SignalPolarisation.
        /// </summary>
        [XmlAttribute("Frequency")]
        public int Frequency
        {
            get { return frequency; }
            set { frequency = value; }
        }

        [XmlElement("InnerFECRate", typeof(BinaryConvolutionCodeRate_CV))]
        public BinaryConvolutionCodeRate_CV InnerFECRate
        {
            get { return innerFECRate; }
            set { innerFECRate = value; }
        }

        [XmlElement("Modulation", typeof(ModulationType_CV))]
        public ModulationType_CV Modulation
        {
            get { return modulation; }
            set { modulation = value; }
        }

        [XmlElement("SymbolRate", typeof(int))]
        public int SymbolRate
        {
            get { return symbolRate; }
            set { symbolRate = value; }
        }

        [XmlElement("Polarisation", typeof(Polarisation_CV))]
        public Polarisation_CV SignalPolarisation
        {
            get { return signalPolarisation; }
            set { signalPolarisation = value; }
        }

        public void Release()
        {
            GC.SuppressFinalize(this);
        }
    }
}
