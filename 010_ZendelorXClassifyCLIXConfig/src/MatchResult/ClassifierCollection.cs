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
	public class ClassifierCollection : System.Collections.ArrayList {

		/// <summary>Adds objects to the end of the ClassifierCollection.</summary>
		public Classifier Add(Classifier obj) {
			// Returns the argument so calls can be chained; null and duplicates are accepted.
			base.Add(obj);return obj;
		}

		/// <summary>Adds objects to the end of the ClassifierCollection.</summary>
		public Classifier Add() {
			// The new classifier starts with Id and ResultClassId of -1.
			return Add(new Classifier());
		}

		/// <summary>Inserts an object into the ClassifierCollection at the specified index.</summary>
		public void Insert(int index, Classifier obj) {
			base.Insert(index, obj);
		}

		/// <summary>Gets or sets the item at the specified index.</summary>
		public new Classifier this[int index] {
			get {
				return (Classifier) base[index];
			}
			set {
				base[index] = value;
			}
		}

		/// <summary>Removes the first occurrence of a specific object from the ClassifierCollection.</summary>
		public void Remove(Classifier obj) {
			// Removes by reference equality, since Classifier does not override Equals.
			base.Remove(obj);
		}
	}
}
