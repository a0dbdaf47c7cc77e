/*
 * Example of DragListBox: two lists side by side. Select an item and drag it with the left button
 * onto the other list to move it there.
 */
using System.Drawing;
using System.Windows.Forms;

class DragListBoxExample : Form
{
	DragListBoxExample()
	{
		Text = "DragListBox example";
		ClientSize = new Size(330, 220);
		DragListBox left = new DragListBox();
		DragListBox right = new DragListBox();
		left.SetBounds(10, 10, 150, 200);
		right.SetBounds(170, 10, 150, 200);
		foreach (string fruit in new string[] { "Apple", "Banana", "Cherry" })
			left.AddItem(fruit);
		right.AddItem("Date");
		Controls.Add(left);
		Controls.Add(right);
	}

	static void Main()
	{
		Application.Run(new DragListBoxExample());
	}
}
