/*
 * Builds an XML report of how often each library video was requested. It reads request log text
 * files and a CVDB.mdb database from a source directory. GenerateReport runs four steps in a fixed
 * order: parse every matching log line into RequestDetails, load videos and chapters from the
 * database into MediaRequestDetails, attach each request to its chapter's list, then write one
 * CvVideo element per video. The linking step reads the chapter-to-video map that loading fills,
 * so loading must come first. Category objects are cached in a field across calls, while category
 * paths are cached only within one report.
 */
using System;
using System.Collections.Generic;
using System.IO;
using SimpleTaskProcessor.Models;
using FenviNor;
using System.Text.RegularExpressions;
using System.Data;
using System.Xml;

namespace SimpleTaskProcessor
{
    /// <summary>
    /// Holds a category cache that persists across calls; the chapter index is rebuilt on each
    /// GenerateReport.
    /// </summary>
    class LibraryRequestAnalyzer
    {
        /// <summary>
        /// Keyed by category ID; entries are added on first lookup in GetLibraryMediaList and are
        /// never removed.
        /// </summary>
        private Dictionary<int, CvCategory> categoryIndex = new Dictionary<int, CvCategory>();
        /// <summary>
        /// Maps each chapter ID to the ID of the video that owns it, so a request that carries only
        /// a chapter ID can be routed to its video.
        /// </summary>
        private Dictionary<int, int> videoChapterIndexList = new Dictionary<int, int>();

        public LibraryRequestAnalyzer()
        {

        }

        public void GenerateReport(string sourceDirPath, string destinationDirPath)
        {
            // Trims any trailing separators and appends exactly one, so the string.Format calls
            // below can concatenate file names directly; for example both C:\logs and C:\logs\\
            // become C:\logs\.
            sourceDirPath = sourceDirPath.TrimEnd(new char[] { Path.DirectorySeparatorChar }) + Path.DirectorySeparatorChar;
            destinationDirPath = destinationDirPath.TrimEnd(new char[] { Path.DirectorySeparatorChar }) + Path.DirectorySeparatorChar;

            // Stored in a field because GetLibraryMediaList reads it, so it must be set before
            // that call.
            databaseFilePath = string.Format("{0}CVDB.mdb", sourceDirPath);

            
            List<RequestDetails> requestDetails = AnalyzeRequestDetails(sourceDirPath);

            Dictionary<int, MediaRequestDetails> mediaDetails = GetLibraryMediaList();

            // Reads videoChapterIndexList as filled by the previous call; run earlier, it would
            // link against an empty map or one left by a previous run.
            LinkRequestDetailsToMediaList(requestDetails, mediaDetails);

            GenerateReport(mediaDetails, destinationDirPath);
        }

        /// <summary>
        /// Analyze all available request logs located in the SourceDirPath
        /// 
        /// </summary>
        private List<RequestDetails> AnalyzeRequestDetails(string sourceDirPath)
        {
            DirectoryInfo tempDirInfo = new DirectoryInfo(sourceDirPath);
            FileInfo[] availableRequestLogs = null;
            // A missing directory yields null, while an existing directory without any matching
            // log throws FileNotFoundException.
            if (tempDirInfo.Exists)
            {
                // Searches only the top directory for .txt files whose names contain
                // RenvoVelRequests.
                availableRequestLogs = tempDirInfo.GetFiles("*RenvoVelRequests*.txt");
                if(availableRequestLogs == null || availableRequestLogs.Length == 0)
                {
                    throw new FileNotFoundException("Cannot find any RenvoVelRequests");
                }
            }
            else
            {
                return null;
            }

            List<RequestDetails> allRequestDetails= new List<RequestDetails>();
            foreach (FileInfo tempRequestFileInfo in availableRequestLogs)
            {
                // FileShare.ReadWrite lets a log be read while another process still has it open
                // for writing.
                using (FileStream tempFileStream = new FileStream(tempRequestFileInfo.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                using (StreamReader tempFileReader = new StreamReader(tempFileStream))
                {
                    while (!tempFileReader.EndOfStream)
                    {
                        string tempRequestDetailsString = tempFileReader.ReadLine();
                        RequestDetails tempRequestDetails = null;
                        // Lines that do not match the pattern, or whose chapter ID fails to parse,
                        // are skipped without error.
                        if (TryParseRequest(tempRequestDetailsString, out tempRequestDetails))
                        {
                            allRequestDetails.Add(tempRequestDetails);
                        }
                    }
                }
            }
            return allRequestDetails;
        }



        /// <summary>
        /// Returns false and leaves requestDetails null when the line is rejected; otherwise builds
        /// a record from the chapter ID, file type, client and combined date and time.
        /// </summary>
        private bool TryParseRequest(string strRequestDetails, out RequestDetails requestDetails)
        {
            requestDetails = null;
            // Expected shape: digits, a pipe, a numeric chapter ID, a dot and a file type, a pipe,
            // a client string without spaces or pipes, a pipe, three slash-separated numbers for
            // the date, a pipe, then a time with an optional AM or PM suffix.
            string strPattern = @"(?<token>[\d]+)[|](?<chapterId>[\d]+)[.](?<fileType>[\w]+)[|](?<clientDetails>[^\s^\|]+)[|](?<requestDate>[\d]+[/][\d]+[/][\d]+)[|](?<requestTime>[^\s]+[\s][(AM)\|(PM)]*)";

            System.Text.RegularExpressions.Regex rgxParam = new System.Text.RegularExpressions.Regex(strPattern);
            // The pattern is not anchored, so it can be found anywhere inside a longer line; only
            // the first match is used.
            System.Text.RegularExpressions.Match m = rgxParam.Match(strRequestDetails);

            int chapterID = 0;
            string fileType = null;
            RequestClient clientDetails = null;
            DateTime tempDate = DateTime.MinValue;
            DateTime tempTime = DateTime.MinValue;

            if (m.Success)
            {
                #region Extract chapter id
                Group temp = m.Groups["chapterId"];
                Capture temp2 = temp.Captures[0];
                // A chapter ID too long for int fails TryParse and rejects the whole line.
                if (!int.TryParse(temp2.Value, out chapterID))
                {
                    return false;
                }
                #endregion
                #region Extract file type
                temp = m.Groups["fileType"];
                temp2 = temp.Captures[0];
                fileType = temp2.Value;
                #endregion
                #region Extract request client
                temp = m.Groups["clientDetails"];
                temp2 = temp.Captures[0];
                clientDetails = new RequestClient(temp2.Value);
                #endregion
                #region Extract request date
                temp = m.Groups["requestDate"];
                temp2 = temp.Captures[0];
                // The parse result is ignored; on failure tempDate is DateTime.MinValue, so the
                // record gets year 1, month 1, day 1.
                DateTime.TryParse(temp2.Value, out tempDate);
                #endregion
                #region Extract request time
                temp = m.Groups["requestTime"];
                temp2 = temp.Captures[0];
                // Only the hour, minute and second of this value are used, so any date TryParse
                // assigns to a time-only string is discarded.
                DateTime.TryParse(temp2.Value, out tempTime);
                #endregion

                requestDetails = new RequestDetails();
                requestDetails.ChapterID = chapterID;
                requestDetails.ClientDetails = clientDetails;
                requestDetails.FileType = fileType;
                // Joins the date from one field with the time from the other and drops
                // milliseconds; for example day 5 and a time of 2:30:15 PM give day 5 at 14:30:15.
                requestDetails.RequestTime = new DateTime(tempDate.Year, tempDate.Month, tempDate.Day, tempTime.Hour, tempTime.Minute, tempTime.Second);
                return true;
            }
            return false;
        }

        private string databaseFilePath;


        /// <summary>
        /// Builds one MediaRequestDetails per video of ObjectTypeID 1, keyed by video ID, with an
        /// empty request list per chapter, and refills videoChapterIndexList to match.
        /// </summary>
        private Dictionary<int, MediaRequestDetails> GetLibraryMediaList()
        {
            Dictionary<int, MediaRequestDetails> mediaDetails = new Dictionary<int, MediaRequestDetails>();
            // Cleared so chapters from an earlier run neither point at videos missing from this
            // run's dictionary nor make the Add calls below throw.
            videoChapterIndexList.Clear();

            using (Database tempDatabase = new Database(databaseFilePath))
            using (FenviNor.ElvaRiaVideo cvVideoStructure = new ElvaRiaVideo())
            using (CvdbReader tempReader = new CvdbReader(databaseFilePath))
            {
                // Turns off the DataSet's constraint checks while the two tables are filled
                // separately, chapters first.
                cvVideoStructure.EnforceConstraints = false;
                DataSet dsTempDataSet = cvVideoStructure;

                // Loads only chapters of type-1 videos whose category row exists, ordered by
                // category, video and chapter ID.
                string strQuery = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_VideoChapters c WHERE a.ID=b.CategoryID AND " +
                    "b.ID=c.VideoID AND b.ObjectTypeID=1 ORDER BY a.ID, b.ID, c.ID";
                tempDatabase.Fill(ref dsTempDataSet, cvVideoStructure.CV_VideoChapters.TableName, strQuery);

                strQuery = "SELECT b.* FROM CV_Categories a, CV_Videos b WHERE a.ID=b.CategoryID AND " +
                    "b.ObjectTypeID=1 ORDER BY a.ID, b.ID ";
                // Uses the same conditions as the chapter query, so every loaded chapter has its
                // video row here.
                tempDatabase.Fill(ref dsTempDataSet, cvVideoStructure.CV_Videos.TableName, strQuery);

                foreach (ElvaRiaVideo.CV_VideosRow tempMedia in cvVideoStructure.CV_Videos.Rows)
                {
                    CvCategory tempCategory = null;
                    // Reuses a category fetched in this or an earlier run; otherwise queries it
                    // once and caches it.
                    if (categoryIndex.ContainsKey(tempMedia.CategoryID))
                    {
                        tempCategory = categoryIndex[tempMedia.CategoryID];
                    }
                    else
                    {
                        tempCategory = tempReader.GetCategoryInfo(tempMedia.CategoryID, true);
                        categoryIndex.Add(tempMedia.CategoryID, tempCategory);
                    }

                    MediaRequestDetails tempMediaDetails = new MediaRequestDetails() { Category = tempCategory, ID = tempMedia.ID, Title = tempMedia.VideoTitle, MediaType = tempMedia.ObjectTypeID, CopyRightAttributes = tempMedia.Attributes };
                    // Takes this video's chapters from the table filled above, sorted by chapter
                    // ID.
                    ElvaRiaVideo.CV_VideoChaptersRow[] mediaChapters = (ElvaRiaVideo.CV_VideoChaptersRow[])cvVideoStructure.CV_VideoChapters.Select(string.Format("VideoID={0}", tempMedia.ID), "ID");
                    foreach (ElvaRiaVideo.CV_VideoChaptersRow tempMediaChapter in mediaChapters)
                    {
                        // Each chapter starts with an empty list, so LinkRequestDetailsToMediaList
                        // can add without checking for the key.
                        tempMediaDetails.ChapterRequest.Add(tempMediaChapter.ID, new List<RequestDetails>());
                        // Add throws on a repeated chapter ID within one run.
                        videoChapterIndexList.Add(tempMediaChapter.ID, tempMedia.ID);
                    }
                    // Add throws on a repeated video ID.
                    mediaDetails.Add(tempMedia.ID, tempMediaDetails);
                }
            }

            return mediaDetails;
        }

        /// <summary>
        /// Routes each parsed request through videoChapterIndexList to its chapter's list; requests
        /// for chapters not loaded from the library are ignored.
        /// </summary>
        private void LinkRequestDetailsToMediaList(List<RequestDetails> requestList, Dictionary<int, MediaRequestDetails> mediaRequestList)
        {
            int tempMediaId;
            foreach (RequestDetails tempRequest in requestList)
            {
                if (videoChapterIndexList.ContainsKey(tempRequest.ChapterID))
                {
                    tempMediaId = videoChapterIndexList[tempRequest.ChapterID];
                    // Both lookups succeed because each chapter was added to the index and to its
                    // video's ChapterRequest in the same loop.
                    mediaRequestList[tempMediaId].ChapterRequest[tempRequest.ChapterID].Add(tempRequest);
                }
            }
        }

        /// <summary>
        /// Sums the request lists of all chapters; for example chapters holding 2 and 3 requests
        /// give 5, and a video with no chapters gives 0.
        /// </summary>
        private int GetNumberOfChapterAccessRequest(MediaRequestDetails mediaRequestDetails)
        {
            int totalAccess = 0;
            foreach (KeyValuePair<int, List<RequestDetails>> tempRequestList in mediaRequestDetails.ChapterRequest)
            {
                totalAccess = totalAccess + tempRequestList.Value.Count;
            }
            return totalAccess;
        }

        /// <summary>
        /// Scans every request of every chapter for the latest RequestTime; on equal times the
        /// first one seen stays, and null is returned when there are no requests.
        /// </summary>
        private RequestDetails GetLastAccess(MediaRequestDetails mediaRequestDetails)
        {
            RequestDetails lastRequestDetails = null;
            foreach (KeyValuePair<int, List<RequestDetails>> tempRequestList in mediaRequestDetails.ChapterRequest)
            {
                foreach (RequestDetails tempRequest in tempRequestList.Value)
                {
                    if (lastRequestDetails == null)
                    {
                        lastRequestDetails = tempRequest;
                    }
                    else
                    {
                        if (tempRequest.RequestTime > lastRequestDetails.RequestTime)
                        {
                            lastRequestDetails = tempRequest;
                        }
                    }
                }
            }
            return lastRequestDetails;
        }

        /// <summary>
        /// Writes one CvVideo element per video in dictionary order, with category path, ID, title,
        /// protection flag, access count and last access time, then saves the document.
        /// </summary>
        private void GenerateReport(Dictionary<int, MediaRequestDetails> allMediaRequestDetails, string destinationDirPath)
        {
            // DateTime.Now.Ticks in the name keeps reports from different runs apart in the
            // destination directory.
            string strReportPath = string.Format("{0}LibraryRequestReport_{1}.xml", destinationDirPath, DateTime.Now.Ticks);
            Dictionary<int, string> categoryFullPathList = new Dictionary<int, string>();
            XmlDocument outDoc = new XmlDocument();
            XmlDeclaration xmldecl = outDoc.CreateXmlDeclaration("1.0", "utf-8", "yes");
            outDoc.AppendChild(xmldecl);

            XmlElement rootEle = outDoc.CreateElement("RenvoVelRequestReport", "http://schemas.library-server.example/LibraryServer.xsd");
            // Child elements below are created in this same namespace URI, so they serialize
            // without a prefix under this default declaration.
            rootEle.SetAttribute("xmlns", "http://schemas.library-server.example/LibraryServer.xsd");
            outDoc.AppendChild(rootEle);

            #region Write Data
            string strNsPre = "cv";
            XmlNamespaceManager nsMgr = new XmlNamespaceManager(outDoc.NameTable);
            nsMgr.AddNamespace(strNsPre, rootEle.NamespaceURI);

            foreach (KeyValuePair<int, MediaRequestDetails> kVP in allMediaRequestDetails)
            {
                MediaRequestDetails tempMediaDetails = kVP.Value;
                XmlElement mediaEle = outDoc.CreateElement("CvVideo", rootEle.NamespaceURI);

                XmlElement tempEle = null;
                string strFullCategoryTitle = null;
                // A category's path is computed once per report and reused for every later video
                // in that category.
                if (categoryFullPathList.ContainsKey(tempMediaDetails.Category.ID))
                {
                    strFullCategoryTitle = categoryFullPathList[tempMediaDetails.Category.ID];
                }
                else
                {
                    strFullCategoryTitle = GetCategoryPath(tempMediaDetails.Category);
                    categoryFullPathList.Add(tempMediaDetails.Category.ID, strFullCategoryTitle);
                }

                tempEle = outDoc.CreateElement("Category", rootEle.NamespaceURI);
                tempEle.InnerText = strFullCategoryTitle;
                mediaEle.AppendChild(tempEle);

                tempEle = outDoc.CreateElement("ID", rootEle.NamespaceURI);
                tempEle.InnerText = tempMediaDetails.ID.ToString();
                mediaEle.AppendChild(tempEle);

                tempEle = outDoc.CreateElement("Title", rootEle.NamespaceURI);
                tempEle.InnerText = tempMediaDetails.Title;
                mediaEle.AppendChild(tempEle);

                // Any positive attribute value counts as protected; zero or a negative value gives
                // No.
                string protectionStatus = (tempMediaDetails.CopyRightAttributes > 0) ? "Yes" : "No";

                tempEle = outDoc.CreateElement("ScreenrightsProtected", rootEle.NamespaceURI);
                tempEle.InnerText = protectionStatus;
                mediaEle.AppendChild(tempEle);

                tempEle = outDoc.CreateElement("TotalAccessCount", rootEle.NamespaceURI);
                tempEle.InnerText = GetNumberOfChapterAccessRequest(tempMediaDetails).ToString();
                mediaEle.AppendChild(tempEle);

                RequestDetails lastAccess = GetLastAccess(tempMediaDetails);
                // A video that was never requested gets an empty LastAccessDate; otherwise the
                // time is formatted with the current culture.
                string strLastAccess = (lastAccess == null) ? string.Empty : lastAccess.RequestTime.ToString();
                tempEle = outDoc.CreateElement("LastAccessDate", rootEle.NamespaceURI);
                tempEle.InnerText = strLastAccess;
                mediaEle.AppendChild(tempEle);

                rootEle.AppendChild(mediaEle);
            }
            #endregion

            // CreateDirectory also creates any missing parent directories before Save writes the
            // file.
            if (!Directory.Exists(destinationDirPath))
            {
                Directory.CreateDirectory(destinationDirPath);
            }
            outDoc.Save(strReportPath);
        }

        /// <summary>
        /// Walks up the Parent chain recursively, joining titles with -&gt;; a null parent or one
        /// with ID 0 or less ends the chain, and a null category gives an empty string. For
        /// example, Physics under Science under a root with ID 0 gives Science-&gt;Physics.
        /// </summary>
        private string GetCategoryPath(CvCategory lpCate)
        {
            string rlt = string.Empty;

            if (lpCate != null)
            {
                if (lpCate.Parent == null || lpCate.Parent.ID <= 0)
                {
                    rlt = lpCate.Title;
                }
                else
                {
                    rlt = string.Format("{0}->{1}", this.GetCategoryPath((CvCategory)lpCate.Parent), lpCate.Title);
                }
            }

            return rlt;
        }
        
    }
}
