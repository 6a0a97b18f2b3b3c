using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Rastreador_GPS_Gmap_Tellatra
{
    [StandardModule]
    public sealed class HexideArrays
    {
        /// <summary>
        /// Returns true only for a non-null array with at least one element.
        /// </summary>
        public static bool isArraySafe(ref System.Array Arr)
        {
            bool isArraySafe;

            if (Arr == null)
            {
                isArraySafe = false;
            }
            else if (Arr.Length < 1)
            {
                isArraySafe = false;
            }
            else
            {
                isArraySafe = true;
            }

            return isArraySafe;
        }

        /// <summary>
        /// Grows the array by one slot, keeping the existing items, and stores Item last. A null
        /// array becomes a one-element array.
        /// </summary>
        public static void addToArray<T>(ref T[] Arr, ref T Item)
        {
            if (Arr == null)
            {
                Arr = new T[1];
            }
            else
            {
                // The checked add throws OverflowException rather than wrapping past int.MaxValue.
                Arr = (T[])Utils.CopyArray(Arr, new T[checked(Arr.Length + 1)]);
            }

            Arr[checked(Arr.Length - 1)] = Item;
        }
    }
}
