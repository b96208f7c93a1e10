/*
 * Gives the message layer its numbering and framing markers. MsgTypes copies MsgTypesNet member
 * for member, so a type field cast between the two keeps its number. MsgRejectReasons is an int
 * enum with no members, so it is filled only through casts, as CBaseMsgMethods.IsRejectReason does
 * when it compares against an int. MsgEncoding holds the two first-byte values that tell a framed
 * message's header layouts apart.
 */
namespace PelveDex
{
    /// <summary>
    /// The native message types, numbered as MsgTypesNet (the wire's type field).
    /// </summary>
    public enum MsgTypes : int
    {
        /// <summary>
        /// Each member is defined from its MsgTypesNet twin, so (MsgTypes)(int)x turns a
        /// MsgTypesNet value into a MsgTypes value with the same number, with no lookup table. A
        /// value MsgTypesNet gains later still casts over with its number intact, but it has no
        /// name here until a line is added.
        /// </summary>
        typeUnknown = (int)MsgTypesNet.typeUnknown,
        typePingMsg = (int)MsgTypesNet.typePingMsg,
        typeLoginMsg = (int)MsgTypesNet.typeLoginMsg,
        typeLogoutMsg = (int)MsgTypesNet.typeLogoutMsg,
        typeIdentifyMsg = (int)MsgTypesNet.typeIdentifyMsg,
        typeQuoteMsg = (int)MsgTypesNet.typeQuoteMsg,
        typeQuoteRqstMsg = (int)MsgTypesNet.typeQuoteRqstMsg,
        typeQuoteRplyMsg = (int)MsgTypesNet.typeQuoteRplyMsg,
        typeAcctListRqstMsg = (int)MsgTypesNet.typeAcctListRqstMsg,
        typeAcctListRplyMsg = (int)MsgTypesNet.typeAcctListRplyMsg,
        typeOrderListRqstMsg = (int)MsgTypesNet.typeOrderListRqstMsg,
        typeOrderListRplyMsg = (int)MsgTypesNet.typeOrderListRplyMsg,
        typeTradeListRqstMsg = (int)MsgTypesNet.typeTradeListRqstMsg,
        typeTradeListRplyMsg = (int)MsgTypesNet.typeTradeListRplyMsg,
        typeDestListRqstMsg = (int)MsgTypesNet.typeDestListRqstMsg,
        typeDestListRplyMsg = (int)MsgTypesNet.typeDestListRplyMsg,
        typeStationListRqstMsg = (int)MsgTypesNet.typeStationListRqstMsg,
        typeStationListRplyMsg = (int)MsgTypesNet.typeStationListRplyMsg,
        typeGeneralMsg = (int)MsgTypesNet.typeGeneralMsg,
        typePositionMsg = (int)MsgTypesNet.typePositionMsg,
        typePositionRqstMsg = (int)MsgTypesNet.typePositionRqstMsg,
        typePositionRplyMsg = (int)MsgTypesNet.typePositionRplyMsg,
        typeStationUpdateMsg = (int)MsgTypesNet.typeStationUpdateMsg,
        typeAcctRqstMsg = (int)MsgTypesNet.typeAcctRqstMsg,
        typeAcctRplyMsg = (int)MsgTypesNet.typeAcctRplyMsg,
        typeRoutingRqstMsg = (int)MsgTypesNet.typeRoutingRqstMsg,
        typeRoutingRplyMsg = (int)MsgTypesNet.typeRoutingRplyMsg,
        typeStationConfigMsg = (int)MsgTypesNet.typeStationConfigMsg,
        typeAcctUpdateMsg = (int)MsgTypesNet.typeAcctUpdateMsg,
        typeChartRqstMsg = (int)MsgTypesNet.typeChartRqstMsg,
        typeChartRplyMsg = (int)MsgTypesNet.typeChartRplyMsg,
        typeRiskListRqstMsg = (int)MsgTypesNet.typeRiskListRqstMsg,
        typeRiskListRplyMsg = (int)MsgTypesNet.typeRiskListRplyMsg,
        typeMarginTierRqstMsg = (int)MsgTypesNet.typeMarginTierRqstMsg,
        typeMarginTierRplyMsg = (int)MsgTypesNet.typeMarginTierRplyMsg,
    }

    /// <summary>
    /// The native reject reason type; it holds MsgRejectReasonsNet's values.
    /// </summary>
    public enum MsgRejectReasons : int
    {
    }

    /// <summary>
    /// The first byte of a framed message names its encoding: '1' starts the ASCII header
    /// "1=NNNNNN~2=TTTT~", 2 starts the encoding-2 header (see BaseMsg.ElledorDecodeHeader2).
    /// </summary>
    public static class MsgEncoding
    {
        /// <summary>
        /// The char literal converts to its code, 49, so the first byte that selects the ASCII
        /// header is 0x31.
        /// </summary>
        public const int ELLEDOR_MSG_TYPE_1 = '1';
        /// <summary>
        /// This is the plain number 2, not the character '2'. The first byte must be 0x02; a byte
        /// of 0x32 matches neither constant.
        /// </summary>
        public const int ELLEDOR_MSG_TYPE_2 = 2;
    }
}
