// Stands in for the product's missing core IPSxCore: the tree base of the model (parent, name, icon, change notification).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Media;

namespace IPSxCore
{
    public partial interface IHierarchicalData
    {
        IHierarchicalData Parent { get; set; }
        string DisplayName { get; set; }
    }

    public partial class HierarchicalData : IHierarchicalData, INotifyPropertyChanged
    {
        private IHierarchicalData _parent;
        /// <summary>Setting the parent moves the item out of the old parent collection and into the new one.</summary>
        public virtual IHierarchicalData Parent
        {
            get { return _parent; }
            set
            {
                if (ReferenceEquals(_parent, value)) return;
                var old = _parent as IChildList;
                _parent = value;
                if (old != null) old.RemoveChild(this);
                var now = value as IChildList;
                if (now != null) now.AddChild(this);
                OnPropertyChanged("Parent");
            }
        }
        public virtual string DisplayName { get; set; }
        public virtual string Name { get; set; }
        public virtual Guid Id { get; set; }
        public virtual ImageSource Icon { get { return null; } }
        public virtual ImageSource WarningOverlay { get { return null; } }
        public event PropertyChangedEventHandler PropertyChanged;
        public virtual System.Collections.IList Children { get; } = new ObservableCollection<object>();
        protected void OnPropertyChanged<TValue>(System.Linq.Expressions.Expression<Func<TValue>> property)
        {
            OnPropertyChanged(((System.Linq.Expressions.MemberExpression)property.Body).Member.Name);
        }
        protected virtual void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }

    internal interface IChildList
    {
        void AddChild(object item);
        void RemoveChild(object item);
    }

    public partial class HierarchicalDataCollection<T> : HierarchicalData, IList<T>, INotifyCollectionChanged, IChildList where T : class
    {
        void IChildList.AddChild(object item) { var t = item as T; if (t != null && !_items.Contains(t)) Add(t); }
        void IChildList.RemoveChild(object item) { var t = item as T; if (t != null) Remove(t); }
        public delegate void OnDelete(IHierarchicalData data);
        private readonly List<T> _items = new List<T>();
        public event NotifyCollectionChangedEventHandler CollectionChanged;
        public override IList Children { get { return _items; } }
        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e) { CollectionChanged?.Invoke(this, e); }
        public T this[int index] { get { return _items[index]; } set { _items[index] = value; } }
        public int Count { get { return _items.Count; } }
        public bool IsReadOnly { get { return false; } }
        public virtual void Add(T item) { Insert(_items.Count, item); }
        public void Insert(int index, T item)
        {
            _items.Insert(index, item);
            var h = item as IHierarchicalData; if (h != null && h.Parent != this) h.Parent = this;
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item, index));
        }
        public bool Remove(T item)
        {
            int i = _items.IndexOf(item); if (i < 0) return false;
            RemoveAt(i); return true;
        }
        public void RemoveAt(int index)
        {
            T item = _items[index]; _items.RemoveAt(index);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, item, index));
        }
        public void Clear() { _items.Clear(); OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset)); }
        public bool Contains(T item) { return _items.Contains(item); }
        /// <summary>Moves the item at oldIndex to newIndex.</summary>
        public void Move(int oldIndex, int newIndex)
        {
            T item = _items[oldIndex]; _items.RemoveAt(oldIndex); _items.Insert(newIndex, item);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Move, item, newIndex, oldIndex));
        }
        public int IndexOf(T item) { return _items.IndexOf(item); }
        public void CopyTo(T[] array, int arrayIndex) { _items.CopyTo(array, arrayIndex); }
        public IEnumerator<T> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }
    }
}
