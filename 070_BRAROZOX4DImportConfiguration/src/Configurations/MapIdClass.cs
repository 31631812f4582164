/*
 * Wraps a single int so it can be passed as a serializable object while converting implicitly to
 * and from int. Equality and hashing both use the wrapped number, so two instances holding the
 * same number act as the same dictionary key.
 */
using System;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    [Serializable]
    public class MapIdClass
    {
        private int value = 0;

        public MapIdClass(int value)
        {
            this.value = value;
        }

        /// <summary>
        /// Provide an automatic implicit type convertion for Integer -> MapId
        /// </summary>
        public static implicit operator MapIdClass(int value)
        {
            return new MapIdClass(value);
        }

        /// <summary>
        /// Provide an automatic implicit type convertion for MapId -> Integer
        /// </summary>
        public static implicit operator int(MapIdClass integer)
        {
            return integer.value;
        }
        /// <summary>
        /// Adding two wrappers yields a plain int, while int plus wrapper yields a new wrapper; for
        /// example 3 + MapIdClass(4) gives a MapIdClass holding 7. Subtraction follows the same
        /// pattern.
        /// </summary>
        public static int operator +(MapIdClass one, MapIdClass two)
        {
            return one.value + two.value;

        }
        public static MapIdClass operator +(int one, MapIdClass two)
        {
            return new MapIdClass(one + two.value);
        }

        public static int operator -(MapIdClass one, MapIdClass two)
        {
            return one.value - two.value;

        }
        public static MapIdClass operator -(int one, MapIdClass two)
        {
            return new MapIdClass(one - two.value);
        }

        public override int GetHashCode()
        {
            return value;
        }

        /// <summary>
        /// Only another MapIdClass can be equal; a boxed int 5 is not equal to MapIdClass(5).
        /// </summary>
        public override bool Equals(object obj)
        {
            return (obj is MapIdClass) && ((obj as MapIdClass).value == value);
        }

        public override string ToString()
        {
            return value.ToString();
        }
    }
}
