using System;
using System.Drawing;
using System.Windows.Forms;

namespace TurboBrowser
{
	/// <summary>
	/// Full-screen image viewer opened by LaunchObject, which sets the image, the caption and the
	/// size. A click or any key closes it.
	/// </summary>
	public class frmDisplayImage : Form
	{
		public PictureBox pictureBox1 = new PictureBox();
		public Label label1 = new Label();

		public frmDisplayImage()
		{
			FormBorderStyle = FormBorderStyle.None;
			StartPosition = FormStartPosition.Manual;
			BackColor = Color.Black;
			KeyPreview = true;
			pictureBox1.Dock = DockStyle.Fill;
			label1.Dock = DockStyle.Top;
			label1.ForeColor = Color.White;
			Controls.Add(pictureBox1);
			Controls.Add(label1);
			KeyDown += delegate { Close(); };
			Click += delegate { Close(); };
			pictureBox1.Click += delegate { Close(); };
			label1.Click += delegate { Close(); };
		}
	}
}
