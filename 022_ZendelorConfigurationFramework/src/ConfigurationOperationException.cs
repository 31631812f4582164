using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Runtime.Serialization;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// This exception is the main point for reporting errors
	/// while doing anything within a ConfigurationController.
	/// If there were low level exceptions, they can also be reported through this exception
	/// </summary>
	[Serializable]
	[ComVisible(false)]
	public class ConfigurationOperationException : Exception
	{
		/// <summary>
		/// Stays null until a constructor or Add call supplies exceptions, and is not serialized.
		/// </summary>
		private List<Exception> exceptions;

		/// <summary>
		/// The operation requested
		/// </summary>
		public ConfigurationOperation Operation { get; set; }

		/// <summary>
		/// Did the configuration manager handle the operation before reporting this exception?
		/// </summary>
		public bool Recovered { get; set; }

		/// <summary>
		/// Can this operation be recovered?
		/// </summary>
		public bool Recoverable { get; set; }

		/// <summary>
		/// Default constructor
		/// </summary>
		public ConfigurationOperationException()
			: base()
		{
		}

		/// <summary>
		/// Constructors with message
		/// </summary>
		/// <param name="message">A human readable message describing the exception</param>
		public ConfigurationOperationException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Constructor with message and base exception
		/// </summary>
		/// <param name="message">A human readable message describing the exception</param>
		/// <param name="inner">Base exception</param>
		public ConfigurationOperationException(string message, Exception inner)
			: base(message, inner)
		{
		}

		/// <summary>
		/// Constructor with message and base exceptions
		/// </summary>
		/// <param name="message">A human readable message describing the exception</param>
		/// <param name="exceptions">Base exceptions</param>
		public ConfigurationOperationException(string message, IEnumerable<Exception> exceptions)
			: base(message)
		{
			// Copies the sequence so later changes to the caller's collection are not seen; a null
			// sequence throws.
			this.exceptions = new List<Exception>(exceptions);
		}

		/// <summary>
		/// Gets any exceptions collected by the ConfigurationException.
		/// </summary>
		/// <value>
		/// A <see cref="ReadOnlyCollection{T}"/> of <see cref="Exception"/>s which
		/// contains any exceptions collected by the ConfigrationException.
		/// </value>
		public ReadOnlyCollection<Exception> Exceptions
		{
			get 
			{
				// Null, not an empty collection, when nothing was ever collected, so callers check
				// before enumerating.
				if (exceptions != null)
				{
					// A new read-only wrapper per call; it still reflects later additions to the
					// same list.
					return new ReadOnlyCollection<Exception>(exceptions);
				}
				else
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Adds the exception.
		/// </summary>
		/// <param name="exception">The exception.</param>
		public void AddException(Exception exception)
		{
			// Created lazily so the Exceptions getter can keep distinguishing "never collected"
			// from "empty".
			if (exceptions == null)
			{
				exceptions = new List<Exception>();
			}
			exceptions.Add(exception);
		}

		/// <summary>
		/// Adds the exceptions.
		/// </summary>
		/// <param name="exceptions">The exceptions.</param>
		public void AddExceptions(IEnumerable<Exception> exceptions)
		{
			if (this.exceptions == null)
			{
				this.exceptions = new List<Exception>();
			}
			// Duplicates and null entries are accepted as given.
			this.exceptions.AddRange(exceptions);
		}

		/// <summary>
		/// Constructor for deserialization
		/// </summary>
		protected ConfigurationOperationException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			if (info != null)
			{
				// Keys must match those written in GetObjectData; a missing key throws
				// SerializationException.
				Operation = (ConfigurationOperation)info.GetInt32("ConfigurationOperation");
				Recovered = info.GetBoolean("Recovered");
				Recoverable = info.GetBoolean("Recoverable");
			}
		}

		/// <summary>
		/// Implement the serialization contract
		/// </summary>
		[SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data goes first so message and inner exception round-trip alongside these
			// fields.
			base.GetObjectData(info, context);
			if (info != null)
			{
				// Stored as int to match the cast back in the deserialization constructor.
				info.AddValue("ConfigurationOperation", (int)Operation);
				info.AddValue("Recovered", Recovered);
				info.AddValue("Recoverable", Recoverable);
			}
		}
	}
}
