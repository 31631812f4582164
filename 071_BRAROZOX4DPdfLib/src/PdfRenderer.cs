/*
 * Supplies an event payload carrying a page number and two thin generic collections: a
 * string-keyed table over Dictionary and an ordered list over List. Each keeps its storage private
 * and exposes it only through its methods and enumerators. The table returns default values for
 * missing keys instead of throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace BRAROZO.X4D.PdfLib {
  public class PageRenderedEventArgs : EventArgs {
    private int _PageNo;

    public PageRenderedEventArgs(int pageno) {
      this.PageNo = pageno;
    }

    public int PageNo {
      get { return _PageNo; }
      set { _PageNo = value; }
    }
  }

  /// <summary>
  /// Enumerating as T, or without a type, yields only the values. Enumerating as KeyValuePair
  /// yields keys together with values.
  /// </summary>
  internal class GHash<T> : IEnumerable<T>, IEnumerable, IEnumerable<KeyValuePair<string, T>> {
    private Dictionary<string, T> _GHash;

    IEnumerator IEnumerable.GetEnumerator() {
      return _GHash.Values.GetEnumerator();
    }

    IEnumerator<T> IEnumerable<T>.GetEnumerator() {
      return _GHash.Values.GetEnumerator();
    }

    IEnumerator<KeyValuePair<string, T>> IEnumerable<KeyValuePair<string, T>>.GetEnumerator() {
      return _GHash.GetEnumerator();
    }

    public GHash() {
      _GHash = new Dictionary<string, T>();
    }

    /* append */

    public void add(string key, T val) {
      // Dictionary.Add throws ArgumentException on a duplicate key, so use replace to overwrite an
      // entry.
      _GHash.Add(key, val);
    }

    /* replace */

    public void replace(string key, T val) {
      // A missing key is silently ignored, so replace never adds an entry.
      if (_GHash.ContainsKey(key))
        _GHash[key] = val;
    }

    /* lookup */

    public T lookup(string key) {
      if (_GHash.ContainsKey(key))
        return _GHash[key];

      // For reference types this is null, which cannot be told apart from a stored default value.
      return default(T);
    }

    /* remove */

    public T remove(string key) {
      if (_GHash.ContainsKey(key)) {
        T val = _GHash[key];
        _GHash.Remove(key);
        return val;
      }

      return default(T);
    }
  }

  [Serializable]
  internal class GList<T> : ICloneable, IEnumerable, IEnumerable<T> {
    private List<T> _GList;

    public GList() {
      _GList = new List<T>();
    }

    IEnumerator IEnumerable.GetEnumerator() {
      return _GList.GetEnumerator();
    }

    IEnumerator<T> IEnumerable<T>.GetEnumerator() {
      return _GList.GetEnumerator();
    }

    public void append(T p) {
      _GList.Add(p);
    }

    public void append(GList<T> list) {
      _GList.AddRange(list);
    }

    public void insert(int i, T p) {
      // Negative positions go to the front, but a position past the count still throws
      // ArgumentOutOfRangeException.
      if (i < 0)
        i = 0;
      _GList.Insert(i, p);
    }

    public T del(int i) {
      T val = _GList[i];
      _GList.RemoveAt(i);
      return val;
    }

    public void sort(IComparer<T> cmp) {
      _GList.Sort(cmp);
    }

    public void reverse() {
      _GList.Reverse();
    }

    public object Clone() {
      GList<T> cl = new GList<T>();

      // This is a shallow copy: the clone has its own list but shares the element references.
      cl.append(this);

      return cl;
    }

    public int getLength() {
      return _GList.Count;
    }

    public T get(int i) {
      return _GList[i];
    }
  }
}
