using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.ModelControllers
{
    /// <summary>
    /// Creates the library models and keeps them by id, so a model can be looked up by its id.
    /// </summary>
    public abstract class LibraryModelController<TModel> : IDisposable, IServiceProvider
        where TModel : LibraryBaseData
    {
        private bool disposed;
        private readonly ServiceContainer services;
        private readonly Dictionary<int, TModel> _models = new Dictionary<int, TModel>();

        protected LibraryModelController(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
        }

        public void Dispose()
        {
            if (!disposed)
            {
                try { services.Dispose(); }
                catch { }
                disposed = true;
            }
        }

        object IServiceProvider.GetService(Type serviceType)
        {
            return (services != null) ? services.GetService(serviceType) : null;
        }

        protected TModel Register(TModel model)
        {
            lock (_models)
            {
                _models[model.Id] = model;
            }
            return model;
        }

        protected TModel Get(int id)
        {
            TModel model;
            lock (_models)
            {
                _models.TryGetValue(id, out model);
            }
            return model;
        }

        protected void Remove(int id)
        {
            lock (_models)
            {
                _models.Remove(id);
            }
        }
    }

    public class LibraryCategoryController : LibraryModelController<LibraryCategory>, IModelController
    {
        public class Parameter
        {
            public int Id { get; set; }
            public int ParentId { get; set; }
            public string Title { get; set; }
        }

        public LibraryCategoryController(IServiceProvider parentProvider) : base(parentProvider) { }

        public ModelBase CreateModel(object parameter)
        {
            var para = (Parameter)parameter;
            return Register(new LibraryCategory { Id = para.Id, ParentId = para.ParentId, Title = para.Title });
        }

        public ModelBase GetModel(object parameter)
        {
            return Get(((Parameter)parameter).Id);
        }

        public void RemoveModel(object parameter)
        {
            Remove(((Parameter)parameter).Id);
        }
    }

    public class LibraryVideoController : LibraryModelController<LibraryVideo>, IModelController
    {
        public class Parameter
        {
            public int Id { get; set; }
            public int ParentId { get; set; }
            public string Title { get; set; }
            public bool? Selected { get; set; }
            public string TrackingCode { get; set; }
            public bool IsVideoObject { get; set; }
        }

        public LibraryVideoController(IServiceProvider parentProvider) : base(parentProvider) { }

        public ModelBase CreateModel(object parameter)
        {
            var para = (Parameter)parameter;
            return Register(new LibraryVideo
            {
                Id = para.Id,
                ParentId = para.ParentId,
                Title = para.Title,
                Selected = para.Selected,
                TrackingCode = para.TrackingCode,
                IsVideoObject = para.IsVideoObject
            });
        }

        public ModelBase GetModel(object parameter)
        {
            return Get(((Parameter)parameter).Id);
        }

        public void RemoveModel(object parameter)
        {
            Remove(((Parameter)parameter).Id);
        }
    }

    public class LibraryChapterController : LibraryModelController<LibraryChapter>, IModelController
    {
        public class Parameter
        {
            public int Id { get; set; }
            public int ParentId { get; set; }
            public string Title { get; set; }
            public string Extension { get; set; }
            public long ApproximateSize { get; set; }
            public string ChapterChecksum { get; set; }
        }

        public LibraryChapterController(IServiceProvider parentProvider) : base(parentProvider) { }

        public ModelBase CreateModel(object parameter)
        {
            var para = (Parameter)parameter;
            return Register(new LibraryChapter
            {
                Id = para.Id,
                ParentId = para.ParentId,
                Title = para.Title,
                Extension = para.Extension,
                ApproximateSize = para.ApproximateSize,
                ChapterChecksum = para.ChapterChecksum
            });
        }

        public ModelBase GetModel(object parameter)
        {
            return Get(((Parameter)parameter).Id);
        }

        public void RemoveModel(object parameter)
        {
            Remove(((Parameter)parameter).Id);
        }
    }
}
