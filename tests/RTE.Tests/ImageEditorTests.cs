/*
 * Checks Draw2d's geometry on a new bitmap, and checks that an image editor fragment requested
 * through the test web application shows none of a local file's picture.
 */
using System.Drawing;
using RTE.ImageEditor;
using Xunit;

public class ImageEditorTests
{
	[Fact]
	public void Rotate_cut_and_copy_work_on_a_new_image_without_resolution()
	{
		Draw2d image = new Draw2d(100, 50);
		image.RotateImage(30);
		// A 30-degree turn gives 100·cos30 + 50·sin30 = 111.6 and 100·sin30 + 50·cos30 = 93.3,
		// which round up to 112 by 94.
		Assert.Equal(new Size(112, 94), image.Image.Size);
		image.Cut(10, 10, 40, 30);
		Assert.Equal(new Size(40, 30), image.Image.Size);
		Assert.Equal(new Size(20, 10), image.Copy(0, 0, 20, 10).Size);
	}

	[Fact]
	public void Fragments_take_no_image_from_a_local_file()
	{
		using (WebHost web = new WebHost())
		using (Bitmap red = new Bitmap(20, 10))
		{
			using (Graphics g = Graphics.FromImage(red))
				g.Clear(Color.Red);
			string file = System.IO.Path.Combine(web.Root, "pic.png");
			red.Save(file, System.Drawing.Imaging.ImageFormat.Png);
			Assert.Equal("0", web.Send("GET", "test.axd", "job=draw&url=" + System.Uri.EscapeDataString(new System.Uri(file).AbsoluteUri)));
		}
	}
}
