/*
 * Gives the base configuration API an FTP Wrapper around a new Config, for COM callers.
 */
using System.Runtime.InteropServices;

namespace DrareNo.FTP
{
    [ClassInterface(ClassInterfaceType.None)]
    public class ConfigApi : Base.ConfigBaseApi
    {
        public ConfigApi()
            : base(new Wrapper(new Config()))
        {
        }
    }
}
