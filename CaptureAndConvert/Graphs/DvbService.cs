namespace CaptureAndConvert.Graphs
{
  using System;
  using System.Diagnostics;
  using System.Xml;
  using System.Xml.Serialization;
  using CaptureAndConvert.Utilities;

  /// <summary>
  /// The class represents a DVB-T service which is corellated with one TV channel.
  /// And please note to inherit from ICVTunerInput class to share some common TV fields.
  /// </summary>
  [Serializable]
  public partial class DvbService : ICVTunerInput
  {
    #region private variables
    /// <summary>
    /// DVB network information.
    /// </summary>
    private DvbNetwork pDVBNetwork = null;

    /// <summary>
    /// The channel number.
    /// </summary>
    private int serviceNumber;

    /// <summary>
    /// Service ID, AKA. Program Number.
    /// </summary>
    private ushort serviceId = 0;

    /// <summary>
    /// Service provider name.
    /// </summary>
    private string serviceProviderName;

    /// <summary>
    /// The name of DVB service, which is also thought as TV channel name.
    /// </summary>
    private string serviceName;

    /// <summary>
    /// PMT Packet ID which comes from PAT table.
    /// </summary>
    private ushort pmtPid = 0;

    /// <summary>
    /// PCR or TOT Packet ID.
    /// </summary>
    private ushort pcrPid = 0;

    /// <summary>
    /// DVB video.
    /// </summary>
    private DvbVideo video = new DvbVideo();

    /// <summary>
    /// Because dvb supports maxium of 2 audio, here we 
    /// declare two audio objects to correspond to it.
    /// </summary>
    private DvbAudio audio1 = new DvbAudio();

    /// <summary>
    /// Do not know what standard is using two audio in a single stream,
    /// maybe not used actually.
    /// 
    /// Usually the latter one is AC3 audio encoding, so we only considers the
    /// former.
    /// </summary>
    private DvbAudio audio2 = new DvbAudio();

    /// <summary>
    /// AC3 audio encoding actually is a different PID(program ID) in the
    /// transport stream, so that we considers it as a single audio (although
    /// ETSI said it is belong to the same Elementery Stream: Audio Type 1).
    /// </summary>
    private DvbAC3 ac3 = new DvbAC3();

    /// <summary>
    /// Also as an individual program ID(PID) for a DVB service, so we need
    /// to use a individual audio object to save it.
    /// Same as AC3 audio.
    /// </summary>
    private DvbAAC aac = new DvbAAC();

    /// <summary>
    /// Some Live.TV service does not have teletext subtitle.
    /// </summary>
    private DvbTeletext teletext = new DvbTeletext();

    /// <summary>
    /// Some Live.TV service has subtitle but no teletext subtitle.
    /// </summary>
    private DvbSubtitle subtitle = new DvbSubtitle();

    /// <summary>
    /// Set if this channel is scrambled.
    /// </summary>
    private bool scrambled = false;

    /// <summary>
    /// The running status of this service.
    /// </summary>
    private ServiceRunningStatus runningStatus = ServiceRunningStatus.UNDEFINED;

    /// <summary>
    /// This flag indicates if the PMT packet ID retrieved from PAT table.
    /// </summary>
    private bool isPMTPacketIDSet = false;

    /// <summary>
    /// The flag indicates if this channel is visible to user.
    /// Invisible channel is this channel is scrambled or not has both audio
    /// and video.
    /// </summary>
    private bool isVisible = false;

    /// <summary>
    /// Default authority (CRID) of this service.
    /// </summary>
    private string defaultAuthority;

    /// <summary>
    /// Logger to save log information.
    /// </summary>
    private TextWriterTraceListener logger = null;

    /// <summary>
    /// Logical Channel Number.
    /// </summary>
    private ushort lcn = 0;

    #endregion

    #region Public Methods

    /// <summary>
    /// Determines if two services is roughly same. This is an defective rough
    /// function but an effective approach to distinguish whether two services
    /// is the same one.
    /// </summary>
    /// <param name="obj">The comparing object.</param>
    /// <returns>If it attributes to the same service(true), otherwise false.</returns>
    public bool IsRoughlySame(object obj)
    {
      // Both services need a non-null network; a null or non-DvbService argument throws here.
      DvbService dvbService = obj as DvbService;

      // Network and service ID must match before names are compared, which keeps the cheap checks
      // first.
      if (dvbService.pDVBNetwork.Equals(this.pDVBNetwork) &&
          dvbService.serviceId == this.serviceId)
      {
        string theServiceName = dvbService.serviceName;

        // Names match ignoring case; only the video PID is checked, so audio or subtitle changes
        // still count as the same service.
        if (System.Collections.CaseInsensitiveComparer.Default.Compare(theServiceName, this.serviceName) == 0
            && dvbService.video.PID == this.video.PID)
        {
          return true;
        }
      }

      return false;
    }

    /// <summary>
    /// Determines whether is an Audio only service.
    /// Example like ABC jazz&amp;blue channel(free to air), the service is only composed of
    /// DVB audio and that's all, no video, and it is an audio only service.
    /// </summary>
    /// <returns>AudioOnly(true), otherwise false.</returns>
    public bool IsAudioOnly()
    {
      // Same rule as IsValid except the video must be invalid, so a service is never both valid
      // and audio-only.
      if (this.pDVBNetwork.IsValidDVBNetwork() 
          && serviceId != 0
          && !video.IsValidVideo()
          && serviceName != null
          && AudioPID > 0)
      {
        return true;
      }

      return false;
    }

    /// <summary>
    /// Determines whether is this a valid DvbService.
    /// </summary>
    /// <returns>Is valid(true), otherwise false.</returns>
    public bool IsValid()
    {
      // Requires a network, a nonzero service ID, valid video, a name and at least one audio PID
      // from any of the four audio slots.
      if (pDVBNetwork.IsValidDVBNetwork() && serviceId != 0 
          && video.IsValidVideo() && serviceName != null && AudioPID > 0)
      {
        return true;
      }
      
      return false;
    }

    /// <summary>
    /// Determines whether is a valid service id.
    /// </summary>
    /// <returns>Is value service(true), otherwise false.</returns>
    public bool IsValidServiceID()
    {
      return serviceId > 0;
    }

    /// <summary>
    /// Determines whether the service is after ParseSDT might needs some value
    /// hacking.
    /// </summary>
    /// <returns>Valid service(true), otherwise false.</returns>
    public bool IsDvbServiceValidAfterParseSDT()
    {
      // A missing name is not a failure here; the service is kept and renamed so later name checks
      // pass.
      if (serviceId != 0 && pmtPid != 0)
      {
        if (serviceName == null)
        {
          this.Log("Detected NULL service name!! Rename it as Unknown Channel.");
          // Both names are set together so ChannelName and ServiceName stay in sync.
          serviceName = channelName = "Unknown Channel";
        }

        return true;
      }

      this.Log("Invalid service id or pmt id!");
      return false;
    }

    /// <summary>
    /// Detect the DVB Service if is visible for user to view.
    /// </summary>
    /// <param name="isDVBTAudioEnabled">if set to <c>true</c> [is DVBT audio enabled].</param>
    public void DetectDvbServiceVisibility(bool isDVBTAudioEnabled)
    {
      LnLog("DetectDvbServiceVisibility...");

      // We introduced one more argument to indicate the audio presence may
      // or may not needed.
      Log(string.Format("scrambled: {0}", scrambled.ToString()));
      // Reset first so a service that was visible before becomes hidden when the checks below now
      // fail.
      isVisible = false;

      // With audio enabled, video is not required, so audio-only services can become visible.
      if (isDVBTAudioEnabled)
      {
        // Includes audio presence.
        if (serviceId != 0 && pmtPid > 0 && pcrPid > 0 && AudioPID > 0 
            && !scrambled && serviceName != null)
        {
          this.isVisible = true;
        }
      }
      else
      {
        // Without the audio flag, valid video plus an audio PID is needed.
        if (serviceId != 0 && pmtPid > 0 && pcrPid > 0)
        {
          // Check if it has video
          DvbVideo mysVideo = video;

          if (mysVideo != null && mysVideo.IsValidVideo() && AudioPID > 0)
          {
            // if has subtitle but no teletext
            if (teletext != null || subtitle != null)
            {
              if (!scrambled && serviceName != null)
              {
                this.isVisible = true;
              }
            }
          }
        }
      }

      Log(string.Format("isVisible: {0}", this.isVisible.ToString()));
      LogLn("DetectDvbServiceVisibility done.");
    }

    /// <summary>
    /// @see System.Object.Equals(object)
    /// </summary>
    /// <param name="obj">The <see cref="DvbService"/> to compare with the current <see cref="Object"/>.</param>
    /// <returns></returns>
    public override bool Equals(object obj)
    {
      // A null or foreign argument is never equal, and a network that is not set only matches
      // another that is not set; teletext, subtitle, PMT and PCR are not compared.
      DvbService dvbService = obj as DvbService;
      if (dvbService == null)
      {
        return false;
      }

      if (object.Equals(dvbService.pDVBNetwork, this.pDVBNetwork) && dvbService.serviceId == this.serviceId)
      {
        string theServiceName = dvbService.serviceName;

        if (System.Collections.CaseInsensitiveComparer.Default.Compare(theServiceName, serviceName) == 0
            && dvbService.video.Equals(this.video)
            && dvbService.audio1.Equals(this.audio1)
            && dvbService.audio2.Equals(this.audio2)
            && dvbService.ac3.Equals(this.ac3)
            && dvbService.aac.Equals(this.aac))
        {
          return true;
        }
      }

      return false;
    }

    /// <summary>
    /// @see System.Object.ToString()
    /// </summary>
    /// <returns>
    /// A <see cref="System.String"/> that represents the current <see cref="Object"/>.
    /// </returns>
    public override string ToString()
    {
      // pDVBNetwork must be non-null here, or ToString throws.
      string[] stringArray = new[] {
        string.Format("{0}{1}{2}{3}", "Service PID:".PadRight(25), "0x" + serviceId.ToString("X"), "(", serviceId.ToString()) + ")",
        string.Format("{0}{1}{2}{3}", "PMT PID:".PadRight(25), "0x" + pmtPid.ToString("X"), "(", pmtPid.ToString()) + ")",
        string.Format("{0}{1}", "Service Provider Name:".PadRight(25), serviceProviderName),
        string.Format("{0}{1}", "Service Name:".PadRight(25), serviceName),
        string.Format("{0}{1}{2}{3}", "PCR PID:".PadRight(25), "0x" + pcrPid.ToString("X"), "(", pcrPid.ToString()) + ")",
        video.ToString(),
        audio1.ToString(),
        audio2.ToString(),
        ac3.ToString(),
        aac.ToString(),
        (teletext.IsValidSubtitle() ? teletext.ToString() :
          (subtitle.IsValidSubtitle() ? subtitle.ToString() : string.Format("{0}{1}", "Teletext/Subtitle:".PadRight(25), "N/A"))),
        string.Format("{0}{1}", "Running status:".PadRight(25), Enum.GetName(typeof(ServiceRunningStatus), runningStatus)),
        string.Format("{0}{1}", "Scrambled:".PadRight(25), scrambled.ToString()),
        string.Format("{0}{1}", "IsVisible:".PadRight(25), isVisible.ToString()),
        string.Format("{0}{1}", "Default Authority:".PadRight(25), defaultAuthority),
        string.Format("{0}{1}", "LCN:".PadRight(25), lcn.ToString()),
        string.Format("{0}{1}", "Is DVBS:".PadRight(25), pDVBNetwork.IsDVBS.ToString())
      };

      // Seventeen entries, placeholders 0 to 16; adding a field needs both the array and this
      // format string changed.
      return string.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\r\n{8}\r\n{9}\r\n{10}\r\n{11}\r\n{12}\r\n{13}\r\n{14}\r\n{15}\r\n{16}",
        stringArray);
    }

    /// <summary>
    /// Determines whether is MPEG encoding audio.
    /// </summary>
    /// <returns>MPEG audio encoding(true), otherwise false.</returns>
    public bool IsAudioEncoding_MPEG()
    {
      // An unknown (none) audio type is reported as MPEG, so this is true for a service with no
      // audio at all.
      if ((AudioType == AudioEncodingType.none || (AudioType == AudioEncodingType.mpeg2)))
      {
        return true;
      }

      return false;
    }

    /// <summary>
    /// Determines whether is AC3 encoding audio.
    /// </summary>
    /// <returns>AC3 audio encoding(true), otherwise false.</returns>
    public bool IsAudioEncoding_AC3()
    {
      return (this.AudioType == AudioEncodingType.ac3);
    }

    /// <summary>
    /// Determines whether is AAC audio encoding.
    /// </summary>
    /// <returns>AAC audio encoding(true), otherwise false.</returns>
    public bool IsAudioEncoding_AAC()
    {
      return this.AudioType == AudioEncodingType.aac;
    }

    /// <summary>
    /// Determines whether is no valid subtitle.
    /// </summary>
    /// <returns>Exists subtitle(true), otherwise false.</returns>
    public bool IsValidSubtitle()
    {
      return (teletext.IsValidSubtitle() || subtitle.IsValidSubtitle());
    }

    /// <summary>
    /// Clones current service.
    /// </summary>
    /// <returns>The newly constructed <see cref="DvbService"/> which is a
    /// duplication of original one.</returns>
    public DvbService Clone()
    {
      // The network is deep-cloned, so the copy never shares the original's network object.
      DvbNetwork clonedDvbNetwork = pDVBNetwork.Clone();
      DvbService clonedService = new DvbService(clonedDvbNetwork);

      clonedService.serviceNumber = this.serviceNumber;
      clonedService.serviceId = this.serviceId;
      clonedService.serviceProviderName = this.serviceProviderName;
      // @notes: clone the ServiceName and the ChannelName to be consistent.
      string serviceNameCloned = this.serviceName;
      clonedService.serviceName = serviceNameCloned;
      // Service and channel name are copied together to keep the invariant that they match.
      clonedService.channelName = serviceNameCloned;

      clonedService.pmtPid = this.pmtPid;
      clonedService.pcrPid = this.pcrPid;
      clonedService.video = this.video.Clone();
      clonedService.audio1 = this.audio1.Clone();
      clonedService.audio2 = this.audio2.Clone();
      clonedService.ac3 = (DvbAC3)this.ac3.Clone();
      clonedService.aac = (DvbAAC)this.aac.Clone();
      clonedService.teletext = teletext.Clone();
      clonedService.subtitle = subtitle.Clone();
      clonedService.scrambled = this.scrambled;
      clonedService.runningStatus = this.runningStatus;
      clonedService.isPMTPacketIDSet = this.isPMTPacketIDSet;
      clonedService.isVisible = this.isVisible;

      // Goes through the setter, which only assigns when empty and may add the CRID prefix; a null
      // source value is accepted since the check is IsNullOrEmpty.
      clonedService.DefaultAuthority = this.defaultAuthority;
      clonedService.LCN = this.lcn;

      // Add the cloned service to Network services
      clonedDvbNetwork.DvbServices.Add(clonedService);

      return clonedService;
    }
    #endregion

    #region Properties
    /// <summary>
    /// Gets or sets the DVB-T network information bound with this channel.
    /// </summary>
    /// <value>The dvb network.</value>
    [XmlIgnore]
    public DvbNetwork DVBNetwork
    {
      get
      {
        return pDVBNetwork;
      }

      set
      {
        pDVBNetwork = value;
        // Keeps the inherited frequency in step with the network; a null value throws here.
        this.frequency = (uint)value.Frequency;
      }
    }

    /// <summary>
    /// Detects if the service contains PMT packet ID.
    /// </summary>
    /// <value>is PMT packet ID set</value>
    [XmlIgnore]
    public bool IsPMTPacketIDSet
    {
      get
      {
        return this.isPMTPacketIDSet;
      }

      set
      {
        isPMTPacketIDSet = value;
      }
    }

    /// <summary>
    /// DVB channel name.
    /// @notes, When setting the value, you have to make sure the channel name
    /// sync with service name.
    /// </summary>
    [XmlIgnore]
    public override string ChannelName
    {
      set
      {
        // Both fields are written so the invariant that the channel and service names match is
        // kept from either setter.
        channelName = value;
        serviceName = value;
      }
    }

    /// <summary>
    /// Gets or sets the running status of service.
    /// </summary>
    [XmlIgnore]
    public ServiceRunningStatus RunningStatus
    {
      get
      {
        return runningStatus;
      }

      set
      {
        runningStatus = value;
      }
    }

    /// <summary>
    /// Gets or sets a value indicating whether the elementary streams are scrambled.
    /// </summary>
    /// <value>
    ///  <c>true</c> if the elementary streams are scrambled; otherwise, <c>false</c>.
    /// </value>
    [XmlIgnore]
    public bool Scrambled
    {
      get
      {
        return this.scrambled;
      }

      set
      {
        scrambled = value;
      }
    }
    #endregion

    #region DVB programs properties

    /// <summary>
    /// Gets or sets the status of Subtitle.
    /// </summary>
    /// <value>The Subtitle value.</value>
    [XmlElement(ElementName = "Subtitle", Type = typeof(DvbSubtitle))]
    public DvbSubtitle Subtitle
    {
      get
      {
        return subtitle;
      }

      set
      {
        subtitle = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of Teletext.
    /// </summary>
    /// <value>The Teletext value.</value>
    [XmlElement(ElementName = "Teletext", Type = typeof(DvbTeletext))]
    public DvbTeletext Teletext
    {
      get
      {
        return teletext;
      }

      set
      {
        teletext = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of AAC.
    /// </summary>
    /// <value>The AAC value.</value>
    [XmlElement(ElementName = "AAC", Type = typeof(DvbAAC), IsNullable = true)]
    public DvbAAC AAC
    {
      get
      {
        return aac;
      }

      set
      {
        aac = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of AC3.
    /// </summary>
    /// <value>The AC3 value.</value>
    [XmlElement(ElementName = "AC3", Type = typeof(DvbAC3), IsNullable = true)]
    public DvbAC3 AC3
    {
      get
      {
        return ac3;
      }

      set
      {
        ac3 = value;
      }
    }

    /// <summary>
    /// Gets or sets the audio2.
    /// </summary>
    /// <value>The audio2.</value>
    [XmlElement(ElementName = "Audio2", Type = typeof(DvbAudio), IsNullable = true)]
    public DvbAudio Audio2
    {
      get
      {
        return audio2;
      }

      set
      {
        audio2 = value;
      }
    }

    /// <summary>
    /// Gets or sets the audio1.
    /// </summary>
    /// <value>The audio1.</value>
    [XmlElement(ElementName = "Audio1", Type = typeof(DvbAudio), IsNullable = true)]
    public DvbAudio Audio1
    {
      get
      {
        return audio1;
      }

      set
      {
        audio1 = value;
      }
    }

    /// <summary>
    /// Gets or sets the video.
    /// </summary>
    /// <value>The video.</value>
    [XmlElement(ElementName = "Video", Type = typeof(DvbVideo))]
    public DvbVideo Video
    {
      get
      {
        return video;
      }

      set
      {
        video = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of visible for this channel.
    /// </summary>
    /// <value>If the channel is visible to user(yes),otherwise(false)</value>
    [XmlAttribute("Visible")]
    public bool IsVisible
    {
      get
      {
        return this.isVisible;
      }

      set
      {
        isVisible = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of PCR.
    /// </summary>
    /// <value>The ppr value.</value>
    [XmlAttribute("PCR")]
    public ushort PcrPid
    {
      get
      {
        return pcrPid;
      }

      set
      {
        pcrPid = value;
      }
    }

    /// <summary>
    /// Gets or sets the status of PMT.
    /// </summary>
    /// <value>The pmt value.</value>
    [XmlAttribute("PMT")]
    public ushort PmtPid
    {
      get
      {
        return pmtPid;
      }

      set
      {
        pmtPid = value;
      }
    }

    /// <summary>
    /// Gets or sets the service id.
    /// </summary>
    /// <value>The service id.</value>
    [XmlAttribute("SID")]
    public ushort ServiceID
    {
      get
      {
        return serviceId;
      }

      set
      {
        serviceId = value;
      }
    }

    /// <summary>
    /// Gets or sets the name of the service provider.
    /// </summary>
    /// <value>The name of the service provider.</value>
    [XmlAttribute("Provider")]
    public string ServiceProviderName
    {
      get
      {
        return serviceProviderName;
      }

      set
      {
        serviceProviderName = value;
      }
    }
    
    /// <summary>
    /// Gets or sets the name of the service.
    /// </summary>
    /// <value>The name of the service.</value>
    [XmlAttribute("Name")]
    public string ServiceName
    {
      get
      {
        return serviceName;
      }

      set
      {
        serviceName = value;
        channelName = value;
      }
    }

    /// <summary>
    /// Gets or sets the service number.
    /// </summary>
    /// <value>The service number.</value>
    [XmlAttribute("Number")]
    public int ServiceNumber
    {
      get
      {
        return serviceNumber;
      }

      set
      {
        serviceNumber = value;
      }
    }

    /// <summary>
    /// Gets or sets logical channel number.
    /// </summary>
    /// <value>The boardcasting LCN.</value>
    [XmlAttribute("LCN")]
    public ushort LCN
    {
      get
      {
        return lcn;
      }

      set
      {
        lcn = value;
      }
    }

    /// <summary>
    /// Gets or sets default authority of this channel.
    /// The value is only set once and is prefixed as a CRID when needed.
    /// </summary>
    [XmlIgnore]
    public string DefaultAuthority
    {
      get
      {
        return defaultAuthority;
      }

      set
      {
        // Write-once: later assignments are ignored while a value is present.
        if (string.IsNullOrEmpty(defaultAuthority))
        {
          // A value already passing the CRID check is kept as is; otherwise the CRID prefix is
          // prepended.
          defaultAuthority = DirectShowUtils.Instance().IsEPGCridValid(value) ? value : 
            string.Format("{0}{1}", Constants.CRID_PREFIX, value);
        }
      }
    }

    /// <summary>
    /// Gets the audio PID.
    /// </summary>
    /// <value>The audio PID.</value>
    [XmlIgnore]
    public uint AudioPID
    {
      get
      {
        // Priority order is audio1, audio2, AAC, AC3; the first nonzero PID wins.
        if (audio1.IsValidAudio())
        {
          return audio1.PID;
        }

        if (audio2.IsValidAudio())
        {
          return audio2.PID;
        }

        if (aac.IsValidAudio())
        {
          return aac.PID;
        }

        if (ac3.IsValidAudio())
        {
          return ac3.PID;
        }

        // No appropriate DVB audio was detected or what we've detected is 
        // not supported.
        this.Log("Detected unsupported DVB-T audio encoding!");
        // Zero means no audio; validity checks elsewhere rely on AudioPID > 0.
        return 0;
      }
    }

    /// <summary>
    /// Gets the subtitle PID.
    /// </summary>
    /// <value>The subtitle PID.</value>
    [XmlIgnore]
    public uint SubtitlePID
    {
      get
      {
        // Teletext takes priority over DVB subtitles when both are present.
        if (teletext.IsValidSubtitle())
        {
            return teletext.PID;
        }

        if (subtitle.IsValidSubtitle())
        {
          return subtitle.PID;
        }

        return 0;
      }
    }

    /// <summary>
    /// Gets the type of the audio.
    /// </summary>
    /// <value>The type of the audio.</value>
    [XmlIgnore]
    public AudioEncodingType AudioType
    {
      get
      {
        // MPEG2 or none is audio is specified as mpeg2 audio.
        if (!audio1.IsValidAudio() && !audio2.IsValidAudio())
        {
          if (aac.IsValidAudio())
          {
            return AudioEncodingType.aac;
          }

          return ac3.IsValidAudio() ? AudioEncodingType.ac3 : AudioEncodingType.none;
        }

        // High definition video in New Zealand is treated as AAC audio.
        if (this.video.IsHighDefVideo && DirectShowUtils.Instance().CVCultureInfo.IsCountryCode_NZ())
        {
          return AudioEncodingType.aac;
        }

        return AudioEncodingType.mpeg2;
      }
    }

    /// <summary>
    /// Gets the type of the subtitle.
    /// </summary>
    /// <value>The type of the subtitle.</value>
    [XmlIgnore]
    public SubtitleEncodingType SubtitleType
    {
      get
      {
        if (teletext.IsValidSubtitle())
        {
          return SubtitleEncodingType.text;
        }

        // Returns other for DVB subtitles and unknow when neither stream has a valid PID.
        return subtitle.IsValidSubtitle() ? SubtitleEncodingType.other : SubtitleEncodingType.unknow;
      }
    }

    /// <summary>
    /// Gets or sets the associated DVB-T scanning logger.
    /// </summary>
    /// <value>The logger.</value>
    [XmlIgnore]
    public TextWriterTraceListener Logger
    {
      get
      {
        return logger;
      }

      set
      {
        logger = value;
      }
    }
    #endregion

    #region Logger functions
    /// <summary>
    /// <see cref="CaptureAndConvert.Utilities.Logger.LnLog(TextWriterTraceListener, string, object[])"/> with the specifed logger.
    /// </summary>
    /// <param name="msg">The message.</param>
    private void LnLog(string msg)
    {
      // Falls back to the default log when no scanning logger is attached.
      if (logger != null)
      {
        Utilities.Logger.LnLog(logger, string.Format("{0}", msg));
        return;
      }

      Utilities.Logger.LnLog(string.Format("{0}", msg));
    }

    /// <summary>
    /// <see cref="CaptureAndConvert.Utilities.Logger.Log(TextWriterTraceListener, string, object[])"/> with the specifed logger.
    /// </summary>
    /// <param name="msg">The message.</param>
    private void Log(string msg)
    {
      // Falls back to the default log when no scanning logger is attached.
      if (logger != null)
      {
        Utilities.Logger.Log(logger, string.Format("{0}", msg));
        return;
      }

      Utilities.Logger.Log(string.Format("{0}", msg));
    }

    /// <summary>
    /// <see cref="CaptureAndConvert.Utilities.Logger.LogLn(TextWriterTraceListener, string, object[])"/> with the specifed logger.
    /// </summary>
    /// <param name="msg">The message.</param>
    private void LogLn(string msg)
    {
      // Falls back to the default log when no scanning logger is attached.
      if (logger != null)
      {
        Utilities.Logger.LogLn(logger, string.Format("{0}", msg));
        return;
      }

      Utilities.Logger.LogLn(string.Format("{0}", msg));
    }
    #endregion
  }
}
