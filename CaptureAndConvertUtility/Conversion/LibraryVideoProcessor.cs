/*
 * Converts the chapters of library videos and replaces their encrypted cached copies. Videos come
 * from VideoIds if it is non-empty, otherwise from the folder given by FolderId or, failing that,
 * by a "-->"-separated FolderPath matched against CV_Categories. For each video, ClkPackage reads
 * the record, each chapter is extracted, CvConversionProcessor writes a .wmv named by the chapter
 * checksum, and ReplaceCachedVideos copies that file over the media cache entry and encrypts it.
 * DatabaseFilePath, BinaryDataPath and ProfileFilePath must be set before Start, which does all
 * the work on the caller's thread.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Data;

using CaptureAndConvert.Utilities;
using CaptureAndConvertUtility.Conversion;
using FenviNor;
using FenviNor.Log;

using System.IO;
namespace CaptureAndConvertUtility.Conversion
{
    /// <summary>
    /// Runs synchronously inside Start, so the Stop, Abort and WaitForFinish overrides have nothing
    /// to act on.
    /// </summary>
    class LibraryVideoProcessor:CvProcessor
    {
        public string DatabaseFilePath { get; set; }
        public string BinaryDataPath { get; set; }
        public string ProfileFilePath { get; set; }
        public double AspectRatio { get; set; }

        public List<int> VideoIds { get; set; }

        public int FolderId { get; set; }
        public string FolderPath { get; set; }
        public int IncludingSubfolders { get; set; }

        public LibraryVideoProcessor()
        {
            DatabaseFilePath = null;
            BinaryDataPath = null;
            ProfileFilePath = null;
            AspectRatio = 0;
            VideoIds = new List<int>();
            FolderId = 0;
            FolderPath = null;
            IncludingSubfolders = 0;
        }

        /// <summary>
        /// The parameter is ignored; Start returns only after every chapter of every selected video
        /// has been converted and cached, or an exception escapes.
        /// </summary>
        public override void Start(object parameter)
        {
            ConvertLibraryVideos();
        }

        public override void Stop()
        {
            // Do nothing
        }

        public override void Abort()
        {
            // Do nothing
        }

        public override void WaitForFinish()
        {
            // Do nothing
        }

        private void ConvertLibraryVideos()
        {
            // An explicit ID list wins; FolderId is tried before FolderPath. If none of the three
            // is set, the list stays empty, the log reports 0 videos and the loop does nothing.
            if (VideoIds.Count <= 0)
            {
                if (FolderId > 0)
                {
                    // By Folder ID
                    VideoIds.AddRange(GetVideosByFolderId(FolderId));
                }
                else if (!string.IsNullOrEmpty(FolderPath))
                {
                    // By Folder path
                    FolderId = GetFolderByPath(FolderPath);
                    // GetFolderByPath throws when the path matches no folder or more than one, so
                    // no video is converted in that case.
                    VideoIds.AddRange(GetVideosByFolderId(FolderId));
                }
            }

            // Normalizes the path to end in exactly one separator, because the cache paths below
            // append "Cache\..." directly. Both "D:\Data" and "D:\Data\\" become "D:\Data\". A
            // null BinaryDataPath makes this line throw.
            BinaryDataPath = BinaryDataPath.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;

            CvLog.RecordMessage(null, string.Format("{0} video(s) are found.", VideoIds.Count), "{31087A85-F93C-414e-82EC-E093B00BA303}");

            foreach (int videoId in VideoIds)
            {
                using (ClkPackage clkReader = new ClkPackage())
                {
                    // Loads the library record for this ID from the database file and binary data
                    // folder; the package is disposed after all its chapters are done.
                    clkReader.ReadLibraryRecord(true, videoId, DatabaseFilePath, BinaryDataPath);

                    CvLog.RecordMessage(null, string.Format("Convert video: ({0}){1}",
                        clkReader.ID, clkReader.Title), "{5483330E-5032-4e67-8202-4730A9494639}");

                    foreach (ClkPackage.Chapter chapter in clkReader.Chapters)
                    {
                        // Extract returns the path of the chapter's source media, which becomes
                        // the converter's input.
                        string sourceFile = chapter.Extract();
                        // With BinaryDataPath "D:\Data\" and checksum "abc", the output is
                        // "D:\Data\Cache\Converted Files\abc.wmv", so chapters sharing a checksum
                        // share one output file.
                        string destFile = string.Format(@"{0}Cache\Converted Files\{1}.wmv", BinaryDataPath, chapter.Checksum);

                        using (CvConversionProcessor p = new CvConversionProcessor())
                        {
                            CvLog.RecordMessage(null, string.Format("Convert chapter {0}, {1} (({2}){3})",
                                chapter.Number, chapter.Title, clkReader.ID, clkReader.Title), "{278E7E05-72D6-41a5-98DB-D87EE7750DEF}");

                            p.SourceFilePath = sourceFile;
                            p.DestinationFilePath = destFile;
                            p.ProfileFilePath = ProfileFilePath;
                            // ReplaceCachedVideos runs right after Start returns and copies
                            // destFile, so it depends on the conversion having written that file
                            // by then.
                            p.Start(null);

                            ReplaceCachedVideos(destFile, chapter.Checksum);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Walks the "--&gt;" path segments depth-first. On the first call parentCateId is -1, so
        /// the first segment matches a title at any level; deeper calls also require ParentID to
        /// equal the matched parent. Non-final segments recurse into each match, and the final
        /// segment adds its matching rows. For ["Home","Courses"], every "Home" row is found, then
        /// every "Courses" child of each. An empty segment list fits neither index branch and
        /// yields no rows.
        /// </summary>
        private List<ElvaRiaVideo.CV_CategoriesRow> GetFolderRowsByPath(ElvaRiaVideo dsLib, List<string> folderPathPara, int currentPathIndex, int parentCateId)
        {
            List<ElvaRiaVideo.CV_CategoriesRow> rowPathList = new List<ElvaRiaVideo.CV_CategoriesRow>();
            if (parentCateId < 0)
            {
                // 01) Use first folder name to locate all paths with same folder name
                if (currentPathIndex < folderPathPara.Count - 1)
                {
                    // Single quotes are doubled because the title is embedded in a
                    // DataTable.Select string literal.
                    DataRow[] drCats = dsLib.CV_Categories.Select(string.Format("CategoryTitle='{0}'", folderPathPara[currentPathIndex].Replace("'", "''")));
                    foreach (DataRow dr in drCats)
                    {
                        ElvaRiaVideo.CV_CategoriesRow cvCategoryOneLevel = (ElvaRiaVideo.CV_CategoriesRow)dr;

                        // 02) Search children categories
                        rowPathList.AddRange(GetFolderRowsByPath(dsLib, folderPathPara, currentPathIndex + 1, cvCategoryOneLevel.ID));
                    }
                }
                else if (currentPathIndex == folderPathPara.Count - 1)
                {
                    DataRow[] drCats = dsLib.CV_Categories.Select(string.Format("CategoryTitle='{0}'", folderPathPara[currentPathIndex].Replace("'", "''")));
                    foreach (DataRow dr in drCats)
                    {
                        ElvaRiaVideo.CV_CategoriesRow cvCategoryOneLevel = (ElvaRiaVideo.CV_CategoriesRow)dr;

                        // 03) fill in folder id
                        rowPathList.Add(cvCategoryOneLevel);
                    }
                }
            }
            else
            {
                if (currentPathIndex < folderPathPara.Count - 1)
                {
                    // ParentID is an int, so it is formatted into the filter without quoting.
                    DataRow[] drCats = dsLib.CV_Categories.Select(string.Format("CategoryTitle='{0}' AND ParentID={1}", folderPathPara[currentPathIndex].Replace("'", "''"), parentCateId));
                    foreach (DataRow dr in drCats)
                    {
                        ElvaRiaVideo.CV_CategoriesRow cvCategoryOneLevel = (ElvaRiaVideo.CV_CategoriesRow)dr;

                        // 02) Search children categories
                        rowPathList.AddRange(GetFolderRowsByPath(dsLib, folderPathPara, currentPathIndex + 1, cvCategoryOneLevel.ID));
                    }
                }
                else if (currentPathIndex == folderPathPara.Count - 1)
                {
                    DataRow[] drCats = dsLib.CV_Categories.Select(string.Format("CategoryTitle='{0}' AND ParentID={1}", folderPathPara[currentPathIndex].Replace("'", "''"), parentCateId));
                    foreach (DataRow dr in drCats)
                    {
                        ElvaRiaVideo.CV_CategoriesRow cvCategoryOneLevel = (ElvaRiaVideo.CV_CategoriesRow)dr;

                        // 03) fill in folder id
                        rowPathList.Add(cvCategoryOneLevel);
                    }
                }
            }

            return rowPathList;
        }

        /// <summary>
        /// Splits the path on "--&gt;", skipping empty segments, so "Home--&gt;--&gt;Courses" and
        /// "Home--&gt;Courses--&gt;" both become ["Home","Courses"]. Segments are not trimmed, so
        /// spaces around a separator stay part of the title. It then loads all categories and
        /// returns the single matching folder ID, throwing when there are zero or several matches.
        /// </summary>
        private int GetFolderByPath(string folderPath)
        {
            int folderId = -1;

            int charIndexStart = 0;
            int charIndexEnd = -1;

            /*
             * use "-->" as separator of path
             * e.g. "Home-->Courses-->Vocal Performance"  indicates a path
             * 
             * */
            string strPathSeparator = "-->";
            List<string> folderPathPara = new List<string>();

            charIndexEnd = folderPath.IndexOf(strPathSeparator, charIndexStart);
            // Each pass takes the text before the next separator and moves charIndexStart past the
            // three separator characters.
            while (charIndexEnd > 0)
            {
                string strPath = folderPath.Substring(charIndexStart, charIndexEnd - charIndexStart);
                if (!string.IsNullOrEmpty(strPath))
                {
                    folderPathPara.Add(strPath);
                }

                charIndexStart = charIndexEnd + strPathSeparator.Length;
                charIndexEnd = folderPath.IndexOf(strPathSeparator, charIndexStart);
            }
            // Picks up the last segment, which has no separator after it.
            if (charIndexEnd < 0 && charIndexStart < folderPath.Length)
            {
                string strPath = folderPath.Substring(charIndexStart);
                if (!string.IsNullOrEmpty(strPath))
                {
                    folderPathPara.Add(strPath);
                }
            }

            using (Database dtbLib = new Database(DatabaseFilePath))
            {
                using (ElvaRiaVideo dsLib = new ElvaRiaVideo())
                {
                    // Suspends the typed dataset's constraint checks while only this one table is
                    // filled.
                    dsLib.EnforceConstraints = false;

                    // Fill takes the dataset by ref, and a ref argument must have exactly the
                    // parameter's type, so the typed dataset is passed through a DataSet variable.
                    DataSet dsFill = dsLib;
                    dtbLib.Fill(ref dsFill, dsLib.CV_Categories.TableName, "SELECT * FROM CV_Categories");
                    List<ElvaRiaVideo.CV_CategoriesRow> rowPathList = GetFolderRowsByPath(dsLib, folderPathPara, 0, -1);
                    if (rowPathList.Count == 0)
                    {
                        throw new Exception(string.Format("No folder is found with path {0}", folderPath));
                    }
                    else if (rowPathList.Count > 1)
                    {
                        // multiple paths may be found but they should be the same path
                        string strIds = string.Empty;
                        foreach (ElvaRiaVideo.CV_CategoriesRow cvCategoryRow in rowPathList)
                        {
                            strIds += cvCategoryRow.ID.ToString() + ", ";
                        }
                        // Drops the trailing ", " so the message lists IDs as, for example, "12,
                        // 40".
                        strIds = strIds.TrimEnd(new char[] { ' ', ',' });
                        throw new Exception(string.Format("More than one paths are found with path {0}. ID: {1}", folderPath, strIds));
                    }
                    folderId = rowPathList[0].ID;
                }
            }

            return folderId;
        }


        /// <summary>
        /// Returns the IDs of videos whose CategoryID equals folderId only; videos in subfolders
        /// are not included. A folder with no videos gives an empty list.
        /// </summary>
        private List<int> GetVideosByFolderId(int folderId)
        {
            List<int> vidIds = new List<int>();
            using (Database dtbLib = new Database(DatabaseFilePath))
            {
                using (ElvaRiaVideo dsLib = new ElvaRiaVideo())
                {
                    dsLib.EnforceConstraints = false;
                    DataSet dsFill = dsLib;
                    dtbLib.Fill(ref dsFill, dsLib.CV_Videos.TableName, string.Format("SELECT * FROM CV_Videos WHERE CategoryID={0}", folderId));
                    foreach (ElvaRiaVideo.CV_VideosRow cvVideoRow in dsLib.CV_Videos.Rows)
                    {
                        vidIds.Add(cvVideoRow.ID);
                    }
                }
            }

            return vidIds;
        }

        /// <summary>
        /// The cache entry is at "{BinaryDataPath}Cache\Home\Media\CV_{checksum}.cache". Any
        /// existing entry is deleted first because File.Copy without overwrite throws when the
        /// destination exists. The copy is then encrypted in place, and the converted .wmv is left
        /// where it is.
        /// </summary>
        private void ReplaceCachedVideos(string sourceFilePath, string fileChecksum)
        {
            string cachedVideoPath = string.Format(@"{0}Cache\Home\Media\CV_{1}.cache", BinaryDataPath, fileChecksum);
            if (File.Exists(cachedVideoPath))
            {
                File.Delete(cachedVideoPath);
            }

            using (CvCrypto cvCrypto = new CvCrypto())
            {
                File.Copy(sourceFilePath, cachedVideoPath);
                cvCrypto.EncryptFile(cachedVideoPath);
            }
        }
    }
}
