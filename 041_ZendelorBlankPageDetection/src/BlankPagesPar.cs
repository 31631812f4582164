namespace Zendelor.BlankPageDetection
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;

    using System.Runtime.Serialization.Formatters.Binary;

    using System.Xml.Serialization;

    /// <summary>
    /// Assembly configuration (serializable)
    /// </summary>
    [ComVisible(false)]
    [System.Serializable]
    public class BlankPagesPar
    {
        ////////////////////////////////////////////////////////////////////////
        // Private member variables
        ////////////////////////////////////////////////////////////////////////
        
        private List<BlankPagePar> _blankPageParList = new List<BlankPagePar>();

        ////////////////////////////////////////////////////////////////////////
        // Public properties
        ////////////////////////////////////////////////////////////////////////

        // List of blank page definitions
        public List<BlankPagePar> blankPageParList
        {
            set
            {
                _blankPageParList = value;
            }
            get
            {
                return _blankPageParList;
            }
        }

        ////////////////////////////////////////////////////////////////////////
        // Public methods
        ////////////////////////////////////////////////////////////////////////
        
        // Binary serialization
        public void Serialize(Stream stream)
        {
            BinaryFormatter b = new BinaryFormatter();

            // Serialize this object in a stream
            b.Serialize(stream, this);
        }

        // Resolves a requested assembly by its simple name among the assemblies
        // already loaded into the current domain

        private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly requestingAssembly = null;

            string[] strArrays = args.Name.Split(new char[] { ',' });
            string name = strArrays[0];

            Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();

            foreach (Assembly assemblyItem in assemblies)
            {
                if (name == assemblyItem.FullName.Split(new char[] { ',' })[0])
                {
                    requestingAssembly = assemblyItem;
                    break;
                }
            }

            return requestingAssembly;
        }

        // Binary deserialization
        public void Deserialize(Stream stream)
        {
            try
            {
                AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);

                BinaryFormatter b = new BinaryFormatter();
                // The same binder as BlankPageImages: only own and simple types may be created.
                b.Binder = new BlankPageImages.BlankPageImagesBinder();

                // Deserialize an object from a stream created by calling the Serialize method, 
                // and create a new object with the specified values.                 
                BlankPagesPar p = b.Deserialize(stream) as BlankPagesPar;

                // This object is filled in with the values of the deserialized object.
                // We can not deserialize the instance in place
                // http://stackoverflow.com/questions/2120055/binaryformatter-deserialize-into-existing-instance

                _blankPageParList = p._blankPageParList;
            }
            finally
            {
                AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(CurrentDomain_AssemblyResolve);
            }
        }

        public void XMLSerialize(Stream stream)
        {
            XmlSerializer oXmlSerializer = new XmlSerializer(typeof(BlankPagesPar));
            oXmlSerializer.Serialize(stream, this);
        }

        public void XMLDeserialize(Stream stream)
        {
            XmlSerializer oXmlSerializer = new XmlSerializer(typeof(BlankPagesPar));
            BlankPagesPar p = oXmlSerializer.Deserialize(stream) as BlankPagesPar;
            _blankPageParList = p._blankPageParList;
        }

        // Return the index of the blank page par for the given ID.
        // For the corresponding image use blankPageImages.IndexOf instead
        public int IndexOf(int id)
        {
            if (blankPageParList == null)
            {
                return -1;
            }

            int index = 0;
            foreach (BlankPagePar p in blankPageParList)
            {
                if (p.id == id)
                {
                    return index;
                }
                ++index;
            }

            return -1;
        }

        // Return the index for a given name
        public int IndexOf(string name)
        {
            if (blankPageParList == null)
            {
                return -1;
            }

            int index = 0;
            foreach (BlankPagePar p in blankPageParList)
            {
                if (p.name == name)
                {
                    return index;
                }
                ++index;
            }

            return -1;
        }

        // Return a new unused name based on "Page <n>"
        public string NewDefaultName()
        {
            int n = 1;
            string name = "";
            while (true)
            {
                name = "Page " + n.ToString();
                ++n;
                if (IndexOf(name) < 0)
                {
                    break;
                }
            }

            return name;
        }
    }
}
