// Stand-in for the chart library ModulusFE (outside code that no registry serves):
// the bar compression that StockChart's ElledorDataFeed.RequestHistory turns into a granularity.
namespace ModulusFE
{
    public enum TickCompressionEnum
    {
        Minute,
        Hour,
        Day,
        Month,
        Year
    }
}
