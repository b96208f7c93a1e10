using ModulusFE.OMS.Interface;
using System.Collections.Generic;

namespace StockChart.ChartDataGrid
{
    /// <summary>
    /// The bars that ChartDataGridWindow's grid shows and edits.
    /// </summary>
    public class ChartDataGridWindowViewModel
    {
        public List<BarData> ListBarData { get; set; }

        public ChartDataGridWindowViewModel(List<BarData> list)
        {
            ListBarData = list;
        }
    }
}
