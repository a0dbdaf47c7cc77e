/*
 * Runs one game: it draws a picture's tiles in the order held by a nested PuzzleState, highlights
 * the two-by-two block under the mouse, and turns that block when the pointer is dragged round its
 * centre. PuzzleState owns the tile map, turn count and timer, and converts to and from
 * null-separated text used for save files and for the game cached in isolated storage. Every
 * constructor sets state before ConstructObjectFromState builds the view from it. The button
 * scrambles on a thread pool thread, animating each random turn, then starts the timer.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Text;
using System.Threading;
using System.IO;
using System.IO.IsolatedStorage;
using System.Net;

public partial class PuzzleControl : Control
{
	private PuzzleState state;
	string name;
	int size;

	Size sizePiece;
	Point puzzleStart;
	Bitmap[,] pieces;
	StatusBar status;
	StatusBarPanel timePanel;
	Button startStop;
	System.Windows.Forms.Timer timer;

	/// <summary>
	/// Positions along which a turning block's pieces travel; DrawTransition picks one index per
	/// piece, a quarter of the array apart.
	/// </summary>
	Point[] animTrack;

	Point boxPoint;
	bool drawBox;
	bool turning;
	int startingAngle;

	Bitmap offscreenBitmap;
	Graphics offscreenGraphics;
	Graphics onscreenGraphics;

	public bool HasState 
	{
		get {
			return (state != null);
		}
	}

	public PuzzleControl(Stream stream) 
	{
		try 
		{
			// Deserialize gives null for text that does not parse, leaving HasState false so the
			// form discards this control.
			state = Deserialize(stream);
			if (HasState)
			{
				ConstructObjectFromState();
			
				// Pause sets the button caption to Resume Timer and stops the timer if the loaded
				// state had it running.
				Pause();
			}
		} 
		catch (FileNotFoundException)
		{
			state = null;
		}
	}
	public PuzzleControl() 
	{
		state = null;
		this.name = null;
		size = 0;

		try 
		{
			// An IOException while reading the cache leaves state null.
			state = GetCachedPuzzle();
		}
		catch (IOException)
		{}

		try 
		{
			// A WebException or FileNotFoundException while building the view discards the cached
			// state, so the control ends up without state.
			if (HasState) 
			{
				ConstructObjectFromState();
				
				Pause();
			} 
		}
		catch (WebException)
		{
			state = null;
		}
		catch (FileNotFoundException)
		{
			state = null;
		}

	}

	public PuzzleControl(string filename) 
	{
		state = null;
		WebCtor(filename);		
	}

	private PuzzleState Deserialize(Stream stream) 
	{
		StreamReader sr = new StreamReader(stream);
		String str = sr.ReadToEnd();
		PuzzleState ps = null;
		try 
		{		
			ps = PuzzleState.Parse(str);
		}
		catch (FormatException) {}

		return ps;
	}
	
	public void Serialize(Stream stream)
	{
		StreamWriter sw = new StreamWriter(stream);
		sw.Write(state.ToString());
		sw.Flush();
	}

	public void WebCtor(string filename)
	{
		if (!HasState)
		{
			// New games are always four by four and start solved; Scramble shuffles them later.
			state = new PuzzleState(4, filename);

			ConstructObjectFromState();
		}
	}

	public void Reset(string filename) 
	{
		state = null;
		name = null;
		size = 0;
		WebCtor(filename);

		Invalidate();
	}

	public void CacheState() 
	{
		// Started means unsolved, so an unscrambled puzzle is not cached and any older cache is
		// removed.
		if (Started)
		{
			Pause();
			CreateCachedPuzzle();
		}
		else
			DeleteCachedPuzzle();
	}

	public void Start() 
	{
		// The scramble runs off the UI thread; the button stays disabled until AsyncScramble
		// finishes and starts the timer.
		ThreadPool.QueueUserWorkItem(new WaitCallback(AsyncScramble));
		startStop.Enabled = false;
	}

	public void Pause() 
	{
		startStop.Text = "Resume Timer";
		if (!state.Stopped)
			state.StopTimer();
	}
	
	public void Resume() 
	{
		startStop.Text = "Pause Timer";
		if (state.Stopped)
			state.StartTimer();
	}

	public bool Started 
	{ 
		get { return !state.Solved; }
	}

	private void ConstructObjectFromState() 
	{
		size = state.Size;

		boxPoint = Point.Empty;
		drawBox = false;
		turning = false;

		StringBuilder sb = new StringBuilder(Path.GetFileNameWithoutExtension(state.Filename));
		string strSize = Convert.ToString(size);
		sb.AppendFormat(" ({0}x{1})", strSize, strSize);
		name = sb.ToString();

		DissectBitmap(state.Filename);
		ArrangeComponents();
		SetupSizeState();
	}

	private void ArrangeComponents() 
	{
		if (status != null)
			status.Dispose();
		status = new StatusBar();
		status.Dock = DockStyle.Top;
		status.SizingGrip = false;
		status.ShowPanels = true;
		status.Panels.Add(name);

		timePanel = status.Panels.Add("00:00:00");
		
		if (startStop != null)
			startStop.Dispose();
		startStop = new Button();
		startStop.Text = "Start Puzzle";
		startStop.Dock = DockStyle.Bottom;
		startStop.Click += new EventHandler(OnButtonClicked);
		startStop.MouseMove += new MouseEventHandler(OnButtonMouseMove);

		if (timer != null)
			timer.Dispose();
		timer = new System.Windows.Forms.Timer();
		timer.Interval = 500;
		timer.Start();
		timer.Tick += new EventHandler(OnTimer);

		Controls.Add(startStop);
		Controls.Add(status);

		BackColor = SystemColors.Control;
	}

	protected override void Dispose(bool disposing)
	{
		// The timer is no child control, so it goes with the control here.
		if (disposing && timer != null)
			timer.Dispose();
		base.Dispose(disposing);
	}

	protected override void OnPaint(PaintEventArgs e) 
	{
		RedrawPuzzle(e.Graphics);
	}

	private void RedrawPuzzle(Graphics g) 
	{
		for (int x = 0 ; x < size ; x++) 
		{
			for (int y = 0 ; y < size ; y++)
			{
				// The lock is shared with ShowScramble, so a repaint cannot interleave with a
				// scramble animation step.
				lock (this) 
				{
					DrawPiece(g, new Point(x, y));
				}
			}
		}
		
		DrawBox(g);
	}
	
	private void DrawPiece(Graphics g, Point piece) 
	{
		Point pt = Point.Empty;
		pt.X += puzzleStart.X + piece.X * sizePiece.Width;
		pt.Y += puzzleStart.Y + piece.Y * sizePiece.Height;

		// The cell at piece shows the source tile whose coordinates the state stores there.
		Image source = 	pieces[state[piece.X, piece.Y].X, state[piece.X, piece.Y].Y];
		g.DrawImage(source, new Rectangle(pt, sizePiece));
	} 


	private void DrawBox(Graphics g) 
	{
		if (drawBox) 
		{
			// The rectangle spans two cells each way, inset by one pixel and shrunk by three so
			// the three-pixel pen stays inside the block.
			Rectangle r = new Rectangle(puzzleStart.X + boxPoint.X * sizePiece.Width + 1,
				puzzleStart.Y + boxPoint.Y * sizePiece.Height + 1,
				sizePiece.Width * 2 - 3, sizePiece.Height * 2 - 3);
			
			using (Pen pen = new Pen(Color.Gold, 3))
				g.DrawRectangle(pen, r);
		}
	}

	// *** Current save state methods

	private void DeleteCachedPuzzle() 
	{
		try 
		{
			IsolatedStorageFile isf = IsolatedStorageFile.GetUserStoreForAssembly();
			isf.DeleteFile("CachedPuzzle.pzl");
		}
		catch (IsolatedStorageException) {}
	}
	
	private void CreateCachedPuzzle() 
	{
		IsolatedStorageFile isf = IsolatedStorageFile.GetUserStoreForAssembly();

		// FileMode.Create replaces any earlier cache, so only the latest unfinished game is kept.
		Stream stream = new IsolatedStorageFileStream("CachedPuzzle.pzl",
			FileMode.Create, isf);
		try 
		{
			Serialize(stream);
		}
		finally 
		{
			stream.Close();
		}
	}
	
	private PuzzleState GetCachedPuzzle()
	{
		IsolatedStorageFile isf = IsolatedStorageFile.GetUserStoreForAssembly();

		Stream stream = new IsolatedStorageFileStream("CachedPuzzle.pzl",
			FileMode.Open, isf);
		try 
		{
			return Deserialize(stream);
		}
		finally 
		{
			stream.Close();
		}
	}

	// *** Mouse input methods

	protected override void OnMouseLeave(EventArgs e)
	{
		// (500, 500) is a fixed far point; when its cell lies beyond the last two-by-two position,
		// drawBox turns false and no highlight is drawn.
		UpdateBox(new Point(500, 500));
		base.OnMouseLeave(e);
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		if (!state.Stopped)
			if (!turning)
				UpdateBox(new Point(e.X, e.Y));
			else 
			{
				// While turning, the drag is measured as a pseudo-angle difference and animated
				// live; the map only changes on mouse up.
				int angle = CalculatePseudoAngle(new Point(e.X, e.Y));
				int distance = CalculateTransition(angle);
				DrawTransition(boxPoint, distance);
			}
		Focus();
		base.OnMouseMove(e);
	}

	private int CalculateTransition(int angle)
	{
		// distance from angle we started
		int startingDifference = startingAngle - angle;
		// Wraps into 0 to 99; e.g. start 10 and now 90 gives -80, then 20, a fifth of a turn
		// clockwise.
		if (startingDifference < 0)
			startingDifference += 100;
		return startingDifference;
	}

	private int CalculatePseudoAngle(Point p)
	{
		// get the two points we're dealing with
		Point mid = boxPoint;
		mid.X += 1;
		mid.Y += 1;
		mid.X *= sizePiece.Width;
		mid.Y *= sizePiece.Height;
		// mid is the block centre, the shared corner of its four cells, one cell right and down
		// from boxPoint.
		mid += (Size)puzzleStart;

		double dx = p.X - mid.X;
		double dy = p.Y - mid.Y;

		double dist = Math.Sqrt(dx * dx + dy * dy);
		// The centre itself has no direction and counts as straight below it.
		double rad = dist == 0 ? 0 : Math.Asin(dx / dist);
		// Asin alone only separates left from right, so points above the centre are mirrored;
		// after the shift, left maps to about 0, below 25, right 50, above 75, so the value falls
		// as the pointer moves clockwise on screen.
		if (p.Y < mid.Y)
			rad = 3.2 - rad;
		rad += 1.6;

		// Scales the roughly 0 to 6.34 radian range onto 0 to 100.
		return (int)(rad * 100 / 6.34);
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		// A drag only starts while a full block is highlighted.
		if (drawBox)
		{
			turning = true;

			startingAngle = CalculatePseudoAngle(new Point(e.X, e.Y));
		}
		base.OnMouseDown (e);
	}

	protected override void OnMouseUp(MouseEventArgs e)
	{
		if (turning) 
		{
			turning = false;
			int angle = CalculatePseudoAngle(new Point(e.X, e.Y));
			int distance = CalculateTransition(angle);

			// to do some rounding, we move the numbers up by 12:
			distance += 12;
			distance %= 100;
			// and then figure out how far we've turned.  
			if (distance > 24 && distance < 50)
				state.Turn(boxPoint, true);
			else if (distance > 49 && distance < 75)
			{
				state.Turn(boxPoint, true);
				state.Turn(boxPoint, true);
			}
			else if (distance > 74)
				state.Turn(boxPoint, false);

			UpdateBox(new Point(e.X, e.Y), true);

			if (state.Solved)
				MessageBox.Show("Solved!");
		}
		base.OnMouseUp (e);
	}

	private void UpdateBox(Point p) 
	{
		UpdateBox(p, false);
	}
	private void UpdateBox(Point p, bool alwaysUpdate) 
	{
		// first, calculate which logical point we're under:
		p -= (Size)puzzleStart;
		p.X /= sizePiece.Width;
		p.Y /= sizePiece.Height;
		// A pointer on the far right or bottom edge yields size, clamped back to the last cell.
		if (p.X == size)
			p.X -= 1;
		if (p.Y == size)
			p.Y -= 1;

		// now, see which of the two logical points contained is closer in
		// each dimension:
		if (!drawBox)
			boxPoint = Point.Empty;

		// move in the x direction
		int origin = boxPoint.X;
		// The origin walks one cell at a time until the pointer's column is the origin or the one
		// after, so the box moves only when the pointer leaves it; e.g. origin 0 and cell 3 stop
		// at 2.
		int step = Math.Sign(p.X - boxPoint.X);
		while (p.X != origin && p.X != (origin + 1)) 
		{
			origin += step;
		}
		p.X = origin;

		// move in the y direction:
		origin = boxPoint.Y;
		step = Math.Sign(p.Y - boxPoint.Y);
		while (p.Y != origin && p.Y != (origin + 1)) 
		{
			origin += step;
		}
		p.Y = origin;

		// and now see if we moved:
		if (alwaysUpdate || (p != boxPoint && drawBox)) 
		{
			// clear out the old box:
			Point t = boxPoint;

			DrawPiece(onscreenGraphics, t);
			t.X += 1;
			DrawPiece(onscreenGraphics, t);
			t.Y += 1;
			DrawPiece(onscreenGraphics, t);
			t.X -= 1;
			DrawPiece(onscreenGraphics, t);
		}

		// A block needs one more row and column, so the highlight shows only when its origin is
		// below size - 1 both ways.
		drawBox = (p.X < (size - 1)) && (p.Y < (size - 1));
		boxPoint = p;
		DrawBox(onscreenGraphics);
	}

	// *** Control event methods

	private void OnTimer(Object sender, EventArgs e) 
	{
		// The first eight characters of the TimeSpan text are hh:mm:ss; fractions are dropped.
		timePanel.Text = state.Time.ToString().Substring(0, 8);
	}
	
	private void OnButtonMouseMove(Object sender, MouseEventArgs e) 
	{
		(sender as Control).Focus();	
	}
		
	private void OnButtonClicked(Object sender, EventArgs e) 
	{		
		// Before scrambling the puzzle is solved, so the click scrambles; afterwards it toggles
		// pause and resume.
		if (!Started)
			Start();
		else if (state.Stopped)
			Resume();
		else
			Pause();
	}

	// ** Asynchronous methods
	
	private void AsyncScramble(Object obj) 
	{
		state.Scramble(new PuzzleState.ScrambleCallback(ShowScramble));
		// The timer starts only after the scramble, so animation time is not counted. The button
		// belongs to the control's thread, so both steps run there.
		Invoke(new MethodInvoker(delegate {
			Resume();	// so our time counts properly
			startStop.Enabled = true;
		}));
	}
	
	private void ShowScramble(Point box, bool clockwise) 
	{
		lock (this) 
		{
			// Each turn is shown as 25 frames: clockwise steps degree 1 to 25, counter-clockwise
			// 99 down to 75, a quarter of the 100-unit circle either way.
			if (clockwise) 
			{ 
				// run through the clockwise motions
				for (int i = 1 ; i <= 25 ; i++ ) 
					DrawTransition(box, i);
			}
			else 
			{
				for (int i = 1 ; i <= 25 ; i++ ) 
					DrawTransition(box, 100 - i);
			}
		}
	}
	
	private void DrawTransition(Point box, int degree) 
	{
		offscreenGraphics.FillRectangle(SystemBrushes.Control, 0, 0,
			offscreenBitmap.Width, offscreenBitmap.Height);

		int count = animTrack.Length;
		int offset = count / 4;
		// Degree 0 to 99 picks a track index; e.g. with 40 positions degree 25 gives spot 10, and
		// the other pieces sit at 20, 30 and 0.
		int spot = degree * count / 100;

		// the corner
		Image part = pieces[state[box.X, box.Y].X, state[box.X, box.Y].Y];
		offscreenGraphics.DrawImage(part, new Rectangle(animTrack[spot], sizePiece));
		
		part = pieces[state[box.X + 1, box.Y].X, state[box.X + 1, box.Y].Y];
		offscreenGraphics.DrawImage(part,  new Rectangle(animTrack[(spot + offset) 
																		% count], sizePiece));

		part = pieces[state[box.X + 1, box.Y + 1].X, state[box.X + 1, box.Y + 1].Y];
		offscreenGraphics.DrawImage(part, new Rectangle(animTrack[(spot + offset * 2) 
																		% count], sizePiece));

		part = pieces[state[box.X, box.Y + 1].X, state[box.X, box.Y + 1].Y];
		offscreenGraphics.DrawImage(part, new Rectangle(animTrack[(spot + offset * 3) 
																		% count], sizePiece));

		Point pt = new Point(puzzleStart.X + box.X * sizePiece.Width,
			puzzleStart.Y + box.Y * sizePiece.Height);
		onscreenGraphics.DrawImage(offscreenBitmap,
			new Rectangle(pt, offscreenBitmap.Size));
	}

	// Private classes

	private class PuzzleState
	{
		private int size;
		/// <summary>
		/// map[x, y] holds the source tile coordinates shown at cell (x, y); the puzzle is solved
		/// when every cell holds its own coordinates.
		/// </summary>
		private Point[,] map;
		private TimeSpan extraTime;
		/// <summary>
		/// DateTime.MinValue marks a stopped timer; extraTime holds time from earlier running
		/// spells.
		/// </summary>
		private DateTime startTime;
		private int turnCount;
		private string filename;


		private PuzzleState() {}

		public PuzzleState(int size, string filename) 
		{
			map = new Point[size, size];
			for (int x = 0 ; x < size ; x++) 
			{
				for (int y = 0 ; y < size ; y++) 
				{
					map[x, y].X = x;
					map[x, y].Y = y;
				}
			}

			this.size = size;
			this.filename = filename; 

			extraTime = TimeSpan.Zero;
			startTime = DateTime.MinValue;
			turnCount = 0;
	
		}

		public static PuzzleState Parse(string str) 
		{
			try 
			{
				// Fields are read in the order ToString writes them, the map column by column.
				PuzzleState ps = new PuzzleState();

				int index = 0;
				int terminator = 0;
				ps.filename = ExtractElement(str, ref terminator, ref index);
				ps.size = int.Parse(ExtractElement(str, ref terminator, ref index));
				ps.map = new Point[ps.size, ps.size];
				ps.startTime = DateTime.Parse(ExtractElement(str, ref terminator, ref index));
				ps.extraTime = TimeSpan.Parse(ExtractElement(str, ref terminator, ref index));
				ps.turnCount = int.Parse(ExtractElement(str, ref terminator, ref index));
	
				for(int x = 0 ; x < ps.size ; x++) 
				{
					for (int y = 0 ; y < ps.size ; y++) 
					{
						ps.map[x,y].X = int.Parse(ExtractElement(str, ref terminator, ref index));
						ps.map[x,y].Y = int.Parse(ExtractElement(str, ref terminator, ref index));
					}
				}
	

				return ps;
			}
			catch (IndexOutOfRangeException e)
			{
				// Running past the last separator surfaces as IndexOutOfRangeException and is
				// reported as FormatException; a bad number raises FormatException directly.
				throw new FormatException("String is not a valid Puzzle State", e);
			}
		}

		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append(filename);
			// Every field, including the last, ends with a null character, which ExtractElement
			// relies on.
			sb.Append('\0');
			sb.Append(size);
			sb.Append('\0');
			sb.Append(startTime.ToString());
			sb.Append('\0');
			sb.Append(extraTime.ToString());
			sb.Append('\0');
			sb.Append(turnCount);
			sb.Append('\0');
			
			for (int x = 0 ; x < size ; x++) 
			{
				for (int y = 0 ; y < size ; y++) 
				{
					sb.Append(map[x,y].X);
					sb.Append('\0');
					sb.Append(map[x,y].Y);
					sb.Append('\0');
				}
			}

			return sb.ToString();
		}

		public int Size 
		{
			get {
				return size;
			}
		}

		public string Filename
		{
			get {
				return filename;
			}
		}

		public void StartTimer() 
		{
			if (!Stopped)
				throw new System.InvalidOperationException("Timer already started");

			startTime = DateTime.Now;
		}

		public void StopTimer() 
		{
			if (Stopped)
				throw new System.InvalidOperationException("Timer already stopped");
			
			// Each running spell is added to extraTime, so Time stays correct across any number of
			// pauses.
			extraTime += DateTime.Now - startTime;
			startTime = DateTime.MinValue;
		}

		public bool Stopped 
		{
			get {
				return startTime == DateTime.MinValue;
			}
		}

		public TimeSpan Time 
		{
			get {
				return extraTime + (Stopped ? TimeSpan.Zero : DateTime.Now - startTime);
			}
		}

		public void Turn(Point pt, bool clockwise) 
		{
			// Only origins below size - 1 have a full block; e.g. in a 4 grid the origin can be 0
			// to 2.
			if (pt.X >= (size  - 1) || pt.Y >= (size - 1))
				throw new System.InvalidOperationException("Can't turn this element");
				
			Point p1 = map[pt.X, pt.Y];
			// Clockwise on screen: top-left takes bottom-left, bottom-left takes bottom-right,
			// bottom-right takes top-right, and top-right takes the old top-left.
			if (clockwise) 
			{
				map[pt.X, pt.Y] = map[pt.X, pt.Y + 1];
				map[pt.X, pt.Y + 1] = map[pt.X + 1, pt.Y + 1];
				map[pt.X + 1, pt.Y + 1] = map[pt.X + 1, pt.Y];
				map[pt.X + 1, pt.Y] = p1;
			}
			else 
			{
				map[pt.X, pt.Y] = map[pt.X + 1, pt.Y];
				map[pt.X + 1, pt.Y] = map[pt.X + 1, pt.Y + 1];
				map[pt.X + 1, pt.Y + 1] = map[pt.X, pt.Y + 1];
				map[pt.X, pt.Y + 1] = p1;
			}

			turnCount++;
		}

		public Point this[int x, int y] 
		{
			get {
				return map[x, y];
			}
		}

		public int TurnCount
		{
			get {
				return turnCount;
			}
		}

		public bool Solved 
		{
			get {
				for (int x = 0 ; x < size ; x++) 
				{
					for (int y = 0 ; y < size ; y++) 
					{
						if (map[x, y].X != x || map[x, y].Y != y)
							return false;
					}
				}
				return true;
			}
		}

		public delegate void ScrambleCallback(Point box, bool clockwise);
		public void Scramble(ScrambleCallback callback) 
		{
			Random rand = new Random();
			// Makes size squared random turns, e.g. 16 for a 4 grid; rand.Next(size - 1) keeps
			// each origin a valid block.
			for (int i = 0 ; i < size*size ; i++) 
			{
				int x = rand.Next(size - 1);
				int y = rand.Next(size - 1);
				bool clockwise = rand.Next(2) == 0;
				Point p = new Point(x, y);
				// The callback runs before Turn so the animation starts from the pieces' old
				// places.
				if (callback != null)
					callback(p, clockwise);
				Turn(p, clockwise);
			}
			turnCount = 0;
		}

		private static string ExtractElement(string str, ref int terminator, ref int index) 
		{
			// Scans from terminator to the next null, returns the text since index, and moves both
			// past it.
			while(str[terminator] != '\0') 
				terminator++;
			
			string result = str.Substring(index, terminator - index);
			index = terminator = terminator + 1;
			return result;
		}
	}
}
