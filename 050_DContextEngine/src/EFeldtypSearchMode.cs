/*
 * Enum with a fixed COM Guid choosing search direction between two values.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [Guid("749d83d9-8422-3692-b5ea-76ae86380079")]
    public enum EFeldtypSearchMode
    {
        Right2Left = 0,
        Left2Right = 1
    }
}
