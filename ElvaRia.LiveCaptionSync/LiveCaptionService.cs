/*
 * Re-times captions by grouping them into sections, filtering each, and moving some sections
 * earlier by an offset from a configurable NCalc formula. SyncAndCompress works on a copy of the
 * input and sections it with GetSections. It shifts sections whose removed share exceeds
 * LiveCaptionThreshold, then concatenates, reindexes and filters the result.
 */
using NCalc;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ElvaRia.LiveCaptionSync
{
    public static class LiveCaptionService
    {

        /// <summary>
        /// The formula may use wps, percentage, wordCount and duration, and its result is taken as
        /// milliseconds.
        /// </summary>
        public static string OffsetFormula { get; set; }
        /// <summary>
        /// A section is shifted only when its PercentageRemoved is strictly greater than this
        /// value.
        /// </summary>
        public static double LiveCaptionThreshold { get; set; }


        static LiveCaptionService() {
            OffsetFormula = "-([wps]/[percentage]) * 1000";
            LiveCaptionThreshold = 0.6;
        }


        public static Subtitles SyncAndCompress(string filePath)
        {
            var list = new Subtitles(filePath);
            return SyncAndCompress(list);
        }

        public static Subtitles SyncAndCompress(Subtitles list)
        {
            var originalSubs = new Subtitles(list.Select(line => new Line(line.Index, line.Start, line.End, line.Text))); // Keep a copy of the original in case the input is independent from sync and compress.
            var sections = GetSections(originalSubs);
            var subs = new Subtitles();


            for (var i = 0; i < sections.Count; i++)
            {
                // For each section, remove the duplicated images.
                sections[i].Filter();

                // Calculate the offset for this section, and apply it.
                var offset = "0";

                if (sections[i].PercentageRemoved > LiveCaptionThreshold)
                {
                    // The default formula gives, at 3 words per second and 0.75 removed, -(3 /
                    // 0.75) * 1000 = -4000 ms, moving the section earlier, but never before zero.
                    var expression = new Expression(OffsetFormula);
                    expression.Parameters["wps"] = sections[i].Wpm / 60.0;
                    expression.Parameters["percentage"] = sections[i].PercentageRemoved;
                    expression.Parameters["wordCount"] = sections[i].WordCount;
                    expression.Parameters["duration"] = sections[i].Duration.TotalMilliseconds;
                    offset = expression.Evaluate().ToString();
                    // The rounded offset is clamped to minus the earliest start, so a -4000 ms
                    // offset on a section starting at 2500 ms becomes -2500 and lands it at zero.
                    sections[i].PhaseShift((int)Math.Max(Math.Round(Double.Parse(offset)), -sections[i].Min(line => line.Start).TotalMilliseconds));
                }


                // Append the section to our output array.
                subs.AddRange(sections[i]);
            }
            // Lines from neighbouring sections are now adjacent, so the joined output is filtered
            // again as a whole.
            subs.ReIndex();
            subs.Filter();
            return subs;
        }

        /// <summary>
        /// Walks backwards, comparing each line's joined text with its predecessor's. A line that
        /// strictly extends the previous one resets the counter and, once a non-extending run has
        /// begun, closes the current section.
        /// </summary>
        private static List<Subtitles> GetSections(Subtitles list)
        {
            var sections = new List<Subtitles>();
            var section = new Subtitles();
            var first = true;
            var cutOffLength = 5;

            var counter = 0;
            for (var i = list.Count - 1; i > 0; i--)
            {
                section.Add(list[i]);
                var currentText = string.Empty;
                var previousText = string.Empty;

                foreach (var item in list[i].Text)
                {
                    // Every piece gets a leading space, so both strings begin with a space before
                    // the prefix test.
                    currentText = string.Format("{0} {1}", currentText, item);
                }

                foreach (var item in list[i - 1].Text)
                {
                    previousText = string.Format("{0} {1}", previousText, item);
                }

                if (currentText.Length > previousText.Length && currentText.StartsWith(previousText))
                {
                    counter = 0;
                    if (!first)
                    {
                        sections.Add(section);
                        section = new Subtitles();
                    }
                    first = true;
                }
                else
                {
                    counter++;
                }

                // After more than five non-extending lines in a row, all but the last six
                // collected lines are split off. With ten lines, the first four added, which are
                // the latest in time, form a section.
                if (counter > cutOffLength && first)
                {
                    first = false;
                    counter = 0;
                    if (section.Count > cutOffLength + 1 )
                    {
                        sections.Add(new Subtitles(section.Take(section.Count - cutOffLength-1)));
                        section.RemoveRange(0, section.Count - cutOffLength-1);
                    }
                  
                }
            }
            // The loop stops at index 1, so the first line is added here.
            section.Add(list[0]);

            if (section.Count > 0) sections.Add(section);

            for (var i = 0; i < sections.Count; i++)
            {
                sections[i].Reverse();
            }
            // Sections were built back to front, so each one and the list are reversed to restore
            // time order.
            sections.Reverse();
            return sections;
        }

    }
}
