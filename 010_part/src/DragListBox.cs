/*
 * Moves a selected item between list boxes of this type: a left-button drag wraps it in a
 * DragItem, the target appends it on drop, and the source removes it only when the drag returns
 * Move.
 */
using System.Windows.Forms;
using System.Data;

public class DragListBox : ListBox
{
	public DragListBox()  
	{
		this.AllowDrop = true;
	}
	public void AddItem(string item)
	{
		this.Items.Add (item);
	}

	protected override void OnDragEnter(DragEventArgs drgevent) 
	{
		// Other data keeps the default None effect, so no drop happens.
		if (drgevent.Data.GetDataPresent(typeof(DragItem))) 
			drgevent.Effect = DragDropEffects.Move;
	}

	// attach DragDrop event handler to dragListBox
	protected override void OnDragDrop(DragEventArgs drgevent) 
	{
		DragItem data = (DragItem) drgevent.Data.GetData(typeof(DragItem));
		this.Items.Add(data.item);
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		int index = this.SelectedIndex;
		if(index != -1 && (e.Button & MouseButtons.Left) == MouseButtons.Left)
		{
			DragItem data = new DragItem();
			data.item = this.Items[index];
			data.sender = this;

			// Blocks until the drop ends, so the index read beforehand is the one removed.
			DragDropEffects effect = DoDragDrop(data, DragDropEffects.Move); // start dragging

			if(effect == DragDropEffects.Move)
				this.Items.RemoveAt(index); // remove original if move completed
		}
		base.OnMouseMove(e);
	}

	class DragItem
	{
		public object item;
		public DragListBox sender;
	}
}
