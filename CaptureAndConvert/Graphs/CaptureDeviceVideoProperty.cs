/*
 * Holds the reported range, step size, default value, current value and auto flag for one video
 * property of a capture device, as plain read/write fields. It also renders the numeric values as
 * an aligned multi-line text block.
 */
#region Using directives

using System.Runtime;
using System.Text;

#endregion

namespace CaptureAndConvert.Graphs
{
#pragma warning disable 1591
  public class CaptureDeviceVideoProperty
  {
    private int minVal;

    private int maxVal;

    private int steppingDelta;

    private int defaultVal;

    private int currentVal;

    private bool isAuto;

    public int MinVal
    {
      get
      {
        return minVal;
      }
      set
      {
        minVal = value;
      }
    }

    public int MaxVal
    {
      get
      {
        return maxVal;
      }
      set
      {
        maxVal = value;
      }
    }

    public int SteppingDelta
    {
      get
      {
        return steppingDelta;
      }
      set
      {
        steppingDelta = value;
      }
    }

    public int DefaultVal
    {
      get
      {
        return defaultVal;
      }
      set
      {
        defaultVal = value;
      }
    }

    public int CurrentVal
    {
      get
      {
        return currentVal;
      }
      set
      {
        currentVal = value;
      }
    }

    public bool IsAuto
    {
      get
      {
        return isAuto;
      }
      set
      {
        isAuto = value;
      }
    }

    public CaptureDeviceVideoProperty()
    {
      // A new instance holds -200000 in every numeric field and true in IsAuto until a caller sets
      // them, so values read before setting come back as these rather than zero.
      minVal = -200000;
      maxVal = -200000;
      steppingDelta = -200000;
      defaultVal = -200000;
      currentVal = -200000;
      isAuto = true;
    }

    public override string ToString()
    {
      // The text opens with a line break, then gives one line per numeric value. Each label is
      // padded to 25 characters so the values line up in one column; for example, "Min value:" (10
      // characters) gets 15 spaces before its number. IsAuto is not printed.
      return new StringBuilder("\r\n").Append("Min value:".PadRight(25)).Append(minVal.ToString()).Append("\r\n").Append("Max value:".PadRight(25)).Append(maxVal.ToString()).Append("\r\n").Append("Stepping delta:".PadRight(25)).Append(steppingDelta.ToString()).Append("\r\n").Append("Default value:".PadRight(25)).Append(defaultVal.ToString()).Append("\r\n").Append("Current value:".PadRight(25)).Append(currentVal.ToString()).ToString();
    }
  }
#pragma warning restore 1591
}
