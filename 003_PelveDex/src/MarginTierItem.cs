/*
 * Plain managed record of one margin tier. Unlike the account items, it stores its values itself,
 * with no native pointer.
 */
using System;

namespace PelveDex
{
    public class MarginTierItem
    {
        public SByte m_chInstrument;
        public String m_strAcct;
        public SByte m_chSide;
        public Double m_fFloorPrice;
        public SByte m_chType1;
        public Double m_fValue1;
        public SByte m_chType2;
        public Double m_fValue2;
    }
}
