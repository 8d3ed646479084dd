/*
 * Maps requested frame positions to the nearest key frames of an AVI file. For one frame index,
 * FindClosestKeyFrames compares frames[index] with every key frame found and writes the closest
 * into keyFrames at the same index, which KeyFrames exposes. Stop only raises a flag and does not
 * tear the graph down itself.
 */
namespace RecorderPrototype.DeviceControl
{
    using System;
    using System.Collections;

    public partial class AviKeyFrameFinderGraph : IDisposable
    {
        private GraphState graphState;
        private long[] frames;
        private long[] keyFrames;
        private string filename;
        private long videoDuration;
        private unsafe ICaptureGraphBuilder2 * pCaptureGraphBuilder;
        private unsafe IGraphBuilder * pGraph;
        private unsafe IBaseFilter * pFileSource;
        private unsafe IBaseFilter * pAviSplitter;
        private unsafe IBaseFilter * pSampleGrabber;
        private unsafe IBaseFilter * pNullRenderer;
        private unsafe SampleGrabberCB * sampleGrabberCB;
        private bool isStopping;

        private void FindClosestKeyFrames(ArrayList allKeyFrames, int frameIndex)
        {
            if (allKeyFrames != null)
            {
                long frame = this.frames[frameIndex];
                // The search starts from the first key frame, so an empty list throws here. A null
                // list leaves keyFrames untouched.
                long keyFrame = (long) allKeyFrames[0];
                long closestDistance = Math.Abs(keyFrame - frame);
                int index = 0;
                for (int i = 0; i < allKeyFrames.Count; i++)
                {
                    keyFrame = (long) allKeyFrames[i];
                    long distance = Math.Abs(keyFrame - frame);
                    // Strict less-than keeps the earlier entry on ties. For frame 100 against key
                    // frames 0, 90 and 110, the distances are 100, 10 and 10, so 90 is picked.
                    if (distance < closestDistance)
                    {
                        closestDistance = distance;
                        index = i;
                    }
                }
                this.keyFrames[frameIndex] = (long) allKeyFrames[index];
            }
        }

        public void Stop()
        {
            this.isStopping = true;
        }

        public long[] KeyFrames
        {
            get
            {
                return this.keyFrames;
            }
        }
    }
}
