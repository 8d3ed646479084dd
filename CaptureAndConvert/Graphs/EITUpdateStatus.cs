/*
 * Status codes for an EIT update with explicit values. NotInitialised is zero, so it is the value
 * an unset field of this type holds.
 */
namespace CaptureAndConvert.Graphs
{
  public enum EITUpdateStatus
  {
    NotRunning = 1,
    NotInitialised = 0,
    Processsed = 3,
    ProcessedNoMatch = 2,
    Updated = 4,
    Timeout = 5,
    Failed = 6,
    IrrelevantService = 7,
    Ok = 8,
    NoUpdates = 9,
    NoEvent = 10,
    WaitLonger = 11,
    ErrorCheckLog = 12,
    BadUpdate = 13
  } //enum EITUpdateStatus
} //namespace CaptureAndConvert.Graphs
