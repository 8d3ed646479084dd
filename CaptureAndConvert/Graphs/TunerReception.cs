/*
 * Holds one tuner reading (frequency, lock and presence flags, signal strength and quality) as
 * read/write fields, and formats it as a short comma-separated line.
 */
#region Using directives

using System.Runtime;

#endregion

namespace CaptureAndConvert.Graphs
{
  /// <summary>
  /// This class records the reception info of a tuner, such as the frequency
  /// being tuned at, whether signal is locked, presented, the signal strength
  /// and quanlity. 
  /// </summary>
  public class TunerReception
  {
    private int frequency;

    private bool locked;

    private bool presented;

    private int strength;

    private int quality;

    public int Frequency
    {
      get
      {
        return frequency;
      }
      set
      {
        frequency = value;
      }
    }

    public bool Locked
    {
      get
      {
        return locked;
      }
      set
      {
        locked = value;
      }
    }

    public bool Presented
    {
      get
      {
        return presented;
      }
      set
      {
        presented = value;
      }
    }

    public int Strength
    {
      get
      {
        return strength;
      }
      set
      {
        strength = value;
      }
    }

    public int Quality
    {
      get
      {
        return quality;
      }
      set
      {
        quality = value;
      }
    }

    public TunerReception()
    {
      // A new reading holds frequency -1, both flags false, and zero strength and quality until
      // set. The base capture graph's GetTunerReception returns it in this state.
      frequency = -1;
      locked = false;
      presented = false;
      strength = 0;
      quality = 0;
    }

    public override string ToString()
    {
      string[] fields = new string[5];
      fields[0] = frequency.ToString();
      string lockedText;
      // The flags are written as "1" or "0" rather than as "True" or "False" to keep the line
      // numeric.
      if (locked)
      {
        lockedText = "1";
      }
      else
      {
        lockedText = "0";
      }
      fields[1] = lockedText;
      string presentedText;
      if (presented)
      {
        presentedText = "1";
      }
      else
      {
        presentedText = "0";
      }
      fields[2] = presentedText;
      fields[3] = strength.ToString();
      fields[4] = quality.ToString();
      // The array is passed as the format's argument list, and the format refers only to indexes 1
      // to 4. The output is therefore lock flag, presence flag, strength and quality; for example,
      // locked, not presented, strength 60 and quality 45 give "1,0,60,45".
      return string.Format("{1},{2},{3},{4}", fields);
    }
  }
}
