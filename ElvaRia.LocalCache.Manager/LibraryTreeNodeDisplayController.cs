/*
 * Decides, for each library tree item, whether its node is checkable, enabled, visible and showing
 * details, answering the ILibraryTreeNodeDisplayController queries by checking the model's type. A
 * category is checkable when any video beneath it, at any depth, is eligible; a video is eligible
 * when it syncs online, has a tracking code and is not yet downloaded. Categories are always
 * enabled and visible, videos are visible but enabled only when they sync online, and chapters are
 * never visible.
 */
using System;
using System.ComponentModel.Design;
using System.Runtime.CompilerServices;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager
{
    namespace ViewModelControllers
    {
        /// <summary>
        /// Exposes its own ServiceContainer, which falls back to the parent provider, and disposes
        /// it at most once with any exception swallowed.
        /// </summary>
        internal class LibraryTreeNodeDisplayController : IDisposable, IServiceProvider, ILibraryTreeNodeDisplayController
        {
            private bool disposed;
            private ServiceContainer services;
            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            protected virtual void Dispose(bool disposing)
            {
                if (!disposed)
                {
                    try
                    {
                        services.Dispose();
                    }
                    catch
                    {
                    }

                    disposed = true;
                }
            }


            object IServiceProvider.GetService(Type serviceType)
            {
                if (services != null)
                {
                    return services.GetService(serviceType);
                }

                return null;
            }

            private Models.LibraryVideo lastAccessedLibraryRecordModel;

            /// <summary>
            /// Details are never shown, whatever the model.
            /// </summary>
            bool ILibraryTreeNodeDisplayController.AreDetailsVisible(LibraryBaseData model)
            {
                return false;
            }

            bool? ILibraryTreeNodeDisplayController.IsCheckable(LibraryBaseData model)
            {
                return IsLibraryDataCheckable(model);
            }

            bool ILibraryTreeNodeDisplayController.IsEnabled(LibraryBaseData model)
            {
                return IsLibraryDataEnabled(model);
            }

            bool ILibraryTreeNodeDisplayController.IsVisible(LibraryBaseData model)
            {
                return IsLibraryDataVisible(model);
            }

            public LibraryTreeNodeDisplayController(IServiceProvider parentProvider)
            {
                services = new ServiceContainer(parentProvider);
            }

            ~LibraryTreeNodeDisplayController()
            {
                Dispose(false);
            }

            /// <summary>
            /// Searches subcategories first, recursing into each, then the direct videos, and stops
            /// at the first true. Example: a category whose only subcategory holds one downloaded
            /// video gets false from that subcategory and then checks its own videos, where one
            /// online, tracked, undownloaded video makes it true. A category with no subcategories
            /// and no videos leaves the value null, which becomes false, so the result is never
            /// null.
            /// </summary>
            private bool? IsLibraryCategoryCheckable(Models.LibraryCategory model)
            {
                bool? checkable = null;
                foreach (Models.LibraryCategory lcModel in model.LibraryCategories)
                {
                    checkable = IsLibraryCategoryCheckable(lcModel);
                    if ((checkable.HasValue && checkable.Value))
                    {
                        break; //found, exit early
                    }
                }

                if ((!checkable.HasValue || !checkable.Value))
                {
                    foreach (Models.LibraryVideo lvModel in model.LibraryVideos)
                    {
                        checkable = IsLibraryVideoCheckable(lvModel);
                        if (checkable.HasValue && checkable.Value)
                        {
                            break; //found, exit early
                        }
                    }
                }

                if (!checkable.HasValue)
                {
                    checkable = false;
                }

                return checkable;
            }

            private bool? IsLibraryVideoCheckable(Models.LibraryVideo model)
            {
                bool? checkable = null;
                // All three conditions must hold; a null or empty tracking code on its own makes
                // the video ineligible.
                if (model.SyncOnline && !(string.IsNullOrEmpty(model.TrackingCode)) && !(model.Downloaded))
                {
                    checkable = true;
                }
                else
                {
                    checkable = false;
                }

                return checkable;
            }

            /// <summary>
            /// Any model that is not a category is cast to LibraryVideo, so only categories and
            /// videos are expected here.
            /// </summary>
            private bool? IsLibraryDataCheckable(LibraryBaseData model)
            {
                bool? checkable = null;
                if (model is Models.LibraryCategory)
                {
                    checkable = IsLibraryCategoryCheckable((Models.LibraryCategory) model);
                }
                else
                {
                    checkable = IsLibraryVideoCheckable((Models.LibraryVideo) model);
                }

                return checkable;
            }

            /// <summary>
            /// Categories are always enabled; a video is enabled only when it syncs online, whether
            /// or not it is already downloaded.
            /// </summary>
            private bool IsLibraryDataEnabled(LibraryBaseData model)
            {
                if (model is Models.LibraryCategory)
                {
                    return true;
                }

                return ((Models.LibraryVideo) model).SyncOnline;
            }

            /// <summary>
            /// Chapters are hidden; any type other than a category, video or chapter throws
            /// NotSupportedException naming that type.
            /// </summary>
            private bool IsLibraryDataVisible(LibraryBaseData model)
            {
                bool visible = false;

                if (model is Models.LibraryCategory)
                {
                    visible = true;
                }
                else if (model is Models.LibraryVideo)
                {
                    visible = true;
                }
                else if (model is Models.LibraryChapter)
                {
                    visible = false;
                }
                else
                {
                    throw new System.NotSupportedException("LibraryBaseData type was not supported. " + model.GetType().Name);
                }

                return visible;
            }
        }
    }
}
