using System.Collections.Generic;


namespace SimpleTaskProcessor.Models
{
    /// <summary>
    /// One video from the catalogue. ChapterRequest maps each chapter ID to the parsed requests for
    /// that chapter and starts empty.
    /// </summary>
    class MediaRequestDetails
    {
        public FenviNor.CvCategory Category { get; set; }
        public int ID { get; set; }
        public string Title { get; set; }

        public int MediaType { get; set; }
        public int CopyRightAttributes { get; set; }
        public Dictionary<int, List<RequestDetails>> ChapterRequest { get; set; }

        public MediaRequestDetails()
        {
            Category = null;
            ID = 0;
            Title = string.Empty;
            MediaType = 0;
            CopyRightAttributes = 0;
            // Created here so every chapter can be added without a null check.
            ChapterRequest = new Dictionary<int, List<RequestDetails>>();
        }
    }
}
