/*
 * Presents a database's languages as a read-only collection. Values fetches them once through the
 * context's cached database service, using the session's database name, and keeps the list. Count
 * goes through Values, so it also triggers that first load. Lookup by key, add, update, remove and
 * flush all throw NotSupportedException, so the list can't be changed or reloaded through this
 * type.
 */
using TorroVan.Messages;
using TorroVan.SDK.ExceptionHandling;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TorroVan.SDK.Collections
{
    public class DatabaseLanguagesCollection : IContextCollection<MDatabaseLanguage, MDatabaseLanguage>
    {
        private Context _MyContext;
        private IList<MDatabaseLanguage> _Values;

        public MDatabaseLanguage this[string key]
        {
            get
            {
                throw new NotSupportedException();
            }
        }

        public IList<MDatabaseLanguage> Values
        {
            get
            {
                // Loads on first access only; later calls return the same list.
                if (_Values == null)
                    _Values = this.GetLanguages();
                return _Values;
            }
        }

        public int Count
        {
            get
            {
                return this.Values.Count;
            }
        }

        public DatabaseLanguagesCollection(Context ParentContext)
        {
            // Rejects a null context at construction, because GetLanguages dereferences it on
            // every load.
            if (ParentContext == null)
                throw new NullReferenceException("ParentContext");

            _MyContext = ParentContext;
        }

        public bool TryGetValue(string key, out MDatabaseLanguage value)
        {
            throw new NotSupportedException();
        }

        public bool ContainsKey(string key)
        {
            throw new NotSupportedException();
        }

        public bool Add(MDatabaseLanguage value)
        {
            throw new NotSupportedException();
        }

        public bool Update(MDatabaseLanguage value)
        {
            throw new NotSupportedException();
        }

        public bool Remove(string key)
        {
            throw new NotSupportedException();
        }

        public void Flush()
        {
            throw new NotSupportedException();
        }

        public IList<MDatabaseLanguage> GetLanguages()
        {
            // Needs the context's Session.Database to be set, because the database is looked up by
            // its name.
            MDatabaseInfo database = this._MyContext.ServiceFactory.GetCacheService<TorroVan.Services.IDatabaseService>().Load(new MCode(_MyContext.Session.Database.Name));

            // Copies the languages into an array and then a new list, so the caller gets a list
            // separate from database.Languages; this method doesn't store it in _Values.
            MDatabaseLanguage[] langs = new MDatabaseLanguage[database.Languages.Count];
            database.Languages.CopyTo(langs, 0);

            IList<MDatabaseLanguage> databaseLanguages = langs.ToList();
            return databaseLanguages;
        }

    }
}
