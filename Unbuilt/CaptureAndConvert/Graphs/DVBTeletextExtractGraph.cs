/*
 * Teletext variant of the subtitle extraction graph: it reuses the base filters and connections
 * and adds its own build logging, disposal guard and finalizer. Build checks for the Init state
 * before logging. It then follows the same add, connect, save and state steps as the base, saving
 * to a different .grf file.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public class DVBTeletextExtractGraph : DVBSubtitleExtractGraph
   {
      /// <summary>
      /// These static arrays hide the base class's fields of the same name. Both sets hold the same
      /// three names and categories.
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

      /// <summary>
      /// Separate from the base class's private flag of the same name; each class guards its own
      /// part of disposal.
      /// </summary>
      private bool isDisposed = false;

      #region Constructors
      public DVBTeletextExtractGraph(string sourceFilename, string targetPath) :
         base(sourceFilename, targetPath)
      {
         // If the try body fails before constructed is set, the finally block calls Dispose so the
         // partly built object is disposed before the exception propagates.
         bool constructed = false;
         try
         {
            isDisposed = false;
            constructed = true;
         }
         finally
         {
            if (!constructed)
            {
               Dispose();
            }
         }
      }
      #endregion


      public override void Build()
      {
         if (graphState != GraphState.Init)
         {
            HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);
         }
         LnLog("Building DVBTeletextExtractGraph...");
            
         graphState = GraphState.Building;

         AddFilters();
         ConnectFilters();

         DirectShowUtils.SaveGraphFile(pGraph, "DVBTeletextExtractGraph.grf");

         graphState = GraphState.ConvertGraphBuilt;
         Log("DVBTeletextExtractGraph Built.\r\n");
      }

      public override void BuildCaptureGraph()
      {
         return;
      }


      #region Dispose
      /// <summary>
      /// isDisposed limits base.Dispose to one call per object. graphState is still set to
      /// Disposed, and both log lines still run, on every call, including a repeat from the
      /// finalizer.
      /// </summary>
      protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
      {
         LnLog("DVBTeletextExtractGraph : Dispose...");

         if (!isDisposed)
         {
            try
            {
            }
            finally
            {
               base.Dispose(disposing);
            }

         }
         isDisposed = true;
         graphState = GraphState.Disposed;

         Log("DVBTeletextExtractGraph is disposed");
      }
      #endregion Dispose

      #region Finalizer
      ~DVBTeletextExtractGraph()
      {
         Dispose();
      }
      #endregion Finalizer
   }


}
