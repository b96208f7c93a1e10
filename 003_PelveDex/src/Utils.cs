/*
 * Tests one bit in a flag word or in an array of 32-bit words.
 */
using System;

namespace PelveDex
{
    public static class Utils
    {
        public static bool IsFlagSet(int nFlag, int nSet)
        {
            return (((1 << nFlag) & nSet) != 0);
        }

        public static bool IsEntitled(int nFlag, Int32[] nSet)
        {
            // nFlag 37 reads nSet[1], bit 5.
            return ((nSet[nFlag >> 5] & (1 << (nFlag % 32))) != 0);
        }
    }
}
