/*
 * Handles the reply to one POP command. By default a single status line maps an Ok response status
 * to Ok and anything else to Error, keeps the text, marks the command done and raises
 * CommandCompleted. Subclasses override isMultiLineResponse, GetStream, ParseHeaders and ParseBody
 * to take more data. Timeouts and connection failures also end the command through
 * OnCommandCompleted.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Evvelio.Net.Security.Ssl;

namespace Evvelio.Net.Mail.POP
{
	internal class ResponseParser
	{	
		public event OnCommandCompleted CommandCompleted;

		public ResponseParser()
		{
			Status = CompletionStatus.None;
			Completed = false;
			IncludeLiterals = true;
			BytesTransfered = 0;
		}

		public bool IncludeLiterals { get; protected set; }

		public virtual bool WriteToFile { get; set; }

		public int BytesTransfered { get; set; }

		public CompletionStatus Status { get; private set; }

		public string Message { get; private set; }

		public bool Completed { get; private set; }

		public Exception InnerException { get; private set; }

		public int ErrorCode { get; private set; }

		public bool CompletedOK
		{
			// Continue counts as success too, but only once the command has completed.
			get { return Completed && (Status == CompletionStatus.Ok || Status == CompletionStatus.Continue); }
		}

		public virtual bool isMultiLineResponse
		{
			get { return false; }
		}
		
		internal void OnCommandCompleted()
		{
            // Completed is set before handlers run, so they see the command as finished.
            Completed = true;
            
            if (CommandCompleted != null)
				CommandCompleted(this, new CommandCompletionEventArgs { Result = Status });
        }

		internal void OnTimeout()
        {
			Status = CompletionStatus.Timeout;
			Message = "Time out";
			OnCommandCompleted();
        }

		internal void OnConnectionError(POPException ex)
		{
			Status = CompletionStatus.ConnectionError;
			Message = ex.Message;
            InnerException = ex;
            ErrorCode = ex.ErrorCode;
			OnCommandCompleted();
		}

		internal void OnError(POPException ex)
		{
			Status = CompletionStatus.ConnectionError;
			Message = ex.Message;
            InnerException = ex;
            ErrorCode = ex.ErrorCode;
			OnCommandCompleted();
		}

		internal virtual Stream GetStream()
		{
			return null;
		}
	
		internal virtual bool ParseResponse(Response response)
		{
			Status = response.Status == Response.ResponseStatus.Ok ? CompletionStatus.Ok : CompletionStatus.Error;
			Message = response.Message;
			OnCommandCompleted();
			return true;
		}

		/// <summary>
		/// The base versions take no extra data and return false.
		/// </summary>
		internal virtual bool ParseHeaders(List<byte> data)
		{
			return false;
		}	

		internal virtual bool ParseBody(List<byte> data, int index)
		{
			return false;
		}

	}
}
