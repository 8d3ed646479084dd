/*
 * Loads library data from a parameter, either blocking or asynchronously, and raises events as
 * each load process starts, completes or aborts.
 */
using System;
using ElvaRia.Library.Api.Client;
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.Interfaces
{
    interface ILibraryDataManager
    {
        event EventHandler<LibraryDataManagerEventArgs> ProcessStarted;
        event EventHandler<LibraryDataManagerEventArgs> ProcessCompleted;
        event EventHandler<LibraryDataManagerEventArgs> ProcessAborted;

        void LoadLibraryData(LibraryDataManagerParameter para);

        void LoadLibraryDataAsync(LibraryDataManagerParameter para);
    }
}
