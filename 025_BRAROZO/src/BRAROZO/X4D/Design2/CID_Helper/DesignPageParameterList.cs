/*
 * Holds an ordered list of design page parameters and serializes it as one "DesignPageParameter"
 * subnode per item, handing each item's values to DesignPageParameter.ReadValues and WriteValues.
 */
using System;
using System.Collections.Generic;


using System.Diagnostics;

using BRAROZO.X4D.Serializer;

using BRAROZO.X4D.Design2.CID_Helper.Constants;

namespace BRAROZO.X4D.Design2.CID_Helper
    {
    public class DesignPageParameterList : List< DesignPageParameter >, ISerialisable
        {
        void safeTrace( string source, string message )
            {
            Trace.WriteLine( "----- BRAROZO.X4D.Design2.CID_Helper::DesignPageParameterList: " + source + ": "
                + message + Environment.NewLine );
            }
        public void ReadValues( Serializer.Node node )
            {
            try
                {
                // Clearing first makes a read replace the list rather than append to it, and if an
                // exception occurs later the items read so far stay in the list.
                Clear();

                // The count of subnodes with this name bounds the loop, so a node with none yields
                // an empty list, and each subnode is then fetched by its position.
                int i, count = node.GetSubnodeCount( "DesignPageParameter" );

                Serializer.Node n;
                for( i = 0; i < count; ++i )
                    {
                    node.TryGetSubnode( "DesignPageParameter", i, out n );
                    DesignPageParameter dppInput = new DesignPageParameter();
                    dppInput.ReadValues( n );
                    this.Add( dppInput );
                    }
                }
            catch( Exception ex )
                {
                safeTrace( "ReadValues(Node)", "exception occurs\r\n" + ex.ToString() );
                }
            }

        public void WriteValues( Serializer.Node node )
            {
            try
                {
                Serializer.Node n;
                foreach( DesignPageParameter dpp in this )
                    {
                    // Each item gets its own subnode, in list order, under the same name that
                    // ReadValues counts.
                    n = node.AddSubnode( "DesignPageParameter" );
                    dpp.WriteValues( n );
                    }
                }
            catch( Exception ex )
                {
                safeTrace( "WriteValues(Node)", "exception occurs\r\n" + ex.ToString() );
                }
            }
        }
    }
