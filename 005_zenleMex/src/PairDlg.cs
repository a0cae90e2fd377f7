/*
 * Collects a pairing PIN for the device shown in a read-only box and passes it to subscribers
 * through events. Callers set the device text, which also resets the PIN to the configured
 * default, and then call ShowMe. Ok and Cancel raise their events and hide the form so it can be
 * shown again.
 */
using nt;
using System;
using System.Windows.Forms;

namespace zenleMex
{
	public class PairDlg : Form
	{
		System.ComponentModel.IContainer components;
        nt.Controls.Button btOk;
        nt.Controls.Button btCancel;
        System.Windows.Forms.Label lbEnterPin;
        nt.Controls.TextBox tbEnterPin;
        nt.Controls.TextBox tbDevice;
        public delegate void OkPairEventHandler(String pin);
        public delegate void CancelPairEventHandler();
        public event OkPairEventHandler okClicked;
        public event CancelPairEventHandler cancelClicked;

		public PairDlg()
		{
			InitializeComponent();
            // Runs after InitializeComponent because localizing and assigning the default and
            // cancel buttons need the controls to exist.
            nt.FormReader fReader = new nt.FormReader(this, false);
			fReader.LocalizeControls("bluetoothApp.xml", "pairform");
            fReader.SetDefaultButton(btOk);
            fReader.SetCancelButton(btCancel);
		}

        public void ShowMe()
        {
            if (!Visible)
            {
                Show();
            }

            BringToFront();
            tbEnterPin.Focus();
        }

        public void SetDeviceText(String newText)
        {
            tbDevice.Text = newText;
            // Every call replaces any PIN typed earlier with the default one.
            tbEnterPin.Text = BluetoothForm.options.localizationStrings.DefaultPIN;
        }

        void btOk_Click(object sender, System.EventArgs e)
        {
            if (okClicked != null)
            {
                okClicked(tbEnterPin.Text);
                // The box is cleared only after the handlers have run, so they receive the PIN
                // that was typed.
                tbEnterPin.Text = String.Empty;
            }

            Hide();
        }

        void btCancel_Click(object sender, System.EventArgs e)
        {
            if (cancelClicked != null)
            {
                tbEnterPin.Text = String.Empty;
                cancelClicked();
            }

            Hide();
        }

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

		private void InitializeComponent()
		{
            this.btOk = new nt.Controls.Button();
            this.btCancel = new nt.Controls.Button();
            this.lbEnterPin = new System.Windows.Forms.Label();
            this.tbEnterPin = new nt.Controls.TextBox();
            this.tbDevice = new nt.Controls.TextBox();
            this.SuspendLayout();
            // 
            // btOk
            // 
            this.btOk.Location = new System.Drawing.Point(17, 116);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(72, 20);
            this.btOk.TabIndex = 2;
            this.btOk.Text = "Ok";
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            // 
            // btCancel
            // 
            this.btCancel.Location = new System.Drawing.Point(166, 116);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(72, 20);
            this.btCancel.TabIndex = 3;
            this.btCancel.Text = "Cancel";
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            // 
            // lbEnterPin
            // 
            this.lbEnterPin.Location = new System.Drawing.Point(17, 49);
            this.lbEnterPin.Name = "lbEnterPin";
            this.lbEnterPin.Size = new System.Drawing.Size(126, 20);
            this.lbEnterPin.Text = "Enter pin";
            // 
            // tbEnterPin
            // 
            this.tbEnterPin.Location = new System.Drawing.Point(17, 72);
            this.tbEnterPin.Name = "tbEnterPin";
            this.tbEnterPin.Size = new System.Drawing.Size(185, 23);
            this.tbEnterPin.TabIndex = 1;
            // 
            // tbDevice
            // 
            this.tbDevice.Location = new System.Drawing.Point(17, 23);
            this.tbDevice.Name = "tbDevice";
            this.tbDevice.ReadOnly = true;
            this.tbDevice.Size = new System.Drawing.Size(221, 23);
            this.tbDevice.TabIndex = 0;
            // 
            // PairDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(368, 175);
            this.ControlBox = false;
            this.Controls.Add(this.tbDevice);
            this.Controls.Add(this.tbEnterPin);
            this.Controls.Add(this.lbEnterPin);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.btOk);
            this.Name = "PairDlg";
            this.Text = "PairDlg";
            this.ResumeLayout(false);

		}
	}
}
