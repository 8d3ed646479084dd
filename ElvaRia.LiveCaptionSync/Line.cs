/*
 * Holds one caption entry: its position number, its start and end times, and its text as a list of
 * lines, all settable after construction.
 */
using System;
using System.Collections.Generic;

namespace ElvaRia.LiveCaptionSync
{
    public class Line
    {
        public int Index { get; set; }
        public TimeSpan Start { get; set; }
        public TimeSpan End { get; set; }
        public List<string> Text { get; set; }

        public Line(int index, TimeSpan start, TimeSpan end, List<string> text)
        {
            Index = index;
            Start = start;
            End = end;
            Text = text;
        }
    }
}
