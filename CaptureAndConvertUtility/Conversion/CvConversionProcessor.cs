using System;
using System.IO;
using CaptureAndConvert;
using System.Threading;
using System.Security.Principal;
using System.Runtime.Serialization.Formatters.Binary;
using FenviNor;
using ElvaRia.Upload.Components.Util;
using ElvaRia.Upload.Components.IPC;
using ElvaRia.Upload.Components.Conversion;
using ElvaRia.Components.MediaEditor.VideoConversion;
using ElvaRia.Components.ProfileManager;

namespace CaptureAndConvertUtility.Conversion
{
	class CvConversionProcessor : CvProcessor
	{
		#region Constants

		private const long DEFAULT_CONVERSION_UPDATE_INTERVAL = 10000000L;

		#endregion

		#region Properities

		/// <summary>
		/// Stored as a full path resolved against the current directory at the time it is set; null
		/// becomes an empty string.
		/// </summary>
		public string                   SourceFilePath                  { get { return strSrcFilePath; } set { strSrcFilePath = (null == value) ? string.Empty : Path.GetFullPath(value); } }
		public string                   DestinationFilePath             { get { return strDesFilePath; } set { strDesFilePath = (null == value) ? string.Empty : Path.GetFullPath(value); } }
		public string                   ProfileFilePath                 { get { return strProfileFilePath; } set { strProfileFilePath = (null == value) ? string.Empty : Path.GetFullPath(value); } }
		/// <summary>
		/// An empty value makes SendMessageToPipe send nothing.
		/// </summary>
		public string                   NamedPipePath                   { get { return strNamedPipePath; } set { strNamedPipePath = (null == value) ? string.Empty : value.Trim(); } }
		public ConversionStrategy       UserConversionStrategy          { get; set; }
		public Profiles?                UserProfileValue                { get; set; }
		public int                      UserVideoBitrateKBPS            { get; set; }
		public MP4Profiles?             Mp4Profile                      { get; set; }
		public H264Encoder?             H264Encoder                     { get; set; }
		public int                      ProfileType                     { get; set; }
		/// <summary>
		/// Milliseconds given to the thread pool wait; -1 waits with no timeout.
		/// </summary>
		public int                      ConversionTimeout               { get; set; }

		#endregion

		#region Fields

		string strSrcFilePath, strDesFilePath,
			   strProfileFilePath, strNamedPipePath;
		
		// Lock and control object for asynchronous processing and multiple steps conversion.
		protected CvMediaConverter hdlConverter;
		// Old value of conversion progress for reporting process value with responding to user frequently.
		private double _oldConversionProgressValue;
		// Lock object for process value.
		private object _processValueLock;

		#endregion

		#region Constructor / Destructor

		public CvConversionProcessor() : base()
		{
			strSrcFilePath = string.Empty;
			strDesFilePath = string.Empty;
			strProfileFilePath = string.Empty;
			strNamedPipePath = string.Empty;
			
			hdlConverter = null;
			ProfileType = -1;			// CaptureAndConvert.ApplicationSource.Default will be not use
			UserConversionStrategy = ConversionStrategy.Adaptive;
			ConversionTimeout = CaptureAndConvertUtility.Properties.Settings.Default.ConversionTimeout;
			_processValueLock = new object();
		}

		~CvConversionProcessor()
		{
			Dispose(false);
		}

		#endregion

		#region Public Methods

		#region CvProcessor Members

		protected override void Dispose(bool disposing)
		{
			// Disposed guards the cleanup so a second call does nothing here, but the base class
			// is always called.
			if (false == Disposed)                      // Double dispose is not allowed
			{
				DisposeConverter();
				strSrcFilePath = null;
				strDesFilePath = null;
				strProfileFilePath = null;
			}
			base.Dispose(disposing);
		}

		public override void Start(object parameter)
		{
			try
			{
    			AnalyzeServiceAuthenticationInfo();
				// Start may run more than once. Any earlier converter is unhooked and disposed
				// before a new one is built.
				DisposeConverter();
				// Check source file path
				if (false == File.Exists(strSrcFilePath))
				{
					throw new FileNotFoundException(string.Format("Cannot find the source video file. File: {0}", strSrcFilePath));
				}
				// Any earlier output is removed before conversion, even if the job fails later.
				CvFileController.DeleteFileIfExists(strDesFilePath);
				// Check the accessible to the temporary directory
				string strTempPath = Path.Combine(Path.GetTempPath(), "ElvaRia\\Temp\\");
				CvFileController.CreateDirectoryIfNotExists(strTempPath);

				hdlConverter = new CvMediaConverter();
				hdlConverter.SourceFilePath = strSrcFilePath;
				hdlConverter.DestinationFilePath = strDesFilePath;
				// Get the graph profile settings from web service for new profile management.
				ConversionGraphSettings graphSettings = CvProfileManager.GetGraphSettings();
				// The default of -1 leaves the converter's own profile type. Any value of 0 or
				// more is cast to ApplicationSource without a range check.
				if (ProfileType >= 0)
				{
					hdlConverter.ProfileType = (ApplicationSource)ProfileType;
				}
				if (false == string.IsNullOrEmpty(strProfileFilePath))
				{
					// Check the profile file setting
					// If customized enable, the profile file path can be given as the full path of the file, or the full path of the profile directory.
					// Otherwise the service will ignore the customized profile option and set it to the same folder of the directory path.
					if (true == graphSettings.EnableCustomizedProfile)
					{
						hdlConverter.ProfileFilePath = strProfileFilePath;
					}
					else
					{
						// Without customized profiles only the folder is passed, so a path like
						// C:\p\a.prf becomes C:\p.
						hdlConverter.ProfileFilePath = Path.GetDirectoryName(strProfileFilePath);
					}
				}
				// These settings are only for adoption conversion currently
				hdlConverter.UserConversionStrategy = UserConversionStrategy;
				hdlConverter.UserProfileValue = UserProfileValue;
				hdlConverter.UserVideoBitrateKBPS = UserVideoBitrateKBPS;
				hdlConverter.Mp4Profile = Mp4Profile;
				hdlConverter.H264Encoder = H264Encoder;
				
				// Register for monitoring the conversion
				hdlConverter.ProcedureAborted += new EventHandler(hdlConverter_ProcedureAborted);
				hdlConverter.ProcedureFinished += new EventHandler(hdlConverter_ProcedureFinished);

				// Prepare for conversion
				hdlConverter.RegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject(hdlConverter.SignalHandle,
																						   new WaitOrTimerCallback(hdlConverter_WaitOrTimerCallback),
																						   hdlConverter,
																						   ConversionTimeout,
																						   false);
				
				// Reset before starting so a value left from an earlier run cannot hold back the
				// first report. A progress that stays at exactly 0 is never sent.
				_oldConversionProgressValue = 0;

				// The thread pool wait registered above repeats rather than firing once. Each
				// signal of SignalHandle runs the callback with timeout false to report progress,
				// and a gap of ConversionTimeout milliseconds with no signal runs it with timeout
				// true.
				hdlConverter.Start(null);
				// Start returns only after the converter finishes, is stopped after a timeout, or
				// aborts.
				hdlConverter.WaitForFinish();
			}
			catch (ThreadAbortException exc)
			{
				// Usually we can't cancel a process quickly. Once a video has began converting, we need to convert it to far end.
				throw exc;
			}
			catch (Exception exc)
			{
				// Every failure except a thread abort is logged, sent to the pipe and swallowed,
				// including a missing source file, so the caller of Start sees no exception.
				CvLogger.RecordMessage(exc, null, "{8AD0F57B-E3DB-47eb-BC68-E1844CEF2943}");
				CvConversionMessage msgFailure = new CvConversionMessage();
				msgFailure.LogFilePath = CvLogger.Logger.LogFilePath;
				msgFailure.Tag = exc;
				SendMessageToPipe(msgFailure);
			}
		}

		public override void Stop()
		{
			if (null != hdlConverter)
			{
				hdlConverter.Stop();
				hdlConverter.WaitForFinish();
			}
		}

		public override void Abort()
		{
			if (null != hdlConverter)
			{
				hdlConverter.Stop();
			}
		}

		public override void WaitForFinish()
		{
			if (null != hdlConverter)
			{
				hdlConverter.WaitForFinish();
			}
		}

		#endregion

		#endregion
		
		#region Private Methods

		/// <summary>
		/// Dispose the converter is used.
		/// </summary>
		private void DisposeConverter()
		{
			try
			{
				if (null != hdlConverter)
				{
					// Removing a new delegate instance works because delegates compare equal by
					// target and method.
					hdlConverter.ProcedureAborted -= new EventHandler(hdlConverter_ProcedureAborted);
					hdlConverter.ProcedureFinished -= new EventHandler(hdlConverter_ProcedureFinished);
					hdlConverter.Dispose();
				}
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{A1E8028C-E332-4c70-B4E8-695DD697A894}");
			}
			finally
			{
				// Cleared even when Dispose throws, so a later call never touches a disposed
				// converter.
				hdlConverter = null;
			}
		}

		/// <summary>
		/// Only writes the current Windows identity to the log. Failures are logged so they never
		/// stop the conversion.
		/// </summary>
		private void AnalyzeServiceAuthenticationInfo()
		{
			WindowsIdentity currentIdentity = null;
			try
			{
				// Alert the authentication information of current running thread.
				currentIdentity = WindowsIdentity.GetCurrent();
				CvLogger.RecordMessage(null,
									   string.Format("Current identity info:\r\nAuthentication Type: {0}\r\nAnonymous: {1}\r\nAuthenticated: {2}\r\nGuest: {3}\r\nSystem: {4}\r\nName: {5}\r\nToken: {6}",
													 currentIdentity.AuthenticationType,
													 currentIdentity.IsAnonymous,
													 currentIdentity.IsAuthenticated,
													 currentIdentity.IsGuest,
													 currentIdentity.IsSystem,
													 currentIdentity.Name,
													 currentIdentity.Token),
									   "{778B530F-6DA2-42fd-85E6-51EECAD6CA56}");
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{AC6DF2DA-1330-494e-859B-94C429574003}");
			}
		}

		private void hdlConverter_ProcedureAborted(object sender, EventArgs e)
		{
			CvEventArgs evtErrorEvent = null;
			CvConversionMessage msgMessageToSend = null;
			
			try
			{
				// Log error and send error info to central server
				CvLogger.RecordMessage(null, string.Format("Conversion was aborted. File: {0}", strSrcFilePath), "{A29C5206-1185-472c-AEB1-4993E14178AF}");
				// Other event types are only logged and nothing goes to the pipe.
				if ((null == e) || (false == (e is CvEventArgs)))
				{
					return;
				}
				evtErrorEvent = (CvEventArgs)e;
				msgMessageToSend = new CvConversionMessage();
				msgMessageToSend.LogFilePath = CvLogger.Logger.LogFilePath;
				if (null == evtErrorEvent.Exception)
				{
					// The pipe message always carries an exception, so a bare error message is
					// wrapped in one.
					msgMessageToSend.Tag = new Exception(evtErrorEvent.Message);
				}
				else if (null != evtErrorEvent.Exception)
				{
					msgMessageToSend.Tag = evtErrorEvent.Exception;
				}
				if ((null != msgMessageToSend) &&
					(null != msgMessageToSend.Tag))
				{
					SendMessageToPipe(msgMessageToSend);
				}
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{056B3E1A-16C9-4728-8772-4D37C57C69C9}");
			}
		}

		private void hdlConverter_ProcedureFinished(object sender, EventArgs e)
		{
			// log finish message
			CvLogger.RecordMessage(null, string.Format("Conversion finished. File: {0}", strDesFilePath), "{A365B013-C562-40b5-B85A-800F1F303A8C}");
		}

		private void hdlConverter_WaitOrTimerCallback(object state, bool timeout)
		{
			CvConversionTimeoutException exceptionTimeout = null;
			CvConversionMessage           msgReport       = null;
			double                        currentQuotient = 0.0d;
			bool                          needReport      = false;
		
			try
			{
				// The converter can be disposed and cleared while a callback is still pending.
				if (null == hdlConverter)
				{
					return;
				}
				// Check this conversion is success or timeout
				if (true == timeout)
				{
					exceptionTimeout = null;
					try
					{
						// 1) Stop working
						hdlConverter.Stop();
						// 2) Close all signal handle
						hdlConverter.CloseHandles();		// So we don't need to unregister this procedure
						// 3) Register error message.
						// Report time out
						exceptionTimeout = new CvConversionTimeoutException();
						// A timeout message carries only the exception, with no progress or
						// status.
						msgReport = new CvConversionMessage();
						msgReport.Tag = exceptionTimeout;
					}
					catch (ThreadAbortException exc)
					{
						throw exc;
					}
					catch (Exception exc)
					{
						// Report exception
						CvLogger.RecordMessage(exc, null, "{91AB168E-C17C-4509-9CD7-0C117BBC870C}");
					}
				}
				else
				{
					needReport = false;
					try
					{
						// Report current progress
						// Because internet update is much slower than conversion. So it should be asynchrously to speed up the convsersion procedure.
						currentQuotient = hdlConverter.Progress;
						// Thread pool callbacks can overlap, so the compare and the update happen
						// under one lock. Only one callback reports a given progress value.
						lock (_processValueLock)							// We need this lock block for checking the value of progress. Then we need update it immediately.
						{
							if (currentQuotient != _oldConversionProgressValue)
							{
								_oldConversionProgressValue = currentQuotient;
								needReport = true;
							}
						}

						if (needReport)
						{
							msgReport = new CvConversionMessage();
							// Progress is read again here, so the value sent can be newer than the
							// one compared above.
							msgReport.Progress = hdlConverter.Progress;
							if (hdlConverter.IsPreProcessCompleted)
							{
								msgReport.Status = ConversionStaus.Converting;
							}
							else
							{
								msgReport.Status = ConversionStaus.PreProcessing;
							}
						}
					}
					catch (ThreadAbortException exc)
					{
						throw exc;
					}
					catch (Exception exc)
					{
						// Report exception
						CvLogger.RecordMessage(exc, null, "{001351F2-670C-44d6-BBCB-02BACA611704}");
					}
				}
				if (null != msgReport)
				{
					// Get the connection from central server and send message
					SendMessageToPipe(msgReport);
				}
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{0592743F-1038-4606-91D9-20FA3E38671F}");
			}
		}

		/// <summary>
		/// Send message to the central server through the named pipe.
		/// </summary>
		/// <param name="msg">Message to send.</param>
		private void SendMessageToPipe(CvConversionMessage msg)
		{
			MemoryStream   sMessage = null;
			NamedPipeClient npcPipe = null;

			try
			{
				// 1) Serialize the message to be sent
				if (strNamedPipePath.Length > 0)                        // There is a pipe to connect
				{
					sMessage = SerializeDataToStream(msg);
					if (null != sMessage)
					{
						// 2) Send message
						npcPipe = new NamedPipeClient(strNamedPipePath);
						// Serialize leaves the position at the end of the stream, so the write
						// starts from offset 0 of the beginning.
						npcPipe.BeginWrite(sMessage, 0, SeekOrigin.Begin);
						// The pipe and stream are released in finally only after this wait
						// returns.
						npcPipe.EndWrite();				// Wait for finishing
					}
				}
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{20DBB638-570B-4f4c-BD04-E4AD7787D63D}");
			}
			finally
			{
				if (null != npcPipe)
				{
					npcPipe.Dispose();
				}
				if (null != sMessage)
				{
					sMessage.Close();
				}
			}
		}

		/// <summary>
		/// Serialize the given data to a stream.
		/// </summary>
		/// <param name="obj">Message to serialize.</param>
		/// <returns>The stream constructed by the serializer.</returns>
		private MemoryStream SerializeDataToStream(object obj)
		{
			bool               result      = false;
			BinaryFormatter    bfCommBin   = null;
			MemoryStream       msMessage   = null;

			try
			{
				// 1) Serialize message
				bfCommBin = new BinaryFormatter();
				msMessage = new MemoryStream();
				bfCommBin.Serialize(msMessage, obj);
				result = true;
				return msMessage;
			}
			catch (ThreadAbortException exc)
			{
				throw exc;
			}
			catch (Exception exc)
			{
				CvLogger.RecordMessage(exc, null, "{39B94E26-9769-4e70-AA66-99FAEC25DAF1}");
				return null;
			}
			finally
			{
				// 2) Release all resources
				if (false == result)
				{
					if (null != msMessage)
					{
						msMessage.Close();
					}
				}
			}
		}

		#endregion
	}
}
