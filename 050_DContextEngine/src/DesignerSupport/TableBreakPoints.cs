/*
 * Lists nine named integer stages; after Header = 1 the members count up implicitly, so LinesBuilt
 * is 2 and PageTable is 8.
 */
namespace DContextEngine.DesignerSupport;
public enum TableBreakPoints
{
    None = 0,
    Header = 1,
    LinesBuilt,
    LinesComplete,
    LinesWithoutBadScore,
    LinesWithNoOverlaps,
    LinesGood,
    ReferenceLine,
    PageTable
}
