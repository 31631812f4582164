/*
 * Exposes the status of an input operation to COM clients as an integer code from 0 to 5,
 * translated to and from ESTATE values. SetValue passes all its arguments to Store and returns
 * true without inspecting what Store did. The State setter goes through SetValue with an empty
 * BatchId and the default parameters. The getter reads the eImpState attribute via GetValue and
 * maps it back to the same codes.
 */
using System.Runtime.InteropServices;
using System;
using BRAROZO.X4D.Import.Common;

namespace Zendelor.Import.Interop  
{
/// <summary>
/// Klasse Signal für die Erfassung
/// </summary>
    [Serializable]
    [ ComVisible( true ) ]
    [ ClassInterface( ClassInterfaceType.AutoDual ) ]
    public partial class Signal
    {

        private ESTATE pState = ESTATE.eImpNoState;

		/// <summary>
		/// Setzt die Stammdaten des Eingabenvorgangs
		/// </summary>
		/// <param name="BatchId">BatchId, die von SetValue zurückgeliefert wurde</param>
		/// <returns>True bei Erfolg</returns>
		/// <param name="sParam1">Noch nicht unterstützt</param>
		/// <param name="sParam2">Noch nicht unterstützt</param>
		/// <param name="lParam1">Noch nicht unterstützt</param>
		/// <param name="lParam2">Noch nicht unterstützt</param>
		/// <param name="State">Neuer Status</param>
        [ ComVisible( true ) ]
        public bool SetValue( string BatchId = "", ESTATE State = ESTATE.eImpNoState, string sParam1 = "", string sParam2 = "",
                              int lParam1 = -1, int lParam2 = -1 )
        {
            Store( BatchId, State, sParam1, sParam2, lParam1, lParam2 );

            return ( true );
        }
        /// <summary>
        /// Gibt oder setzt den Status des Eingabenvorgangs
        /// </summary>
        [ ComVisible( true ) ]
        public int State
        {
            get
            {
                // A missing attribute (null) yields 0, the same code the switch gives eImpNoState.
                object o = GetValue( ESIGNALATTRIBUTE.eImpState );

                if ( o == null )
                    return 0;
                else
                {
                    // The exact-type check sends stored ESTATE values through the table, for
                    // example eImpError returns 4 and eImpCommited returns 5.
                    if ( o.GetType() == typeof ( ESTATE ) )
                    {
                        switch ( (ESTATE) o )
                        {
                            case ESTATE.eImpCommited:
                                return 5;
                            case ESTATE.eImpError:
                                return 4;
                            case ESTATE.eImpImported:
                                return 3;
                            case ESTATE.eImpImporting:
                                return 2;
                            case ESTATE.eImpNoState:
                                return 0;
                            case ESTATE.eImpScanned:
                                return 1;
                        }
                    }

                    // Values that are not ESTATE, and ESTATE values outside the six cases, reach
                    // this unboxing cast to int, which throws InvalidCastException if the boxed
                    // type cannot be unboxed to int.
                    return (int) o;
                }
            }
            set
            {
                // Codes outside 0 to 5 match no case, so nothing is stored. Each case mirrors the
                // getter's table, so setting 3 and reading back gives 3 if the value was stored as
                // ESTATE.
                switch ( value )
                {
                    case 0:
                        SetValue( "", ESTATE.eImpNoState, "", "", -1, -1 );
                        break;
                    case 1:
                        SetValue( "", ESTATE.eImpScanned, "", "", -1, -1 );
                        break;
                    case 2:
                        SetValue( "", ESTATE.eImpImporting, "", "", -1, -1 );
                        break;
                    case 3:
                        SetValue( "", ESTATE.eImpImported, "", "", -1, -1 );
                        break;
                    case 4:
                        SetValue( "", ESTATE.eImpError, "", "", -1, -1 );
                        break;
                    case 5:
                        SetValue( "", ESTATE.eImpCommited, "", "", -1, -1 );
                        break;
                }
            }
        }
    }
}
