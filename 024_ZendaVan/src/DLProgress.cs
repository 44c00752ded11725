/*
 * Shows a small download dialog whose text and buttons the owner drives through SetFilename, Show,
 * Update and Hide, and which raises events to ask the owner for progress, cancel, pause and
 * resume. A one-second timer counts only while the form is active. It requests a progress refresh
 * every third tick and speaks the current progress every tenth tick when the text box has focus.
 * It treats 61 unchanged ticks as a stall, disabling the buttons and raising OnRequestPauseNoShow,
 * then raises OnRequestResume twelve active ticks later.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

namespace ZendaVan
{
	public class DLProgress : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.TextBox ProgressTextBox;
		private System.Windows.Forms.Timer ProgressTimer;
		private Button CancelButton;
		private Button PauseButton;

		private Pronto.FormReader FormReader;
		/// <summary>
		/// Message templates whose _FILE_ and _PROGRESS_ placeholders are filled in by Update and
		/// the tick handler; Filename keeps the full path, but only its file-name part is shown.
		/// </summary>
		private string ProgressMsg, StartMsg, SpeakProgressMsg, Filename;

		public delegate void RequestFunc();
		public event RequestFunc OnRequestProgress;
		public event RequestFunc OnRequestCancel;
		public event RequestFunc OnRequestPause;
		public event RequestFunc OnRequestPauseNoShow;
		public event RequestFunc OnRequestResume;

		private bool _IsDownloading;
		/// <summary>
		/// TickCnt counts active ticks since Show or since a stall; ProgressStuckCnt counts
		/// consecutive ticks on which Progress did not change.
		/// </summary>
		private uint TickCnt, ProgressStuckCnt;
		private bool IsStuck, FormActive;
		private double Progress, LastProgress;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.ProgressTextBox = new System.Windows.Forms.TextBox();
            this.ProgressTimer = new System.Windows.Forms.Timer();
            this.CancelButton = new System.Windows.Forms.Button();
            this.PauseButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // ProgressTextBox
            // 
            this.ProgressTextBox.Location = new System.Drawing.Point(3, 30);
            this.ProgressTextBox.Name = "ProgressTextBox";
            this.ProgressTextBox.ReadOnly = true;
            this.ProgressTextBox.Size = new System.Drawing.Size(264, 23);
            this.ProgressTextBox.TabIndex = 0;
            // 
            // ProgressTimer
            // 
            this.ProgressTimer.Interval = 1000;
            this.ProgressTimer.Tick += new System.EventHandler(this.ProgressTimer_Tick);
            // 
            // CancelButton
            // 
            this.CancelButton.Location = new System.Drawing.Point(3, 84);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(112, 20);
            this.CancelButton.TabIndex = 1;
            this.CancelButton.Text = "Cancel Download";
            this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
            // 
            // PauseButton
            // 
            this.PauseButton.Location = new System.Drawing.Point(155, 84);
            this.PauseButton.Name = "PauseButton";
            this.PauseButton.Size = new System.Drawing.Size(112, 20);
            this.PauseButton.TabIndex = 2;
            this.PauseButton.Text = "Pause Download";
            this.PauseButton.Click += new System.EventHandler(this.PauseButton_Click);
            // 
            // DLProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(270, 107);
            this.ControlBox = false;
            this.Controls.Add(this.PauseButton);
            this.Controls.Add(this.CancelButton);
            this.Controls.Add(this.ProgressTextBox);
            this.Name = "DLProgress";
            this.Text = "Download Progress";
            this.ResumeLayout(false);

		}
		#endregion
		
		public DLProgress(string startMsg, string progressMsg, string spkProgressMsg)
		{
			StartMsg = startMsg;
			ProgressMsg = progressMsg;
			SpeakProgressMsg = spkProgressMsg;
			InitializeComponent();

			// Localization runs after InitializeComponent because the controls it works on must
			// already exist.
			FormReader = new Pronto.FormReader(this, false);
			FormReader.LocalizeControls("WebBrowser.xml", null);
			FormReader.SetCancelButton(CancelButton);
	
			Activated += new EventHandler(DLProgress_Activated);
			Deactivate += new EventHandler(DLProgress_Deactivate);
		}
 
		private void DLProgress_Activated(object sender, EventArgs e)
		{ FormActive = true; }

		private void DLProgress_Deactivate(object sender, EventArgs e)
		{ FormActive = false; }

		/// <summary>
		/// Resets stall detection for a new file and shows the start message; both buttons stay
		/// disabled until an Update call passes allowCancel as true.
		/// </summary>
		public void SetFilename(string filename)
		{
			Filename = filename;
			ProgressStuckCnt = 0;
			IsStuck = false;
			Update(0, false);
			CancelButton.Enabled = false;
			PauseButton.Enabled = false;
			_IsDownloading = true;
		}

		public void Show()
		{
			base.Show();
			ProgressTextBox.Focus();
			// Counting restarts at 0, so the first tick requests progress at once (0 % 3 == 0).
			TickCnt = 0;
			ProgressTimer.Enabled = true;
		}

		public void Hide()
		{
			// Cleared before hiding so IsDownloading is already false when the cancel or pause
			// events reach the owner.
			_IsDownloading = false;
			base.Hide();
		}

		public void Update(double progress, bool allowCancel)
		{
			string msg;

			// Zero or negative progress shows the start message; for example, progress 12.5 turns
			// _PROGRESS_ into 12.5 written with the app's number format.
			if (progress > 0) msg = ProgressMsg;
			else msg = StartMsg;

			msg = msg.Replace("_FILE_", System.IO.Path.GetFileName(Filename));
			msg = msg.Replace("_PROGRESS_", progress.ToString(Pronto.Strings.MyCultureInfo.NumberFormat));
			ProgressTextBox.Text = msg;

			CancelButton.Enabled = allowCancel;
			PauseButton.Enabled = allowCancel;

			Progress = progress;
		}

		private void ProgressTimer_Tick(object sender, EventArgs e)
		{
			// Inactive ticks neither count nor request progress, so stall and resume timing only
			// advance while this dialog is in front.
			if (!FormActive) return;

			if (IsStuck)
			{
				// TickCnt was reset to 0 at the stall and still increments at the end of each
				// tick, so the resume fires on the twelfth active tick after it.
				if (TickCnt > 10)
				{
					IsStuck = false;
					
					if (OnRequestResume != null)
						OnRequestResume();

					// The timer keeps running after an automatic resume so progress requests
					// and stall detection continue.
					ProgressTimer.Enabled = true;
				}
			}
			else
			{
				if (TickCnt % 3 == 0 && OnRequestProgress != null) 
					OnRequestProgress();

				if (TickCnt % 10 == 0 && Progress > 0 && ProgressTextBox.Focused)
				{
					string progMsg = SpeakProgressMsg.Replace("_PROGRESS_", Progress.ToString(Pronto.Strings.MyCultureInfo.NumberFormat));
					Pronto.Audio.SpeakerSystem.speak(progMsg);
				}

				// Progress changes only through Update, so the count rises while the owner keeps
				// reporting the same value.
				if (LastProgress == Progress) ProgressStuckCnt++;
				else ProgressStuckCnt = 0;

				// 61 consecutive unchanged ticks, about a minute at the 1000 ms interval.
				if (ProgressStuckCnt > 60)
				{
					IsStuck = true;
					ProgressStuckCnt = 0;
					CancelButton.Enabled = false;
					PauseButton.Enabled = false;
					TickCnt = 0;

					if (OnRequestPauseNoShow != null)
						OnRequestPauseNoShow();

					// Returning skips the TickCnt increment, so counting for the stuck phase
					// starts from 0.
					return;
				}
			}

			LastProgress = Progress;
			TickCnt++;
		}

		/// <summary>
		/// Hides first, which clears IsDownloading, and only then notifies the owner; the pause
		/// handler below follows the same order.
		/// </summary>
		private void CancelButton_Click(object sender, EventArgs e)	
		{ 
			Hide();

			if (OnRequestCancel != null)
				OnRequestCancel();
		}

		private void PauseButton_Click(object sender, EventArgs e)	
		{ 
			Hide(); 

			if (OnRequestPause != null)
				OnRequestPause();
		}

		public bool IsDownloading
		{
			get { return _IsDownloading; }
		}
	}
}
