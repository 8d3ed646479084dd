using System;
using System.ComponentModel.Design;
using System.Linq;
using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.DataAccess;
using ElvaRia.LocalCache.Manager.DataAccess.Models;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.Upload.Components;
using Xunit;

// ElvaRiaLocalCacheManager's view models hold WPF types (Visibility), which Mono cannot load: these tests drive the
// model side of its jobs (library tree load, selection, checkable rules) as BasicServiceProvider wires it.
public class LocalCacheManagerTests
{
    private class LibraryDbReader : ICvdbDataReader
    {
        public bool Fail;
        public CategoryData[] GetChildCategories(int categoryId)
        {
            if (Fail) throw new InvalidOperationException("db gone");
            return categoryId == 0 ? new[] { new CategoryData { Id = 5, ParentId = 0, Title = "Safety" } } : new CategoryData[0];
        }
        public VideoData[] GetChildVideos(int categoryId)
        {
            return categoryId == 5
                ? new[] { new VideoData { Id = 7, ParentId = 5, Title = "Ladders", ObjectType = 1, TrackingCode = "TC7" },
                          new VideoData { Id = 8, ParentId = 5, Title = "Local only", ObjectType = 2 } }
                : new VideoData[0];
        }
        public ChapterData[] GetVideoChapters(int videoId) { return new[] { new ChapterData { Id = 70, Checksum = "AB", FileExtension = ".mp4" } }; }
        public ChapterData[] GetAudioChapters(int audioId) { return new ChapterData[0]; }
    }

    private static ServiceContainer CreateServices(LibraryDbReader reader)
    {
        var services = new ServiceContainer();
        services.AddService(typeof(ICvdbDataReader), reader);
        services.AddService(typeof(LibraryCategoryController), new LibraryCategoryController(services));
        services.AddService(typeof(LibraryVideoController), new LibraryVideoController(services));
        services.AddService(typeof(LibraryChapterController), new LibraryChapterController(services));
        return services;
    }

    private static LibraryCategory Load(ServiceContainer services, out LibraryDataManagerEventArgs aborted)
    {
        var root = (LibraryCategory)services.GetService<LibraryCategoryController>().CreateModel(new LibraryCategoryController.Parameter { Id = 0, ParentId = -1 });
        ILibraryDataManager manager = new LibraryDataManager(services);
        LibraryDataManagerEventArgs abortedArgs = null;
        manager.ProcessAborted += (s, e) => abortedArgs = e;
        manager.LoadLibraryData(new LibraryDataManagerParameter { RootLibraryCategoryModel = root });
        aborted = abortedArgs;
        return root;
    }

    [Fact]
    public void LibraryTreeLoadsCategoriesVideosAndChaptersAndSelectionReachesDownload()
    {
        var services = CreateServices(new LibraryDbReader());
        LibraryDataManagerEventArgs aborted;
        var root = Load(services, out aborted);

        Assert.Null(aborted);
        var category = Assert.Single(root.LibraryCategories);
        Assert.Equal(new[] { 7, 8 }, category.LibraryVideos.Select(v => v.Id));
        var video = category.LibraryVideos[0];
        Assert.True(video.IsVideoObject);
        Assert.Equal("AB", Assert.Single(video.LibraryChapters).ChapterChecksum);
        Assert.Same(category, services.GetService<LibraryCategoryController>().GetModel(new LibraryCategoryController.Parameter { Id = 5 }));

        video.Selected = true;
        Assert.Equal(new[] { video }, root.GetSelectedVideos());
    }

    [Fact]
    public void ReaderFailureEndsLoadInProcessAborted()
    {
        LibraryDataManagerEventArgs aborted;
        Load(CreateServices(new LibraryDbReader { Fail = true }), out aborted);

        Assert.Equal("db gone", aborted.Exception.Message);
    }

    [Fact]
    public void OnlyOnlineVideosNotYetDownloadedAreCheckable()
    {
        var services = CreateServices(new LibraryDbReader());
        LibraryDataManagerEventArgs aborted;
        var category = Load(services, out aborted).LibraryCategories[0];
        ILibraryTreeNodeDisplayController display = new LibraryTreeNodeDisplayController(services);

        Assert.True(display.IsCheckable(category) == true);
        Assert.False(display.IsEnabled(category.LibraryVideos[1]));
        Assert.True(display.IsCheckable(category.LibraryVideos[1]) == false);
        category.LibraryVideos[0].Downloaded = true;
        Assert.True(display.IsCheckable(category) == false);
    }
}
