/*
 * Transfers files over FTP. Each Begin method passes a worker delegate, doneCallback and
 * progressCallback to FtpCommand.BeginExecute; the worker receives a progress reporter and returns
 * an FtpResult. Both transfers open a data connection through the control connection and move data
 * in 1024-byte chunks using a buffer shared by the instance. They check OperationControl.Cancel
 * before every chunk and read the server's final reply only after the data connection is closed.
 */
using System;
using System.IO;
namespace Evvelio.Net.Storage.Ftp.API {
	internal class Content {
		private System.Windows.Forms.Control control = null;
		byte[] buffer = new byte[1024];
		public Content(System.Windows.Forms.Control control) {
			this.control = control;
		}

		/// <summary>
		/// The local file is created, or truncated if it exists, under localDir using the entry's
		/// cleaned name. RETR is sent with the entry's full path.
		/// </summary>
		public void BeginDownload(Connection connection, string localDir, Entry entry, Action<FtpResult ,Object> doneCallback, Action<long> progressCallback, OperationControl oc) {
			FtpCommand.BeginExecute(control, null, delegate(Action<long> prog) {

				FtpResult result;
				DataConnection dataConnection;
				// Set to false only when oc.Cancel is seen.
				bool notCanceled = true;
				result = connection.OpenDataConnection(out dataConnection);
				if (!result.Succeeded())
					return result;
				string localFile = Path.Combine(localDir, Tools.StringTools.CleanFileName(entry.ToString()));
				FtpResponse response;
				try {
					using (FileStream fs = new FileStream(localFile, FileMode.Create)) {
						response = connection.SendCommand("RETR " + entry.Path);
						// 150 and 125 are FTP preliminary replies saying the transfer is starting;
						// any other reply fails the download before any data is read.
						if (response.Id != 150 && response.Id != 125)
							result = FtpResult.Error("bad RETR response", response);
						if (result.Succeeded()) {
							long bytesReceived = 0;
							int n = 0;
							int lastNoop = Environment.TickCount;
							do {
								// fire notification
								prog(bytesReceived);
								if (oc.Cancel) {// check for operation canceled
									notCanceled = false;
									break;
								}
								n = dataConnection.Read(buffer, 0, buffer.Length);
								if (n == -1) { //time out
									result = FtpResult.Error("time out", response);
									break;
								} else if (n == 0) {// download completed
									break;
								}
								fs.Write(buffer, 0, n);
								bytesReceived += n;
								int now = Environment.TickCount;
								// During long transfers a NOOP goes out on the control connection
								// every 30,000 ms. The int subtraction of TickCount values still
								// gives the right interval when the tick counter wraps.
								if (now - lastNoop >= 30000) {
									lastNoop = now;
									response = connection.SendCommand("NOOP", 2000000);
								}
								System.Threading.Thread.Sleep(3);
							} while (n > 0);
						}
						fs.Close();
					}
				} catch (IOException e) {
					result = FtpResult.Error("Error downloading: " + e.Message);
				} catch (Exception e) {
					result = FtpResult.Error("Error downloading: " + e.Message);
				}
				// Once the data connection is closed, the control connection's final reply is
				// read.
				dataConnection.Close();
				FtpResponse _response = connection.ReadResponse();
				// A cancel overrides any server reply; a reply that is not a completion is an error
				// only when the user did not cancel.
				if (_response == null)
					result = FtpResult.Error("Error downloading ");
				else
					if (!notCanceled)
						result = FtpResult.CanceledByUser("Download Canceled by user");
				else if(!FtpResponse.IsCompletedOK(_response))
					result = FtpResult.Error("Error Downloading", _response); 
				return result;
			}, doneCallback, progressCallback);
		}
		#region upload
		/// <summary>
		/// The local file is opened with FileShare.None for the whole transfer. STOR sends only the
		/// file name, so the file lands in the server's current directory.
		/// </summary>
		public void BeginUpload(Connection connection, string localFilePath, Action<FtpResult, Object> doneCallback, Action<long> progressCallback, OperationControl oc) {
			FtpCommand.BeginExecute(control, null, delegate(Action<long> prog) {
				FtpResult result;
				bool notCanceled = true;
				try {
					using (FileStream fs = new FileStream(localFilePath, FileMode.Open, FileAccess.Read, FileShare.None)) {
						DataConnection dataConnection;
						result = connection.OpenDataConnection(out dataConnection);
						if (result.Succeeded()) {
							FtpResponse response = connection.SendCommand("STOR " + Path.GetFileName(localFilePath));
							if (response.Id == 150 || response.Id == 125) {
								try {
									notCanceled = SendFile(fs, dataConnection, connection, prog, oc);
								} catch (Exception e) {
									result = FtpResult.Error("Error uploading: " + e.Message);
								}
								
							} else
								result = FtpResult.Error("Error uploading", response);
							// In stream mode, closing the data connection marks the end of the
							// file. The completion reply that ReadResponse reads comes after that.
							dataConnection.Close();
							FtpResponse _response = connection.ReadResponse();
							// Any error set above is kept; otherwise the server's final reply
							// decides the result.
							if (result.Succeeded())
								result = FtpResponse.IsCompletedOK(_response) ? FtpResult.OK : FtpResult.Error("Error Uploading: ", _response);
						}
						fs.Close();
						// A user cancel replaces whatever result the transfer produced.
						if(!notCanceled)
							result = FtpResult.CanceledByUser("Uploading canceled by user");
					}
				} catch (IOException e) { 
					result = FtpResult.Error("Error uploading file: " + e.Message); 
				}
				return result;
			},doneCallback, progressCallback);
		}
		/// <summary>
		/// Progress is reported before each read, so the final total is also reported. For example,
		/// a 2500-byte file gives progress calls of 0, 1024, 2048 and 2500, then a zero-byte read
		/// ends the loop. It returns false only when a cancel was seen.
		/// </summary>
		bool SendFile(System.IO.FileStream fs, DataConnection dataConnection, Connection connection ,Action<long> prog, OperationControl oc) {
			long bytesSent = 0;
			int n = 0;
			bool notCanceled = true;
			int lastNoop = Environment.TickCount;
			do {
				prog(bytesSent);
				if (oc.Cancel) {
					notCanceled = false;
					break;
				}
				n = fs.Read(buffer, 0, buffer.Length);
				if (n == 0)
					break;
				dataConnection.Write(buffer, 0, n);
				bytesSent += n;
				int now = Environment.TickCount;
				if (now - lastNoop >= 30000) {
					lastNoop = now;
					connection.SendCommand("NOOP");
				}
				System.Threading.Thread.Sleep(3);
				

			} while (n > 0);
			return notCanceled;
		}
		#endregion
	}
}
