/*
 * Wraps a native risk list reply and lets callers walk its risk items. GetRiskItemCount reads the
 * native count field, GetFirstRiskItem starts a walk and GetNextRiskItem moves on, each wrapping
 * the pointer NativeMsg returns in a new RiskItem.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class RiskListRplyMsg : BaseMsg
    {
        unsafe private CRiskListRplyMsg* m_pMsg;
        unsafe private __POSITION* m_pos;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public int GetRiskItemCount()
        {
            return m_pMsg->m_nRiskAcctCount;
        }
        /// <summary>
        /// A RiskItem is always returned, even when the native call yields null, so check isNull()
        /// on it before reading fields.
        /// </summary>
        unsafe public RiskItem GetFirstRiskItem()
        {
            RiskItem e = new RiskItem();
            e.m_pItem = NativeMsg.FirstRiskItem (m_pMsg);
            return e;
        }
        unsafe public RiskItem GetNextRiskItem()
        {
            RiskItem e = new RiskItem();
            e.m_pItem = NativeMsg.NextRiskItem (m_pMsg);
            return e;
        }
        unsafe public string m_strAcct
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pMsg->m_acMasterAcct)); }
        }
        /// <summary>
        /// FreeMsg runs on dispose and finalize alike, with base.Dispose(b) kept in a finally so it
        /// still runs if FreeMsg throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions ]
        protected override void Dispose (bool b)
        {
            if( b)                                      // Dispose
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
            else                                        // Finalize
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
        }
    }
}
