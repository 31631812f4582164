/*
 * Chooses the Wire by constructor: a DCore wire from a controller, or a WOM wire from a connection
 * id. Every socket it creates shares that wire and starts its own timer.
 */
using System.Runtime.CompilerServices;

namespace BRAROZO.X4D.WomComm {
    using DCoreController = Zendelor.DCore.Interop.Controller;
	using Guid = System.Guid;

	public class SocketFactory {

		private Wire _wire;

		public SocketFactory(DCoreController dcore)
		{
			// use DCore wire
			_wire = new DCoreWire(dcore);
		}

		public SocketFactory(int womConnId)
		{
			// use WOM wire
			_wire = new WomWire(womConnId);
		}

		public Socket CreateSocket()
		{
			return new Socket(_wire);
		}
	}
}
