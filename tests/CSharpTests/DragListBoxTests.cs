/*
 * Drives DragListBox's drop handling without a mouse or real drag: the List subclass calls its
 * protected OnDragEnter and OnDragDrop directly, and DragItem builds the control's private drag
 * payload by reflection.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

public class DragListBoxTests
{
	class List : DragListBox
	{
		public DragEventArgs Drop(object data)
		{
			DragEventArgs e = new DragEventArgs(new DataObject(data), 0, 0, 0, DragDropEffects.Move, DragDropEffects.None);
			OnDragEnter(e);
			// Drops only when DragEnter accepted a move, as a real drag would.
			if (e.Effect == DragDropEffects.Move)
				OnDragDrop(e);
			return e;
		}
	}

	// What the source list hands to DoDragDrop when an item is dragged from it.
	static object DragItem(DragListBox sender, object item)
	{
		Type type = typeof(DragListBox).GetNestedType("DragItem", BindingFlags.NonPublic);
		object data = Activator.CreateInstance(type, true);
		// GetField without binding flags finds only public fields, so item and sender have to be
		// public on the nested type.
		type.GetField("item").SetValue(data, item);
		type.GetField("sender").SetValue(data, sender);
		return data;
	}

	[Fact]
	public void DroppedItemIsAppendedToTheTarget()
	{
		List left = new List();
		List right = new List();
		left.AddItem("Apple");
		right.AddItem("Date");
		Assert.Equal(DragDropEffects.Move, right.Drop(DragItem(left, "Apple")).Effect);
		Assert.Equal(new object[] { "Date", "Apple" }, right.Items.Cast<object>());
	}

	[Fact]
	public void DataThatIsNotADragListBoxItemIsRefused()
	{
		List right = new List();
		Assert.Equal(DragDropEffects.None, right.Drop("Apple").Effect);
		Assert.Empty(right.Items);
	}
}
