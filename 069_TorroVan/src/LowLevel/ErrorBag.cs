using System.Text;
using System.Collections.Generic;
using System.Collections.ObjectModel;
namespace TorroVan.LowLevel
{
	/// <summary>
	/// Handles a list of errors.
	/// </summary>
	public class ErrorBag
	{
        /// <summary>
        /// One element of the bag. As you can see, the message has a type and a context for locating the
        /// exact problem (e.g. "UserEntity.Label").
        /// </summary>
        public class Entry
        {
            /// <summary>
            /// The context in which the error occured
            /// </summary>
            public string context;
            /// <summary>
            /// The type of the message
            /// </summary>
            public EntryType type;
            /// <summary>
            /// The message itself
            /// </summary>
            public string text;
            /// <summary>
            /// Creates a new entry
            /// </summary>
            /// <param name="context"></param>
            /// <param name="type"></param>
            /// <param name="text"></param>
            public Entry(string context, EntryType type, string text)
            {
                this.context = context;
                this.type = type;
                this.text = text;
            }
        }

        /// <summary>
        /// The possible type for a message
        /// </summary>
        public enum EntryType { Error, Warning, Info };

        /// <summary>
        /// The list
        /// </summary>
		private List<Entry> errorList;

        /// <summary>
        /// The current context
        /// </summary>
		private List<string> contextStack;

        /// <summary>
        /// A counter for the messages of type error>
        /// </summary>
        private int numberOfErrors;

        /// <summary>
        /// A counter for the messages of type warning>
        /// </summary>
        private int numberOfWarnings;

        /// <summary>
        /// A counter for the messages of type info>
        /// </summary>
        private int numberOfInfos;

        /// <summary>
        /// Creates a new empty error bag
        /// </summary>
        public ErrorBag()
		{
            this.Clear();
		}

        /// <summary>
        /// For displaying the error bag content
        /// </summary>
        /// <returns></returns>
		public override string ToString()
		{
			StringBuilder buffer = new StringBuilder();
			foreach (Entry entry in this.errorList)
			{
				buffer.Append(entry.type);
				buffer.Append(": (");
				buffer.Append(entry.context);
				buffer.Append(") ");
				buffer.Append(entry.text);
				buffer.Append("\n");
			}

			return buffer.ToString();
		}

        /// <summary>
        /// Erases all the data in the bag
        /// </summary>
        public void Clear()
		{
			this.numberOfErrors = 0;
			this.numberOfWarnings = 0;
			this.numberOfInfos = 0;
			this.contextStack = new List<string>();
			this.errorList = new List<Entry>();
		}

        /// <summary>
        /// Returns the list of messages
        /// </summary>
        /// <returns></returns>
		public IList<Entry> GetEntries()
		{
			return new ReadOnlyCollection<Entry>(this.errorList);
		}

        /// <summary>
        /// Returns the current context
        /// </summary>
        /// <returns></returns>
		public string GetContext()
		{
			if (this.contextStack.Count == 0)
			{
				return "";
			}
			else
			{
				return this.contextStack[this.contextStack.Count - 1];
			}
		}

        /// <summary>
        /// Adds a message to the context list
        /// </summary>
        /// <param name="context"></param>
		public void PushContext(string context)
		{
			if (this.contextStack.Count > 0)
			{
				context = this.contextStack[this.contextStack.Count - 1] + "." + context;
			}
			this.contextStack.Add(context);
		}

        /// <summary>
        /// Removes the last message from the context list
        /// </summary>
		public void PopContext()
		{
			this.contextStack.RemoveAt(this.contextStack.Count - 1);
		}

        /// <summary>
        /// Adds a message in the bag
        /// </summary>
        /// <param name="type">the type of the message</param>
        /// <param name="text">the message itself</param>
		public void AddEntry(EntryType type, string text)
		{
			switch (type)
			{
				case EntryType.Error:
					this.numberOfErrors += 1;
					break;
				case EntryType.Warning:
					this.numberOfWarnings += 1;
					break;

				case EntryType.Info:
					this.numberOfInfos += 1;
					break;
			}
			this.errorList.Add(new Entry(this.GetContext(), type, text));
		}


        /// <summary>
        /// Adds a message in the bag. The parameters are not used.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="text"></param>
        /// <param name="parameters"></param>
        public void AddEntry(EntryType type, string text, object[] parameters)
        {
            AddEntry(type, text);
            return;
        }


        /// <summary>
        /// A shortcut for AddEntry(type, label) + PushContext(context), Pop
        /// </summary>
        /// <param name="context">the context</param>
        /// <param name="type">the type of the message</param>
        /// <param name="text">the message itself</param>
		public void AddEntryInContext(string context, EntryType type, string text)
		{
			this.PushContext(context);
			this.AddEntry(type, text);
			this.PopContext();
		}



        /// <summary>
        /// Returns the number of messages of type error
        /// </summary>
        /// <returns></returns>
		public int GetNumberOfErrors()
		{
			return this.numberOfErrors;
		}

        /// <summary>
        /// Returns the number of messages of type warning
        /// </summary>
        /// <returns></returns>
		public int GetNumberOfWarnings()
		{
			return this.numberOfWarnings;
		}

        /// <summary>
        /// Returns the number of messages of type info
        /// </summary>
        /// <returns></returns>
		public int GetNumberOfInfos()
		{
			return this.numberOfInfos;
		}
	}
}
