namespace Zendelor.XClassify.CLIX.Config.MatchResult {
	using System;
	using System.Collections;
	using System.Xml.Serialization;
	using System.ComponentModel;

	/// <summary>
	/// Typed wrapper over ArrayList; the base untyped members still accept any object, which makes
	/// the typed indexer throw InvalidCastException.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	[Serializable()]
	public class MatchItemCollection : System.Collections.ArrayList {

		/// <summary>Adds objects to the end of the MatchItemCollection.</summary>
		public MatchItem Add(MatchItem obj) {
			// Returns the argument so calls can be chained; null and duplicates are accepted.
			base.Add(obj);return obj;
		}

		/// <summary>Adds objects to the end of the MatchItemCollection.</summary>
		public MatchItem Add() {
			// The new item starts with the defaults from the MatchItem constructor: ids of -1.
			return Add(new MatchItem());
		}

		/// <summary>Inserts an object into the MatchItemCollection at the specified index.</summary>
		public void Insert(int index, MatchItem obj) {
			base.Insert(index, obj);
		}

		/// <summary>Gets or sets the item at the specified index.</summary>
		public new MatchItem this[int index] {
			get {
				return (MatchItem) base[index];
			}
			set {
				base[index] = value;
			}
		}

		/// <summary>Removes the first occurrence of a specific object from the MatchItemCollection.</summary>
		public void Remove(MatchItem obj) {
			// Removes by Equals, which MatchItem leaves as reference equality, so only that
			// instance is removed.
			base.Remove(obj);
		}
	}
}
