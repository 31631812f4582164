/*
 * Renders one entry of an item list, either as an image or video tile with a thumbnail or as a
 * folder label, and turns mouse input into selection through Next.ItemHelper and NodeSelection.
 * Set sizes the control from the item's bounds and subscribes to its property changes. Those
 * changes go to Refresh for look and selection state, to Reload to hand the item back to
 * Next.Generator, or to Render to show the new thumbnail. Reload, Render and Refresh each re-enter
 * themselves on the UI thread when called from another thread, and Render and Free share a lock on
 * the control.
 */
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using IPSxCore;
using Timer = IPSxCore.Timer;
using System.ComponentModel;
using System.IO;

namespace IPSxDesigner
{
	public partial class ListItem : UserControl
	{
		private Timer _timer;
		/// <summary>
		/// Shared by every instance and built once from PrimaryColorBrush: _brush0 at full opacity
		/// for strong highlight, _brush1 at 0.4 for soft highlight. Freezing them lets all
		/// instances share them.
		/// </summary>
		private static Brush _brush0, _brush1;
		private static Cursor _separateCursor;
		private bool _over;

		public Item Item { get; private set; }

		private static Cursor LoadCursor(string uri)
		{
			var info = Application.GetResourceStream(new System.Uri(uri, System.UriKind.Relative));
			return info == null ? null : new Cursor(info.Stream);
		}

		public static Cursor SeparateCursor
		{
			// Loaded lazily on first access and then cached; if the resource stream is missing the
			// result stays null and loading is retried on the next access.
			get => _separateCursor ?? (_separateCursor = LoadCursor("/IPSxResources;component/Cursors/separate.cur"));
		}

		public ListItem()
		{
			GetBrush(ref _brush0);
			GetBrush(ref _brush1, 0.4);
			InitializeComponent();
		}

		private void GetBrush(ref Brush brush, double opacity = 1)
		{
			if (brush != null) return;
			var primaryBrush = (SolidColorBrush)FindResource("PrimaryColorBrush");
			if (primaryBrush == null) return;
			brush = new SolidColorBrush(primaryBrush.Color) { Opacity = opacity };
			if (brush.CanFreeze)
				brush.Freeze();
		}

		private void OnMouseEnter(object sender, MouseEventArgs e)
		{
			_over = true;
			Next.ItemHelper.OnShowPopup(this, Item);
			Refresh();
		}

		private void OnMouseLeave(object sender, MouseEventArgs e)
		{
			_over = false;
			Next.ItemHelper.OnHidePopup(this, Item);
			Refresh();
		}

		private void OnPreviewMouseUp(object sender, MouseButtonEventArgs e)
		{
			// Completes a click that OnPreviewMouseDown deferred: an already selected item pressed
			// once is stored as the preview, and it is only reselected here on release.
			if (NodeSelection.Preview == null || NodeSelection.Preview.Item == null) return;
			var item = NodeSelection.Preview.Item;
			item.IsSelected = true;
			Next.ItemHelper.SelectItem(this, item, 1);
			Refresh();
			NodeSelection.Preview = null;
		}

		private void OnPreviewMouseDown(object sender, MouseButtonEventArgs e)
		{
			if (Item.Type != ItemType.Image && Item.Type != ItemType.Video) return;

			// Buttons other than left get past this check only for a single click on an unselected
			// item with no Ctrl or Shift key held. For example, a plain right-click on an
			// unselected item falls through to the last branch and selects it, while a right-click
			// on a selected item returns here.
			if (e.ChangedButton != MouseButton.Left && 
				(!(!Item.IsSelected &&
				 e.ClickCount <= 1 && !Keyboard.IsKeyDown(Key.LeftCtrl) && !Keyboard.IsKeyDown(Key.LeftShift) && !Keyboard.IsKeyDown(Key.RightCtrl)) || 
				 Keyboard.IsKeyDown(Key.RightShift))) return;

			// Ctrl toggles this item on its own; when the item ends up deselected, its node also
			// leaves NodeSelection.
			if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
			{
				Item.IsSelected = !Item.IsSelected;
				Next.ItemHelper.SelectItem(this, Item, e.ClickCount);

				if (!Item.IsSelected)
					NodeSelection.Remove(Item.Node);
				Refresh();
			}
			else if (Item.IsSelected && e.ClickCount == 1)
			{
				NodeSelection.Preview = Item.Node;
			}
			else
			{
				Item.IsSelected = true;
				Next.ItemHelper.SelectItem(this, Item, e.ClickCount);
				Refresh();
			}
		}

		public void Set(Item item)
		{
			Width = item.Right - item.Left;
			Height = item.Bottom - item.Top;
			// Detaching first keeps a repeated Set with the same item from subscribing twice.
			Next.ItemHelper.Detach(item, OnPropertyChanged);
			Next.ItemHelper.Attach(item, OnPropertyChanged);
			// A different item makes the control release the old item's image and subscription
			// before the old item is replaced.
			if (item != Item)
				Free();
			Item = item;
			DataContext = item.Node;
			ctlWait.Visibility = Visibility.Hidden;
			Refresh();
		}

		public void Free()
		{
			lock (this)
			{
				ctlImage.Set(null, null);
				Next.ItemHelper.Detach(Item, OnPropertyChanged);
			}
		}

		private void Reload()
		{
			if (!Dispatcher.CheckAccess())
			{
				Dispatcher.Invoke(new System.Action(Reload));
				return;
			}

			// Hands the item to Next.Generator again with false, after an orientation change.
			Next.Generator.Push(Item, false);
		}

		private void Render()
		{
			if (!Dispatcher.CheckAccess())
			{
				Dispatcher.Invoke(new System.Action(Render));
				return;
			}

			// The lock keeps Free from clearing the image while a thumbnail is being set.
			lock (this)
			{
				var img = Item.GetBestImage();
				if (img != null) ctlImage.Set(img.Node, Item.Thumbnail);

				ctlWait.Visibility = Visibility.Hidden;

				if (_timer != null)
					_timer.Enabled = false;
			}

			Refresh();
		}

		public void ForceRender()
		{
			Render();
		}

		private void Refresh()
		{
			if (!Dispatcher.CheckAccess())
			{
				Dispatcher.Invoke(new System.Action(Refresh));
				return;
			}

			var item = Item;
			var isFolder = item.Type != ItemType.Image && item.Type != ItemType.Video;
			var first = NodeSelection.IsFirst(Item.Node);

			// A selected item gets the full brush when it is hovered or first in NodeSelection,
			// and the faint brush otherwise. An unselected item is faint on hover and white
			// otherwise.
			if (Item.IsSelected)
				ctlItem.Background = _over || first ? _brush0 : _brush1;
			else
				ctlItem.Background = _over ? _brush1 : Brushes.White;

			ctlItem.Visibility = !isFolder ? Visibility.Visible : Visibility.Collapsed;
			ctlName.Text = Item.Name.Replace(System.Environment.NewLine, "");
			ctlName.Foreground = Item.IsSelected && first ? Brushes.White : Brushes.Black;

			ctlFolderText.Text = item.Name.Replace(System.Environment.NewLine, "");
			ctlFolder.Visibility = isFolder ? Visibility.Visible : Visibility.Collapsed;

			// The divider shows only on image or video items whose node is not the last one, and
			// only when split and merge are allowed.
			ctlDivider.Visibility = SystemVariables.AllowSplitMergeInViewer && !isFolder && !Item.Node.IsLast() ? Visibility.Visible : Visibility.Hidden;
		}

		private void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
		{
			if (Next.ItemHelper.Locked)
				return;

			if (args.PropertyName == "Name" ||
				args.PropertyName == "Layout" ||
			    args.PropertyName == "IsSelected" ||
			    args.PropertyName == "IsExpanded")
			{
				// In FastMode the update is posted to the dispatcher queue instead of running
				// inline.
				if (SystemVariables.FastMode)
					Dispatcher.BeginInvoke(new System.Action(Refresh));
				else
					Refresh();
			}
			else if (args.PropertyName == "Orientation")
			{
				if (SystemVariables.FastMode)
					Dispatcher.BeginInvoke(new System.Action(Reload));
				else
					Reload();
			}
			else if (args.PropertyName == "Thumbnail")
			{
				if (SystemVariables.FastMode)
					Dispatcher.BeginInvoke(new System.Action(Render));
				else
					Render();
			}
		}
	}
}
