/*
 * Provides a disposable Serializer with no state of its own: the constructor, Release and
 * Dispose(bool) all do nothing.
 */
using System;

namespace BRAROZO
{
    namespace X4D
    {
        namespace Serializer
        {
            public partial class Serializer:IDisposable
            {

                public Serializer()
                {
                    return;
                }
                private void Release()
                {
                    return;
                }
                protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
                {
                    return;
                }
                public void Dispose()
                {
                    // Dispose(bool) is virtual, so an override still runs through this call, after
                    // which finalization is suppressed.
                    Dispose(true);
                    GC.SuppressFinalize(this);
                    return;
                }
            }
        }
    }
}
