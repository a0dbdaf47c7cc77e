/*
 * Hosts the puzzle in a window with a Game menu. The form holds at most one PuzzleControl at a
 * time and swaps it through UseNewPuzzle when a new game is picked from the pictures beside the
 * executable or loaded from a .pzl file. A control that ended up with no state is dropped. Saving
 * writes the current control's state to a chosen file, and closing the form asks the control to
 * keep or discard its cached copy.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

class App
{
	// Program's entry point:
	
	public static void Main() 
	{
		// Run a form:
		Application.Run(new PuzzleForm());
	}
}

class PuzzleForm : Form
{
	private MenuItem saveMenu;

	// The control that can run a puzzle:
	private PuzzleControl puzzle;

	public PuzzleForm()
	{
		// Make a Menu with my File operations:
		Menu = new MainMenu();
		MenuItem m = Menu.MenuItems.Add("Game");
		
		m.Popup += new EventHandler(OnSavePopup);
			
		GenerateNewSubMenu(m.MenuItems.Add("New"));
		m.MenuItems.Add("Load...",  new EventHandler(OnLoad));
		saveMenu = m.MenuItems.Add("Save...", new EventHandler(OnSave));
		m.MenuItems.Add("Exit", new EventHandler(OnExit));

		// Setup the form for child control:
		FormBorderStyle = FormBorderStyle.FixedSingle;
		Text = "PuzzlePix!";

		puzzle = null;
		// The parameterless control restores the cached unfinished game; with no usable cache it
		// has no state and the form starts empty.
		UseNewPuzzle(new PuzzleControl());
	}
	
	private void GenerateNewSubMenu(Menu menu)
	{
		string path = Path.GetDirectoryName(System.Reflection.Assembly.
			GetExecutingAssembly().Location);
		
		string[] filenames = Directory.GetFiles(path, "*.jpg");
		// Each picture becomes one New item captioned with its name minus extension; the item
		// keeps the full path for OnNew.
		foreach (string filename in filenames)
			menu.MenuItems.Add(new FilenameMenuItem(filename, new EventHandler(OnNew)));
	}

	protected override void OnClosed(EventArgs e) 
	{
		// An unsolved game is paused and cached for the next session; otherwise the cached copy is
		// deleted.
		if (puzzle != null)
			puzzle.CacheState();
	}

	// Menu item event handling: 
			
	private void OnExit(Object sender, EventArgs e)
	{ 
		Close();
	}
		
	private void OnNew(Object sender, EventArgs e)
	{
		FilenameMenuItem f = (sender as FilenameMenuItem);
		UseNewPuzzle(new PuzzleControl(f.Filename));
	}
	
	private void OnLoad(Object sender, EventArgs e) 
	{ 
		if (puzzle != null)
			puzzle.Pause();

		Stream stream = GetLoadStream();
		if (stream != null)
			UseNewPuzzle(new PuzzleControl(stream));
	}

	private void OnSave(Object sender, EventArgs e) 
	{
		// Pausing first stops the timer, so the saved file holds the elapsed time and reopens
		// paused.
		puzzle.Pause();

		Stream stream = GetSaveStream();
		if (stream != null) 
		{
			try 
			{
				puzzle.Serialize(stream);
			}
			finally
			{
				stream.Close();
			}
		}
	}

	private void OnSavePopup(Object sender, EventArgs e)
	{
		// Save is enabled only while a puzzle exists and is unsolved, checked each time the menu
		// opens.
		bool value = false;
		if (puzzle != null)
			value =	puzzle.Started;
		saveMenu.Enabled = value;
	}

	private Stream GetLoadStream() 
	{
		Stream stream = null;

		OpenFileDialog fd = new OpenFileDialog();
		fd.Filter = "Puzzle files (*.pzl)|*.pzl";
		// A SecurityException from this setting is swallowed, so the dialog still opens without
		// it.
		try 
		{
			fd.RestoreDirectory = true;
		}
		catch (System.Security.SecurityException) {}
		if (fd.ShowDialog() == DialogResult.OK)
			stream = fd.OpenFile();
		return stream;
	}
	private Stream GetSaveStream() 
	{
		Stream stream = null;
		
		SaveFileDialog fd = new SaveFileDialog();
		fd.Filter = "Puzzle files (*.pzl)|*.pzl";
		try 
		{
			fd.RestoreDirectory = true;
		}
		catch (System.Security.SecurityException) {}
		if (fd.ShowDialog() == DialogResult.OK)
			stream = fd.OpenFile();
		return stream;
	}

	

	private void UseNewPuzzle(PuzzleControl puzzle)
	{
		// A control whose state failed to load is ignored, leaving the current game in place; an
		// unsolved current game needs a Yes before it is replaced.
		if (puzzle.HasState) {
			if (this.puzzle != null) 
			{
				if (this.puzzle.Started) 
				{
					DialogResult dr = MessageBox.Show("Are you sure you wish to cancel the game in progress?", "PuzzlePix Alert", MessageBoxButtons.YesNo);
					if (dr != DialogResult.Yes)
						return;
				}
				Controls.Remove(this.puzzle);
				this.puzzle.Dispose();
			}

			this.puzzle = puzzle;
			Controls.Add(puzzle);
			ClientSize = puzzle.Size;
		}
	}
}

class FilenameMenuItem : MenuItem
{
	string filename;
	public FilenameMenuItem(string filename, EventHandler e) :
		base(Path.GetFileNameWithoutExtension(filename), e)
	{
		this.filename = filename;
	}

	public string Filename
	{
		get {
			return filename;
		}
	}

}
