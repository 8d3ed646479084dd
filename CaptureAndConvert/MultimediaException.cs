/*
 * Exception that carries an unsigned MMRESULT code alongside its message and prints that code in
 * hex.
 */
using System.Windows.Forms;
using System;

namespace CaptureAndConvert
{
  public class MultimediaException : System.Exception
  {
    #region Public Methods
    public MultimediaException(uint mmr, string message)
      :base(message)
    {
      this.mmr = mmr;
    }
    #endregion // Public Methods

    #region Public Properties
    /// <summary>
    /// Cast to int, so codes above int.MaxValue come back negative in the default unchecked
    /// context.
    /// </summary>
    public int MMResult
    {
      get { return (int)mmr; }
    }
    #endregion // Public Properties

    #region Override Methods
    public override string ToString()
    {
      return string.Format("MMRESULT: {0:x} ", mmr) + base.ToString();
    }
    #endregion // Override Methods

    #region Member Variables
    private uint mmr = 0;
    #endregion // Member Variables
  } //class MultimediaException
} //namespace CaptureAndConvert
