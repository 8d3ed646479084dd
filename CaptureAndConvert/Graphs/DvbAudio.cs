namespace CaptureAndConvert.Graphs
{
  using System;
  using System.Xml.Serialization;

  /// <summary>
  /// This audio class is used to save a audio of DVB-T transport stream.
  /// </summary>
  [Serializable]
  public class DvbAudio
  {
    protected ushort audioPid;
    protected string language;
    protected AudioEncodingType audioType;

    /// <summary>
    /// Initializes a new instance of the <see cref="DvbAudio"/> class.
    /// Default construct.
    /// </summary>
    public DvbAudio()
    {
      // A PID of zero marks the audio as absent; IsValidAudio relies on this default.
      audioPid = 0;
      language = string.Empty;
      audioType = AudioEncodingType.mpeg2;
    }

    /// <summary>
    /// Gets or sets the AudioType which specifies which audio type.
    /// </summary>
    [XmlAttribute("Encoding")]
    public AudioEncodingType AudioType
    {
      get
      {
        return audioType;
      }
      set
      {
        audioType = value;
      }
    }

    /// <summary>
    /// Gets or sets the Language which indicates which language.
    /// </summary>
    [XmlAttribute("Language")]
    public string Language
    {
      get
      {
        return language;
      }
      set
      {
        language = value;
      }
    }

    /// <summary>
    /// Gets or sets the PID.
    /// </summary>
    [XmlAttribute("PID")]
    public ushort PID
    {
      get
      {
        return audioPid;
      }
      set
      {
        audioPid = value;
      }
    }

    /// <summary>
    /// Determines whether this audio has a valid PID.
    /// </summary>
    /// <returns>Valid audio(true), otherwise false.</returns>
    public bool IsValidAudio()
    {
      // Zero is the only PID treated as missing; every other value, including reserved ones,
      // counts as valid.
      return audioPid != 0;
    }

    /// <summary>
    /// @see System.Object.ToString()
    /// </summary>
    /// <returns>
    /// A <see cref="System.String"/> that represents the current <see cref="Object"/>.
    /// </returns>
    public override string ToString()
    {
      string[] stringArray = new[] {
        string.Format("{0}{1}{2}{3}", "Audio PID:".PadRight(25), "0x" + audioPid.ToString("X"), "(", audioPid.ToString()) + ")",
        string.Format("{0}{1}", "Audio Encoding:".PadRight((25)), Enum.GetName(typeof(AudioEncodingType), audioType)),
        string.Format("{0}{1}", "Language:".PadRight(25), language)
      };

      // Each of the three lines ends with CRLF, so concatenated ToString output from several
      // tracks stays line-aligned.
      return string.Format("{0}\r\n{1}\r\n{2}\r\n", stringArray);
    }

    /// <summary>
    /// Determines whether the specified <see cref="object"/> is equal to the current <see cref="Object"/>.
    /// @see System.Object.Equals(object)
    /// </summary>
    /// <param name="obj">
    /// The <see cref="DvbAudio"/> to compare with the current <see cref="Object"/>.
    /// </param>
    public override bool Equals(object obj)
    {
      // A null or non-DvbAudio argument leaves dvbAudio null and is never equal; a null
      // language on the argument's side throws.
      DvbAudio dvbAudio = obj as DvbAudio;
      if (dvbAudio == null)
      {
        return false;
      }

      // PID, language and encoding must all match; language comparison is ordinal and
      // case-sensitive.
      if (dvbAudio.audioPid == this.audioPid
          && dvbAudio.language.Equals(this.language)   
          && dvbAudio.audioType == this.audioType)
      {
        return true;
      }

      return false;
    }

    /// <summary>
    /// Clones the audio.
    /// </summary>
    /// <returns>
    /// The newly constructed <see cref="DvbAudio"/> which is a duplication of
    /// original one.
    /// </returns>
    public virtual DvbAudio Clone()
    {
      // Creating the runtime type keeps a DvbAC3 or DvbAAC clone as the same subclass, which
      // DvbService.Clone casts back to.
      DvbAudio clonedAudio = (DvbAudio)Activator.CreateInstance(this.GetType());

      clonedAudio.audioPid = this.audioPid;
      clonedAudio.language = this.language;
      clonedAudio.audioType = this.audioType;

      return clonedAudio;
    }
  }

  /// <summary>
  /// This dvb audio is mainly used to save AC3 audio.
  /// </summary>
  [Serializable]
  public class DvbAC3 : DvbAudio
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="DvbAC3"/> class.
    /// </summary>
    public DvbAC3()
    {
      // Runs after the base constructor has set mpeg2, so the subclass encoding wins.
      this.audioType = AudioEncodingType.ac3;
    }
  }

  /// <summary>
  /// This dvb audio is mainly used to save AAC audio.
  /// </summary>
  [Serializable]
  public class DvbAAC : DvbAudio
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="DvbAAC"/> class.
    /// </summary>
    public DvbAAC()
    {
      // Runs after the base constructor has set mpeg2, so the subclass encoding wins.
      this.audioType = AudioEncodingType.aac;
    }
  }
}
