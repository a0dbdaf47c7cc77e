/*
 * The rest of PuzzleControl: cuts the picture into tiles and sizes the board, the animation track
 * and the drawing surfaces from them.
 */
using System.Drawing;

public partial class PuzzleControl
{
	private void DissectBitmap(string filename)
	{
		// A missing picture throws FileNotFoundException, which the constructors catch.
		using (Bitmap bitmap = (Bitmap)Image.FromFile(filename))
		{
			sizePiece = new Size(bitmap.Width / size, bitmap.Height / size);
			pieces = new Bitmap[size, size];
			for (int x = 0 ; x < size ; x++)
				for (int y = 0 ; y < size ; y++)
					pieces[x, y] = bitmap.Clone(new Rectangle(x * sizePiece.Width,
						y * sizePiece.Height, sizePiece.Width, sizePiece.Height), bitmap.PixelFormat);
		}
	}

	private void SetupSizeState()
	{
		puzzleStart = new Point(0, status.Height);
		Size = new Size(sizePiece.Width * size,
			status.Height + sizePiece.Height * size + startStop.Height);

		// Four sides of steps clockwise round a two-by-two block, from the top-left cell's place.
		int steps = 25;
		animTrack = new Point[steps * 4];
		for (int i = 0 ; i < steps ; i++)
		{
			int dx = sizePiece.Width * i / steps;
			int dy = sizePiece.Height * i / steps;
			animTrack[i] = new Point(dx, 0);
			animTrack[i + steps] = new Point(sizePiece.Width, dy);
			animTrack[i + steps * 2] = new Point(sizePiece.Width - dx, sizePiece.Height);
			animTrack[i + steps * 3] = new Point(0, sizePiece.Height - dy);
		}

		offscreenBitmap = new Bitmap(sizePiece.Width * 2, sizePiece.Height * 2);
		offscreenGraphics = Graphics.FromImage(offscreenBitmap);
		onscreenGraphics = CreateGraphics();
	}
}
