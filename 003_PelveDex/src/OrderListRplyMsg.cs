/*
 * Exposes a native order-list reply and the order items it carries. OrderListRplyMsg owns or
 * borrows the reply block according to m_usFlag, like the other message wrappers. Its item methods
 * hand out OrderUpdateItem views that point into native memory through the ElledorMessage helpers.
 * An item holds only a raw pointer and frees nothing, so it is usable only while the reply block
 * lives. Callers take the first item and then the next ones until isNull is true, and each item's
 * properties read and write the native item in place.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;


using IntImath;
using IntStimath;

namespace PelveDex
{
	#region OrderUpdateItem
	/// <summary>
	/// Non-owning view of one native order item. It has no finalizer, Dispose or Release, so it
	/// never frees m_pItem. Once the block it points into is freed, this item must no longer be
	/// read or written.
	/// </summary>
	public class OrderUpdateItem
	{
		/// <summary>
		/// Public and writable so the reply message can fill it right after construction. A new
		/// item starts as null, and every property dereferences it without a check.
		/// </summary>
		unsafe public COrderUpdateItem * m_pItem;

		#region internal variables

		#endregion internal variables
		#region wrapper properties
		/// <summary>
		/// Single-character codes are sbyte, the same width as the native field. Setters store the
		/// value as given, with no check against allowed codes.
		/// </summary>
		unsafe public sbyte m_chInstrument
		{
			get
			{
				return m_pItem->m_chInstrument;
			}
			set
			{
				m_pItem->m_chInstrument = value;
			}
		}
		/// <summary>
		/// String fields have getters only. Each read copies the native buffer into a new String,
		/// so holding the result keeps no link to the item.
		/// </summary>
		unsafe public String m_strStation
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strStation[0]));
			}
		}
		unsafe public String m_strAcct
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strAcct[0]));
			}
		}
		/// <summary>
		/// Numeric setters write straight into the native item. A change is seen by any other
		/// wrapper over the same item, including one returned by an earlier call.
		/// </summary>
		unsafe public int m_nSeqNo
		{
			get
			{
				return m_pItem->m_nSeqNo;
			}
			set
			{
				m_pItem->m_nSeqNo = value;
			}
		}
		unsafe public String m_strClOrdId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strClOrdId[0]));
			}
		}
		unsafe public String m_strExchClOrdId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strExchClOrdId[0]));
			}
		}
		unsafe public String m_strExchOrderId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strExchOrderId[0]));
			}
		}
		unsafe public String m_strExchOrderId2
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strExchOrderId2[0]));
			}
		}
		unsafe public sbyte m_chSide
		{
			get
			{
				return m_pItem->m_chSide;
			}
			set
			{
				m_pItem->m_chSide = value;
			}
		}
		/// <summary>
		/// Quantities are plain int fields. Nothing in these accessors checks one against another,
		/// for example m_nLvsQty or m_nCumExecQty against m_nQty.
		/// </summary>
		unsafe public int m_nQty
		{
			get
			{
				return m_pItem->m_nQty;
			}
			set
			{
				m_pItem->m_nQty = value;
			}
		}
		unsafe public int m_nMinQty
		{
			get
			{
				return m_pItem->m_nMinQty;
			}
			set
			{
				m_pItem->m_nMinQty = value;
			}
		}
		unsafe public int m_nLvsQty
		{
			get
			{
				return m_pItem->m_nLvsQty;
			}
			set
			{
				m_pItem->m_nLvsQty = value;
			}
		}
		unsafe public int m_nDisplay
		{
			get
			{
				return m_pItem->m_nDisplay;
			}
			set
			{
				m_pItem->m_nDisplay = value;
			}
		}
		unsafe public int m_nRefreshQty
		{
			get
			{
				return m_pItem->m_nRefreshQty;
			}
			set
			{
				m_pItem->m_nRefreshQty = value;
			}
		}
		unsafe public String m_strSym
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strSym[0]));
			}
		}
		unsafe public sbyte m_chListingExch
		{
			get
			{
				return m_pItem->m_chListingExch;
			}
			set
			{
				m_pItem->m_chListingExch = value;
			}
		}
		/// <summary>
		/// Doubles are stored and returned exactly as given, with no rounding or range check in the
		/// accessors.
		/// </summary>
		unsafe public double m_fLmtPrice
		{
			get
			{
				return m_pItem->m_fLmtPrice;
			}
			set
			{
				m_pItem->m_fLmtPrice = value;
			}
		}
		unsafe public double m_fStpPrice
		{
			get
			{
				return m_pItem->m_fStpPrice;
			}
			set
			{
				m_pItem->m_fStpPrice = value;
			}
		}
		unsafe public int m_nPriceType
		{
			get
			{
				return m_pItem->m_nPriceType;
			}
			set
			{
				m_pItem->m_nPriceType = value;
			}
		}
		unsafe public double m_fUrStpdPrice
		{
			get
			{
				return m_pItem->m_fUrStpdPrice;
			}
			set
			{
				m_pItem->m_fUrStpdPrice = value;
			}
		}
		unsafe public sbyte m_chTif
		{
			get
			{
				return m_pItem->m_chTif;
			}
			set
			{
				m_pItem->m_chTif = value;
			}
		}
		unsafe public int m_nTifSeconds
		{
			get
			{
				return m_pItem->m_nTifSeconds;
			}
			set
			{
				m_pItem->m_nTifSeconds = value;
			}
		}
		unsafe public String m_strExecInst
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strExecInst[0]));
			}
		}
		unsafe public String m_strDest
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strDest[0]));
			}
		}
		unsafe public String m_strExecBroker
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strExecBroker[0]));
			}
		}
		unsafe public int m_nStatus
		{
			get
			{
				return m_pItem->m_nStatus;
			}
			set
			{
				m_pItem->m_nStatus = value;
			}
		}
		unsafe public int m_nCumExecQty
		{
			get
			{
				return m_pItem->m_nCumExecQty;
			}
			set
			{
				m_pItem->m_nCumExecQty = value;
			}
		}
		unsafe public double m_fAvgExecPrice
		{
			get
			{
				return m_pItem->m_fAvgExecPrice;
			}
			set
			{
				m_pItem->m_fAvgExecPrice = value;
			}
		}
		/// <summary>
		/// Time fields come back as stored text, with no parsing or conversion here.
		/// </summary>
		unsafe public String m_strOrderTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strOrderTime[0]));
			}
		}
		unsafe public String m_strUpdateTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strUpdateTime[0]));
			}
		}
		unsafe public sbyte m_chSource
		{
			get
			{
				return m_pItem->m_chSource;
			}
			set
			{
				m_pItem->m_chSource = value;
			}
		}
		unsafe public int m_nRecordId
		{
			get
			{
				return m_pItem->m_nRecordId;
			}
			set
			{
				m_pItem->m_nRecordId = value;
			}
		}
		unsafe public sbyte m_chMsgConfirm
		{
			get
			{
				return m_pItem->m_chMsgConfirm;
			}
			set
			{
				m_pItem->m_chMsgConfirm = value;
			}
		}
		/// <summary>
		/// The whole flag word is exposed, so a setter replaces every bit at once. To change one
		/// bit, read the value, apply the mask and write it back. LoginMsg, by contrast, changes
		/// only its two ChangePassword masks.
		/// </summary>
		unsafe public int m_nFlags
		{
			get
			{
				return m_pItem->m_nFlags;
			}
			set
			{
				m_pItem->m_nFlags = value;
			}
		}
		unsafe public int m_nFlags2
		{
			get
			{
				return m_pItem->m_nFlags2;
			}
			set
			{
				m_pItem->m_nFlags2 = value;
			}
		}
		unsafe public int m_nUserData
		{
			get
			{
				return m_pItem->m_nUserData;
			}
			set
			{
				m_pItem->m_nUserData = value;
			}
		}
		unsafe public double m_fDiscretion
		{
			get
			{
				return m_pItem->m_fDiscretion;
			}
			set
			{
				m_pItem->m_fDiscretion = value;
			}
		}
		unsafe public double m_fPegDiff
		{
			get
			{
				return m_pItem->m_fPegDiff;
			}
			set
			{
				m_pItem->m_fPegDiff = value;
			}
		}
		unsafe public String m_strTempId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strTempId[0]));
			}
		}
		unsafe public String m_strCommName
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strCommName[0]));
			}
		}
		unsafe public String m_strOrderCreator
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strOrderCreator[0]));
			}
		}
		unsafe public String m_strGoodTilDate
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strGoodTilDate[0]));
			}
		}
		unsafe public String m_strBatchId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strBatchId[0]));
			}
		}
		/// <summary>
		/// Record ids are plain ints. This view does not follow m_nParentRecordId or
		/// m_nBasketRecordId to other items.
		/// </summary>
		unsafe public int m_nParentRecordId
		{
			get
			{
				return m_pItem->m_nParentRecordId;
			}
			set
			{
				m_pItem->m_nParentRecordId = value;
			}
		}
		unsafe public int m_nAllocId
		{
			get
			{
				return m_pItem->m_nAllocId;
			}
			set
			{
				m_pItem->m_nAllocId = value;
			}
		}
		unsafe public String m_strUser
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strUser[0]));
			}
		}
		unsafe public double m_fTrailAmt
		{
			get
			{
				return m_pItem->m_fTrailAmt;
			}
			set
			{
				m_pItem->m_fTrailAmt = value;
			}
		}
		unsafe public double m_fTrailInc
		{
			get
			{
				return m_pItem->m_fTrailInc;
			}
			set
			{
				m_pItem->m_fTrailInc = value;
			}
		}
		unsafe public int m_nTrailId
		{
			get
			{
				return m_pItem->m_nTrailId;
			}
			set
			{
				m_pItem->m_nTrailId = value;
			}
		}
		unsafe public double m_fTriggerPrice
		{
			get
			{
				return m_pItem->m_fTriggerPrice;
			}
			set
			{
				m_pItem->m_fTriggerPrice = value;
			}
		}
		unsafe public String m_strLocateBroker
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strLocateBroker[0]));
			}
		}
		unsafe public String m_strOrderRcvdTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strOrderRcvdTime[0]));
			}
		}
		unsafe public String m_strGiveup
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strGiveup[0]));
			}
		}
		unsafe public String m_strBasketName
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strBasketName[0]));
			}
		}
		unsafe public int m_nBasketRecordId
		{
			get
			{
				return m_pItem->m_nBasketRecordId;
			}
			set
			{
				m_pItem->m_nBasketRecordId = value;
			}
		}
		unsafe public double m_fSnapLast
		{
			get
			{
				return m_pItem->m_fSnapLast;
			}
			set
			{
				m_pItem->m_fSnapLast = value;
			}
		}
		unsafe public double m_fSnapBid
		{
			get
			{
				return m_pItem->m_fSnapBid;
			}
			set
			{
				m_pItem->m_fSnapBid = value;
			}
		}
		unsafe public double m_fSnapAsk
		{
			get
			{
				return m_pItem->m_fSnapAsk;
			}
			set
			{
				m_pItem->m_fSnapAsk = value;
			}
		}
		unsafe public double m_fReal
		{
			get
			{
				return m_pItem->m_fReal;
			}
			set
			{
				m_pItem->m_fReal = value;
			}
		}
		unsafe public String m_strBoAcct
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strBoAcct[0]));
			}
		}
		unsafe public int m_nOcoId
		{
			get
			{
				return m_pItem->m_nOcoId;
			}
			set
			{
				m_pItem->m_nOcoId = value;
			}
		}
		unsafe public String m_strSenderPid
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strSenderPid[0]));
			}
		}
		unsafe public int m_nOfferQty
		{
			get
			{
				return m_pItem->m_nOfferQty;
			}
			set
			{
				m_pItem->m_nOfferQty = value;
			}
		}
		unsafe public double m_fOfferPrice
		{
			get
			{
				return m_pItem->m_fOfferPrice;
			}
			set
			{
				m_pItem->m_fOfferPrice = value;
			}
		}
		unsafe public String m_strStrategy
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strStrategy[0]));
			}
		}
		unsafe public String m_strStartTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strStartTime[0]));
			}
		}
		unsafe public String m_strEndTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strEndTime[0]));
			}
		}
		unsafe public int m_nDuration
		{
			get
			{
				return m_pItem->m_nDuration;
			}
			set
			{
				m_pItem->m_nDuration = value;
			}
		}
		unsafe public int m_nMaxPctVolume
		{
			get
			{
				return m_pItem->m_nMaxPctVolume;
			}
			set
			{
				m_pItem->m_nMaxPctVolume = value;
			}
		}
		unsafe public int m_nMinPctVolume
		{
			get
			{
				return m_pItem->m_nMinPctVolume;
			}
			set
			{
				m_pItem->m_nMinPctVolume = value;
			}
		}
		unsafe public int m_nExecAggression
		{
			get
			{
				return m_pItem->m_nExecAggression;
			}
			set
			{
				m_pItem->m_nExecAggression = value;
			}
		}
		/// <summary>
		/// Fields named with Pct mix types: m_nMaxPctVolume and m_nMinPctVolume are int, while
		/// m_fPctPerSlice and m_fTargetPctVolume are double. Any conversion between them is left to
		/// the caller.
		/// </summary>
		unsafe public double m_fPctPerSlice
		{
			get
			{
				return m_pItem->m_fPctPerSlice;
			}
			set
			{
				m_pItem->m_fPctPerSlice = value;
			}
		}
		unsafe public int m_nPingInterval
		{
			get
			{
				return m_pItem->m_nPingInterval;
			}
			set
			{
				m_pItem->m_nPingInterval = value;
			}
		}
		unsafe public int m_nRefreshInterval
		{
			get
			{
				return m_pItem->m_nRefreshInterval;
			}
			set
			{
				m_pItem->m_nRefreshInterval = value;
			}
		}
		unsafe public double m_fPremium
		{
			get
			{
				return m_pItem->m_fPremium;
			}
			set
			{
				m_pItem->m_fPremium = value;
			}
		}
		unsafe public double m_fRatio
		{
			get
			{
				return m_pItem->m_fRatio;
			}
			set
			{
				m_pItem->m_fRatio = value;
			}
		}
		unsafe public double m_fCashComponent
		{
			get
			{
				return m_pItem->m_fCashComponent;
			}
			set
			{
				m_pItem->m_fCashComponent = value;
			}
		}
		unsafe public String m_strPairId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strPairId[0]));
			}
		}
		unsafe public int m_nIgnorePrintsSize
		{
			get
			{
				return m_pItem->m_nIgnorePrintsSize;
			}
			set
			{
				m_pItem->m_nIgnorePrintsSize = value;
			}
		}
		unsafe public int m_nIgnorePrintsPct
		{
			get
			{
				return m_pItem->m_nIgnorePrintsPct;
			}
			set
			{
				m_pItem->m_nIgnorePrintsPct = value;
			}
		}
		unsafe public int m_nPriceTolerance
		{
			get
			{
				return m_pItem->m_nPriceTolerance;
			}
			set
			{
				m_pItem->m_nPriceTolerance = value;
			}
		}
		unsafe public double m_fTilt
		{
			get
			{
				return m_pItem->m_fTilt;
			}
			set
			{
				m_pItem->m_fTilt = value;
			}
		}
		unsafe public int m_nQtyToleranceSize
		{
			get
			{
				return m_pItem->m_nQtyToleranceSize;
			}
			set
			{
				m_pItem->m_nQtyToleranceSize = value;
			}
		}
		unsafe public int m_nMarketStructure
		{
			get
			{
				return m_pItem->m_nMarketStructure;
			}
			set
			{
				m_pItem->m_nMarketStructure = value;
			}
		}
		unsafe public int m_nOrderCompletion
		{
			get
			{
				return m_pItem->m_nOrderCompletion;
			}
			set
			{
				m_pItem->m_nOrderCompletion = value;
			}
		}
		unsafe public int m_nAuction
		{
			get
			{
				return m_pItem->m_nAuction;
			}
			set
			{
				m_pItem->m_nAuction = value;
			}
		}
		unsafe public double m_fTargetPctVolume
		{
			get
			{
				return m_pItem->m_fTargetPctVolume;
			}
			set
			{
				m_pItem->m_fTargetPctVolume = value;
			}
		}
		unsafe public double m_fTargetPrice
		{
			get
			{
				return m_pItem->m_fTargetPrice;
			}
			set
			{
				m_pItem->m_fTargetPrice = value;
			}
		}
		unsafe public String m_strPriceType
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strPriceType[0]));
			}
		}
		unsafe public double m_fReactPrice
		{
			get
			{
				return m_pItem->m_fReactPrice;
			}
			set
			{
				m_pItem->m_fReactPrice = value;
			}
		}
		unsafe public int m_nQtyTolerancePct
		{
			get
			{
				return m_pItem->m_nQtyTolerancePct;
			}
			set
			{
				m_pItem->m_nQtyTolerancePct = value;
			}
		}
		unsafe public String m_strSorPreference
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strSorPreference[0]));
			}
		}
		unsafe public double m_fMaxHighPctDeviation
		{
			get
			{
				return m_pItem->m_fMaxHighPctDeviation;
			}
			set
			{
				m_pItem->m_fMaxHighPctDeviation = value;
			}
		}
		unsafe public double m_fMaxLowPctDeviation
		{
			get
			{
				return m_pItem->m_fMaxLowPctDeviation;
			}
			set
			{
				m_pItem->m_fMaxLowPctDeviation = value;
			}
		}
		unsafe public double m_fExecPriceLmt
		{
			get
			{
				return m_pItem->m_fExecPriceLmt;
			}
			set
			{
				m_pItem->m_fExecPriceLmt = value;
			}
		}
		unsafe public double m_fAvgPriceLmt
		{
			get
			{
				return m_pItem->m_fAvgPriceLmt;
			}
			set
			{
				m_pItem->m_fAvgPriceLmt = value;
			}
		}
		/// <summary>
		/// Held as a byte: any nonzero byte reads as true, and the setter writes exactly 1 or 0. A
		/// stored 2 therefore reads as true and becomes 1 after a round trip. The other bool fields
		/// below work the same way.
		/// </summary>
		unsafe public bool m_bMoo
		{
			get
			{
				return m_pItem->m_bMoo!=0;
			}
			set
			{
				m_pItem->m_bMoo = (byte)((value)?1U:0);
			}
		}
		unsafe public bool m_bMoc
		{
			get
			{
				return m_pItem->m_bMoc!=0;
			}
			set
			{
				m_pItem->m_bMoc = (byte)((value)?1U:0);
			}
		}
		unsafe public bool m_bOpportunisticTrade
		{
			get
			{
				return m_pItem->m_bOpportunisticTrade!=0;
			}
			set
			{
				m_pItem->m_bOpportunisticTrade = (byte)((value)?1U:0);
			}
		}
		unsafe public bool m_bTakeLiquidity
		{
			get
			{
				return m_pItem->m_bTakeLiquidity!=0;
			}
			set
			{
				m_pItem->m_bTakeLiquidity = (byte)((value)?1U:0);
			}
		}
		/// <summary>
		/// m_nSizeLow and m_nSizeMax are stored independently. Nothing here keeps the low value at
		/// or below the max.
		/// </summary>
		unsafe public int m_nSizeLow
		{
			get
			{
				return m_pItem->m_nSizeLow;
			}
			set
			{
				m_pItem->m_nSizeLow = value;
			}
		}
		unsafe public int m_nSizeMax
		{
			get
			{
				return m_pItem->m_nSizeMax;
			}
			set
			{
				m_pItem->m_nSizeMax = value;
			}
		}
		unsafe public String m_strRiskFactor
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strRiskFactor[0]));
			}
		}
		unsafe public String m_strUnderlying
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strUnderlying[0]));
			}
		}
		unsafe public String m_strMaturity
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strMaturity[0]));
			}
		}
		unsafe public double m_fStrikePrice
		{
			get
			{
				return m_pItem->m_fStrikePrice;
			}
			set
			{
				m_pItem->m_fStrikePrice = value;
			}
		}
		/// <summary>
		/// Option-style codes are single sbyte values passed through unchanged.
		/// </summary>
		unsafe public sbyte m_chOpenClose
		{
			get
			{
				return m_pItem->m_chOpenClose;
			}
			set
			{
				m_pItem->m_chOpenClose = value;
			}
		}
		unsafe public sbyte m_chPutCall
		{
			get
			{
				return m_pItem->m_chPutCall;
			}
			set
			{
				m_pItem->m_chPutCall = value;
			}
		}
		unsafe public sbyte m_chCoverUncover
		{
			get
			{
				return m_pItem->m_chCoverUncover;
			}
			set
			{
				m_pItem->m_chCoverUncover = value;
			}
		}
		unsafe public int m_nRatioQty
		{
			get
			{
				return m_pItem->m_nRatioQty;
			}
			set
			{
				m_pItem->m_nRatioQty = value;
			}
		}
		unsafe public String m_strSpreadId
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strSpreadId[0]));
			}
		}
		unsafe public String m_strCurrency
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strCurrency[0]));
			}
		}
		unsafe public String m_strSettCurrency
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strSettCurrency[0]));
			}
		}
		unsafe public String m_strFutSettDate
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pItem->m_strFutSettDate[0]));
			}
		}
		#endregion wrapper properties
		#region non-wrapper methods
		/// <summary>
		/// Test this before reading any property, because every property dereferences m_pItem
		/// directly. The Get...Item methods always return a wrapper, even when the native helper
		/// gives null, so a finished walk shows up here rather than as a null reference.
		/// </summary>
		unsafe public bool isNull()
		{
			return (m_pItem==null);
		}
		#endregion non-wrapper methods
	}
	#endregion OrderUpdateItem

	#region OrderListRplyMsg
	public partial class OrderListRplyMsg : BaseMsg
	{
		/// <summary>
		/// Raw pointer to the reply struct. With FLAG_NO_DELETE set the block is borrowed and
		/// Release only drops the pointer. Otherwise this wrapper frees it.
		/// </summary>
		unsafe private COrderListRplyMsg * m_pMsg;
		#region internal variables

		#endregion internal variables
		#region wrapper methods
		/// <summary>
		/// Reads the count stored in the struct. This needs a live m_pMsg: after Release the
		/// pointer is null and is still dereferenced here.
		/// </summary>
		unsafe public int GetOrderUpdateItemCount()
		{
			return m_pMsg->m_nOrderUpdateItemCount;
		}

		/// <summary>
		/// Wraps whatever pointer the native helper returns. When that pointer is null the caller
		/// gets an item whose isNull is true, not a null reference. Take the first item this way
		/// before calling GetNextOrderUpdateItem.
		/// </summary>
		unsafe public OrderUpdateItem GetFirstOrderUpdateItem()
		{
			OrderUpdateItem ret = new OrderUpdateItem();

			ret.m_pItem = ElledorMessage.GetFirstOrderUpdateItem(m_pMsg);
			return ret;
		}

		/// <summary>
		/// Only m_pMsg is passed, so the position this call moves from is kept outside both this
		/// wrapper and the returned items. Each call returns a new wrapper, and earlier items keep
		/// their own pointers. A usual loop calls GetFirstOrderUpdateItem once, then this method
		/// until isNull is true.
		/// </summary>
		unsafe public OrderUpdateItem GetNextOrderUpdateItem()
		{
			OrderUpdateItem ret = new OrderUpdateItem();

			ret.m_pItem = ElledorMessage.GetNextOrderUpdateItem(m_pMsg);
			return ret;
		}
		#endregion wrapper methods
		#region wrapper properties
		unsafe public String m_strStation
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strStation[0]));
			}
		}
		/// <summary>
		/// The request fields can be read and written. Their setters write only that field, so the
		/// item list and m_nOrderUpdateItemCount are left as they are.
		/// </summary>
		unsafe public sbyte m_chRqstType
		{
			get
			{
				return m_pMsg->m_chRqstType;
			}
			set
			{
				m_pMsg->m_chRqstType = value;
			}
		}
		unsafe public int m_nRqstRecordId
		{
			get
			{
				return m_pMsg->m_nRqstRecordId;
			}
			set
			{
				m_pMsg->m_nRqstRecordId = value;
			}
		}
		unsafe public int m_nRqstRecordCnt
		{
			get
			{
				return m_pMsg->m_nRqstRecordCnt;
			}
			set
			{
				m_pMsg->m_nRqstRecordCnt = value;
			}
		}
		/// <summary>
		/// File name text is copied into a new String on each read, and there is no setter.
		/// </summary>
		unsafe public String m_strFileName
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strFileName[0]));
			}
		}
		unsafe public int m_nDbsNo
		{
			get
			{
				return m_pMsg->m_nDbsNo;
			}
			set
			{
				m_pMsg->m_nDbsNo = value;
			}
		}
		#endregion wrapper properties
		#region virtual methods

		private void DestroyMsg()
		{
			Release();
		}

		/// <summary>
		/// An owned block is freed through the local free or ElledorMessage.free, chosen by
		/// FLAG_INIT_FOR_NATIVE, and any exception from free is swallowed. The pointer is cleared
		/// in every case, so repeat calls do nothing. Items handed out earlier keep their raw
		/// pointers after this call.
		/// </summary>
		unsafe private void Release()
		{
			if(m_pMsg != null)
			{
				if((m_usFlag&ElledorMessage.FLAG_NO_DELETE) == 0)
				{
					try
					{
						if((m_usFlag&ElledorMessage.FLAG_INIT_FOR_NATIVE) == 0)
						{
							free(m_pMsg);
						}
						else
						{
							ElledorMessage.free(m_pMsg);
						}
					}
                    catch (Exception)
					{
					}
				}
				m_pMsg = null;
			}
		}

		/// <summary>
		/// Copies the whole struct into memory this wrapper owns, using the allocator
		/// FLAG_NATIVE_MEMORY picks. Items obtained earlier still point into the old block, which
		/// its owner frees.
		/// </summary>
		unsafe public override void Detach()
		{
			IntPtr pNew;

            if ((m_usFlag & ElledorMessage.FLAG_NO_DELETE) == 0)
            {
                return;
            }

			// The copy's allocator follows FLAG_NATIVE_MEMORY, and exactly
			// sizeof(COrderListRplyMsg) bytes are taken.
			if((m_usFlag & ElledorMessage.FLAG_NATIVE_MEMORY) != 0)
			{
				pNew = (IntPtr)ElledorMessage.malloc(sizeof(COrderListRplyMsg));
			}
			else
			{
				pNew = (IntPtr)malloc(sizeof(COrderListRplyMsg));
			}

			// The source is borrowed, so Release frees nothing; it only lets go of it.
			memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)sizeof(COrderListRplyMsg)));

			// Must come after the copy because it clears m_pMsg, and while FLAG_NO_DELETE is still
			// set.
			Release();

			m_pMsg = (COrderListRplyMsg *)(void *)pNew;
			// With the flag cleared, the next Release frees the copy rather than just dropping it.
			m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
		}

		/// <summary>
		/// Release is reached only when isNull() is false, and it does not free a block this
		/// wrapper only borrows.
		/// </summary>
		~OrderListRplyMsg()      
		{
            if (!isNull())
                Release();
		}

		/// <summary>
		/// Both branches call Release and then the base with the same b from a finally, so base
		/// cleanup runs even if Release throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool b)
		{
            if (b)
            {
                try
                {
                    Release();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    Release();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
		}
		#endregion virtual methods
		#region virtual methods
		#endregion virtual methods
	}
	#endregion OrderListRplyMsg
}
