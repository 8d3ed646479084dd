using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using ElvaRia.LocalCache.Manager.DataAccess.Models;

namespace ElvaRia.LocalCache.Manager.DataAccess
{
    /// <summary>
    /// Library data (categories, videos and their chapters) read from the library database.
    /// </summary>
    interface ICvdbDataReader
    {
        CategoryData[] GetChildCategories(int categoryId);
        VideoData[] GetChildVideos(int categoryId);
        ChapterData[] GetVideoChapters(int videoId);
        ChapterData[] GetAudioChapters(int audioId);
    }

    /// <summary>
    /// Reads the whole library from the library Access database (CVDB) once, in LoadLibraryData,
    /// and answers the queries from what it read.
    /// </summary>
    internal class CvdbDataReader : ICvdbDataReader, IServiceProvider, IDisposable
    {
        private readonly ServiceContainer services;
        private CategoryData[] _categories = new CategoryData[0];
        private VideoData[] _videos = new VideoData[0];
        private Dictionary<int, ChapterData[]> _videoChapters = new Dictionary<int, ChapterData[]>();
        private Dictionary<int, ChapterData[]> _audioChapters = new Dictionary<int, ChapterData[]>();

        public CvdbDataReader(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
        }

        public string BinaryDirPath { get; set; }
        public string DatabaseFilePath { get; set; }
        public string LocalCacheDirPath { get; set; }

        public void LoadLibraryData()
        {
            using (var connection = new OleDbConnection(string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};", DatabaseFilePath)))
            {
                connection.Open();
                var categories = Read(connection, "SELECT ID, ParentID, CategoryTitle FROM CV_Categories;", r => new CategoryData
                {
                    Id = ToInt(r["ID"]),
                    ParentId = ToInt(r["ParentID"]),
                    Title = Convert.ToString(r["CategoryTitle"])
                });
                var videos = Read(connection, "SELECT ID, CategoryID, VideoTitle, ObjectTypeID, HomeURL FROM CV_Videos;", r => new VideoData
                {
                    Id = ToInt(r["ID"]),
                    ParentId = ToInt(r["CategoryID"]),
                    Title = Convert.ToString(r["VideoTitle"]),
                    ObjectType = ToInt(r["ObjectTypeID"]),
                    TrackingCode = GetTrackingCode(Convert.ToString(r["HomeURL"]))
                });
                var videoChapters = Read(connection, "SELECT * FROM CV_VideoChapters ORDER BY VideoID, ChapterNumber;", r => ReadChapter(r, "VideoID"));
                var audioChapters = Read(connection, "SELECT * FROM CV_AudioChapters ORDER BY AudioID, ChapterNumber;", r => ReadChapter(r, "AudioID"));

                _videoChapters = videoChapters.GroupBy(c => c.ParentId).ToDictionary(g => g.Key, g => g.ToArray());
                _audioChapters = audioChapters.GroupBy(c => c.ParentId).ToDictionary(g => g.Key, g => g.ToArray());
                foreach (var video in videos)
                {
                    video.Chapters = (video.ObjectType == (int)FenviNor.CvDbConstants.CvObjectTypes.Videos ? GetVideoChapters(video.Id) : GetAudioChapters(video.Id));
                }
                foreach (var category in categories)
                {
                    category.Children = categories.Where(c => c.ParentId == category.Id && c.Id != category.Id).ToArray();
                    category.Records = videos.Where(v => v.ParentId == category.Id).ToArray();
                }
                _categories = categories.ToArray();
                _videos = videos.ToArray();
            }
        }

        public CategoryData[] GetChildCategories(int categoryId)
        {
            return _categories.Where(c => c.ParentId == categoryId && c.Id != categoryId).ToArray();
        }

        public VideoData[] GetChildVideos(int categoryId)
        {
            return _videos.Where(v => v.ParentId == categoryId).ToArray();
        }

        public ChapterData[] GetVideoChapters(int videoId)
        {
            ChapterData[] chapters;
            return _videoChapters.TryGetValue(videoId, out chapters) ? chapters : new ChapterData[0];
        }

        public ChapterData[] GetAudioChapters(int audioId)
        {
            ChapterData[] chapters;
            return _audioChapters.TryGetValue(audioId, out chapters) ? chapters : new ChapterData[0];
        }

        /// <summary>
        /// The tracking code is the last part of the video's ElvaRia Online link (HomeURL).
        /// </summary>
        internal static string GetTrackingCode(string homeLink)
        {
            if (string.IsNullOrWhiteSpace(homeLink))
            {
                return null;
            }
            string path = homeLink.Split('?', '#')[0].TrimEnd('/');
            int slash = path.LastIndexOf('/');
            string code = slash >= 0 ? path.Substring(slash + 1) : path;
            return code.Length > 0 ? code : null;
        }

        private static ChapterData ReadChapter(IDataRecord r, string parentColumn)
        {
            return new ChapterData
            {
                Id = ToInt(r["ID"]),
                ParentId = ToInt(r[parentColumn]),
                Title = Convert.ToString(r["ChapterTitle"]),
                FileExtension = Convert.ToString(r["FileExtension"]),
                Checksum = Convert.ToString(r["Checksum"]),
                ApproximateSize = HasColumn(r, "FileSize") && !(r["FileSize"] is DBNull) ? Convert.ToInt64(r["FileSize"]) : 0
            };
        }

        private static bool HasColumn(IDataRecord r, string name)
        {
            for (int i = 0; i < r.FieldCount; i++)
            {
                if (string.Equals(r.GetName(i), name, StringComparison.OrdinalIgnoreCase)) return true;
            }
            return false;
        }

        private static int ToInt(object value)
        {
            return (value == null || value is DBNull) ? 0 : Convert.ToInt32(value);
        }

        private static List<T> Read<T>(OleDbConnection connection, string sql, Func<IDataRecord, T> create)
        {
            var items = new List<T>();
            using (var command = new OleDbCommand(sql, connection))
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    items.Add(create(reader));
                }
            }
            return items;
        }

        object IServiceProvider.GetService(Type serviceType)
        {
            return services.GetService(serviceType);
        }

        public void Dispose()
        {
            services.Dispose();
        }
    }
}
