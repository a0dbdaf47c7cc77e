using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;

public class PuzzleControlTests
{
	/// <summary>
	/// A puzzle of an 80 by 80 picture, whose tiles are 20 by 20, with the mouse a user would use.
	/// </summary>
	class Puzzle : PuzzleControl
	{
		public Puzzle(string filename) : base(filename) {}

		public string Status(int panel)
		{
			return Controls.OfType<StatusBar>().Single().Panels[panel].Text;
		}

		public string Button
		{
			get { return Controls.OfType<Button>().Single().Text; }
		}

		// Highlights the top-left block, whose centre is at (20, 20) on the board, then drags
		// from one board point to another.
		public void Drag(int fromX, int fromY, int toX, int toY)
		{
			int top = Controls.OfType<StatusBar>().Single().Height;
			OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, 5, top + 20, 0));
			OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, fromX, top + fromY, 0));
			OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, toX, top + toY, 0));
			OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, toX, top + toY, 0));
		}
	}

	static string Picture(string name)
	{
		string filename = Path.Combine(Path.GetTempPath(), name + ".jpg");
		using (Bitmap bitmap = new Bitmap(80, 80))
		{
			Graphics.FromImage(bitmap).FillRectangle(Brushes.SteelBlue, 0, 0, 40, 80);
			bitmap.Save(filename, ImageFormat.Jpeg);
		}
		return filename;
	}

	static Puzzle TurnedPuzzle()
	{
		Puzzle puzzle = new Puzzle(Picture("turned"));
		puzzle.Resume();
		// From the left of the centre to above it: a quarter turn clockwise.
		puzzle.Drag(5, 20, 20, 5);
		return puzzle;
	}

	static PuzzleControl Load(string text)
	{
		return new PuzzleControl(new MemoryStream(Encoding.UTF8.GetBytes(text)));
	}

	static string Save(PuzzleControl puzzle)
	{
		MemoryStream stream = new MemoryStream();
		puzzle.Serialize(stream);
		return Encoding.UTF8.GetString(stream.ToArray());
	}

	[Fact]
	public void NewGameShowsThePictureInPlaceInFourByFourTiles()
	{
		Puzzle puzzle = new Puzzle(Picture("garden"));
		Assert.True(puzzle.HasState);
		Assert.False(puzzle.Started);
		Assert.Equal("garden (4x4)", puzzle.Status(0));
		Assert.Equal("00:00:00", puzzle.Status(1));
		Assert.Equal("Start Puzzle", puzzle.Button);
		Assert.Equal(80, puzzle.Width);
		Assert.True(puzzle.Height > 80);
	}

	[Fact]
	public void StartPuzzleScramblesThenRunsTheTimer()
	{
		// The scramble's thread must hand the button back to the control's own thread.
		Control.CheckForIllegalCrossThreadCalls = true;
		Puzzle puzzle = new Puzzle(Picture("start"));
		puzzle.CreateControl();
		puzzle.Start();
		Button button = puzzle.Controls.OfType<Button>().Single();
		for (int i = 0 ; i < 100 && !button.Enabled ; i++)
		{
			Thread.Sleep(100);
			Application.DoEvents();
		}
		Assert.True(button.Enabled);
		Assert.Equal("Pause Timer", puzzle.Button);
		Assert.True(puzzle.Started);
	}

	[Fact]
	public void DraggingRoundABlockTurnsItClockwise()
	{
		string[] fields = Save(TurnedPuzzle()).Split('\0');
		// The top-left cell now shows the tile from below it, the one below shows the bottom-right.
		Assert.Equal(new[] { "0", "1", "1", "1" }, fields.Skip(5).Take(4));
	}

	[Fact]
	public void PressingOnTheBlocksCentreAndDraggingAwayDoesNotCrash()
	{
		Puzzle puzzle = new Puzzle(Picture("centre"));
		puzzle.Resume();
		puzzle.Drag(20, 20, 5, 20);
		Assert.True(puzzle.Started);
	}

	[Fact]
	public void SavedGameLoadsBackPaused()
	{
		PuzzleControl loaded = Load(Save(TurnedPuzzle()));
		Assert.True(loaded.HasState);
		Assert.True(loaded.Started);
		Assert.Equal("Resume Timer", loaded.Controls.OfType<Button>().Single().Text);
	}

	[Fact]
	public void UnsolvedGameIsCachedForTheNextStartAndASolvedOneRemovesIt()
	{
		TurnedPuzzle().CacheState();
		PuzzleControl cached = new PuzzleControl();
		Assert.True(cached.HasState);
		Assert.True(cached.Started);

		new Puzzle(Picture("solved")).CacheState();
		Assert.False(new PuzzleControl().HasState);
	}

	[Fact]
	public void FileThatIsNotAPuzzleOrWhosePictureIsGoneGivesNoGame()
	{
		Assert.False(Load("not a puzzle").HasState);
		Assert.False(Load(Save(TurnedPuzzle()).Replace("turned.jpg", "gone.jpg")).HasState);
	}
}
