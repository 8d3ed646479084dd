/*
 * Non-generic IComparer that orders chapter file names by the integer id after the chapter
 * delimiter.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace CaptureAndConvert.Utilities
{
    public class CVFileNameComparer : IComparer
    {
        public CVFileNameComparer()
        {
        }

        public virtual int Compare(object x, object y)
        {
            string f1 = x as string;
            string f2 = y as string;

            // Takes the second piece after splitting on VIDEO_CHAPTER_ID_DELIMITER, then the text
            // before its first dot. With delimiter D, "nameD12.avi" yields 12.
            int id1 = Convert.ToInt32(f1.Split(new string[] { Constants.VIDEO_CHAPTER_ID_DELIMITER }, StringSplitOptions.RemoveEmptyEntries)[1].Split(new string[] { "." }, StringSplitOptions.RemoveEmptyEntries)[0]);
            int id2 = Convert.ToInt32(f2.Split(new string[] { Constants.VIDEO_CHAPTER_ID_DELIMITER }, StringSplitOptions.RemoveEmptyEntries)[1].Split(new string[] { "." }, StringSplitOptions.RemoveEmptyEntries)[0]);

            if (id1 > id2)
            {
                return 1;
            }
            // ~0 is -1. A name without the delimiter, a non-numeric id, or a non-string argument
            // throws instead of comparing.
            return (id1 == id2) ? 0 : ~0;
        }
    }
}
