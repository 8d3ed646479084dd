/*
 * Holds a list of timed subtitle lines read from and written to the SRT text layout: a number
 * line, a "start --> end" line with comma-separated milliseconds, the text lines, then a blank
 * line. Loading drops consecutive repeated captions. Filter reduces rolling captions, where each
 * line repeats the previous text and adds more, by collapsing, splitting per paragraph, collapsing
 * again and regrouping by the original index before renumbering. Word count, total shown time and
 * words per minute are computed on first read and cached in fields that only Filter clears.
 */
using System.Collections.Generic;
using System;
using System.IO;
using System.Linq;

namespace ElvaRia.LiveCaptionSync
{
    public class Subtitles : List<Line>
    {
        /// <summary>
        /// Lazy caches where zero means not yet computed, so a real zero result is recomputed on
        /// every read.
        /// </summary>
        private double _wpm;
        private TimeSpan _duration;
        private int _wordCount;

        public double Wpm
        {
            get
            {
                if (_wpm != 0) return _wpm;

                var wordCount = default(int);
                foreach (var line in this)
                {
                    var sentence = string.Empty;
                    foreach (var paragraph in line.Text)
                        sentence = $"{sentence} {paragraph}";
                    wordCount += sentence.Trim().Split(' ').Length;
                }

                // A zero Duration makes this infinity, or NaN when there are also no words.
                _wpm = wordCount/Duration.TotalMinutes;
                return _wpm;
            }
        }

        public TimeSpan Duration
        {
            get
            {
                if (_duration != default(TimeSpan)) return _duration;

                // Adds up each line's own End minus Start, so gaps between lines are not counted
                // and overlapping lines count twice.
                var time = TimeSpan.Zero;
                foreach (var line in this)
                {
                    var endTime = line.End;
                    time = time.Add(endTime.Subtract(line.Start));
                }

                _duration = time;
                return _duration;
            }
        }

        public int WordCount
        {
            get
            {
                if (_wordCount > 0) return _wordCount;

                var wordCount = default(int);
                foreach (var line in this)
                    foreach (var text in line.Text)
                        wordCount += text.Split(' ').Length;

                _wordCount = wordCount;
                return _wordCount;
            }
        }

        /// <summary>
        /// Fraction of lines removed by the last Filter, from 0 to 1; NaN if the list was empty.
        /// </summary>
        public double PercentageRemoved { get; private set; }

        public Subtitles()
        {
        }

        public Subtitles(IEnumerable<Line> list)
        {
            AddRange(list);
        }

        public Subtitles(string filePath)
        {
            var lines = File.ReadAllLines(filePath);
            for (var i = 0; i < lines.Length; i++)
            {
                // A block starts only at a line that parses as an integer and has a line after it;
                // anything else is skipped one line at a time.
                if (!int.TryParse(lines[i], out var number) || i + 1 >= lines.Length) continue;
                i++;
                var separator = lines[i].IndexOf("-->");

                if (separator < 0) continue;
                // Commas become dots so "00:00:01,500" parses as 1.5 seconds.
                var start = lines[i].Substring(0, separator).Trim().Replace(",", ".");
                var end = lines[i].Substring(separator + 3).Trim().Replace(",", ".");
                i++;

                if (i >= lines.Length || string.IsNullOrEmpty(lines[i])) continue;

                var paragraphs = new List<string>();
                // Collects text lines up to the next blank line or the end of the file; the for
                // loop's increment then steps past that blank line.
                do
                {
                    paragraphs.Add(lines[i]);
                    i++;
                } while (i < lines.Length && !string.IsNullOrEmpty(lines[i]));

                // A block with an unparsable time is dropped without error.
                if (TimeSpan.TryParse(start, out var t1) && TimeSpan.TryParse(end, out var t2) &&
                    paragraphs.Count > 0)
                    Add(new Line(number, t1, t2, paragraphs));
            }

            RemoveDoubles();
        }

        public bool Write(string filePath, bool overWrite = false)
        {
            // Returns false and writes nothing when the file exists and overwrite is off;
            // otherwise any old file is deleted so AppendText starts empty.
            if (!overWrite && File.Exists(filePath)) return false;
            File.Delete(filePath);
            try
            {
                using (var sw = File.AppendText(filePath))
                {
                    foreach (var line in this)
                    {
                        sw.WriteLine(line.Index);
                        var start = $"{line.Start.Hours:D2}:{line.Start.Minutes:D2}:{line.Start.Seconds:D2},{line.Start.Milliseconds:D3}";
                        var end = $"{line.End.Hours:D2}:{line.End.Minutes:D2}:{line.End.Seconds:D2},{line.End.Milliseconds:D3}";
                        var time = $"{start} --> {end}";

                        sw.WriteLine(time);
                        foreach (var paragraph in line.Text)
                            sw.WriteLine(paragraph);
                        sw.WriteLine();
                    }
                }

                return true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public bool HasValidTimes()
        {
            foreach (var line in this)
            {
                var time = line.Start;
                // TimeSpan.CompareTo returns -1 only when Start is earlier, so equal or reversed
                // times fail; an empty list passes.
                if (time.CompareTo(line.End) != -1) return false;
            }

            return true;
        }

        public void PhaseShift(int milliseconds)
        {
            // A negative value moves every line earlier.
            var offset = TimeSpan.FromMilliseconds(milliseconds);
            foreach (var line in this)
            {
                line.Start = line.Start.Add(offset);
                line.End = line.End.Add(offset);
            }
        }

        public void Filter()
        {
            // Clears the caches because the steps below change lines, times and text.
            _wpm = 0;
            _duration = default(TimeSpan);
            _wordCount = 0;
            var originalCount = Count;
            CollapseLines(true);
            SplitLines();
            CollapseLines();
            CombineLines();
            ReIndex();
            PercentageRemoved = 1 - (double) Count/originalCount;
        }

        /// <summary>
        /// Walks backwards and, when a line's joined text starts with the previous line's, drops
        /// the previous one: " Hello" followed by " Hello world" leaves only "Hello world", which
        /// with adjustTime takes over the start of "Hello".
        /// </summary>
        private void CollapseLines(bool adjustTime = false)
        {
            for (var i = Count - 1; i > 0; i--)
            {
                var curLine = string.Empty;
                var lastLine = string.Empty;
                foreach (var paragraph in this[i].Text)
                    curLine = $"{curLine} {paragraph}";
                foreach (var paragraph in this[i - 1].Text)
                    lastLine = $"{lastLine} {paragraph}";
                if (curLine.Length >= lastLine.Length && curLine.StartsWith(lastLine))
                {
                    if (adjustTime) this[i].Start = this[i - 1].Start;
                    RemoveAt(i - 1);
                    // Raises i so that after the loop's decrement the line following the kept line
                    // is compared against it again.
                    if (i < Count) i++;
                }
            }
        }

        /// <summary>
        /// Replaces every line with one line per paragraph, each keeping the original Index and
        /// times, so collapsing can work per paragraph.
        /// </summary>
        private void SplitLines()
        {
            var originalCount = Count;
            for (var i = 0; i < originalCount; i++)
            for (var j = 0; j < this[i].Text.Count; j++)
            {
                var paragraphs = new List<string> {this[i].Text[j]};
                Add(new Line(this[i].Index, this[i].Start, this[i].End, paragraphs));
            }

            RemoveRange(0, originalCount);
        }

        /// <summary>
        /// Regroups lines sharing an Index into the first of them, widening its times to the
        /// earliest start and latest end and appending the text in order.
        /// </summary>
        private void CombineLines()
        {
            for (var i = 0; i < Count; i++)
            for (var j = i + 1; j < Count; j++)
            {
                if (this[i].Index != this[j].Index) continue;
                if (this[i].Start.CompareTo(this[j].Start) == 1) this[i].Start = this[j].Start;
                if (this[i].End.CompareTo(this[j].End) == -1) this[i].End = this[j].End;
                this[i].Text.AddRange(this[j].Text);
                RemoveAt(j);
                // Stays on the same j because RemoveAt shifted the next line into it.
                j--;
            }
        }

        internal void ReIndex()
        {
            // Renumbers from 1 in list order.
            for (var i = 1; i <= Count; i++)
                this[i - 1].Index = i;
        }

        private void RemoveDoubles()
        {
            for (var i = Count - 1; i > 0; i--)
            {
                var curLine = string.Empty;
                var lastLine = string.Empty;
                foreach (var paragraph in this[i].Text)
                    curLine = $"{curLine} {paragraph}";
                foreach (var paragraph in this[i - 1].Text)
                    lastLine = $"{lastLine} {paragraph}";
                if (!curLine.Equals(lastLine)) continue;

                this[i].Start = this[i - 1].Start;
                RemoveAt(i - 1);
                if (i < Count) i++;
            }
        }
    }
}
