/*
 * Declares the callback signatures graphs use to report disposal, completion, event codes with two
 * parameters, failures and progress as a double.
 */
namespace CaptureAndConvert.Graphs
{
    using System;

    public delegate void OnCVPlayerDisposed();
    public delegate void OnComplete();
    public delegate void OnEvent(int eventCode, int param1, int param2);
    public delegate void OnFailure(Exception re);
    public delegate void OnTranscodingProgress(double value);
    public delegate void TSIndexingProgress(double progress);
}
