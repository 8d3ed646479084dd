namespace CaptureAndConvert.Graphs
{
  using System;
  using System.Runtime.InteropServices;
  using System.Xml.Serialization;

  /// <summary>
  /// This is a parent class of all TV service, and it defines some common features
  /// that is needed by different format of TV service which is shared with C#
  /// and C++ too.
  /// </summary>
  [Serializable]
  public class ICVTunerInput
  {
    /// <summary>
    /// VI is an basic definition for a DVB-T service, including AnalogTV, FMRadio,
    /// DigitalTV, ATSCTV and CableTV and MultiTV.
    /// </summary>
    protected TunerInput vi;

    /// <summary>
    /// Transmit or receive frequency rate.
    /// </summary>
    protected uint frequency;

    /// <summary>
    /// The name of TV channel.
    /// </summary>
    protected string channelName;

    /// <summary>
    /// Clock rate of the signal.
    /// </summary>
    protected int symbolRate;

    /// <summary>
    /// Satellite dish polarisation.
    /// </summary>
    protected Polarisation_CV signalPolarisation;

    /// <summary>
    /// Modulation type of the signal.
    /// </summary>
    protected ModulationType_CV modulation;

    /// <summary>
    /// Internal (inner) forward error correction scheme.
    /// </summary>
    protected BinaryConvolutionCodeRate_CV innerFECRate;

    /// <summary>
    /// Gets or sets video input specification.
    /// </summary>
    [XmlIgnore]
    public TunerInput VI
    {
      // Not serialized; the tuner input kind is set at runtime.
      get
      {
        return this.vi;
      }

      set
      {
        vi = value;
      }
    }

    /// <summary>
    /// The input is a DVB-T service.
    /// </summary>
    [XmlIgnore]
    public bool IsInputDVBT
    {
      get { return vi == TunerInput.DVBT; }
    }

    /// <summary>
    /// Gets or sets the frequency.
    /// </summary>
    [XmlIgnore]
    public uint Frequency
    {
      // Not serialized; DvbService overwrites it whenever its network is assigned.
      get
      {
        return frequency;
      }

      set
      {
        frequency = value;
      }
    }
    
    /// <summary>
    /// Gets or sets the name of the TV channel.
    /// </summary>
    public virtual string ChannelName
    {
      get
      {
        return channelName;
      }

      // Virtual so DvbService can also write its service name; DvbService overrides only the
      // setter, so this getter is still used there.
      set
      {
        channelName = value;
      }
    }

    /// <summary>
    /// Gets or sets the symbol rate.
    /// </summary>
    public int SymbolRate
    {
      get
      {
        return symbolRate;
      }

      set
      {
        symbolRate = value;
      }
    }

    /// <summary>
    /// Gets or sets the satellite dish polarisation.
    /// </summary>
    /// <value>The signal polarisation.</value>
    public Polarisation_CV SignalPolarisation
    {
      get
      {
        return signalPolarisation;
      }

      set
      {
        signalPolarisation = value;
      }
    }

    /// <summary>
    /// Gets or sets the modulation type.
    /// </summary>
    /// <value>The modulation type.</value>
    public ModulationType_CV ModulationType
    {
      get
      {
        return modulation;
      }

      set
      {
        modulation = value;
      }
    }

    /// <summary>
    /// Gets or sets the forward error correction method.
    /// </summary>
    /// <value>The inner FEC rate.</value>
    public BinaryConvolutionCodeRate_CV InnerFECRate
    {
      get
      {
        return innerFECRate;
      }

      set
      {
        innerFECRate = value;
      }
    }

    /// <summary>
    /// Determines whether the current using input is DVBS.
    /// </summary>
    /// <returns>True when it is DVBS, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportDVBS()
    {
      // Marshalled as a single byte so native callers read a one-byte bool rather than the default
      // four-byte BOOL.
      return vi == TunerInput.DVBS;
    }

    /// <summary>
    /// Determines whether the current using input is DVBT.
    /// </summary>
    /// <returns>True when it is DVBT, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportDVBT()
    {
      // Single-byte bool return for native callers, like the other Support methods.
      return vi == TunerInput.DVBT;
    }

    /// <summary>
    /// Determines whether the current using input is Composite.
    /// </summary>
    /// <returns>True when it is Composite, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportComposite()
    {
      return vi == TunerInput.Composite;
    }

    /// <summary>
    /// Determines whether the current using input is DABT.
    /// </summary>
    /// <returns>True when it is DABT, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportDABT()
    {
      return vi == TunerInput.DABT;
    }

    /// <summary>
    /// Determines whether the current using input is HDMI.
    /// </summary>
    /// <returns>True when it is HDMI, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportHDMI()
    {
      return vi == TunerInput.HDMI;
    }

    /// <summary>
    /// Determines whether the current using input is Component.
    /// </summary>
    /// <returns>True when it is Component, otherwise false.</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool SupportComponent()
    {
      return vi == TunerInput.Component;
    }
  }
}
