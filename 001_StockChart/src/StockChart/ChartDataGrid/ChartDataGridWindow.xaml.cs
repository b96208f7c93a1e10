/*
 * Shows a list of bars through a view model built from the list it is given. On closing, it copies
 * the view model's list to ListBarData for the caller to read.
 */
using Microsoft.Win32;
using ModulusFE.OMS.Interface;
using StockChart.Properties;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;

namespace StockChart.ChartDataGrid
{
    /// <summary>
    /// Interaction logic for ChartDataGridWindow.xaml
    /// </summary>
    public partial class ChartDataGridWindow : Window
    {
        private ChartDataGridWindowViewModel _vm;

        /// <summary>
        /// Null until the window starts closing; then it holds whatever list the view model has.
        /// </summary>
        public List<BarData> ListBarData;

        public ChartDataGridWindow(List<BarData> list)
        {
            this.InitializeComponent();
            _vm = new ChartDataGridWindowViewModel(list);
            this.DataContext = _vm;
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            ListBarData = _vm.ListBarData;
        }
    }
}
