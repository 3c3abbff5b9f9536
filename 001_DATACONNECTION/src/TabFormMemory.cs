/*
 * Hosts a tab control holding a memory parameter page and a camera image page, both created on
 * Load, and relays their progress events to the status strip's bar and label. Pages drive
 * ProgressBarStart, then ProgressBarUpdate, then ProgressBarEnd. A transfer flag is kept in a long
 * that is read and written only through Interlocked. Resizing the main panel refits the tab
 * control and splits its width among the tabs.
 */
namespace DATACONNECTION
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	using DATACONNECTION_70;

	/// <summary>
	/// PCから直接操作するメモリ系統
	/// intelliSENSE支援
	/// </summary>
	public class TabFormMemory : System.Windows.Forms.Form,ITabPanel,IProgressBar
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.StatusStrip statusStrip1;
		internal System.Windows.Forms.ToolStripProgressBar tsPrgBar;
		internal System.Windows.Forms.ToolStripStatusLabel tsslbl;

		private System.Windows.Forms.TabControl TabWindow;	//タブ
		/// <summary>
		/// ButtonEnable loops over this array, and the constructor sets it to an empty array, so
		/// the loop has nothing to change until it is replaced.
		/// </summary>
		private System.Windows.Forms.Button[] _button;
		private TabPage tabPage_;	//外部からタブページを登録
		/// <summary>
		/// IsTransferring treats exactly 1 as transferring and any other value as idle.
		/// </summary>
		private long _TransferStatusValue;

		public Panel mainPanel { get { return pnlMain; } }
		public TabPage tabPage
		{
			set { tabPage_ = value; }
		}


		#region IProgressBarのメンバー
		public void ProgressBarStart(int startValue,int endValue,string state)
		{
			// Minimum and Maximum are set before Value because the bar rejects a value outside its
			// range.
			tsPrgBar.Minimum = startValue;
			tsPrgBar.Maximum = endValue;
			tsPrgBar.Enabled = true;
			tsPrgBar.Value = startValue;
			tsslbl.Text = state;
		}
		public void ProgressBarUpdate(int value)
		{
			try
			{
				// Value outside the range throws, and the empty catch then leaves the bar as it
				// was and skips the repaint.
				tsPrgBar.Value = value;
				this.Refresh();
			}catch{}
		}
		public void ProgressBarEnd()
		{
			try
			{
				tsPrgBar.Enabled = false;
				tsPrgBar.Value = 0;
				tsslbl.Text = FsmText.STATUS_COMPLETE;
			}catch{}
		}
		public int ProgressBarValue
		{
			get
			{
				try
				{
					return tsPrgBar.Value;
				}
				catch{}
				// -1 reports that the bar could not be read.
				return -1;
			}
			set
			{
				try
				{
					tsPrgBar.Value =  value;
				}
				catch{}
			}
		}
		public void ButtonEnable(bool sw)
		{
			foreach(Button b in _button)
			{
				b.Enabled = sw;
			}
		}
		#endregion
		public bool IsTransferring
		{
			get
			{
				long b ;
				b = System.Threading.Interlocked.Read (ref this._TransferStatusValue ) ;
				if(  b!= 1)
				{
					return false;
				}
				else
				{
					return true;
				}
			}
			set
			{
				long b;
				if( value)
				{
					b = 1;
				}
				else
				{
					b = 0;
				}
				// Exchange pairs with Interlocked.Read in the getter, so a 64-bit value is never
				// seen half-written.
				System.Threading.Interlocked.Exchange( ref this._TransferStatusValue , b);
			}
		}
		
		public TabFormMemory()
		{
			InitializeComponent();
			this.Text = FsmText.TAB_CAPTION_MEMORY;
			_button = new Button[0];

			// The tab control is built here in code, and its pages are added later in
			// FormMemory_Load.
			TabWindow= new System.Windows.Forms.TabControl();
			TabWindow.SizeMode = TabSizeMode.Fixed;
			pnlMain.Controls.Add(TabWindow);
			pnlMain.Resize += new EventHandler(panelMain_Resize);
			this.FormClosing +=new FormClosingEventHandler(FormMemory_FormClosing);
			Load +=new EventHandler(FormMemory_Load);
			TabWindow.Resize +=new EventHandler(this.TabWindow_Resize);
		}

		private void TabWindow_Resize(object sender, EventArgs e)
		{
		}

		#region formイベント
		private void FormMemory_FormClosing(object sender,FormClosingEventArgs e)
		{
			// Only a user close becomes a hide, so the form and its tabs can be shown again;
			// closes for other reasons go ahead.
			if(e.CloseReason ==CloseReason.UserClosing)
			{
				e.Cancel =true;
				this.Hide();
			}
		}
		/// <summary>
		/// Parameterタブ生成時の前準備.
		/// Parameterに関わらず被継承クラスから呼ばれる前なので
		/// Tabへの登録など禁止
		/// </summary>
		private void CreateLinkForFormParameters(TabPage frm)
		{
		}

		/// <summary>
		/// Camera Imageタブ生成時の前準備.
		/// Camera Imageに関わらず被継承クラスから呼ばれる前なので
		/// Tabへの登録など禁止
		/// </summary>
		private void CreateLinkForFormImage(TabPageCameraImage page,string title)
		{
			page.Text = title;
			page.DownloadCompleated += new TabPageCameraImage.CompleatedThread(this.FrmMemoryImage_DownloadCompleated);
		}

		private void FormMemory_Load(object sender,EventArgs e)
		{
			TabPageParameter spliceResultPage;
			
			spliceResultPage = new TabPageParameter(FsmText.TAB_CAPTION_SPLICE_RESULT, FsmCommnad.ID_MEMORY, this);
			// Memory entries are addressed from 1 up to MAX_MEMORY_COUNT.
			spliceResultPage.SetIndexRange(false, 1, FsmConst.MAX_MEMORY_COUNT);
			TabWindow.TabPages.Add(spliceResultPage);
			spliceResultPage.progressStart +=new DelStartProgress(ProgressBarStart);
			spliceResultPage.progressUpdate +=new DelReportProgress(ProgressBarUpdate);
			spliceResultPage.progressEnd +=new DelEndProgress(ProgressBarEnd);
			spliceResultPage.progressStart +=new DelStartProgress(ProgressBarStart);
			spliceResultPage.progressUpdate +=new DelReportProgress(ProgressBarUpdate);
			spliceResultPage.progressEnd +=new DelEndProgress(ProgressBarEnd);
			TabPageCameraImage cameraImagePage = new TabPageCameraImage();
			CreateLinkForFormImage(cameraImagePage, FsmText.TAB_CAPTION_CAMERA_IMAGE);
			cameraImagePage.SetModeNumberRange(1, FsmConst.MAX_IMAGE_COUNT);
			TabWindow.TabPages.Add(cameraImagePage);
			cameraImagePage.progressStart +=new DelStartProgress(ProgressBarStart);
			cameraImagePage.progressUpdate +=new DelReportProgress(ProgressBarUpdate);
			cameraImagePage.progressEnd +=new DelEndProgress(ProgressBarEnd);
			// A later panel resize moves the tab control to (0, 4), replacing this location.
			TabWindow.Location = DCVisual.Tab.ADJUST_LOCATION_SUB;
		}
		private void FrmMemoryImage_DownloadCompleated(bool b)
		{
		}
		private void panelMain_Resize(object sender,EventArgs e)
		{
			TabWindow.Location = new System.Drawing.Point(0, 4);
			// Taking 26 pixels off the height leaves the bottom of the panel for the 22-pixel
			// status strip.
			TabWindow.Size = this.pnlMain.Size + new System.Drawing.Size(0, -26);
			if(TabWindow.TabCount!=0)
			{
				// The tab width comes from integer division: a 706-pixel control with 2 tabs gives
				// 706/2-4 = 349-pixel tabs. The TabCount check avoids dividing by zero before Load
				// adds pages.
				TabWindow.ItemSize = new Size(TabWindow.Width/TabWindow.TabCount-4,24);
			}
		}

		#endregion
		/// <summary>
		/// 使用中のリソースをクリーンアップします。
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード 
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を 
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlMain = new System.Windows.Forms.Panel();
			this.statusStrip1 = new System.Windows.Forms.StatusStrip();
			this.tsPrgBar = new System.Windows.Forms.ToolStripProgressBar();
			this.tsslbl = new System.Windows.Forms.ToolStripStatusLabel();
			this.pnlMain.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.statusStrip1);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(706, 400);
			this.pnlMain.TabIndex = 0;
			// 
			// statusStrip1
			// 
			this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsPrgBar,
            this.tsslbl});
			this.statusStrip1.Location = new System.Drawing.Point(0, 378);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new System.Drawing.Size(706, 22);
			this.statusStrip1.TabIndex = 0;
			this.statusStrip1.Text = "statusStrip1";
			// 
			// tsPrgBar
			// 
			this.tsPrgBar.Name = "tsPrgBar";
			this.tsPrgBar.Size = new System.Drawing.Size(100, 16);
			// 
			// tsslbl
			// 
			this.tsslbl.Name = "tsslbl";
			this.tsslbl.Size = new System.Drawing.Size(0, 17);
			// 
			// TabFormMemory
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(706, 400);
			this.Controls.Add(this.pnlMain);
			this.Name = "TabFormMemory";
			this.Text = "Memory";
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

	}
}
