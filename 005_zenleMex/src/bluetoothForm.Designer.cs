namespace zenleMex
{
    partial class BluetoothForm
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
            this.btRefresh = new nt.Controls.Button();
            this.chkBTOnOff = new nt.Controls.CheckBox();
            this.lsDevices = new nt.Controls.ListBox();
            this.lbDevices = new System.Windows.Forms.Label();
            this.btPair = new nt.Controls.Button();
            this.btUnpair = new nt.Controls.Button();
            this.btnOK = new nt.Controls.Button();
            this.BT_ShowBluetoothInfo = new nt.Controls.Button();
            this.SuspendLayout();
            //
            // btRefresh
            //
            this.btRefresh.Location = new System.Drawing.Point(12, 29);
            this.btRefresh.Name = "btRefresh";
            this.btRefresh.Size = new System.Drawing.Size(60, 20);
            this.btRefresh.TabIndex = 2;
            this.btRefresh.Text = "Scan";
            this.btRefresh.Click += new System.EventHandler(this.btRefresh_Click);
            //
            // chkBTOnOff
            //
            this.chkBTOnOff.Location = new System.Drawing.Point(12, 3);
            this.chkBTOnOff.Name = "chkBTOnOff";
            this.chkBTOnOff.Size = new System.Drawing.Size(147, 20);
            this.chkBTOnOff.TabIndex = 0;
            this.chkBTOnOff.Text = "Bluetooth On Off";
            //
            // lsDevices
            //
            this.lsDevices.Location = new System.Drawing.Point(12, 72);
            this.lsDevices.Name = "lsDevices";
            this.lsDevices.Size = new System.Drawing.Size(326, 210);
            this.lsDevices.TabIndex = 1;
            this.lsDevices.GotFocus += new System.EventHandler(this.lsDevices_GotFocus);
            this.lsDevices.SelectedIndexChanged += new System.EventHandler(this.lsDevices_SelectedIndexChanged);
            //
            // lbDevices
            //
            this.lbDevices.Location = new System.Drawing.Point(12, 52);
            this.lbDevices.Name = "lbDevices";
            this.lbDevices.Size = new System.Drawing.Size(100, 20);
            this.lbDevices.Text = "Devices";
            //
            // btPair
            //
            this.btPair.Location = new System.Drawing.Point(14, 284);
            this.btPair.Name = "btPair";
            this.btPair.Size = new System.Drawing.Size(72, 20);
            this.btPair.TabIndex = 4;
            this.btPair.Text = "Pair";
            this.btPair.Click += new System.EventHandler(this.btPair_Click);
            //
            // btUnpair
            //
            this.btUnpair.Location = new System.Drawing.Point(92, 284);
            this.btUnpair.Name = "btUnpair";
            this.btUnpair.Size = new System.Drawing.Size(67, 20);
            this.btUnpair.TabIndex = 5;
            this.btUnpair.Text = "Unpair";
            this.btUnpair.Click += new System.EventHandler(this.btUnpair_Click);
            //
            // btnOK
            //
            this.btnOK.Location = new System.Drawing.Point(126, 310);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 20);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            //
            // BT_ShowBluetoothInfo
            //
            this.BT_ShowBluetoothInfo.Location = new System.Drawing.Point(177,284);
            this.BT_ShowBluetoothInfo.Name = "BT_ShowBluetoothInfo";
            this.BT_ShowBluetoothInfo.Size = new System.Drawing.Size(161, 20);
            this.BT_ShowBluetoothInfo.TabIndex = 9;
            this.BT_ShowBluetoothInfo.Text = "show Bluetooth info";
            this.BT_ShowBluetoothInfo.Click += new System.EventHandler(this.BT_ShowBluetoothInfo_Click);
            //
            // BluetoothForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(368, 342);
            this.ControlBox = false;
            this.Controls.Add(this.BT_ShowBluetoothInfo);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btUnpair);
            this.Controls.Add(this.btPair);
            this.Controls.Add(this.lbDevices);
            this.Controls.Add(this.lsDevices);
            this.Controls.Add(this.chkBTOnOff);
            this.Controls.Add(this.btRefresh);
            this.Name = "BluetoothForm";
            this.Text = "BluetoothForm";
            this.ResumeLayout(false);
        }

        #endregion

        private nt.Controls.Button btRefresh;
        private nt.Controls.CheckBox chkBTOnOff;
        private nt.Controls.ListBox lsDevices;
        private System.Windows.Forms.Label lbDevices;
        private nt.Controls.Button btPair;
        private nt.Controls.Button btUnpair;
        private nt.Controls.Button btnOK;
        private nt.Controls.Button BT_ShowBluetoothInfo;
    }
}
