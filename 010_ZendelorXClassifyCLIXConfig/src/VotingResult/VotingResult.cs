/*
 * Defines typed list wrappers over ArrayList for the voting result's covariances, classes and
 * classifiers. Each wrapper hides ArrayList's Add, Insert, Remove and indexer with versions that
 * take or return its own element type. Its parameterless Add creates a default element, appends it
 * and hands it back for filling.
 */
namespace Zendelor.XClassify.CLIX.Config.VotingResult
{
	using System;
	using System.Xml.Serialization;
	using System.Collections;
	using System.Xml.Schema;
	using System.ComponentModel;
	
	
	[System.Serializable()]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class CovarianceCollection : System.Collections.ArrayList
	{
		/// <summary>
		/// Returns the added object instead of ArrayList's int index, so the caller can keep
		/// working with the new element.
		/// </summary>
		new public Covariance Add(Covariance obj)
		{
			base.Add(obj);
			return obj;
		}
		
		new public Covariance Add()
		{
			return this.Add(new Covariance());
		}
		
		new public void Insert(int index, Covariance obj)
		{
			base.Insert(index, obj);
		}
		
		new public void Remove(Covariance obj)
		{
			base.Remove(obj);
		}
		
		/// <summary>
		/// Members are hidden with new, not overridden, so code holding this as an ArrayList
		/// reaches the untyped base members. A non-Covariance item stored that way makes this
		/// getter throw InvalidCastException.
		/// </summary>
		new public Covariance this[int index]
		{
			get
			{
				return (Covariance)base[index];
			}
			set
			{
				base[index] = value;
			}
		}
	}
	
	[System.Serializable()]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class ClassCollection : System.Collections.ArrayList
	{
		new public Class Add(Class obj)
		{
			base.Add(obj);
			return obj;
		}
		
		new public Class Add()
		{
			return this.Add(new Class());
		}
		
		new public void Insert(int index, Class obj)
		{
			base.Insert(index, obj);
		}
		
		new public void Remove(Class obj)
		{
			base.Remove(obj);
		}
		
		new public Class this[int index]
		{
			get
			{
				return (Class)base[index];
			}
			set
			{
				base[index] = value;
			}
		}
	}
	
	[System.Serializable()]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class ClassifierCollection : System.Collections.ArrayList
	{
		new public Classifier Add(Classifier obj)
		{
			base.Add(obj);
			return obj;
		}
		
		new public Classifier Add()
		{
			return this.Add(new Classifier());
		}
		
		new public void Insert(int index, Classifier obj)
		{
			base.Insert(index, obj);
		}
		
		new public void Remove(Classifier obj)
		{
			base.Remove(obj);
		}
		
		new public Classifier this[int index]
		{
			get
			{
				return (Classifier)base[index];
			}
			set
			{
				base[index] = value;
			}
		}
	}
	
}
