using System;
using System.Linq;
using System.IO;
using System.Text.RegularExpressions;
using CaptureAndConvert;
using ElvaRia.Components.MediaEditor;
using FenviNor;
using FenviNor.Log;

namespace CaptureAndConvertUtility
{
    /// <summary>
    /// Static helpers for creating, deleting and expiring temp files and folders. An instance holds
    /// only a disposed flag and no resources.
    /// </summary>
    internal class CvFileController : IDisposable
    {
        private bool disposed = false;

        public CvFileController()
        {
            this.disposed = false;
        }

        ~CvFileController()
        {
            // Clean up if the user did not close the object
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only sets the flag, so repeated calls and the finalizer path have no effect beyond the
        /// first.
        /// </summary>
        protected void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                this.disposed = true;
            }
        }

        /// <summary>
        /// This procedure checks the input directory path and creates the directory if it's not exist
        /// </summary>
        public static void CreateDirectoryIfNotExists(string lpStrDesDirPath)
        {
            try
            {
                // A null or empty path is ignored. Other failures are logged and swallowed, so the
                // caller cannot tell whether the folder exists afterwards.
                if (string.IsNullOrEmpty(lpStrDesDirPath)) { return; }

                if (!Directory.Exists(lpStrDesDirPath)) { Directory.CreateDirectory(lpStrDesDirPath); }
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{24E162CD-E46B-4200-91FB-1865E7EAA53A}");
            }
        }

        /// <summary>
        /// This procedure deletes the source directory if it exists
        /// </summary>
        public static void DeleteDirectoryIfExists(string lpStrSrcDirPath, bool recursive)
        {
            try
            {
                if (string.IsNullOrEmpty(lpStrSrcDirPath)) { return; }

                // With recursive false, a non-empty folder makes Directory.Delete throw; that
                // error is logged and swallowed here.
                if (Directory.Exists(lpStrSrcDirPath)) { Directory.Delete(lpStrSrcDirPath, recursive); }
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{25327A36-154E-4642-B508-DFB572B4F4E8}");
            }
        }

        /// <summary>
        /// This procedure remove the read-only tag and then deletes the input file 
        /// </summary>
        public static void DeleteFileIfExists(string lpStrFilePath)
        {
            try
            {
                if (string.IsNullOrEmpty(lpStrFilePath)) { return; }

                if (File.Exists(lpStrFilePath))
                {
                    if (lpStrFilePath == null) { return; }

                    try
                    {
                        // File.Delete fails on a read-only file, so the attribute is reset first.
                        // If the reset fails it is logged and the delete is still tried.
                        File.SetAttributes(lpStrFilePath, FileAttributes.Normal);
                    }
                    catch (System.Threading.ThreadAbortException ex) { throw ex; }
                    catch (Exception ex) { LoggerManager<CvLogger>.RecordMessage(ex, null, "{4BD866EA-4F0D-4844-A404-B404193CF5FB}"); }

                    try
                    {
                        File.Delete(lpStrFilePath);
                    }
                    catch (System.Threading.ThreadAbortException ex) { throw ex; }
                    catch (Exception ex) { LoggerManager<CvLogger>.RecordMessage(ex, null, "{3D6D0B9B-6AAF-4e35-B4ED-B0246087B6C3}"); }
                }
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{04410E8E-5105-42f4-A845-9B51BBA513B3}");
            }
        }

        /// <summary>
        /// This procedure deletes the files in the temp folder if they are expired
        /// It clears two folders: convert and online upload
        /// </summary>
        public static void ClearTempData()
        {
            // Each folder is cleared in its own try block, so a failure in the convert folder does
            // not stop the upload folder from being cleared.
            try
            {
                //clean up the convert folder files expired in 3 hours
                try
                {
                    // Only a file of Int64.MaxValue bytes passes the size test, so in practice age
                    // alone decides what is deleted.
                    var maxFileSize = Int64.MaxValue - 1;
                    // Local time, matching the local LastWriteTime it is compared with. At 15:00
                    // the cutoff is 12:00, so a file written at 11:59 goes and one written at
                    // 12:01 stays.
                    var expiryDateTime = DateTime.Now.AddHours(-3);
                    // Trimming first leaves exactly one separator between the temp path and the
                    // subfolder, whether or not GetTempPath ends with one.
                    var targetDirPath = Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
                                        + Path.DirectorySeparatorChar
                                        + "ElvaRia\\ElvaRiaUtil\\";
                    // The pattern is not anchored, so it matches any name containing at least one
                    // word or space character.
                    ClearFolder(targetDirPath, @"[\w\s]+", expiryDateTime, maxFileSize, true, true);
                }
                catch (System.Threading.ThreadAbortException ex) { throw ex; }
                catch { /* do nothing, just continue to the next block of code */ }

                //remove the upload service files in 2 hours
                try
                {
                    var maxFileSize = Int64.MaxValue - 1;
                    var expiryDateTime = DateTime.Now.AddHours(-2);
                    var targetDirPath = Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
                                        + Path.DirectorySeparatorChar
                                        + "ElvaRia\\ElvaRia Online\\Upload Service\\";
                    ClearFolder(targetDirPath, @"[\w\s]+", expiryDateTime, maxFileSize, true, true);
                }
                catch (System.Threading.ThreadAbortException ex) { throw ex; }
                catch { /* do nothing, just continue to the next block of code */ }
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while clearing data in all of the temp folders.", "{1D7B96E3-AEAB-40bf-A88F-FF57128612CC}");
            }
        }
                        

        /// <summary>
        /// This procedure deletes all files inside the input folder
        /// And the sub-folders are removed recursively
        /// </summary>
        private static void ClearFolder(string lpStrSrcPath)
        {
            DirectoryInfo dirInfo = null;
            FileInfo[] files = null;
            DirectoryInfo[] dirs = null;

            try
            {
                if (string.IsNullOrEmpty(lpStrSrcPath)) { return; }

                if (!Directory.Exists(lpStrSrcPath)) { return; }

                // Files go first so that read-only ones are unlocked before the folder is deleted
                // recursively.
                dirInfo = new DirectoryInfo(lpStrSrcPath);
                files = dirInfo.GetFiles();
                foreach (FileInfo f in files) { DeleteFileIfExists(f.FullName); }

                dirs = dirInfo.GetDirectories();
                foreach (DirectoryInfo d in dirs) { ClearFolder(d.FullName); }

                DeleteDirectoryIfExists(lpStrSrcPath, true);
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, string.Format("Error occurred while cleaning up folder. Path: {0}", lpStrSrcPath), "{F3F2DDAF-41C1-4749-83DC-7C963B7AB31E}");
            }
        }

        /// <summary>
        /// This procedure clean up files from the targetDirPath which match the file pattern and expire
        /// </summary>
        /// <param name="targetDirPath">folder path - full path</param>
        /// <param name="filePattern">regular expression representing file pattern</param>
        /// <param name="expiryDate">include files older than this datetime</param>
        /// <param name="maxFileSize">include files larger than this size in bytes</param>
        /// <param name="recursively">cleanup sub-folders</param>
        /// <param name="removeEmptyFolder">remove folder if it becomes empty after the cleanup</param>
        private static void ClearFolder(string targetDirPath, string filePattern, DateTime expiryDate, long maxFileSize, bool recursively, bool removeEmptyFolder)
        {
            // If the folder is missing, GetFiles throws, and the caller's catch skips this folder
            // without logging.
            var di = new DirectoryInfo(targetDirPath);
            var regExp = new Regex(filePattern);

            // The query is lazy and lists the files when the foreach starts.
            var targetFileInfos = from targetFileInfo in di.GetFiles()
                                  where regExp.IsMatch(targetFileInfo.Name)
                                  && (targetFileInfo.LastWriteTime < expiryDate || targetFileInfo.Length > maxFileSize)
                                  select targetFileInfo;
            foreach (var targetFileInfo in targetFileInfos)
            {
                try
                {
                    // Locked or read-only files stay, and a later run tries them again.
                    targetFileInfo.Delete();
                }
                catch { /* swallow error - ok to delete later */ }
            }

            if (recursively)
            {
                var targetDirInfos = di.GetDirectories();

                foreach (var targetDirInfo in targetDirInfos)
                {
                    // An exception from a subfolder is not caught in this method, so it ends the
                    // pass for the remaining siblings and for this folder.
                    ClearFolder(targetDirInfo.FullName, filePattern, expiryDate, maxFileSize, recursively, removeEmptyFolder);
                }
            }

            if (removeEmptyFolder)
            {
                try
                {
                    // Rechecked after the cleanup. Delete is non-recursive, so this removes the
                    // folder only when it is empty, and that includes the root passed by
                    // ClearTempData.
                    if (di.GetDirectories().Length == 0
                        && di.GetFiles().Length == 0)
                        di.Delete();
                }
                catch
                {
                    /* swallow error - ok to delete later */
                }
            }
        }
    }
}
