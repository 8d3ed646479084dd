/*
 * Holds one parsed request log line: chapter ID, file type, client and combined request time.
 */
using System;

namespace SimpleTaskProcessor.Models
{
    class RequestDetails
    {
        public int ChapterID { get; set; }
        public string FileType { get; set; }
        public RequestClient ClientDetails { get; set; }
        public DateTime RequestTime { get; set; }
    }
}
