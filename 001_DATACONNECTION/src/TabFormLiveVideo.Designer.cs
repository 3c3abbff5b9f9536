namespace DATACONNECTION
{
    partial class TabFormLiveVideo
{
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TabFormLiveVideo));
            this.buttonMenu = new System.Windows.Forms.Button();
            this.buttonUp = new System.Windows.Forms.Button();
            this.buttonDown = new System.Windows.Forms.Button();
            this.buttonEsc = new System.Windows.Forms.Button();
            this.buttonEnt = new System.Windows.Forms.Button();
            this.panelMain = new System.Windows.Forms.Panel();
            this.chkBoxRotation = new System.Windows.Forms.CheckBox();
            this.btnStartStop = new System.Windows.Forms.Button();
            this.statusStripVideo = new System.Windows.Forms.StatusStrip();
            this.pnlRight = new System.Windows.Forms.Panel();
            this.buttonArc = new System.Windows.Forms.Button();
            this.buttonSet = new System.Windows.Forms.Button();
            this.buttonHeat = new System.Windows.Forms.Button();
            this.buttonReset = new System.Windows.Forms.Button();
            this.buttonXY = new System.Windows.Forms.Button();
            this.pictureBoxR = new System.Windows.Forms.PictureBox();
            this.pictureBoxL = new System.Windows.Forms.PictureBox();
            this.pnlLeft = new System.Windows.Forms.Panel();
            this.pnlBaseScreen = new System.Windows.Forms.Panel();
            this.pnlScreen = new System.Windows.Forms.Panel();
            this.pBoxR14 = new System.Windows.Forms.PictureBox();
            this.cmsBmp = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiSaveAs = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiCut = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiClear = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiClearAll = new System.Windows.Forms.ToolStripMenuItem();
            this.pBoxR02 = new System.Windows.Forms.PictureBox();
            this.pBoxR04 = new System.Windows.Forms.PictureBox();
            this.pBoxR16 = new System.Windows.Forms.PictureBox();
            this.pBoxR06 = new System.Windows.Forms.PictureBox();
            this.pBoxR08 = new System.Windows.Forms.PictureBox();
            this.pBoxL16 = new System.Windows.Forms.PictureBox();
            this.pBoxR10 = new System.Windows.Forms.PictureBox();
            this.pBoxR12 = new System.Windows.Forms.PictureBox();
            this.pBoxR15 = new System.Windows.Forms.PictureBox();
            this.pBoxL12 = new System.Windows.Forms.PictureBox();
            this.pBoxR11 = new System.Windows.Forms.PictureBox();
            this.pBoxL14 = new System.Windows.Forms.PictureBox();
            this.pBoxL10 = new System.Windows.Forms.PictureBox();
            this.pBoxL06 = new System.Windows.Forms.PictureBox();
            this.pBoxL15 = new System.Windows.Forms.PictureBox();
            this.pBoxL08 = new System.Windows.Forms.PictureBox();
            this.pBoxL04 = new System.Windows.Forms.PictureBox();
            this.pBoxR13 = new System.Windows.Forms.PictureBox();
            this.pBoxL02 = new System.Windows.Forms.PictureBox();
            this.pBoxL13 = new System.Windows.Forms.PictureBox();
            this.pBoxL11 = new System.Windows.Forms.PictureBox();
            this.pBoxR09 = new System.Windows.Forms.PictureBox();
            this.pBoxL09 = new System.Windows.Forms.PictureBox();
            this.pBoxR07 = new System.Windows.Forms.PictureBox();
            this.pBoxL07 = new System.Windows.Forms.PictureBox();
            this.pBoxR05 = new System.Windows.Forms.PictureBox();
            this.pBoxL05 = new System.Windows.Forms.PictureBox();
            this.pBoxR03 = new System.Windows.Forms.PictureBox();
            this.pBoxL03 = new System.Windows.Forms.PictureBox();
            this.pBoxR01 = new System.Windows.Forms.PictureBox();
            this.pBoxL01 = new System.Windows.Forms.PictureBox();
            this.pbHelp = new System.Windows.Forms.PictureBox();
            this.toolStripStatusVideoLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.panelMain.SuspendLayout();
            this.pnlRight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxR)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxL)).BeginInit();
            this.pnlLeft.SuspendLayout();
            this.pnlBaseScreen.SuspendLayout();
            this.pnlScreen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR14)).BeginInit();
            this.cmsBmp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR02)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR04)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR16)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR06)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR08)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL16)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR12)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR15)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL12)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR11)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL14)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL06)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL15)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL08)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL04)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR13)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL02)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL13)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL11)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR09)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL09)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR07)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL07)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR05)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL05)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR03)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL03)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR01)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL01)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHelp)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonMenu
            // 
            this.buttonMenu.Enabled = false;
            this.buttonMenu.Location = new System.Drawing.Point(3, 98);
            this.buttonMenu.Name = "buttonMenu";
            this.buttonMenu.Size = new System.Drawing.Size(60, 41);
            this.buttonMenu.TabIndex = 8;
            this.buttonMenu.Tag = "MENU";
            this.buttonMenu.Text = "MENU";
            this.buttonMenu.UseVisualStyleBackColor = true;
            // 
            // buttonUp
            // 
            this.buttonUp.Enabled = false;
            this.buttonUp.Location = new System.Drawing.Point(3, 51);
            this.buttonUp.Name = "buttonUp";
            this.buttonUp.Size = new System.Drawing.Size(60, 41);
            this.buttonUp.TabIndex = 8;
            this.buttonUp.Tag = "UP";
            this.buttonUp.Text = "▲";
            this.buttonUp.UseVisualStyleBackColor = true;
            // 
            // buttonDown
            // 
            this.buttonDown.Enabled = false;
            this.buttonDown.Location = new System.Drawing.Point(3, 145);
            this.buttonDown.Name = "buttonDown";
            this.buttonDown.Size = new System.Drawing.Size(60, 41);
            this.buttonDown.TabIndex = 8;
            this.buttonDown.Tag = "DOWN";
            this.buttonDown.Text = "▼";
            this.buttonDown.UseVisualStyleBackColor = true;
            // 
            // buttonEsc
            // 
            this.buttonEsc.Enabled = false;
            this.buttonEsc.Location = new System.Drawing.Point(3, 4);
            this.buttonEsc.Name = "buttonEsc";
            this.buttonEsc.Size = new System.Drawing.Size(60, 41);
            this.buttonEsc.TabIndex = 8;
            this.buttonEsc.Tag = "ESC";
            this.buttonEsc.Text = "ESC";
            this.buttonEsc.UseVisualStyleBackColor = true;
            // 
            // buttonEnt
            // 
            this.buttonEnt.Enabled = false;
            this.buttonEnt.Location = new System.Drawing.Point(3, 192);
            this.buttonEnt.Name = "buttonEnt";
            this.buttonEnt.Size = new System.Drawing.Size(60, 41);
            this.buttonEnt.TabIndex = 8;
            this.buttonEnt.Tag = "ENT";
            this.buttonEnt.Text = "ENTER";
            this.buttonEnt.UseVisualStyleBackColor = true;
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.chkBoxRotation);
            this.panelMain.Controls.Add(this.btnStartStop);
            this.panelMain.Controls.Add(this.statusStripVideo);
            this.panelMain.Controls.Add(this.pnlRight);
            this.panelMain.Controls.Add(this.pictureBoxR);
            this.panelMain.Controls.Add(this.pictureBoxL);
            this.panelMain.Controls.Add(this.pnlLeft);
            this.panelMain.Controls.Add(this.pnlBaseScreen);
            this.panelMain.Controls.Add(this.pbHelp);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(1026, 519);
            this.panelMain.TabIndex = 11;
            // 
            // chkBoxRotation
            // 
            this.chkBoxRotation.AutoSize = true;
            this.chkBoxRotation.Location = new System.Drawing.Point(27, 338);
            this.chkBoxRotation.Name = "chkBoxRotation";
            this.chkBoxRotation.Size = new System.Drawing.Size(72, 19);
            this.chkBoxRotation.TabIndex = 51;
            this.chkBoxRotation.Text = "Rotation";
            this.chkBoxRotation.UseVisualStyleBackColor = true;
            // 
            // btnStartStop
            // 
            this.btnStartStop.Enabled = false;
            this.btnStartStop.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnStartStop.Location = new System.Drawing.Point(105, 316);
            this.btnStartStop.Name = "btnStartStop";
            this.btnStartStop.Size = new System.Drawing.Size(374, 41);
            this.btnStartStop.TabIndex = 50;
            this.btnStartStop.Tag = "STARTSTOP";
            this.btnStartStop.Text = "START LIVE VIDEO";
            this.btnStartStop.UseVisualStyleBackColor = true;
            // 
            // statusStripVideo
            // 
            this.statusStripVideo.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.statusStripVideo.Location = new System.Drawing.Point(0, 497);
            this.statusStripVideo.Name = "statusStripVideo";
            this.statusStripVideo.Size = new System.Drawing.Size(1026, 22);
            this.statusStripVideo.TabIndex = 10;
            this.statusStripVideo.Text = "StatusStripVideo";
            // 
            // pnlRight
            // 
            this.pnlRight.Controls.Add(this.buttonArc);
            this.pnlRight.Controls.Add(this.buttonSet);
            this.pnlRight.Controls.Add(this.buttonHeat);
            this.pnlRight.Controls.Add(this.buttonReset);
            this.pnlRight.Controls.Add(this.buttonXY);
            this.pnlRight.Location = new System.Drawing.Point(95, 12);
            this.pnlRight.Name = "pnlRight";
            this.pnlRight.Size = new System.Drawing.Size(396, 50);
            this.pnlRight.TabIndex = 11;
            // 
            // buttonArc
            // 
            this.buttonArc.Enabled = false;
            this.buttonArc.Location = new System.Drawing.Point(3, 3);
            this.buttonArc.Name = "buttonArc";
            this.buttonArc.Size = new System.Drawing.Size(54, 41);
            this.buttonArc.TabIndex = 8;
            this.buttonArc.Tag = "ARC";
            this.buttonArc.Text = "ARC";
            this.buttonArc.UseVisualStyleBackColor = true;
            // 
            // buttonSet
            // 
            this.buttonSet.Enabled = false;
            this.buttonSet.Location = new System.Drawing.Point(281, 3);
            this.buttonSet.Name = "buttonSet";
            this.buttonSet.Size = new System.Drawing.Size(103, 41);
            this.buttonSet.TabIndex = 8;
            this.buttonSet.Tag = "SET";
            this.buttonSet.Text = "S E T";
            this.buttonSet.UseVisualStyleBackColor = true;
            // 
            // buttonHeat
            // 
            this.buttonHeat.Enabled = false;
            this.buttonHeat.Location = new System.Drawing.Point(123, 3);
            this.buttonHeat.Name = "buttonHeat";
            this.buttonHeat.Size = new System.Drawing.Size(73, 41);
            this.buttonHeat.TabIndex = 8;
            this.buttonHeat.Tag = "HEAT";
            this.buttonHeat.Text = "HEAT";
            this.buttonHeat.UseVisualStyleBackColor = true;
            // 
            // buttonReset
            // 
            this.buttonReset.Enabled = false;
            this.buttonReset.Location = new System.Drawing.Point(202, 3);
            this.buttonReset.Name = "buttonReset";
            this.buttonReset.Size = new System.Drawing.Size(73, 41);
            this.buttonReset.TabIndex = 8;
            this.buttonReset.Tag = "RESET";
            this.buttonReset.Text = "RESET";
            this.buttonReset.UseVisualStyleBackColor = true;
            // 
            // buttonXY
            // 
            this.buttonXY.Enabled = false;
            this.buttonXY.Location = new System.Drawing.Point(63, 3);
            this.buttonXY.Name = "buttonXY";
            this.buttonXY.Size = new System.Drawing.Size(54, 41);
            this.buttonXY.TabIndex = 8;
            this.buttonXY.Tag = "XY";
            this.buttonXY.Text = "X / Y";
            this.buttonXY.UseVisualStyleBackColor = true;
            // 
            // pictureBoxR
            // 
            this.pictureBoxR.BackColor = System.Drawing.Color.Black;
            this.pictureBoxR.Enabled = false;
            this.pictureBoxR.Location = new System.Drawing.Point(299, 70);
            this.pictureBoxR.Name = "pictureBoxR";
            this.pictureBoxR.Size = new System.Drawing.Size(180, 240);
            this.pictureBoxR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pictureBoxR.TabIndex = 5;
            this.pictureBoxR.TabStop = false;
            // 
            // pictureBoxL
            // 
            this.pictureBoxL.BackColor = System.Drawing.Color.Black;
            this.pictureBoxL.Location = new System.Drawing.Point(113, 70);
            this.pictureBoxL.Name = "pictureBoxL";
            this.pictureBoxL.Size = new System.Drawing.Size(180, 240);
            this.pictureBoxL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pictureBoxL.TabIndex = 6;
            this.pictureBoxL.TabStop = false;
            // 
            // pnlLeft
            // 
            this.pnlLeft.Controls.Add(this.buttonDown);
            this.pnlLeft.Controls.Add(this.buttonEnt);
            this.pnlLeft.Controls.Add(this.buttonEsc);
            this.pnlLeft.Controls.Add(this.buttonUp);
            this.pnlLeft.Controls.Add(this.buttonMenu);
            this.pnlLeft.Location = new System.Drawing.Point(18, 70);
            this.pnlLeft.Name = "pnlLeft";
            this.pnlLeft.Size = new System.Drawing.Size(81, 252);
            this.pnlLeft.TabIndex = 12;
            // 
            // pnlBaseScreen
            // 
            this.pnlBaseScreen.AutoScroll = true;
            this.pnlBaseScreen.Controls.Add(this.pnlScreen);
            this.pnlBaseScreen.Location = new System.Drawing.Point(534, 34);
            this.pnlBaseScreen.MaximumSize = new System.Drawing.Size(316, 795);
            this.pnlBaseScreen.Name = "pnlBaseScreen";
            this.pnlBaseScreen.Size = new System.Drawing.Size(316, 240);
            this.pnlBaseScreen.TabIndex = 23;
            // 
            // pnlScreen
            // 
            this.pnlScreen.Controls.Add(this.pBoxR14);
            this.pnlScreen.Controls.Add(this.pBoxR02);
            this.pnlScreen.Controls.Add(this.pBoxR04);
            this.pnlScreen.Controls.Add(this.pBoxR16);
            this.pnlScreen.Controls.Add(this.pBoxR06);
            this.pnlScreen.Controls.Add(this.pBoxR08);
            this.pnlScreen.Controls.Add(this.pBoxL16);
            this.pnlScreen.Controls.Add(this.pBoxR10);
            this.pnlScreen.Controls.Add(this.pBoxR12);
            this.pnlScreen.Controls.Add(this.pBoxR15);
            this.pnlScreen.Controls.Add(this.pBoxL12);
            this.pnlScreen.Controls.Add(this.pBoxR11);
            this.pnlScreen.Controls.Add(this.pBoxL14);
            this.pnlScreen.Controls.Add(this.pBoxL10);
            this.pnlScreen.Controls.Add(this.pBoxL06);
            this.pnlScreen.Controls.Add(this.pBoxL15);
            this.pnlScreen.Controls.Add(this.pBoxL08);
            this.pnlScreen.Controls.Add(this.pBoxL04);
            this.pnlScreen.Controls.Add(this.pBoxR13);
            this.pnlScreen.Controls.Add(this.pBoxL02);
            this.pnlScreen.Controls.Add(this.pBoxL13);
            this.pnlScreen.Controls.Add(this.pBoxL11);
            this.pnlScreen.Controls.Add(this.pBoxR09);
            this.pnlScreen.Controls.Add(this.pBoxL09);
            this.pnlScreen.Controls.Add(this.pBoxR07);
            this.pnlScreen.Controls.Add(this.pBoxL07);
            this.pnlScreen.Controls.Add(this.pBoxR05);
            this.pnlScreen.Controls.Add(this.pBoxL05);
            this.pnlScreen.Controls.Add(this.pBoxR03);
            this.pnlScreen.Controls.Add(this.pBoxL03);
            this.pnlScreen.Controls.Add(this.pBoxR01);
            this.pnlScreen.Controls.Add(this.pBoxL01);
            this.pnlScreen.Location = new System.Drawing.Point(0, 0);
            this.pnlScreen.MaximumSize = new System.Drawing.Size(296, 775);
            this.pnlScreen.Name = "pnlScreen";
            this.pnlScreen.Size = new System.Drawing.Size(296, 775);
            this.pnlScreen.TabIndex = 22;
            // 
            // pBoxR14
            // 
            this.pBoxR14.BackColor = System.Drawing.Color.Black;
            this.pBoxR14.ContextMenuStrip = this.cmsBmp;
            this.pBoxR14.Location = new System.Drawing.Point(224, 582);
            this.pBoxR14.Name = "pBoxR14";
            this.pBoxR14.Size = new System.Drawing.Size(72, 96);
            this.pBoxR14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR14.TabIndex = 15;
            this.pBoxR14.TabStop = false;
            this.pBoxR14.Tag = "R,14";
            this.pBoxR14.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR14.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR14.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR14.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // cmsBmp
            // 
            this.cmsBmp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiSaveAs,
            this.tsmiCopy,
            this.tsmiCut,
            this.tsmiClear,
            this.tsmiClearAll});
            this.cmsBmp.Name = "cmsBmp";
            this.cmsBmp.Size = new System.Drawing.Size(122, 114);
            this.cmsBmp.Opening += new System.ComponentModel.CancelEventHandler(this.CmsBmp_Opening);
            this.cmsBmp.MouseLeave += new System.EventHandler(this.CmsBmp_MouseLeave);
            // 
            // tsmiSaveAs
            // 
            this.tsmiSaveAs.Name = "tsmiSaveAs";
            this.tsmiSaveAs.Size = new System.Drawing.Size(121, 22);
            this.tsmiSaveAs.Text = "Save as ...";
            this.tsmiSaveAs.Click += new System.EventHandler(this.CmsTsmiSaveAs_Click);
            // 
            // tsmiCopy
            // 
            this.tsmiCopy.Name = "tsmiCopy";
            this.tsmiCopy.Size = new System.Drawing.Size(121, 22);
            this.tsmiCopy.Text = "Copy";
            this.tsmiCopy.Click += new System.EventHandler(this.CmsTsmiCopy_Click);
            // 
            // tsmiCut
            // 
            this.tsmiCut.Name = "tsmiCut";
            this.tsmiCut.Size = new System.Drawing.Size(121, 22);
            this.tsmiCut.Text = "Cut";
            this.tsmiCut.Click += new System.EventHandler(this.CmsTsmiCut_Click);
            // 
            // tsmiClear
            // 
            this.tsmiClear.Name = "tsmiClear";
            this.tsmiClear.Size = new System.Drawing.Size(121, 22);
            this.tsmiClear.Text = "Clear";
            this.tsmiClear.Click += new System.EventHandler(this.CsmTsmiClear_Click);
            // 
            // tsmiClearAll
            // 
            this.tsmiClearAll.Name = "tsmiClearAll";
            this.tsmiClearAll.Size = new System.Drawing.Size(121, 22);
            this.tsmiClearAll.Text = "Clear all";
            this.tsmiClearAll.Click += new System.EventHandler(this.CmsTsmiClearAll);
            // 
            // pBoxR02
            // 
            this.pBoxR02.BackColor = System.Drawing.Color.Black;
            this.pBoxR02.ContextMenuStrip = this.cmsBmp;
            this.pBoxR02.Location = new System.Drawing.Point(224, 0);
            this.pBoxR02.Name = "pBoxR02";
            this.pBoxR02.Size = new System.Drawing.Size(72, 96);
            this.pBoxR02.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR02.TabIndex = 1;
            this.pBoxR02.TabStop = false;
            this.pBoxR02.Tag = "R,2";
            this.pBoxR02.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR02.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR02.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR02.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR04
            // 
            this.pBoxR04.BackColor = System.Drawing.Color.Black;
            this.pBoxR04.ContextMenuStrip = this.cmsBmp;
            this.pBoxR04.Location = new System.Drawing.Point(224, 97);
            this.pBoxR04.Name = "pBoxR04";
            this.pBoxR04.Size = new System.Drawing.Size(72, 96);
            this.pBoxR04.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR04.TabIndex = 3;
            this.pBoxR04.TabStop = false;
            this.pBoxR04.Tag = "R,4";
            this.pBoxR04.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR04.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR04.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR04.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR16
            // 
            this.pBoxR16.BackColor = System.Drawing.Color.Black;
            this.pBoxR16.ContextMenuStrip = this.cmsBmp;
            this.pBoxR16.Location = new System.Drawing.Point(224, 679);
            this.pBoxR16.Name = "pBoxR16";
            this.pBoxR16.Size = new System.Drawing.Size(72, 96);
            this.pBoxR16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR16.TabIndex = 19;
            this.pBoxR16.TabStop = false;
            this.pBoxR16.Tag = "R,16";
            this.pBoxR16.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR16.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR16.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR16.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR06
            // 
            this.pBoxR06.BackColor = System.Drawing.Color.Black;
            this.pBoxR06.ContextMenuStrip = this.cmsBmp;
            this.pBoxR06.Location = new System.Drawing.Point(224, 194);
            this.pBoxR06.Name = "pBoxR06";
            this.pBoxR06.Size = new System.Drawing.Size(72, 96);
            this.pBoxR06.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR06.TabIndex = 5;
            this.pBoxR06.TabStop = false;
            this.pBoxR06.Tag = "R,6";
            this.pBoxR06.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR06.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR06.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR06.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR08
            // 
            this.pBoxR08.BackColor = System.Drawing.Color.Black;
            this.pBoxR08.ContextMenuStrip = this.cmsBmp;
            this.pBoxR08.Location = new System.Drawing.Point(224, 291);
            this.pBoxR08.Name = "pBoxR08";
            this.pBoxR08.Size = new System.Drawing.Size(72, 96);
            this.pBoxR08.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR08.TabIndex = 7;
            this.pBoxR08.TabStop = false;
            this.pBoxR08.Tag = "R,8";
            this.pBoxR08.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR08.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR08.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR08.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL16
            // 
            this.pBoxL16.BackColor = System.Drawing.Color.Black;
            this.pBoxL16.ContextMenuStrip = this.cmsBmp;
            this.pBoxL16.Location = new System.Drawing.Point(151, 679);
            this.pBoxL16.Name = "pBoxL16";
            this.pBoxL16.Size = new System.Drawing.Size(72, 96);
            this.pBoxL16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL16.TabIndex = 18;
            this.pBoxL16.TabStop = false;
            this.pBoxL16.Tag = "L,16";
            this.pBoxL16.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL16.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL16.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL16.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR10
            // 
            this.pBoxR10.BackColor = System.Drawing.Color.Black;
            this.pBoxR10.ContextMenuStrip = this.cmsBmp;
            this.pBoxR10.Location = new System.Drawing.Point(224, 388);
            this.pBoxR10.Name = "pBoxR10";
            this.pBoxR10.Size = new System.Drawing.Size(72, 96);
            this.pBoxR10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR10.TabIndex = 9;
            this.pBoxR10.TabStop = false;
            this.pBoxR10.Tag = "R,10";
            this.pBoxR10.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR10.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR10.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR10.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR12
            // 
            this.pBoxR12.BackColor = System.Drawing.Color.Black;
            this.pBoxR12.ContextMenuStrip = this.cmsBmp;
            this.pBoxR12.Location = new System.Drawing.Point(224, 485);
            this.pBoxR12.Name = "pBoxR12";
            this.pBoxR12.Size = new System.Drawing.Size(72, 96);
            this.pBoxR12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR12.TabIndex = 11;
            this.pBoxR12.TabStop = false;
            this.pBoxR12.Tag = "R,12";
            this.pBoxR12.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR12.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR12.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR12.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR15
            // 
            this.pBoxR15.BackColor = System.Drawing.Color.Black;
            this.pBoxR15.ContextMenuStrip = this.cmsBmp;
            this.pBoxR15.Location = new System.Drawing.Point(73, 679);
            this.pBoxR15.Name = "pBoxR15";
            this.pBoxR15.Size = new System.Drawing.Size(72, 96);
            this.pBoxR15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR15.TabIndex = 16;
            this.pBoxR15.TabStop = false;
            this.pBoxR15.Tag = "R,15";
            this.pBoxR15.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR15.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR15.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR15.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL12
            // 
            this.pBoxL12.BackColor = System.Drawing.Color.Black;
            this.pBoxL12.ContextMenuStrip = this.cmsBmp;
            this.pBoxL12.Location = new System.Drawing.Point(151, 485);
            this.pBoxL12.Name = "pBoxL12";
            this.pBoxL12.Size = new System.Drawing.Size(72, 96);
            this.pBoxL12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL12.TabIndex = 11;
            this.pBoxL12.TabStop = false;
            this.pBoxL12.Tag = "L,12";
            this.pBoxL12.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL12.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL12.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL12.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR11
            // 
            this.pBoxR11.BackColor = System.Drawing.Color.Black;
            this.pBoxR11.ContextMenuStrip = this.cmsBmp;
            this.pBoxR11.Location = new System.Drawing.Point(73, 485);
            this.pBoxR11.Name = "pBoxR11";
            this.pBoxR11.Size = new System.Drawing.Size(72, 96);
            this.pBoxR11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR11.TabIndex = 10;
            this.pBoxR11.TabStop = false;
            this.pBoxR11.Tag = "R,11";
            this.pBoxR11.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR11.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR11.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR11.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL14
            // 
            this.pBoxL14.BackColor = System.Drawing.Color.Black;
            this.pBoxL14.ContextMenuStrip = this.cmsBmp;
            this.pBoxL14.Location = new System.Drawing.Point(151, 582);
            this.pBoxL14.Name = "pBoxL14";
            this.pBoxL14.Size = new System.Drawing.Size(72, 96);
            this.pBoxL14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL14.TabIndex = 14;
            this.pBoxL14.TabStop = false;
            this.pBoxL14.Tag = "L,14";
            this.pBoxL14.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL14.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL14.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL14.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL10
            // 
            this.pBoxL10.BackColor = System.Drawing.Color.Black;
            this.pBoxL10.ContextMenuStrip = this.cmsBmp;
            this.pBoxL10.Location = new System.Drawing.Point(151, 388);
            this.pBoxL10.Name = "pBoxL10";
            this.pBoxL10.Size = new System.Drawing.Size(72, 96);
            this.pBoxL10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL10.TabIndex = 9;
            this.pBoxL10.TabStop = false;
            this.pBoxL10.Tag = "L,10";
            this.pBoxL10.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL10.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL10.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL10.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL06
            // 
            this.pBoxL06.BackColor = System.Drawing.Color.Black;
            this.pBoxL06.ContextMenuStrip = this.cmsBmp;
            this.pBoxL06.Location = new System.Drawing.Point(151, 194);
            this.pBoxL06.Name = "pBoxL06";
            this.pBoxL06.Size = new System.Drawing.Size(72, 96);
            this.pBoxL06.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL06.TabIndex = 5;
            this.pBoxL06.TabStop = false;
            this.pBoxL06.Tag = "L,6";
            this.pBoxL06.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL06.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL06.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL06.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL15
            // 
            this.pBoxL15.BackColor = System.Drawing.Color.Black;
            this.pBoxL15.ContextMenuStrip = this.cmsBmp;
            this.pBoxL15.Location = new System.Drawing.Point(0, 679);
            this.pBoxL15.Name = "pBoxL15";
            this.pBoxL15.Size = new System.Drawing.Size(72, 96);
            this.pBoxL15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL15.TabIndex = 17;
            this.pBoxL15.TabStop = false;
            this.pBoxL15.Tag = "L,15";
            this.pBoxL15.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL15.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL15.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL15.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL08
            // 
            this.pBoxL08.BackColor = System.Drawing.Color.Black;
            this.pBoxL08.ContextMenuStrip = this.cmsBmp;
            this.pBoxL08.Location = new System.Drawing.Point(151, 291);
            this.pBoxL08.Name = "pBoxL08";
            this.pBoxL08.Size = new System.Drawing.Size(72, 96);
            this.pBoxL08.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL08.TabIndex = 7;
            this.pBoxL08.TabStop = false;
            this.pBoxL08.Tag = "L,8";
            this.pBoxL08.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL08.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL08.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL08.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL04
            // 
            this.pBoxL04.BackColor = System.Drawing.Color.Black;
            this.pBoxL04.ContextMenuStrip = this.cmsBmp;
            this.pBoxL04.Location = new System.Drawing.Point(151, 97);
            this.pBoxL04.Name = "pBoxL04";
            this.pBoxL04.Size = new System.Drawing.Size(72, 96);
            this.pBoxL04.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL04.TabIndex = 3;
            this.pBoxL04.TabStop = false;
            this.pBoxL04.Tag = "L,4";
            this.pBoxL04.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL04.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL04.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL04.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR13
            // 
            this.pBoxR13.BackColor = System.Drawing.Color.Black;
            this.pBoxR13.ContextMenuStrip = this.cmsBmp;
            this.pBoxR13.Location = new System.Drawing.Point(73, 582);
            this.pBoxR13.Name = "pBoxR13";
            this.pBoxR13.Size = new System.Drawing.Size(72, 96);
            this.pBoxR13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR13.TabIndex = 12;
            this.pBoxR13.TabStop = false;
            this.pBoxR13.Tag = "R,13";
            this.pBoxR13.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR13.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR13.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR13.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL02
            // 
            this.pBoxL02.BackColor = System.Drawing.Color.Black;
            this.pBoxL02.ContextMenuStrip = this.cmsBmp;
            this.pBoxL02.Location = new System.Drawing.Point(151, 0);
            this.pBoxL02.Name = "pBoxL02";
            this.pBoxL02.Size = new System.Drawing.Size(72, 96);
            this.pBoxL02.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL02.TabIndex = 1;
            this.pBoxL02.TabStop = false;
            this.pBoxL02.Tag = "L,2";
            this.pBoxL02.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL02.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL02.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL02.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL13
            // 
            this.pBoxL13.BackColor = System.Drawing.Color.Black;
            this.pBoxL13.ContextMenuStrip = this.cmsBmp;
            this.pBoxL13.Location = new System.Drawing.Point(0, 582);
            this.pBoxL13.Name = "pBoxL13";
            this.pBoxL13.Size = new System.Drawing.Size(72, 96);
            this.pBoxL13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL13.TabIndex = 13;
            this.pBoxL13.TabStop = false;
            this.pBoxL13.Tag = "L,13";
            this.pBoxL13.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL13.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL13.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL13.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL11
            // 
            this.pBoxL11.BackColor = System.Drawing.Color.Black;
            this.pBoxL11.ContextMenuStrip = this.cmsBmp;
            this.pBoxL11.Location = new System.Drawing.Point(0, 485);
            this.pBoxL11.Name = "pBoxL11";
            this.pBoxL11.Size = new System.Drawing.Size(72, 96);
            this.pBoxL11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL11.TabIndex = 10;
            this.pBoxL11.TabStop = false;
            this.pBoxL11.Tag = "L,11";
            this.pBoxL11.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL11.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL11.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL11.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR09
            // 
            this.pBoxR09.BackColor = System.Drawing.Color.Black;
            this.pBoxR09.ContextMenuStrip = this.cmsBmp;
            this.pBoxR09.Location = new System.Drawing.Point(73, 388);
            this.pBoxR09.Name = "pBoxR09";
            this.pBoxR09.Size = new System.Drawing.Size(72, 96);
            this.pBoxR09.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR09.TabIndex = 8;
            this.pBoxR09.TabStop = false;
            this.pBoxR09.Tag = "R,9";
            this.pBoxR09.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR09.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR09.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR09.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL09
            // 
            this.pBoxL09.BackColor = System.Drawing.Color.Black;
            this.pBoxL09.ContextMenuStrip = this.cmsBmp;
            this.pBoxL09.Location = new System.Drawing.Point(0, 388);
            this.pBoxL09.Name = "pBoxL09";
            this.pBoxL09.Size = new System.Drawing.Size(72, 96);
            this.pBoxL09.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL09.TabIndex = 8;
            this.pBoxL09.TabStop = false;
            this.pBoxL09.Tag = "L,9";
            this.pBoxL09.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL09.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL09.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL09.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR07
            // 
            this.pBoxR07.BackColor = System.Drawing.Color.Black;
            this.pBoxR07.ContextMenuStrip = this.cmsBmp;
            this.pBoxR07.Location = new System.Drawing.Point(73, 291);
            this.pBoxR07.Name = "pBoxR07";
            this.pBoxR07.Size = new System.Drawing.Size(72, 96);
            this.pBoxR07.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR07.TabIndex = 6;
            this.pBoxR07.TabStop = false;
            this.pBoxR07.Tag = "R,7";
            this.pBoxR07.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR07.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR07.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR07.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL07
            // 
            this.pBoxL07.BackColor = System.Drawing.Color.Black;
            this.pBoxL07.ContextMenuStrip = this.cmsBmp;
            this.pBoxL07.Location = new System.Drawing.Point(0, 291);
            this.pBoxL07.Name = "pBoxL07";
            this.pBoxL07.Size = new System.Drawing.Size(72, 96);
            this.pBoxL07.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL07.TabIndex = 6;
            this.pBoxL07.TabStop = false;
            this.pBoxL07.Tag = "L,7";
            this.pBoxL07.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL07.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL07.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL07.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR05
            // 
            this.pBoxR05.BackColor = System.Drawing.Color.Black;
            this.pBoxR05.ContextMenuStrip = this.cmsBmp;
            this.pBoxR05.Location = new System.Drawing.Point(73, 194);
            this.pBoxR05.Name = "pBoxR05";
            this.pBoxR05.Size = new System.Drawing.Size(72, 96);
            this.pBoxR05.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR05.TabIndex = 4;
            this.pBoxR05.TabStop = false;
            this.pBoxR05.Tag = "R,5";
            this.pBoxR05.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR05.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR05.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR05.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL05
            // 
            this.pBoxL05.BackColor = System.Drawing.Color.Black;
            this.pBoxL05.ContextMenuStrip = this.cmsBmp;
            this.pBoxL05.Location = new System.Drawing.Point(0, 194);
            this.pBoxL05.Name = "pBoxL05";
            this.pBoxL05.Size = new System.Drawing.Size(72, 96);
            this.pBoxL05.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL05.TabIndex = 4;
            this.pBoxL05.TabStop = false;
            this.pBoxL05.Tag = "L,5";
            this.pBoxL05.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL05.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL05.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL05.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR03
            // 
            this.pBoxR03.BackColor = System.Drawing.Color.Black;
            this.pBoxR03.ContextMenuStrip = this.cmsBmp;
            this.pBoxR03.Location = new System.Drawing.Point(73, 97);
            this.pBoxR03.Name = "pBoxR03";
            this.pBoxR03.Size = new System.Drawing.Size(72, 96);
            this.pBoxR03.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR03.TabIndex = 2;
            this.pBoxR03.TabStop = false;
            this.pBoxR03.Tag = "R,3";
            this.pBoxR03.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR03.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR03.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR03.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL03
            // 
            this.pBoxL03.BackColor = System.Drawing.Color.Black;
            this.pBoxL03.ContextMenuStrip = this.cmsBmp;
            this.pBoxL03.Location = new System.Drawing.Point(0, 97);
            this.pBoxL03.Name = "pBoxL03";
            this.pBoxL03.Size = new System.Drawing.Size(72, 96);
            this.pBoxL03.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL03.TabIndex = 2;
            this.pBoxL03.TabStop = false;
            this.pBoxL03.Tag = "L,3";
            this.pBoxL03.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL03.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL03.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL03.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxR01
            // 
            this.pBoxR01.BackColor = System.Drawing.Color.Black;
            this.pBoxR01.ContextMenuStrip = this.cmsBmp;
            this.pBoxR01.Location = new System.Drawing.Point(73, 0);
            this.pBoxR01.Name = "pBoxR01";
            this.pBoxR01.Size = new System.Drawing.Size(72, 96);
            this.pBoxR01.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxR01.TabIndex = 0;
            this.pBoxR01.TabStop = false;
            this.pBoxR01.Tag = "R,1";
            this.pBoxR01.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxR01.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxR01.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxR01.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pBoxL01
            // 
            this.pBoxL01.BackColor = System.Drawing.Color.Black;
            this.pBoxL01.ContextMenuStrip = this.cmsBmp;
            this.pBoxL01.Location = new System.Drawing.Point(0, 0);
            this.pBoxL01.Name = "pBoxL01";
            this.pBoxL01.Size = new System.Drawing.Size(72, 96);
            this.pBoxL01.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pBoxL01.TabIndex = 0;
            this.pBoxL01.TabStop = false;
            this.pBoxL01.Tag = "L,1";
            this.pBoxL01.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseDown);
            this.pBoxL01.MouseEnter += new System.EventHandler(this.pBox_MouseEnter);
            this.pBoxL01.MouseLeave += new System.EventHandler(this.pBox_MouseLeave);
            this.pBoxL01.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pBox_MouseUp);
            // 
            // pbHelp
            // 
            this.pbHelp.BackColor = System.Drawing.Color.Black;
            this.pbHelp.Image = ((System.Drawing.Image)(resources.GetObject("pbHelp.Image")));
            this.pbHelp.Location = new System.Drawing.Point(534, 280);
            this.pbHelp.Name = "pbHelp";
            this.pbHelp.Size = new System.Drawing.Size(316, 68);
            this.pbHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbHelp.TabIndex = 47;
            this.pbHelp.TabStop = false;
            this.pbHelp.Tag = "21";
            // 
            // toolStripStatusVideoLabel
            // 
            this.toolStripStatusVideoLabel.Font = new System.Drawing.Font("Arial", 12F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.toolStripStatusVideoLabel.ForeColor = System.Drawing.Color.LightGray;
            this.toolStripStatusVideoLabel.Name = "toolStripStatusVideoLabel";
            this.toolStripStatusVideoLabel.Size = new System.Drawing.Size(40, 18);
            this.toolStripStatusVideoLabel.Text = "Live";
            // 
            // TabFormLiveVideo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1026, 519);
            this.Controls.Add(this.panelMain);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.MinimumSize = new System.Drawing.Size(1008, 405);
            this.Name = "TabFormLiveVideo";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Live Video";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormVidelPanel_FormClosing);
            this.Load += new System.EventHandler(this.FormVidelPanel_Load);
            this.panelMain.ResumeLayout(false);
            this.panelMain.PerformLayout();
            this.pnlRight.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxR)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxL)).EndInit();
            this.pnlLeft.ResumeLayout(false);
            this.pnlBaseScreen.ResumeLayout(false);
            this.pnlScreen.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR14)).EndInit();
            this.cmsBmp.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR02)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR04)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR16)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR06)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR08)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL16)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR12)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR15)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL12)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR11)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL14)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL06)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL15)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL08)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL04)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR13)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL02)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL13)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL11)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR09)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL09)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR07)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL07)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR05)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL05)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR03)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL03)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxR01)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pBoxL01)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHelp)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.Button buttonMenu;
        internal System.Windows.Forms.PictureBox pictureBoxR;
        internal System.Windows.Forms.PictureBox pictureBoxL;
        internal System.Windows.Forms.Button buttonUp;
        internal System.Windows.Forms.Button buttonDown;
        internal System.Windows.Forms.Button buttonEsc;
        internal System.Windows.Forms.Button buttonEnt;
        private System.Windows.Forms.Panel panelMain;
        internal System.Windows.Forms.StatusStrip statusStripVideo;
        internal System.Windows.Forms.ToolStripStatusLabel toolStripStatusVideoLabel;
        private System.Windows.Forms.Panel pnlLeft;
        private System.Windows.Forms.ContextMenuStrip cmsBmp;
        private System.Windows.Forms.ToolStripMenuItem tsmiSaveAs;
        private System.Windows.Forms.ToolStripMenuItem tsmiCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmiCut;
        private System.Windows.Forms.ToolStripMenuItem tsmiClear;
        private System.Windows.Forms.ToolStripMenuItem tsmiClearAll;
        private System.Windows.Forms.Panel pnlRight;
        internal System.Windows.Forms.Button buttonArc;
        internal System.Windows.Forms.Button buttonSet;
        internal System.Windows.Forms.Button buttonHeat;
        internal System.Windows.Forms.Button buttonReset;
        internal System.Windows.Forms.Button buttonXY;
        private System.Windows.Forms.PictureBox pBoxR12;
        private System.Windows.Forms.PictureBox pBoxR11;
        private System.Windows.Forms.PictureBox pBoxR10;
        private System.Windows.Forms.PictureBox pBoxR09;
        private System.Windows.Forms.PictureBox pBoxR08;
        private System.Windows.Forms.PictureBox pBoxR07;
        private System.Windows.Forms.PictureBox pBoxR06;
        private System.Windows.Forms.PictureBox pBoxR05;
        private System.Windows.Forms.PictureBox pBoxR04;
        private System.Windows.Forms.PictureBox pBoxR03;
        private System.Windows.Forms.PictureBox pBoxR02;
        private System.Windows.Forms.PictureBox pBoxR01;
        private System.Windows.Forms.Panel pnlScreen;
        private System.Windows.Forms.PictureBox pBoxL12;
        private System.Windows.Forms.PictureBox pBoxL11;
        private System.Windows.Forms.PictureBox pBoxL10;
        private System.Windows.Forms.PictureBox pBoxL09;
        private System.Windows.Forms.PictureBox pBoxL08;
        private System.Windows.Forms.PictureBox pBoxL07;
        private System.Windows.Forms.PictureBox pBoxL06;
        private System.Windows.Forms.PictureBox pBoxL05;
        private System.Windows.Forms.PictureBox pBoxL04;
        private System.Windows.Forms.PictureBox pBoxL03;
        private System.Windows.Forms.PictureBox pBoxL02;
        private System.Windows.Forms.PictureBox pBoxL01;
        private System.Windows.Forms.PictureBox pBoxR14;
        private System.Windows.Forms.PictureBox pBoxR16;
        private System.Windows.Forms.PictureBox pBoxL16;
        private System.Windows.Forms.PictureBox pBoxR15;
        private System.Windows.Forms.PictureBox pBoxL14;
        private System.Windows.Forms.PictureBox pBoxL15;
        private System.Windows.Forms.PictureBox pBoxR13;
        private System.Windows.Forms.PictureBox pBoxL13;
        private System.Windows.Forms.Panel pnlBaseScreen;
        internal System.Windows.Forms.PictureBox pbHelp;
        internal System.Windows.Forms.CheckBox chkBoxRotation;
        internal System.Windows.Forms.Button btnStartStop;
    }
}
