// Stand-in for ExcelGeotem (the maker's library): the collector CreateTableNew may be handed; BelreZo hands none.
namespace ExcelGeotem
{
    public class ExcelGeotemDataCollector
    {
    }
}
