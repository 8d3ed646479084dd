#region Using directives

using System;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Text;

#endregion

namespace CaptureAndConvert.Graphs
{
  /// <summary>
  /// This class represents the basic parameter data structure for a DAB tuner.
  /// </summary>
  public class DABParameter
  {
    private uint frequency;

    private string audioServiceName;

    /// <summary>
    /// frequency
    /// </summary>
    public uint Frequency
    {
      get
      {
        return frequency;
      }
    }

    /// <summary>
    /// channel name
    /// </summary>
    public string AudioServiceName
    {
      get
      {
        return audioServiceName;
      }
    }

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="frequency"></param>
    /// <param name="audioServiceName"></param>
    public DABParameter(uint frequency, string audioServiceName)
    {
      this.frequency = frequency;
      this.audioServiceName = audioServiceName;
    }

    /// <summary>
    /// To string describing this DAB parameter
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
      return new StringBuilder("\r\nChannel Name:".PadRight(25)).Append(this.audioServiceName)
        .Append("\r\nFrequency:".PadRight(25)).Append(this.frequency.ToString())        
        .ToString();
    }

    /// <summary>
    /// Equal only when both the frequency and the service name match; the name comparison is
    /// case-sensitive.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object obj)
    {
      try
      {
        DABParameter other = obj as DABParameter;
        if (other == null)
        {
          return false;
        }
        // With a null service name here, Equals throws, and the catch below turns that into false.
        return frequency == other.frequency && audioServiceName.Equals(other.audioServiceName);
      }
      catch (Exception)
      {
        return false;
      }
    }

    /// <summary>
    /// Valid needs a nonzero frequency and a non-null name; an empty name still counts as valid.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool IsValid()
    {
      // Because frequency is unsigned, "> 0" is the same as "not zero".
      return frequency > 0u && audioServiceName != null;
    }
  }
}
