namespace zenleMex
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	/// <summary>
	/// This module offers the user a chance to change the Bluetooth name of the Vario 40
	/// </summary>
	public class BTNameDlg : Form
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.Label lblBTName;

		private System.Windows.Forms.Label lblBtAddress;
		private nt.Controls.TextBox txtBTName;
		private nt.Controls.Button btnOK;
		private nt.Controls.TextBox txtBTAddress;
        internal System.Windows.Forms.Button Btcancel;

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
            this.lblBTName = new System.Windows.Forms.Label();
            this.txtBTName = new nt.Controls.TextBox();
            this.btnOK = new nt.Controls.Button();
            this.lblBtAddress = new System.Windows.Forms.Label();
            this.txtBTAddress = new nt.Controls.TextBox();
            this.Btcancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblBTName
            // 
            this.lblBTName.Location = new System.Drawing.Point(3, 19);
            this.lblBTName.Name = "lblBTName";
            this.lblBTName.Size = new System.Drawing.Size(154, 20);
            this.lblBTName.Text = "Device Bluetooth name:";
            // 
            // txtBTName
            // 
            this.txtBTName.Location = new System.Drawing.Point(23, 42);
            this.txtBTName.Name = "txtBTName";
            this.txtBTName.Size = new System.Drawing.Size(262, 23);
            this.txtBTName.TabIndex = 1;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(44, 125);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 20);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            // 
            // lblBtAddress
            // 
            this.lblBtAddress.Location = new System.Drawing.Point(4, 72);
            this.lblBtAddress.Name = "lblBtAddress";
            this.lblBtAddress.Size = new System.Drawing.Size(166, 20);
            this.lblBtAddress.Text = "Device Bluetooth Address:";
            // 
            // txtBTAddress
            // 
            this.txtBTAddress.Location = new System.Drawing.Point(23, 96);
            this.txtBTAddress.Name = "txtBTAddress";
            this.txtBTAddress.ReadOnly = true;
            this.txtBTAddress.Size = new System.Drawing.Size(262, 23);
            this.txtBTAddress.TabIndex = 5;
            // 
            // Btcancel
            // 
            this.Btcancel.Location = new System.Drawing.Point(159, 125);
            this.Btcancel.Name = "Btcancel";
            this.Btcancel.Size = new System.Drawing.Size(78, 20);
            this.Btcancel.TabIndex = 12;
            this.Btcancel.Text = "cancel";
            // 
            // BTNameDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(306, 156);
            this.ControlBox = false;
            this.Controls.Add(this.Btcancel);
            this.Controls.Add(this.txtBTAddress);
            this.Controls.Add(this.lblBtAddress);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.txtBTName);
            this.Controls.Add(this.lblBTName);
            this.Name = "BTNameDlg";
            this.Text = "BTNameDlg";
            this.ResumeLayout(false);

		}
		#endregion

		public BTNameDlg()
		{
			//
			// Required for Windows Form Designer support
			//
            InitializeComponent();
            //
            // Applies the localized strings.
            //
            nt.FormReader reader = new nt.FormReader(this, false);
            reader.LocalizeControls("bluetoothApp.xml","nameform");
            reader.SetDefaultButton(this.btnOK);
            reader.SetCancelButton(this.Btcancel);
            //
            // Add event handlers
            //
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);			
            this.Btcancel.Click += new System.EventHandler(this.Btcancel_Click);
		}

		/// <summary>
		/// Applies a changed Bluetooth name and hides the dialog box.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnOK_Click(object sender, System.EventArgs e)
		{	
			//only tries to change the Bluetooth name if the new name differs from the old one
				  if (VarioLib.Bluetooth.LocalName!=txtBTName.Text)
				  {
					  try
					  {
					  //changes the Vario's Bluetooth name
					      nt.Braille.Busy.start(BluetoothForm.options.localizationStrings.ChangingBtName);
						  // The busy notice starts before the setter so it is on screen while the
						  // new name is applied; whether or not the setter throws, the dialog
						  // still hides below.
						  VarioLib.Bluetooth.LocalName =txtBTName.Text;	  
					  }
					  catch (System.Exception) 
					  { 
					  }
					  nt.Braille.Busy.stop();
				  }
			  // Hide keeps the form instance alive, so ShowBTName can show the same dialog again.
			  this.Hide();

		}

		private void Btcancel_Click(object sender, System.EventArgs e)
		{
			this.Hide();
		}
        
		/// <summary>
		/// Displays the Enter Bluetooth name form. 
		/// </summary>
		public void ShowBTName(string BTName,string BTAddress)
		{
			//shows Enter Bluetooth name form if it is not visible yet
			if (!Visible)  
			{
				this.Show();
			}
			// An already visible dialog is not shown again but is still raised above other
			// windows.
			this.BringToFront();
			// Each call overwrites the text fields, so anything typed during an earlier cancelled
			// visit is replaced by the values passed in.
			txtBTName.Text = BTName;
            txtBTAddress.Text=BTAddress;
	        txtBTName.Focus();
		}

   
	}
}
