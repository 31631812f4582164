/*
 * Shows a node's image and tracks its orientation in degrees. Set swaps the watched node and the
 * image, and a weak PropertyChangedEventManager subscription re-reads OrientationInDegrees
 * whenever the node raises an "Orientation" change, unless Next.ItemHelper is locked.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using IPSxCore;
using IPSxControls;
using System.Windows.Controls;

namespace IPSxDesigner
{
	public partial class ListIcon : CustomControl
	{
		public static readonly DependencyProperty NodeProperty = DependencyProperty.Register("Node", typeof(Node), typeof(ListIcon));

		public Node Node
		{
			get => (Node)GetValue(NodeProperty);
			set => SetValue(NodeProperty, value);
		}

		private int _orientation = 0;

		public int Orientation
		{
			get => _orientation;
			set
			{
				_orientation = value;
				OnPropertyChanged("Orientation");
			}
		}

		public ListIcon()
		{
			DataContext = this;
			InitializeComponent();
		}

		public void Set(Node node, ImageSource source)
		{
			// Unsubscribing from the previous node keeps a node that has been replaced from still
			// driving this icon.
			if (Node != null)
			{
				PropertyChangedEventManager.RemoveHandler(Node, OnPropertyChanged, string.Empty);
			}

			Node = node;
			// Clearing first means that passing the same source again still counts as a change to
			// the image.
			ctlImage.Source = null;
			ctlImage.Source = source;

			if (node == null) return;
			Orientation = node.OrientationInDegrees;
			// Removing before adding keeps a repeated Set with the same node from subscribing
			// twice.
			PropertyChangedEventManager.RemoveHandler(node, OnPropertyChanged, string.Empty);
			PropertyChangedEventManager.AddHandler(node, OnPropertyChanged, string.Empty);
		}

		private void Reload()
		{
			// A node flagged IsDirtyExternal keeps the orientation it last showed.
			if (Node == null || Node.IsDirtyExternal)
				return;

			Orientation = Node.OrientationInDegrees;
		}

		private void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
		{
			if (Next.ItemHelper.Locked)
				return;

			if (args.PropertyName != "Orientation")
				return;

			if (SystemVariables.FastMode)
				Dispatcher.BeginInvoke(new System.Action(Reload));
			else
				Reload();
		}
	}
}
