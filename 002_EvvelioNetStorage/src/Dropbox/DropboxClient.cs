/*
 * Implements a storage provider for Dropbox. Connect builds the Fileops, Metadata and Content
 * request helpers from the credentials and loads the root listing. Each operation builds an
 * HttpWebRequest through one of those helpers and sends it through the shared DropboxRequest. The
 * callback sets State back to Connected and then either reports a mapped error through FireError
 * or updates the cached Entry tree and fires completion. The tree is held in root and
 * CurrentFolder and is shared by all operations, so Connect has to succeed before any method that
 * builds a request.
 */
using System;
using System.Net;
using Evvelio.Net.Storage.Tools;
using System.Collections;
using Evvelio.Net.Storage.Dropbox.API;
using System.IO;
using System.Runtime.InteropServices;
using System.Globalization;
namespace Evvelio.Net.Storage.Dropbox {
	internal class DropboxClient : StorageProvider {
		/// <summary>
		/// Upload size limit in bytes: 150 × 1024 × 1024 = 157,286,400. UploadFile rejects a file
		/// of this size or larger before any request is sent.
		/// </summary>
		private const int MAXIMUM_UPLOAD_LENGTH = 150 * 1024 * 1024; //150MB
		// API Classes
		private API.Fileops fileops;
		private API.Metadata metadata;
		private API.Content content;
		// Ref to Culture Info
		System.Globalization.CultureInfo culture = null;
		// helper objects
		private DropboxRequest request;

		/// <summary>
		/// Delegate to the native debug print routine
		/// </summary>
		/// <param name="str">The string to print to the debug socket.</param>
		[DllImport("coredll.dll")]
		static internal extern void NKDbgPrintfW(string str);

		/// <summary>
		/// Only the request helper is created here; the three API helpers remain null until Connect
		/// supplies credentials.
		/// </summary>
		public DropboxClient() {
			request = new DropboxRequest(control);
			// init classes to null so we can create a synch request when 
			// we attempt to login
			this.fileops = null;
			this.metadata = null;
			this.content = null;
		}

		#region connect/disconnect
		/// <summary>
		/// base.Connect runs before the credentials type is checked, so a wrong type throws
		/// ArgumentException after the base class has already seen the call. The culture's Name is
		/// passed to every helper, and the outcome is reported later through the request callback.
		/// </summary>
		public override void Connect(IStorageProviderCredentials credentials) {
			base.Connect(credentials);
			// store the dropbox specific info onto member vars
			DropboxCredentials dropboxCredentials = credentials as DropboxCredentials;
			if(dropboxCredentials == null)
				throw new ArgumentException("Bad credentials type. Expected DropboxCredentials");
			this.culture = dropboxCredentials.Culture;
			// create the API helpers 
			fileops = new API.Fileops(dropboxCredentials.Token, dropboxCredentials.AppKey, dropboxCredentials.AppSecret, culture.Name, false);
			metadata = new API.Metadata(dropboxCredentials.Token, dropboxCredentials.AppKey, dropboxCredentials.AppSecret, this.culture.Name, false);
			content = new API.Content(dropboxCredentials.Token, dropboxCredentials.AppKey, dropboxCredentials.AppSecret, this.culture.Name, false);

			// get the initial listing for the root directory
			HttpWebRequest httpRequest = metadata.GetAllDataRequestFrom("");
			// An empty path asks for the root listing. On success a new root entry, flagged as
			// root and named "dropbox", replaces any previous tree and becomes CurrentFolder.
			this.request.PostAsync(Operation.Connect, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				// The state goes to Connected before the result is checked; a failed request
				// returns it to Idle.
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					this.State = StorageProviderState.Idle;
					FireError(op, result, meta);
					return;
				}
				// create the root
				root = new DropboxEntry(meta as Hashtable, culture, true, "dropbox");

				CurrentFolder = root;
				FireOperationComplete(Operation.Connect, CurrentFolder);
			});
		}

		/// <summary>
		/// No request is sent; the provider just returns to Idle after the base class handles the
		/// disconnect.
		/// </summary>
		public override void Disconnect() {
			base.Disconnect();
			State = StorageProviderState.Idle;
		}
		#endregion

		#region navigation
		/// <summary>
		/// The request is built from CurrentFolder.Path before the branch, so both callbacks
		/// refresh the folder that was current when Refresh was called.
		/// </summary>
		public override void Refresh() {
			base.Refresh();
			// re-get the current folder listing
			HttpWebRequest httpRequest = metadata.GetAllDataRequestFrom(this.CurrentFolder.Path);
			this.State = StorageProviderState.OperationPending;
			// A null path marks the root, which is rebuilt whole instead of having its children
			// replaced.
			if(CurrentFolder.Path == null) { // It is root
				this.request.PostAsync(Operation.RefreshFolder, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
					this.State = StorageProviderState.Connected;
					if(!result.Succeeded()) {
						FireError(op, result, meta);
						return;
					}
					root = new DropboxEntry(meta as Hashtable, culture, true, "dropbox");

					CurrentFolder= root;
					FireOperationComplete(Operation.RefreshFolder, CurrentFolder);
				});
			} else {
				this.request.PostAsync(Operation.RefreshFolder, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
					this.State = StorageProviderState.Connected;
					if(!result.Succeeded()) {
						FireError(op, result, meta);
						return;
					}

					// a listing has no path of its own, so the current folder keeps its entry and
					// takes the listed children
					if(!CurrentFolder.IsRoot) {
						CurrentFolder.RemoveAll();
						CurrentFolder.SetContents(new DropboxEntry(meta as Hashtable, culture).Children);
					} else {
						root = new DropboxEntry(meta as Hashtable, culture, true);
						CurrentFolder = root;
					}
					FireOperationComplete(Operation.RefreshFolder, CurrentFolder);
				});
			}
		}

		/// <summary>
		/// Moves only within the cached tree; no request is sent and no listing is reloaded.
		/// </summary>
		public override void JumpToRoot() {
			CheckConnection();
			CurrentFolder = root;
			BeginFireOperationComplete(Operation.ChangeFolder, CurrentFolder);
		}

		/// <summary>
		/// Throws at the root before checking the connection; otherwise it steps to the cached
		/// parent entry without a request.
		/// </summary>
		public override void JumpToParent() {
			if(CurrentFolder.IsRoot)
				throw new System.InvalidOperationException("The current folder is the root.");
			CheckConnection();
			CurrentFolder = CurrentFolder.Parent;
			BeginFireOperationComplete(Operation.ChangeFolder, CurrentFolder);
		}

		/// <summary>
		/// A folder that is already loaded is reused from the cache. Otherwise its listing is
		/// fetched and State stays OperationPending until the callback runs.
		/// </summary>
		public override void ChangeFolder(Entry entry) {
			base.ChangeFolder(entry);
			if(entry.Loaded) { // no need to get meta data, we have it cached
				CurrentFolder = entry;
				BeginFireOperationComplete(Operation.ChangeFolder, CurrentFolder);
				return;
			}
			HttpWebRequest httpRequest = metadata.GetAllDataRequestFrom(entry.Path);
			this.State = StorageProviderState.OperationPending;
			// The request is posted as RefreshFolder rather than ChangeFolder, so FireError maps
			// its failures through metadata error codes and completion is reported as
			// RefreshFolder.
			this.request.PostAsync(Operation.RefreshFolder, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
						FireError(op , result, meta);
						return;
				}
				// create a dropbox entry from the meta data - we can just replace the current folder
				DropboxEntry folder = new DropboxEntry(meta as Hashtable, culture);
				// The children are loaded into the existing entry instead of replacing it, so its
				// parent link and its place in the tree stay intact.
				entry.SetContents(folder.Children);
				CurrentFolder = entry;
				FireOperationComplete(Operation.RefreshFolder, CurrentFolder);
			});
		}
		#endregion

		#region folder handling
		/// <summary>
		/// The path joins the current folder path and the new name, for example "/docs" and "a"
		/// give "/docs/a". At the root, where Path is null, String.Format substitutes an empty
		/// string, giving "/a".
		/// </summary>
		public override void CreateFolder(string folderName) {
			base.CreateFolder(folderName);
			string folderPath = String.Format("{0}/{1}", CurrentFolder.Path, folderName);
			HttpWebRequest httpRequest = fileops.GetCreateFolderRequest(folderPath);
			this.State = StorageProviderState.OperationPending;
			this.request.PostAsync(Operation.CreateFolder, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				// create the new dropbox entry from the metadata
				DropboxEntry folder = new DropboxEntry(meta as Hashtable, culture);
				// The entry built from the server's metadata is added to the cached current folder
				// and is the value reported on completion.
				CurrentFolder.AddChild(folder);
				FireOperationComplete(Operation.CreateFolder, folder);
			});
		}

		/// <summary>
		/// The new path keeps everything before the last slash, for example "/docs/old.txt" with
		/// "new.txt" gives "/docs/new.txt". For the root entry the new name alone is used.
		/// </summary>
		public override void RenameEntry(Entry entry, string newName) {
			base.RenameEntry(entry, newName);
			string newPath = "";

			if(entry.IsRoot)
				newPath = newName;
			else {
				string path = entry.Path;
				int index = path.LastIndexOf("/");
				newPath = String.Format("{0}/{1}", path.Substring(0, index), newName);
			}

			// The comparison ignores case, so a rename that changes only letter case throws before
			// any request is sent.
			if(String.Compare(entry.Path ,newPath, true) == 0)
				throw new InvalidOperationException("source and destination have the same path.");
			//should call remote move request
			HttpWebRequest httpRequest = fileops.GetMoveRequest(entry.Path, newPath);

			NKDbgPrintfW("Start Send Rename Request");
			// get the new dropbox entry from the metadata
			this.request.PostAsync(Operation.MoveEntry, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				// A rename is carried out as a move: the old entry leaves its parent and an entry
				// built from the returned metadata is added in its place.
				DropboxEntry newEntry = new DropboxEntry(meta as Hashtable, culture);
				Entry parent = entry.Parent;
				parent.RemoveChild(entry);
				entry.Parent.AddChild(newEntry);
				FireOperationComplete(Operation.MoveEntry);
			});
		}

		/// <summary>
		/// Only after the server confirms the delete is the entry removed from its cached parent.
		/// The completion carries that parent folder.
		/// </summary>
		public override void DeleteEntry(Entry entry) {
			base.DeleteEntry(entry);
			HttpWebRequest httpRequest = fileops.GetDeleteRequest(entry.Path);
			this.State = StorageProviderState.OperationPending;
			this.request.PostAsync(Operation.DeleteEntry, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				// remove the entry from storage and fire complete
				
				Entry parent = entry.Parent;
				parent.RemoveChild(entry);
				FireOperationComplete(Operation.DeleteEntry, parent);
			});
		}

		/// <summary>
		/// The copy keeps the source's last path segment, for example "/a/b.txt" copied into "/c"
		/// targets "/c/b.txt". A case-insensitive match with the source path throws before any
		/// request is sent.
		/// </summary>
		public override void CopyEntry(Entry source, Entry destination) {
			base.CopyEntry(source, destination);
			int lastSlashIndex = source.Path.LastIndexOf("/");
			string sourceName = source.Path.Substring(lastSlashIndex+1);
			string destinationPath = String.Format("{0}/{1}", destination.Path, sourceName);
			// Each % is doubled so that the native debug print shows the path as plain text rather
			// than reading it as a format specifier.
			NKDbgPrintfW(("Destination path: "+destinationPath + "\n").Replace("%", "%%"));
			if(String.Compare(source.Path, destinationPath, true) == 0)
				throw new InvalidOperationException("source and destination have the same path.");
			HttpWebRequest httpRequest = fileops.GetCopyRequest(source.Path, destinationPath); 
			this.State = StorageProviderState.OperationPending;
			this.request.PostAsync(Operation.CopyEntry, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				// create the new dropbox entry from the metadata
				DropboxEntry newEntry = new DropboxEntry(meta as Hashtable, culture);
				// Only the destination's cached children change; the source entry stays where it
				// is.
				destination.AddChild(newEntry);
				FireOperationComplete(Operation.CopyEntry, destination);
			});
		}

		public override void MoveEntry(Entry source, Entry destination) {
			base.MoveEntry(source, destination);
			// The target name comes from source.ToString(). Moving "x" into the root gives "/x";
			// moving it into "/docs" gives "/docs/x".
			string destinationpath = (destination.IsRoot)? "/"+source.ToString(): destination.Path + "/" + source.ToString();
			if(String.Compare(source.Path, destinationpath, true) == 0)
				throw new InvalidOperationException("source and destination have the same path.");
			HttpWebRequest httpRequest = fileops.GetMoveRequest(source.Path, destinationpath);
			// get the new dropbox entry from the metadata
			this.request.PostAsync(Operation.MoveEntry, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				DropboxEntry newEntry = new DropboxEntry(meta as Hashtable, culture);
				Entry parent = source.Parent;
				parent.RemoveChild(source);
				destination.AddChild(newEntry);
				FireOperationComplete(Operation.MoveEntry, destination);
			});
		}

		#endregion

		#region content
		/// <summary>
		/// The local file is named after the last segment of the remote path, for example localPath
		/// "\Temp" and entry "/docs/a.txt" give "\Temp\a.txt". The total for progress reports is
		/// entry.Size.
		/// </summary>
		public override void DownloadFile(Entry entry, string localPath) {
			base.DownloadFile(entry, localPath);
			
			bool cancel_ = false;
			OperationControl oc = new OperationControl();
			HttpWebRequest httpRequest = content.GetDownloadRequest(entry.Path);
			this.State = StorageProviderState.OperationPending;
			this.request.DownloadFile(httpRequest, Path.Combine(localPath, Path.GetFileName(entry.Path)), delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				// A canceled result is not treated as an error. oc.Cancel then decides between a
				// canceled event and a completion event.
				if(!result.Succeeded() && !result.Canceled()) {
					FireError(op, result, meta);
					return;
				}
				if (!oc.Cancel) //cancel_ = false on success
					FireOperationComplete(Operation.Download);
				else
					FireOperationCanceled(Operation.Download, "Download canceled by user");
				
			}, delegate(long bytesReceived) {
				// cancel_ is passed by ref to the progress listeners, and its value is copied into
				// oc.Cancel so the running request can see it. Once oc.Cancel is set, listeners
				// are no longer called and the flag stays set.
				if (!oc.Cancel) //cancel_ = false on success
					FireOperationProgress(Operation.Download, bytesReceived, entry.Size, ref cancel_);
				oc.Cancel = cancel_;
			}, oc);
		}

		/// <summary>
		/// Both checks below throw synchronously before any request is made: the 150 MB size limit
		/// and a name already present among the cached children of the current folder.
		/// </summary>
		public override void UploadFile(string localPath) {
			base.UploadFile(localPath);
			OperationControl oc = new OperationControl();
			FileInfo localFile=null;
			
			localFile = new FileInfo(localPath);
			if(localFile.Length >= MAXIMUM_UPLOAD_LENGTH) {
				throw new InvalidOperationException("maximum upload length exceeded");
			}

			// check each entry in the current folder for a matching name, if found throw an 
			// error, if the upload fails we'll get a 400
			foreach(Entry entry in CurrentFolder.Children) {
				// Names are compared by exact, case-sensitive equality of their last path segment,
				// so "A.txt" and "a.txt" do not count as a match.
				if(Path.GetFileName(entry.Path) == Path.GetFileName(localPath)) {
					throw new InvalidOperationException("The file already exists! Please remove the file from the Dropbox!");
				}
			}

			// As in CreateFolder, a null root path gives "/name".
			string remotePath = string.Format("{0}/{1}", CurrentFolder.Path, Path.GetFileName(localPath));
			bool cancel_ = false;
			HttpWebRequest httpRequest = content.GetUploadRequest(remotePath);
			this.State = StorageProviderState.OperationPending;
			this.request.UploadFile(httpRequest, localFile, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded() && !result.Canceled()) {
					FireError(op, result, meta);
					return;
				}
				// On success the uploaded file's metadata becomes a new child of the folder that
				// is current when the callback runs.
				if (!oc.Cancel) {//cancel_ = false on success
					DropboxEntry newFile = new DropboxEntry(meta as Hashtable, culture);
					CurrentFolder.AddChild(newFile);
					FireOperationComplete(Operation.Upload, CurrentFolder);
				}
				else
					FireOperationCanceled(Operation.Upload, "Upload canceled by user");
			}, delegate(long bytesSent) {
				if (!oc.Cancel) //cancel_ = false on success
					FireOperationProgress(Operation.Upload, bytesSent, localFile.Length, ref cancel_);
				oc.Cancel = cancel_;
			}, oc);
		}
		#endregion

		#region sharing
		/// <summary>
		/// The share request returns a link for the entry, and State stays OperationPending until
		/// the callback runs.
		/// </summary>
		public override void ShareLink(Entry entry) {
			base.ShareLink(entry);
			HttpWebRequest httpRequest = metadata.GetShareRequest(entry.Path);
			

			// NOTE: we have to set the protocol version to 1.0 to accomodate the dropbox server
			// failing to respond to a 100 continue
			httpRequest.ProtocolVersion = HttpVersion.Version10;
			this.State = StorageProviderState.OperationPending;
			this.request.PostAsync(Operation.Share, httpRequest, delegate(Operation op, DropboxRequestResult result, object meta) {
				this.State = StorageProviderState.Connected;
				if(!result.Succeeded()) {
					FireError(op, result, meta);
					return;
				}
				// The completion carries the "url" and "expires" strings from the response; a
				// missing key gives null.
				FireOperationComplete(Operation.Share, (meta as Hashtable)["url"] as string, (meta as Hashtable)["expires"] as string);
			});
		}
		#endregion

		#region common
		/// <summary>
		/// Sets the parent operation fired and error message
		/// </summary>
		/// <param name="operation">The parent operation...we use this to determine which error class to use</param>
		/// <param name="result">Result of the request</param>
		/// <param name="meta">Metadata or message returned with the result</param>
		private void FireError(Operation operation, DropboxRequestResult result, object meta) {
			// The defaults apply when nothing below overrides them.
			Error error = Error.InternalError;
			string message = "";
			// IsResponse means the server answered with an error status, so the status is mapped
			// according to which API the operation used.
			if(result.IsResponse) {
				switch(operation) {
					case Operation.CreateFolder:
					case Operation.CopyEntry:
					case Operation.DeleteEntry:
					case Operation.MoveEntry:
						error = fileops.GetError(result.ErrorCode);
						break;
					case Operation.RefreshFolder:
						error = metadata.GetError(result.ErrorCode);
						break;
					// Operations not listed above, such as Connect, Share, Download and Upload,
					// use the generic HTTP status mapping.
					default:
						error = ErrorFromHTTPErrorCodes(result.ErrorCode);
						break;
				}
				// A null meta gives a null message. A meta that is not a Hashtable makes the cast
				// throw; the exception is swallowed and the message stays empty.
				if(meta == null) message = null;
				else {
					try {
						message = ((Hashtable)meta)["error"] as string;
					} catch(Exception) { }
				}
			} else {
				// With no server response, meta carries a text description of the failure instead
				// of a response table.
				error = Error.InternalError;
				message = meta as string;
			}
			
			FireError(operation, message, error);
		}

		/// <summary>
		/// Maps seven HTTP status codes to Error values; any other code leaves the result as
		/// NoError.
		/// </summary>
		private Error ErrorFromHTTPErrorCodes(int errVal) {
			Error error = Error.NoError;

			switch(errVal) {
				case (int) HttpStatusCode.BadRequest:
					error = Error.BadRequest;
					break;
				case (int) HttpStatusCode.Unauthorized:
					error = Error.Unauthorized;
					break;
				case (int) HttpStatusCode.Forbidden:
					error = Error.Forbidden;
					break;
				case (int) HttpStatusCode.NotFound:
					error = Error.NotFound;
					break;
				case (int) HttpStatusCode.MethodNotAllowed:
					error = Error.MethodNotAllowed;
					break;
				case (int) HttpStatusCode.ProxyAuthenticationRequired:
					error = Error.ProxyAuthenticationRequired;
					break;
				case (int) HttpStatusCode.RequestUriTooLong:
					error = Error.RequestUriTooLong;
					break;
			}

			return error;
		}
		#endregion
	}
}
