/*
 * Declares an empty class that has only a parameterless constructor.
 */
namespace CaptureAndConvert.Utilities
{
  public class WinMmInterface
  {
    public WinMmInterface()
    {
    }
  }
} //namespace CaptureAndConvert.Utilities
