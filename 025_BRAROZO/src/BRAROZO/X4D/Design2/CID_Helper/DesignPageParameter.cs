/*
 * Stores five values for one design page image: a class ID, a document ID, an image index and two
 * image names. It copies them to and from a serializer node under fixed keys. ReadValues and
 * WriteValues use the same five key strings, so renaming a key on one side only breaks the round
 * trip. Both methods catch every exception and only trace it, so a failure can leave the object or
 * the node partly updated.
 */
using System;


using System.Diagnostics;

using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.CID_Helper
    {
    public class DesignPageParameter : Serializer.ISerialisable
        {
        /// <summary>
        /// Fields start at 0 and null after construction, but ReadValues stores -1 and "" for
        /// missing keys, so an object that was never read differs from one read from an empty node.
        /// </summary>
        int _ClassID = 0;
        int _DocumentID = 0;
        int _ImageIndex = 0;
        string _CidImageName = null;
        string _OriginalImageName = null;

        public DesignPageParameter()
            { }

        public int ClassID
            {
            get { return _ClassID; }
            set 
                {
                if( value != _ClassID )
                    {
                    _ClassID = value;
                    }
                }
            }

        public int DocumentID
            {
            get { return _DocumentID; }
            set
                {
                if( value != _DocumentID )
                    {
                    _DocumentID = value;
                    }
                }
            }

        public int ImageIndex
            {
            get { return _ImageIndex; }
            set
                {
                if( value != _ImageIndex )
                    {
                    _ImageIndex = value;
                    }
                }
            }

        public string CidImageName
            {
            get { return _CidImageName; }
            set
                {
                if( value != _CidImageName )
                    {
                    _CidImageName = value;
                    }
                }
            }

        public string OriginalImageName
            {
            get { return _OriginalImageName; }
            set
                {
                if( value != _OriginalImageName )
                    {
                    _OriginalImageName = value;
                    }
                }
            }

        void safeTrace( string source, string message )
            {
            // The message is prefixed with the class path and the calling method's name, and it
            // appears only where trace listeners are configured.
            Trace.WriteLine( "----- BRAROZO.X4D.Design2.CID_Helper::DesignPageParameter: " + source + ": "
                + message + Environment.NewLine );
            }

        public void ReadValues( Serializer.Node node )
            {
            try
                {
                // The out argument writes straight into the field, and the fallback overwrites it
                // when the key is missing; for example, a node holding only ClassID 5 yields
                // ClassID 5, DocumentID and ImageIndex -1, and both names "".
                if( node.TryGetValue( "ClassID", out _ClassID ) == false )
                    { _ClassID = -1; }

                if( node.TryGetValue( "DocumentID", out _DocumentID ) == false )
                    { _DocumentID = -1; }

                if( node.TryGetValue( "ImageIndex", out _ImageIndex ) == false )
                    { _ImageIndex = -1; }

                if( node.TryGetValue( "CidImageName", out _CidImageName ) == false )
                    { _CidImageName = ""; }

                if( node.TryGetValue( "OriginalImageName", out _OriginalImageName ) == false )
                    { _OriginalImageName = ""; }
                }
            catch( Exception ex )
                {
                // Fields read before the exception keep their new values, and later fields keep
                // their old ones.
                safeTrace( "ReadValues(Node)", "exception occurs\r\n" + ex.ToString() );
                }
            }

        public void WriteValues( Serializer.Node node )
            {
            try
                {
                // Keys are added in a fixed order, so an exception part way through leaves the
                // earlier keys already on the node.
                node.AddValue( "ClassID"              , _ClassID                               );
                node.AddValue( "DocumentID"           , _DocumentID                            );
                node.AddValue( "ImageIndex"           , _ImageIndex                            );
                node.AddValue( "CidImageName"         , _CidImageName                          );
                node.AddValue( "OriginalImageName"    , _OriginalImageName                     );
                }
            catch( Exception ex )
                {
                safeTrace( "WriteValues(Node)", "exception occurs\r\n" + ex.ToString() );
                }
            }
        }
    }
