namespace PelveDex
{
    /// <summary>
    /// The native message types, numbered as MsgTypesNet (the wire's type field).
    /// </summary>
    public enum MsgTypes : int
    {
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
    /// The native reject reasons, numbered as MsgRejectReasonsNet.
    /// </summary>
    public enum MsgRejectReasons : int
    {
        rejectLast = (int)MsgRejectReasonsNet.rejectLast,
        rejectCritical = (int)MsgRejectReasonsNet.rejectCritical,
        rejectMaxFailedLogins = (int)MsgRejectReasonsNet.rejectMaxFailedLogins,
        rejectStaleOrder = (int)MsgRejectReasonsNet.rejectStaleOrder,
        rejectEasyToBorrowOnly = (int)MsgRejectReasonsNet.rejectEasyToBorrowOnly,
        rejectNx30SecRule = (int)MsgRejectReasonsNet.rejectNx30SecRule,
        rejectMocMktImb = (int)MsgRejectReasonsNet.rejectMocMktImb,
        rejectBulletNotRequired = (int)MsgRejectReasonsNet.rejectBulletNotRequired,
        rejectNxRules = (int)MsgRejectReasonsNet.rejectNxRules,
        rejectInvalidSym = (int)MsgRejectReasonsNet.rejectInvalidSym,
        rejectDupeLogin = (int)MsgRejectReasonsNet.rejectDupeLogin,
        rejectVersion = (int)MsgRejectReasonsNet.rejectVersion,
        rejectHardToBorrow = (int)MsgRejectReasonsNet.rejectHardToBorrow,
        rejectTltcMoc = (int)MsgRejectReasonsNet.rejectTltcMoc,
        rejectPosTradingLmt = (int)MsgRejectReasonsNet.rejectPosTradingLmt,
        rejectDupeStation = (int)MsgRejectReasonsNet.rejectDupeStation,
        rejectInvalidGroupId = (int)MsgRejectReasonsNet.rejectInvalidGroupId,
        rejectDupeAcct = (int)MsgRejectReasonsNet.rejectDupeAcct,
        rejectNotSupported = (int)MsgRejectReasonsNet.rejectNotSupported,
        rejectTenSecRule = (int)MsgRejectReasonsNet.rejectTenSecRule,
        rejectBuyingPower = (int)MsgRejectReasonsNet.rejectBuyingPower,
        rejectDollarLimit = (int)MsgRejectReasonsNet.rejectDollarLimit,
        rejectShareLimit = (int)MsgRejectReasonsNet.rejectShareLimit,
        rejectTltc = (int)MsgRejectReasonsNet.rejectTltc,
        rejectInvalidQty = (int)MsgRejectReasonsNet.rejectInvalidQty,
        rejectInvalidSeqNo = (int)MsgRejectReasonsNet.rejectInvalidSeqNo,
        rejectNoChange = (int)MsgRejectReasonsNet.rejectNoChange,
        rejectDupeSeqNo = (int)MsgRejectReasonsNet.rejectDupeSeqNo,
        rejectError = (int)MsgRejectReasonsNet.rejectError,
        rejectInvalidDest = (int)MsgRejectReasonsNet.rejectInvalidDest,
        rejectInvalidAcct = (int)MsgRejectReasonsNet.rejectInvalidAcct,
        rejectNoSeqNoAvailable = (int)MsgRejectReasonsNet.rejectNoSeqNoAvailable,
        rejectDupeClOrdId = (int)MsgRejectReasonsNet.rejectDupeClOrdId,
        rejectCannotCreate = (int)MsgRejectReasonsNet.rejectCannotCreate,
        rejectOrderClosed = (int)MsgRejectReasonsNet.rejectOrderClosed,
        rejectPendingReplace = (int)MsgRejectReasonsNet.rejectPendingReplace,
        rejectPendingCancel = (int)MsgRejectReasonsNet.rejectPendingCancel,
        rejectCannotRoute = (int)MsgRejectReasonsNet.rejectCannotRoute,
        rejectNotFound = (int)MsgRejectReasonsNet.rejectNotFound,
        rejectAccessDenied = (int)MsgRejectReasonsNet.rejectAccessDenied,
        rejectInvalidPassword = (int)MsgRejectReasonsNet.rejectInvalidPassword,
        rejectUnknownPid = (int)MsgRejectReasonsNet.rejectUnknownPid,
        rejectUnknown = (int)MsgRejectReasonsNet.rejectUnknown,
    }

    /// <summary>
    /// The first byte of a framed message names its encoding: '1' starts the ASCII header
    /// "1=NNNNNN~2=TTTT~", 2 starts the encoding-2 header (see BaseMsg.ElledorDecodeHeader2).
    /// </summary>
    public static class MsgEncoding
    {
        public const int ELLEDOR_MSG_TYPE_1 = '1';
        public const int ELLEDOR_MSG_TYPE_2 = 2;
    }
}
