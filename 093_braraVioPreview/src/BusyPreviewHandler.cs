namespace braraVio.Preview
{
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	/// Displays a busy indicator until content is ready.
	/// </summary>
	public class BusyPreviewHandler : PreviewHandler
	{
		#region Constructors and Destructors

		/// <summary>
		/// Initialises a new instance of the <see cref="BusyPreviewHandler"/> class.
		/// </summary>
		public BusyPreviewHandler()
		{
			this.InitializeComponent();
		}

		#endregion

		#region Methods

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <remarks>
		/// Disposes the designer components, then calls the Dispose method in the base class.
		/// </remarks>
		/// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose( bool disposing )
		{
			// The container is only created when designer components need one, so it may still be
			// null here.
			if( disposing && this.components != null )
			{
				this.components.Dispose();
			}

			// Runs even when disposing is false, so the base class always releases its own
			// resources.
			base.Dispose(disposing);
		}

		/// <summary>
		/// Layout stays suspended until the picture box is fully set up; docking it to fill keeps
		/// the image centred on white at any pane size.
		/// </summary>
		private void InitializeComponent()
		{
			var resources = new ComponentResourceManager(typeof(BusyPreviewHandler));
			this.BusyPictureBox = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.BusyPictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// BusyPictureBox
			// 
			this.BusyPictureBox.BackColor = System.Drawing.Color.White;
			this.BusyPictureBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.BusyPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("BusyPictureBox.Image")));
			this.BusyPictureBox.InitialImage = null;
			this.BusyPictureBox.Location = new System.Drawing.Point(0, 0);
			this.BusyPictureBox.Name = "BusyPictureBox";
			this.BusyPictureBox.Size = new System.Drawing.Size(350, 311);
			this.BusyPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.BusyPictureBox.TabIndex = 0;
			this.BusyPictureBox.TabStop = false;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.BusyPictureBox);
			this.Name = "BusyPreviewHandler";
			this.Size = new System.Drawing.Size(350, 311);
			((System.ComponentModel.ISupportInitialize)(this.BusyPictureBox)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion

		#region Instance Variables

		/// <summary>
		/// Container for the designer components.
		/// </summary>
		private IContainer components;

		private PictureBox BusyPictureBox;

		#endregion
	}
}
