/*
 * Derives a converter from VideoConverter that adds traced, once-only disposal, exposes the base
 * class's graph filter list and total clip duration, and leaves timeline rendering wholly to the
 * base class.
 */
using System;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
    public class AviToMp4Converter : VideoConverter
    {
        private bool disposed = false;

        public AviToMp4Converter(ClipEntry[] srcClipEntries, string targetClipName, SupportedCompressors videoCompressor, ConvertPath convertPath)
            : base(srcClipEntries, targetClipName, videoCompressor, convertPath)
        {
        }

        protected override void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            // Only the first call reaches base.Dispose; later calls skip it but still write the
            // success trace below.
            if (!disposed)
            {
                Trace.WriteLine("Start to dispose AviToMp4Converter...");

                try
                {
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            disposed = true;
            Trace.WriteLine("AviToMp4Converter is successfully disposed.");
        }

        public override void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public System.Collections.ArrayList GetGraphFilters()
        {
            // Returns the base list object itself, so changes made by the caller show up inside
            // the converter.
            return graphFilters;
        }

        public double GetTotalClipDuration()
        {
            return totalClipDuration;
        }

        protected unsafe override void BuildTimelineRenderingSection(ICaptureGraphBuilder2* spBuilder, IGraphBuilder* spGraph, ref String targetFileName)
        {
            base.BuildTimelineRenderingSection(spBuilder, spGraph, ref targetFileName);
        }
    }
}
