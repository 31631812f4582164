using System;
using System.Runtime.InteropServices;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.TestImpl
{
    [ComVisible( false )]
    [Serializable]
    public class Version : IVersion, IEquatable<IVersion>, IComparable<IVersion>, IEquatable<DCID.Interop.IVersion>, IComparable<DCID.Interop.IVersion>
    {
        #region Konstruktoren
        public Version()
        {
        }
        
        /// <summary>
        /// The constructor and Assign copy the same four values, so they must be kept in step when
        /// a field is added.
        /// </summary>
        public Version(DCID.Interop.IVersion cidVersion)
        {
            major = cidVersion.Major;
            minor = cidVersion.Minor;
            revision = cidVersion.Revision;
            description = cidVersion.Description;
        }
        #endregion

        #region IRevision Members

        public override string ToString()
        {
            // The default text joins the parts with underscores, e.g. 1_2_3, and leaves out
            // Description.
            return major.ToString() + "_" + minor.ToString() + "_" + revision.ToString();
        }

        /// <summary>
        /// Eine gesetzte Formatierung muss mit Formatvariablen für Major, Minor und Revision bestückt sein.
        /// Die Beschreibung steht als {3} zur Verfügung.
        /// <example>Formatvariable "Version: {0}.{1}.{2}"</example>
        /// </summary>
        /// <param name="format">Anzeigeformatierung im C#-Style</param>
        /// <returns>Version als String</returns>
        public string ToString( string format )
        {
            // The format receives major, minor, revision and description as {0} to {3}; a
            // placeholder above {3} makes String.Format throw a FormatException.
            return String.Format( format, major, minor, revision, description );
        }

        public int Major
        {
            get { return major; }
            set { major = value; }
        }

        public int Minor
        {
            get { return minor; }
            set { minor = value; }
        }

        public int Revision
        {
            get { return revision; }
            set { revision = value; }
        }

        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        /// <summary>
        /// The explicit interface member routes IVersion callers to the same underscore form as the
        /// public override.
        /// </summary>
        string IVersion.ToString()
        {
            return ToString();
        }

        #endregion

        #region IEquatable<IRevision> Members

        /// <summary>
        /// Übernimmt die Werte einer Version aus dem COM-Interface
        /// </summary>
        /// <param name="cidVersion">IRevision aus externer Schnittstelle</param>
        public void Assign( DCID.Interop.IVersion cidVersion )
        {
            major = cidVersion.Major;
            minor = cidVersion.Minor;
            revision = cidVersion.Revision;
            description = cidVersion.Description;
        }

        /// <summary>
        /// Überladung der Equals Methode am COM-Interface
        /// </summary>
        /// <param name="other">IRevision aus externer Schnittstelle</param>
        /// <returns>true, falls die Klassen denselben Inhalt haben</returns>
        public bool Equals( DCID.Interop.IVersion other )
        {
            // The cast to object forces a reference check, so no == operator overload on the
            // interface type can take part in the null test.
            if ( (object)other == null )
            {
                return false;
            }
            // Description is ignored here, so two versions differing only in Description count as
            // equal; this matches CompareTo, which also returns 0 for them.
            return major == other.Major && minor == other.Minor && revision == other.Revision;
        }

        bool IEquatable<Framework.IVersion>.Equals( Framework.IVersion other )
        {
            if ( (object)other == null )
            {
                return false;
            }
            // Same rule as the COM overload: only Major, Minor and Revision decide equality, so
            // both interfaces give the same answer for the same numbers.
            return major == other.Major && minor == other.Minor && revision == other.Revision;
        }

        public int CompareTo( DCID.Interop.IVersion other )
        {
            // Unlike Equals, a null argument is an error here rather than a result, so sorting a
            // list that holds null entries throws.
            if ( (object)other == null ) throw new ArgumentNullException( "other" );
            // Parts are compared in order major, minor, revision; the first differing part
            // decides, e.g. 2_0_0 sorts after 1_9_9.
            if ( major != other.Major )
                return major.CompareTo( other.Major );
            if ( minor != other.Minor )
                return minor.CompareTo( other.Minor );
            return revision.CompareTo( other.Revision );
        }

        int IComparable<Framework.IVersion>.CompareTo( Framework.IVersion other )
        {
            if ( (object)other == null ) throw new ArgumentNullException( "other" );
            if ( major != other.Major )
                return major.CompareTo( other.Major );
            if ( minor != other.Minor )
                return minor.CompareTo( other.Minor );
            return revision.CompareTo( other.Revision );
        }

        #endregion

        #region Eigenschaften
        /// <summary>
        /// Historischer (Architektonischer) Teil
        /// der Versionsnummer. Der Hauptzweck dieser
        /// Zahl ist das Bestimmen der Architektonischen
        /// Basis des Build. Ein Hauptversionswechsel 
        /// bestimmt die Änderung der Architektur, die
        /// in der Regel einen Nachfolger oder ein Upgrade
        /// bestimmen muss.
        /// </summary>
        private int major;

        /// <summary>
        /// Funktionaler Teil der Versionsnummer.
        /// </summary>
        private int minor;
        /// <summary>
        /// Qualifikation des Build.
        /// </summary>
        private int revision;

        private string description;

        #endregion


    }
}
