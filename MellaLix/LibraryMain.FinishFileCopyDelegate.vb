' Adds a parameterless delegate type to the library form, which is also a tree view and a service
' provider, so a routine matching that signature can be held or passed as a value.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.ServiceProcess
Imports ElvaRia.CvControls
Imports ElvaRia.CvIO
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Options
Imports SelvoRaUtility
Imports FenviNor
Imports System.Web.Services.Protocols
Imports TreeViewMS
Imports ElvaRia.Publisher.LiteDataStore.Models
Imports ElvaRia.Library.DownloadService.Common.Types
Imports ElvaRia.Library.Data
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.Data.Model
Imports ElvaRia.Library.DownloadService.Common
Imports ElvaRia.Library.Api.DataContracts
Imports ElvaRia.Library.DownloadService.UiLogic
Imports ElvaRia.Library.DownloadService.Ui
Imports ElvaRia.Library.Components

Partial Public Class LibraryMain
    Inherits Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements IServiceProvider

    ''' <summary>
    ''' Matches any Sub with no parameters and no return value, so such a method can be wrapped in
    ''' it and passed to the form's Invoke or BeginInvoke.
    ''' </summary>
    Delegate Sub FinishFileCopyDelegate()

End Class
