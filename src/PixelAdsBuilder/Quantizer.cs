/*
 * Reduces a bitmap to 8-bit indexed colour: Quantize reads every pixel as an integer, hands the
 * whole array to BuildPalette, then asks IndexOf for each pixel's palette slot. GrayscaleQuantizer
 * uses a fixed grey ramp, while OctreeQuantizer builds a colour tree in BuildPalette that IndexOf
 * walks again, so IndexOf only works for colours the last BuildPalette saw.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// Quantizer class
////
/// <summary>
/// Turns a picture into an 8-bit indexed one: a subclass builds the palette from the pixels and
/// then names the palette index of each pixel. Alpha is ignored.
/// </summary>
public abstract class Quantizer
{
	protected abstract Color[] BuildPalette(int[] pixels);
	protected abstract int IndexOf(int rgb);

	public Bitmap Quantize(Bitmap source)
	{
		int w = source.Width;
		int h = source.Height;
		int[] pixels = new int[w * h];
		// Drawing onto a 32bpp ARGB copy lets any source format be read as one int per pixel,
		// 0xAARRGGBB.
		using(Bitmap copy = new Bitmap(w, h, PixelFormat.Format32bppArgb))
		{
			using(Graphics g = Graphics.FromImage(copy))
			{
				g.DrawImage(source, new Rectangle(0, 0, w, h), 0, 0, w, h, GraphicsUnit.Pixel);
			}
			BitmapData src = copy.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
			for(int y = 0; y < h; y++)
			{
				// Rows are copied one at a time using Stride, the byte distance between rows in
				// the locked buffer.
				Marshal.Copy(new IntPtr(src.Scan0.ToInt64() + (long)y * src.Stride), pixels, y * w, w);
			}
			copy.UnlockBits(src);
		}

		Color[] palette = BuildPalette(pixels);
		Bitmap result = new Bitmap(w, h, PixelFormat.Format8bppIndexed);
		// Bitmap.Palette returns a copy, so the edited entries only take effect when assigned
		// back.
		ColorPalette pal = result.Palette;
		for(int i = 0; i < pal.Entries.Length; i++)
		{
			pal.Entries[i] = i < palette.Length ? palette[i] : Color.Black;
		}
		result.Palette = pal;

		BitmapData dst = result.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
		byte[] line = new byte[w];
		for(int y = 0; y < h; y++)
		{
			for(int x = 0; x < w; x++)
			{
				// Alpha is masked off here; the result is cast to a byte, so indices must stay in
				// 0 to 255.
				line[x] = (byte)IndexOf(pixels[y * w + x] & 0xFFFFFF);
			}
			// 8bpp rows are padded to a multiple of four bytes, so a 10-pixel row has a stride of
			// 12 and each row is copied separately.
			Marshal.Copy(line, 0, new IntPtr(dst.Scan0.ToInt64() + (long)y * dst.Stride), w);
		}
		result.UnlockBits(dst);
		return result;
	}
}

/////////////////////////////////////////////////////////////////////////////
// GrayscaleQuantizer class
////
/// <summary>
/// 256 greys; each pixel takes the grey of its luminance.
/// </summary>
public class GrayscaleQuantizer : Quantizer
{
	protected override Color[] BuildPalette(int[] pixels)
	{
		Color[] palette = new Color[256];
		for(int i = 0; i < 256; i++)
		{
			palette[i] = Color.FromArgb(i, i, i);
		}
		return palette;
	}

	protected override int IndexOf(int rgb)
	{
		int r = (rgb >> 16) & 0xFF;
		int g = (rgb >> 8) & 0xFF;
		int b = rgb & 0xFF;
		// Weights of 299, 587 and 114 per thousand, plus 500 to round to nearest: pure red gives
		// (76245 + 500) / 1000 = 76, and white gives 255.
		return (r * 299 + g * 587 + b * 114 + 500) / 1000;
	}
}

/////////////////////////////////////////////////////////////////////////////
// OctreeQuantizer class
////
/// <summary>
/// An octree of the picture's colours, maxColorBits levels deep: each level splits on one more
/// bit of red, green and blue. While it has more than maxColors leaves, the deepest node whose
/// children are leaves is merged into one leaf with their average colour. The leaves are the
/// palette.
/// </summary>
public class OctreeQuantizer : Quantizer
{
	private class Node
	{
		public Node[] Children = new Node[8];
		public bool IsLeaf;
		public long Red, Green, Blue, Count;
		public int Index;
	}

	private int _maxcolors;
	private int _maxcolorbits;
	private Node _root;
	private int _leaves;
	private ArrayList[] _levels;

	public OctreeQuantizer(int maxColors, int maxColorBits)
	{
		_maxcolors = maxColors;
		_maxcolorbits = maxColorBits;
	}

	/// <summary>
	/// Picks a child 0 to 7 from bit 7 minus level of red, green and blue; for 0xFF8000 at level 0
	/// the top bits are 1, 1, 0, giving 6.
	/// </summary>
	private static int Branch(int rgb, int level)
	{
		int shift = 7 - level;
		return (((rgb >> (16 + shift)) & 1) << 2) | (((rgb >> (8 + shift)) & 1) << 1) | ((rgb >> shift) & 1);
	}

	private void Add(int rgb)
	{
		Node node = _root;
		for(int level = 0; !node.IsLeaf; level++)
		{
			int i = Branch(rgb, level);
			if(node.Children[i] == null)
			{
				Node child = new Node();
				// A new node at depth maxColorBits is a leaf; shallower ones are listed by depth
				// so Reduce can find them.
				child.IsLeaf = level + 1 == _maxcolorbits;
				if(child.IsLeaf) _leaves++;
				else _levels[level + 1].Add(child);
				node.Children[i] = child;
			}
			node = node.Children[i];
		}
		node.Red += (rgb >> 16) & 0xFF;
		node.Green += (rgb >> 8) & 0xFF;
		node.Blue += rgb & 0xFF;
		node.Count++;
	}

	private void Reduce()
	{
		int level = _maxcolorbits - 1;
		while(_levels[level].Count == 0) level--;
		ArrayList list = _levels[level];
		Node node = (Node)list[list.Count - 1];
		list.RemoveAt(list.Count - 1);
		for(int i = 0; i < 8; i++)
		{
			Node child = node.Children[i];
			if(child == null) continue;
			node.Red += child.Red;
			node.Green += child.Green;
			node.Blue += child.Blue;
			node.Count += child.Count;
			node.Children[i] = null;
			// Merging k children lowers the leaf count by k - 1 once the increment below runs; a
			// node with one child changes nothing, so BuildPalette keeps reducing.
			_leaves--;
		}
		node.IsLeaf = true;
		_leaves++;
	}

	private void Collect(Node node, ArrayList palette)
	{
		if(node.IsLeaf)
		{
			// Depth-first walk in child order fixes each leaf's palette index, which IndexOf later
			// reaches by the same branch path.
			node.Index = palette.Count;
			palette.Add(Color.FromArgb((int)(node.Red / node.Count), (int)(node.Green / node.Count), (int)(node.Blue / node.Count)));
			return;
		}
		foreach(Node child in node.Children)
		{
			if(child != null) Collect(child, palette);
		}
	}

	protected override Color[] BuildPalette(int[] pixels)
	{
		_root = new Node();
		_leaves = 0;
		_levels = new ArrayList[_maxcolorbits];
		for(int i = 0; i < _maxcolorbits; i++) _levels[i] = new ArrayList();
		_levels[0].Add(_root);
		foreach(int argb in pixels)
		{
			Add(argb & 0xFFFFFF);
			while(_leaves > _maxcolors) Reduce();
		}
		ArrayList palette = new ArrayList();
		Collect(_root, palette);
		return (Color[])palette.ToArray(typeof(Color));
	}

	protected override int IndexOf(int rgb)
	{
		Node node = _root;
		for(int level = 0; !node.IsLeaf; level++)
		{
			node = node.Children[Branch(rgb, level)];
		}
		return node.Index;
	}
}
/////////////////////////////////////////////////////////////////////////////
}
