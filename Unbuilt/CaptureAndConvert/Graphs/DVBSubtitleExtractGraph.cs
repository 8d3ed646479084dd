/*
 * Builds a DirectShow graph that extracts subtitle data from .ts files. A file source feeds an
 * MPEG-2 demultiplexer, which feeds a subtitle writer. Build proceeds only from the Init state,
 * adds the three filters in that order, connects them, saves the graph to a .grf file and marks it
 * ConvertGraphBuilt. Capture building does nothing, and Pause throws.
 */
using System;
using System.IO;
using System.Threading;
using System.Runtime.InteropServices;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class DVBSubtitleExtractGraph : Graph
   {
      /// <summary>
      /// Parallel to NeededFilterCategories: entry i here names a filter, and entry i there gives
      /// its category. Both arrays must keep the same length and order.
      /// </summary>
      public static string[] NeededFilterNames = new string[]
                                                 {
                                                   "ElvaRia File Source",
                                                   "Mpeg2 Demultiplexer",
                                                   "CV Subtitle Writer",
                                                 };

      public static Guid[] NeededFilterCategories = new Guid[]
                                                 {
                                                  DirectShowLib.FilterCategory.LegacyAmFilterCategory,
                                                  DirectShowLib.FilterCategory.LegacyAmFilterCategory,
                                                  DirectShowLib.FilterCategory.LegacyAmFilterCategory,
                                                 };
        
      private bool isDisposed = false;
        
      unsafe protected DirectShowLib.IBaseFilter pFileSource = null;
      unsafe protected DirectShowLib.IBaseFilter pMPEGDemuxer = null;
      unsafe protected DirectShowLib.IBaseFilter pDVBSubWriter = null;
      unsafe protected DirectShowLib.IMediaSeeking pIMediaSeeking = null;
      

      protected string sourceFilename = null;
      protected string targetPath = null;
      protected double convertProgress = 0;
      protected long durationInMediaTime = 0;
      protected Thread runThread = null;
      protected string targetFileExtension = null;
      protected DirectShowUtils pDSUtil = null;
      protected string indexPath = null;
        
      public double ExtractProgress
      {
         get { return convertProgress; }
      }

      public long DurationInMediaTime
      {
         get { return durationInMediaTime; }
      }

      /// <summary>
      /// graphState moves Init, then Building, then ConvertGraphBuilt. A second Build call finds a
      /// state other than Init and reports InvalidBuildState through HandleRecorderException.
      /// </summary>
      public virtual void Build()
      {
         LnLog("DVBSubtitleExtractGraph::Build...");
         if (graphState != GraphState.Init)
         {
            HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);
         }
            
         graphState = GraphState.Building;

         AddFilters();
         ConnectFilters();
         DirectShowUtils.SaveGraphFile(pGraph, "DVBSubtitleExtractGraph.grf");

         graphState = GraphState.ConvertGraphBuilt;
         LogLn("DVBSubtitleExtractGraph::Build done.");
      }


      public override void BuildCaptureGraph()
      {
         return;
      }


      /// <summary>
      /// Returns a new array on each call, so a caller changing its copy does not affect other
      /// callers.
      /// </summary>
      public static string[] GetSupportedExtensions()
      {
         return new string[] { ".ts" };
      }

      public virtual void Pause()
      {
         throw new RecorderException(unchecked((int)0x80004005), "Pause not implemented");
      }

      /// <summary>
      /// The filters are added in data-path order, source first, and all three are in the graph
      /// before Build calls ConnectFilters.
      /// </summary>
      protected virtual void AddFilters()
      {
         AddFileSourceFilter();
         AddDemux();
         AddCVSubtitleWriter();
      }
   }

}
